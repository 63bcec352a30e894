' Holds one product stock movement record as named fields in a ClassStructureCollection, exposed
' through typed properties and a by-name indexer. Clear sets each field's default and caches its
' position, so the typed properties avoid name lookups. New runs Clear first, and every property
' depends on that. ID, In and Out are kept as text and converted on read, while Date, Time and the
' remaining fields are plain strings. StructureCollection is a typed list of these records.
Imports Veltalix

Namespace ProductStock
    Public Class [Structure]
        Private MyStructure As New Veltalix.Data.Tables.ClassStructureCollection
        ''' <summary>
        ''' These positions in MyStructure are cached by Clear. Until then each is 0, which would
        ''' point every typed property at the same field.
        ''' </summary>
        Private gDateIndex As Integer
        Private gIDIndex As Integer
        Private gInIndex As Integer
        Private gOutIndex As Integer
        Private gProductIDIndex As Integer
        Private gRemarksIndex As Integer
        Private gSellCodeIndex As Integer
        Private gSummaryIndex As Integer
        Private gTimeIndex As Integer
        Private gUserNameIndex As Integer

#Region " 构造 "
        Public Sub New()
            Clear()
        End Sub

        ''' <summary>
        ''' Sets ID, In and Out to 0 and the seven text fields, Date and Time included, to empty. It
        ''' fetches each field's position right after that field's value is assigned. Calling it
        ''' again restores these defaults on an existing record.
        ''' </summary>
        Public Sub Clear()
            MyStructure("Date").Value = ""
            gDateIndex = MyStructure.GetIndex("Date")
            MyStructure("ID").Value = 0
            gIDIndex = MyStructure.GetIndex("ID")
            MyStructure("In").Value = 0
            gInIndex = MyStructure.GetIndex("In")
            MyStructure("Out").Value = 0
            gOutIndex = MyStructure.GetIndex("Out")
            MyStructure("ProductID").Value = ""
            gProductIDIndex = MyStructure.GetIndex("ProductID")
            MyStructure("Remarks").Value = ""
            gRemarksIndex = MyStructure.GetIndex("Remarks")
            MyStructure("SellCode").Value = ""
            gSellCodeIndex = MyStructure.GetIndex("SellCode")
            MyStructure("Summary").Value = ""
            gSummaryIndex = MyStructure.GetIndex("Summary")
            MyStructure("Time").Value = ""
            gTimeIndex = MyStructure.GetIndex("Time")
            MyStructure("UserName").Value = ""
            gUserNameIndex = MyStructure.GetIndex("UserName")
        End Sub
#End Region

#Region " 属性 "
        ''' <summary>
        ''' Reaches any field by its name rather than by cached position, and shares storage with
        ''' the typed properties below.
        ''' </summary>
        Default Public Property Properties(ByVal Name As String) As String
            Get
                Return MyStructure(Name).Value
            End Get
            Set(ByVal value As String)
                MyStructure(Name).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Date is kept as free text, not a date type, so no format is checked here. Time is
        ''' handled the same way.
        ''' </summary>
        Public Property [Date]() As String
            Get
                Return MyStructure(gDateIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gDateIndex).Value = value
            End Set
        End Property

        ''' <summary>
        ''' ID round-trips as text: setting 42 stores "42", and the getter converts it back with
        ''' Veltalix.String.toLong.
        ''' </summary>
        Public Property ID() As Long
            Get
                Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
            End Get
            Set(ByVal value As Long)
                MyStructure(gIDIndex).Value = value.ToString
            End Set
        End Property

        Public Property [In]() As Double
            Get
                Return CType(MyStructure(gInIndex).Value, Veltalix.String).toDouble
            End Get
            Set(ByVal value As Double)
                MyStructure(gInIndex).Value = value.ToString
            End Set
        End Property

        Public Property [Out]() As Double
            Get
                Return CType(MyStructure(gOutIndex).Value, Veltalix.String).toDouble
            End Get
            Set(ByVal value As Double)
                MyStructure(gOutIndex).Value = value.ToString
            End Set
        End Property

        Public Property ProductID() As String
            Get
                Return MyStructure(gProductIDIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gProductIDIndex).Value = value
            End Set
        End Property

        Public Property Remarks() As String
            Get
                Return MyStructure(gRemarksIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gRemarksIndex).Value = value
            End Set
        End Property

        Public Property SellCode() As String
            Get
                Return MyStructure(gSellCodeIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gSellCodeIndex).Value = value
            End Set
        End Property

        Public Property Summary() As String
            Get
                Return MyStructure(gSummaryIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gSummaryIndex).Value = value
            End Set
        End Property

        Public Property Time() As String
            Get
                Return MyStructure(gTimeIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gTimeIndex).Value = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return MyStructure(gUserNameIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gUserNameIndex).Value = value
            End Set
        End Property
#End Region
    End Class

    ''' <summary>
    ''' Adds nothing to Collection(Of Structure) beyond fixing the element type, so its regions hold
    ''' no members.
    ''' </summary>
    Public Class StructureCollection
        Inherits System.Collections.ObjectModel.Collection(Of [Structure])

#Region " 构造函数 "


#End Region

#Region " 属性 "


#End Region

#Region " 方法 "


#End Region
    End Class
End Namespace
