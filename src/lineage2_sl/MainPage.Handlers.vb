Imports ___zalroto
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Browser
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace lineage2_sl
Partial Public NotInheritable Class MainPage
    Inherits UserControl

    ''' <summary>
    ''' Event handlers for the main page. They turn grid selections into ProtocolSession requests
    ''' through Controller or ServiceLocator.GameClient.Session, switch between server selection and
    ''' the game view, open links and file dialogs, and keep the chat box's per-tab marker. Several
    ''' handlers rely on grid rows being ProtocolSession.ListingEntry objects that hold the object
    ''' id as a string. Changing the login server saves the index to isolated storage and then calls
    ''' ApplyLocalization.
    ''' </summary>
    Friend WithEvents RootControl As UserControl
    Friend WithEvents LogoImage As Image
    Friend WithEvents BannerImage As Image
    Friend WithEvents InstallButton As Button
    Friend WithEvents NavigateButton As Button
    Friend WithEvents WebsiteButton As Button
    Friend WithEvents HeaderImage As Image
    Friend WithEvents ActionButton As Button
    Friend WithEvents RefreshButton As Button
    Friend WithEvents ContentGrid As Grid
    Friend WithEvents NoticeTextBox As TextBox
    Friend WithEvents ServerGrid As Grid
    Friend WithEvents ExitButton As Button
    Friend WithEvents EmailTextBox As TextBox
    Friend WithEvents EmailLabel As Label
    Friend WithEvents PasswordLabel As Label
    Friend WithEvents PasswordInput As PasswordBox
    Friend WithEvents BackgroundImage As Image
    Friend WithEvents LoginButton As Button
    Friend WithEvents AccountTextBox As TextBox
    Friend WithEvents OptionsGrid As Grid
    Friend WithEvents MainTabs As TabControl
    Friend WithEvents ChatTextBox As RichTextBox
    Friend WithEvents ItemsTab As TabItem
    Friend WithEvents ChatHistoryBox As RichTextBox
    Friend WithEvents SettingsTab As TabItem
    Friend WithEvents SystemLogBox As RichTextBox
    Friend WithEvents HelpTab As TabItem
    Friend WithEvents NoticeBox As RichTextBox

    Private Sub OnTabSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles MainTabs.SelectionChanged
        UpdateToggleStates()
        ' Tabs 1 to 4 each own a one-character marker in CtlTextBox4, and tabs 0 and 5 clear a
        ' lone marker. A tab writes its marker only when the box is empty or holds another tab's
        ' marker. Example: the box holds ChrW(28) from tab 2, and switching to tab 4 replaces it
        ' with ChrW(27); a two-character entry is never touched.
        Select Case MainTabs.SelectedIndex
            Case 0, 5
                If CtlTextBox4.Text.Length = 1 Then
                    If CtlTextBox4.Text = StringDecoder.Decode(ChrW(20)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(28)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(127)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(27)) Then
                        CtlTextBox4.Text = StringDecoder.Decode("")
                    End If
                End If
            Case 1
                If CtlTextBox4.Text.Length = 0 Then
                    CtlTextBox4.Text = StringDecoder.Decode(ChrW(20))
                    MoveCaretToEnd()
                ElseIf CtlTextBox4.Text.Length = 1 Then
                    If CtlTextBox4.Text = StringDecoder.Decode(ChrW(20)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(28)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(127)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(27)) Then
                        CtlTextBox4.Text = StringDecoder.Decode(ChrW(20))
                        MoveCaretToEnd()
                    End If
                End If
            Case 2
                If CtlTextBox4.Text.Length = 0 Then
                    CtlTextBox4.Text = StringDecoder.Decode(ChrW(28))
                    MoveCaretToEnd()
                ElseIf CtlTextBox4.Text.Length = 1 Then
                    If CtlTextBox4.Text = StringDecoder.Decode(ChrW(20)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(28)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(127)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(27)) Then
                        CtlTextBox4.Text = StringDecoder.Decode(ChrW(28))
                        MoveCaretToEnd()
                    End If
                End If
            Case 3
                If CtlTextBox4.Text.Length = 0 Then
                    CtlTextBox4.Text = StringDecoder.Decode(ChrW(127))
                    MoveCaretToEnd()
                ElseIf CtlTextBox4.Text.Length = 1 Then
                    If CtlTextBox4.Text = StringDecoder.Decode(ChrW(20)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(28)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(127)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(27)) Then
                        CtlTextBox4.Text = StringDecoder.Decode(ChrW(127))
                        MoveCaretToEnd()
                    End If
                End If
            Case 4
                If CtlTextBox4.Text.Length = 0 Then
                    CtlTextBox4.Text = StringDecoder.Decode(ChrW(27))
                    MoveCaretToEnd()
                ElseIf CtlTextBox4.Text.Length = 1 AndAlso (CtlTextBox4.Text = StringDecoder.Decode(ChrW(20)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(28)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(127)) Or CtlTextBox4.Text = StringDecoder.Decode(ChrW(27))) Then
                    CtlTextBox4.Text = StringDecoder.Decode(ChrW(27))
                    MoveCaretToEnd()
                End If
        End Select
        ' Focus returns to the box after every tab change.
        CtlTextBox4.Focus()
    End Sub

    Private Sub MoveCaretToEnd()
        CtlTextBox4.Select(CtlTextBox4.Text.Length, CtlTextBox4.Text.Length)
    End Sub

    Private Sub OnInstallClick(sender As Object, e As RoutedEventArgs) Handles InstallButton.Click
        Try
            CurrentApplication.Install()
        Catch ex As InvalidOperationException
            ' The install button closes whether Install succeeded or threw.
            MessageBox.Show(StringDecoder.Decode("kWZ" & ChrW(31) & "^OOSV\^KVPQ" & ChrW(31) & "VL" & ChrW(31) & "^SMZ^[F" & ChrW(31) & "VQLK^SSZ[" & ChrW(17)))
        End Try
        VisibilityHelper.Close(InstallButton)
    End Sub

    Private Sub OnToggleChecked(sender As Object, e As RoutedEventArgs) Handles CtlCheckBox1.Click
        ' An IsChecked of Nothing counts as unchecked and disables the combo box.
        If CtlCheckBox1.IsChecked Then
            CtlComboBox1.IsEnabled = True
        Else
            CtlComboBox1.IsEnabled = False
        End If
    End Sub

    Private Sub OnFirstOptionClick(sender As Object, e As RoutedEventArgs) Handles Button50.Click
        ProtocolSession.IsVerbose = False
        ' Button52 does the same with store kind 1: it clears verbose, sends ManageStore and
        ' closes the header grid.
        Controller.ManageStore(0UI)
        VisibilityHelper.Close(HeaderGrid)
    End Sub

    Private Sub OnInventoryItemOpen(sender As Object, e As RoutedEventArgs) Handles CtlButton18.Click
        Dim item As ProtocolSession.ListingEntry = TryCast(CtlDataGrid6.SelectedItem, ProtocolSession.ListingEntry)
        If item IsNot Nothing Then
            ' objectID came from the key's ToString, so CUInt recovers the key.
            Controller.UseItem(CUInt(item.objectID))
        End If
    End Sub

    Private Sub OnSecondOptionClick(sender As Object, e As RoutedEventArgs) Handles Button52.Click
        ProtocolSession.IsVerbose = False
        Controller.ManageStore(1UI)
        VisibilityHelper.Close(HeaderGrid)
    End Sub

    Private Sub OnNavigateClick(sender As Object, e As RoutedEventArgs) Handles NavigateButton.Click
        ' ClientFlags 0 picks the first address and any other value the second.
        If ClientState.ClientFlags = 0 Then
            HtmlPage.Window.Navigate(New Uri(StringDecoder.Decode("WKKO" & ChrW(5) & ChrW(16) & ChrW(16) & "HHH" & ChrW(17) & "MOX" & ChrW(18) & "\SJ]" & ChrW(17) & "\PR" & ChrW(16) & "ZQ" & ChrW(16) & "O" & ChrW(18) & "MZXVLKZM")))
        Else
            HtmlPage.Window.Navigate(New Uri(StringDecoder.Decode("WKKO" & ChrW(5) & ChrW(16) & ChrW(16) & "HHH" & ChrW(17) & "MOX" & ChrW(18) & "\SJ]" & ChrW(17) & "\PR" & ChrW(16) & "O" & ChrW(18) & "MZXVLKZM")))
        End If
    End Sub

    Friend Sub OnWindowClosing(sender As Object, e As ClosingEventArgs)
        ' Applies only out of browser; closing is cancelled unless the user answers OK.
        If Application.Current.IsRunningOutOfBrowser AndAlso MessageBox.Show(StringDecoder.Decode("~MZ" & ChrW(31) & "FPJ" & ChrW(31) & "LJMZ" & ChrW(31) & "FPJ" & ChrW(31) & "H^QK" & ChrW(31) & "KP" & ChrW(31) & "\SPLZ" & ChrW(31) & "KWVL" & ChrW(31) & "^OOSV\^KVPQ" & ChrW(17)), StringDecoder.Decode("~OOSV\^KVPQ" & ChrW(31) & "lWJK[PHQ"), MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
            e.Cancel = True
        End If
    End Sub

    Private Sub OnWindowLoaded(sender As Object, e As RoutedEventArgs)
        If Application.Current.IsRunningOutOfBrowser Then
            Dim mainWindow As Window = Application.Current.MainWindow
        End If
    End Sub

    Private Sub OnDeleteItemClick(sender As Object, e As RoutedEventArgs) Handles CtlButton19.Click
        Dim item As ProtocolSession.ListingEntry = TryCast(CtlDataGrid6.SelectedItem, ProtocolSession.ListingEntry)
        If item IsNot Nothing Then
            ' Confirm is synchronous, so OnDeleteConfirmed reads the same selection that was
            ' checked here.
            ByteStringConverter.Confirm(StringDecoder.Decode("|MFLK^SSVEZ" & ChrW(31) & "VKZR" & ChrW(0)), AddressOf OnDeleteConfirmed)
        End If
    End Sub

    Private Sub OnDeleteConfirmed(confirmed As Boolean)
        If confirmed Then
            Dim item As ProtocolSession.ListingEntry = TryCast(CtlDataGrid6.SelectedItem, ProtocolSession.ListingEntry)
            If item IsNot Nothing Then
                ' Crystallizes the whole stack shown in the row's count.
                Controller.CrystallizeItem(CUInt(item.objectID), CULng(StaticHelpers.ParseNumber(item.count)))
            End If
            ' Requested after any confirmed delete, so the grids redraw from the server's reply.
            Controller.RequestItemList()
        End If
    End Sub

    Private Sub OnSaveLogClick(sender As Object, e As RoutedEventArgs) Handles EleventhActionButton.Click
        Dim result As Boolean?
        Dim dialog As New SaveFileDialog()
        dialog.Filter = StringDecoder.Decode("")
        dialog.DefaultExt = StringDecoder.Decode("KGK")
        result = dialog.ShowDialog()
        Dim stream As Stream
        Dim writer As StreamWriter
        ' A dismissed dialog returns Nothing, and Nothing = True gives Nothing, which If treats as
        ' False, so only an accepted dialog writes.
        If result = True Then
            stream = dialog.OpenFile()
            writer = New StreamWriter(stream)
            writer.Write(FourthInputTextBox.Text)
            writer.Flush()
            ' Closing the writer also closes the file stream.
            writer.Close()
        End If
    End Sub

    Private Sub OnLoadFileClick(sender As Object, e As RoutedEventArgs) Handles TwelfthActionButton.Click
        Dim dialog As New OpenFileDialog()
        dialog.Filter = StringDecoder.Decode("")
        dialog.Multiselect = False
        Dim result As Boolean? = dialog.ShowDialog()
        Dim stream As Stream
        If result = True Then
            stream = dialog.File.OpenRead()
            Using reader As New StreamReader(stream)
                ' Replaces the box's text with the whole file.
                FourthInputTextBox.Text = reader.ReadToEnd()
            End Using
            stream.Close()
        End If
    End Sub

    Private Sub OnWebsiteClick(sender As Object, e As RoutedEventArgs) Handles WebsiteButton.Click
        HtmlPage.Window.Navigate(New Uri(StringDecoder.Decode("") & ClientState.ResourceKey & StringDecoder.Decode(ChrW(16))), StringDecoder.Decode("`}S^QT"))
    End Sub

    Private Sub OnPreparingCellForEdit(sender As Object, e As DataGridPreparingCellForEditEventArgs) Handles CtlDataGrid3.PreparingCellForEdit
        ' Runs only for the second column with a row selected; And evaluates both sides.
        If Not (CtlDataGrid3.SelectedIndex = -1) And e.Column Is CtlDataGrid3.Columns(1) Then
            Dim item As ProtocolSession.ListingEntry = TryCast(CtlDataGrid3.SelectedItem, ProtocolSession.ListingEntry)
            If item IsNot Nothing Then
                ' Sends the row's count as it stands when editing begins, before the edit is
                ' committed.
                Controller.TradeItemCount(CUInt(item.objectID), CULng(StaticHelpers.ParseNumber(item.count)))
            End If
        End If
    End Sub

    Private Sub OnCopyLogClick(sender As Object, e As RoutedEventArgs) Handles SecondActionButton.Click
        ShowStateDump()
        If ClientState.ServerNames IsNot Nothing Then
            Dim builder As New StringBuilder()
            ' Writes one server name per line, in ActiveProfile order.
            For i As Integer = 0 To ClientState.ServerNames.Length - 1
                builder.Append(ClientState.ServerNames(i) & Environment.NewLine)
            Next
            FifthInputTextBox.Text = builder.ToString()
        Else
            FifthInputTextBox.Text = StringDecoder.Decode("")
        End If
    End Sub

    Private Sub OnLinkMouseUp(sender As Object, e As MouseButtonEventArgs) Handles ClickableLabel.MouseLeftButtonDown
        HtmlPage.Window.Navigate(New Uri(StringDecoder.Decode("") & ClientState.ResourceKey & StringDecoder.Decode(ChrW(16) & "VQYP]PK" & ChrW(16))), StringDecoder.Decode("`}S^QT"))
    End Sub

    Private Sub ReservedHandler()
    End Sub

    Private Sub OnIdleClick(sender As Object, e As RoutedEventArgs) Handles Button59.Click
    End Sub

    Private Sub OnTextChangedHighlight(sender As Object, e As TextChangedEventArgs) Handles CtlTextBox5.TextChanged
        ' Over 24 characters tints the box: 25 characters gives ARGB 255,255,160,160, and 24 or
        ' fewer restores white.
        If CtlTextBox5.Text.Length > 24 Then
            CtlTextBox5.Background = New SolidColorBrush(Color.FromArgb(255, 255, 160, 160))
        Else
            CtlTextBox5.Background = New SolidColorBrush(Colors.White)
        End If
    End Sub

    Private Sub OnKeyDownSuppress(sender As Object, e As KeyEventArgs) Handles lock.KeyDown
        ' Marks every key press on lock as handled, so lock does not process typing.
        e.Handled = True
    End Sub

    Private Sub OnDownloadProgress(sender As Object, e As DownloadProgressChangedEventArgs)
        ' Scales a 0–100 percentage to 0–8, so 50 percent shows 4.
        ServiceLocator.Launcher.ShowProgress(LauncherWindow.LauncherPhase.Downloading, e.ProgressPercentage * 8.0 / 100.0)
    End Sub

    Private Sub OnStartGameClick(sender As Object, e As RoutedEventArgs) Handles Button62.Click
        VisibilityHelper.Close(HeaderGrid)
        ' Connect blocks until the socket connects and throws on failure, so HandleEvent switches
        ' views only after success.
        ServiceLocator.GameClient.Session.Connect()
        ServiceLocator.GameClient.HandleEvent(MainScreen.EventCode.StartGame, True)
    End Sub

    Private Sub OnScriptClick(sender As Object, e As RoutedEventArgs) Handles scriptButton.Click
        VisibilityHelper.Toggle(ClientState.VisualScript, False)
    End Sub

    Private Sub OnStopClick(sender As Object, e As RoutedEventArgs) Handles MailButton.Click
        VisibilityHelper.Close(HeaderGrid)
        ServiceLocator.GameClient.Session.Disconnect()
    End Sub

    Private Sub img1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        Dim entry As ProtocolSession.ListingEntry = TryCast(CtlDataGrid6.SelectedItem, ProtocolSession.ListingEntry)
        If entry IsNot Nothing Then
            ' Queued so HandleObjectEvent runs on the session's worker thread, in order with
            ' packet handling.
            ServiceLocator.GameClient.Session.Post(AddressOf HandleObjectEvent, entry)
        End If
    End Sub

    Private Sub ResetConnection()
        ServiceLocator.GameClient.Session.Reconnect()
    End Sub

    Private Sub ComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim T As Integer = (TryCast(sender, ComboBox)).SelectedIndex
        ' Acts only on a real change; a cleared selection gives -1, which is stored like any other
        ' index.
        If T <> ClientState.LoginServerIndex Then
            ClientState.LoginServerIndex = T
            ' Index 1 hides MailButton and every other index shows it.
            If ClientState.LoginServerIndex = 1 Then
                MailButton.Visibility = Windows.Visibility.Collapsed
            Else
                MailButton.Visibility = Windows.Visibility.Visible
            End If
            Dim FS As IsolatedStorageFileStream
            Dim F As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication

            If F.DirectoryExists(StringDecoder.Decode("\PQYVX")) = False Then
                F.CreateDirectory(StringDecoder.Decode("\PQYVX"))
            End If
            ' FileMode.Truncate needs an existing file, so a missing file is created instead.
            If F.FileExists(StringDecoder.Decode("")) = True Then
                FS = New IsolatedStorageFileStream(StringDecoder.Decode(""), FileMode.Truncate, F)
            Else
                FS = F.CreateFile(StringDecoder.Decode(""))

            End If
            Dim FW As New StreamWriter(FS)
            ' The index is stored as one text line.
            FW.WriteLine(ClientState.LoginServerIndex)
            FW.Close()
            F.Dispose()
            ' Runs only after the file is written and closed.
            ApplyLocalization()
        End If

    End Sub
End Class
End Namespace
