' Reads and writes rows of the AccountsCategory table, with Code, Initials and Name written as
' quoted text and ID used as the key. Add and UpdateByID take their values from the shared
' Structure, and GetDataByID fills it from the first matching row. GetDatas fills
' StructureCollection with a new Structure for each row. Each method creates and disposes its own
' Veltalix.Data.OleDB, and the two FillData overloads differ in whether they call Read themselves.
Namespace AccountsCategory
Public Class Execution : Inherits Veltalix.Data.Tables.Base

#Region "数据逻辑结构处理"

    Private MyStructure As New [Structure]

    Public ReadOnly Property [Structure]() As [Structure]
        Get
            Return MyStructure
        End Get
    End Property

    Private MyStructureCollection As New StructureCollection

    Public ReadOnly Property StructureCollection() As StructureCollection
        Get
            Return MyStructureCollection
        End Get
    End Property

#End Region

#Region "实例化过程"

    Public Sub New(ByVal ConnStr As String)
        MyBase.New()
        MyConnStr = ConnStr
    End Sub

#End Region

#Region "事件方法"

    ''' <summary>
    ''' Private, so ExecutionExp stores its own copy.
    ''' </summary>
    Private MyConnStr As String = ""

#End Region

#Region "普通方法"

    ''' <summary>新增数据</summary>
    Public Sub Add()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim s_Code As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Code).Value
            Dim s_Initials As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials).Value
            Dim s_Name As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name).Value
            ' ID is not inserted. Each value arrives wrapped in single quotes with inner quotes
            ' doubled.
            MyOleDB.NewCmd("INSERT INTO [AccountsCategory] ([Code],[Initials],[Name]) VALUES (" & s_Code & "," & s_Initials & "," & s_Name & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>填充一行数据</summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        ' This overload advances the reader itself. A False result with a cleared structure means
        ' no row was left.
        FillData = False
        DataStructure.Clear()
        If DataReader.Read Then
            FillData = True
            DataStructure.Code = DataReader.Item("Code").ToString
            DataStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
            DataStructure.Initials = DataReader.Item("Initials").ToString
            DataStructure.Name = DataReader.Item("Name").ToString
        End If
    End Function

    ''' <summary>
    ''' This overload expects the reader to be on a row already, as in the GetDatas loop, and
    ''' returns a new Structure on each call.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As [Structure]
        FillData = New [Structure]
        FillData.Code = DataReader.Item("Code").ToString
        FillData.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
        FillData.Initials = DataReader.Item("Initials").ToString
        FillData.Name = DataReader.Item("Name").ToString
    End Function

    ''' <summary>根据ID取一行数据</summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        GetDataByID = False
        MyStructure.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim l_ID As Long = TheID
            ' The Long is appended as digits, so it needs no quoting.
            MyOleDB.NewCmd("SELECT * FROM [AccountsCategory] where [ID]=" & l_ID)
            MyOleDB.ExecuteReader()
            ' Only the first row is read, even if several rows share the ID.
            GetDataByID = Execution.FillData(MyOleDB.DataReader, MyStructure)
        End Using
    End Function

    ''' <summary>取所有数据</summary>
    Public Sub GetDatas()
        MyStructureCollection.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [AccountsCategory]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub

    ''' <summary>更新数据</summary>
    Public Sub UpdateByID()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim s_Code As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Code).Value
            ' The WHERE clause uses this ID, so the structure must have been loaded or given an ID
            ' first. After Clear the ID is 0.
            Dim l_ID As Long = MyStructure.ID
            Dim s_Initials As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials).Value
            Dim s_Name As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name).Value
            ' Code, Initials and Name are all overwritten.
            MyOleDB.NewCmd("UPDATE [AccountsCategory] SET [Code]=" & s_Code & ",[Initials]=" & s_Initials & ",[Name]=" & s_Name & " where [ID]=" & l_ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>删除数据</summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim l_ID As Long = TheID
            ' The in-memory Structure and collection are not touched.
            MyOleDB.NewCmd("DELETE FROM [AccountsCategory] WHERE [ID]=" & l_ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

#End Region

End Class
End Namespace
