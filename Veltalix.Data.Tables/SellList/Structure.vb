' Holds one SellList row as named text entries, reachable by column name through the default
' property or through typed properties. Clear resets numbers to 0 and text to "", then caches each
' entry's position for the typed properties. The constructor calls Clear, so those positions exist
' before first use. Numeric properties keep the ToString text and parse it on each read.
Namespace SellList
Public Class [Structure]
    ''' <summary>
    ''' Backing store for all eleven fields, shared by the default property and the typed
    ''' properties.
    ''' </summary>
    Private MyStructure As ClassStructureCollection = New ClassStructureCollection
    Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Used by the constructor and by FillData, so a reused Structure never carries over values
    ''' from a previous row.
    ''' </summary>
    Public Sub [Clear]()
        MyStructure("AccountsBefore").Value = 0
        gAccountsBeforeIndex = MyStructure.GetIndex("AccountsBefore")
        MyStructure("Cash").Value = 0
        gCashIndex = MyStructure.GetIndex("Cash")
        MyStructure("ClientID").Value = 0
        gClientIDIndex = MyStructure.GetIndex("ClientID")
        MyStructure("Code").Value = ""
        gCodeIndex = MyStructure.GetIndex("Code")
        MyStructure("Date").Value = ""
        gDateIndex = MyStructure.GetIndex("Date")
        MyStructure("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")
        MyStructure("Status").Value = ""
        gStatusIndex = MyStructure.GetIndex("Status")
        MyStructure("Time").Value = ""
        gTimeIndex = MyStructure.GetIndex("Time")
        MyStructure("Total").Value = 0
        gTotalIndex = MyStructure.GetIndex("Total")
        MyStructure("TotalFinal").Value = 0
        gTotalFinalIndex = MyStructure.GetIndex("TotalFinal")
        MyStructure("UserName").Value = ""
        gUserNameIndex = MyStructure.GetIndex("UserName")
    End Sub
    ''' <summary>
    ''' Looks up entries by name and stores text unchanged, so a typed getter later parses whatever
    ''' was put here. For example, setting "Cash" to "5" makes Cash return the parse of "5".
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
    ''' Position of the AccountsBefore entry, set by Clear. The other g…Index fields work the same
    ''' way.
    ''' </summary>
    Private gAccountsBeforeIndex As Integer
    ''' <summary>
    ''' Stored as the text of the Double and parsed back through Veltalix.String on every read.
    ''' </summary>
    Public Property AccountsBefore() As Double
        Get
            Return CType(MyStructure(gAccountsBeforeIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            ' Current-culture ToString here, whereas Execution uses invariant text for its SQL
            ' values.
            MyStructure(gAccountsBeforeIndex).Value = Value.ToString
        End Set
    End Property
    Private gCashIndex As Integer
    Public Property Cash() As Double
        Get
            Return CType(MyStructure(gCashIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gCashIndex).Value = Value.ToString
        End Set
    End Property
    Private gClientIDIndex As Integer
    Public Property ClientID() As Double
        Get
            Return CType(MyStructure(gClientIDIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gClientIDIndex).Value = Value.ToString
        End Set
    End Property
    Private gCodeIndex As Integer
    Public Property Code() As String
        Get
            Return MyStructure(gCodeIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gCodeIndex).Value = Value
        End Set
    End Property
    Private gDateIndex As Integer
    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword. The value is kept and returned as plain
    ''' text.
    ''' </summary>
    Public Property [Date]() As String
        Get
            Return MyStructure(gDateIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gDateIndex).Value = Value
        End Set
    End Property
    Private gIDIndex As Integer
    ''' <summary>
    ''' Read back as a Long, not a Double.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal Value As Long)
            MyStructure(gIDIndex).Value = Value.ToString
        End Set
    End Property
    Private gStatusIndex As Integer
    Public Property Status() As String
        Get
            Return MyStructure(gStatusIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gStatusIndex).Value = Value
        End Set
    End Property
    Private gTimeIndex As Integer
    ''' <summary>
    ''' Stored and returned as text, with no time parsing.
    ''' </summary>
    Public Property Time() As String
        Get
            Return MyStructure(gTimeIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gTimeIndex).Value = Value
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
    Private gTotalFinalIndex As Integer
    Public Property TotalFinal() As Double
        Get
            Return CType(MyStructure(gTotalFinalIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gTotalFinalIndex).Value = Value.ToString
        End Set
    End Property
    Private gUserNameIndex As Integer
    Public Property UserName() As String
        Get
            Return MyStructure(gUserNameIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gUserNameIndex).Value = Value
        End Set
    End Property
End Class
End Namespace
