' Starts the application by registering and initializing a localized strings resource, setting
' MainPage as the root visual and running an IInitializer host. When running out of browser, that
' host hooks the main window's closing event to MainPage. Unhandled exceptions stop music,
' uninitialize the protocol session and are marked handled; in non-debug builds with no debugger
' attached, they are also reported to the hosting page by script.
Imports System.Windows
Imports ___zalroto

Namespace lineage2_sl
Partial Public NotInheritable Class App
    Inherits Application
    Private _host As IInitializer

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Resources.Add(StringDecoder.Decode(""), ClientState.LocalizedStrings)

        ClientState.LocalizedStrings.Initialize(StringDecoder.Decode(""))

        ' RootVisual must be set before the host initializes, because
        ' WindowCloseHandler.Initialize casts RootVisual to MainPage.
        RootVisual = New MainPage()
        _host = New OutOfBrowserHost()
        _host.Initialize()
    End Sub

    Private Sub Application_Exit(sender As Object, e As EventArgs) Handles Me.Exit

    End Sub

    ''' <summary>
    ''' Marking the exception handled keeps the runtime from shutting the application down. The
    ''' report is queued on the dispatcher and runs after this handler returns.
    ''' </summary>
    Private Sub Application_UnhandledException(sender As Object, e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
        NetworkSession.StopMusic()

        ProtocolSession.uninit()

#If DEBUG = 0 Then
        If System.Diagnostics.Debugger.IsAttached = False Then
            System.Windows.Deployment.Current.Dispatcher.BeginInvoke( _
                New Action(Of ApplicationUnhandledExceptionEventArgs)(AddressOf ReportErrorToDOM), _
                e)
        End If
#End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Double quotes in the message and stack trace become single quotes, and a second substring is
    ''' replaced, so the text can sit inside the script literal. Any failure while building or
    ''' evaluating the script is swallowed.
    ''' </summary>
    Private Sub ReportErrorToDOM(e As ApplicationUnhandledExceptionEventArgs)
        Try
            Dim doc As String = e.ExceptionObject.Message + e.ExceptionObject.StackTrace
            doc = doc.Replace(""""c, "'"c).Replace(StringDecoder.Decode("25"), StringDecoder.Decode("cQ"))

            System.Windows.Browser.HtmlPage.Window.Eval( _
                  StringDecoder.Decode("KWMPH" + ChrW(31) + "QZH" + ChrW(31) + "zMMPM" + ChrW(23) + ChrW(29) + "jQW^Q[SZ[" + ChrW(31) + "zMMPM" + ChrW(31) + "VQ" + ChrW(31) + "lVSIZMSVXWK" + ChrW(31) + "~OOSV\^KVPQ" + ChrW(31)) + _
                    doc + _
                  StringDecoder.Decode(""))
        Catch
        End Try
    End Sub

    Partial Public NotInheritable Class WindowCloseHandler
        Implements IInitializer

        Friend WithEvents _application As Application
        Friend WithEvents _mainWindow As Window

        ''' <summary>
        ''' Captures the application and its main window once, at construction. OutOfBrowserHost
        ''' creates this handler only when the application runs out of browser.
        ''' </summary>
        Public Sub New()
            _application = Application.Current
            _mainWindow = _application.MainWindow
        End Sub

        Public Sub Initialize() Implements IInitializer.Initialize
            AddHandler _mainWindow.Closing, AddressOf CType(_application.RootVisual, MainPage).OnWindowClosing
        End Sub
    End Class

    Public NotInheritable Class ScriptableRegistration
        Implements IInitializer

        Private _scriptableName As String

        Public Sub New()
            _scriptableName = StringDecoder.Decode("")
        End Sub

        ''' <summary>
        ''' Registers this object so page script can reach it under _scriptableName, then evaluates
        ''' a script in the browser window.
        ''' </summary>
        Public Sub Initialize() Implements IInitializer.Initialize
            System.Windows.Browser.HtmlPage.RegisterScriptableObject(_scriptableName, Me)
            Dim parentId As String = System.Windows.Browser.HtmlPage.Plugin.Parent.Id
            Dim script As String = String.Format(StringDecoder.Decode(""), parentId, _scriptableName)
            script = StringDecoder.Decode("HVQ[PH" + ChrW(17) + "PQ]ZYPMZJQSP^[" + ChrW(31) + ChrW(2) + ChrW(31) + "YJQ\KVPQ" + ChrW(23) + ChrW(22) + ChrW(31) + "D" + ChrW(31) + "MZKJMQ" + ChrW(31) + ChrW(24) + "~MZ" + ChrW(31) + "FPJ" + ChrW(31) + "LJMZ" + ChrW(31) + "FPJ" + ChrW(31) + "H^QK" + ChrW(31) + "KP" + ChrW(31) + "\SPLZ" + ChrW(31) + "sVQZ^XZ" + ChrW(13) + ChrW(31) + "ls" + ChrW(31) + "kM^[ZM" + ChrW(0) + ChrW(24) + ChrW(31) + ChrW(4) + ChrW(31) + "B" + ChrW(4))
            System.Windows.Browser.HtmlPage.Window.Eval(script)
        End Sub
    End Class

    Public NotInheritable Class OutOfBrowserHost
        Implements IInitializer

        Private _handler As IInitializer

        ''' <summary>
        ''' _handler is set only out of browser, and Initialize checks the same flag, so in browser
        ''' the handler is never called.
        ''' </summary>
        Public Sub New()
            If Application.Current.IsRunningOutOfBrowser Then
                _handler = New WindowCloseHandler()
            End If
        End Sub

        Public Sub Initialize() Implements IInitializer.Initialize
            If Application.Current.IsRunningOutOfBrowser Then
                _handler.Initialize()
            End If
        End Sub
    End Class

    Public Interface IInitializer
        Sub Initialize()
    End Interface
End Class
End Namespace
