' Holds one Accounts row as named text values in a ClassStructureCollection. Clear creates or
' resets the nine fields and caches the position of each. The typed properties then read and write
' through that cached position, converting ID, Income and Outlay between text and numbers. The
' default Properties indexer reaches the same values by name.
Namespace Accounts
Public Class [Structure]

#Region "数据逻辑结构"

    ''' <summary>
    ''' Every value is stored as a string, whatever the type of the property that exposes it.
    ''' </summary>
    Private MyStructure As New ClassStructureCollection

#End Region

#Region "实例化过程"

    Public Sub New()
        ' Must run before any property is used, because only Clear sets the cached indexes.
        Clear()
    End Sub

#End Region

#Region "普通方法"

    ''' <summary>
    ''' On a new object each name is missing, so the indexer appends it and the positions come out
    ''' as Category 0, Date 1, ID 2 and so on up to Time 8. On later calls the names already exist,
    ''' so only the values are reset and the positions stay the same.
    ''' </summary>
    Public Sub Clear()
        MyStructure("Category").Value = ""
        gCategoryIndex = MyStructure.GetIndex("Category")

        MyStructure("Date").Value = ""
        gDateIndex = MyStructure.GetIndex("Date")

        ' The integer 0 is stored as the text "0".
        MyStructure("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")

        MyStructure("Income").Value = 0
        gIncomeIndex = MyStructure.GetIndex("Income")

        MyStructure("Outlay").Value = 0
        gOutlayIndex = MyStructure.GetIndex("Outlay")

        MyStructure("Receipt").Value = ""
        gReceiptIndex = MyStructure.GetIndex("Receipt")

        MyStructure("Remarks").Value = ""
        gRemarksIndex = MyStructure.GetIndex("Remarks")

        MyStructure("Summary").Value = ""
        gSummaryIndex = MyStructure.GetIndex("Summary")

        MyStructure("Time").Value = ""
        gTimeIndex = MyStructure.GetIndex("Time")
    End Sub

#End Region

#Region "属性"

    ''' <summary>
    ''' Lookup ignores case. A name that is not one of the nine adds a new entry with an empty value
    ''' instead of failing, on both read and write.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(Name).Value = Value
        End Set
    End Property


    Private gCategoryIndex As Integer
    Public Property Category() As String
        Get
            Return MyStructure(gCategoryIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gCategoryIndex).Value = Value
        End Set
    End Property

    Private gDateIndex As Integer
    Public Property [Date]() As String
        Get
            Return MyStructure(gDateIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gDateIndex).Value = Value
        End Set
    End Property

    Private gIDIndex As Integer
    Public Property [ID]() As Long
        Get
            ' Reads go through the cached index, so the name lookup is not repeated on each
            ' access; the text is converted to Long on every read.
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal Value As Long)
            MyStructure(gIDIndex).Value = Value.ToString
        End Set
    End Property

    Private gIncomeIndex As Integer
    Public Property [Income]() As Double
        Get
            Return CType(MyStructure(gIncomeIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gIncomeIndex).Value = Value.ToString
        End Set
    End Property

    Private gOutlayIndex As Integer
    Public Property [Outlay]() As Double
        Get
            Return CType(MyStructure(gOutlayIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gOutlayIndex).Value = Value.ToString
        End Set
    End Property

    Private gReceiptIndex As Integer
    Public Property [Receipt]() As String
        Get
            Return MyStructure(gReceiptIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gReceiptIndex).Value = Value
        End Set
    End Property

    Private gRemarksIndex As Integer
    Public Property Remarks() As String
        Get
            Return MyStructure(gRemarksIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gRemarksIndex).Value = Value
        End Set
    End Property

    Private gSummaryIndex As Integer
    Public Property Summary() As String
        Get
            Return MyStructure(gSummaryIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gSummaryIndex).Value = Value
        End Set
    End Property

    Private gTimeIndex As Integer
    Public Property [Time]() As String
        Get
            Return MyStructure(gTimeIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gTimeIndex).Value = Value
        End Set
    End Property

#End Region

End Class
End Namespace
