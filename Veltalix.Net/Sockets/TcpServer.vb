' Listens on a local address and accepts connections on its own thread, wrapping each one in a
' Socket. WaitConnect polls Pending, then lets OnConnectionRequest and the ConnectionRequest event
' build, replace or cancel the wrapper. Each accepted wrapper is started and kept in Items. Stop
' stops every running wrapper, clears the list, and ends both the thread and the listener.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace Sockets
    Public Class TcpServer
        Inherits TcpListener
        Public Class TcpServerEventArgs
            Inherits EventArgs
            Public Property Socket As [Socket]
            Public Property Cancel As Boolean

        End Class
        Private MyItems As New SocketCollection
        Public Event ConnectionRequest( _
          ByVal sender As Object, _
          ByVal e As TcpServerEventArgs)

        ''' <summary>
        ''' Overridable so a subclass can wrap the accepted socket in its own Socket type.
        ''' </summary>
        Protected Overridable Sub OnConnectionRequest(ByVal sender As Object, ByVal AcceptSocket As System.Net.Sockets.Socket, ByVal e As TcpServerEventArgs)
            e.Socket = New Socket(AcceptSocket)
        End Sub

        Private ListenThread As Thread
        Protected IsListenWork As Boolean
        Public Sub New(ByVal LocalIP As String, ByVal ThePort As Int32)
            MyBase.New(IPAddress.Parse(LocalIP), ThePort)
            AutoTimeOut = 10000
            IsListenWork = False
        End Sub
        ''' <summary>
        ''' Declared with Shadows, not Overrides, so Start called through a TcpListener reference
        ''' starts listening without the accept thread.
        ''' </summary>
        Public Shadows Sub Start()
            MyBase.Start()
            IsListenWork = True
            ListenThread = New Thread(New ThreadStart(AddressOf WaitConnect))
            ListenThread.Start()
        End Sub

        Public Property AutoTimeOut As Integer
        ''' <summary>
        ''' Counts only wrappers that are still running, while Items also keeps stopped ones; with 5
        ''' accepted and 2 peers gone, Count is 3 and Items.Count is 5.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Dim Result As Integer = 0
                For i = 0 To MyItems.Count - 1
                    If MyItems.Item(i).Worked Then
                        Result += 1
                    End If
                Next
                Return Result
            End Get
        End Property
        ''' <summary>
        ''' Shadows like Start, and any error along the way is dropped, so a failure partway through
        ''' leaves the remaining steps undone.
        ''' </summary>
        Public Shadows Sub [Stop]()
            Try
                For i = 0 To MyItems.Count - 1
                    If MyItems.Item(i).Worked Then
                        MyItems.Item(i).Stop()
                    End If
                Next
                MyItems.Clear()
                IsListenWork = False
                ListenThread.Abort()
                MyBase.Stop()
            Catch ex As Exception

            End Try
        End Sub
        Protected Overridable Sub WaitConnect()
            While IsListenWork
                ' Polling Pending keeps AcceptSocket from blocking, so the loop sees IsListenWork
                ' turn False and can end.
                If Pending() Then
                    Dim e As New TcpServerEventArgs
                    e.Cancel = False
                    ' A cancelled connection is neither started nor added to Items, and it is not
                    ' closed here either.
                    OnConnectionRequest(Me, AcceptSocket(), e)
                    RaiseEvent ConnectionRequest(Me, e)
                    ' Only a connection that is not cancelled is started and kept in Items.
                    If e.Cancel = False Then
                        e.Socket.Start()
                        MyItems.Add(e.Socket)
                    End If

                End If

                Thread.Sleep(1)
            End While

        End Sub
        Public ReadOnly Property Items As SocketCollection
            Get
                Return MyItems
            End Get
        End Property
    End Class
End Namespace
