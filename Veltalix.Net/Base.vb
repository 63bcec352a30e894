Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' A protocol on one connected socket: a receive thread reads whole 1024-byte frames and hands
''' each to GetData; subclasses say how beats, data and files are sent.
''' </summary>
Public MustInherit Class Base

    Public Class ProtocolStringEventArgs
        Inherits EventArgs
        Public Property Content As String = ""
    End Class

    Public Event [Error](ByVal sender As Object, ByVal e As Exception)
    ''' <summary>The peer offers a file; the handler returns in e.Content where to keep it ("" refuses).</summary>
    Public Event GetNewFile(ByVal sender As Object, ByVal e As ProtocolStringEventArgs)

    Protected MySocket As Socket
    Protected MyWork As Boolean = False
    Protected MyLastTick As Integer
    Protected MyThread As Thread
    ''' <summary>The socket the running receive thread reads, which Stop closes.</summary>
    Private MyThreadSocket As Socket

    Public Sub New()
    End Sub

    Public Sub New(ByVal Socket As Socket)
        MySocket = Socket
    End Sub

    Public Property Socket As Socket
        Get
            Return MySocket
        End Get
        Set(ByVal value As Socket)
            MySocket = value
        End Set
    End Property

    Public ReadOnly Property IsWork As Boolean
        Get
            Return MyWork
        End Get
    End Property

    ''' <summary>Milliseconds since Start or the last frame received.</summary>
    Public ReadOnly Property FreeTick As Integer
        Get
            Return Environment.TickCount - MyLastTick
        End Get
    End Property

    Public Sub Start()
        MyWork = True
        MyLastTick = Environment.TickCount
        MyThreadSocket = MySocket
        MyThread = New Thread(AddressOf Receive)
        MyThread.IsBackground = True
        MyThread.Start()
    End Sub

    ''' <summary>Ends the receive thread and closes the socket it was reading.</summary>
    Public Sub [Stop]()
        MyWork = False
        Try
            If MyThreadSocket IsNot Nothing Then MyThreadSocket.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Receive()
        Dim s As Socket = MyThreadSocket
        Try
            Do While MyWork AndAlso s Is MyThreadSocket
                Dim Frame(Sockets.Socket.DATA_LENGTH_SEND - 1) As Byte
                Dim Got As Integer = 0
                Do While Got < Frame.Length
                    Dim n As Integer = s.Receive(Frame, Got, Frame.Length - Got, SocketFlags.None)
                    If n = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                    Got += n
                Loop
                MyLastTick = Environment.TickCount
                GetData(Frame)
            Loop
        Catch ex As Exception
            If s Is MyThreadSocket AndAlso MyWork Then
                MyWork = False
                OnError(Me, ex)
            End If
        End Try
    End Sub

    Protected Sub OnError(ByVal sender As Object, ByVal e As Exception)
        RaiseEvent [Error](sender, e)
    End Sub

    ''' <summary>Asks the GetNewFile handlers where to keep an offered file.</summary>
    Protected Sub OnGetNewFile(ByVal sender As Object, ByRef Path As String)
        Dim e As New ProtocolStringEventArgs
        e.Content = Path
        RaiseEvent GetNewFile(sender, e)
        Path = e.Content
    End Sub

    Public MustOverride Sub GetData(ByVal bytes() As Byte)
    Public MustOverride Sub SendBeat()
    Public MustOverride Sub SendBytes(ByVal bytes() As Byte)
    Public MustOverride Sub SendFile(ByVal Path As String)

End Class
