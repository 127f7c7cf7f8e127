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
End Class
End Namespace
