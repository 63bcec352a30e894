' Wraps a connected socket so that data moves in fixed 1024-byte frames. Start launches a thread
' that reads whole frames and passes each one to OnGetBytes and then to the GetBytes event.
' SendBytes pads or splits outgoing data into frames of the same size. Any receive failure,
' including the peer closing, is reported through OnError and the Error event and then stops the
' wrapper, which closes the underlying socket. gTick records when the last frame arrived, so
' FreeTick can show how long the link has been idle.
Imports System.Threading
Imports System.Net.Sockets

Namespace Sockets
    Public Class [Socket]
        Public Class ErrorEventArgs
            Inherits EventArgs
            Public Property Exception As Exception
        End Class
        Public Class BytesEventArgs
            Inherits EventArgs
            Public Bytes As Byte()
        End Class

        ''' <summary>
        ''' Frame size in bytes for both directions; no length is sent with a frame, so a receiver
        ''' sees whole frames only and any unused tail arrives as zeros.
        ''' </summary>
        Public Const DATA_LENGTH_SEND = 1024
        Private gBase As System.Net.Sockets.Socket
        Private gWork As Boolean
        Private gThread As Thread
        Private gID As String
        Private gTick As Int64

        Public Event GetBytes(ByVal sender As Object, ByVal e As BytesEventArgs)

        ''' <summary>
        ''' An overriding class gets the first look at each frame, and setting Cancel in OnGetBytes
        ''' keeps the frame from reaching GetBytes subscribers.
        ''' </summary>
        Protected Sub RaiseGetBytes(ByVal sender As Object, ByVal bytes As Byte())
            Dim BytesE As New BytesEventArgs
            BytesE.Bytes = bytes
            Dim Cancel As Boolean = False
            OnGetBytes(sender, BytesE, Cancel)
            If Cancel = False Then
                RaiseEvent GetBytes(sender, BytesE)
            End If
        End Sub

        Protected Overridable Sub OnGetBytes(ByVal sender As Object, ByVal e As BytesEventArgs, ByRef Cancel As Boolean)

        End Sub

        Public Event [Error]( _
       ByVal sender As Object, _
       ByVal e As ErrorEventArgs)
        ''' <summary>
        ''' Unlike frames, errors cannot be held back: OnError runs first and the Error event is
        ''' raised after it in every case.
        ''' </summary>
        Protected Sub RaiseError(ByVal sender As Object, ByVal Err As Exception)
            Dim E As New ErrorEventArgs
            E.Exception = Err
            OnError(sender, E)
            RaiseEvent [Error](sender, E)
        End Sub
        Protected Overridable Sub OnError(ByVal sender As Object, ByVal e As ErrorEventArgs)

        End Sub
        Public Sub New(ByVal BaseSocket As System.Net.Sockets.Socket)
            gID = Guid.NewGuid.ToString
            gBase = BaseSocket

        End Sub
        ''' <summary>
        ''' Starts the background receive loop; FreeTick counts from this moment until the first
        ''' frame arrives.
        ''' </summary>
        Public Sub Start()
            gWork = True
            gTick = Environment.TickCount
            gThread = New Thread(New ThreadStart(AddressOf WaitForData))
            gThread.Start()
        End Sub
        Private Sub WaitForData()
            Try
                While gWork
                    ' A new buffer is made on each pass, so a handler can keep the array it was
                    ' given without the next frame overwriting it.
                    Dim MyBytes(DATA_LENGTH_SEND - 1) As Byte
                    ' Reads until the whole 1024-byte frame is in, so handlers always get one sent
                    ' frame; a peer that closes (Receive gives 0) ends the loop as an error.
                    Dim Result As Int32 = 0
                    Do
                        Dim Got As Int32 = gBase.Receive(MyBytes, Result, DATA_LENGTH_SEND - Result, SocketFlags.None)
                        If Got = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                        Result += Got
                    Loop While Result < DATA_LENGTH_SEND

                    If Result > 0 Then
                        gTick = Environment.TickCount
                        RaiseGetBytes(Me, MyBytes)
                    End If

                    Thread.Sleep(1)
                End While
            Catch ex As Exception
                RaiseError(Me, ex)
                [Stop]()
            End Try
        End Sub
        ''' <summary>
        ''' Short payloads are zero-padded to one frame; longer ones go out as consecutive frames,
        ''' e.g. 2500 bytes become frames holding 1024, 1024 and 452 bytes. A send failure is
        ''' reported through Error but, unlike a receive failure, leaves the socket open.
        ''' </summary>
        Public Overridable Sub SendBytes(ByVal bytes() As Byte)
            Try
                If bytes.Length <= DATA_LENGTH_SEND Then
                    Dim MyBytes(DATA_LENGTH_SEND - 1) As Byte
                    Array.Copy(bytes, 0, MyBytes, 0, bytes.Length)
                    gBase.Send(MyBytes)
                Else
                    For i = 0 To bytes.Length - 1 Step DATA_LENGTH_SEND
                        Dim MyBytes(DATA_LENGTH_SEND - 1) As Byte
                        Dim Count As Int32 = DATA_LENGTH_SEND
                        If i = 0 Then
                            MyBytes(1) = 2
                        End If
                        ' The last chunk copies only what remains; for an exact multiple such as
                        ' 2048, that chunk is still a full 1024 bytes.
                        If i + DATA_LENGTH_SEND >= bytes.Length Then
                            Count = bytes.Length - i
                        End If

                        Array.Copy(bytes, i, MyBytes, 0, Count)
                        gBase.Send(MyBytes)
                    Next
                End If
            Catch ex As Exception
                RaiseError(Me, ex)
            End Try


        End Sub
        Public Sub [Stop]()
            gWork = False
            ' The receive thread stops itself after an error: it must not abort itself before the
            ' socket is closed.
            If gThread IsNot Thread.CurrentThread Then gThread.Abort()
            gBase.Close()
        End Sub
        ''' <summary>
        ''' Milliseconds since the last received frame, or since Start if no frame has arrived; e.g.
        ''' a frame at tick 8000 read at tick 9500 gives 1500.
        ''' </summary>
        Public ReadOnly Property FreeTick As Int64
            Get
                Return Environment.TickCount - gTick
            End Get
        End Property
        ''' <summary>
        ''' A GUID string fixed at construction, different for each wrapper.
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                Return gID
            End Get
        End Property
        ''' <summary>
        ''' True from Start until Stop, and the receive loop also calls Stop on any error, so a
        ''' closed peer shows as not working.
        ''' </summary>
        Public ReadOnly Property Worked As Boolean
            Get
                Return gWork
            End Get
        End Property
        Public ReadOnly Property Base As System.Net.Sockets.Socket
            Get
                Return gBase
            End Get
        End Property
    End Class
End Namespace
