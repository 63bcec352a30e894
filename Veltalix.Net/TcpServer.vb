' Accepts TCP connections on a local address and keeps one protocol handler per accepted socket in
' a shared list. Start launches two threads. The listen thread polls for pending connections and
' raises ConnectionRequest, so a subscriber can attach a handler or cancel; it then starts and
' stores that handler. The check thread prunes handlers that stopped or sat idle too long. Count,
' Stop and both threads lock the list before reading or changing it, and IsListenWork keeps both
' loops running.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net
Public Class TcpServer
    Inherits TcpListener
    Protected MyItems As New List(Of Base)
    Event ConnectionRequest(sender As Object, e As TcpServerEventArgs)
    Protected Sub OnConnectionRequest(sender As Object, e As TcpServerEventArgs)
        RaiseEvent ConnectionRequest(sender, e)
    End Sub

    ''' <summary>
    ''' IPAddress.Parse throws when LocalIP is not an address literal; handlers are pruned once
    ''' FreeTick exceeds AutoTimeOut, 10000 by default.
    ''' </summary>
    Sub New(ByVal LocalIP As String, ByVal ThePort As Integer)
        MyBase.New(IPAddress.Parse(LocalIP), ThePort)
        AutoTimeOut = 10000
    End Sub
    Private ListenThread As Thread
    Private CheckThread As Thread
    Protected IsListenWork As Boolean = False
    ''' <summary>
    ''' The base listener is started first so Pending and AcceptSocket work as soon as the listen
    ''' thread runs.
    ''' </summary>
    Sub Start()
        MyBase.Start()
        IsListenWork = True
        ListenThread = New Thread(AddressOf WaitConnect)
        ListenThread.Start()

        CheckThread = New Thread(AddressOf CheckTimeOut)
        CheckThread.Start()
    End Sub
    Public Property AutoTimeOut As Integer
    ''' <summary>
    ''' Counts only running handlers; Items can still hold one that stopped since the last check.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Dim amt As Integer = 0
            SyncLock MyItems
                For Each pro As Base In MyItems
                    If pro.IsWork Then
                        amt += 1
                    End If
                Next
            End SyncLock
            Return amt
        End Get
    End Property
    ''' <summary>
    ''' Every 100 ms, stops handlers that are dead or idle past AutoTimeOut and removes them from
    ''' MyItems, under the lock that the listen thread takes to add.
    ''' </summary>
    Private Sub CheckTimeOut()
        While IsListenWork
            SyncLock MyItems
                ' Iterating a snapshot lets Remove change the list without breaking the
                ' enumeration.
                For Each pro As Base In MyItems.ToArray()
                    If Not pro.IsWork Or pro.FreeTick > AutoTimeOut Then
                        '清除死掉或等待超时的
                        pro.Stop()
                        MyItems.Remove(pro)
                    End If
                Next
            End SyncLock
            Thread.Sleep(100)
        End While
    End Sub
    ''' <summary>
    ''' Handlers are stopped and cleared under the lock before the threads end; an exception at any
    ''' step ends Stop at that step.
    ''' </summary>
    Sub [Stop]()
        Try
            SyncLock MyItems
                For Each pro As Base In MyItems
                    pro.Stop()
                Next
                MyItems.Clear()
            End SyncLock
            IsListenWork = False
            ListenThread.Abort()
            CheckThread.Abort()
            MyBase.Stop()
        Catch ex As Exception

        End Try
    End Sub

    Protected Overridable Sub WaitConnect()
        While IsListenWork
            ' Polling Pending with a 1 ms sleep keeps AcceptSocket from blocking, so the loop sees
            ' IsListenWork change.
            If Pending() Then
                Dim e As New TcpServerEventArgs()
                e.Socket = AcceptSocket()
                e.Cancel = False
                RaiseEvent ConnectionRequest(Me, e)
                ' Unless a subscriber sets Cancel, it must have set e.Protocol, because that
                ' handler is started and added here.
                If Not e.Cancel Then
                    e.Protocol.Start()
                    SyncLock MyItems
                        MyItems.Add(e.Protocol)
                    End SyncLock
                End If
            End If
            Thread.Sleep(1)
        End While
    End Sub
    ''' <summary>
    ''' Returns the list the threads change, not a copy; callers that iterate it can lock on it as
    ''' this class does.
    ''' </summary>
    Public ReadOnly Property Items() As List(Of Base)
        Get
            Return MyItems
        End Get
    End Property
    Public Class TcpServerEventArgs
        Inherits System.EventArgs
        Public Property Protocol As Base
        Public Property Socket As Socket
        Public Property Cancel As Boolean
    End Class
End Class
