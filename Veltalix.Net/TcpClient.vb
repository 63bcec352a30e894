' Keeps a TCP connection to one address open on a background thread and hands its socket to a
' protocol handler. Connect stores the target and the handler, then starts a loop. About once a
' second the loop builds a new client when there is none or the old one reports disconnected,
' restarts the handler and raises ConnectAccess, or raises ConnectError when the attempt throws.
' While connected and HeartBeat is positive, the loop asks the handler to send a beat. The loop
' and callers share the MyWork and MyConnected flags, and Close clears MyWork to end the loop.
Imports System.Net.Sockets
Imports System.Threading
Public Class TcpClient
    Event [Error](sender As Object, e As Exception)
    Protected MyTcpClient As System.Net.Sockets.TcpClient
    Protected Sub OnError(sender As Object, Err As Exception)
        RaiseEvent [Error](sender, Err)
    End Sub
    Event ConnectError(sender As Object, e As TcpClientErrorEventArgs)
    Event ConnectAccess(sender As Object, e As TcpClientEventArgs)

    Protected MyProtocol As Base
    Protected MyThread As Thread
    Protected MyIP As String
    Protected MyPort As String
    Protected MyWork As Boolean = False
    Protected MyConnected As Boolean = False
    Public Property HeartBeat As Integer = 0

    ''' <summary>
    ''' While the loop runs, further calls are ignored, so the target and handler only change after
    ''' Close has cleared MyWork.
    ''' </summary>
    Sub Connect(ByVal TheIP As String, ByVal ThePort As Integer, Protocol As Base)
        If Not MyWork Then
            MyProtocol = Protocol
            MyIP = TheIP
            MyPort = ThePort
            MyWork = True
            MyThread = New Thread(AddressOf ConnectThread)
            MyThread.Start()
        End If
    End Sub
    Private Sub ConnectThread()
        Dim clock As Integer = Environment.TickCount
        While MyWork
            If (MyConnected) Then
                If HeartBeat > 0 Then
                    ' With HeartBeat 5000 and clock taken at tick 1000, the beat goes out on the
                    ' first pass at or after tick 6000; the one-second sleep means it may come up
                    ' to about a second late.
                    If (Environment.TickCount - clock) >= HeartBeat Then
                        MyProtocol.SendBeat()
                        clock = Environment.TickCount
                    End If
                End If
            End If
            Try
                Dim bConnect As Boolean = False
                ' 如果未连接就尝试连接
                If MyTcpClient Is Nothing Then
                    bConnect = True
                    MyConnected = False
                Else
                    ' 连接错误，重新连接
                    If Not MyTcpClient.Connected Then
                        ' The handler is stopped and the reference dropped so that the block below
                        ' builds a fresh client on this same pass.
                        MyTcpClient.Client.Close()
                        MyTcpClient.Close()
                        MyProtocol.Stop()
                        MyTcpClient = Nothing
                        bConnect = True
                        MyConnected = False
                    End If
                End If
                If bConnect Then
                    ' The constructor connects before returning; if it throws, MyTcpClient stays
                    ' Nothing and the next pass tries again.
                    MyTcpClient = New System.Net.Sockets.TcpClient(MyIP, MyPort)
                    MyProtocol.Socket = MyTcpClient.Client
                    ' A handler still running from an earlier connection is stopped before it is
                    ' started on the new socket.
                    If MyProtocol.IsWork Then
                        MyProtocol.Stop()
                    End If
                    MyProtocol.Start()
                    RaiseEvent ConnectAccess(Me, New TcpClientEventArgs)
                    ' This is set only after ConnectAccess handlers return, so those handlers
                    ' still see Connected as False.
                    MyConnected = True
                End If
            Catch ex As Exception
                Dim ea As New TcpClientErrorEventArgs()
                ea.Exception = ex
                RaiseEvent ConnectError(Me, ea)
            End Try
            ' This pause sets both the retry rate and the granularity of the heartbeat check.
            Thread.Sleep(1000)
        End While
    End Sub
    Public ReadOnly Property Connected() As Boolean
        Get
            Return MyConnected
        End Get
    End Property
    Public ReadOnly Property Protocol() As Base
        Get
            Return MyProtocol
        End Get
    End Property

    Sub Close()
        Try
            If MyTcpClient.Connected Then
                MyTcpClient.Client.Close()
                MyTcpClient.Close()
            End If
        Catch ex As Exception

        End Try
        ' Clearing MyWork lets a later Connect call start a new loop.
        If MyWork Then
            MyWork = False
            MyThread.Abort()
        End If
    End Sub

    Public Class TcpClientEventArgs
        Inherits System.EventArgs
        Public Property Exception As Exception
    End Class
    Public Class TcpClientErrorEventArgs
        Inherits System.EventArgs
        Public Property Exception As Exception
    End Class
End Class
