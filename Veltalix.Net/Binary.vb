''' <summary>
''' The binary protocol of BinarySockets.Socket (1024-byte frames: beat 01, data 02, file offer 03
''' with the reply FF 03 01, file data 04), spoken over Base's connection: every frame goes through
''' the frame code of BinarySockets.Socket, so a Binary client talks to a BinarySockets server.
''' </summary>
Public Class Binary
    Inherits Base

    ''' <summary>A whole data message has arrived.</summary>
    Public Event GetBytes(ByVal sender As Object, ByVal e As Sockets.Socket.BytesEventArgs)

    Private WithEvents MyFrames As BinarySockets.Socket

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Socket As System.Net.Sockets.Socket)
        MyBase.New(Socket)
    End Sub

    ''' <summary>The frame code, kept on the current socket.</summary>
    Private Function Frames() As BinarySockets.Socket
        If MyFrames Is Nothing OrElse MyFrames.Base IsNot MySocket Then MyFrames = New BinarySockets.Socket(MySocket)
        Return MyFrames
    End Function

    Public Overrides Sub GetData(ByVal bytes() As Byte)
        Frames().Take(bytes)
    End Sub

    Public Overrides Sub SendBeat()
        Frames().SendBeat()
    End Sub

    Public Overrides Sub SendBytes(ByVal bytes() As Byte)
        Frames().SendBytes(bytes)
    End Sub

    Public Overrides Sub SendFile(ByVal Path As String)
        Frames().SendFile(Path)
    End Sub

    Private Sub MyFrames_GetBytes(ByVal sender As Object, ByVal e As Sockets.Socket.BytesEventArgs) Handles MyFrames.GetBytes
        RaiseEvent GetBytes(Me, e)
    End Sub

    Private Sub MyFrames_GetNewFile(ByVal sender As Object, ByVal e As BinarySockets.Socket.StringEventArgs) Handles MyFrames.GetNewFile
        Dim Path As String = e.Content
        OnGetNewFile(Me, Path)
        e.Content = Path
    End Sub

    Private Sub MyFrames_Error(ByVal sender As Object, ByVal e As Sockets.Socket.ErrorEventArgs) Handles MyFrames.Error
        OnError(Me, e.Exception)
    End Sub

End Class
