' Defines the in-memory record and list for rows of a Product table; only the shape of a row
' appears here, with no query code. Structure stores each of its eleven columns as text in a
' ClassStructureCollection and caches each column's position in Clear. The typed properties then
' read and write by position, converting numeric columns through Veltalix.String.
Namespace Product
Public Class [Structure]
    Private MyStructure As New ClassStructureCollection

    ''' <summary>
    ''' Positions of the columns inside MyStructure, assigned only in Clear; the constructor runs
    ''' Clear, so they are set before first use.
    ''' </summary>
    Private gBelongIndex As Integer
    Private gBelongPathIndex As Integer
    Private gCodeIndex As Integer
    Private gIDIndex As Integer
    Private gInitialsIndex As Integer
    Private gNameIndex As Integer
    Private gPriceIndex As Integer
    Private gPurchasePriceIndex As Integer
    Private gSafeStockIndex As Integer
    Private gStockIndex As Integer
    Private gUnitIndex As Integer

    Public Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Resets Belong, ID, Price, PurchasePrice, SafeStock and Stock to 0 and the text columns to
    ''' "". Each position is read right after its assignment, so the cached indexes match the
    ''' entries just written.
    ''' </summary>
    Public Sub Clear()
        MyStructure.Item("Belong").Value = 0
        gBelongIndex = MyStructure.GetIndex("Belong")
        MyStructure.Item("BelongPath").Value = ""
        gBelongPathIndex = MyStructure.GetIndex("BelongPath")
        MyStructure.Item("Code").Value = ""
        gCodeIndex = MyStructure.GetIndex("Code")
        MyStructure.Item("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")
        MyStructure.Item("Initials").Value = ""
        gInitialsIndex = MyStructure.GetIndex("Initials")
        MyStructure.Item("Name").Value = ""
        gNameIndex = MyStructure.GetIndex("Name")
        MyStructure.Item("Price").Value = 0
        gPriceIndex = MyStructure.GetIndex("Price")
        MyStructure.Item("PurchasePrice").Value = 0
        gPurchasePriceIndex = MyStructure.GetIndex("PurchasePrice")
        MyStructure.Item("SafeStock").Value = 0
        gSafeStockIndex = MyStructure.GetIndex("SafeStock")
        MyStructure.Item("Stock").Value = 0
        gStockIndex = MyStructure.GetIndex("Stock")
        MyStructure.Item("Unit").Value = ""
        gUnitIndex = MyStructure.GetIndex("Unit")
    End Sub

    ''' <summary>
    ''' By-name access to any column as raw text, skipping the Double and Long conversions that the
    ''' typed properties perform.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure.Item(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(Name).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text: the setter writes the Double's default ToString and the getter parses it
    ''' back through Veltalix.String, as every numeric property in this class does.
    ''' </summary>
    Public Property Belong() As Double
        Get
            Return CType(MyStructure.Item(gBelongIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gBelongIndex).Value = value.ToString
        End Set
    End Property

    Public Property BelongPath() As String
        Get
            Return MyStructure.Item(gBelongPathIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gBelongPathIndex).Value = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return MyStructure.Item(gCodeIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gCodeIndex).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Long.ToString text and read back through Veltalix.String.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return CType(MyStructure.Item(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure.Item(gIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property Initials() As String
        Get
            Return MyStructure.Item(gInitialsIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gInitialsIndex).Value = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return MyStructure.Item(gNameIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gNameIndex).Value = value
        End Set
    End Property

    Public Property Price() As Double
        Get
            Return CType(MyStructure.Item(gPriceIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gPriceIndex).Value = value.ToString
        End Set
    End Property

    Public Property PurchasePrice() As Double
        Get
            Return CType(MyStructure.Item(gPurchasePriceIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gPurchasePriceIndex).Value = value.ToString
        End Set
    End Property

    Public Property SafeStock() As Double
        Get
            Return CType(MyStructure.Item(gSafeStockIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gSafeStockIndex).Value = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Stock and SafeStock are both Doubles, so fractional quantities are held as given.
    ''' </summary>
    Public Property Stock() As Double
        Get
            Return CType(MyStructure.Item(gStockIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gStockIndex).Value = value.ToString
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return MyStructure.Item(gUnitIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gUnitIndex).Value = value
        End Set
    End Property
End Class

''' <summary>
''' Typed list of Product records, each a separate Structure instance.
''' </summary>
Public Class StructureCollection
    Inherits ObjectModel.Collection(Of [Structure])
End Class
End Namespace
