' Holds one client account entry, with fields such as ClientID, Paid, Payables, Date and Time kept
' as named text inside a ClassStructureCollection, plus a collection type for lists of entries.
' Clear, called from the constructor, seeds each field and caches its position through GetIndex.
' The typed properties use those positions, while the default indexer looks fields up by name.
' ClientID, ID, Paid and Payables are numeric to callers but converted to and from text on every
' access.
Namespace ClientAccounts
#Region "Structure"
Public Class [Structure]
    ''' <summary>
    ''' Backing store for every field of the entry, shared by the typed properties and the name
    ''' indexer.
    ''' </summary>
    Dim MyStructure As ClassStructureCollection = New ClassStructureCollection
    Public Sub New()
        ' Needed before the typed properties work, since the index fields otherwise stay at 0 and
        ' all point at one entry.
        Clear()
    End Sub
    ''' <summary>
    ''' Positions of each field in MyStructure, set only by Clear.
    ''' </summary>
    Private gClientIDIndex As Integer
    Private gDateIndex As Integer
    Private gIDIndex As Integer
    Private gPaidIndex As Integer
    Private gPayablesIndex As Integer
    Private gReceiptIndex As Integer
    Private gRemarksIndex As Integer
    Private gSummaryIndex As Integer
    Private gTimeIndex As Integer
    Private gUserNameIndex As Integer
    ''' <summary>
    ''' Resets all ten fields and refreshes their cached positions. ClientID, ID, Paid and Payables
    ''' start at 0, and the other fields start as empty strings.
    ''' </summary>
    Public Sub Clear()
        Me.MyStructure("ClientID").Value = 0
        Me.gClientIDIndex = Me.MyStructure.GetIndex("ClientID")
        Me.MyStructure("Date").Value = ""
        Me.gDateIndex = Me.MyStructure.GetIndex("Date")
        Me.MyStructure("ID").Value = 0
        Me.gIDIndex = Me.MyStructure.GetIndex("ID")
        Me.MyStructure("Paid").Value = 0
        Me.gPaidIndex = Me.MyStructure.GetIndex("Paid")
        Me.MyStructure("Payables").Value = 0
        Me.gPayablesIndex = Me.MyStructure.GetIndex("Payables")
        Me.MyStructure("Receipt").Value = ""
        Me.gReceiptIndex = Me.MyStructure.GetIndex("Receipt")
        Me.MyStructure("Remarks").Value = ""
        Me.gRemarksIndex = Me.MyStructure.GetIndex("Remarks")
        Me.MyStructure("Summary").Value = ""
        Me.gSummaryIndex = Me.MyStructure.GetIndex("Summary")
        Me.MyStructure("Time").Value = ""
        Me.gTimeIndex = Me.MyStructure.GetIndex("Time")
        Me.MyStructure("UserName").Value = ""
        Me.gUserNameIndex = Me.MyStructure.GetIndex("UserName")
    End Sub

    ''' <summary>
    ''' Name-based access for code that picks a field at run time. It performs a lookup by name on
    ''' each call.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure(Name).Value = value
        End Set
    End Property

    Public Property ClientID() As Long
        Get
            ' Reads the text through Veltalix.String.toLong, and the setter writes value.ToString,
            ' so ClientID = 7 is stored as "7".
            Return CType(MyStructure(gClientIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure(gClientIDIndex).Value = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Brackets are required because Date is a Visual Basic keyword. The value is plain text with
    ''' no format check.
    ''' </summary>
    Public Property [Date]() As String
        Get
            Return MyStructure(gDateIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gDateIndex).Value = value
        End Set
    End Property

    Public Property ID() As Long
        Get
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure(gIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property Paid() As Double
        Get
            Return CType(MyStructure(gPaidIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure(gPaidIndex).Value = value.ToString
        End Set
    End Property

    Public Property Payables() As Double
        Get
            Return CType(MyStructure(gPayablesIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure(gPayablesIndex).Value = value.ToString
        End Set
    End Property

    Public Property Receipt() As String
        Get
            Return MyStructure(gReceiptIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gReceiptIndex).Value = value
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

    Public Property Summary() As String
        Get
            Return MyStructure(gSummaryIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gSummaryIndex).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, not a DateTime, so any text is accepted unchanged.
    ''' </summary>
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

End Class
#End Region
''' <summary>
''' List of account entries with only the base Collection(Of T) behaviour.
''' </summary>
Public Class StructureCollection
    Inherits Collections.ObjectModel.Collection(Of [Structure])
End Class
End Namespace
