Imports System.Reflection

Public Class ErrorPathTests
    ''' <summary>
    ''' Button62 starts a session whose first packet has opcode 1 in its third byte. Button53 then
    ''' fails on the dispatcher with one UriFormatException, which also reaches the page script as
    ''' an eval line. The connection is closed, so the server reads no more packets and its queue
    ''' completes.
    ''' </summary>
    <Fact>
    Public Sub RegisterLinkErrorIsReportedAndClosesSession()
        Using server As New FakeServer
            Dim page As MainPage = TestApp.Start(TestApp.SiteFor(server))
            page.Button62.PerformClick()
            Assert.Equal(1, server.NextPacket()(2))
            page.Button53.PerformClick()
            ' The error is raised in queued dispatcher work, so the queue is run before anything
            ' is asserted.
            Windows.Threading.Dispatcher.ProcessQueue(100)
            Assert.IsType(Of UriFormatException)(Assert.Single(TestApp.Errors))
            Assert.Contains(TestApp.Output, Function(l) l.StartsWith("eval ") AndAlso l.Contains("Invalid URI"))
            Assert.True(server.NextPacket() Is Nothing AndAlso server.Packets.IsCompleted)
        End Using
    End Sub

    <Fact>
    Public Sub ByteHelpersAndCatalog()
        ' Byte 200 comes back as the char with code 200, and bytes 1 to 3 give B, 200, C. Clear
        ' then zeros the two bytes at 1 and 2.
        Dim b As Byte() = {65, 66, 200, 67}
        Assert.Equal("B" & ChrW(200) & "C", ByteStringConverter.GetString(b, 1, 3))
        ArrayUtil.Clear(b, 1, 2)
        Assert.Equal(New Byte() {65, 0, 0, 67}, b)
        Assert.NotNull(ChronicleCatalog.Load())
    End Sub

    <Fact>
    Public Sub ScriptableRegistrationRegistersAndRunsScript()
        TestApp.Start()
        Call New App.ScriptableRegistration().Initialize()
        Assert.Equal("register ", TestApp.Output(0))
        Assert.StartsWith("eval HVQ[PH", TestApp.Output(1))
    End Sub

    <Fact>
    Public Sub NetworkSessionCloseReleasesSocketAndWorkerOnce()
        Using server As New FakeServer
            Dim session As New NetworkSession
            Dim client As New SocketClient(Sub(p) Return)
            client.Connect("127.0.0.1", server.Port)
            Dim worker As New Threading.Thread(Sub() Return)
            worker.Start()
            Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
            ' The private fields are filled by reflection, so Dispose has a live socket and thread
            ' to release without a started game.
            GetType(NetworkSession).GetField("socket", flags).SetValue(session, client)
            GetType(NetworkSession).GetField("workerThread", flags).SetValue(session, worker)
            session.Dispose()
            Assert.True(server.NextPacket() Is Nothing AndAlso server.Packets.IsCompleted)
            Assert.Null(GetType(NetworkSession).GetField("socket", flags).GetValue(session))
            Assert.Null(GetType(NetworkSession).GetField("workerThread", flags).GetValue(session))
            ' With both fields already null, a further Close and Dispose must pass without error.
            session.Close()
            session.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ToolTipInfoShowsText()
        Dim tip As New nToolTip With {.Info = "Sword"}
        Assert.Equal("Sword", tip.infoTB.Text)
    End Sub

    <Fact>
    Public Sub VisibleFromWorkerIsMarshalled()
        Dim page As MainPage = TestApp.Start()
        Dim el As UIElement = page.loginpanel
        ' Visible called from another thread leaves the element unchanged until the queued change
        ' runs on the dispatcher.
        Dim worker As New Threading.Thread(Sub() VisibilityHelper.Visible(el, False))
        worker.Start()
        worker.Join()
        Assert.Equal(Visibility.Visible, el.Visibility)
        Windows.Threading.Dispatcher.ProcessQueue(50)
        Assert.Equal(Visibility.Collapsed, el.Visibility)
    End Sub
End Class
