' Reads and writes rows of the Accounts table for one connection string. Single-row work goes
' through the shared Structure: Add and UpdateByID take their values from it, and GetDataByID
' fills it. GetDatas fills StructureCollection with a new Structure for each row. Every method
' builds its SQL text by concatenation, passing strings through ClassAccessValue for quoting and
' writing numbers with invariant culture, and creates and disposes its own Veltalix.Data.OleDB in
' a Using block. The two FillData overloads differ in who advances the reader, so each caller must
' use the one that matches its loop.
Namespace Accounts
Public Class Execution : Inherits Veltalix.Data.Tables.Base

#Region "数据逻辑结构处理"

    ''' <summary>
    ''' Current row. Clear resets it before each GetDataByID, and UpdateByID uses its ID to pick the
    ''' row to change.
    ''' </summary>
    Private MyStructure As New [Structure]

    Public ReadOnly Property [Structure]() As [Structure]
        Get
            Return MyStructure
        End Get
    End Property

    ''' <summary>
    ''' Holds the rows loaded by GetDatas; it is cleared at the start of each load, so earlier
    ''' results are dropped.
    ''' </summary>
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
    ''' Private, so derived classes keep their own copy of the connection string.
    ''' </summary>
    Private MyConnStr As String = ""

#End Region

#Region "普通方法"

    ''' <summary>新增数据</summary>
    Public Sub Add()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim s_Category As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Category).Value
            Dim s_Date As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Date).Value
            ' Invariant culture keeps a dot as the decimal mark, so 1234.5 goes into the SQL
            ' unquoted as 1234.5 on any machine; a comma would split the VALUES list.
            Dim f_Income As String = MyStructure.Income.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim f_Outlay As String = MyStructure.Outlay.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim s_Receipt As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Receipt).Value
            Dim s_Remarks As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Remarks).Value
            Dim s_Summary As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Summary).Value
            Dim s_Time As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Time).Value
            ' ID is not among the inserted columns. Each string value arrives already wrapped in
            ' single quotes with inner quotes doubled, so O'Neil is inserted as 'O''Neil'.
            MyOleDB.NewCmd("INSERT INTO [Accounts] ([Category],[Date],[Income],[Outlay],[Receipt],[Remarks],[Summary],[Time]) VALUES (" & s_Category & "," & s_Date & "," & f_Income & "," & f_Outlay & "," & s_Receipt & "," & s_Remarks & "," & s_Summary & "," & s_Time & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>填充一行数据</summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        ' This overload calls Read itself and consumes the next row, so the caller must not call
        ' Read first. It returns False and leaves DataStructure cleared when no row is left.
        FillData = False
        DataStructure.Clear()
        If DataReader.Read Then
            FillData = True
            DataStructure.Category = DataReader.Item("Category").ToString
            DataStructure.Date = DataReader.Item("Date").ToString
            DataStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
            DataStructure.Income = New Veltalix.String(DataReader.Item("Income").ToString).toDouble
            DataStructure.Outlay = New Veltalix.String(DataReader.Item("Outlay").ToString).toDouble
            DataStructure.Receipt = DataReader.Item("Receipt").ToString
            DataStructure.Remarks = DataReader.Item("Remarks").ToString
            DataStructure.Summary = DataReader.Item("Summary").ToString
            DataStructure.Time = DataReader.Item("Time").ToString
        End If
    End Function

    ''' <summary>
    ''' This overload does not call Read. The caller must already have put the reader on a row, as
    ''' the GetDatas loop does. It returns a fresh Structure on each call, so collection entries are
    ''' never shared.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As [Structure]
        FillData = New [Structure]
        FillData.Category = DataReader.Item("Category").ToString
        FillData.Date = DataReader.Item("Date").ToString
        FillData.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
        FillData.Income = New Veltalix.String(DataReader.Item("Income").ToString).toDouble
        FillData.Outlay = New Veltalix.String(DataReader.Item("Outlay").ToString).toDouble
        FillData.Receipt = DataReader.Item("Receipt").ToString
        FillData.Remarks = DataReader.Item("Remarks").ToString
        FillData.Summary = DataReader.Item("Summary").ToString
        FillData.Time = DataReader.Item("Time").ToString
    End Function

    ''' <summary>根据ID取一行数据</summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        GetDataByID = False
        ' The structure is cleared here as well as inside FillData, so it is reset even if the
        ' query throws before FillData runs.
        MyStructure.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim l_ID As Long = TheID
            ' The Long is appended as plain digits, so it needs no quoting. FillData takes only
            ' the first matching row.
            MyOleDB.NewCmd("SELECT * FROM [Accounts] where [ID]=" & l_ID)
            MyOleDB.ExecuteReader()
            GetDataByID = Veltalix.Data.Tables.Accounts.Execution.FillData(MyOleDB.DataReader, MyStructure)
        End Using
    End Function

    ''' <summary>取所有数据</summary>
    Public Sub GetDatas()
        MyStructureCollection.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [Accounts]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                ' The overload without a structure argument is used because Read has just moved
                ' the reader onto this row.
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub

    ''' <summary>更新数据</summary>
    Public Sub UpdateByID()
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim s_Category As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Category).Value
            Dim s_Date As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Date).Value
            ' The row to update is chosen by the structure's ID, so the structure must hold a
            ' loaded or assigned ID first. After Clear the ID is 0.
            Dim l_ID As Long = MyStructure.ID
            Dim f_Income As String = MyStructure.Income.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim f_Outlay As String = MyStructure.Outlay.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim s_Receipt As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Receipt).Value
            Dim s_Remarks As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Remarks).Value
            Dim s_Summary As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Summary).Value
            Dim s_Time As String = New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Time).Value
            ' All eight data columns are overwritten, including any the caller did not change.
            MyOleDB.NewCmd("UPDATE [Accounts] SET [Category]=" & s_Category & ",[Date]=" & s_Date & ",[Income]=" & f_Income & ",[Outlay]=" & f_Outlay & ",[Receipt]=" & s_Receipt & ",[Remarks]=" & s_Remarks & ",[Summary]=" & s_Summary & ",[Time]=" & s_Time & " where [ID]=" & l_ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>删除数据</summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New Veltalix.Data.OleDB(MyConnStr)
            Dim l_ID As Long = TheID
            ' The delete is by ID only; the in-memory Structure and collection are left as they
            ' are.
            MyOleDB.NewCmd("DELETE FROM [Accounts] WHERE [ID]=" & l_ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

#End Region

End Class
End Namespace
