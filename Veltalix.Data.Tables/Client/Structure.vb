' Holds one client record as named text fields inside a ClassStructureCollection, and adds a plain
' collection type for lists of such records. The constructor calls Clear, which gives every field
' a default value and caches each field's position through GetIndex. The typed properties then
' reach fields by those cached positions, while the default Properties indexer reaches them by
' name. ID and Payables are numeric to callers but stored as text and converted on each access.
Namespace Client
#Region "Structure"
Public Class [Structure]
    ''' <summary>
    ''' Single backing store shared by the typed properties and the name indexer, so a write through
    ''' one is seen by the other.
    ''' </summary>
    Dim MyStructure As ClassStructureCollection = New ClassStructureCollection
    Public Sub New()
        ' Must run before any typed property is used: until Clear fills them, the index fields
        ' hold the Integer default 0 and would all address the entry at position 0.
        Clear()
    End Sub
    ''' <summary>
    ''' Cached positions within MyStructure, assigned only in Clear.
    ''' </summary>
    Private gAddressIndex As Integer
    Private gCodeIndex As Integer
    Private gCompanyIndex As Integer
    Private gEMailIndex As Integer
    Private gFixIndex As Integer
    Private gIDIndex As Integer
    Private gNameIndex As Integer
    Private gPayablesIndex As Integer
    Private gQQIndex As Integer
    Private gRemarksIndex As Integer
    Private gTelIndex As Integer
    ''' <summary>
    ''' Resets all eleven fields and refreshes their cached positions. Each value is set before
    ''' GetIndex is asked for that name. ID and Payables start at 0, and the rest start as empty
    ''' strings.
    ''' </summary>
    Public Sub Clear()
        Me.MyStructure("Address").Value = ""
        Me.gAddressIndex = Me.MyStructure.GetIndex("Address")
        Me.MyStructure("Code").Value = ""
        Me.gCodeIndex = Me.MyStructure.GetIndex("Code")
        Me.MyStructure("Company").Value = ""
        Me.gCompanyIndex = Me.MyStructure.GetIndex("Company")
        Me.MyStructure("EMail").Value = ""
        Me.gEMailIndex = Me.MyStructure.GetIndex("EMail")
        Me.MyStructure("Fix").Value = ""
        Me.gFixIndex = Me.MyStructure.GetIndex("Fix")
        Me.MyStructure("ID").Value = 0
        Me.gIDIndex = Me.MyStructure.GetIndex("ID")
        Me.MyStructure("Name").Value = ""
        Me.gNameIndex = Me.MyStructure.GetIndex("Name")
        Me.MyStructure("Payables").Value = 0
        Me.gPayablesIndex = Me.MyStructure.GetIndex("Payables")
        Me.MyStructure("QQ").Value = ""
        Me.gQQIndex = Me.MyStructure.GetIndex("QQ")
        Me.MyStructure("Remarks").Value = ""
        Me.gRemarksIndex = Me.MyStructure.GetIndex("Remarks")
        Me.MyStructure("Tel").Value = ""
        Me.gTelIndex = Me.MyStructure.GetIndex("Tel")
    End Sub

    ''' <summary>
    ''' Default indexer, so a record can be read as rec("Tel"). It looks the field up by name on
    ''' every call instead of using a cached position.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure(Name).Value = value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return MyStructure(gAddressIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gAddressIndex).Value = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return MyStructure(gCodeIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gCodeIndex).Value = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return MyStructure(gCompanyIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gCompanyIndex).Value = value
        End Set
    End Property

    Public Property EMail() As String
        Get
            Return MyStructure(gEMailIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gEMailIndex).Value = value
        End Set
    End Property

    Public Property Fix() As String
        Get
            Return MyStructure(gFixIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gFixIndex).Value = value
        End Set
    End Property

    Public Property ID() As Long
        Get
            ' Converts the stored text through Veltalix.String.toLong. The setter stores
            ' value.ToString, so ID = 42 is held as "42".
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure(gIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property Name() As String
        Get
            Return MyStructure(gNameIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gNameIndex).Value = value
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

    Public Property QQ() As String
        Get
            Return MyStructure(gQQIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gQQIndex).Value = value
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

    Public Property Tel() As String
        Get
            Return MyStructure(gTelIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gTelIndex).Value = value
        End Set
    End Property

End Class
#End Region
''' <summary>
''' List of client records with the standard Collection(Of T) behaviour and nothing added.
''' </summary>
Public Class StructureCollection
    Inherits Collections.ObjectModel.Collection(Of [Structure])
End Class
End Namespace
