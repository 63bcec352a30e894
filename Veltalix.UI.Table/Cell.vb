Imports Veltalix.String
''' <summary>
''' A cell keeps only text. The numeric properties convert on every read and write, so no number is
''' cached.
''' </summary>
Public Class Cell
    Implements IDisposable
    Private MyValue As String
    Private disposedValue As Boolean = False
    Sub new()
        MyValue = ""
    End Sub


    Public Property Value() As String
        Get
            Return MyValue
        End Get
        Set(ByVal Value As String)
            MyValue = Value
        End Set
    End Property

    Public Property ValueAsDouble() As Double
        Get
            Return [Source](MyValue).toDouble
        End Get
        Set(ByVal Value As Double)
            ' The Double becomes text by implicit conversion, which follows the current culture,
            ' so the decimal separator depends on the machine.
            MyValue = Value
        End Set
    End Property

    Public Property ValueAsLong() As Long
        Get
            Return [Source](MyValue).toLong
        End Get
        Set(ByVal Value As Long)
            MyValue = Value
        End Set
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is held to release; the flag only records that Dispose ran.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
