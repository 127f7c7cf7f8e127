' A small user control showing tooltip text; setting Info stores the string and also writes it
' into infoTB.
Imports System.Windows.Controls

Namespace lineage2_sl
Partial Public NotInheritable Class nToolTip
    Inherits UserControl


    Public Sub New()
        ' This call is required by the Visual Designer.
        InitializeComponent()

    End Sub

    Private infoVal As String
    Public Property Info As String
        Set(ByVal value As String)
            infoVal = value
            infoTB.Text = infoVal
        End Set
        Get
            ' Returns the stored field rather than reading infoTB.Text back.
            Return infoVal
        End Get
    End Property
End Class
End Namespace
