' Holds one Admin row (GroupID, ID, Password, UserName) as named text values. Clear creates or
' resets the four fields and caches their positions. The typed properties use those positions,
' converting GroupID and ID between text and numbers.
Namespace Admin
Public Class [Structure]

#Region "数据逻辑结构"

    Private MyStructure As New ClassStructureCollection

#End Region

#Region "实例化过程"

    Public Sub New()
        ' The cached indexes exist only after Clear has run.
        Clear()
    End Sub

#End Region

#Region "普通方法"

    ''' <summary>
    ''' On a new object the positions are GroupID 0, ID 1, Password 2 and UserName 3. Later calls
    ''' keep these positions and reset only the values.
    ''' </summary>
    Public Sub Clear()
        MyStructure("GroupID").Value = 0
        gGroupIDIndex = MyStructure.GetIndex("GroupID")

        MyStructure("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")

        MyStructure("Password").Value = ""
        gPasswordIndex = MyStructure.GetIndex("Password")

        MyStructure("UserName").Value = ""
        gUserNameIndex = MyStructure.GetIndex("UserName")
    End Sub

#End Region

#Region "属性"

    ''' <summary>
    ''' Lookup ignores case. An unknown name adds a new empty entry.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure(Name).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(Name).Value = Value
        End Set
    End Property


    Private gGroupIDIndex As Integer
    ''' <summary>
    ''' Exposed as Double and reset to 0 like ID; values are stored as their ToString text.
    ''' </summary>
    Public Property [GroupID]() As Double
        Get
            Return CType(MyStructure(gGroupIDIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal Value As Double)
            MyStructure(gGroupIDIndex).Value = Value.ToString
        End Set
    End Property

    Private gIDIndex As Integer
    Public Property [ID]() As Long
        Get
            ' Converted from the stored text on each read.
            Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal Value As Long)
            MyStructure(gIDIndex).Value = Value.ToString
        End Set
    End Property

    Private gPasswordIndex As Integer
    Public Property [Password]() As String
        Get
            Return MyStructure(gPasswordIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gPasswordIndex).Value = Value
        End Set
    End Property

    Private gUserNameIndex As Integer
    Public Property [UserName]() As String
        Get
            Return MyStructure(gUserNameIndex).Value
        End Get
        Set(ByVal Value As String)
            MyStructure(gUserNameIndex).Value = Value
        End Set
    End Property

#End Region

End Class
End Namespace
