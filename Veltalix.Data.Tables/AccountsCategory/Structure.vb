' Holds one AccountsCategory row as named text values. Clear creates or resets Code, ID, Initials
' and Name and caches their positions, and the typed properties use those positions. The default
' indexer reaches the same values by name.
Namespace AccountsCategory
Public Class [Structure]

#Region "数据逻辑结构"

    Private MyStructure As New ClassStructureCollection

#End Region

#Region "实例化过程"

    Public Sub New()
        ' Must run first, because the typed properties rely on the indexes that Clear sets.
        Clear()
    End Sub

#End Region

#Region "普通方法"

    ''' <summary>
    ''' On a new object the positions are Code 0, ID 1, Initials 2 and Name 3. Later calls keep
    ''' those positions and reset only the values.
    ''' </summary>
    Public Sub Clear()
        MyStructure("Code").Value = ""
        gCodeIndex = MyStructure.GetIndex("Code")

        MyStructure("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")

        MyStructure("Initials").Value = ""
        gInitialsIndex = MyStructure.GetIndex("Initials")

        MyStructure("Name").Value = ""
        gNameIndex = MyStructure.GetIndex("Name")
    End Sub

#End Region

#Region "属性"

    ''' <summary>
    ''' Lookup ignores case. An unknown name adds a new empty entry instead of failing.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(Name).Value = Value
        End Set
    End Property


    Private gCodeIndex As Integer
    Public Property [Code]() As String
        Get
            Return MyStructure(gCodeIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gCodeIndex).Value = Value
        End Set
    End Property

    Private gIDIndex As Integer
    Public Property [ID]() As Long
        Get
            ' ID is kept as text and converted to Long on every read.
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal Value As Long)
            MyStructure(gIDIndex).Value = Value.ToString
        End Set
    End Property

    Private gInitialsIndex As Integer
    Public Property [Initials]() As String
        Get
            Return MyStructure(gInitialsIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gInitialsIndex).Value = Value
        End Set
    End Property

    Private gNameIndex As Integer
    Public Property [Name]() As String
        Get
            Return MyStructure(gNameIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gNameIndex).Value = Value
        End Set
    End Property

#End Region

End Class
End Namespace
