' Extends the base TCP server so that accepted connections are wrapped in a Socket. Start also
' launches a watchdog thread, and Stop aborts it. Every 100 ms the watchdog stops idle connections
' and prunes finished ones from Items.
Namespace BinarySockets
Public Class TcpServer
    Inherits Sockets.TcpServer

    Private CheckThread As Threading.Thread

    Public Sub New(ByVal LocalIP As String, ByVal ThePort As Integer)
        MyBase.new(LocalIP, ThePort)
    End Sub

    Protected Overrides Sub OnConnectionRequest(ByVal sender As Object, ByVal AcceptSocket As System.Net.Sockets.Socket, ByVal e As TcpServerEventArgs)
        e.Socket = New Socket(AcceptSocket)
    End Sub

    Public Shadows Sub Start()
        MyBase.Start()
        CheckThread = New Threading.Thread(AddressOf CheckTimeOut)
        CheckThread.Start()
    End Sub

    Public Shadows Sub [Stop]()
        Try
            MyBase.Stop()
            CheckThread.Abort()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckTimeOut()
        Do While IsListenWork
            For I = 0 To Items.Count - 1
                Dim item = CType(Items(I), Socket)
                ' A socket that is still working but has FreeTick above AutoTimeOut is stopped
                ' here. It is removed on a later pass, once Worked reads false.
                If item.Worked And item.FreeTick > AutoTimeOut Then
                    item.Stop()
                End If
            Next
            ' Only the first finished item is removed per pass, because RemoveAt shifts later
            ' indices. That gives at most ten removals per second.
            For I = 0 To Items.Count - 1
                If Items(I).Worked = False Then
                    Items.RemoveAt(I)
                    Exit For
                End If
            Next
            System.Threading.Thread.Sleep(100)
        Loop
    End Sub
End Class
End Namespace
