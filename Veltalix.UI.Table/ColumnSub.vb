''' <summary>
''' Describes a placed part of a column. Name, Left, Width and IsMoney are set separately and are
''' not read from the referenced Column.
''' </summary>
Public Class ColumnSub
    Implements IDisposable
    Private MyName As String
    Private MyWidth As Integer
    Private MyLeft As Integer
    Private MyMoney As Boolean
    ''' <summary>
    ''' Set once in the constructor and never changed afterwards.
    ''' </summary>
    Public ReadOnly Property Column() As Column
    Sub New(ByVal col As Column)
        _Column = col
    End Sub
    Public Property Name() As String
        Get
            Return MyName
        End Get
        Set(ByVal Value As String)
            MyName = Value
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Return MyWidth
        End Get
        Set(ByVal Value As Integer)
            MyWidth = Value
        End Set
    End Property
    Public Property Left() As Integer
        Get
            Return MyLeft
        End Get
        Set(ByVal Value As Integer)
            MyLeft = Value
        End Set
    End Property

    Public Property IsMoney() As Boolean
        Get
            Return MyMoney
        End Get
        Set(ByVal Value As Boolean)
            MyMoney = Value
        End Set
    End Property

    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The referenced Column is left untouched here; disposing this object does not dispose it.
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
