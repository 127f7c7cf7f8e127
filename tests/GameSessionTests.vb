Imports System.Windows.Resources
Imports System.Windows.Threading

Public Class GameSessionTests
    ''' <summary>
    ''' Starts a session against the fake server and expects {3, 0, 1}. As in every packet checked
    ''' here, the first two bytes are the packet length in little-endian order (3), followed by the
    ''' opcode (1). It then answers with a two-entry 0x81 listing and waits until DataGrid6 is
    ''' filled.
    ''' </summary>
    Private Shared Function Play(server As FakeServer) As MainPage
        Dim page As MainPage = TestApp.Start(TestApp.SiteFor(server))
        page.Button62.PerformClick()
        Assert.Equal(New Byte() {3, 0, 1}, server.NextPacket())
        ' Per entry the fields read as object id, code, count and price (Longs), a 0 and the name.
        ' The row text checked below shows this: 101, 57, 5, 10 give Coins|5|10|101|57.
        server.Send(&H81, 2UI, 101UI, 57UI, 5L, 10L, 0UI, "Coins", 102UI, 1060UI, 1L, 2L, 0UI, "Potion")
        TestApp.WaitFor(Function() page.DataGrid6.ItemsSource IsNot Nothing)
        Return page
    End Function

    <Fact>
    Public Sub StartGameShowsGamePanelsAndListsItemsWithIcons()
        Using server As New FakeServer
            Dim page As MainPage = Play(server)
            Assert.Same(page.Controller, ServiceLocator.GameClient.Session)
            Assert.Equal(Visibility.Collapsed, page.ServerGrid.Visibility)
            Assert.Equal(Visibility.Visible, page.OptionsGrid.Visibility)
            Assert.Equal(Visibility.Visible, page.CtlTabControl4.Visibility)
            Dim rows As List(Of ProtocolSession.ListingEntry) = page.DataGrid6.ItemsSource
            Assert.Equal({"Coins|5|10|101|57", "Potion|1|2|102|1060"}, rows.ConvertAll(Function(r) String.Join("|", r.ItemName, r.count, r.price, r.objectID, r.Code)))
            For Each row In rows
                Assert.NotNull(row.bmp)
                ' Every listed code has a bitmap and an icon path that resolves inside the primary
                ' image stream.
                Assert.NotNull(Application.GetResourceStream(New StreamResourceInfo(ImageResourceLoader._primaryStream, Nothing), New Uri(ImageResourceLoader.GetIconPath(CInt(row.Code)), UriKind.Relative)))
            Next
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub UseIconAndTradeCountSendTheSelectedRow()
        Using server As New FakeServer
            Dim page As MainPage = Play(server)
            ' This first click has no selected row and must send nothing, since the next packet
            ' read already carries row 1.
            page.Button51.PerformClick()
            page.DataGrid6.SelectedIndex = 1
            page.Button51.PerformClick()
            ' Length 7, opcode 2, then the selected object id 102 as a 32-bit little-endian
            ' number. The image click below sends the same id with opcode 4.
            Assert.Equal(New Byte() {7, 0, 2, 102, 0, 0, 0}, server.NextPacket())
            CType(page.FindName("img1"), UIElement).RaiseMouseLeftButtonUp(0, 0)
            Assert.Equal(New Byte() {7, 0, 4, 102, 0, 0, 0}, server.NextPacket())
            page.DataGrid3.SelectedIndex = 0
            page.DataGrid3.EditCell(0)
            page.DataGrid3.EditCell(1)
            ' Editing row 0 of DataGrid3 sends opcode 5 with object id 101, then 5 as a 64-bit
            ' number, 15 bytes in all.
            Assert.Equal(New Byte() {15, 0, 5, 101, 0, 0, 0, 5, 0, 0, 0, 0, 0, 0, 0}, server.NextPacket())
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub CrystallizeAsksFirstAndSendsOnlyOnOk()
        Using server As New FakeServer
            Dim page As MainPage = Play(server)
            Dim asked As New List(Of MessageBoxButton)
            Dim answer As MessageBoxResult = MessageBoxResult.Cancel
            MessageBox.Answer = Function(text, caption, button)
                                    asked.Add(button)
                                    Return answer
                                End Function
            ' With no selection nothing is asked. Row 0 is asked and cancelled, so only row 1,
            ' answered OK, yields opcode 3 with id 102 and 1 as a 64-bit number. That packet is
            ' followed by a fresh opcode 1 request.
            page.Button54.PerformClick()
            Assert.Empty(asked)
            page.DataGrid6.SelectedIndex = 0
            page.Button54.PerformClick()
            answer = MessageBoxResult.OK
            page.DataGrid6.SelectedIndex = 1
            page.Button54.PerformClick()
            Assert.Equal({MessageBoxButton.OKCancel, MessageBoxButton.OKCancel}, asked)
            Assert.Equal(New Byte() {15, 0, 3, 102, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0}, server.NextPacket())
            Assert.Equal(New Byte() {3, 0, 1}, server.NextPacket())
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub StopResetAndUninitCloseAndReopenTheConnection()
        Using server As New FakeServer, second As New FakeServer
            Dim page As MainPage = Play(server)
            page.MailButton.PerformClick()
            Assert.Null(server.NextPacket())
            Assert.True(server.Packets.IsAddingCompleted)
            ' Pointing profile 0 at the second server makes Reconnect open a new connection there.
            ' That connection sends the same opcode 1 request before uninit closes it.
            ClientState.ActiveProfile(0).Port = second.Port
            page.Controller.Reconnect()
            Assert.Equal(New Byte() {3, 0, 1}, second.NextPacket())
            ProtocolSession.uninit()
            Assert.Null(second.NextPacket())
            Assert.True(second.Packets.IsAddingCompleted)
        End Using
    End Sub

    <Fact>
    Public Sub StartGameWithNoServerEndsInTheErrorPath()
        ' The server is disposed before start, so its port refuses the connection. The start ends
        ' in one SocketException with the server list still shown.
        Dim site As String
        Using server As New FakeServer
            site = TestApp.SiteFor(server)
        End Using
        Dim page As MainPage = TestApp.Start(site)
        page.Button62.PerformClick()
        Dispatcher.ProcessQueue(300)
        Assert.IsAssignableFrom(Of Net.Sockets.SocketException)(Assert.Single(TestApp.Errors))
        Assert.Contains(TestApp.Output, Function(line) line.StartsWith("eval ") AndAlso line.Contains("refused"))
        Assert.Equal(Visibility.Visible, page.ServerGrid.Visibility)
    End Sub
End Class
