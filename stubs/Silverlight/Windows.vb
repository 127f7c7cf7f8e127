' Stand-in for the Silverlight runtime: System.Windows elements and System.Windows.Input.
' Extras: UIElement.RaiseMouseLeftButtonDown/Up(x, y) and RaiseKeyDown(key) bubble to the parents until Handled;
' RaiseMouseMove(x, y); FrameworkElement.RaiseLoaded(); FrameworkElement.NamedElements (Nothing unless a namescope root).
Imports System.Windows.Input
Imports System.Windows.Media

Namespace System.Windows
    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Structure Point
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Property X As Double
        Public Property Y As Double
    End Structure

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Class ExceptionRoutedEventArgs
        Inherits RoutedEventArgs
        Friend Sub New(ex As Exception)
            ErrorException = ex
        End Sub
        Public ReadOnly Property ErrorException As Exception
    End Class

    Public Class DependencyObject
        Public ReadOnly Property Dispatcher As Threading.Dispatcher
            Get
                Return Threading.Dispatcher.Main
            End Get
        End Property
    End Class

    Public Class UIElement
        Inherits DependencyObject
        Public Property Visibility As Visibility
        Public Property Opacity As Double = 1
        Public Property RenderTransform As Transform
        Public Event MouseLeftButtonDown As MouseButtonEventHandler
        Public Event MouseLeftButtonUp As MouseButtonEventHandler
        Public Event MouseMove As MouseEventHandler
        Public Event KeyDown As KeyEventHandler

        ''' <summary>
        ''' CaptureMouse always reports True here, while Silverlight returns False when the capture
        ''' cannot be taken.
        ''' </summary>
        Public Function CaptureMouse() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' ReleaseMouseCapture and UpdateLayout have empty bodies in this stub, since no capture is
        ''' held and nothing is laid out.
        ''' </summary>
        Public Sub ReleaseMouseCapture()
        End Sub

        Public Sub UpdateLayout()
        End Sub

        Public Sub RaiseMouseLeftButtonDown(x As Double, y As Double)
            Bubble(New MouseButtonEventArgs(New Point(x, y)), 0)
        End Sub

        Public Sub RaiseMouseLeftButtonUp(x As Double, y As Double)
            Bubble(New MouseButtonEventArgs(New Point(x, y)), 1)
        End Sub

        Public Sub RaiseKeyDown(key As Key)
            Bubble(New KeyEventArgs(key), 2)
        End Sub

        ''' <summary>
        ''' MouseMove fires only on this element here, whereas in Silverlight it bubbles up to the
        ''' parents as well.
        ''' </summary>
        Public Sub RaiseMouseMove(x As Double, y As Double)
            Application.Route(Sub() RaiseEvent MouseMove(Me, New MouseEventArgs(New Point(x, y))))
        End Sub

        Private Sub Bubble(e As Object, kind As Integer)
            Dim el As UIElement = Me
            Do While el IsNot Nothing AndAlso Not e.Handled
                Dim target = el
                Application.Route(Sub() target.Fire(e, kind))
                el = TryCast(TryCast(el, FrameworkElement)?.Parent, UIElement)
            Loop
        End Sub

        Private Sub Fire(e As Object, kind As Integer)
            Select Case kind
                Case 0 : RaiseEvent MouseLeftButtonDown(Me, e)
                Case 1 : RaiseEvent MouseLeftButtonUp(Me, e)
                Case Else : RaiseEvent KeyDown(Me, e)
            End Select
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Friend _names As Dictionary(Of String, Object)
        Private _parent As DependencyObject
        Public Property Name As String
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Event Loaded As RoutedEventHandler

        Public ReadOnly Property Parent As DependencyObject
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property NamedElements As IDictionary(Of String, Object)
            Get
                Return _names
            End Get
        End Property

        Public Function FindName(name As String) As Object
            Dim el = Me
            Do While el IsNot Nothing AndAlso el._names Is Nothing
                el = TryCast(el._parent, FrameworkElement)
            Loop
            Dim found As Object = Nothing
            If el IsNot Nothing Then el._names.TryGetValue(name, found)
            Return found
        End Function

        Public Sub RaiseLoaded()
            Application.Route(Sub() RaiseEvent Loaded(Me, New RoutedEventArgs))
        End Sub

        Friend Shared Sub Adopt(child As Object, parent As DependencyObject)
            Dim el = TryCast(child, FrameworkElement)
            If el IsNot Nothing Then el._parent = parent
        End Sub
    End Class
End Namespace

Namespace System.Windows.Input
    Public Enum Key
        None
        Back
        Tab
        Enter
        Escape
        Space
        Delete
        A
    End Enum

    Public Delegate Sub MouseEventHandler(sender As Object, e As MouseEventArgs)
    Public Delegate Sub MouseButtonEventHandler(sender As Object, e As MouseButtonEventArgs)
    Public Delegate Sub KeyEventHandler(sender As Object, e As KeyEventArgs)

    Public Class MouseEventArgs
        Inherits RoutedEventArgs
        Private ReadOnly _position As Point
        Friend Sub New(position As Point)
            _position = position
        End Sub
        ''' <summary>
        ''' relativeTo is ignored in this stub, so every element gets the same raw point, while
        ''' Silverlight gives the position relative to that element.
        ''' </summary>
        Public Function GetPosition(relativeTo As UIElement) As Point
            Return _position
        End Function
    End Class

    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs
        Friend Sub New(position As Point)
            MyBase.New(position)
        End Sub
        Public Property Handled As Boolean
    End Class

    Public Class KeyEventArgs
        Inherits RoutedEventArgs
        Friend Sub New(key As Key)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As Key
        Public Property Handled As Boolean
    End Class
End Namespace
