' Holds one Sell row as named text values, which can be read by column name through the default
' property or as typed properties. Clear sets numeric fields to 0 and text fields to "", and
' records each field's position for the typed properties. The constructor calls Clear, so those
' positions are set before any property is read. Numeric properties store the number's ToString
' text and parse it back on every read.
Namespace Sell
Public Class [Structure]
    ''' <summary>
    ''' Backing store for all eleven fields. The default property and the typed properties read and
    ''' write the same entries.
    ''' </summary>
    Private MyStructure As ClassStructureCollection = New ClassStructureCollection
    Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Called by the constructor and by FillData before it loads a row, so a reused Structure never
    ''' keeps values from an earlier row.
    ''' </summary>
    Public Sub [Clear]()
        MyStructure("Amount").Value = 0
        gAmountIndex = MyStructure.GetIndex("Amount")
        MyStructure("Cess").Value = 0
        gCessIndex = MyStructure.GetIndex("Cess")
        MyStructure("Discount").Value = 0
        gDiscountIndex = MyStructure.GetIndex("Discount")
        MyStructure("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")
        MyStructure("Price").Value = 0
        gPriceIndex = MyStructure.GetIndex("Price")
        MyStructure("ProductID").Value = 0
        gProductIDIndex = MyStructure.GetIndex("ProductID")
        MyStructure("ProductName").Value = ""
        gProductNameIndex = MyStructure.GetIndex("ProductName")
        MyStructure("ProductPrice").Value = 0
        gProductPriceIndex = MyStructure.GetIndex("ProductPrice")
        MyStructure("Remarks").Value = ""
        gRemarksIndex = MyStructure.GetIndex("Remarks")
        MyStructure("SellCode").Value = ""
        gSellCodeIndex = MyStructure.GetIndex("SellCode")
        MyStructure("Total").Value = 0
        gTotalIndex = MyStructure.GetIndex("Total")
    End Sub
    ''' <summary>
    ''' Looks up the entry by name on every access and passes text through unchanged. A value set
    ''' here is what the typed getter later parses: setting "ID" to "42" makes ID return the parse
    ''' of "42".
    ''' </summary>
    Public Default Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(Name).Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Position of the Amount entry, set by Clear. Each g…Index field below plays the same role for
    ''' its own property.
    ''' </summary>
    Private gAmountIndex As Integer
    ''' <summary>
    ''' Stored as the text of the Double. The getter parses it back through Veltalix.String, so text
    ''' written through the default property must parse the same way.
    ''' </summary>
    Public Property Amount() As Double
        Get
            Return CType(MyStructure(gAmountIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            ' Value.ToString uses the current culture. Execution formats the Double it reads back
            ' from here with the invariant culture when building SQL.
            MyStructure(gAmountIndex).Value = Value.ToString
        End Set
    End Property
    Private gCessIndex As Integer
    Public Property Cess() As Double
        Get
            Return CType(MyStructure(gCessIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gCessIndex).Value = Value.ToString
        End Set
    End Property
    Private gDiscountIndex As Integer
    Public Property Discount() As Double
        Get
            Return CType(MyStructure(gDiscountIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gDiscountIndex).Value = Value.ToString
        End Set
    End Property
    Private gIDIndex As Integer
    Public Property ID() As Long
        Get
            ' ID is read as a Long, while ProductID is read as a Double.
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal Value As Long)
            ' Setting ID to 42 stores the text "42".
            MyStructure(gIDIndex).Value = Value.ToString
        End Set
    End Property
    Private gPriceIndex As Integer
    Public Property Price() As Double
        Get
            Return CType(MyStructure(gPriceIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gPriceIndex).Value = Value.ToString
        End Set
    End Property
    Private gProductIDIndex As Integer
    Public Property ProductID() As Double
        Get
            Return CType(MyStructure(gProductIDIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gProductIDIndex).Value = Value.ToString
        End Set
    End Property
    Private gProductNameIndex As Integer
    Public Property ProductName() As String
        Get
            ' Text properties return the stored string as is, with no parsing.
            Return MyStructure(gProductNameIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gProductNameIndex).Value = Value
        End Set
    End Property
    Private gProductPriceIndex As Integer
    Public Property ProductPrice() As Double
        Get
            Return CType(MyStructure(gProductPriceIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gProductPriceIndex).Value = Value.ToString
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
    Private gSellCodeIndex As Integer
    Public Property SellCode() As String
        Get
            ' ExecutionExp matches on this value to find or delete all lines sharing one code.
            Return MyStructure(gSellCodeIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gSellCodeIndex).Value = Value
        End Set
    End Property
    Private gTotalIndex As Integer
    Public Property Total() As Double
        Get
            Return CType(MyStructure(gTotalIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gTotalIndex).Value = Value.ToString
        End Set
    End Property
End Class
End Namespace
