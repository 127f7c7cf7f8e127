Imports System.Windows
Imports System.Windows.Controls

Namespace lineage2_sl
Partial Public NotInheritable Class MailMessageList
    Inherits UserControl

    Private _isMouseCaptured As Boolean = False
    Private _mousePosition As Point ' Position de la souris relatif à la grille

#Region "Init"

    Public Sub New()
        InitializeComponent()

        Me.LayoutRoot.Background = ServiceLocator.Theme.Background

    End Sub
#End Region

#Region "ctx menu"
    ' When the user starts to drag, capture the Grid using CaptureMouse(). Save the starting
    ' position of the mouse.
    Private Sub LayoutRoot_MouseLeftButtonDown(ByVal sender As Object, _
      ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonDown
        Me.LayoutRoot.CaptureMouse()
        _mousePosition = e.GetPosition(TryCast(sender, UIElement))
        _isMouseCaptured = True
        e.Handled = True ' Événement géré
    End Sub
    ' When the user releases the left button, release the lock.
    Private Sub LayoutRoot_MouseLeftButtonUp(ByVal sender As Object, _
      ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonUp
        Me.LayoutRoot.ReleaseMouseCapture()
        If _isMouseCaptured Then
            e.Handled = True ' Événement géré
        End If
        _isMouseCaptured = False
    End Sub
    ' When the mouse moves, check to see if the grid is capturing the mouse. If so, you
    ' know it’s a drag of the mouse. Calculate the new postion relative to the top/left
    ' of the grid, then update the translate transform by that amount.
    Private Sub LayoutRoot_MouseMove(ByVal sender As Object, _
      ByVal e As System.Windows.Input.MouseEventArgs) Handles LayoutRoot.MouseMove
        If _isMouseCaptured Then

            TransformMove.X = e.GetPosition(Me).X - _mousePosition.X
            TransformMove.Y = e.GetPosition(Me).Y - _mousePosition.Y

        End If
    End Sub
    ' ==================
    ' ===== close ======
    ' ==================
    Private Sub MessageGrid_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MessageGrid.MouseLeftButtonDown
        e.Handled = True
    End Sub
    Private Sub ActionButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ActionButton.Click
        Me.CloseWindow()
    End Sub
#End Region

#Region "show-close"
    Public Sub ShowModal()
        VisibilityHelper.Show(Me, True)
    End Sub
    Public Sub CloseWindow()
        VisibilityHelper.Close(Me)
    End Sub
#End Region

#Region "[load]"
    Public Sub LoadMessages(ByVal nlist As List(Of ProtocolSession.MailMessage))
        ServiceLocator.SyncContext.Sync(
             Sub(list As List(Of ProtocolSession.MailMessage))
                 Me.MessageGrid.ItemsSource = list
             End Sub, nlist)
    End Sub

#End Region

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim mail As ProtocolSession.MailMessage = TryCast(MessageGrid.SelectedItem, ProtocolSession.MailMessage)

        If (mail Is Nothing) Then Return

        ServiceLocator.GameClient.Session.ReadMail(mail.id)

        Me.CloseWindow()
    End Sub
End Class
End Namespace
