''' <summary>
''' Each test starts the app through TestApp.Start and checks the page that becomes the root visual.
''' The checks cover its named elements, the server list filled from the site folder's files, and
''' start-up with those files missing. They also cover the remembered server choice, the install
''' button and the prompt before an out-of-browser window closes. Every test except the server
''' choice one expects no recorded error.
''' </summary>
Public Class StartupTests
    <Fact>
    Public Sub StartupShowsMainPageWithItsElements()
        Dim page As MainPage = TestApp.Start()
        Assert.Same(page, Application.Current.RootVisual)
        Assert.Same(page, page.FindName("mp"))
        Assert.IsType(Of ComboBox)(page.FindName("LoginServerIndex"))
        Assert.Same(page.Button48, page.FirstActionButton)
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub DownloadsFillAndEnableServerList()
        Dim page As MainPage = TestApp.Start()
        Assert.Equal({"Test server", "Second server"}, page.LoginServerIndex.ItemsSource)
        Assert.True(page.LoginServerIndex.IsEnabled)
        Assert.Equal(0, page.LoginServerIndex.SelectedIndex)
        Assert.Equal("ru", ClientState.ActiveProfile(1).Language)
        ' The progress bar ends at 8 with Downloading shown, while the login overlay is already
        ' collapsed.
        Assert.Equal(8.0, page.ProgressBar1.Value)
        Assert.Equal("Downloading", page.TextBlock2.Text)
        Assert.Equal(Visibility.Collapsed, page.loginProcess.Visibility)
        Assert.Equal(New Uri(TestApp.SiteFolder).AbsoluteUri, ClientState.ResourceKey)
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub MissingFilesStillEndTheStartUp()
        ' An empty temp folder has none of the site files. The server list stays disabled, yet
        ' start-up still hides the login overlay without an error.
        Dim page As MainPage = TestApp.Start(IO.Directory.CreateTempSubdirectory().FullName)
        Assert.False(page.LoginServerIndex.IsEnabled)
        Assert.Equal(Visibility.Collapsed, page.loginProcess.Visibility)
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub ServerChoiceIsRememberedThenBlankFileNameFails()
        Dim page As MainPage = TestApp.Start()
        ' Choosing server 1 is stored at once. It then fails with an ArgumentException about a
        ' blank file name, echoed as an eval line. This leaves the mail button hidden and the
        ' flags at 0 until server 0 is chosen again.
        page.LoginServerIndex.SelectedIndex = 1
        Windows.Threading.Dispatcher.ProcessQueue(50)
        Assert.Equal(1, ClientState.LoginServerIndex)
        Assert.Equal(Visibility.Collapsed, page.MailButton.Visibility)
        Assert.Equal(0, ClientState.ClientFlags)
        Assert.Contains("valid file name", Assert.IsType(Of ArgumentException)(Assert.Single(TestApp.Errors)).Message)
        Assert.Contains(TestApp.Output, Function(l) l.StartsWith("eval ") AndAlso l.Contains("valid file name"))
        page.LoginServerIndex.SelectedIndex = 0
        Assert.Equal(Visibility.Visible, page.MailButton.Visibility)
    End Sub

    <Fact>
    Public Sub InstallHidesButtonAndTellsWhenInstalled()
        Dim page As MainPage = TestApp.Start()
        Dim shown As New List(Of String)
        MessageBox.Answer = Function(t, c, b)
                                shown.Add(t)
                                Return MessageBoxResult.OK
                            End Function
        ' The first click only hides the button; the second shows exactly one message.
        page.Button49.PerformClick()
        Assert.Equal(Visibility.Collapsed, page.Button49.Visibility)
        Assert.Empty(shown)
        page.Button49.PerformClick()
        Assert.Single(shown)
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub ClosingOutOfBrowserAsksFirst()
        TestApp.Start(outOfBrowser:=True)
        Dim answer As MessageBoxResult = MessageBoxResult.Cancel
        MessageBox.Answer = Function(t, c, b) answer
        ' RaiseClosing returns whether the window may close: false after a Cancel answer, true
        ' after OK.
        Assert.False(Application.Current.MainWindow.RaiseClosing())
        answer = MessageBoxResult.OK
        Assert.True(Application.Current.MainWindow.RaiseClosing())
        Assert.Empty(TestApp.Errors)
    End Sub
End Class
