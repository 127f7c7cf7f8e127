Imports System.Net
Imports System.Windows
Imports System.Windows.Controls

Namespace lineage2_sl
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public NotInheritable Class MainPage
        Inherits UserControl

        ''' <summary>
        ''' The four counters and intervals below are plain Integers that start at zero when the
        ''' page is built. Nothing in their declarations fixes a unit, so read each assignment
        ''' before treating a value as seconds or milliseconds.
        ''' </summary>
        Private _retryCount As Integer
        Private _reconnectDelay As Integer
        Private _pingInterval As Integer
        Private _elapsedSeconds As Integer
        Private _serverAddress As String
        Private _isBusy As Boolean
        ''' <summary>
        ''' Both fields are typed as Object, so they start as Nothing and accept any reference. Code
        ''' that uses either one must assign it first.
        ''' </summary>
        Private _syncRoot As Object
        Private _pendingRequest As Object
        Private _isClientDisposed As Boolean
        Private _isConnected As Boolean
        Private _dataService As SocketClient
        ''' <summary>
        ''' WithEvents lets methods bind to the application's events through Handles clauses.
        ''' Assigning a different Application object to this field moves those bindings to the new
        ''' object.
        ''' </summary>
        Private WithEvents CurrentApplication As System.Windows.Application
        ''' <summary>
        ''' Only OnDataDownloadCompleted sets this flag, and only when the download was neither
        ''' cancelled nor failed. Nothing in this class resets it to False.
        ''' </summary>
        Private _isDataDownloaded As Boolean
        ''' <summary>
        ''' OnPackageDownloadCompleted sets this flag before the server list is parsed. It therefore
        ''' records that the stream arrived, not that the parse succeeded.
        ''' </summary>
        Private _isPackageLoaded As Boolean
        Private _clientSession As MapServiceClient
        ''' <summary>
        ''' This field holds a type generated from the WCF service reference. It stays Nothing until
        ''' a captcha image has been stored in it.
        ''' </summary>
        Private _currentImageData As ServiceReference1.CaptchaImage
        ''' <summary>
        ''' Each System.Threading.Timer is paired with its callback delegate. Keeping both in fields
        ''' keeps them reachable, so the garbage collector cannot reclaim a running timer. The
        ''' callbacks run on thread-pool threads, not on the UI thread.
        ''' </summary>
        Private _keepAliveTimer As System.Threading.Timer
        Private _keepAliveCallback As System.Threading.TimerCallback
        Private _keepAliveTimer2 As System.Threading.Timer
        Private _keepAliveCallback2 As System.Threading.TimerCallback
        Private _loginSession As NetworkSession
        ''' <summary>
        ''' Controller is a public field, so any other class can read or replace the session at any
        ''' time without this page being notified.
        ''' </summary>
        Public Controller As ProtocolSession
        Private _hasPendingChanges As Boolean
        Private _isPasteReady As Boolean
        Private _loginState As NameCallback
        Private _chatState As IdStringCallback
        ''' <summary>
        ''' As a UInteger this value ranges from 0 to 4294967295, and it starts at 0.
        ''' </summary>
        Private _pendingId As UInteger
        ''' <summary>
        ''' ContentGrid3 is public and not declared WithEvents, so no Handles clause can attach to
        ''' its events. Unlike the Friend controls below, code outside the assembly can reassign it.
        ''' </summary>
        Public ContentGrid3 As Grid
        ''' <summary>
        ''' The control fields from here on are declared WithEvents so that handlers can bind to
        ''' them with Handles clauses. They are Nothing until assigned, and reassigning one moves
        ''' its bindings to the new control.
        ''' </summary>
        Friend WithEvents mp As UserControl
        Friend WithEvents LayoutRoot As Grid
        Friend WithEvents Image1 As Image
        Friend WithEvents logo As Image
        Friend WithEvents Button49 As Button
        Friend WithEvents Button53 As Button
        Friend WithEvents Button57 As Button
        Friend WithEvents Image2 As Image
        Friend WithEvents Button32 As Button
        Friend WithEvents AboutButton32 As Button
        Friend WithEvents status As Grid
        Friend WithEvents statusLabel As Label
        Friend WithEvents TextBox1 As TextBox
        Friend WithEvents loginpanel As Grid
        Friend WithEvents Button1 As Button
        Friend WithEvents TextBox2 As TextBox
        Friend WithEvents Label6 As Label
        Friend WithEvents Label7 As Label
        Friend WithEvents PasswordBox1 As PasswordBox
        Friend WithEvents imgCaptcha As Image
        Friend WithEvents Button41 As Button
        Friend WithEvents TextBox13 As TextBox
        Friend WithEvents LoginServerIndex As ComboBox
        Friend WithEvents chat As Grid
        Friend WithEvents OffLineModeButton As OffLineMode
        Friend WithEvents TabControl4 As TabControl
        Friend WithEvents AllItemsTab As TabItem
        Friend WithEvents RichTextBox1 As RichTextBox
        Friend WithEvents trade As TabItem
        Friend WithEvents RichTextBox2 As RichTextBox
        Friend WithEvents party As TabItem
        Friend WithEvents RichTextBox3 As RichTextBox
        Friend WithEvents clan As TabItem
        Friend WithEvents RichTextBox4 As RichTextBox
        Friend WithEvents alliance As TabItem
        Friend WithEvents RichTextBox5 As RichTextBox
        Friend WithEvents sys As TabItem
        Friend WithEvents RichTextBox6 As RichTextBox
        Friend WithEvents TextBox3 As TextBox
        Friend WithEvents TabControl1 As TabControl
        Friend WithEvents TabItem1 As TabItem
        Friend WithEvents DataGrid1 As DataGrid
        Friend WithEvents gg11 As DataGridTextColumn
        Friend WithEvents gg12 As DataGridTextColumn
        Friend WithEvents gg13 As DataGridTextColumn
        Friend WithEvents Label1 As Label
        Friend WithEvents DataGrid2 As DataGrid
        Friend WithEvents gg1 As DataGridTextColumn
        Friend WithEvents gg2 As DataGridTextColumn
        Friend WithEvents gg3 As DataGridTextColumn
        Friend WithEvents Label2 As Label
        Friend WithEvents TextBox4 As TextBox
        Friend WithEvents Label3 As Label
        Friend WithEvents Button4 As Button
        Friend WithEvents Button5 As Button
        Friend WithEvents Button6 As Button
        Friend WithEvents Button7 As Button
        Friend WithEvents TextBox5 As TextBox
        Friend WithEvents TextBox6 As TextBox
        Friend WithEvents Label5 As Label
        Friend WithEvents Label4 As Label
        Friend WithEvents CheckBox11 As CheckBox
        Friend WithEvents ComboBox1 As ComboBox
        Friend WithEvents ProgressBar5 As ProgressBar
        Friend WithEvents Request As Grid
        Friend WithEvents Border3 As Border
        Friend WithEvents ok As Button
        Friend WithEvents message As TextBlock
        Friend WithEvents cancel As Button
        Friend WithEvents ProgressBar2 As ProgressBar
        Friend WithEvents TabControl2 As TabControl
        Friend WithEvents TabItem2 As TabItem
        Friend WithEvents DataGrid3 As DataGrid
        Friend WithEvents gg4 As DataGridTextColumn
        Friend WithEvents gg5 As DataGridTextColumn
        Friend WithEvents gg6 As DataGridTextColumn
        Friend WithEvents Label8 As Label
        Friend WithEvents DataGrid4 As DataGrid
        Friend WithEvents gg7 As DataGridTextColumn
        Friend WithEvents gg8 As DataGridTextColumn
        Friend WithEvents Label9 As Label
        Friend WithEvents Button13 As Button
        Friend WithEvents Button14 As Button
        Friend WithEvents Button15 As Button
        Friend WithEvents Label10 As Label
        Friend WithEvents DataGrid5 As DataGrid
        Friend WithEvents gg9 As DataGridTextColumn
        Friend WithEvents gg10 As DataGridTextColumn
        Friend WithEvents ProgressBar6 As ProgressBar
        Friend WithEvents TabControl3 As TabControl
        Friend WithEvents TabItem3 As TabItem
        Friend WithEvents DataGrid6 As DataGrid
        Friend WithEvents DataGridTextColumn1 As DataGridTextColumn
        Friend WithEvents DataGridTextColumn2 As DataGridTextColumn
        Friend WithEvents DataGridTextColumn3 As DataGridTextColumn
        Friend WithEvents Label15 As Label
        Friend WithEvents Button45 As Button
        Friend WithEvents Button51 As Button
        Friend WithEvents ProgressBar4 As ProgressBar
        Friend WithEvents Button54 As Button
        Friend WithEvents Button34 As Button
        Friend WithEvents Manufacture As Grid
        Friend WithEvents Border6 As Border
        Friend WithEvents Button35 As Button
        Friend WithEvents Button36 As Button
        Friend WithEvents Button46 As Button
        Friend WithEvents chatmenu As Grid
        Friend WithEvents Border9 As Border
        Friend WithEvents Button47 As Button
        Friend WithEvents CheckBox1 As CheckBox
        Friend WithEvents CheckBox2 As CheckBox
        Friend WithEvents CheckBox3 As CheckBox
        Friend WithEvents CheckBox4 As CheckBox
        Friend WithEvents CheckBox5 As CheckBox
        Friend WithEvents CheckBox6 As CheckBox
        Friend WithEvents CheckBox7 As CheckBox
        Friend WithEvents CheckBox8 As CheckBox
        Friend WithEvents CheckBox9 As CheckBox
        Friend WithEvents CheckBox10 As CheckBox
        Friend WithEvents Button48 As Button
        Friend WithEvents CheckBox12 As CheckBox
        Friend WithEvents CheckBox13 As CheckBox
        Friend WithEvents Button58 As Button
        Friend WithEvents panelServChars As Grid
        Friend WithEvents ListBox1 As ListBox
        Friend WithEvents Button9 As Button
        Friend WithEvents MsgBox As Grid
        Friend WithEvents Border1 As Border
        Friend WithEvents Button10 As Button
        Friend WithEvents TextBlock1 As TextBlock
        Friend WithEvents Button42 As Button
        Friend WithEvents DisconnectedB As Button
        Friend WithEvents Button31 As Button
        Friend WithEvents TextBox8 As TextBox
        Friend WithEvents About As Grid
        Friend WithEvents AboutBorder3 As Border
        Friend WithEvents Aboutok As Button
        Friend WithEvents Aboutmessage As TextBlock
        Friend WithEvents TextBlock4 As TextBlock
        Friend WithEvents TextBlock5 As TextBlock
        Friend WithEvents TextBlock7 As TextBlock
        Friend WithEvents TextBox11 As TextBox
        Friend WithEvents TextBox12 As TextBox
        Friend WithEvents Label16 As Label
        Friend WithEvents nameGrid1 As Grid
        Friend WithEvents Label11 As Label
        Friend WithEvents namechar As TextBlock
        Friend WithEvents Label12 As Label
        Friend WithEvents TextBlock6 As TextBlock
        Friend WithEvents ProgressBar3 As ProgressBar
        Friend WithEvents tradecfg As Grid
        Friend WithEvents Border7 As Border
        Friend WithEvents TextBox9 As TextBox
        Friend WithEvents Button38 As Button
        Friend WithEvents TextBox10 As TextBox
        Friend WithEvents Button39 As Button
        Friend WithEvents Label13 As Label
        Friend WithEvents Label14 As Label
        Friend WithEvents Button55 As Button
        Friend WithEvents Button56 As Button
        Friend WithEvents UserCommand As Grid
        Friend WithEvents Border5 As Border
        Friend WithEvents Button16 As Button
        Friend WithEvents Button17 As Button
        Friend WithEvents Button18 As Button
        Friend WithEvents Button19 As Button
        Friend WithEvents Button20 As Button
        Friend WithEvents Button21 As Button
        Friend WithEvents Button22 As Button
        Friend WithEvents Button23 As Button
        Friend WithEvents Button24 As Button
        Friend WithEvents Button25 As Button
        Friend WithEvents Button26 As Button
        Friend WithEvents Button27 As Button
        Friend WithEvents Button33 As Button
        Friend WithEvents msggrid As Grid
        Friend WithEvents Border4 As Border
        Friend WithEvents Button28 As Button
        Friend WithEvents TextBlock3 As TextBlock
        Friend WithEvents Button29 As Button
        Friend WithEvents TextBox7 As TextBox
        Friend WithEvents Button37 As Button
        Friend WithEvents Button40 As Button
        Friend WithEvents actions As Grid
        Friend WithEvents Border8 As Border
        Friend WithEvents Button43 As Button
        Friend WithEvents Button2 As Button
        Friend WithEvents Button3 As Button
        Friend WithEvents Button8 As Button
        Friend WithEvents Button11 As Button
        Friend WithEvents Button12 As Button
        Friend WithEvents Button30 As Button
        Friend WithEvents Button44 As Button
        Friend WithEvents Button50 As Button
        Friend WithEvents Button52 As Button
        Friend WithEvents Button62 As Button
        Friend WithEvents MailButton As Button
        Friend WithEvents scriptButton As Button
        Friend WithEvents Button59 As Button
        Friend WithEvents lock As Grid
        Friend WithEvents loginProcess As Grid
        Friend WithEvents Border2 As Border
        Friend WithEvents ProgressBar1 As ProgressBar
        Friend WithEvents TextBlock2 As TextBlock
        ''' <summary>
        ''' This flag starts as False like every Boolean field here.
        ''' </summary>
        Private _isInitialized As Boolean

        ''' <summary>
        ''' Handles completion of the resource download. On success it stores the downloaded stream
        ''' for ImageResourceLoader and marks the data as present. In every case it detaches itself
        ''' from the WebClient and then calls EnableLoginControls, so login setup continues even
        ''' when the download fails.
        ''' </summary>
        Public Sub OnDataDownloadCompleted(ByVal b As Object, ByVal c As System.Net.OpenReadCompletedEventArgs)
            ' The cancelled-or-error test must come before c.Result is read, because reading
            ' Result on a cancelled or failed operation throws. Or evaluates both sides, which is
            ' harmless here because both are plain property reads.
            If c.Cancelled = True Or Not c.Error Is Nothing Then
            Else
                ' Both fields receive the same Stream object, so they share one read position. If
                ' a reader through one field consumes 100 bytes, a reader through the other field
                ' starts at position 100.
                ImageResourceLoader._primaryStream = c.Result
                ImageResourceLoader._secondaryStream = c.Result
                _isDataDownloaded = True
            End If
            ' The sender is the WebClient that raised OpenReadCompleted. The cast recovers it so
            ' the handlers can be removed from that specific client.
            Dim request As WebClient = TryCast(b, WebClient)

            ' Both the progress handler and this completion handler are detached. A reused
            ' WebClient therefore will not call back into this page for a later request, and the
            ' WebClient's references to this page are released.
            RemoveHandler request.DownloadProgressChanged, AddressOf OnDownloadProgress
            RemoveHandler request.OpenReadCompleted, AddressOf OnDataDownloadCompleted
            ' This call runs on success and on failure alike. The outcome is carried only by
            ' _isDataDownloaded.
            EnableLoginControls()
        End Sub

        ''' <summary>
        ''' Handles completion of the server-list download. On success it parses the stream into a
        ''' ServerEntryList and gives it to the active profile. It then detaches itself and calls
        ''' EnableLoginControls, the same final step as OnDataDownloadCompleted.
        ''' </summary>
        Public Sub OnPackageDownloadCompleted(ByVal b As Object, ByVal c As System.Net.OpenReadCompletedEventArgs)
            ' As in the resource handler, this guard keeps c.Result from being read after a
            ' cancellation or error, which would throw.
            If c.Cancelled = True Or Not c.Error Is Nothing Then
            Else
                ' The flag is set before parsing. If FromStream throws, _isPackageLoaded is
                ' already True, and the handler removal and EnableLoginControls below are not
                ' reached.
                _isPackageLoaded = True
                ' FromStream reads the server entries from the downloaded stream, and
                ' SetServerEntries hands the result to ClientState.ActiveProfile. Every part of
                ' the client that reads the active profile then sees this list.
                ClientState.ActiveProfile.SetServerEntries(ServerEntryList.FromStream(c.Result))
            End If
            Dim request As WebClient = TryCast(b, WebClient)

            ' Only the completion handler is removed here. No DownloadProgressChanged handler is
            ' detached for this download.
            RemoveHandler request.OpenReadCompleted, AddressOf OnPackageDownloadCompleted
            ' Both download handlers end with this call, so EnableLoginControls runs once for each
            ' finished download. The two flags tell it which of the two downloads actually
            ' succeeded.
            EnableLoginControls()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub InitializeComponent()
            If _isInitialized Then
                Return
            End If
            _isInitialized = True
            System.Windows.Application.LoadComponent(Me, New System.Uri("/lineage2_sl;component/MainPage.xaml", System.UriKind.Relative))
            Me.mp = CType(Me.FindName("mp"), UserControl)
            Me.RootControl = CType(Me.FindName("mp"), UserControl)
            Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Grid)
            Me.Button49 = CType(Me.FindName("Button49"), Button)
            Me.InstallButton = CType(Me.FindName("Button49"), Button)
            Me.Button53 = CType(Me.FindName("Button53"), Button)
            Me.NavigateButton = CType(Me.FindName("Button53"), Button)
            Me.Button57 = CType(Me.FindName("Button57"), Button)
            Me.WebsiteButton = CType(Me.FindName("Button57"), Button)
            Me.loginpanel = CType(Me.FindName("loginpanel"), Grid)
            Me.ServerGrid = CType(Me.FindName("loginpanel"), Grid)
            Me.LoginServerIndex = CType(Me.FindName("LoginServerIndex"), ComboBox)
            Me.chat = CType(Me.FindName("chat"), Grid)
            Me.OptionsGrid = CType(Me.FindName("chat"), Grid)
            Me.TabControl4 = CType(Me.FindName("TabControl4"), TabControl)
            Me.MainTabs = CType(Me.FindName("TabControl4"), TabControl)
            Me.AllItemsTab = CType(Me.FindName("AllItemsTab"), TabItem)
            Me.RichTextBox1 = CType(Me.FindName("RichTextBox1"), RichTextBox)
            Me.ChatTextBox = CType(Me.FindName("RichTextBox1"), RichTextBox)
            Me.trade = CType(Me.FindName("trade"), TabItem)
            Me.ItemsTab = CType(Me.FindName("trade"), TabItem)
            Me.RichTextBox2 = CType(Me.FindName("RichTextBox2"), RichTextBox)
            Me.ChatHistoryBox = CType(Me.FindName("RichTextBox2"), RichTextBox)
            Me.party = CType(Me.FindName("party"), TabItem)
            Me.SettingsTab = CType(Me.FindName("party"), TabItem)
            Me.RichTextBox3 = CType(Me.FindName("RichTextBox3"), RichTextBox)
            Me.SystemLogBox = CType(Me.FindName("RichTextBox3"), RichTextBox)
            Me.clan = CType(Me.FindName("clan"), TabItem)
            Me.HelpTab = CType(Me.FindName("clan"), TabItem)
            Me.RichTextBox4 = CType(Me.FindName("RichTextBox4"), RichTextBox)
            Me.NoticeBox = CType(Me.FindName("RichTextBox4"), RichTextBox)
            Me.alliance = CType(Me.FindName("alliance"), TabItem)
            Me.CtlTabItem5 = CType(Me.FindName("alliance"), TabItem)
            Me.RichTextBox5 = CType(Me.FindName("RichTextBox5"), RichTextBox)
            Me.CtlRichTextBox5 = CType(Me.FindName("RichTextBox5"), RichTextBox)
            Me.sys = CType(Me.FindName("sys"), TabItem)
            Me.CtlTabItem6 = CType(Me.FindName("sys"), TabItem)
            Me.RichTextBox6 = CType(Me.FindName("RichTextBox6"), RichTextBox)
            Me.CtlRichTextBox6 = CType(Me.FindName("RichTextBox6"), RichTextBox)
            Me.TextBox3 = CType(Me.FindName("TextBox3"), TextBox)
            Me.CtlTextBox4 = CType(Me.FindName("TextBox3"), TextBox)
            Me.TextBox4 = CType(Me.FindName("TextBox4"), TextBox)
            Me.CtlTextBox5 = CType(Me.FindName("TextBox4"), TextBox)
            Me.CheckBox11 = CType(Me.FindName("CheckBox11"), CheckBox)
            Me.CtlCheckBox1 = CType(Me.FindName("CheckBox11"), CheckBox)
            Me.ComboBox1 = CType(Me.FindName("ComboBox1"), ComboBox)
            Me.CtlComboBox1 = CType(Me.FindName("ComboBox1"), ComboBox)
            Me.TabControl2 = CType(Me.FindName("TabControl2"), TabControl)
            Me.CtlTabControl3 = CType(Me.FindName("TabControl2"), TabControl)
            Me.TabItem2 = CType(Me.FindName("TabItem2"), TabItem)
            Me.CtlTabItem7 = CType(Me.FindName("TabItem2"), TabItem)
            Me.DataGrid3 = CType(Me.FindName("DataGrid3"), DataGrid)
            Me.CtlDataGrid3 = CType(Me.FindName("DataGrid3"), DataGrid)
            Me.gg4 = CType(Me.FindName("gg4"), DataGridTextColumn)
            Me.CtlDataGridTextColumn10 = CType(Me.FindName("gg4"), DataGridTextColumn)
            Me.gg5 = CType(Me.FindName("gg5"), DataGridTextColumn)
            Me.CtlDataGridTextColumn11 = CType(Me.FindName("gg5"), DataGridTextColumn)
            Me.gg6 = CType(Me.FindName("gg6"), DataGridTextColumn)
            Me.CtlDataGridTextColumn12 = CType(Me.FindName("gg6"), DataGridTextColumn)
            Me.TabControl3 = CType(Me.FindName("TabControl3"), TabControl)
            Me.CtlTabControl4 = CType(Me.FindName("TabControl3"), TabControl)
            Me.TabItem3 = CType(Me.FindName("TabItem3"), TabItem)
            Me.CtlTabItem8 = CType(Me.FindName("TabItem3"), TabItem)
            Me.DataGrid6 = CType(Me.FindName("DataGrid6"), DataGrid)
            Me.CtlDataGrid6 = CType(Me.FindName("DataGrid6"), DataGrid)
            Me.DataGridTextColumn1 = CType(Me.FindName("DataGridTextColumn1"), DataGridTextColumn)
            Me.DataGridTextColumn2 = CType(Me.FindName("DataGridTextColumn2"), DataGridTextColumn)
            Me.DataGridTextColumn3 = CType(Me.FindName("DataGridTextColumn3"), DataGridTextColumn)
            Me.Button51 = CType(Me.FindName("Button51"), Button)
            Me.CtlButton18 = CType(Me.FindName("Button51"), Button)
            Me.Button54 = CType(Me.FindName("Button54"), Button)
            Me.CtlButton19 = CType(Me.FindName("Button54"), Button)
            Me.chatmenu = CType(Me.FindName("chatmenu"), Grid)
            Me.CtlGrid5 = CType(Me.FindName("chatmenu"), Grid)
            Me.CheckBox1 = CType(Me.FindName("CheckBox1"), CheckBox)
            Me.CtlCheckBox2 = CType(Me.FindName("CheckBox1"), CheckBox)
            Me.CheckBox2 = CType(Me.FindName("CheckBox2"), CheckBox)
            Me.CtlCheckBox3 = CType(Me.FindName("CheckBox2"), CheckBox)
            Me.CheckBox3 = CType(Me.FindName("CheckBox3"), CheckBox)
            Me.CtlCheckBox4 = CType(Me.FindName("CheckBox3"), CheckBox)
            Me.CheckBox4 = CType(Me.FindName("CheckBox4"), CheckBox)
            Me.CtlCheckBox5 = CType(Me.FindName("CheckBox4"), CheckBox)
            Me.CheckBox5 = CType(Me.FindName("CheckBox5"), CheckBox)
            Me.CtlCheckBox6 = CType(Me.FindName("CheckBox5"), CheckBox)
            Me.CheckBox6 = CType(Me.FindName("CheckBox6"), CheckBox)
            Me.CtlCheckBox7 = CType(Me.FindName("CheckBox6"), CheckBox)
            Me.CheckBox7 = CType(Me.FindName("CheckBox7"), CheckBox)
            Me.CtlCheckBox8 = CType(Me.FindName("CheckBox7"), CheckBox)
            Me.CheckBox8 = CType(Me.FindName("CheckBox8"), CheckBox)
            Me.FirstOptionCheckBox = CType(Me.FindName("CheckBox8"), CheckBox)
            Me.CheckBox9 = CType(Me.FindName("CheckBox9"), CheckBox)
            Me.SecondOptionCheckBox = CType(Me.FindName("CheckBox9"), CheckBox)
            Me.CheckBox10 = CType(Me.FindName("CheckBox10"), CheckBox)
            Me.ThirdOptionCheckBox = CType(Me.FindName("CheckBox10"), CheckBox)
            Me.Button48 = CType(Me.FindName("Button48"), Button)
            Me.FirstActionButton = CType(Me.FindName("Button48"), Button)
            Me.CheckBox12 = CType(Me.FindName("CheckBox12"), CheckBox)
            Me.FourthOptionCheckBox = CType(Me.FindName("CheckBox12"), CheckBox)
            Me.CheckBox13 = CType(Me.FindName("CheckBox13"), CheckBox)
            Me.FifthOptionCheckBox = CType(Me.FindName("CheckBox13"), CheckBox)
            Me.Button58 = CType(Me.FindName("Button58"), Button)
            Me.SecondActionButton = CType(Me.FindName("Button58"), Button)
            Me.Label16 = CType(Me.FindName("Label16"), Label)
            Me.ClickableLabel = CType(Me.FindName("Label16"), Label)
            Me.tradecfg = CType(Me.FindName("tradecfg"), Grid)
            Me.FooterGrid = CType(Me.FindName("tradecfg"), Grid)
            Me.TextBox9 = CType(Me.FindName("TextBox9"), TextBox)
            Me.FourthInputTextBox = CType(Me.FindName("TextBox9"), TextBox)
            Me.TextBox10 = CType(Me.FindName("TextBox10"), TextBox)
            Me.FifthInputTextBox = CType(Me.FindName("TextBox10"), TextBox)
            Me.Button55 = CType(Me.FindName("Button55"), Button)
            Me.EleventhActionButton = CType(Me.FindName("Button55"), Button)
            Me.Button56 = CType(Me.FindName("Button56"), Button)
            Me.TwelfthActionButton = CType(Me.FindName("Button56"), Button)
            Me.actions = CType(Me.FindName("actions"), Grid)
            Me.HeaderGrid = CType(Me.FindName("actions"), Grid)
            Me.Button50 = CType(Me.FindName("Button50"), Button)
            Me.Button52 = CType(Me.FindName("Button52"), Button)
            Me.Button62 = CType(Me.FindName("Button62"), Button)
            Me.MailButton = CType(Me.FindName("MailButton"), Button)
            Me.scriptButton = CType(Me.FindName("scriptButton"), Button)
            Me.Button59 = CType(Me.FindName("Button59"), Button)
            Me.lock = CType(Me.FindName("lock"), Grid)
            Me.loginProcess = CType(Me.FindName("loginProcess"), Grid)
            Me.ProgressBar1 = CType(Me.FindName("ProgressBar1"), ProgressBar)
            Me.TextBlock2 = CType(Me.FindName("TextBlock2"), TextBlock)
        End Sub
    End Class
End Namespace
