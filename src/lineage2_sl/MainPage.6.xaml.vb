Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Browser
Imports System.Windows.Resources
Imports System.IO.IsolatedStorage
Imports Localize.Localize
Imports System.Security.Cryptography
Imports System.Math
Imports System.Threading

Namespace lineage2_sl
Partial Public NotInheritable Class MainPage
    Inherits UserControl

#Region "Common"

#End Region

End Class
End Namespace
