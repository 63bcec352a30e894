''' <summary>
''' Carries the column and row index of a table cell and the kind of input that caused the event.
''' The indexes and the source are fixed at construction, while the public Suppress flag starts
''' False and can be set by a handler.
''' </summary>
Public Class TableEventArgs
    Inherits EventArgs
    Public Enum EventFromType As Integer
        None = 0
        MouseLButton = 1
        MouseRButton = 2
        KeyPress = 11
        Other = 100
    End Enum
    ''' <summary>标示需要自行处理，取消默认处理函数</summary>
    Public Suppress As Boolean
    Private MyColumnIndex As Integer
    Private MyRowIndex As Integer
    Private MyEventFrom As EventFromType

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return MyColumnIndex
        End Get
    End Property
    Public ReadOnly Property RowIndex() As Integer
        Get
            Return MyRowIndex
        End Get
    End Property
    Public ReadOnly Property EventFrom() As EventFromType
        Get
            Return MyEventFrom
        End Get
    End Property
    ''' <summary>
    ''' No range check is made, so negative indexes are stored as given.
    ''' </summary>
    Public Sub New(ByVal ColumnIndex As Integer, ByVal RowIndex As Integer, ByVal EventFrom As EventFromType)
        MyColumnIndex = ColumnIndex
        MyRowIndex = RowIndex
        MyEventFrom = EventFrom
        Suppress = False
    End Sub

End Class
