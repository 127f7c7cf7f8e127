Imports System.Windows
Imports System.Windows.Controls

Namespace ___zalroto
''' <summary>
''' Shared lookup points connect the screens to the session. Worker-thread code reaches the UI
''' through UiContext.Sync. MainScreen owns the session, store panel and mail list that
''' ProtocolSession's replies update. ProgressWebClient reports a finished read as download
''' progress.
''' </summary>
Public NotInheritable Class ServiceLocator
    Public Shared Theme As Control
    Public Shared SyncContext As New UiContext
    Public Shared GameClient As MainScreen
    Public Shared Launcher As LauncherWindow

    Public NotInheritable Class UiContext
        Public Sub Sync(Of T)(action As Action(Of T), arg As T)
            Dim d = Deployment.Current.Dispatcher
            ' On the UI thread the action runs at once; on any other thread BeginInvoke queues it
            ' and returns before it runs.
            If d.CheckAccess() Then
                action(arg)
            Else
                d.BeginInvoke(action, arg)
            End If
        End Sub
    End Class
End Class

Public NotInheritable Class LauncherWindow
    Public Enum LauncherPhase
        Downloading
    End Enum

    Private ReadOnly _page As MainPage

    Public Sub New(page As MainPage)
        _page = page
    End Sub

    Public Sub ShowProgress(phase As LauncherPhase, value As Double)
        _page.ProgressBar1.Value = value
        _page.TextBlock2.Text = phase.ToString()
    End Sub
End Class

Public NotInheritable Class MainScreen
    Public Enum EventCode
        StartGame
    End Enum

    Public Session As ProtocolSession
    Public Page As MainPage
    Public StorePanel As New PrivateStorePanel
    Public Mails As New MailMessageList

    Public Sub HandleEvent(code As EventCode, show As Boolean)
        If code = EventCode.StartGame Then
            ' Showing hides the server grid and shows the options grid and tabs; passing False
            ' reverses all three.
            VisibilityHelper.Visible(Page.ServerGrid, Not show)
            VisibilityHelper.Visible(Page.OptionsGrid, show)
            VisibilityHelper.Visible(Page.CtlTabControl4, show)
        End If
    End Sub
End Class

Public NotInheritable Class ScriptRunner
    Inherits UserControl

    Public Shared AutoStart As Boolean

    Public Sub New()
        Visibility = Visibility.Collapsed
        Name = "script"
    End Sub

    Public Sub Send(data As Byte())
        ' Goes through the session queue like every other request.
        ServiceLocator.GameClient.Session.Send(data)
    End Sub
End Class

' Silverlight's WebClient reports progress while OpenReadAsync reads; .NET's reports none: report the stream once it is in.
Public NotInheritable Class ProgressWebClient
    Inherits Net.WebClient

    Protected Overrides Sub OnOpenReadCompleted(e As Net.OpenReadCompletedEventArgs)
        ' Only reads with no error that were not cancelled report, with ProgressPercentage 100 and
        ' zero byte counts, and they do so before the base raises OpenReadCompleted;
        ' MainPage.OnDownloadProgress turns that 100 into 8.
        If e.Error Is Nothing AndAlso Not e.Cancelled Then OnDownloadProgressChanged(Activator.CreateInstance(GetType(Net.DownloadProgressChangedEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Object() {100, Nothing, 0L, 0L}, Nothing))
        MyBase.OnOpenReadCompleted(e)
    End Sub
End Class
End Namespace
