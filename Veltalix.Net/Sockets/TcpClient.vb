' Connects to a fixed host and port and wraps the connection in a Socket, so the caller receives
' whole frames from that wrapper's receive thread. Connect builds a connection only when none
' exists or the previous one has dropped. OnConnectAccess chooses the wrapper, and the
' ConnectAccess event fires before the wrapper's thread starts. Close shuts down both the client
' and the wrapper.
Imports System.Net.Sockets

Namespace Sockets
    Public Class TcpClient
        Public Class TcpClientEventArgs
            Inherits EventArgs
            Public Property Socket As [Socket]

        End Class
        Public Class TcpClientErrorEventArgs
            Inherits EventArgs
            Public Property Exception As Exception
        End Class
        Private MyTcpClient As System.Net.Sockets.TcpClient
        Private MyIP As String
        Private MyPort As String
        Private MyConnected As Boolean
        Private MySocket As [Socket]
        Public Event ConnectError( _
         ByVal sender As Object, _
         ByVal e As TcpClientErrorEventArgs)
        Public Event ConnectAccess( _
       ByVal sender As Object, _
       ByVal e As TcpClientEventArgs)
        ''' <summary>
        ''' Overridable so a subclass can supply a Socket subclass; whatever it leaves in e.Socket
        ''' becomes the client's Socket, and leaving it empty makes Connect fail through
        ''' ConnectError.
        ''' </summary>
        Protected Overridable Sub OnConnectAccess(ByVal sender As Object, ByVal socket As System.Net.Sockets.Socket, ByVal e As TcpClientEventArgs)
            e.Socket = New [Socket](socket)

        End Sub
        Public Sub New(ByVal TheIP As String, ByVal ThePort As Int32)
            MyIP = TheIP
            MyPort = ThePort
        End Sub
        ''' <summary>
        ''' Returns True both when it connects and when a live connection already exists; it returns
        ''' False only after raising ConnectError.
        ''' </summary>
        Public Function Connect() As Boolean
            Try
                Dim Recon As Boolean = False
                If MyTcpClient Is Nothing Then
                    Recon = True
                    MyConnected = False
                Else
                    ' A dropped client is closed and discarded before a new one is made, so a
                    ' reconnect never reuses the dead connection.
                    If MyTcpClient.Connected = False Then
                        MyTcpClient.Client.Close()
                        MyTcpClient.Close()
                        MyTcpClient = Nothing
                        Recon = True
                        MyConnected = False
                    End If
                End If
                If Recon Then
                    ' This constructor connects at once and blocks until it succeeds or throws, so
                    ' a refused or unreachable host ends up in the Catch.
                    MyTcpClient = New System.Net.Sockets.TcpClient(MyIP, MyPort)
                    Dim e As New TcpClientEventArgs
                    OnConnectAccess(Me, MyTcpClient.Client, e)
                    MySocket = e.Socket
                    ' Raised before Start so handlers can attach GetBytes handlers to e.Socket
                    ' without missing the first frames.
                    RaiseEvent ConnectAccess(Me, e)
                    MySocket.Start()
                    MyConnected = True
                End If
                Return True
            Catch ex As Exception
                Dim E As New TcpClientErrorEventArgs
                E.Exception = ex
                RaiseEvent ConnectError(Me, E)
                Return False
            End Try

        End Function
        Public ReadOnly Property Socket As [Socket]
            Get
                Return MySocket
            End Get
        End Property
        ''' <summary>
        ''' All four checks must hold; e.g. after the peer closes, the wrapper's receive loop stops
        ''' itself and this turns False even while the TcpClient may still report Connected.
        ''' </summary>
        Public ReadOnly Property Connected As Boolean
            Get
                If MyTcpClient IsNot Nothing Then
                    If MyTcpClient.Connected Then
                        If MySocket IsNot Nothing Then
                            If MySocket.Worked Then
                                Return True
                            End If

                        End If
                    End If

                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Each half has its own Try, so a failure while closing the client still lets the wrapper
        ''' stop; errors from either half are dropped.
        ''' </summary>
        Public Sub Close()
            Try
                If MyTcpClient IsNot Nothing Then
                    If MyTcpClient.Connected Then
                        MyTcpClient.Client.Close()
                        MyTcpClient.Close()
                    End If
                End If
            Catch ex As Exception

            End Try
            Try
                If MySocket IsNot Nothing Then
                    If MySocket.Worked Then
                        MySocket.Stop()
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub
    End Class
End Namespace
