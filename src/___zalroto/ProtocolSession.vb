Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media.Imaging

Namespace ___zalroto
''' <summary>
''' Runs one game-server session. Request methods build frames that start with a two-byte length,
''' and SocketClient splits the incoming bytes back into frames by that same length. Every send and
''' every received frame passes through one BlockingCollection drained by a single background
''' thread, so they run one at a time in arrival order. Handlers pass UI work to
''' ServiceLocator.SyncContext. Replies replace the item, store and mail lists that the Find methods
''' and the UI read, and PacketWriter builds store-list frames with the same header layout.
''' </summary>
Public NotInheritable Class ProtocolSession
    Private Const ItemListRequest As Byte = &H1
    Private Const UseItemRequest As Byte = &H2
    Private Const CrystallizeItemRequest As Byte = &H3
    Private Const ItemActionRequest As Byte = &H4
    Private Const TradeItemCountRequest As Byte = &H5
    Private Const ManageStoreRequest As Byte = &H6
    Private Const CloseBuyStoreRequest As Byte = &H7
    Private Const CloseSellStoreRequest As Byte = &H8
    Private Const CloseCraftStoreRequest As Byte = &H9
    Private Const ReadMailRequest As Byte = &HA
    Private Const ItemListReply As Byte = &H81
    Private Const StoreListReply As Byte = &H82
    Private Const MailListReply As Byte = &H83
    Private Const MailReadReply As Byte = &H84

    Public Shared IsVerbose As Boolean
    ''' <summary>
    ''' Set by each constructor, so the shared uninit disconnects the most recently created session.
    ''' </summary>
    Private Shared _current As ProtocolSession

    ''' <summary>
    ''' Starts as Buying, the enum's zero value, so IsStoreLoaded is True before any store reply
    ''' arrives.
    ''' </summary>
    Public Phase As SessionState
    Public AdenaTotal As Long
    Public _warehouseItems As New List(Of ShopItem)
    ''' <summary>
    ''' Replaced whole by each store reply; ItemCount counts this list, not _items.
    ''' </summary>
    Public _inventoryItems As New List(Of ShopItem)
    ''' <summary>
    ''' Filled by item-list replies; FindInventoryItem searches this list rather than
    ''' _inventoryItems.
    ''' </summary>
    Private _items As New List(Of ShopItem)
    Private _mails As New List(Of MailMessage)
    Private _socket As SocketClient
    ''' <summary>
    ''' Nothing in this class completes the collection, so the worker waits on it for as long as the
    ''' process runs.
    ''' </summary>
    Private ReadOnly _queue As New BlockingCollection(Of Action)

    Public Sub New()
        _current = Me
        Dim worker As New Thread(AddressOf RunQueue)
        ' Background, so the worker does not keep the process alive.
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Shared Sub uninit()
        If _current IsNot Nothing Then _current.Disconnect()
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return Phase = SessionState.DwarvenCrafting OrElse Phase = SessionState.CommonCrafting
        End Get
    End Property

    Public ReadOnly Property IsStoreLoaded As Boolean
        Get
            Return Phase = SessionState.Buying
        End Get
    End Property

    Public ReadOnly Property ItemCount As Integer
        Get
            Return _inventoryItems.Count
        End Get
    End Property

    Public Function FindInventoryItem(objectId As UInteger) As ItemInfo
        Return FindItem(_items, objectId)
    End Function

    Public Function FindWarehouseItem(objectId As UInteger) As ItemInfo
        Return FindItem(_warehouseItems, objectId)
    End Function

    Private Shared Function FindItem(list As List(Of ShopItem), objectId As UInteger) As ItemInfo
        Dim s As ShopItem = list.Find(Function(i) i.Key = objectId)
        If s Is Nothing Then Return Nothing
        ' Copies the item's type id into Level. This builds the nested ProtocolSession.ItemInfo,
        ' not the namespace-level ItemInfo that PacketWriter reads.
        Return New ItemInfo With {.objectId = s.Key, .Level = s.ItemId, .EnchantLevel = s.Enchant}
    End Function

