Namespace lineage2_sl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class PrivateStorePanel
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents TabHost As System.Windows.Controls.TabControl
    Friend WithEvents TabItem1 As System.Windows.Controls.TabItem
    Friend WithEvents OfferGrid As System.Windows.Controls.DataGrid
    Friend WithEvents OfferNameColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents OfferCountColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents OfferPriceColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents OfferTitleLabel As System.Windows.Controls.Label
    Friend WithEvents CartGrid As System.Windows.Controls.DataGrid
    Friend WithEvents CartNameColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CartCountColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CartPriceColumn As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents OfferSumLabel As System.Windows.Controls.Label
    Friend WithEvents MessageBox As System.Windows.Controls.TextBox
    Friend WithEvents TitleLabel As System.Windows.Controls.Label
    Friend WithEvents ConfirmButton As System.Windows.Controls.Button
    Friend WithEvents CloseButton As System.Windows.Controls.Button
    Friend WithEvents AddButton As System.Windows.Controls.Button
    Friend WithEvents RemoveButton As System.Windows.Controls.Button
    Friend WithEvents MoneyTextBox As System.Windows.Controls.TextBox
    Friend WithEvents BalanceTextBox As System.Windows.Controls.TextBox
    Friend WithEvents FirstHintLabel As System.Windows.Controls.Label
    Friend WithEvents SecondHintLabel As System.Windows.Controls.Label
    Friend WithEvents OptionCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents OptionComboBox As System.Windows.Controls.ComboBox
    Friend WithEvents LoadingBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TransformMove As System.Windows.Media.TranslateTransform

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        System.Windows.Application.LoadComponent(Me, New System.Uri(StringDecoder.Decode(ChrW(16) & "SVQZ^XZ" & ChrW(13) & "`LS" & ChrW(4) & "\PROPQZQK" & ChrW(16) & "ls" & ChrW(16) & "oMVI^KZlKPMZo^QZS" & ChrW(17) & "G^RS"), System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName(StringDecoder.Decode("s^FPJKmPPK")), System.Windows.Controls.Grid)
        Me.TabHost = CType(Me.FindName(StringDecoder.Decode("")), System.Windows.Controls.TabControl)
        Me.TabItem1 = CType(Me.FindName(StringDecoder.Decode("k^]vKZR" & ChrW(14))), System.Windows.Controls.TabItem)
        Me.OfferGrid = CType(Me.FindName(StringDecoder.Decode("{^K^xMV[" & ChrW(14))), System.Windows.Controls.DataGrid)
        Me.OfferNameColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(14) & ChrW(14))), System.Windows.Controls.DataGridTextColumn)
        Me.OfferCountColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(14) & ChrW(13))), System.Windows.Controls.DataGridTextColumn)
        Me.OfferPriceColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(14) & ChrW(12))), System.Windows.Controls.DataGridTextColumn)
        Me.OfferTitleLabel = CType(Me.FindName(StringDecoder.Decode("s^]ZS" & ChrW(14))), System.Windows.Controls.Label)
        Me.CartGrid = CType(Me.FindName(StringDecoder.Decode("{^K^xMV[" & ChrW(13))), System.Windows.Controls.DataGrid)
        Me.CartNameColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(14))), System.Windows.Controls.DataGridTextColumn)
        Me.CartCountColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(13))), System.Windows.Controls.DataGridTextColumn)
        Me.CartPriceColumn = CType(Me.FindName(StringDecoder.Decode("XX" & ChrW(12))), System.Windows.Controls.DataGridTextColumn)
        Me.OfferSumLabel = CType(Me.FindName(StringDecoder.Decode("s^]ZS" & ChrW(13))), System.Windows.Controls.Label)
        Me.MessageBox = CType(Me.FindName(StringDecoder.Decode("kZGK}PG" & ChrW(11))), System.Windows.Controls.TextBox)
        Me.TitleLabel = CType(Me.FindName(StringDecoder.Decode("s^]ZS" & ChrW(12))), System.Windows.Controls.Label)
        Me.ConfirmButton = CType(Me.FindName(StringDecoder.Decode("}JKKPQ" & ChrW(11))), System.Windows.Controls.Button)
        Me.CloseButton = CType(Me.FindName(StringDecoder.Decode("}JKKPQ" & ChrW(10))), System.Windows.Controls.Button)
        Me.AddButton = CType(Me.FindName(StringDecoder.Decode("}JKKPQ" & ChrW(9))), System.Windows.Controls.Button)
        Me.RemoveButton = CType(Me.FindName(StringDecoder.Decode("}JKKPQ" & ChrW(8))), System.Windows.Controls.Button)
        Me.MoneyTextBox = CType(Me.FindName(StringDecoder.Decode("kZGK}PG" & ChrW(10))), System.Windows.Controls.TextBox)
        Me.BalanceTextBox = CType(Me.FindName(StringDecoder.Decode("kZGK}PG" & ChrW(9))), System.Windows.Controls.TextBox)
        Me.FirstHintLabel = CType(Me.FindName(StringDecoder.Decode("s^]ZS" & ChrW(10))), System.Windows.Controls.Label)
        Me.SecondHintLabel = CType(Me.FindName(StringDecoder.Decode("s^]ZS" & ChrW(11))), System.Windows.Controls.Label)
        Me.OptionCheckBox = CType(Me.FindName(StringDecoder.Decode("|WZ\T}PG" & ChrW(14) & ChrW(14))), System.Windows.Controls.CheckBox)
        Me.OptionComboBox = CType(Me.FindName(StringDecoder.Decode("|PR]P}PG" & ChrW(14))), System.Windows.Controls.ComboBox)
        Me.LoadingBar = CType(Me.FindName(StringDecoder.Decode("")), System.Windows.Controls.ProgressBar)
        Me.TransformMove = CType(Me.FindName(StringDecoder.Decode("kM^QLYPMRrPIZ")), System.Windows.Media.TranslateTransform)
    End Sub
End Class
End Namespace
