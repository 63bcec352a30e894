' Keeps a table's rows as lists of cells tied to an owning Table. The owner's ColumnSubs count
' sets the valid index range, and its GetIndex turns column names into indexes. Reading a cell by
' index past the row's current end pads the row with empty-valued cells up to that index.
' RowCollection builds rows either with one empty cell per column or from a string array written
' through that padding indexer. Clearing a row or the collection disposes each element before
' removing it.
Imports System.Collections.ObjectModel

Public Class Row
    Inherits Collection(Of Cell)
    Implements IDisposable
    Private MyOwner As Table

    Property [ReadOnly]() As Boolean

    Sub New(ByVal Owner As Table)
        MyOwner = Owner
        Me.ReadOnly = False
    End Sub

    Public Shadows Sub Clear()
        ' Shadows hides the base Clear rather than overriding it, so cells are disposed only when
        ' Clear is called through a Row reference, not through a Collection(Of Cell) reference.
        For i = 0 To Me.Items.Count - 1
            Me.Items(i).Dispose()
        Next
        MyBase.Clear()
    End Sub

    Public Sub Add(ByVal Value As String)
        Dim c As New Cell
        With c
            .Value = Value
        End With
        MyBase.Add(c)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Cell
        Get
            ' Name lookup goes through the integer indexer, so the same range check and padding
            ' apply to named access.
            Return Me.Item(MyOwner.GetIndex(Name))
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Cell
        Get
            ' The bound is the owner's column count, not the row's own count. For example, with 3
            ' columns and 1 cell, Item(2) passes this check and then adds two empty cells so that
            ' index 2 exists.
            If Index >= MyOwner.ColumnSubs.Count Or Index < 0 Then
                Throw New System.Exception("索引不在可接受的范围")
            End If
            If Index >= Me.Items.Count Then
                For i = Me.Items.Count To Index
                    Dim r As New Cell
                    With r
                        .Value = ""
                    End With
                    MyBase.Add(r)
                Next
            End If

            Return MyBase.Item(Index)
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' 检测冗余的调用

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Clear disposes and removes every cell, and disposedValue stops a second Dispose from
            ' doing it again.
            Clear()
        End If
        Me.disposedValue = True
    End Sub


    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 不要更改此代码。请将清理代码置于上面的 Dispose(disposing) 中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

Public Class RowCollection
    Inherits Collection(Of Row)

    Private MyOwner As Table

    Sub New(ByVal Owner As Table)
        MyOwner = Owner
    End Sub
    Public Shadows Sub Clear()
        For i = 0 To Me.Items.Count - 1
            Me.Items(i).Dispose()
        Next
        MyBase.Clear()
    End Sub

    Public Overloads Sub Add()
        Dim r As New Row(MyOwner)
        With r
            ' One empty cell is added per column, so the new row starts with the same count as
            ' ColumnSubs.
            Dim x As Integer = MyOwner.ColumnSubs.Count - 1
            For i = 0 To x
                .Add("")
            Next
            MyBase.Add(r)
        End With
    End Sub

    Public Overloads Sub Add(ByVal Values() As String)
        Dim r As New Row(MyOwner)
        With r
            Dim x As Integer = UBound(Values)
            For i = 0 To x
                ' Each value goes through the padding indexer, which creates its cell on demand.
                ' An array longer than the column count makes the indexer throw before the row is
                ' added.
                .Item(i).Value = Values(i)
            Next
            MyBase.Add(r)
        End With

    End Sub
End Class