#Region "Requests"
    Public Sub Connect()
        Dim server As ServerEntryList.Entry = ClientState.ActiveProfile(ClientState.LoginServerIndex)
        ' Frames are posted to the queue instead of being handled on the socket's callback thread,
        ' which keeps them in order with sends.
        _socket = New SocketClient(Sub(p) Post(AddressOf OnPacket, p))
        ' Blocks until the TCP connect finishes and throws SocketException on failure, so
        ' RequestItemList is queued only after a successful connect.
        _socket.Connect(server.Host, server.Port)
        RequestItemList()
    End Sub

    Public Sub Disconnect()
        Dim s As SocketClient = _socket
        ' Clearing the field first makes a second Disconnect do nothing, so Close runs at most
        ' once per connection.
        _socket = Nothing
        If s IsNot Nothing Then s.Close()
    End Sub

    Public Sub Reconnect()
        Disconnect()
        Connect()
    End Sub

    Public Sub RequestItemList()
        Request(ItemListRequest)
    End Sub

    Public Sub UseItem(objectId As UInteger)
        Request(UseItemRequest, objectId)
    End Sub

    Public Sub CrystallizeItem(objectId As UInteger, count As ULong)
        ' Passing a Long makes Request write the count as eight bytes; a count above Long.MaxValue
        ' makes CLng throw OverflowException.
        Request(CrystallizeItemRequest, objectId, CLng(count))
    End Sub

    Public Sub ItemAction(objectId As UInteger)
        Request(ItemActionRequest, objectId)
    End Sub

    Public Sub TradeItemCount(objectId As UInteger, count As ULong)
        Request(TradeItemCountRequest, objectId, CLng(count))
    End Sub

    Public Sub ManageStore(kind As UInteger)
        Request(ManageStoreRequest, kind)
    End Sub

    Public Sub CloseBuyStore()
        Request(CloseBuyStoreRequest)
    End Sub

    Public Sub CloseSellStore()
        Request(CloseSellStoreRequest)
    End Sub

    Public Sub CloseCraftStore()
        Request(CloseCraftStoreRequest)
    End Sub

    Public Sub ReadMail(mailId As UInteger)
        Request(ReadMailRequest, mailId)
    End Sub

    Public Sub Send(data As Byte())
        ' The write happens on the worker thread, in order with packet handling, and _socket is
        ' read when the action runs, not when Send is called.
        Post(Sub(d As Byte()) _socket.Send(d), data)
    End Sub

    Private Sub Request(opcode As Byte, ParamArray fields() As Object)
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        ' Placeholder for the frame length, patched once the body is written.
        w.Write(CUShort(0))
        w.Write(opcode)
        For Each f As Object In fields
            ' Long fields take eight bytes and all others four, as UInt32. Example: UseItem gives
            ' 2 + 1 + 4 = 7 bytes; CrystallizeItem adds eight more for 15.
            If TypeOf f Is Long Then w.Write(CLng(f)) Else w.Write(CUInt(f))
        Next
        ms.Position = 0
        ' BinaryWriter writes little-endian, low byte first, which matches SocketClient's
        ' received(0) + received(1) * 256. The length counts its own two bytes.
        w.Write(CUShort(ms.Length))
        Send(ms.ToArray())
    End Sub

    Public Sub Post(Of T)(action As Action(Of T), arg As T)
        ' The closure lets actions of any argument type share the one queue.
        _queue.Add(Sub() action(arg))
    End Sub

    Private Sub RunQueue()
        For Each work As Action In _queue.GetConsumingEnumerable()
            Try
                work()
            Catch ex As Exception
                ' Rethrows on the UI dispatcher with the original stack trace, while the worker
                ' moves on to the next action.
                Deployment.Current.Dispatcher.BeginInvoke(Sub() Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex).Throw())
            End Try
        Next
    End Sub
#End Region

