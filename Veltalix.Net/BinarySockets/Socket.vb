' Speaks a framed binary protocol over a connected socket: every frame is 1024 bytes whose first
' byte names its kind, and OnGetBytes decodes each one, whether it comes from the base receive
' thread or from Take. Data messages longer than 1020 bytes are split into numbered parts, which
' are rebuilt in MyBytes before GetBytes sees them. A file transfer needs a handshake: SendFile
' sends an offer holding the length, the receiver asks GetNewFile for a path and replies, and only
' that reply makes the sender stream the file from MySendBytes and finish with an end frame.
' Received file data is written to MyStream at MyFile.TransBytes.
Namespace BinarySockets
    Public Class Socket
        Inherits Veltalix.Net.Sockets.Socket

        ''' <summary>
        ''' The first byte of every frame; a Reply frame carries the kind it answers in byte 1.
        ''' </summary>
        Private Enum ProtocolType As Byte
            Beat = 1
            [Byte] = 2
            File = 3
            FileByte = 4
            Reply = 255
        End Enum

        ''' <summary>
        ''' A data message being rebuilt from its parts; part 2 replaces it and each later part
        ''' grows it.
        ''' </summary>
        Private MyBytes() As Byte
        ''' <summary>
        ''' The incoming file, set when an offer is accepted; its TransBytes is where the next chunk
        ''' is written.
        ''' </summary>
        Private MyFile As BinaryFile
        Private MySendPath As String
        ''' <summary>
        ''' The whole file read by SendFile, kept until the peer's reply arrives, because that reply
        ''' starts the sending.
        ''' </summary>
        Private MySendBytes() As Byte
        ''' <summary>
        ''' Payload bytes per frame: 1024 minus the 4 header bytes for kind, part marker and two
        ''' length bytes.
        ''' </summary>
        Private Const DATA_LENGTH = 1020
        ''' <summary>
        ''' Opened by an accepted offer and closed by the end frame.
        ''' </summary>
        Private MyStream As System.IO.FileStream

        Public Sub New(ByVal BaseSocket As System.Net.Sockets.Socket)
            MyBase.new(BaseSocket)
        End Sub

        ''' <summary>
        ''' 获得文件事件-在GetNewFile后的处理流程中会一直抛出.
        ''' </summary>
        Public Event GetFile(ByVal sender As Object, ByVal e As TransEventArgs)
        Protected Sub OnGetFile(ByVal sender As Object, ByVal AllBytes As Long, ByVal TransBytes As Long)
            Dim MyArgs As New TransEventArgs
            MyArgs.AllBytes = AllBytes
            MyArgs.TransBytes = TransBytes
            RaiseEvent GetFile(sender, MyArgs)
        End Sub

        ''' <summary>
        ''' 获得了一个新文件抛出这个事件,在e.Content返回文件路径.
        ''' </summary>
        Public Event GetNewFile(ByVal sender As Object, ByVal e As StringEventArgs)
        Protected Sub OnGetNewFile(ByVal sender As Object, ByRef Path As String)
            Dim MyArgs As New StringEventArgs
            MyArgs.Content = Path
            RaiseEvent GetNewFile(sender, MyArgs)
            Path = MyArgs.Content
        End Sub

        Public Event GetFileComplete(ByVal sender As Object, ByVal e As System.EventArgs)
        Protected Sub OnGetFileComplete(ByVal sender As Object)
            Dim MyArgs As New System.EventArgs
            RaiseEvent GetFileComplete(sender, MyArgs)
        End Sub

        Public Event TransFile(ByVal sender As Object, ByVal e As TransEventArgs)
        Protected Sub OnTransFile(ByVal sender As Object, ByVal AllBytes As Long, ByVal TransBytes As Long)
            Dim MyArgs As New TransEventArgs
            MyArgs.AllBytes = AllBytes
            MyArgs.TransBytes = TransBytes
            RaiseEvent TransFile(sender, MyArgs)
        End Sub

        Public Event HeartBeat()
        Protected Sub OnHeartBeat()
            RaiseEvent HeartBeat()
        End Sub

        ''' <summary>
        ''' Cancel is set for every frame except a whole or completed data message, so GetBytes
        ''' fires once per message, with e.Bytes replaced by the assembled payload.
        ''' </summary>
        Protected Overrides Sub OnGetBytes(ByVal sender As Object, ByVal e As Sockets.Socket.BytesEventArgs, ByRef Cancel As Boolean)
            Dim bytes = e.Bytes
            Dim bytesType As ProtocolType = bytes(0)
            Select Case bytesType
                Case ProtocolType.Beat
                    Cancel = True
                    OnHeartBeat()
                Case ProtocolType.Byte
                    Dim LIFB As Byte = bytes(1)
                    ' The length is little-endian in bytes 2 and 3: 1020 arrives as 252 and 3,
                    ' since 252 + 3*256 = 1020.
                    Dim LILen As Integer = bytes(2) + bytes(3) * 256
                    ' Marker 1 is a message in one frame; 2 starts a split message, 3 continues it
                    ' and 4 ends it.
                    Select Case LIFB
                        Case 1
                            ReDim MyBytes(LILen - 1)
                            Array.Copy(bytes, 4, MyBytes, 0, LILen)
                            e.Bytes = MyBytes
                        Case 2
                            ReDim MyBytes(LILen - 1)
                            Array.Copy(bytes, 4, MyBytes, 0, LILen)
                            Cancel = True
                        Case 3
                            ' Grows the buffer by LILen and copies into the new tail: 1020 bytes
                            ' held plus a 460-byte part make 1480, with the copy starting at index
                            ' 1020.
                            ReDim Preserve MyBytes(MyBytes.Length + LILen - 1)
                            Array.Copy(bytes, 4, MyBytes, MyBytes.Length - LILen, LILen)
                            Cancel = True
                        Case 4
                            ReDim Preserve MyBytes(MyBytes.Length + LILen - 1)
                            Array.Copy(bytes, 4, MyBytes, MyBytes.Length - LILen, LILen)
                            e.Bytes = MyBytes
                    End Select
                Case ProtocolType.File
                    Cancel = True
                    ' The file length is little-endian in bytes 1 to 4, the order SendFile writes
                    ' it in.
                    Dim LIAllLen As Long = bytes(1) + bytes(2) * 256 + bytes(3) * 256 ^ 2 + bytes(4) * 256 ^ 3
                    Dim LIStr(31) As Byte
                    ' SendFile puts the MD5 hash of the content in the bytes from offset 5; here
                    ' those 32 bytes are decoded as UTF-8 and kept as Name.
                    Array.Copy(bytes, 5, LIStr, 0, 32)
                    Dim LIPath = System.Text.Encoding.UTF8.GetString(LIStr)
                    Dim LINewPath As String = ""
                    ' The path starts empty, so an offer is accepted only if a handler sets one;
                    ' otherwise no reply goes out and the sender never streams the file.
                    OnGetNewFile(Me, LINewPath)
                    If LINewPath <> "" Then
                        MyFile = New BinaryFile(LIPath, LIAllLen, LINewPath)
                        ' FileMode.Create truncates any existing file at that path.
                        MyStream = System.IO.File.Open(MyFile.Path, IO.FileMode.Create)
                        Dim LIBack(DATA_LENGTH_SEND - 1) As Byte
                        LIBack(0) = ProtocolType.Reply
                        LIBack(1) = ProtocolType.File
                        LIBack(2) = 1
                        MyBase.Base.Send(LIBack)
                    End If
                Case ProtocolType.FileByte
                    Cancel = True
                    Dim LIFB As Byte = bytes(1)
                    Dim LILen As Integer = bytes(2) + bytes(3) * 256
                    Select Case LIFB
                        Case 1
                            If MyFile.Path <> "" Then
                                ' Seeks past the bytes already received, so chunks are written one
                                ' after another in arrival order.
                                MyStream.Position = MyFile.TransBytes
                                MyStream.Write(bytes, 4, LILen)
                                MyFile.TransBytes += LILen
                                OnGetFile(Me, MyFile.AllBytes, MyFile.TransBytes)
                            End If
                        Case 2
                            ' Marker 2 ends the file; the stream is closed before GetFileComplete
                            ' is raised.
                            MyStream.Close()
                            MyStream.Dispose()
                            OnGetFileComplete(Me)
                    End Select
                Case ProtocolType.Reply
                    Cancel = True
                    Dim LIFB As ProtocolType = bytes(1)
                    Select Case LIFB
                        Case ProtocolType.File
                            Dim LIIfo As Byte = bytes(2)
                            If LIIfo = 1 Then
                                ' Sends the whole file on the thread that delivered the reply: a
                                ' 2500-byte file goes as chunks of 1020, 1020 and 460 bytes, each
                                ' with marker 1.
                                For MyI = 0 To MySendBytes.Length - 1 Step DATA_LENGTH
                                    Dim LIBack(DATA_LENGTH_SEND - 1) As Byte
                                    Dim LILen As Integer = DATA_LENGTH
                                    LIBack(0) = ProtocolType.FileByte
                                    LIBack(1) = 1
                                    If MyI + DATA_LENGTH >= MySendBytes.Length Then LILen = MySendBytes.Length - MyI
                                    LIBack(2) = LILen Mod 256
                                    LIBack(3) = LILen \ 256
                                    Array.Copy(MySendBytes, MyI, LIBack, 4, LILen)
                                    MyBase.Base.Send(LIBack)
                                    ' Progress counts the bytes sent so far and reaches the full
                                    ' length on the last chunk.
                                    OnTransFile(Me, MySendBytes.Length, MyI + LILen)
                                Next
                                ' An empty frame with marker 2 tells the receiver to close its
                                ' file.
                                Dim LIBeginBack(DATA_LENGTH_SEND - 1) As Byte
                                LIBeginBack(0) = ProtocolType.FileByte
                                LIBeginBack(1) = 2
                                MyBase.Base.Send(LIBeginBack)
                            End If
                    End Select
            End Select
        End Sub

        ''' <summary>Handles one frame received outside this wrapper's own receive thread.</summary>
        Friend Sub Take(ByVal bytes() As Byte)
            ' Goes through RaiseGetBytes, so OnGetBytes decodes the frame just as it would one
            ' this wrapper received itself.
            RaiseGetBytes(Me, bytes)
        End Sub

        Public Sub SendFile(ByVal Path As String)
            Try
                MySendPath = Path
                Using LIStream = System.IO.File.Open(Path, IO.FileMode.Open)
                    ' Reads the whole file into memory at once, because the file is streamed later
                    ' from MySendBytes.
                    ReDim MySendBytes(LIStream.Length - 1)
                    LIStream.Read(MySendBytes, 0, LIStream.Length)
                    Dim LIBack() As Byte
                    Dim LIMd5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                    Dim LIByte = LIMd5.ComputeHash(MySendBytes)
                    ReDim LIBack(DATA_LENGTH_SEND - 1)
                    Dim LILen As Integer = DATA_LENGTH
                    LIBack(0) = ProtocolType.File
                    ' The length goes out little-endian: 70000 bytes are written as 112, 17, 1, 0.
                    LIBack(1) = MySendBytes.Length Mod 256
                    LIBack(2) = (MySendBytes.Length Mod 256 ^ 2) \ 256
                    LIBack(3) = (MySendBytes.Length Mod 256 ^ 3) \ 256 ^ 2
                    LIBack(4) = MySendBytes.Length \ 256 ^ 3
                    Array.Copy(LIByte, 0, LIBack, 5, LIByte.Length)
                    MyBase.Base.Send(LIBack)
                End Using
            Catch ex As Exception
                RaiseError(Me, ex)
            End Try
        End Sub

        Public Sub SendBeat()
            Try
                Dim LIBack(DATA_LENGTH_SEND - 1) As Byte
                LIBack(0) = ProtocolType.Beat
                MyBase.Base.Send(LIBack)
            Catch ex As Exception
                RaiseError(Me, ex)
            End Try
        End Sub

        Public Overrides Sub SendBytes(ByVal bytes() As Byte)
            Try
                ' Payloads up to 1020 bytes go in one frame marked 1; an empty array still sends
                ' one frame with length 0.
                If bytes.Length <= DATA_LENGTH Then
                    Dim LIBack(DATA_LENGTH_SEND - 1) As Byte
                    LIBack(0) = ProtocolType.Byte
                    LIBack(1) = 1
                    LIBack(2) = bytes.Length Mod 256
                    LIBack(3) = bytes.Length \ 256
                    Array.Copy(bytes, 0, LIBack, 4, bytes.Length)
                    MyBase.Base.Send(LIBack)
                Else
                    For I = 0 To bytes.Length - 1 Step DATA_LENGTH
                        Dim LIBack(DATA_LENGTH_SEND - 1) As Byte
                        Dim LILen As Integer = DATA_LENGTH
                        LIBack(0) = ProtocolType.Byte
                        LIBack(1) = 3
                        ' The marker is 2 for the first chunk, 4 for the chunk that reaches the
                        ' end and 3 for chunks in between: 2040 bytes go as two frames marked 2
                        ' and 4, each carrying 1020 bytes.
                        If I = 0 Then LIBack(1) = 2
                        If I + DATA_LENGTH >= bytes.Length Then
                            LIBack(1) = 4
                            LILen = bytes.Length - I
                        End If
                        LIBack(2) = LILen Mod 256
                        LIBack(3) = LILen \ 256
                        Array.Copy(bytes, I, LIBack, 4, LILen)
                        MyBase.Base.Send(LIBack)
                    Next
                End If
            Catch ex As Exception
                RaiseError(Me, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Progress of a file, as raised by GetFile and TransFile: its total length and the bytes
        ''' moved so far.
        ''' </summary>
        Public Class TransEventArgs
            Inherits EventArgs

            Property AllBytes As Long
            Property TransBytes As Long
        End Class

        ''' <summary>
        ''' Carries a path both ways: OnGetNewFile passes it in to the handlers and copies Content
        ''' back to its caller afterwards.
        ''' </summary>
        Public Class StringEventArgs
            Inherits EventArgs

            Property Content As String
        End Class
    End Class
End Namespace
