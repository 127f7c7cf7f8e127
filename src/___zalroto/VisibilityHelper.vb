' Shows, hides and toggles UI elements. Close, Show and Toggle all route through Visible, which
' makes sure each change runs on the element's dispatcher thread.
Namespace ___zalroto

Public NotInheritable Class VisibilityHelper

    Public Delegate Sub ElementCallback(ByRef UIEL As System.Windows.UIElement)
    Public Delegate Sub VisibilityCallback(ByRef UIEL As System.Windows.UIElement, visible As Boolean)
    Public Delegate Sub MoveCallback(ByRef UIEL As System.Windows.UIElement, x As Double, y As Double, notabsolute As Boolean)
    Public Delegate Sub AnimateCallback(ByRef UIEL As System.Windows.UIElement, x As Single, y As Single, time As Integer)
    Public Delegate Sub OffsetCallback(ByRef UIEL As System.Windows.UIElement, x As Single, y As Single)


    Public Shared Sub Visible(ByRef UIEL As System.Windows.UIElement, Optional ByVal Vis As Boolean = True)


        ' Off the UI thread, the call is queued on the element's dispatcher with the same
        ' arguments and returns at once. The change therefore takes effect later, after this call
        ' has returned.
        If UIEL.Dispatcher.CheckAccess = False Then
            UIEL.Dispatcher.BeginInvoke(New VisibilityCallback(AddressOf Visible), UIEL, Vis)
            Return
        End If


        ' Showing resets opacity, so an element that was left faded becomes fully visible. Hiding
        ' collapses the element out of layout and leaves its opacity as it was.
        If Vis Then
            UIEL.Visibility = System.Windows.Visibility.Visible
            UIEL.Opacity = 1
        Else
            UIEL.Visibility = System.Windows.Visibility.Collapsed
        End If

    End Sub

    Public Shared Sub Close(UIEL As System.Windows.UIElement)
        Visible(UIEL, False)
    End Sub

    Public Shared Sub Show(UIEL As System.Windows.UIElement, modal As Boolean)
        Visible(UIEL, True)
    End Sub

    Public Shared Sub Toggle(UIEL As System.Windows.UIElement, modal As Boolean)
        ' Any state other than Visible counts as hidden and leads to Show.
        If UIEL.Visibility = System.Windows.Visibility.Visible Then
            Close(UIEL)
        Else
            Show(UIEL, modal)
        End If
    End Sub

End Class

End Namespace
