Namespace lineage2_sl
''' <summary>
''' An empty user control; everything it has comes from UserControl.
''' </summary>
Public NotInheritable Class OffLineMode
    Inherits System.Windows.Controls.UserControl
End Class
End Namespace
