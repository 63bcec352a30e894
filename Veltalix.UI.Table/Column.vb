' Describes one table column whose Items can hold sub-columns, forming a header tree. Depth and
' Width are computed by walking that tree. Disposing a column disposes its child collection, which
' in turn disposes each child.
Imports Veltalix.String
Public Class Column
    Implements IDisposable
    Private MyName As String
    Private MyWidth As Integer
    Private MyText As String
    Private MyItems As New ColumnCollection
    Private MyMoney As Boolean
    Property PrintWidth As Integer
    Property IsPrint As Boolean
    Property NextEditColumn As String
    Property [ReadOnly]() As Boolean = False
    Property Visible() As Boolean = True
    Property Align() As HorizontalAlignment = HorizontalAlignment.Left
#Region "Count Header Deep"
    ''' <summary>
    ''' A column with no children counts as one header level. Otherwise it is one more than its
    ''' deepest child, so a column holding two leaf children gives MaxDepth 1 and Depth 2.
    ''' </summary>
    Function Depth() As Integer
        Dim Result As Integer = 1

        If MyItems.Count > 0 Then
            Result = MyItems.MaxDepth + 1
        End If
        Return Result

    End Function

#End Region
    Sub New()

    End Sub


    Property IsStatistics() As Boolean = False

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
            ' The stored width is ignored when IsMoney is set, which gives a fixed 165, and when
            ' children exist, which gives the recursive sum of their Width values; children of 80
            ' and 120 give 200.
            Dim Result As Integer = 0
            If MyMoney Then
                Result = 165
            Else
                If MyItems.Count > 0 Then
                    For i = 0 To MyItems.Count - 1
                        Result += MyItems(i).Width
                    Next
                Else
                    Result = MyWidth
                End If
            End If
            Return Result
        End Get
        Set(ByVal Value As Integer)
            ' The setter also overwrites PrintWidth, so a different print width must be assigned
            ' after Width.
            MyWidth = Value
            PrintWidth = Value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return MyText
        End Get
        Set(ByVal Value As String)
            MyText = Value
        End Set
    End Property

    Public ReadOnly Property Items() As ColumnCollection
        Get
            Return MyItems
        End Get
    End Property
    Public ReadOnly Property Items(ByVal Index As Integer) As Column
        Get
            Return MyItems(Index)
        End Get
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
        If Not Me.disposedValue Then
            If disposing Then
            End If
            ' This runs on the first call whatever the disposing flag is, and releases child
            ' columns through the collection's clear.
            MyItems.Dispose()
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
