' Holds an ordered list of Column objects in an array that stays Nothing while empty and grows by
' one slot per Add. Column and this collection recurse into each other: MaxDepth and Find descend
' through each column's Items, and clear disposes every column with its children. The indexers
' look only at this level.
Imports Veltalix.String
Public Class ColumnCollection
    Implements IDisposable

    Private MyItems() As Column
    Sub New()
        Call clear()
    End Sub
    ''' <summary>
    ''' Keeps the largest child Depth. An item replaces Result whenever its depth is at least
    ''' Result, so depths 2, 3, 1 end at 3. An empty collection returns 0.
    ''' </summary>
    Function MaxDepth() As Integer
        Dim Result As Integer = 0
        If MyItems IsNot Nothing Then
            For i = 0 To UBound(MyItems)
                If MyItems(i).Depth + 1 > Result Then
                    Result = MyItems(i).Depth
                End If
            Next
        End If
        Return Result
    End Function
    Sub clear()
        ' Each column is disposed before the array is dropped, so nested columns are released too.
        ' In the constructor the array is still Nothing, so nothing happens.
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
    Public Sub Add(ByVal TheColumn As Column)
        Dim Index As Integer
        Index = 0
        ' ReDim Preserve copies the existing items into an array one slot larger on every add, and
        ' the new column takes the last index.
        If MyItems Is Nothing Then
            ReDim MyItems(0)
        Else
            Index = MyItems.Length
            ReDim Preserve MyItems(Index)
        End If
        MyItems(Index) = TheColumn
    End Sub

    ''' <summary>
    ''' This builds a left-aligned column, since Align defaults to Left. The Width setter also fills
    ''' PrintWidth.
    ''' </summary>
    Public Sub Add(ByVal Name As String, ByVal Text As String, ByVal Width As Integer)
        Dim col As New Column
        With col
            .Name = Name
            .Text = Text
            .Width = Width
            .IsMoney = False
        End With
        Add(col)
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Text As String, ByVal Width As Integer, ByVal Align As HorizontalAlignment)
        Dim col As New Column
        With col
            .Name = Name
            .Text = Text
            .Width = Width
            .IsMoney = False
            .Align = Align
        End With
        Add(col)
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Text As String, ByVal Width As Integer, ByVal IsMoney As Boolean)
        Dim col As New Column
        With col
            .Name = Name
            .Text = Text
            .Width = Width
            .IsMoney = IsMoney
        End With
        Add(col)
    End Sub
    Public Function Find(ByVal Name As String) As Column
        Dim Result As Column = Nothing
        ' Searches depth-first: each column is checked before its own children and the first match
        ' wins, so a name in an earlier subtree hides the same name later.
        If MyItems IsNot Nothing Then
            For i = 0 To UBound(MyItems)
                If MyItems(i).Name = Name Then
                    Result = MyItems(i)
                    Exit For
                Else
                    Result = MyItems(i).Items.Find(Name)
                    If Not (Result Is Nothing) Then
                        Exit For
                    End If
                End If
            Next
        End If
        Return Result
    End Function
    Default Public ReadOnly Property Item(ByVal Name As String) As Column
        Get
            ' Only this level is searched and the last match is kept. An unmatched name leaves
            ' Index at -1, and an empty collection passes Nothing to UBound; both raise exceptions
            ' rather than returning Nothing.
            Dim Index As Integer = -1
            For i = 0 To UBound(MyItems)
                If MyItems(i).Name = Name Then
                    Index = i
                End If
            Next
            Return MyItems(Index)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Column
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

            clear()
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
