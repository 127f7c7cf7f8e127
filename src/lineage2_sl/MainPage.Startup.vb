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
    ''' <summary>
    ''' Counts calls to EnableLoginControls. The loading view closes only on the call that brings it
    ''' to exactly 2, one call for each download started in the constructor.
    ''' </summary>
    Private _downloadsEnded As Integer

    ''' <summary>
    ''' The ProtocolSession is built before MainScreen because it is handed in as Session. The store
    ''' panel, mails and script runner are added to LayoutRoot last, so they are drawn above the
    ''' earlier children.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CurrentApplication = Application.Current
        ServiceLocator.Theme = Me
        ServiceLocator.Launcher = New LauncherWindow(Me)
        Controller = New ProtocolSession()
        ServiceLocator.GameClient = New MainScreen With {.Page = Me, .Session = Controller}
        ClientState.VisualScript = New ScriptRunner()
        LayoutRoot.Children.Add(ServiceLocator.GameClient.StorePanel)
        LayoutRoot.Children.Add(ServiceLocator.GameClient.Mails)
        LayoutRoot.Children.Add(ClientState.VisualScript)
        ' Resolving "." against the package address gives its folder, and TrimEnd drops the final
        ' slash. For example, a source of .../game/client.xap gives .../game.
        ClientState.ResourceKey = New Uri(CurrentApplication.Host.Source, ".").AbsoluteUri.TrimEnd("/"c)

        Dim data As New ProgressWebClient()
        AddHandler data.DownloadProgressChanged, AddressOf OnDownloadProgress
        AddHandler data.OpenReadCompleted, AddressOf OnDataDownloadCompleted
        ' Both files resolve beside the package and download in parallel, so either completion
        ' handler may run first.
        data.OpenReadAsync(New Uri(CurrentApplication.Host.Source, "data.zip"))
        Dim servers As New Net.WebClient()
        AddHandler servers.OpenReadCompleted, AddressOf OnPackageDownloadCompleted
        servers.OpenReadAsync(New Uri(CurrentApplication.Host.Source, "servers.txt"))
    End Sub

    ''' <summary>
    ''' Every call refills the server box if the list has been loaded by then. The call that comes
    ''' second therefore sees the list even when servers.txt arrived first.
    ''' </summary>
    Private Sub EnableLoginControls()
        _downloadsEnded += 1
        If ClientState.ServerNames IsNot Nothing Then
            LoginServerIndex.ItemsSource = ClientState.ServerNames
            LoginServerIndex.SelectedIndex = ClientState.LoginServerIndex
            LoginServerIndex.IsEnabled = True
        End If
        If _downloadsEnded = 2 Then VisibilityHelper.Close(loginProcess)
    End Sub

    Private Sub ApplyLocalization()
        ' ActiveProfile must have an entry at LoginServerIndex, or this line throws before any
        ' localization is set.
        Dim language As String = ClientState.ActiveProfile(ClientState.LoginServerIndex).Language
        ' The comparison is exact and case-sensitive: only "en" gives 0, and "EN" or "en-US" give
        ' 1.
        ClientState.ClientFlags = If(language = "en", 0, 1)
        ClientState.LocalizedStrings.Initialize(language)
    End Sub

    ''' <summary>
    ''' Reverses the packing done by SaveSettings. The boxes array is ordered by bit number, so
    ''' index 0 is the third option box and index 11 the fifth. For example, 2560 checks only
    ''' CtlCheckBox2 (bit 9) and FifthOptionCheckBox (bit 11).
    ''' </summary>
    Private Sub UpdateToggleStates()
        Dim values() As Long = {ClientState.BinaryValue01, ClientState.BinaryValue02, ClientState.BinaryValue03, ClientState.BinaryValue04, ClientState.BinaryValue05, ClientState.BinaryValue06}
        Dim boxes() As CheckBox = {ThirdOptionCheckBox, SecondOptionCheckBox, FirstOptionCheckBox, CtlCheckBox8, CtlCheckBox7, CtlCheckBox6, CtlCheckBox5, CtlCheckBox4, CtlCheckBox3, CtlCheckBox2, FourthOptionCheckBox, FifthOptionCheckBox}
        ' A tab index outside 0 to 5 leaves every box as it was.
        If MainTabs.SelectedIndex < 0 OrElse MainTabs.SelectedIndex > 5 Then Return
        For bit As Integer = 0 To 11
            boxes(bit).IsChecked = (values(MainTabs.SelectedIndex) And (1L << bit)) <> 0
        Next
    End Sub

    Private Sub ShowStateDump()
        VisibilityHelper.Show(FooterGrid, True)
    End Sub

    ''' <summary>
    ''' The field is cleared after Dispose, so ScheduleProgressUpdate cannot reach the disposed
    ''' timer and a repeat call does nothing.
    ''' </summary>
    Private Sub OnProgressTimerStopped()
        If _keepAliveTimer IsNot Nothing Then _keepAliveTimer.Dispose()
        _keepAliveTimer = Nothing
    End Sub

    Private Sub ScheduleProgressUpdate()
        If _keepAliveTimer IsNot Nothing Then _keepAliveTimer.Change(0, Timeout.Infinite)
    End Sub

    Private Sub OnPageClick(sender As Object, e As Input.MouseButtonEventArgs) Handles mp.MouseLeftButtonUp
        VisibilityHelper.Show(HeaderGrid, False)
    End Sub

    Private Sub OnSystemTabClick(sender As Object, e As Input.MouseButtonEventArgs) Handles sys.MouseLeftButtonDown
        VisibilityHelper.Show(CtlGrid5, False)
    End Sub

#End Region

End Class
End Namespace