#Region "Replies"
    Private Sub OnPacket(packet As Byte())
        Dim r As New BinaryReader(New MemoryStream(packet), Encoding.Unicode)
        ' Skips the length prefix, which SocketClient already used to cut the frame.
        r.ReadUInt16()
        Select Case r.ReadByte()
            Case ItemListReply
                _items = ReadItems(r)
                ServiceLocator.SyncContext.Sync(AddressOf ShowItems, _items)
            Case StoreListReply
                ' Store reply layout: phase byte, Int64 adena, UInt32 slot count, warehouse item
                ' list, inventory item list.
                Phase = CType(r.ReadByte(), SessionState)
                AdenaTotal = r.ReadInt64()
                Dim slots As Double = r.ReadUInt32()
                _warehouseItems = ReadItems(r)
                _inventoryItems = ReadItems(r)
                ' RefreshPanel runs on the UI thread with the slot count and the new inventory
                ' count.
                ServiceLocator.SyncContext.Sync(Sub(s As Double) ServiceLocator.GameClient.StorePanel.RefreshPanel(s, ItemCount), slots)
            Case MailListReply
                Dim mails As New List(Of MailMessage)
                ' The bound is read once before the loop, so a count of zero adds nothing. Each
                ' record holds a UInt32 id, a read byte (any nonzero value counts as read), then
                ' sender and subject strings.
                For i As UInteger = 1 To r.ReadUInt32()
                    mails.Add(New MailMessage With {.id = r.ReadUInt32(), .read = r.ReadByte() <> 0, .sender = ReadString(r), .subject = ReadString(r)})
                Next
                _mails = mails
                ' LoadMessages runs here on the worker thread; only ShowModal is marshalled to the
                ' UI thread.
                ServiceLocator.GameClient.Mails.LoadMessages(mails)
                ServiceLocator.SyncContext.Sync(Sub(m As MailMessageList) m.ShowModal(), ServiceLocator.GameClient.Mails)
            Case MailReadReply
                Dim id As UInteger = r.ReadUInt32()
                ' Marks every cached mail with that id; an id missing from the last mail list
                ' changes nothing.
                For Each m As MailMessage In _mails.FindAll(Function(x) x.id = id)
                    m.read = True
                Next
        End Select
    End Sub

    Private Shared Function ReadItems(r As BinaryReader) As List(Of ShopItem)
        Dim list As New List(Of ShopItem)
        For i As UInteger = 1 To r.ReadUInt32()
            ' Each record is a UInt32 object id, UInt32 item id, Int64 count, Int64 price and
            ' UInt32 enchant, which is 28 fixed bytes, followed by the name. Initializers run in
            ' the written order, and that order is the read order.
            list.Add(New ShopItem With {.Key = r.ReadUInt32(), .ItemId = CInt(r.ReadUInt32()), .count = r.ReadInt64(), .price = r.ReadInt64(), .Enchant = CInt(r.ReadUInt32()), .name = ReadString(r)})
        Next
        Return list
    End Function

    Private Shared Function ReadString(r As BinaryReader) As String
        Dim sb As New StringBuilder
        ' The reader uses Encoding.Unicode, so each ReadChar takes one UTF-16 char. The NUL
        ' terminator is consumed but not appended, and a missing terminator ends in
        ' EndOfStreamException.
        Dim c As Char = r.ReadChar()
        Do Until c = ChrW(0)
            sb.Append(c)
            c = r.ReadChar()
        Loop
        Return sb.ToString()
    End Function

    Private Sub ShowItems(items As List(Of ShopItem))
        ' Rows keep the object id as a string, which the page's handlers turn back into a number
        ' with CUInt; item 57's icon path is icon/57.png.
        Dim rows As List(Of ListingEntry) = items.ConvertAll(Function(s) New ListingEntry(s.name, s.count.ToString(), s.price.ToString(), s.Key.ToString(), ImageResourceLoader.LoadBitmap(ImageResourceLoader.GetIconPath(s.ItemId))) With {.Code = s.ItemId.ToString()})
        ' Both grids share one list instance.
        ServiceLocator.GameClient.Page.CtlDataGrid6.ItemsSource = rows
        ServiceLocator.GameClient.Page.CtlDataGrid3.ItemsSource = rows
    End Sub
#End Region

