' Stand-in for the Silverlight runtime: Application, Window, MessageBox, resources, ClosingEventArgs.
' Extras: Application.RaiseStartup(); settable Host.Source, IsRunningOutOfBrowser, MainWindow; Window.RaiseClosing();
' MessageBox.Answer (Nothing: OK). Install() throws when out of browser or already installed.
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Resources

Namespace System.Windows
    Public Delegate Sub StartupEventHandler(sender As Object, e As StartupEventArgs)

    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Sub New(ex As Exception, isTerminating As Boolean)
            ExceptionObject = ex
        End Sub
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public Class ResourceDictionary
        Inherits Dictionary(Of Object, Object)
        Public Shadows Sub Add(key As Object, value As Object)
            Me(key) = value
        End Sub
    End Class

    Public Class SilverlightHost
        Public Property Source As Uri
    End Class

    Public Class Deployment
        Inherits DependencyObject
        Public Shared ReadOnly Property Current As New Deployment
    End Class

    Public Class Window
        Inherits DependencyObject
        Public Event Closing As EventHandler(Of ComponentModel.ClosingEventArgs)

        Public Function RaiseClosing() As Boolean
            Dim e As New ComponentModel.ClosingEventArgs
            Application.Route(Sub() RaiseEvent Closing(Me, e))
            Return Not e.Cancel
        End Function
    End Class

    Public Class Application
        Private Shared _current As Application
        Private _installed As Boolean

        Public Sub New()
            _current = Me
            Threading.Dispatcher.Own()
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return _current
            End Get
        End Property

        Public Event Startup As StartupEventHandler
        Public Event [Exit] As EventHandler
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)
        Public ReadOnly Property Resources As New ResourceDictionary
        Public ReadOnly Property Host As New SilverlightHost
        Public Property RootVisual As UIElement
        Public Property IsRunningOutOfBrowser As Boolean
        Public Property MainWindow As Window

        Public Function Install() As Boolean
            ' Unlike Silverlight, where Install also throws when it is not called from a
            ' user-initiated action, this stub only checks for an earlier install or for running
            ' out of browser.
            If _installed OrElse IsRunningOutOfBrowser Then Throw New InvalidOperationException("The application is already installed.")
            _installed = True
            Return True
        End Function

        Public Sub RaiseStartup()
            Route(Sub() RaiseEvent Startup(Me, New StartupEventArgs))
        End Sub

        Friend Shared Sub Route(action As Action)
            Try
                action()
            Catch ex As Exception When Not ex.Data.Contains("routed")
                ex.Data("routed") = True
                Dim e As New ApplicationUnhandledExceptionEventArgs(ex, False)
                _current?.Report(e)
                If Not e.Handled Then Throw
            End Try
        End Sub

        Private Sub Report(e As ApplicationUnhandledExceptionEventArgs)
            RaiseEvent UnhandledException(Me, e)
        End Sub

        ''' <summary>
        ''' The resourceLocator argument is ignored in this stub, whereas Silverlight loads the XAML
        ''' found at that URI into the component.
        ''' </summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            XamlReader.Load(component)
        End Sub

        Public Shared Function GetResourceStream(zipPackageStreamResourceInfo As StreamResourceInfo, uriResource As Uri) As StreamResourceInfo
            Dim zip = zipPackageStreamResourceInfo.Stream
            If zip.CanSeek Then zip.Position = 0
            Using archive As New ZipArchive(zip, ZipArchiveMode.Read, True)
                Dim entry = archive.GetEntry(uriResource.OriginalString.TrimStart("/"c))
                If entry Is Nothing Then Return Nothing
                Dim copy As New MemoryStream
                Using data = entry.Open()
                    data.CopyTo(copy)
                End Using
                copy.Position = 0
                Return New StreamResourceInfo(copy, Nothing)
            End Using
        End Function
    End Class

    Public Enum MessageBoxButton
        OK
        OKCancel
    End Enum

    Public Enum MessageBoxResult
        None = 0
        OK = 1
        Cancel = 2
    End Enum

    Public NotInheritable Class MessageBox
        Public Shared Property Answer As Func(Of String, String, MessageBoxButton, MessageBoxResult)

        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Return Show(messageBoxText, "", MessageBoxButton.OK)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            If Answer Is Nothing Then Return MessageBoxResult.OK
            Return Answer.Invoke(messageBoxText, caption, button)
        End Function
    End Class
End Namespace

Namespace System.Windows.Resources
    Public Class StreamResourceInfo
        Public Sub New(stream As Stream, contentType As String)
            Me.Stream = stream
            Me.ContentType = contentType
        End Sub
        Public ReadOnly Property Stream As Stream
        Public ReadOnly Property ContentType As String
    End Class
End Namespace

Namespace System.ComponentModel
    Public Class ClosingEventArgs
        Inherits CancelEventArgs
    End Class
End Namespace
