' Tests the Veltalix.Net servers, clients and protocols over loopback. Every test gets its own
' port from FreePort and waits on other threads only through WaitFor, which polls with a
' ten-second bound. Clients and servers are closed in Finally so a failed assert does not leave a
' listener running. The Veltalix types are fully qualified because System.Net.Sockets has types
' with the same names.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Veltalix.Net

Public Class NetTests

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port. The listener is stopped at once so the test
        ' can bind that port itself.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>Waits up to ten seconds for a condition.</summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until As Integer = Environment.TickCount + 10000
        ' The condition is polled every 20 ms. On timeout it returns False instead of throwing, so
        ' the caller's Assert.True reports the failure.
        Do Until condition()
            If Environment.TickCount > until Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>A BinarySockets server on loopback and the socket of the one client that connects.</summary>
    Private Class BinaryServer
        ''' <summary>
        ''' Field initialisers run in declaration order, so Port is set before Server is built with
        ''' it.
        ''' </summary>
        Public ReadOnly Port As Integer = FreePort()
        Public ReadOnly Server As New BinarySockets.TcpServer("127.0.0.1", Port)
        Public Peer As BinarySockets.Socket
        Public Beats As Integer
        Public Received As New List(Of Byte())
        Public Sub New()
            ' Each connecting socket replaces Peer. Its heartbeats are counted and each message it
            ' receives is kept in Received.
            AddHandler Server.ConnectionRequest, Sub(s, e)
                                                     Peer = CType(e.Socket, BinarySockets.Socket)
                                                     AddHandler Peer.HeartBeat, Sub() Interlocked.Increment(Beats)
                                                     AddHandler Peer.GetBytes, Sub(s2, e2) Received.Add(e2.Bytes)
                                                 End Sub
            Server.Start()
        End Sub
    End Class

    <Fact>
    Public Sub ABinaryClientBeatsAndExchangesMessagesLongerThanAFrame()
        Dim srv As New BinaryServer
        Dim client As New Veltalix.Net.TcpClient()
        client.HeartBeat = 1000
        Dim proto As New Binary
        Dim got As Byte() = Nothing
        AddHandler proto.GetBytes, Sub(s, e) got = e.Bytes
        Try
            client.Connect("127.0.0.1", srv.Port, proto)
            Assert.True(WaitFor(Function() client.Connected AndAlso srv.Peer IsNot Nothing))
            Dim sent(2999) As Byte
            For i As Integer = 0 To sent.Length - 1
                ' Mod 251 keeps every value within 0–250, so CByte never overflows. The 3000 bytes
                ' are meant to span more than one frame.
                sent(i) = CByte(i Mod 251)
            Next
            proto.SendBytes(sent)
            Assert.True(WaitFor(Function() srv.Received.Count > 0))
            ' The message must arrive whole, as one byte array equal to what was sent.
            Assert.Equal(sent, srv.Received(0))
            srv.Peer.SendBytes(Encoding.UTF8.GetBytes("{Status:""0""}"))
            Assert.True(WaitFor(Function() got IsNot Nothing))
            Assert.Equal("{Status:""0""}", Encoding.UTF8.GetString(got))
            Dim start As Integer = srv.Beats
            Thread.Sleep(3500)
            Assert.InRange(srv.Beats - start, 2, 4)
        Finally
            client.Close()
            srv.Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub APushedFileLandsWhereTheHandlerSaysAndAnEmptyPathRefusesIt()
        Dim srv As New BinaryServer
        Dim client As New Veltalix.Net.TcpClient
        Dim proto As New Binary
        Dim target As String = ""
        AddHandler proto.GetNewFile, Sub(s, e) e.Content = target
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim source As String = Path.Combine(dir, "source.bin")
        Dim data(2500) As Byte
        ' A fixed seed makes the 2501 bytes the same on every run.
        Call New Random(1).NextBytes(data)
        File.WriteAllBytes(source, data)
        Try
            client.Connect("127.0.0.1", srv.Port, proto)
            Assert.True(WaitFor(Function() client.Connected AndAlso srv.Peer IsNot Nothing))
            srv.Peer.SendFile(source)
            Thread.Sleep(500)
            Assert.Equal(New String() {source}, Directory.GetFiles(dir))
            target = Path.Combine(dir, "got.bin")
            srv.Peer.SendFile(source)
            Assert.True(WaitFor(Function() File.Exists(target) AndAlso New FileInfo(target).Length = data.Length))
            ' The full length can appear before the last write completes, so the test waits
            ' briefly before comparing content.
            Thread.Sleep(200)
            Assert.Equal(data, File.ReadAllBytes(target))
        Finally
            client.Close()
            srv.Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TcpClientReportsConnectErrorsUntilAServerStarts()
        Dim port As Integer = FreePort()
        Dim client As New Veltalix.Net.TcpClient
        Dim errors As Integer = 0
        AddHandler client.ConnectError, Sub(s, e) Interlocked.Increment(errors)
        Dim srv As BinarySockets.TcpServer = Nothing
        Try
            client.Connect("127.0.0.1", port, New Binary)
            Assert.True(WaitFor(Function() errors > 0))
            Assert.False(client.Connected)
            srv = New BinarySockets.TcpServer("127.0.0.1", port)
            srv.Start()
            Assert.True(WaitFor(Function() client.Connected))
        Finally
            client.Close()
            If srv IsNot Nothing Then srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TcpServerStopsAConnectionIdlePastAutoTimeOut()
        Dim port As Integer = FreePort()
        ' The handler must set Protocol, since WaitConnect starts e.Protocol. CheckTimeOut runs
        ' every 100 ms and stops and removes a handler once its FreeTick passes 300. The raw
        ' client sends nothing, so its handler goes idle.
        Dim srv As New Veltalix.Net.TcpServer("127.0.0.1", port) With {.AutoTimeOut = 300}
        AddHandler srv.ConnectionRequest, Sub(s, e) e.Protocol = New Binary(e.Socket)
        srv.Start()
        Try
            Using raw As New System.Net.Sockets.TcpClient("127.0.0.1", port)
                Assert.True(WaitFor(Function() srv.Items.Count = 1))
                Assert.True(WaitFor(Function() srv.Count = 0))
                Assert.True(WaitFor(Function() srv.Items.Count = 0))
                raw.Client.ReceiveTimeout = 5000
                ' Receive returning 0 means the server closed the connection. ReceiveTimeout
                ' bounds the wait.
                Assert.Equal(0, raw.Client.Receive(New Byte(9) {}))
            End Using
        Finally
            srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SocketsClientAndServerExchangeRawFrames()
        Dim port As Integer = FreePort()
        Dim srv As New Veltalix.Net.Sockets.TcpServer("127.0.0.1", port)
        Dim atServer As Byte() = Nothing
        ' The server's OnConnectionRequest has already wrapped the accepted socket before this
        ' handler runs, so e.Socket is set.
        AddHandler srv.ConnectionRequest, Sub(s, e) AddHandler e.Socket.GetBytes, Sub(s2, e2) atServer = e2.Bytes
        srv.Start()
        Dim client As New Veltalix.Net.Sockets.TcpClient("127.0.0.1", port)
        Try
            Assert.True(client.Connect())
            client.Socket.SendBytes(Encoding.ASCII.GetBytes("hello"))
            Assert.True(WaitFor(Function() atServer IsNot Nothing))
            ' A five-byte send arrives as a whole DATA_LENGTH_SEND buffer. The unused bytes are
            ' zero, as byte 5 shows.
            Assert.Equal(Veltalix.Net.Sockets.Socket.DATA_LENGTH_SEND, atServer.Length)
            Assert.Equal("hello", Encoding.ASCII.GetString(atServer, 0, 5))
            Assert.Equal(0, atServer(5))
        Finally
            client.Close()
            srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SocketsServerJoinsAFrameSentInPartsEndsWhenThePeerClosesAndLeavesACancelledOneIdle()
        Dim port As Integer = FreePort()
        Dim srv As New Veltalix.Net.Sockets.TcpServer("127.0.0.1", port)
        Dim frames As New List(Of Byte())
        Dim peer As Veltalix.Net.Sockets.Socket = Nothing, cancelled As Veltalix.Net.Sockets.Socket = Nothing
        AddHandler srv.ConnectionRequest, Sub(s, e)
                                              If peer IsNot Nothing Then e.Cancel = True : cancelled = e.Socket : Return
                                              peer = e.Socket
                                              AddHandler e.Socket.GetBytes, Sub(s2, e2) frames.Add(e2.Bytes)
                                          End Sub
        srv.Start()
        Try
            Using raw As New System.Net.Sockets.TcpClient("127.0.0.1", port)
                Dim frame(Veltalix.Net.Sockets.Socket.DATA_LENGTH_SEND - 1) As Byte
                frame(0) = 7 : frame(frame.Length - 1) = 9
                raw.Client.Send(frame, 600, SocketFlags.None)
                Thread.Sleep(300)
                raw.Client.Send(frame, 600, frame.Length - 600, SocketFlags.None)
                Assert.True(WaitFor(Function() frames.Count > 0))
                Thread.Sleep(300)
                Assert.Equal(frame, Assert.Single(frames))
            End Using
            ' Disposing the raw client closes it, which must end the peer's receive loop.
            Assert.True(WaitFor(Function() Not peer.Worked))
            Using other As New System.Net.Sockets.TcpClient("127.0.0.1", port)
                Assert.True(WaitFor(Function() cancelled IsNot Nothing))
                Assert.False(cancelled.Worked)
            End Using
        Finally
            srv.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub BinarySocketsClientAndServerExchangeAMessageAndAFile()
        Dim srv As New BinaryServer
        Dim client As New BinarySockets.TcpClient("127.0.0.1", srv.Port)
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim source As String = Path.Combine(dir, "a.txt")
        File.WriteAllText(source, "stock list")
        Dim target As String = Path.Combine(dir, "b.txt")
        Dim done As Boolean = False
        Try
            Assert.True(client.Connect())
            Dim sock = CType(client.Socket, BinarySockets.Socket)
            ' The receiving side names the target path in GetNewFile and learns the transfer
            ' finished through GetFileComplete.
            AddHandler sock.GetNewFile, Sub(s, e) e.Content = target
            AddHandler sock.GetFileComplete, Sub(s, e) done = True
            sock.SendBytes(Encoding.UTF8.GetBytes("销售单"))
            Assert.True(WaitFor(Function() srv.Received.Count > 0))
            Assert.Equal("销售单", Encoding.UTF8.GetString(srv.Received(0)))
            srv.Peer.SendFile(source)
            Assert.True(WaitFor(Function() done))
            Assert.Equal("stock list", File.ReadAllText(target))
        Finally
            client.Close()
            srv.Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub HttpProxyServerForwardsARequestAndReturnsTheAnswer()
        Dim web As New TcpListener(IPAddress.Loopback, 0)
        web.Start()
        Dim webPort As Integer = CType(web.LocalEndpoint, IPEndPoint).Port
        Dim webThread As New Thread(Sub()
                                        Using c = web.AcceptTcpClient(), s = c.GetStream()
                                            Dim buf(4095) As Byte
                                            Dim n As Integer = s.Read(buf, 0, buf.Length)
                                            Dim reply = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & vbCrLf & "got " & Encoding.ASCII.GetString(buf, 0, n).Split(" "c)(1))
                                            s.Write(reply, 0, reply.Length)
                                        End Using
                                    End Sub)
        webThread.Start()
        Dim port As Integer = FreePort()
        Dim proxy As New HttpProxyServer("127.0.0.1", port)
        AddHandler proxy.ConnectionRequest, Sub(s, e) e.Protocol = New HttpProxy(e.Socket)
        proxy.Start()
        Try
            Using c As New System.Net.Sockets.TcpClient("127.0.0.1", port), s = c.GetStream()
                Dim req = Encoding.ASCII.GetBytes("GET /stock HTTP/1.0" & vbCrLf & "Host: 127.0.0.1:" & webPort & vbCrLf & vbCrLf)
                s.Write(req, 0, req.Length)
                c.ReceiveTimeout = 5000
                Dim buf(4095) As Byte
                Dim text As String = ""
                Assert.True(WaitFor(Function()
                                        ' Reading only when Available is above zero keeps the poll
                                        ' from blocking inside WaitFor.
                                        If c.Available > 0 Then text &= Encoding.ASCII.GetString(buf, 0, s.Read(buf, 0, buf.Length))
                                        Return text.EndsWith("got /stock")
                                    End Function))
                Assert.StartsWith("HTTP/1.0 200 OK", text)
                ' A read of 0 shows the proxy closed the client connection after passing on the
                ' answer.
                Assert.Equal(0, s.Read(buf, 0, buf.Length))
            End Using
        Finally
            proxy.Stop()
            web.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub HttpProxySendsABodyInALaterChunkToTheSameServerAndOpensTunnels()
        Dim web As New TcpListener(IPAddress.Loopback, 0)
        web.Start()
        Dim webPort As Integer = CType(web.LocalEndpoint, IPEndPoint).Port
        ' The web server takes two connections and reads each one until it closes or ends with
        ' "tea". It answers with the number of characters it received.
        Dim webThread As New Thread(Sub()
                                        For i As Integer = 1 To 2
                                            Using c = web.AcceptTcpClient(), s = c.GetStream()
                                                Dim buf(4095) As Byte, got As String = "", n As Integer
                                                Do
                                                    n = s.Read(buf, 0, buf.Length)
                                                    got &= Encoding.ASCII.GetString(buf, 0, n)
                                                Loop Until n = 0 OrElse got.EndsWith("tea")
                                                Dim reply = Encoding.ASCII.GetBytes("got " & got.Length)
                                                s.Write(reply, 0, reply.Length)
                                            End Using
                                        Next
                                    End Sub)
        ' As a background thread, it cannot keep the test process alive if an accept never
        ' returns.
        webThread.IsBackground = True
        webThread.Start()
        Dim port As Integer = FreePort()
        Dim proxy As New HttpProxyServer("127.0.0.1", port)
        AddHandler proxy.ConnectionRequest, Sub(s, e) e.Protocol = New HttpProxy(e.Socket)
        proxy.Start()
        Try
            Dim post As String = "POST /stock HTTP/1.0" & vbCrLf & "Host: 127.0.0.1:" & webPort & vbCrLf & "Content-Length: 3" & vbCrLf & vbCrLf
            Dim connect As String = "CONNECT 127.0.0.1:" & webPort & " HTTP/1.1" & vbCrLf & "Host: 127.0.0.1:" & webPort & vbCrLf & vbCrLf
            For Each head As String In {post, connect}
                Using c As New System.Net.Sockets.TcpClient("127.0.0.1", port), s = c.GetStream()
                    c.ReceiveTimeout = 5000
                    Dim buf(4095) As Byte
                    ' ASCII uses one byte per character, so head.Length is the byte count.
                    s.Write(Encoding.ASCII.GetBytes(head), 0, head.Length)
                    ' For CONNECT, the proxy answers with its own 200 line before any data is
                    ' tunnelled.
                    If head Is connect Then Assert.Equal("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf, Encoding.ASCII.GetString(buf, 0, s.Read(buf, 0, buf.Length)))
                    Thread.Sleep(300)
                    s.Write(Encoding.ASCII.GetBytes("tea"), 0, 3)
                    ' A POST body sent 300 ms later must reach the same server connection after
                    ' the headers, so the server counts post.Length + 3. Through the tunnel it
                    ' sees only "tea", which is 3.
                    Dim expected As String = "got " & If(head Is connect, 3, post.Length + 3)
                    Assert.Equal(expected, Encoding.ASCII.GetString(buf, 0, s.Read(buf, 0, buf.Length)))
                End Using
            Next
        Finally
            proxy.Stop()
            web.Stop()
        End Try
    End Sub

End Class