#Region "Types"
    Public Enum SessionState
        Buying
        Selling
        PackageSelling
        DwarvenCrafting
        CommonCrafting
    End Enum

    Public NotInheritable Class ListingEntry
        Public Property ItemName As String
        Public Property count As String
        Public Property price As String
        Public Property objectID As String
        Public Property bmp As BitmapImage
        Public Property Code As String
        Public Property IsWholeStack As Boolean

        Public Sub New(name As String, count As String, price As String, objectID As String, bmp As BitmapImage)
            Me.ItemName = name
            Me.count = count
            Me.price = price
            Me.objectID = objectID
            Me.bmp = bmp
        End Sub
    End Class

    Public NotInheritable Class ShopItem
        Public Key As UInteger
        Public ItemId As Integer
        Public name As String
        Public count As Long
        Public price As Long
        Public Enchant As Integer
        Public Durability As Integer
    End Class

    Public NotInheritable Class ItemInfo
        Public objectId As UInteger
        Public Level As Integer
        Public EnchantLevel As Integer
        Public AttackElementType As Integer
        Public AttackElementPower As Integer
        ''' <summary>
        ''' Six elements, indices 0 to 5.
        ''' </summary>
        Public Resistances(5) As Integer
    End Class

    Public NotInheritable Class MailMessage
        Public Property id As UInteger
        Public Property sender As String
        Public Property subject As String
        Public Property read As Boolean
    End Class
#End Region
End Class

Public NotInheritable Class SocketClient
    Private _socket As Socket
    Private ReadOnly _received As New List(Of Byte)
    Private ReadOnly _onPacket As Action(Of Byte())

    Public Sub New(onPacket As Action(Of Byte()))
        _onPacket = onPacket
    End Sub

    Public Sub Connect(host As String, port As Integer)
        _socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim args As New SocketAsyncEventArgs With {.RemoteEndPoint = New DnsEndPoint(host, port)}
        Dim done As New ManualResetEvent(False)
        AddHandler args.Completed, Sub(s, e) done.Set()
        ' ConnectAsync returns False when it finished synchronously; Completed then never fires,
        ' so the wait happens only on True.
        If _socket.ConnectAsync(args) Then done.WaitOne()
        If args.SocketError <> SocketError.Success Then Throw New SocketException(CInt(args.SocketError))
        Dim receive As New SocketAsyncEventArgs
        ' Each read takes up to 8192 bytes, and a longer frame builds up in _received across
        ' reads.
        receive.SetBuffer(New Byte(8191) {}, 0, 8192)
        AddHandler receive.Completed, AddressOf OnReceived
        If Not _socket.ReceiveAsync(receive) Then OnReceived(_socket, receive)
    End Sub

    Private Sub OnReceived(sender As Object, e As SocketAsyncEventArgs)
        Do
            ' An error or a zero-byte read, which means the peer closed, ends the loop without
            ' starting another receive.
            If e.SocketError <> SocketError.Success OrElse e.BytesTransferred = 0 Then Return
            _received.AddRange(New ArraySegment(Of Byte)(e.Buffer, 0, e.BytesTransferred))
            ' Cuts complete frames from the front of the buffer. Example: bytes 07 00 followed by
            ' five more make one 7-byte frame; with only six bytes in hand, the loop waits for the
            ' next read.
            Do While _received.Count >= 2 AndAlso _received.Count >= _received(0) + _received(1) * 256
                Dim length As Integer = _received(0) + _received(1) * 256
                _onPacket(_received.GetRange(0, length).ToArray())
                _received.RemoveRange(0, length)
            Loop
            Dim s As Socket = _socket
            ' Close clears _socket first, so Nothing here stops the loop instead of receiving on a
            ' closed socket.
            If s Is Nothing Then Return
            Try
                ' True means Completed will call back later, so return; False means the data is
                ' already in e, and the outer loop handles it without recursion.
                If s.ReceiveAsync(e) Then Return
            Catch ex As ObjectDisposedException
                Return
            End Try
        Loop
    End Sub

    Public Sub Send(data As Byte())
        Dim args As New SocketAsyncEventArgs
        args.SetBuffer(data, 0, data.Length)
        ' Each send uses fresh args, and its completion is neither awaited nor checked.
        _socket.SendAsync(args)
    End Sub

    Public Sub Close()
        Dim s As Socket = _socket
        _socket = Nothing
        ' Shutdown is called only on a connected socket.
        If s IsNot Nothing AndAlso s.Connected Then s.Shutdown(SocketShutdown.Both)
        If s IsNot Nothing Then s.Close()
    End Sub
End Class

''' <summary>
''' Call Start, then one Write…List, then Finish before ToArray; Finish patches the length over the
''' placeholder that Start wrote.
''' </summary>
Public NotInheritable Class PacketWriter
    Private Const SetBuyList As Byte = &HB
    Private Const SetSellList As Byte = &HC
    Private Const SetCraftList As Byte = &HD

    Private _stream As MemoryStream
    Private _writer As BinaryWriter

    Public Sub Start()
        _stream = New MemoryStream
        _writer = New BinaryWriter(_stream)
        _writer.Write(CUShort(0))
    End Sub

    Public Sub WriteBuyList(kind As Integer, message As String, [option] As Integer, items As List(Of ItemInfo))
        WriteHeader(SetBuyList, kind, message)
        _writer.Write(CUInt([option]))
        WriteItems(items)
    End Sub

    Public Sub WriteSellList(kind As Integer, message As String, [option] As Integer, package As Integer, items As List(Of ItemInfo))
        WriteHeader(SetSellList, kind, message)
        _writer.Write(CUInt([option]))
        _writer.Write(CUInt(package))
        WriteItems(items)
    End Sub

    Public Sub WriteCraftList(kind As Integer, message As String, items As List(Of ItemInfo))
        WriteHeader(SetCraftList, kind, message)
        _writer.Write(CUInt(items.Count))
        For Each item As ItemInfo In items
            _writer.Write(item.id)
            _writer.Write(item.price)
            ' Each craft entry is 13 bytes: UInt32 id, Int64 price and one success-rate byte.
            _writer.Write(item.SuccessRate)
        Next
    End Sub

    Private Sub WriteHeader(opcode As Byte, kind As Integer, message As String)
        _writer.Write(opcode)
        _writer.Write(CUInt(kind))
        ' UTF-16 with a trailing NUL char, the same form ReadString reads.
        _writer.Write(Encoding.Unicode.GetBytes(message & ChrW(0)))
    End Sub

    Private Sub WriteItems(items As List(Of ItemInfo))
        _writer.Write(CUInt(items.Count))
        For Each item As ItemInfo In items
            _writer.Write(item.id)
            _writer.Write(item.count)
            _writer.Write(item.price)
            ' Nine UInt32 values per item (enchant, element type, element power, six resistances),
            ' so each item takes 4 + 8 + 8 + 36 = 56 bytes. A negative value makes CUInt throw
            ' OverflowException.
            For Each value As Integer In New Integer() {item.EnchantLevel, item.AttackElementType, item.AttackElementPower}.Concat(item.Resistances)
                _writer.Write(CUInt(value))
            Next
        Next
    End Sub

    Public Sub Finish()
        _stream.Position = 0
        ' A frame longer than 65535 bytes makes CUShort throw OverflowException.
        _writer.Write(CUShort(_stream.Length))
        ' Moves back to the end, so later writes append rather than overwrite the body.
        _stream.Position = _stream.Length
    End Sub

    Public Function ToArray() As Byte()
        Return _stream.ToArray()
    End Function

    Public Sub Close()
        _writer.Close()
    End Sub
End Class

''' <summary>
''' The namespace-level ItemInfo that PacketWriter reads, separate from ProtocolSession.ItemInfo.
''' </summary>
Public NotInheritable Class ItemInfo
    Public id As UInteger
    Public count As Long
    Public price As Long
    Public EnchantLevel As Integer
    Public AttackElementType As Integer
    Public AttackElementPower As Integer
    Public Resistances(5) As Integer
    Public SuccessRate As Byte
End Class
End Namespace
