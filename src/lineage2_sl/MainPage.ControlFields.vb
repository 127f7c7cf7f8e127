Imports System.Windows
Imports System.Windows.Browser
Imports System.Windows.Threading

Namespace lineage2_sl
Partial Public NotInheritable Class MainPage
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Every field in this class is Friend, so any code in the same assembly can read or replace
    ''' it. It is also WithEvents, so a method in any part of this partial class can subscribe to
    ''' the control's events with a Handles clause on the field.
    ''' </summary>
    Friend WithEvents CtlTabItem5 As System.Windows.Controls.TabItem
    ''' <summary>
    ''' A field holds Nothing until a control is assigned to it. A Handles method is attached only
    ''' once a non-Nothing control is stored, and reaching any member through the field before then
    ''' throws NullReferenceException.
    ''' </summary>
    Friend WithEvents CtlRichTextBox5 As System.Windows.Controls.RichTextBox
    Friend WithEvents CtlTabItem6 As System.Windows.Controls.TabItem
    Friend WithEvents CtlRichTextBox6 As System.Windows.Controls.RichTextBox
    Friend WithEvents CtlTextBox4 As System.Windows.Controls.TextBox
    Friend WithEvents CtlTabControl2 As System.Windows.Controls.TabControl
    Friend WithEvents CtlDataGrid1 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlDataGridTextColumn4 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn5 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn6 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlLabel4 As System.Windows.Controls.Label
    Friend WithEvents CtlDataGrid2 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlDataGridTextColumn7 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn8 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn9 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlLabel5 As System.Windows.Controls.Label
    Friend WithEvents CtlTextBox5 As System.Windows.Controls.TextBox
    Friend WithEvents CtlLabel6 As System.Windows.Controls.Label
    ''' <summary>
    ''' Assigning a different Button to one of these fields detaches the Handles methods from the
    ''' old button and attaches them to the new one. The old button then stops raising Click into
    ''' this class, and setting the field to Nothing detaches them without reattaching.
    ''' </summary>
    Friend WithEvents CtlButton8 As System.Windows.Controls.Button
    Friend WithEvents CtlButton9 As System.Windows.Controls.Button
    Friend WithEvents CtlButton10 As System.Windows.Controls.Button
    Friend WithEvents CtlButton11 As System.Windows.Controls.Button
    Friend WithEvents CtlTextBox6 As System.Windows.Controls.TextBox
    Friend WithEvents CtlTextBox7 As System.Windows.Controls.TextBox
    Friend WithEvents CtlLabel7 As System.Windows.Controls.Label
    Friend WithEvents CtlLabel8 As System.Windows.Controls.Label
    Friend WithEvents CtlCheckBox1 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlComboBox1 As System.Windows.Controls.ComboBox
    Friend WithEvents CtlProgressBar1 As System.Windows.Controls.ProgressBar
    Friend WithEvents CtlGrid4 As System.Windows.Controls.Grid
    Friend WithEvents CtlBorder1 As System.Windows.Controls.Border
    Friend WithEvents CtlButton12 As System.Windows.Controls.Button
    Friend WithEvents CtlTextBlock1 As System.Windows.Controls.TextBlock
    Friend WithEvents CtlButton13 As System.Windows.Controls.Button
    Friend WithEvents CtlProgressBar2 As System.Windows.Controls.ProgressBar
    Friend WithEvents CtlTabControl3 As System.Windows.Controls.TabControl
    Friend WithEvents CtlTabItem7 As System.Windows.Controls.TabItem
    Friend WithEvents CtlDataGrid3 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlDataGridTextColumn10 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn11 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn12 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlLabel9 As System.Windows.Controls.Label
    Friend WithEvents CtlDataGrid4 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlDataGridTextColumn13 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn14 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlLabel10 As System.Windows.Controls.Label
    Friend WithEvents CtlButton15 As System.Windows.Controls.Button
    Friend WithEvents CtlButton14 As System.Windows.Controls.Button
    Friend WithEvents CtlButton16 As System.Windows.Controls.Button
    Friend WithEvents CtlLabel11 As System.Windows.Controls.Label
    Friend WithEvents CtlDataGrid5 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlDataGridTextColumn15 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlDataGridTextColumn16 As System.Windows.Controls.DataGridTextColumn
    Friend WithEvents CtlProgressBar3 As System.Windows.Controls.ProgressBar
    Friend WithEvents CtlTabControl4 As System.Windows.Controls.TabControl
    Friend WithEvents CtlTabItem8 As System.Windows.Controls.TabItem
    Friend WithEvents CtlDataGrid6 As System.Windows.Controls.DataGrid
    Friend WithEvents CtlLabel12 As System.Windows.Controls.Label
    Friend WithEvents CtlButton17 As System.Windows.Controls.Button
    Friend WithEvents CtlButton18 As System.Windows.Controls.Button
    Friend WithEvents CtlProgressBar4 As System.Windows.Controls.ProgressBar
    Friend WithEvents CtlButton19 As System.Windows.Controls.Button
    Friend WithEvents CtlButton20 As System.Windows.Controls.Button
    Friend WithEvents CtlBorder2 As System.Windows.Controls.Border
    Friend WithEvents CtlButton21 As System.Windows.Controls.Button
    Friend WithEvents CtlButton22 As System.Windows.Controls.Button
    Friend WithEvents CtlButton23 As System.Windows.Controls.Button
    Friend WithEvents CtlGrid5 As System.Windows.Controls.Grid
    Friend WithEvents CtlBorder3 As System.Windows.Controls.Border
    Friend WithEvents CtlButton24 As System.Windows.Controls.Button
    ''' <summary>
    ''' CheckBox raises Checked and Unchecked as separate events, so a method that must react to
    ''' every toggle needs both events in its Handles list. One method may list the same event for
    ''' all seven boxes and tell them apart by its sender argument.
    ''' </summary>
    Friend WithEvents CtlCheckBox2 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox3 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox4 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox5 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox6 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox7 As System.Windows.Controls.CheckBox
    Friend WithEvents CtlCheckBox8 As System.Windows.Controls.CheckBox
End Class
End Namespace
