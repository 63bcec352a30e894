''' <summary>
''' Keeps ColumnSub entries in an array that is Nothing while empty and grows by one slot per Add
''' through ReDim Preserve, so Count reports 0 until the first Add. The five-argument Add wraps a
''' given Column in a new ColumnSub and converts its IsMoney text with CBool: text such as "True" or
''' "0" converts, and other text raises an InvalidCastException. The name indexer relies on
''' GetIndex, so duplicate names resolve to the last entry and an unknown name indexes -1 and
''' throws. clear disposes each entry before discarding the array.
''' </summary>
Public Class ColumnSubCollection
    Implements IDisposable
    Private MyItems() As ColumnSub
    Sub New()
        Call clear()
    End Sub

    Sub clear()
        If MyItems IsNot Nothing Then
            For i = 0 To MyItems.Length - 1
                MyItems(i).Dispose()
            Next
        End If
        MyItems = Nothing
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Dim Result As Integer = 0
            If Not MyItems Is Nothing Then
                Result = MyItems.Length
            End If
            Return Result
        End Get
    End Property
    Public Sub Add(ByVal TheColumn As ColumnSub)
        Dim Index As Integer
        Index = 0
        If MyItems Is Nothing Then
            ReDim MyItems(0)
        Else
            Index = MyItems.Length
            ReDim Preserve MyItems(Index)
        End If
        MyItems(Index) = TheColumn
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Left As Integer, ByVal Width As Integer, ByVal IsMoney As String, ByVal col As Column)
        Dim itm As New ColumnSub(col)
        With itm
            .Name = Name
            .Left = Left
            .Width = Width
            .IsMoney = CBool(IsMoney)
        End With
        Add(itm)
    End Sub
    ''' <summary>
    ''' Returns the last index whose name matches, or -1 when none does.
    ''' </summary>
    Public Function GetIndex(ByVal Name As String) As Integer
        Dim Result As Integer = -1
        If MyItems Is Nothing Then Return Result
        For i = 0 To UBound(MyItems)
            If MyItems(i).Name = Name Then
                Result = i
            End If
        Next
        Return Result
    End Function
    Default Public ReadOnly Property Item(ByVal Name As String) As ColumnSub
        Get
            Return MyItems(GetIndex(Name))
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ColumnSub
        Get
            Return MyItems(Index)
        End Get
    End Property

    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
