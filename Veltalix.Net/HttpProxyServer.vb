' Replaces the accept loop of TcpServer. Each pending connection is accepted and offered to
' connection-request handlers. Unless a handler cancels it, the HttpProxy left in e.Protocol is
' started and then added to the server's items while that list is locked.
Imports System.Threading

Public Class HttpProxyServer
    Inherits TcpServer
    Public Sub New(ByVal LocalIP As String, ByVal ThePort As Int32)
        MyBase.New(LocalIP, ThePort)
    End Sub
    Protected Overrides Sub WaitConnect()
        While IsListenWork
            If Pending() Then
                Dim e As New TcpServerEventArgs
                e.Socket = AcceptSocket()
                e.Cancel = False
                OnConnectionRequest(Me, e)
                If e.Cancel = False Then
                    Dim MyHttpProxy As HttpProxy = e.Protocol
                    MyHttpProxy.Start()
                    SyncLock MyItems
                        MyItems.Add(MyHttpProxy)
                    End SyncLock
                End If
            End If

            Thread.Sleep(1)
        End While
    End Sub
End Class
