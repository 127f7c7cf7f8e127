' Builds and submits a private store listing (buy, sell, package sell or craft), with the
' session's Phase choosing which packet is written. RefreshPanel sets the captions from
' ClientState texts and shows or hides the money and option controls according to the session
' flags. It then fills the offer grid from the session's _warehouseItems and the cart grid from
' _inventoryItems. The Add and Remove buttons move rows between the two grids, edit those shared
' session lists in place and recompute the balance from the money box. Confirm packs the cart,
' message and option into a SendRequest and posts SubmitRequest to the session, which writes and
' sends the packet.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls

Namespace lineage2_sl
Partial Public NotInheritable Class PrivateStorePanel
    Inherits UserControl
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Call this before the buttons are used, because it fills MoneyTextBox, and every later
    ''' balance calculation parses that text. slots and itemCount only set the loading bar's maximum
    ''' and value, and the bar is shown only when the session is not busy.
    ''' </summary>
    Public Sub RefreshPanel(ByVal slots As Double, ByVal itemCount As Double)
        AddButton.Content = ClientState.Text003
        RemoveButton.Content = ClientState.Text004
        TitleLabel.Content = ClientState.Text006
        ConfirmButton.Content = ClientState.Text005
        CloseButton.Content = ClientState.Text002
        OfferGrid.Columns(1).Header = ClientState.Text009
        OfferGrid.Columns(2).Header = ClientState.Text010
        OfferGrid.Columns(3).Header = ClientState.Text011
        CartGrid.Columns(1).Header = ClientState.Text009
        CartGrid.Columns(2).Header = ClientState.Text010
        CartGrid.Columns(3).Header = ClientState.Text011

        ' In the busy state the balance, money and option controls are collapsed, along with the
        ' third column of both grids, and the loading bar is hidden.
        If ServiceLocator.GameClient.Session.IsBusy Then
            CType(Me.TabHost.Items(0), TabItem).Header = ClientState.Text021
            Me.OfferTitleLabel.Content = ClientState.Text026
            Me.OfferSumLabel.Content = ClientState.Text026
            Me.FirstHintLabel.Visibility = Visibility.Collapsed
            Me.BalanceTextBox.Visibility = Visibility.Collapsed
            Me.SecondHintLabel.Visibility = Visibility.Collapsed
            Me.MoneyTextBox.Visibility = Visibility.Collapsed
            Me.OptionCheckBox.Visibility = Visibility.Collapsed
            Me.OptionComboBox.Visibility = Visibility.Collapsed
            Me.OfferGrid.Columns(2).Visibility = Visibility.Collapsed
            Me.CartGrid.Columns(2).Visibility = Visibility.Collapsed
            VisibilityHelper.Visible(Me.LoadingBar, False)
        Else
            Me.OfferGrid.Columns(2).Visibility = Visibility.Visible
            Me.CartGrid.Columns(2).Visibility = Visibility.Visible
            ' Loaded and not-loaded stores use different caption texts and tab headers. In both
            ' cases the hints and money boxes are shown again, since an earlier busy refresh may
            ' have collapsed them.
            If ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Me.OfferTitleLabel.Content = ClientState.Text007
                Me.OfferSumLabel.Content = ClientState.Text027
                Me.FirstHintLabel.Content = ClientState.Text028
                Me.FirstHintLabel.Visibility = Visibility.Visible
                Me.BalanceTextBox.Visibility = Visibility.Visible
                Me.SecondHintLabel.Visibility = Visibility.Visible
                Me.MoneyTextBox.Visibility = Visibility.Visible
                CType(Me.TabHost.Items(0), TabItem).Header = ClientState.Text020
                Me.OptionCheckBox.Visibility = Visibility.Visible
                Me.OptionComboBox.Visibility = Visibility.Visible
            Else
                Me.OfferTitleLabel.Content = ClientState.Text007
                Me.OfferSumLabel.Content = ClientState.Text029
                Me.FirstHintLabel.Content = ClientState.Text030
                Me.FirstHintLabel.Visibility = Visibility.Visible
                Me.BalanceTextBox.Visibility = Visibility.Visible
                Me.SecondHintLabel.Visibility = Visibility.Visible
                Me.MoneyTextBox.Visibility = Visibility.Visible
                CType(Me.TabHost.Items(0), TabItem).Header = ClientState.Text016
                ' For a store that is not loaded, the option controls are offered only while the
                ' session's ItemCount is zero.
                If ServiceLocator.GameClient.Session.ItemCount = 0 Then
                    Me.OptionCheckBox.Visibility = Visibility.Visible
                    Me.OptionComboBox.Visibility = Visibility.Visible
                Else
                    Me.OptionCheckBox.Visibility = Visibility.Collapsed
                    Me.OptionComboBox.Visibility = Visibility.Collapsed
                End If
            End If
            Me.LoadingBar.Maximum = slots
            Me.LoadingBar.Value = itemCount
            VisibilityHelper.Visible(Me.LoadingBar, True)
        End If
        ' The money box gets the session total once here. After that, Add and Remove work from
        ' this text rather than from the session.
        Me.MoneyTextBox.Text = String.Format("{0}", ServiceLocator.GameClient.Session.AdenaTotal)
        Dim drr As New List(Of ProtocolSession.ListingEntry)
        Dim cost As ULong
        Dim entry As ProtocolSession.ListingEntry
        ' Each warehouse item becomes an offer row built from its name, count, price and Key (used
        ' as objectID) and an icon loaded by ItemId, with Code holding the ItemId.
        For v As Integer = 0 To ServiceLocator.GameClient.Session._warehouseItems.Count - 1
            entry = New ProtocolSession.ListingEntry(ServiceLocator.GameClient.Session._warehouseItems(v).name, ServiceLocator.GameClient.Session._warehouseItems(v).count.ToString, ServiceLocator.GameClient.Session._warehouseItems(v).price.ToString, ServiceLocator.GameClient.Session._warehouseItems(v).Key.ToString, ImageResourceLoader.LoadBitmap(ImageResourceLoader.GetIconPath(ServiceLocator.GameClient.Session._warehouseItems(v).ItemId)))
            entry.Code = ServiceLocator.GameClient.Session._warehouseItems(v).ItemId.ToString
            drr.Add(entry)
        Next
        Me.OfferGrid.ItemsSource = drr

        drr = New List(Of ProtocolSession.ListingEntry)
        For v As Integer = 0 To ServiceLocator.GameClient.Session._inventoryItems.Count - 1
            entry = New ProtocolSession.ListingEntry(ServiceLocator.GameClient.Session._inventoryItems(v).name, ServiceLocator.GameClient.Session._inventoryItems(v).count.ToString, String.Format("{0}", ServiceLocator.GameClient.Session._inventoryItems(v).price), ServiceLocator.GameClient.Session._inventoryItems(v).Key.ToString, ImageResourceLoader.LoadBitmap(ImageResourceLoader.GetIconPath(ServiceLocator.GameClient.Session._inventoryItems(v).ItemId)))
            entry.Code = ServiceLocator.GameClient.Session._inventoryItems(v).ItemId.ToString
            drr.Add(entry)
            ' cost sums price times count over the inventory rows in a ULong. For example, two
            ' items at 100 plus one at 50 gives 250.
            cost = cost + ServiceLocator.GameClient.Session._inventoryItems(v).price * ServiceLocator.GameClient.Session._inventoryItems(v).count
        Next
        ' A loaded store subtracts the cart cost from the money, and any other store adds it. With
        ' AdenaTotal 1000 and cost 250 the balance shows 750 or 1250.
        If ServiceLocator.GameClient.Session.IsStoreLoaded Then
            Me.BalanceTextBox.Text = String.Format("{0}", ServiceLocator.GameClient.Session.AdenaTotal - cost)
        Else
            Me.BalanceTextBox.Text = String.Format("{0}", ServiceLocator.GameClient.Session.AdenaTotal + cost)
        End If
        Me.CartGrid.ItemsSource = drr
        ' The panel is only made visible here when IsVerbose is false.
        If Not ProtocolSession.IsVerbose Then VisibilityHelper.Show(Me, True)
    End Sub
    ''' <summary>
    ''' Copies the selected offer row into the cart and does nothing when no row is selected. The
    ''' cart is the grid's own ItemsSource list, changed in place and then rebound.
    ''' </summary>
    Private Sub btAddItem(ByVal a As Object, ByVal b As RoutedEventArgs) Handles AddButton.Click
        If Me.OfferGrid.SelectedIndex <> -1 Then
            Dim drr As List(Of ProtocolSession.ListingEntry) = Me.CartGrid.ItemsSource
            If drr Is Nothing Then drr = New List(Of ProtocolSession.ListingEntry)
            If ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Dim si As ProtocolSession.ListingEntry = TryCast(Me.OfferGrid.SelectedItem, ProtocolSession.ListingEntry)
                ' Offer rows whose price equals the decoded marker string cannot be added.
                If si.price = StringDecoder.Decode(ChrW(15)) Then Return
                ' The warehouse item is found by Key. Enchant 4 or 5 adds one row carrying the
                ' whole count, and any other value adds one row of count 1 per unit, so a count of
                ' 3 adds three rows. The offer list is left unchanged in this branch.
                For Each shopItem As ProtocolSession.ShopItem In ServiceLocator.GameClient.Session._warehouseItems
                    If si.objectID = shopItem.Key.ToString Then
                        If shopItem.Enchant = 5 Or shopItem.Enchant = 4 Then
                            Dim dd As New ProtocolSession.ListingEntry(si.ItemName, StaticHelpers.ParseNumber(si.count), String.Format("{0}", CLng(StaticHelpers.ParseNumber(si.price))), si.objectID, si.bmp)
                            drr.Add(dd)
                        Else
                            For j As Integer = 0 To CInt(StaticHelpers.ParseNumber(si.count)) - 1
                                Dim dd As New ProtocolSession.ListingEntry(si.ItemName, CStr(1), String.Format("{0}", CLng(StaticHelpers.ParseNumber(si.price))), si.objectID, si.bmp)
                                drr.Add(dd)
                            Next
                        End If
                        Exit For
                    End If
                Next
            Else
                ' When the store is not loaded, a row with the same objectID already in the cart
                ' is merged into, rather than duplicated.
                Dim siU As New BuyContext
                Dim isNewRow As Boolean = True
                siU.Item = TryCast(Me.OfferGrid.SelectedItem, ProtocolSession.ListingEntry)
                If siU.Item.price = StringDecoder.Decode(ChrW(15)) Then Return
                Dim stockIndex As Integer
                For index As Integer = 0 To drr.Count - 1
                    If drr(index).objectID = siU.Item.objectID Then
                        ' A count equal to the second decoded marker is replaced by the real
                        ' warehouse count, found through the MatchesCartItem callback, and both
                        ' rows are flagged as a whole stack. If no warehouse item matches, the
                        ' count becomes the first marker and the flag is cleared.
                        If siU.Item.count = StringDecoder.Decode(ChrW(18) & ChrW(14)) Then
                            stockIndex = StaticHelpers.FindIndex(ServiceLocator.GameClient.Session._warehouseItems, AddressOf siU.MatchesCartItem)
                            If Not stockIndex = -1 Then
                                siU.Item.count = ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count.ToString
                                siU.Item.IsWholeStack = True
                                drr(index).IsWholeStack = True
                            Else
                                siU.Item.count = StringDecoder.Decode(ChrW(15))
                                siU.Item.IsWholeStack = False
                                drr(index).IsWholeStack = False
                            End If
                        Else
                            siU.Item.IsWholeStack = False
                            drr(index).IsWholeStack = False
                        End If
                        ' The merged count is the old cart count plus the added count, so 5 in the
                        ' cart plus 3 gives 8. The price is overwritten with the offer row's
                        ' price.
                        drr(index).count = (CLng(StaticHelpers.ParseNumber(drr(index).count)) + CLng(StaticHelpers.ParseNumber(siU.Item.count))).ToString
                        drr(index).price = String.Format("{0}", CLng(StaticHelpers.ParseNumber(siU.Item.price)))
                        isNewRow = False
                        Exit For
                    End If
                Next

                ' With no matching cart row a new row is appended. The whole-stack flag is carried
                ' over only on the marker path; the plain path leaves it at its default.
                If isNewRow Then
                    If siU.Item.count = StringDecoder.Decode(ChrW(18) & ChrW(14)) Then
                        stockIndex = StaticHelpers.FindIndex(ServiceLocator.GameClient.Session._warehouseItems, AddressOf siU.MatchesNewItem)
                        If Not stockIndex = -1 Then
                            siU.Item.count = ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count.ToString
                            siU.Item.IsWholeStack = True
                        Else
                            siU.Item.count = StringDecoder.Decode(ChrW(15))
                            siU.Item.IsWholeStack = False
                        End If
                        Dim newRow As New ProtocolSession.ListingEntry(siU.Item.ItemName, StaticHelpers.ParseNumber(siU.Item.count), String.Format("{0}", CLng(StaticHelpers.ParseNumber(siU.Item.price))), siU.Item.objectID, siU.Item.bmp)
                        newRow.IsWholeStack = siU.Item.IsWholeStack
                        drr.Add(newRow)
                    Else
                        drr.Add(New ProtocolSession.ListingEntry(siU.Item.ItemName, StaticHelpers.ParseNumber(siU.Item.count), String.Format("{0}", CLng(StaticHelpers.ParseNumber(siU.Item.price))), siU.Item.objectID, siU.Item.bmp))
                    End If
                End If
            End If
            ' Clearing ItemsSource first makes the grid rebind, because the same list instance is
            ' assigned back.
            Me.CartGrid.ItemsSource = Nothing
            Me.CartGrid.ItemsSource = drr
            ' The balance is recomputed over all cart rows against the money box. With money 1000
            ' and rows of 2 at 100 each, it shows 800 for a loaded store and 1200 otherwise.
            Dim cost As ULong = 0
            For Each row As ProtocolSession.ListingEntry In drr
                cost = cost + CULng(StaticHelpers.ParseNumber(row.price)) * CULng(StaticHelpers.ParseNumber(row.count))
            Next
            If ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Me.BalanceTextBox.Text = String.Format("{0}", CLng(StaticHelpers.ParseNumber(Me.MoneyTextBox.Text)) - cost)
            Else
                Me.BalanceTextBox.Text = String.Format("{0}", CLng(StaticHelpers.ParseNumber(Me.MoneyTextBox.Text)) + cost)
            End If
            ' For a store that is not loaded, the added quantity is taken out of stock. The
            ' selected offer row and siU.Item refer to the same object, so its count may already
            ' have been replaced above.
            If Not ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Dim sellContext As New SellContext
                Dim selectedIndex As Integer = 0
                selectedIndex = Me.OfferGrid.SelectedIndex
                drr = Me.OfferGrid.ItemsSource
                If drr Is Nothing Then drr = New List(Of ProtocolSession.ListingEntry)
                sellContext.Item = TryCast(Me.OfferGrid.SelectedItem, ProtocolSession.ListingEntry)
                Dim stockIndex As Integer = StaticHelpers.FindIndex(ServiceLocator.GameClient.Session._warehouseItems, AddressOf sellContext.MatchesSelected)
                If Not stockIndex = -1 Then
                    ' The remaining stock goes into both the offer row and the warehouse item. For
                    ' example, stock 10 with 3 added leaves 7 in each, and a result of 0 removes
                    ' the offer row and moves the selection up by one.
                    sellContext.Item.count = Decimal.Subtract(ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count, CLng(StaticHelpers.ParseNumber(sellContext.Item.count))).ToString
                    ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count = CLng(StaticHelpers.ParseNumber(sellContext.Item.count))
                    If ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count = 0 Then
                        drr.RemoveAt(Me.OfferGrid.SelectedIndex)
                        selectedIndex = Me.OfferGrid.SelectedIndex - 1
                    End If
                End If
                Me.OfferGrid.ItemsSource = Nothing
                Me.OfferGrid.ItemsSource = drr
                ' A kept selection must fall between 1 and Count-1, otherwise the first row is
                ' selected. Any exception from selecting or scrolling is swallowed.
                Try
                    Me.OfferGrid.SelectedIndex = If(selectedIndex > 0 And selectedIndex < drr.Count, selectedIndex, 0)
                    Me.OfferGrid.UpdateLayout()
                    If Me.OfferGrid.SelectedIndex >= 0 Then
                        Me.OfferGrid.ScrollIntoView(Me.OfferGrid.SelectedItem, Me.OfferGrid.Columns(0))
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected cart row. When the store is not loaded, its quantity first goes back to
    ''' the offer list and the warehouse stock.
    ''' </summary>
    Private Sub btRemoveItem(ByVal a As Object, ByVal b As RoutedEventArgs) Handles RemoveButton.Click
        If Me.CartGrid.SelectedIndex <> -1 Then
            Dim drr As List(Of ProtocolSession.ListingEntry)
            Dim cost As ULong
            If Not ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Dim siU As New AddContext
                drr = Me.OfferGrid.ItemsSource
                If drr Is Nothing Then drr = New List(Of ProtocolSession.ListingEntry)
                Dim isNewRow As Boolean = True
                siU.Item = TryCast(Me.CartGrid.SelectedItem, ProtocolSession.ListingEntry)
                ' The warehouse match is looked up once before the loop so that the merge below
                ' can write the new total back to that entry.
                Dim stockIndex As Integer = StaticHelpers.FindIndex(ServiceLocator.GameClient.Session._warehouseItems, AddressOf siU.MatchesWarehouseItem)
                For index As Integer = 0 To drr.Count - 1
                    If drr(index).objectID = siU.Item.objectID Then
                        ' The returned quantity is added to the existing offer row, so 7 plus 3
                        ' gives 10, and the warehouse count is set to that same 10.
                        drr(index).count = (CLng(StaticHelpers.ParseNumber(drr(index).count)) + CLng(StaticHelpers.ParseNumber(siU.Item.count))).ToString
                        If Not stockIndex = -1 Then ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count = CLng(StaticHelpers.ParseNumber(drr(index).count))
                        isNewRow = False
                        Exit For
                    End If
                Next

                ' With no offer row to merge into, an item missing from the warehouse is copied
                ' there from its inventory entry, keeping the inventory count. Otherwise the
                ' warehouse count is set to the returned count. A new offer row is appended in
                ' both cases.
                If isNewRow Then
                    If stockIndex = -1 Then
                        stockIndex = StaticHelpers.FindIndex(ServiceLocator.GameClient.Session._inventoryItems, AddressOf siU.MatchesInventoryItem)
                        ServiceLocator.GameClient.Session._warehouseItems.Add(New ProtocolSession.ShopItem With {.count = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).count, .Durability = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).Durability, .ItemId = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).ItemId, .name = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).name, .Key = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).Key, .price = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).price, .Enchant = ServiceLocator.GameClient.Session._inventoryItems(stockIndex).Enchant})
                    Else
                        ServiceLocator.GameClient.Session._warehouseItems(stockIndex).count = CLng(StaticHelpers.ParseNumber(siU.Item.count))
                    End If
                    drr.Add(New ProtocolSession.ListingEntry(siU.Item.ItemName, StaticHelpers.ParseNumber(siU.Item.count), StaticHelpers.ParseNumber(siU.Item.price), siU.Item.objectID, siU.Item.bmp))
                End If
                Me.OfferGrid.ItemsSource = Nothing
                Me.OfferGrid.ItemsSource = drr
            End If
            ' The cart row is removed by its selected index in every store state, and the balance
            ' is then recomputed exactly as in btAddItem.
            drr = Me.CartGrid.ItemsSource
            If drr Is Nothing Then drr = New List(Of ProtocolSession.ListingEntry)
            drr.RemoveAt(Me.CartGrid.SelectedIndex)
            Me.CartGrid.ItemsSource = Nothing
            Me.CartGrid.ItemsSource = drr
            cost = 0
            For Each row As ProtocolSession.ListingEntry In drr
                cost = cost + CULng(StaticHelpers.ParseNumber(row.price)) * CULng(StaticHelpers.ParseNumber(row.count))
            Next
            If ServiceLocator.GameClient.Session.IsStoreLoaded Then
                Me.BalanceTextBox.Text = String.Format("{0}", CLng(StaticHelpers.ParseNumber(Me.MoneyTextBox.Text)) - cost)
            Else
                Me.BalanceTextBox.Text = String.Format("{0}", CLng(StaticHelpers.ParseNumber(Me.MoneyTextBox.Text)) + cost)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the cart, message and option, posts the submission to the session and closes the
    ''' panel straight away without waiting for the send.
    ''' </summary>
    Private Sub btConfirm(ByVal a As Object, ByVal b As RoutedEventArgs) Handles ConfirmButton.Click
        Dim drr As List(Of ProtocolSession.ListingEntry) = Me.CartGrid.ItemsSource
        If drr Is Nothing Then drr = New List(Of ProtocolSession.ListingEntry)
        Dim dc As New SendRequest
        dc.Items = drr
        dc.msg = Me.MessageBox.Text
        ' The option index is the combo index plus one only when the checkbox is both checked and
        ' visible, and 0 otherwise. Combo index 2 therefore sends 3.
        dc.OptionIndex = If(Me.OptionCheckBox.IsChecked And Me.OptionCheckBox.Visibility = Visibility.Visible, Me.OptionComboBox.SelectedIndex + 1, 0)
        ServiceLocator.GameClient.Session.Post(AddressOf Me.SubmitRequest, dc)
        VisibilityHelper.Close(Me)
    End Sub
    ''' <summary>
    ''' Carries the cart rows, the message text and the option index from btConfirm to
    ''' SubmitRequest.
    ''' </summary>
    Public NotInheritable Class SendRequest
        Public Items As List(Of ProtocolSession.ListingEntry)
        Public msg As String
        Public OptionIndex As Integer
    End Class
    Partial Friend NotInheritable Class BuyContext
        Public Item As ProtocolSession.ListingEntry
    End Class
    Partial Friend NotInheritable Class SellContext
        Public Item As ProtocolSession.ListingEntry
    End Class
    Partial Friend NotInheritable Class AddContext
        Public Item As ProtocolSession.ListingEntry
    End Class
    ''' <summary>
    ''' Phase picks the list conversion and the writer call. Buying uses ToBuyList, while Selling
    ''' and PackageSelling use ToSellList with a flag of 0 or 1. DwarvenCrafting and CommonCrafting
    ''' use ToCraftList with type 0 or 1. For any other phase nothing is written between Start and
    ''' Finish, yet the bytes are still sent. The writer is closed after sending.
    ''' </summary>
    Public Sub SubmitRequest(ByVal dd As SendRequest)
        Dim writer As New PacketWriter
        writer.Start()
        Select Case ServiceLocator.GameClient.Session.Phase
            Case ProtocolSession.SessionState.Buying
                Dim items As List(Of ItemInfo) = ToBuyList(dd.Items)
                writer.WriteBuyList(0, dd.msg, dd.OptionIndex, items)
            Case ProtocolSession.SessionState.Selling
                Dim items As List(Of ItemInfo) = ToSellList(dd.Items)
                writer.WriteSellList(0, dd.msg, dd.OptionIndex, 0, items)
            Case ProtocolSession.SessionState.PackageSelling
                Dim items As List(Of ItemInfo) = ToSellList(dd.Items)
                writer.WriteSellList(0, dd.msg, dd.OptionIndex, 1, items)
            Case ProtocolSession.SessionState.DwarvenCrafting
                Dim items As List(Of ItemInfo) = ToCraftList(dd.Items)
                writer.WriteCraftList(0, dd.msg, items)
            Case ProtocolSession.SessionState.CommonCrafting
                Dim items As List(Of ItemInfo) = ToCraftList(dd.Items)
                writer.WriteCraftList(1, dd.msg, items)
        End Select
        writer.Finish()
        ClientState.VisualScript.Send(writer.ToArray())
        writer.Close()
    End Sub
    ''' <summary>
    ''' Reads the recipe fields for each row's objectID. A row is skipped when field 1 equals the
    ''' decoded marker; otherwise field 4 gives the id and field 7 the success rate, and the price
    ''' comes from the row.
    ''' </summary>
    Private Function ToCraftList(ByVal dd As List(Of ProtocolSession.ListingEntry)) As List(Of ItemInfo)
        Dim result As New List(Of ItemInfo)
        Dim nx As ItemInfo
        For Each row As ProtocolSession.ListingEntry In dd
            Dim n() As String = ImageResourceLoader.GetRecipeFields(CUInt(row.objectID))
            If Not n(1) = StringDecoder.Decode(ChrW(15)) Then
                nx = New ItemInfo
                nx.id = CUInt(n(4))
                nx.SuccessRate = CByte(n(7))
                nx.price = CLng(StaticHelpers.ParseNumber(row.price))
                result.Add(nx)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Looks each row up by objectID in the inventory first and then in the warehouse, and drops
    ''' rows found in neither. The id comes from the item's Level, and all six resistances are
    ''' copied.
    ''' </summary>
    Private Function ToBuyList(ByVal dd As List(Of ProtocolSession.ListingEntry)) As List(Of ItemInfo)
        Dim mm As ProtocolSession.ItemInfo
        Dim result As New List(Of ItemInfo)
        Dim nx As ItemInfo
        For Each row As ProtocolSession.ListingEntry In dd
            mm = ServiceLocator.GameClient.Session.FindInventoryItem(CInt(row.objectID))
            If Not mm Is Nothing Then
                nx = New ItemInfo
                nx.id = mm.Level
                nx.count = CLng(StaticHelpers.ParseNumber(row.count))
                nx.price = CLng(StaticHelpers.ParseNumber(row.price))
                nx.EnchantLevel = mm.EnchantLevel
                nx.AttackElementType = mm.AttackElementType
                nx.AttackElementPower = mm.AttackElementPower
                For I As Integer = 0 To 5
                    nx.Resistances(I) = mm.Resistances(I)
                Next
                result.Add(nx)
                ' Skips the warehouse lookup so that a row found in both lists is added only once.
                Continue For
            End If
            mm = ServiceLocator.GameClient.Session.FindWarehouseItem(CUInt(row.objectID))
            If Not mm Is Nothing Then
                nx = New ItemInfo
                nx.id = mm.Level
                nx.count = CLng(StaticHelpers.ParseNumber(row.count))
                nx.price = CLng(StaticHelpers.ParseNumber(row.price))
                nx.EnchantLevel = mm.EnchantLevel
                nx.AttackElementType = mm.AttackElementType
                nx.AttackElementPower = mm.AttackElementPower
                For I As Integer = 0 To 5
                    nx.Resistances(I) = mm.Resistances(I)
                Next
                result.Add(nx)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Looks rows up only in the inventory, so rows without an inventory match are left out.
    ''' Whole-stack rows are sent with count -1 instead of their number.
    ''' </summary>
    Private Function ToSellList(ByVal dd As List(Of ProtocolSession.ListingEntry)) As List(Of ItemInfo)
        Dim mm As ProtocolSession.ItemInfo
        Dim result As New List(Of ItemInfo)
        Dim nx As ItemInfo
        For Each row As ProtocolSession.ListingEntry In dd
            mm = ServiceLocator.GameClient.Session.FindInventoryItem(CInt(row.objectID))
            If Not mm Is Nothing Then
                nx = New ItemInfo
                nx.id = mm.Level
                If row.IsWholeStack Then
                    nx.count = -1
                Else
                    nx.count = CLng(StaticHelpers.ParseNumber(row.count))
                End If
                nx.price = CLng(StaticHelpers.ParseNumber(row.price))
                nx.EnchantLevel = mm.EnchantLevel
                nx.AttackElementType = mm.AttackElementType
                nx.AttackElementPower = mm.AttackElementPower
                For I As Integer = 0 To 5
                    nx.Resistances(I) = mm.Resistances(I)
                Next
                result.Add(nx)
            End If
        Next
        Return result
    End Function
#Region "Window Control"
    ''' <summary>
    ''' dragStart is the press point relative to the pressed element, and isDragging is true from
    ''' button down to button up.
    ''' </summary>
    Private dragStart As Point
    Private isDragging As Boolean = False
    Private Sub StartDrag(ByVal a As Object, ByVal b As MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonDown
        ' Capturing the mouse keeps MoveDrag and DropDrag receiving events even when the pointer
        ' leaves the panel.
        Me.LayoutRoot.CaptureMouse()
        dragStart = b.GetPosition(TryCast(a, UIElement))
        isDragging = True
        b.Handled = True
    End Sub

    Private Sub DropDrag(ByVal a As Object, ByVal b As MouseButtonEventArgs) Handles LayoutRoot.MouseLeftButtonUp
        Me.LayoutRoot.ReleaseMouseCapture()
        If isDragging Then
            b.Handled = True
        End If
        isDragging = False
    End Sub

    Private Sub MoveDrag(ByVal a As Object, ByVal b As MouseEventArgs) Handles LayoutRoot.MouseMove
        If isDragging Then
            ' The translation is the pointer position in the panel minus the press offset.
            ' Pressing at (20,10) and moving to (120,60) gives X 100 and Y 50.
            Me.TransformMove.X = b.GetPosition(Me).X - dragStart.X
            Me.TransformMove.Y = b.GetPosition(Me).Y - dragStart.Y
        End If
    End Sub
    Private Sub ParentMove(ByVal a As Object, ByVal b As MouseButtonEventArgs) Handles OfferGrid.MouseLeftButtonDown
        ' Marking the press handled keeps clicks in the offer grid from bubbling up to LayoutRoot
        ' and starting a drag.
        b.Handled = True
    End Sub
    Private Sub DisableEventHandle(ByVal a As Object, ByVal b As MouseButtonEventArgs) Handles CartGrid.MouseLeftButtonDown
        ' Same as for the offer grid: clicks in the cart grid must not start a drag.
        b.Handled = True
    End Sub
#End Region
    ''' <summary>
    ''' Checks the selected offer row after a cell edit against the warehouse item with the same
    ''' Key. An invalid count or price first reverts to the stored values.
    ''' </summary>
    Private Sub OfferGrid_CellEditEnded(ByVal sender As Object, ByVal e As DataGridCellEditEndedEventArgs) Handles OfferGrid.CellEditEnded
        Dim siU As ProtocolSession.ListingEntry = TryCast(Me.OfferGrid.SelectedItem, ProtocolSession.ListingEntry)
        If Not siU Is Nothing Then
            Dim isInvalid As Boolean = False
            If Not StaticHelpers.IsValidCount(siU.count) OrElse Not StaticHelpers.IsValidPrice(siU.price) Then
                isInvalid = True
            End If
            For Each shopItem As ProtocolSession.ShopItem In ServiceLocator.GameClient.Session._warehouseItems
                If shopItem.Key.ToString = siU.objectID Then
                    If isInvalid Then
                        siU.count = shopItem.count.ToString
                        siU.price = shopItem.price.ToString
                    End If
                    ' When busy, the count is forced back to the stock count. For a loaded store,
                    ' a count times price above the balance lowers the price to the balance
                    ' divided by the count and truncated, or to 0 when the balance is not
                    ' positive; balance 1000 with count 3 gives 333.
                    If ServiceLocator.GameClient.Session.IsBusy Then
                        If shopItem.count <> CUInt(StaticHelpers.ParseNumber(siU.count)) Then
                            siU.count = shopItem.count.ToString
                        End If
                    ElseIf ServiceLocator.GameClient.Session.IsStoreLoaded Then
                        If CULng(StaticHelpers.ParseNumber(siU.count)) < 0 Then
                            siU.count = shopItem.count.ToString
                        End If
                        If CULng(StaticHelpers.ParseNumber(siU.count)) * CULng(StaticHelpers.ParseNumber(siU.price)) > CLng(StaticHelpers.ParseNumber(Me.BalanceTextBox.Text)) Then
                            siU.price = String.Format("{0}", If(CLng(StaticHelpers.ParseNumber(Me.BalanceTextBox.Text)) > 0, Fix(CLng(StaticHelpers.ParseNumber(Me.BalanceTextBox.Text)) / CULng(StaticHelpers.ParseNumber(siU.count))), 0))
                        End If
                    Else
                        ' For a store that is not loaded, a count above stock reverts to the stock
                        ' count unless it equals the decoded marker.
                        If Not siU.count = StringDecoder.Decode(ChrW(18) & ChrW(14)) AndAlso (shopItem.count < CULng(StaticHelpers.ParseNumber(siU.count)) Or CULng(StaticHelpers.ParseNumber(siU.count)) < 0) Then
                            siU.count = shopItem.count.ToString
                        End If
                    End If
                    If CULng(StaticHelpers.ParseNumber(siU.price)) < 0 Then
                        siU.price = shopItem.price.ToString
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub TextMsgChangedU(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles MessageBox.TextChanged
        ' A message over 24 characters turns the box light red as a warning. The text itself is
        ' not shortened.
        If Me.MessageBox.Text.Length > 24 Then
            Me.MessageBox.Background = New SolidColorBrush(Color.FromArgb(255, 255, 160, 160))
        Else
            Me.MessageBox.Background = New SolidColorBrush(Colors.White)
        End If
    End Sub

    ''' <summary>
    ''' Clears IsVerbose, asks the session to close the store that matches the current phase, then
    ''' closes the panel.
    ''' </summary>
    Private Sub btClose(ByVal a As Object, ByVal b As RoutedEventArgs) Handles CloseButton.Click
        ProtocolSession.IsVerbose = False
        Select Case ServiceLocator.GameClient.Session.Phase
            Case ProtocolSession.SessionState.Buying
                ServiceLocator.GameClient.Session.CloseBuyStore()
            Case ProtocolSession.SessionState.Selling
                ServiceLocator.GameClient.Session.CloseSellStore()
            Case ProtocolSession.SessionState.PackageSelling
                ServiceLocator.GameClient.Session.CloseSellStore()
            Case ProtocolSession.SessionState.DwarvenCrafting
                ServiceLocator.GameClient.Session.CloseCraftStore()
            Case ProtocolSession.SessionState.CommonCrafting
                ServiceLocator.GameClient.Session.CloseCraftStore()
        End Select
        VisibilityHelper.Close(Me)
    End Sub
End Class
End Namespace
