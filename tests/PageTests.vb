Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class PageTests
    ''' <summary>
    ''' A mouse press on the sys tab shows the chat filter menu and keeps the actions menu hidden. A
    ''' release on LayoutRoot then shows the actions menu.
    ''' </summary>
    <Fact>
    Public Sub PageClickOpensActionsMenuAndSystemTabOpensChatFilterMenu()
        Dim page As MainPage = TestApp.Start()
        page.sys.RaiseMouseLeftButtonDown(0, 0)
        Assert.Equal(Visibility.Visible, page.chatmenu.Visibility)
        Assert.Equal(Visibility.Collapsed, page.actions.Visibility)
        page.LayoutRoot.RaiseMouseLeftButtonUp(0, 0)
        Assert.Equal(Visibility.Visible, page.actions.Visibility)
    End Sub

    <Fact>
    Public Sub SaveSettingsWritesEachTabsFilterToTheSettingsFileAndTabsGetThemBack()
        Dim page As MainPage = TestApp.Start()
        ' Both filter values start at zero, so the saved numbers come only from the clicks below.
        ClientState.BinaryValue02 = 0 : ClientState.BinaryValue03 = 0
        page.sys.RaiseMouseLeftButtonDown(0, 0)
        page.MainTabs.SelectedIndex = 1
        page.CheckBox1.PerformClick() : page.CheckBox13.PerformClick()
        ' Button48 saves the filter of the selected tab and hides the chat menu. Tab 2 then shows
        ' its own boxes, so CheckBox1 is unchecked there.
        page.Button48.PerformClick()
        Assert.Equal(Visibility.Collapsed, page.chatmenu.Visibility)
        page.MainTabs.SelectedIndex = 2
        Assert.False(page.CheckBox1.IsChecked)
        page.CheckBox3.PerformClick()
        page.Button48.PerformClick()
        Dim lines() As String
        Using store = IsolatedStorageFile.GetUserStoreForApplication(), reader As New StreamReader(store.OpenFile("\PQYVX" & ChrW(16) & "R^VQ" & ChrW(17) & "[^K", FileMode.Open))
            lines = reader.ReadToEnd().Split(New String() {Environment.NewLine}, StringSplitOptions.None)
        End Using
        ' 2560 is 2048 + 512, bits 11 and 9 from the two boxes ticked on tab 1, and 128 is bit 7
        ' from CheckBox3 on tab 2.
        Assert.Equal({"2560", "128"}, lines.Skip(1).Take(2))
        ' From the seventh line on come the server count 2, both server names and False.
        ' StringSplitOptions.None keeps the empty entry after the final newline.
        Assert.Equal({"2", "Test server", "Second server", "False", ""}, lines.Skip(6))
        page.MainTabs.SelectedIndex = 1
        Assert.True(page.CheckBox1.IsChecked AndAlso page.CheckBox13.IsChecked AndAlso Not page.CheckBox3.IsChecked)
    End Sub

    <Fact>
    Public Sub EachFilterBitComesBackThroughItsBoxAndOtherTabIndexesChangeNothing()
        Dim page As MainPage = TestApp.Start()
        ' Each of the 12 bits 0 to 11 must pass through its box on tab 1 and be saved back
        ' unchanged. Switching to tab 0 between rounds makes tab 1 load the new value when it is
        ' selected again.
        For bit As Integer = 0 To 11
            ClientState.BinaryValue02 = 1L << bit
            page.MainTabs.SelectedIndex = 1
            page.Button48.PerformClick()
            Assert.Equal(1L << bit, ClientState.BinaryValue02)
            page.MainTabs.SelectedIndex = 0
        Next
        ' With no tab selected, saving must raise no error.
        page.MainTabs.SelectedIndex = -1
        page.Button48.PerformClick()
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub ChatTabPutsItsPrefixAndLongMessageTurnsRed()
        Dim page As MainPage = TestApp.Start()
        page.MainTabs.SelectedIndex = 2
        ' Tab 2 writes ChrW(28) and tab 1 ChrW(20) as the prefix, tab 5 clears the box, and tab 3
        ' leaves typed text as it is.
        Assert.Equal(ChrW(28), page.TextBox3.Text)
        page.MainTabs.SelectedIndex = 1
        Assert.Equal(ChrW(20), page.TextBox3.Text)
        page.MainTabs.SelectedIndex = 5
        Assert.Equal("", page.TextBox3.Text)
        page.TextBox3.Text = "hi"
        page.MainTabs.SelectedIndex = 3
        Assert.Equal("hi", page.TextBox3.Text)
        ' TextBox4 turns red at 25 characters and is white again at 24, so 24 is the longest
        ' message without the warning.
        page.TextBox4.Text = New String("x"c, 25)
        Assert.Equal(Color.FromArgb(255, 255, 160, 160), CType(page.TextBox4.Background, SolidColorBrush).Color)
        page.TextBox4.Text = New String("x"c, 24)
        Assert.Equal(Colors.White, CType(page.TextBox4.Background, SolidColorBrush).Color)
    End Sub

    <Fact>
    Public Sub CheckBox11EnablesAndDisablesComboBox1()
        Dim page As MainPage = TestApp.Start()
        page.ComboBox1.IsEnabled = False
        page.CheckBox11.PerformClick()
        Assert.True(page.ComboBox1.IsEnabled)
        page.CheckBox11.PerformClick()
        Assert.False(page.ComboBox1.IsEnabled)
    End Sub

    <Fact>
    Public Sub TradeSettingsShowNamesSaveAndLoadThroughDialogsAndCancelChangesNothing()
        Dim page As MainPage = TestApp.Start()
        Dim target As String = Path.GetTempFileName()
        page.Button58.PerformClick()
        Assert.Equal(Visibility.Visible, page.tradecfg.Visibility)
        Assert.Equal("Test server" & Environment.NewLine & "Second server" & Environment.NewLine, page.TextBox10.Text)
        page.TextBox9.Text = "buy 1 sword"
        ' The dialog answer gives the temp file, so Button55 saves TextBox9 there and Button56
        ' loads it back. With a Nothing answer neither the box nor the file changes.
        FileDialog.Answer = Function(p) target
        page.Button55.PerformClick()
        page.TextBox9.Text = "x"
        page.Button56.PerformClick()
        Assert.Equal("buy 1 sword", page.TextBox9.Text)
        FileDialog.Answer = Function(p) Nothing
        page.TextBox9.Text = "y"
        page.Button55.PerformClick()
        page.Button56.PerformClick()
        Assert.Equal("y", page.TextBox9.Text)
        Assert.Equal("buy 1 sword", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub LinksOpenSitePagesInNewWindowAndHiddenAddressEndsInErrorPath()
        Dim page As MainPage = TestApp.Start()
        Dim site As String = New Uri(TestApp.SiteFolder).AbsoluteUri
        ' Button57 and Label16 each write one navigate line beginning with the site folder URI.
        ' Button53 then ends in one UriFormatException once queued dispatcher work runs.
        page.Button57.PerformClick()
        page.Label16.RaiseMouseLeftButtonDown(0, 0)
        Assert.Equal({"navigate " & site & ChrW(16) & " `}S^QT", "navigate " & site & ChrW(16) & "VQYP]PK" & ChrW(16) & " `}S^QT"}, TestApp.Output)
        page.Button53.PerformClick()
        Dispatcher.ProcessQueue(50)
        Assert.IsType(Of UriFormatException)(Assert.Single(TestApp.Errors))
        Assert.StartsWith("eval ", TestApp.Output.Last())
    End Sub

    <Fact>
    Public Sub ScriptButtonTogglesScriptWindowLockSwallowsKeysAndButton59DoesNothing()
        Dim page As MainPage = TestApp.Start()
        page.scriptButton.PerformClick()
        Assert.Equal(Visibility.Visible, ClientState.VisualScript.Visibility)
        page.scriptButton.PerformClick()
        Assert.Equal(Visibility.Collapsed, ClientState.VisualScript.Visibility)
        Dim reached As Boolean = False
        ' The handler only records whether a key reaches the page, so the key press on lock must
        ' be handled before it gets there.
        AddHandler page.KeyDown, Sub(s, e) reached = True
        page.lock.RaiseKeyDown(Input.Key.Enter)
        Assert.False(reached)
        page.LayoutRoot.RaiseMouseLeftButtonUp(0, 0)
        ' After the release shows the actions menu, Button59 leaves it visible and raises no
        ' error.
        page.Button59.PerformClick()
        Assert.Equal(Visibility.Visible, page.actions.Visibility)
        Assert.Empty(TestApp.Errors)
    End Sub
End Class
