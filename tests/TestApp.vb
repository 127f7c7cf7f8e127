Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Browser
Imports System.Windows.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the application as the host does and records what it reports.
Module TestApp
    ''' <summary>
    ''' Holds unhandled exceptions from the app started by Start; the list is shared by every test
    ''' and cleared only when Start runs.
    ''' </summary>
    Public Errors As New List(Of Exception)
    Public Output As New List(Of String)

    Public ReadOnly Property SiteFolder As String
        Get
            Dim dir As String = AppContext.BaseDirectory
            ' Walks up parent folders from the build output until one contains stubs/site; if none
            ' does, dir becomes Nothing at the root and Path.Combine throws.
            Do Until Directory.Exists(Path.Combine(dir, "stubs", "site"))
                dir = Path.GetDirectoryName(dir)
            Loop
            Return Path.Combine(dir, "stubs", "site")
        End Get
    End Property

    Public Function Start(Optional site As String = Nothing, Optional outOfBrowser As Boolean = False) As MainPage
        ' Module fields and the stub answers persist between tests, so they are reset before each
        ' new App is built.
        Errors.Clear()
        Output.Clear()
        HtmlPage.Output = AddressOf Output.Add
        MessageBox.Answer = Nothing
        FileDialog.Answer = Nothing
        ClientState.ServerNames = Nothing
        ClientState.LoginServerIndex = 0
        Dim app As New App()
        AddHandler app.UnhandledException, Sub(s, e) Errors.Add(e.ExceptionObject)
        ' A site argument replaces the default folder, which is how SiteFor points the app at a
        ' FakeServer.
        app.Host.Source = New Uri(Path.Combine(If(site, SiteFolder), "index.html"))
        app.IsRunningOutOfBrowser = outOfBrowser
        If outOfBrowser Then app.MainWindow = New Window
        app.RaiseStartup()
        Dim page As MainPage = CType(app.RootVisual, MainPage)
        page.RaiseLoaded()
        ' WaitFor does not throw on timeout, so the page is returned even if the login panel never
        ' collapses.
        WaitFor(Function() page.loginProcess.Visibility = Visibility.Collapsed)
        Return page
    End Function

    ' Runs the UI queue until the condition holds (replies arrive through it), five seconds at most.
    Public Sub WaitFor(condition As Func(Of Boolean))
        ' The condition is checked only after each 50 ms pass of the queue, so even a condition
        ' that already holds costs one pass.
        For i As Integer = 1 To 100
            Dispatcher.ProcessQueue(50)
            If condition() Then Return
        Next
    End Sub

    ' A site folder whose server list points at a loopback listener the test opens.
    Public Function SiteFor(server As FakeServer) As String
        Dim dir As String = Directory.CreateTempSubdirectory().FullName
        File.Copy(Path.Combine(SiteFolder, "data.zip"), Path.Combine(dir, "data.zip"))
        ' Writes one tab-separated line with the listener's port as decimal text; the temporary
        ' folder is not removed here.
        File.WriteAllText(Path.Combine(dir, "servers.txt"), "Test" & vbTab & "127.0.0.1" & vbTab & server.Port & vbTab & "en" & vbLf)
        Return dir
    End Function
End Module

' A loopback listener that hands over each packet the client sends and sends what a test gives it.
Public NotInheritable Class FakeServer
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system choose a free port, which the Port property reads back.
    ''' </summary>
    Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
    Private _client As TcpClient
    Public ReadOnly Packets As New BlockingCollection(Of Byte())

    Public Sub New()
        _listener.Start()
        ' Only one client is ever accepted.
        _listener.BeginAcceptTcpClient(AddressOf Accepted, Nothing)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Accepted(result As IAsyncResult)
        Try
            _client = _listener.EndAcceptTcpClient(result)
            Dim stream As NetworkStream = _client.GetStream()
            Do
                Dim header(1) As Byte
                stream.ReadExactly(header, 0, 2)
                ' The first two bytes are a little-endian length that counts the header itself, so
                ' 0A 00 gives a 10-byte packet and 8 more bytes are read; a length below 2 makes
                ' CopyTo throw and ends reception.
                Dim packet(header(0) + header(1) * 256 - 1) As Byte
                header.CopyTo(packet, 0)
                stream.ReadExactly(packet, 2, packet.Length - 2)
                Packets.Add(packet)
            Loop
        Catch ex As Exception
            ' Any failure, such as the client disconnecting or Dispose closing the socket,
            ' completes the collection so that waiting takes return at once.
            Packets.CompleteAdding()
        End Try
    End Sub

    Public Function NextPacket() As Byte()
        Dim packet As Byte() = Nothing
        ' Returns Nothing after 3 seconds, or once reception has ended and no packets remain.
        Packets.TryTake(packet, 3000)
        Return packet
    End Function

    Public Sub Send(opcode As Byte, ParamArray fields() As Object)
        ' _client stays Nothing until a connection is accepted, so calling this earlier throws.
        _client.GetStream().Write(Packet(opcode, fields))
    End Sub

    ' A packet as the protocol lays it out: Long as i64, Byte as u8, String as UTF-16LE ending with 0, Byte() as is, others as u32.
    Public Shared Function Packet(opcode As Byte, ParamArray fields() As Object) As Byte()
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms, Text.Encoding.Unicode)
        ' The length is a placeholder that is overwritten once the size is known.
        w.Write(CUShort(0))
        w.Write(opcode)
        For Each f As Object In fields
            Select Case True
                Case TypeOf f Is String : w.Write(Text.Encoding.Unicode.GetBytes(f & ChrW(0)))
                Case TypeOf f Is Byte() : w.Write(CType(f, Byte()))
                Case TypeOf f Is Long : w.Write(CLng(f))
                Case TypeOf f Is Byte : w.Write(CByte(f))
                Case Else : w.Write(CUInt(f))
            End Select
        Next
        ms.Position = 0
        ' The total includes the header and opcode, so Packet(5, 7) is 7 bytes starting 07 00;
        ' over 65535 bytes, CUShort throws.
        w.Write(CUShort(ms.Length))
        Return ms.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _client?.Close()
        _listener.Stop()
    End Sub
End Class
