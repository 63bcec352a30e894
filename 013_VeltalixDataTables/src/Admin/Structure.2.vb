Namespace Admin
#Region "Structure"
Public Class [Structure]
    Dim MyStructure As ClassStructureCollection = New ClassStructureCollection
    Public Sub New()
        Clear()
    End Sub
    Private gGroupIDIndex As Integer
    Private gIDIndex As Integer
    Private gPasswordIndex As Integer
    Private gUserNameIndex As Integer
    Public Sub Clear()
        Me.MyStructure("GroupID").Value = 0
        Me.gGroupIDIndex = Me.MyStructure.GetIndex("GroupID")
        Me.MyStructure("ID").Value = 0
        Me.gIDIndex = Me.MyStructure.GetIndex("ID")
        Me.MyStructure("Password").Value = ""
        Me.gPasswordIndex = Me.MyStructure.GetIndex("Password")
        Me.MyStructure("UserName").Value = ""
        Me.gUserNameIndex = Me.MyStructure.GetIndex("UserName")
    End Sub

    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure(Name).Value = value
        End Set
    End Property

    Public Property GroupID() As Double
        Get
            Return MyStructure(gGroupIDIndex).Value
        End Get
        Set(ByVal value As Double)
            MyStructure(gGroupIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property ID() As Long
        Get
            Return MyStructure(gIDIndex).Value
        End Get
        Set(ByVal value As Long)
            MyStructure(gIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property Password() As String
        Get
            Return MyStructure(gPasswordIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure(gPasswordIndex).Value = value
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
Public Class StructureCollection
    Inherits Collections.ObjectModel.Collection(Of [Structure])
End Class
End Namespace
