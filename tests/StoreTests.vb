' Store panel and mail window through their buttons, grids and the session's packets (store state set as the 0x82 reply sets it).
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class StoreTests
    ''' <summary>
    ''' 36 zero bytes, the fixed trailing field of the confirm packets for phases 0 to 2.
    ''' </summary>
    Private Shared ReadOnly Z As Byte() = New Byte(35) {}

    ''' <summary>
    ''' Builds the expected bytes with FakeServer.Packet from an opcode and fields, so they compare
    ''' byte for byte with what the session sent.
    ''' </summary>
    Private Shared Function Pk(opcode As Byte, ParamArray fields() As Object) As Byte()
        Return FakeServer.Packet(opcode, fields)
    End Function

    Private Shared Function Row(name As String, count As String, price As String, id As String) As ProtocolSession.ListingEntry
        Return New ProtocolSession.ListingEntry(name, count, price, id, Nothing)
    End Function

    ''' <summary>
    ''' Joins name and count per row, so Sword with count 3 gives Sword3. Rows are separated by
    ''' commas, and an empty grid gives an empty string.
    ''' </summary>
    Private Shared Function Shown(grid As DataGrid) As String
        Return String.Join(",", CType(grid.ItemsSource, List(Of ProtocolSession.ListingEntry)).Select(Function(r) r.ItemName & r.count))
    End Function

    ''' <summary>
    ''' Starts a session listing one Sword (id 7, code 2369, count 3, price 100). It then sets the
    ''' session as the 0x82 reply would: the given phase, 1000 Adena, a warehouse Sword and an
    ''' inventory Shot (count 10, price 5). The panel gets the Sword as offer, the Shot in the cart
    ''' and 1000 as money, so each test starts from the same balance.
    ''' </summary>
    Private Shared Function Open(srv As FakeServer, phase As Integer) As PrivateStorePanel
        TestApp.Start(TestApp.SiteFor(srv)).Button62.PerformClick()
        srv.NextPacket()
        srv.Send(&H81, 1UI, 7UI, 2369UI, 3L, 100L, 0UI, "Sword")
        TestApp.WaitFor(Function() ServiceLocator.GameClient.Page.DataGrid6.ItemsSource IsNot Nothing)
        Dim s = ServiceLocator.GameClient.Session
        s.Phase = phase
        s.AdenaTotal = 1000
        s._warehouseItems = New List(Of ProtocolSession.ShopItem) From {New ProtocolSession.ShopItem With {.Key = 7, .ItemId = 2369, .count = 3, .price = 100, .name = "Sword"}}
        s._inventoryItems = New List(Of ProtocolSession.ShopItem) From {New ProtocolSession.ShopItem With {.Key = 8, .ItemId = 1835, .count = 10, .price = 5, .name = "Shot"}}
        Dim p = ServiceLocator.GameClient.StorePanel
        p.OfferGrid.ItemsSource = New List(Of ProtocolSession.ListingEntry) From {Row("Sword", "3", "100", "7")}
        p.CartGrid.ItemsSource = New List(Of ProtocolSession.ListingEntry) From {Row("Shot", "10", "5", "8")}
        p.MoneyTextBox.Text = "1000"
        Return p
    End Function

    <Fact>
    Public Sub StoreRequestsSendManageStoreAndTheReplyStopsAtTheBlankNamedTabHost()
        Using srv As New FakeServer
            Dim page = TestApp.Start(TestApp.SiteFor(srv))
            page.Button62.PerformClick()
            srv.NextPacket()
            ' Button50 and Button52 send opcode 6 with 0 and 1. The 0x82 reply sets phase Selling,
            ' 5000 Adena and the warehouse Sword. Refreshing the panel then throws a
            ' NullReferenceException, with TabHost still null.
            page.Button50.PerformClick()
            page.Button52.PerformClick()
            Assert.Equal(Pk(6, 0UI), srv.NextPacket())
            Assert.Equal(Pk(6, 1UI), srv.NextPacket())
            srv.Send(&H82, CByte(1), 5000L, 5UI, 1UI, 7UI, 2369UI, 3L, 100L, 0UI, "Sword", 0UI)
            TestApp.WaitFor(Function() TestApp.Errors.Count > 0)
            Dim s = ServiceLocator.GameClient.Session
            Assert.Equal({"Selling", "5000", "Sword"}, {s.Phase.ToString(), s.AdenaTotal.ToString(), s._warehouseItems(0).name})
            Dim e = Assert.Single(TestApp.Errors)
            Assert.IsType(Of NullReferenceException)(e)
            Assert.Contains("PrivateStorePanel.RefreshPanel", e.StackTrace)
            Assert.Null(ServiceLocator.GameClient.StorePanel.TabHost)
        End Using
    End Sub

    <Fact>
    Public Sub BuyingAddSplitsUnlessEnchantFourOrFiveAndRemoveKeepsTheBalance()
        Using srv As New FakeServer
            Dim p = Open(srv, 0)
            p.OfferGrid.SelectedIndex = 0
            p.AddButton.PerformClick()
            Assert.Equal("Shot10,Sword1,Sword1,Sword1", Shown(p.CartGrid))
            Assert.Equal("650", p.BalanceTextBox.Text)
            ServiceLocator.GameClient.Session._warehouseItems(0).Enchant = 4
            p.AddButton.PerformClick()
            Assert.Equal("Shot10,Sword1,Sword1,Sword1,Sword3", Shown(p.CartGrid))
            Assert.Equal("350", p.BalanceTextBox.Text)
            p.CartGrid.SelectedIndex = 0
            p.RemoveButton.PerformClick()
            Assert.Equal("Sword1,Sword1,Sword1,Sword3", Shown(p.CartGrid))
            Assert.Equal("400", p.BalanceTextBox.Text)
            Assert.Equal("Sword3", Shown(p.OfferGrid))
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub SellingAddMovesCountsAndRemoveGivesThemBack()
        Using srv As New FakeServer
            Dim p = Open(srv, 1)
            Dim s = ServiceLocator.GameClient.Session
            p.OfferGrid.SelectedIndex = 0
            CType(p.OfferGrid.SelectedItem, ProtocolSession.ListingEntry).count = "2"
            p.AddButton.PerformClick()
            Assert.Equal({"Shot10,Sword2", "Sword1", "1250"}, {Shown(p.CartGrid), Shown(p.OfferGrid), p.BalanceTextBox.Text})
            p.AddButton.PerformClick()
            Assert.Equal({"Shot10,Sword3", "", "1350"}, {Shown(p.CartGrid), Shown(p.OfferGrid), p.BalanceTextBox.Text})
            p.CartGrid.SelectedIndex = 0
            p.RemoveButton.PerformClick()
            Assert.Equal({"Sword3", "Shot10", "1300"}, {Shown(p.CartGrid), Shown(p.OfferGrid), p.BalanceTextBox.Text})
            p.CartGrid.SelectedIndex = 0
            p.RemoveButton.PerformClick()
            Assert.Equal({"", "Shot10,Sword3", "1000"}, {Shown(p.CartGrid), Shown(p.OfferGrid), p.BalanceTextBox.Text})
            Assert.Equal("Sword3,Shot10", String.Join(",", s._warehouseItems.Select(Function(i) i.name & i.count)))
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub OfferCellEditRestoresInvalidOrTooLargeValuesPerPhase()
        Using srv As New FakeServer
            Dim p = Open(srv, 1)
            Dim s = ServiceLocator.GameClient.Session
            p.OfferGrid.SelectedIndex = 0
            Dim r = CType(p.OfferGrid.SelectedItem, ProtocolSession.ListingEntry)
            ' Each case gives count, price and the expected result in phase 1. Count 0 or price -1
            ' restores both stored values (3, 100), and price 0 stands. Count 9, above the 3 held,
            ' goes back to 3 while price 50 stays.
            For Each c In {({"0", "50", "3 100"}), ({"2", "-1", "3 100"}), ({"2", "0", "2 0"}), ({"9", "50", "3 50"})}
                r.count = c(0) : r.price = c(1)
                p.OfferGrid.EditCell(1)
                Assert.Equal(c(2), r.count & " " & r.price)
            Next
            s.Phase = 0
            ' In phase 0 a price the balance can't pay is cut to balance divided by count: 500 / 2
            ' = 250.
            p.BalanceTextBox.Text = "500"
            r.count = "2" : r.price = "400"
            p.OfferGrid.EditCell(2)
            Assert.Equal("2 250", r.count & " " & r.price)
            ' In phase 3 even a count of 1 goes back to the full 3.
            s.Phase = 3
            r.count = "1"
            p.OfferGrid.EditCell(1)
            Assert.Equal("3 250", r.count & " " & r.price)
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub ConfirmSendsThePhasesList()
        Using srv As New FakeServer
            Dim p = Open(srv, 0)
            ' Phases 0 to 4 send opcodes 0xB, 0xC, 0xC, 0xD and 0xD. The two 0xC packets differ
            ' only in one field (0 or 1). The 0xD packets start with 0 or 1 and end in a byte 100
            ' instead of the zero block.
            Dim expected = {Pk(&HB, 0UI, "hi", 0UI, 1UI, 2369UI, 2L, 100L, Z), Pk(&HC, 0UI, "hi", 0UI, 0UI, 1UI, 2369UI, 2L, 100L, Z),
                Pk(&HC, 0UI, "hi", 0UI, 1UI, 1UI, 2369UI, 2L, 100L, Z), Pk(&HD, 0UI, "hi", 1UI, 2369UI, 100L, CByte(100)), Pk(&HD, 1UI, "hi", 1UI, 2369UI, 100L, CByte(100))}
            For k = 0 To 4
                ServiceLocator.GameClient.Session.Phase = k
                ' Each round reopens the panel and refills the cart, since confirming collapses
                ' the panel.
                p.Visibility = Visibility.Visible
                p.CartGrid.ItemsSource = New List(Of ProtocolSession.ListingEntry) From {Row("Sword", "2", "100", "7")}
                p.MessageBox.Text = "hi"
                p.ConfirmButton.PerformClick()
                Assert.Equal(expected(k), srv.NextPacket())
                Assert.Equal(Visibility.Collapsed, p.Visibility)
            Next
            ' Running queued dispatcher work after the five confirms must raise no errors.
            Dispatcher.ProcessQueue(100)
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub CloseSendsThePhasesCloseRequest()
        Using srv As New FakeServer
            Dim p = Open(srv, 0)
            For k = 0 To 4
                ServiceLocator.GameClient.Session.Phase = k
                p.Visibility = Visibility.Visible
                p.CloseButton.PerformClick()
                ' Close sends a packet with no fields, whose opcode per phase is 7, 8, 8, 9, 9.
                Assert.Equal(Pk({7, 8, 8, 9, 9}(k)), srv.NextPacket())
                Assert.Equal(Visibility.Collapsed, p.Visibility)
            Next
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub LongStoreMessageTurnsRed()
        TestApp.Start()
        Dim box = ServiceLocator.GameClient.StorePanel.MessageBox
        ' The store message box has the same limit as the chat box: 25 characters turn it red, 24
        ' white.
        box.Text = New String("x"c, 25)
        Assert.Equal(Color.FromArgb(255, 255, 160, 160), CType(box.Background, SolidColorBrush).Color)
        box.Text = New String("x"c, 24)
        Assert.Equal(Colors.White, CType(box.Background, SolidColorBrush).Color)
    End Sub

    <Fact>
    Public Sub WindowsDragByTheirRootButNotFromTheirGrids()
        TestApp.Start()
        Dim p = ServiceLocator.GameClient.StorePanel, m = ServiceLocator.GameClient.Mails
        For Each w In New(Root As UIElement, Grid As UIElement, Move As TranslateTransform)() {(p.LayoutRoot, p.OfferGrid, p.TransformMove), (m.LayoutRoot, m.MessageGrid, m.TransformMove)}
            ' A press on the grid starts no drag. A press on the root at (10,10) and a move to
            ' (50,30) shift the window by (40,20), and after the release a further move changes
            ' nothing.
            w.Grid.RaiseMouseLeftButtonDown(1, 1)
            w.Root.RaiseMouseMove(9, 9)
            Assert.Equal(0.0, w.Move.X)
            w.Root.RaiseMouseLeftButtonDown(10, 10)
            w.Root.RaiseMouseMove(50, 30)
            w.Root.RaiseMouseLeftButtonUp(50, 30)
            w.Root.RaiseMouseMove(90, 90)
            Assert.Equal({40.0, 20.0}, {w.Move.X, w.Move.Y})
        Next
        Assert.Empty(TestApp.Errors)
    End Sub

    <Fact>
    Public Sub MailListShowsAndReadSendsReadMailThenCloses()
        Using srv As New FakeServer
            TestApp.Start(TestApp.SiteFor(srv)).Button62.PerformClick()
            srv.NextPacket()
            ' A 0x83 list of two mails with ids 1 and 2, each followed by a byte 0 and two
            ' strings.
            srv.Send(&H83, 2UI, 1UI, CByte(0), "Guide", "Welcome", 2UI, CByte(0), "Smith", "Sword")
            Dim m = ServiceLocator.GameClient.Mails
            TestApp.WaitFor(Function() m.Visibility = Visibility.Visible)
            Assert.Equal(Visibility.Visible, m.Visibility)
            m.MessageGrid.SelectedIndex = 1
            Dim mail = CType(m.MessageGrid.SelectedItem, ProtocolSession.MailMessage)
            ' Reading row 1 sends opcode 0xA with its id 2 and hides the window. The 0x84 and
            ' empty 0x83 replies then leave that same mail marked read and show the window again,
            ' which ActionButton closes.
            CType(m.FindName("ReadButton"), Button).PerformClick()
            Assert.Equal(Pk(&HA, 2UI), srv.NextPacket())
            Assert.Equal(Visibility.Collapsed, m.Visibility)
            srv.Send(&H84, 2UI)
            srv.Send(&H83, 0UI)
            TestApp.WaitFor(Function() m.Visibility = Visibility.Visible)
            Assert.True(mail.read)
            Assert.Equal(Visibility.Visible, m.Visibility)
            m.ActionButton.PerformClick()
            Assert.Equal(Visibility.Collapsed, m.Visibility)
            Assert.Empty(TestApp.Errors)
        End Using
    End Sub
End Class
