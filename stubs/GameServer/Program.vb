' Stand-in for the game server: prints the client's packets and answers them from a world file.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Const RequestItemList As Byte = &H1
    Const UseItem As Byte = &H2
    Const CrystallizeItem As Byte = &H3
    Const ItemAction As Byte = &H4
    Const TradeItemCount As Byte = &H5
    Const ManageStore As Byte = &H6
    Const CloseBuyStore As Byte = &H7
    Const CloseSellStore As Byte = &H8
    Const CloseCraftStore As Byte = &H9
    Const ReadMail As Byte = &HA
    Const SetBuyList As Byte = &HB
    Const SetSellList As Byte = &HC
    Const SetCraftList As Byte = &HD
    Const ItemList As Byte = &H81
    Const StoreList As Byte = &H82
    Const MailList As Byte = &H83
    Const MailRead As Byte = &H84

    Dim Adena As Long, Slots As UInteger
    Dim Items As New List(Of String()), Mails As New List(Of String())
    Dim Gate As New Object

    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 7777)
        Dim world = If(args.Length > 1, args(1), Path.Combine(AppContext.BaseDirectory, "world.txt"))
        For Each line In File.ReadAllLines(world)
            Dim f = line.Split(vbTab)
            Select Case f(0)
                Case "adena" : Adena = CLng(f(1))
                Case "slots" : Slots = CUInt(f(1))
                Case "item" : Items.Add(f)
                Case "mail" : Mails.Add(f)
            End Select
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port & ", world " & world)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Console.WriteLine("connected")
        Try
            Using client
                Dim s = client.GetStream()
                SyncLock Gate
                    Send(s, "MailList", MailList, AddressOf WriteMails)
                End SyncLock
                Dim head(1) As Byte
                Do While s.Read(head, 0, 1) = 1
                    s.ReadExactly(head, 1, 1)
                    Dim body(BitConverter.ToUInt16(head, 0) - 3) As Byte
                    s.ReadExactly(body)
                    SyncLock Gate
                        Handle(s, body(0), New BinaryReader(New MemoryStream(body, 1, body.Length - 1)), body.Length + 2)
                    End SyncLock
                Loop
            End Using
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
        Console.WriteLine("disconnected")
    End Sub

    Sub Handle(s As Stream, op As Byte, r As BinaryReader, size As Integer)
        Select Case op
            Case RequestItemList
                Console.WriteLine("RequestItemList")
                Send(s, "ItemList", ItemList, AddressOf WriteItems)
            ' UseItem, ItemAction, TradeItemCount and the store close and set requests are only
            ' printed here. No world data changes and no reply is sent, whereas a real game server
            ' acts on such requests.
            Case UseItem : Console.WriteLine("UseItem objectId=" & r.ReadUInt32())
            Case CrystallizeItem
                Dim id = r.ReadUInt32().ToString()
                Console.WriteLine("CrystallizeItem objectId=" & id & " count=" & r.ReadInt64())
                Items.RemoveAll(Function(i) i(1) = id)
            Case ItemAction : Console.WriteLine("ItemAction objectId=" & r.ReadUInt32())
            Case TradeItemCount : Console.WriteLine("TradeItemCount objectId=" & r.ReadUInt32() & " count=" & r.ReadInt64())
            Case ManageStore
                Dim kind = r.ReadUInt32()
                Console.WriteLine("ManageStore kind=" & kind)
                Send(s, "StoreList", StoreList, Sub(w)
                                       w.Write(CByte(If(kind = 0, 1, 0))) : w.Write(Adena) : w.Write(Slots)
                                       WriteItems(w) : w.Write(0UI)
                                   End Sub)
            Case CloseBuyStore : Console.WriteLine("CloseBuyStore")
            Case CloseSellStore : Console.WriteLine("CloseSellStore")
            Case CloseCraftStore : Console.WriteLine("CloseCraftStore")
            Case ReadMail
                Dim id = r.ReadUInt32()
                Console.WriteLine("ReadMail mailId=" & id)
                For Each m In Mails
                    If m(1) = id.ToString() Then m(2) = "1"
                Next
                Send(s, "MailRead", MailRead, Sub(w) w.Write(id))
            Case SetBuyList
                Console.WriteLine("SetBuyList kind=" & r.ReadUInt32() & " message=""" & Str(r) & """ option=" & r.ReadUInt32() & StoreItems(r))
            Case SetSellList
                Console.WriteLine("SetSellList kind=" & r.ReadUInt32() & " message=""" & Str(r) & """ option=" & r.ReadUInt32() & " package=" & r.ReadUInt32() & StoreItems(r))
            Case SetCraftList
                Dim text = "SetCraftList kind=" & r.ReadUInt32() & " message=""" & Str(r) & """"
                Dim n = r.ReadUInt32()
                text &= " n=" & n
                For k = 1UI To n
                    text &= vbLf & "  recipeId=" & r.ReadUInt32() & " price=" & r.ReadInt64() & " successRate=" & r.ReadByte()
                Next
                Console.WriteLine(text)
            Case Else : Console.WriteLine("unknown opcode 0x" & op.ToString("X2") & " (" & size & ")")
        End Select
    End Sub

    Function StoreItems(r As BinaryReader) As String
        Dim n = r.ReadUInt32(), text = " n=" & n
        For k = 1UI To n
            text &= vbLf & "  itemId=" & r.ReadUInt32() & " count=" & r.ReadInt64() & " price=" & r.ReadInt64() & " enchant=" & r.ReadUInt32() &
                " attackElementType=" & r.ReadUInt32() & " attackElementPower=" & r.ReadUInt32() & " resistances="
            For e = 1 To 6
                text &= r.ReadUInt32() & If(e < 6, ",", "")
            Next
        Next
        Return text
    End Function

    Sub WriteMails(w As BinaryWriter)
        w.Write(CUInt(Mails.Count))
        For Each m In Mails
            w.Write(CUInt(m(1))) : w.Write(CByte(m(2))) : Str(w, m(3)) : Str(w, m(4))
        Next
    End Sub

    Sub WriteItems(w As BinaryWriter)
        w.Write(CUInt(Items.Count))
        For Each i In Items
            w.Write(CUInt(i(1))) : w.Write(CUInt(i(2))) : w.Write(CLng(i(3))) : w.Write(CLng(i(4))) : w.Write(CUInt(i(5))) : Str(w, i(6))
        Next
    End Sub

    Function Str(r As BinaryReader) As String
        Dim sb As New StringBuilder
        Do
            Dim c = r.ReadUInt16()
            If c = 0 Then Return sb.ToString()
            sb.Append(ChrW(c))
        Loop
    End Function

    Sub Str(w As BinaryWriter, text As String)
        w.Write(Encoding.Unicode.GetBytes(text & ChrW(0)))
    End Sub

    Sub Send(s As Stream, name As String, op As Byte, fill As Action(Of BinaryWriter))
        Dim m As New MemoryStream, w As New BinaryWriter(m)
        w.Write(0US) : w.Write(op) : fill(w)
        m.Position = 0 : w.Write(CUShort(m.Length))
        s.Write(m.ToArray())
        Console.WriteLine("  -> " & name & " (" & m.Length & " bytes)")
    End Sub
End Module
