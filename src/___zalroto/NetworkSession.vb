Namespace ___zalroto
    Public NotInheritable Class NetworkSession
        Implements IDisposable


    #Region "Vars"

        Private Shared stateHandler As StateCallback

        Public IsActive As Boolean
        Public Shared EnableLogging As Boolean

        Private counter As Integer

        Private disposed As Boolean = False
        Private closed As Boolean = False
        Private ReadOnly syncRoot As New Object

    #Region "GAME STATS"
        Private stats1 As UInteger()
        Private stats2 As UInteger()

        Private stats3 As UInteger()

        Private stats4 As UInteger()

        Private stats5 As UInteger()
    #End Region

        Private clientTag As String = StringDecoder.Decode("") & ByteStringConverter.IntegerToString(0)

        Public ServerHost As String

        Public UserName As String

        Public Password As String

        Public Domain As String

    #Region "CONNECTION"
        Private connectionFlag As Boolean = False
        Private socket As SocketClient
        Private workerThread As System.Threading.Thread

        Private receiveFlag As Boolean = False
        Private packetSlots() As PacketSlot = New PacketSlot(5) {}
        Private bufferLimit As UShort = &HFFFFUS
        Private msg() As Byte
        Private receiveBuffer As Byte() = New Byte(bufferLimit) {}

        Private singleByte(0) As Byte
        Private workBuffer(&H2000) As Byte

        Private text1 As String = StringDecoder.Decode("")
        Private text2 As String = StringDecoder.Decode("")
    #Region "PACKET SYSTEM"
        Private packetCounter As UInteger

        ' recv (S)
        Private recvOp00 As Byte = &H0
        Private recvOp01 As Byte = &H1
        Private recvOp02 As Byte = &H2
        Private recvOp03 As Byte = &H3
        Private recvOp04 As Byte = &H4
        Private recvOp06 As Byte = &H6
        Private recvOp07 As Byte = &H7
        Private recvOp08 As Byte = &H8

        Private recvOp0B As Byte = &HB

        ' send (C)
        Private sendHeader(3) As Byte
        Private sendBlockA(15) As Byte
        Private sendBlockB(15) As Byte
    #End Region
    #End Region


    #Region "WORLD SYSTEM"
        Private Shared shutdownHandler As ShutdownCallback

        Private worldFlag As Byte
    #End Region

    #Region "CHATS"
        Private chatName As String
        Private chatMessage As String

        Public Endpoint As String
        Public Port As Integer
    #End Region

    #Region "CONNECT EVENTS"
        Private connectInfo As String
        Public Mode As AccountRotator.SessionStatus = AccountRotator.SessionStatus.Status2
    #End Region

    #Region "HELPERS"
        Private logHandler As System.Action(Of String)
    #End Region

        Private pendingData() As Byte

        Private statusText As String

    #End Region

    #Region "IDisposable Members"

        Protected Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    Me.Close()
                End If

            End If
            Me.disposed = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    #End Region

    #Region "CLOSE SYSTEM"
        Public Sub Close()
            SyncLock Me.syncRoot
                If Not Me.closed Then
                    If Not (Me.workerThread Is Nothing) Then
                        Try
                            Me.workerThread.Join(10)
                        Catch ex As Exception
                        Finally
                            Me.workerThread = Nothing
                        End Try
                    End If
                    If Not (Me.socket Is Nothing) Then
                        Try
                            Me.socket.Close()
                        Catch ex2 As Exception
                        Finally
                            Me.socket = Nothing
                        End Try
                    End If
                End If
                Me.closed = True
            End SyncLock
        End Sub
    #End Region

    #Region "MAIN"
        Public Sub New()

        End Sub

        Public Shared Sub StopMusic()
            ' Nothing in this program plays sound, so there is no music to stop.
        End Sub
    #End Region

    #Region "TYPES"
        Public Delegate Sub StateCallback()

        Public Structure PacketSlot
            Public SlotId As Byte
            Public Label As String
            Public Offset As Integer
            Public stat As Byte
            Public Size As UShort
            Public Checksum As UShort
        End Structure

        Public Delegate Sub ShutdownCallback()

        Public Delegate Sub ConnectedCallback()
    #End Region

    End Class
End Namespace
