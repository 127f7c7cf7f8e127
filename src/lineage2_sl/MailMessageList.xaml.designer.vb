Namespace lineage2_sl
Partial Public NotInheritable Class MailMessageList
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''LayoutRoot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''MessageBorder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents MessageBorder As Global.System.Windows.Controls.Border

    '''<summary>
    '''MessageGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents MessageGrid As Global.System.Windows.Controls.DataGrid

    '''<summary>
    '''ActionButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ActionButton As Global.System.Windows.Controls.Button

    '''<summary>
    '''TransformMove control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TransformMove As Global.System.Windows.Media.TranslateTransform

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri("/lineage2_sl;component/MailMessageList.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Global.System.Windows.Controls.Grid)
        Me.MessageBorder = CType(Me.FindName("MessageBorder"), Global.System.Windows.Controls.Border)
        Me.MessageGrid = CType(Me.FindName("MessageGrid"), Global.System.Windows.Controls.DataGrid)
        Me.ActionButton = CType(Me.FindName("ActionButton"), Global.System.Windows.Controls.Button)
        Me.TransformMove = CType(Me.FindName("TransformMove"), Global.System.Windows.Media.TranslateTransform)
    End Sub
End Class
End Namespace
