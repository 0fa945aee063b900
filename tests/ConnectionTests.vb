Imports System.Net
Imports System.Net.Sockets

Public Class ConnectionTests
    <Fact>
    Public Sub MessagesComeBackThroughLineReceived()
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint so
        ' UserConnection connects to this listener.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim server As New Thread(Sub() OrderServer.OrderServer.Serve(listener)) With {.IsBackground = True}
        server.Start()
        MYIPADDRESS = "127.0.0.1"
        PORT_NUM = CType(listener.LocalEndpoint, IPEndPoint).Port

        Dim connection As New UserConnection
        Dim lines As New Concurrent.BlockingCollection(Of String)
        ' The collection passes each received line to the test thread; TryTake waits up to 10000
        ' ms for one.
        AddHandler connection.LineReceived, Sub(sender As UserConnection, data As String) lines.Add(data)
        Dim received As String = Nothing

        Assert.True(connection.Connected)
        connection.SendData("<Table><Order/></Table>")
        Assert.True(lines.TryTake(received, 10000))
        ' The echo server returns the message plus terminator, so the line must equal what was
        ' sent with the terminator removed.
        Assert.Equal("<Table><Order/></Table>", received)
        connection.SendData("second|order")
        Assert.True(lines.TryTake(received, 10000))
        Assert.Equal("second|order", received)
        Assert.True(connection.SendConChecker("ping"))
        Assert.True(connection.PollServer())
        connection.Close()
        ' After Close, SendConChecker must report failure.
        Assert.False(connection.SendConChecker("ping"))
    End Sub

    <Fact>
    Public Sub RefusedConnectionIsNotConnected()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        MYIPADDRESS = "127.0.0.1"
        PORT_NUM = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' The listener is stopped before the connection attempt, so the port refuses;
        ' PressingReturn dismisses any message box the constructor shows.
        listener.Stop()

        Dim connection As UserConnection = Nothing
        PressingReturn(Sub() connection = New UserConnection)

        Assert.False(connection.Connected)
    End Sub
End Class
