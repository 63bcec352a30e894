' Extends the base TCP client with a background thread that repeatedly calls Connect and, while
' connected, sends heartbeats. Accepted connections are wrapped in a Socket so the thread can call
' SendBeat on them. Close stops the thread before closing the base client.
Namespace BinarySockets
Public Class TcpClient
    Inherits Sockets.TcpClient

    Private MyWork As Boolean = False
    Private MyThread As Threading.Thread
    Private gTryTime, gKeepTime As Long

    Public Sub New(ByVal TheIP As String, ByVal ThePort As Integer)
        MyBase.new(TheIP, ThePort)
    End Sub

    ''' <summary>
    ''' Both intervals are milliseconds measured with Environment.TickCount. A second call while the
    ''' thread runs only replaces the intervals.
    ''' </summary>
    Public Sub ConnectAlways(ByVal TryTime As Long, ByVal KeepTime As Long)
        gKeepTime = KeepTime
        gTryTime = TryTime
        If MyWork = False Then
            MyWork = True
            MyThread = New Threading.Thread(New Threading.ThreadStart(AddressOf ConnectThread))
            MyThread.Start()
        End If
    End Sub

    Protected Overrides Sub OnConnectAccess(ByVal sender As Object, ByVal socket As System.Net.Sockets.Socket, ByVal e As TcpClientEventArgs)
        e.Socket = New Socket(socket)
    End Sub

    Private Sub ConnectThread()
        Dim LastBeatTick As Long = Environment.TickCount
        Dim LastTryTick As Long = Environment.TickCount
        Do While MyWork
            If Connected Then
                ' A KeepTime of zero or less turns heartbeats off.
                If gKeepTime > 0 Then
                    If Environment.TickCount - LastBeatTick >= gKeepTime Then
                        CType(Socket, Socket).SendBeat()
                        LastBeatTick = Environment.TickCount
                    End If
                End If
            End If
            ' This check runs whether or not the client is connected, so with TryTime 5000 Connect
            ' is called once every 5 seconds.
            If Environment.TickCount - LastTryTick >= gTryTime Then
                Connect()
                LastTryTick = Environment.TickCount
            End If
            ' The 1 ms sleep keeps the polling loop from spinning a core.
            System.Threading.Thread.Sleep(1)
        Loop
    End Sub

    Public Shadows Sub Close()
        If MyWork Then
            MyWork = False
            MyThread.Abort()
        End If
        MyBase.Close()
    End Sub
End Class
End Namespace
