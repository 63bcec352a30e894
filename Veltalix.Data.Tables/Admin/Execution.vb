' Stores and loads rows of the Admin table through the OleDB helper, opening one connection per
' call. Execution keeps a single current row in MyStructure, which Add and UpdateByID read and
' GetDataByID overwrites. It also keeps a list that GetDatas refills. The two FillData overloads
' map a reader row to a Structure: the two-argument one advances the reader itself and serves
' single-row lookups, while the one-argument one expects the caller's own Read loop. ExecutionExp
' adds a lookup by user name that fills the same inherited current row.
Imports System.Data.OleDb
Imports Veltalix.Data
Namespace Admin
Public Class Execution
    Inherits Veltalix.Data.Tables.Base
    ''' <summary>
    ''' Shared current row. Set its fields before Add or UpdateByID. GetDataByID and
    ''' GetDataByUserName replace its contents in place, so callers holding the Structure property
    ''' see the new values.
    ''' </summary>
    Dim MyStructure As [Structure] = New [Structure]()
    Dim MyStructureCollection As StructureCollection = New StructureCollection()
    ''' <summary>
    ''' Declared with Dim, so it is private to Execution, which is why ExecutionExp keeps its own
    ''' copy of the connection string.
    ''' </summary>
    Dim MyConnStr As String = ""
    Public Sub New(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub
#Region "Property"
    ReadOnly Property [Structure]() As [Structure]
        Get
            Return MyStructure
        End Get
    End Property
    ReadOnly Property StructureCollection() As StructureCollection
        Get
            Return MyStructureCollection
        End Get
    End Property
#End Region
#Region "Add"
    ''' <summary>
    ''' Inserts only GroupID, Password and UserName. ID is left to the database and is not read back
    ''' into MyStructure.
    ''' </summary>
    Public Sub Add()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewGroupID As Double = .GroupID
                Dim NewPassword As String = New ClassAccessValue(.Password).Value
                Dim NewUserName As String = New ClassAccessValue(.UserName).Value
                MyOleDB.NewCmd("INSERT INTO [Admin] " & _
                        "([GroupID],[Password],[UserName]) " & _
                        "VALUES " & _
                        "(" & NewGroupID & "," & NewPassword & "," & NewUserName & ")")
                MyOleDB.ExecuteNonQuery()
            End With
        End Using
    End Sub
#End Region
#Region "Fill Data"
    ''' <summary>
    ''' Clears first, then reads at most one row. A lookup with no match returns False with every
    ''' field at its cleared default, and any later rows in the reader are ignored.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim blnReturn As Boolean = False
        DataStructure.Clear()
        If DataReader.Read Then
            blnReturn = True
            DataStructure.GroupID = New Veltalix.String(DataReader.Item("GroupID").ToString).toDouble
            DataStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
            DataStructure.Password = DataReader.Item("Password").ToString
            DataStructure.UserName = DataReader.Item("UserName").ToString
        End If
        Return blnReturn
    End Function
    ''' <summary>
    ''' Doesn't call Read. GetDatas advances the reader, and this overload builds a fresh object per
    ''' row so list entries don't share state.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As [Structure]
        Dim MyStructure As New [Structure]()
        MyStructure.GroupID = New Veltalix.String(DataReader.Item("GroupID").ToString).toDouble
        MyStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
        MyStructure.Password = DataReader.Item("Password").ToString
        MyStructure.UserName = DataReader.Item("UserName").ToString
        Return MyStructure
    End Function
#End Region
#Region "GetData"
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim NewFunctionResult As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewID As Long = TheID
                MyOleDB.NewCmd("SELECT * FROM [Admin] where [ID]=" & NewID)
                MyOleDB.ExecuteReader()
                NewFunctionResult = FillData(MyOleDB.DataReader, MyStructure)
            End With
        End Using
        Return NewFunctionResult
    End Function
#End Region
#Region "GetDatas"
    Public Sub GetDatas()
        MyStructureCollection.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [Admin]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read()
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub
#End Region
#Region "Update By"
    ''' <summary>
    ''' Writes every column back to the row whose ID is in MyStructure. Load that row with
    ''' GetDataByID first, or any field not set is written with whatever MyStructure currently
    ''' holds.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewGroupID As Double = .GroupID
                Dim NewID As Long = .ID
                Dim NewPassword As String = New ClassAccessValue(.Password).Value
                Dim NewUserName As String = New ClassAccessValue(.UserName).Value
                MyOleDB.NewCmd("UPDATE [Admin] SET " & _
                        "[GroupID]=" & NewGroupID & "," & _
                        "[Password]=" & NewPassword & "," & _
                        "[UserName]=" & NewUserName & _
                        " where [ID]=" & NewID)
                MyOleDB.ExecuteNonQuery()
            End With
        End Using
    End Sub
#End Region
#Region "Delete By"
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New OleDB(MyConnStr)
            Dim NewID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [Admin] WHERE [ID]=" & NewID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
#End Region
End Class
Public Class ExecutionExp
    Inherits Execution
    Private gstrConn As String = ""
    Public Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        gstrConn = ConnStr
    End Sub
#Region "GetData"
    ''' <summary>
    ''' Clears Structure, then FillData copies the first row whose UserName equals the argument
    ''' exactly. The match result is discarded, so callers must check Structure's contents to tell a
    ''' miss from a hit.
    ''' </summary>
    Public Sub GetDataByUserName(ByVal UserName As String)
        [Structure].Clear()
        Using MyOleDB As New OleDB(gstrConn)
            Dim NewUserName As String = New ClassAccessValue(UserName).Value
            MyOleDB.NewCmd("SELECT * FROM [Admin] where [UserName]=" & NewUserName)
            MyOleDB.ExecuteReader()
            FillData(MyOleDB.DataReader, [Structure])
        End Using
    End Sub
#End Region
End Class
End Namespace
