''' <summary>
''' Relays HTTP traffic for one accepted client connection, reading up to 100 KB per receive on its
''' own thread. The first host header seen opens the single outbound HttpProxyClient connection, on
''' port 80, on 443 for a CONNECT request, or on the port written after the host: "host:
''' example.com:8080" splits into three parts, giving 8080. A CONNECT request is answered with "200
''' Connection established"; every other chunk is forwarded unchanged. HttpProxyClient copies the
''' server's replies back to the client socket on a second thread, and its Connect does nothing once
''' MyWork is set.
''' </summary>
Public Class HttpProxy
    Inherits Base

    Public Sub New(ByVal Socket As System.Net.Sockets.Socket)
        MyBase.new(Socket)
    End Sub

    Public Sub Start()
        MyWork = True
        MyLastTick = Environment.TickCount
        MyThread = New Threading.Thread(AddressOf WaitForData)
        MyThread.Start()
    End Sub

    Private Sub MyTcp_Error(ByVal sender As Object, ByVal e As System.Exception)
        OnError(Me, e)
    End Sub

    Private Sub WaitForData()
        ' One outbound connection per client connection: it is made at the first host header, and
        ' later chunks (a request body, tunnelled data) go to it.
        Dim MyProxyClient As New HttpProxyClient
        AddHandler MyProxyClient.Error, AddressOf MyTcp_Error
        Try
            Do While MyWork
                Dim LIUnit = 1024 * 100
                Dim LIBytes(LIUnit - 1) As Byte
                Dim LIRec As Integer = 0
                LIRec = MySocket.Receive(LIBytes, LIUnit, System.Net.Sockets.SocketFlags.None)
                If LIRec = 0 Then Exit Do
                If LIRec > 0 Then
                    ReDim Preserve LIBytes(LIRec - 1)
                    Dim LIPort As Integer = 80
                    Dim LIStr = System.Text.Encoding.UTF8.GetString(LIBytes)
                    If LIStr.StartsWith("CONNECT ") Then LIPort = 443
                    Dim LIArray = LIStr.Split(vbCrLf)
                    For LII = 0 To LIArray.Length - 1
                        Dim LIItem = LIArray(LII).Trim.ToLower
                        If LIItem.StartsWith("host:") Then
                            Try
                                Dim MyIPB = LIItem.Split(":")
                                If MyIPB.Length = 2 Then
                                    MyProxyClient.Connect(MyIPB(1).Trim, LIPort, MySocket)
                                End If
                                If MyIPB.Length >= 3 Then
                                    MyProxyClient.Connect(MyIPB(1).Trim, New String(MyIPB(2).Trim).toInteger, MySocket)
                                End If
                            Catch ex As Exception
                                OnError(Me, ex)
                            End Try
                            Exit For
                        End If
                    Next
                    If LIStr.StartsWith("CONNECT ") Then
                        MySocket.Send(System.Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf))
                    Else
                        MyProxyClient.SendBytes(LIBytes)
                    End If
                End If
                System.Threading.Thread.Sleep(1)
            Loop
        Catch ex As Exception

        End Try
        MyWork = False
        MyProxyClient.Close()
        MySocket.Close()
    End Sub

    Public Overrides Sub GetData(ByVal bytes() As Byte)

    End Sub

    Public Overrides Sub SendBeat()

    End Sub

    Public Overrides Sub SendBytes(ByVal bytes() As Byte)

    End Sub

    Public Overrides Sub SendFile(ByVal Path As String)

    End Sub
End Class

Public Class HttpProxyClient
    Inherits TcpClient

    Protected MySocket As System.Net.Sockets.Socket
    Private MyServerSocket As System.Net.Sockets.Socket

    Public Sub Connect(ByVal TheIP As String, ByVal ThePort As Integer, ByVal ServerSocket As System.Net.Sockets.Socket)
        If MyWork = False Then
            MyTcpClient = New System.Net.Sockets.TcpClient(TheIP, ThePort)
            MySocket = MyTcpClient.Client
            MyServerSocket = ServerSocket
            MyConnected = True
            MyWork = True
            MyThread = New Threading.Thread(AddressOf WaitForData)
            MyThread.Start()
        End If
    End Sub

    Public Overloads Sub SendBytes(ByVal bytes() As Byte)
        MySocket.Send(bytes)
    End Sub

    Private Sub WaitForData()
        Try
            Do While MyWork
                Dim LIUnit = 1024 * 100
                Dim LIBytes(LIUnit - 1) As Byte
                Dim LIRec As Integer = 0
                LIRec = MySocket.Receive(LIBytes, LIUnit, System.Net.Sockets.SocketFlags.None)
                If LIRec = 0 Then Exit Do
                If LIRec > 0 Then
                    MyServerSocket.Send(LIBytes, LIRec, System.Net.Sockets.SocketFlags.None)
                End If
                System.Threading.Thread.Sleep(1)
            Loop
        Catch ex As Exception

        End Try
        ' The server has closed: so does the client's connection, which ends its HttpProxy.
        MyServerSocket.Close()
    End Sub
End Class
