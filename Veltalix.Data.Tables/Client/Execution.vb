' Reads and writes the Client table, opening one connection per call. Like the other table
' classes, Execution holds a current row and a result list. Text fields pass through
' ClassAccessValue, and Payables goes through invariant formatting, before being spliced into SQL.
' ExecutionExp adds name-ordered listing, a substring search across several columns, an exact
' lookup by Name, and a recomputation that sets a client's Payables from the totals of its
' ClientAccounts rows. ExecutionExp reaches the inherited Structure and StructureCollection
' properties because the backing fields are private.
Imports System.Data.OleDb
Imports Veltalix.Data
Namespace Client
Public Class Execution
    Inherits Veltalix.Data.Tables.Base
    ''' <summary>
    ''' Current row shared by Add, GetDataByID and UpdateByID. Both the Structure property and
    ''' ExecutionExp work on this same instance.
    ''' </summary>
    Dim MyStructure As [Structure] = New [Structure]()
    Dim MyStructureCollection As StructureCollection = New StructureCollection()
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
    Public Sub Add()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewAddress As String = New ClassAccessValue(.Address).Value
                Dim NewCode As String = New ClassAccessValue(.Code).Value
                Dim NewCompany As String = New ClassAccessValue(.Company).Value
                Dim NewEMail As String = New ClassAccessValue(.EMail).Value
                Dim NewFix As String = New ClassAccessValue(.Fix).Value
                Dim NewName As String = New ClassAccessValue(.Name).Value
                ' Invariant culture keeps a dot as the decimal point, so 1234.5 goes into the SQL
                ' as 1234.5 on every machine, never as 1234,5 under a comma-decimal locale.
                Dim NewPayables As String = .Payables.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewQQ As String = New ClassAccessValue(.QQ).Value
                Dim NewRemarks As String = New ClassAccessValue(.Remarks).Value
                Dim NewTel As String = New ClassAccessValue(.Tel).Value
                ' ID is omitted so the database assigns it. The new ID isn't read back, so
                ' MyStructure.ID keeps its old value after Add.
                MyOleDB.NewCmd("INSERT INTO [Client] " & _
                        "([Address],[Code],[Company],[EMail],[Fix],[Name],[Payables],[QQ],[Remarks],[Tel]) " & _
                        "VALUES " & _
                        "(" & NewAddress & "," & NewCode & "," & NewCompany & "," & NewEMail & "," & NewFix & "," & NewName & "," & NewPayables & "," & NewQQ & "," & NewRemarks & "," & NewTel & ")")
                MyOleDB.ExecuteNonQuery()
            End With
        End Using
    End Sub
#End Region
#Region "Fill Data"
    ''' <summary>
    ''' Used for single-row lookups. It clears the target, calls Read once and fills from that row
    ''' only; with no row it returns False and the target stays cleared.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim blnReturn As Boolean = False
        DataStructure.Clear()
        If DataReader.Read Then
            blnReturn = True
            DataStructure.Address = DataReader.Item("Address").ToString
            DataStructure.Code = DataReader.Item("Code").ToString
            DataStructure.Company = DataReader.Item("Company").ToString
            DataStructure.EMail = DataReader.Item("EMail").ToString
            DataStructure.Fix = DataReader.Item("Fix").ToString
            DataStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
            DataStructure.Name = DataReader.Item("Name").ToString
            DataStructure.Payables = New Veltalix.String(DataReader.Item("Payables").ToString).toDouble
            DataStructure.QQ = DataReader.Item("QQ").ToString
            DataStructure.Remarks = DataReader.Item("Remarks").ToString
            DataStructure.Tel = DataReader.Item("Tel").ToString
        End If
        Return blnReturn
    End Function
    ''' <summary>
    ''' Used inside Read loops, where the caller has already advanced the reader. Each call returns
    ''' a new Structure, so list entries are independent.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As [Structure]
        Dim MyStructure As New [Structure]()
        MyStructure.Address = DataReader.Item("Address").ToString
        MyStructure.Code = DataReader.Item("Code").ToString
        MyStructure.Company = DataReader.Item("Company").ToString
        MyStructure.EMail = DataReader.Item("EMail").ToString
        MyStructure.Fix = DataReader.Item("Fix").ToString
        MyStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
        MyStructure.Name = DataReader.Item("Name").ToString
        MyStructure.Payables = New Veltalix.String(DataReader.Item("Payables").ToString).toDouble
        MyStructure.QQ = DataReader.Item("QQ").ToString
        MyStructure.Remarks = DataReader.Item("Remarks").ToString
        MyStructure.Tel = DataReader.Item("Tel").ToString
        Return MyStructure
    End Function
#End Region
#Region "GetData"
    ''' <summary>
    ''' Cleared before the query, so after a miss the current row holds defaults instead of whatever
    ''' was loaded before.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim NewFunctionResult As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewID As Long = TheID
                MyOleDB.NewCmd("SELECT * FROM [Client] where [ID]=" & NewID)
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
            MyOleDB.NewCmd("SELECT * FROM [Client]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read()
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub
#End Region
#Region "Update By"
    ''' <summary>
    ''' Every column is rewritten for the row matching MyStructure.ID. Payables here is whatever the
    ''' caller set, and PayablesRecalculatedByID can later replace it with a value computed from
    ''' ClientAccounts.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewAddress As String = New ClassAccessValue(.Address).Value
                Dim NewCode As String = New ClassAccessValue(.Code).Value
                Dim NewCompany As String = New ClassAccessValue(.Company).Value
                Dim NewEMail As String = New ClassAccessValue(.EMail).Value
                Dim NewFix As String = New ClassAccessValue(.Fix).Value
                Dim NewID As Long = .ID
                Dim NewName As String = New ClassAccessValue(.Name).Value
                Dim NewPayables As String = .Payables.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewQQ As String = New ClassAccessValue(.QQ).Value
                Dim NewRemarks As String = New ClassAccessValue(.Remarks).Value
                Dim NewTel As String = New ClassAccessValue(.Tel).Value
                MyOleDB.NewCmd("UPDATE [Client] SET " & _
                        "[Address]=" & NewAddress & "," & _
                        "[Code]=" & NewCode & "," & _
                        "[Company]=" & NewCompany & "," & _
                        "[EMail]=" & NewEMail & "," & _
                        "[Fix]=" & NewFix & "," & _
                        "[Name]=" & NewName & "," & _
                        "[Payables]=" & NewPayables & "," & _
                        "[QQ]=" & NewQQ & "," & _
                        "[Remarks]=" & NewRemarks & "," & _
                        "[Tel]=" & NewTel & _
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
            MyOleDB.NewCmd("DELETE FROM [Client] WHERE [ID]=" & NewID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
#End Region
End Class
Public Class ExecutionExp
    Inherits Execution
    ''' <summary>
    ''' Copy of the connection string, needed because the base class keeps its own field private.
    ''' </summary>
    Private gstrConn As String = ""
    Public Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        gstrConn = ConnStr
    End Sub
#Region "GetData"
    ''' <summary>
    ''' KeyValue is wrapped in quotes and % wildcards here. A key of 88 therefore matches any row
    ''' whose Name, Code, Company, EMail, Fix, QQ or Tel contains 88, and results come back ordered
    ''' by Name.
    ''' </summary>
    Public Sub GetDatasByKey(ByVal Key As String)
        StructureCollection.Clear()
        ' Built without a connection string; setConn then supplies the one the other constructor
        ' overload would take.
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            Dim NewKey = ("'%" & New ClassAccessValue(Key).KeyValue & "%'")
            MyOleDB.NewCmd("select * from [Client] where ([Name] like " & NewKey & " or [Code] like " & NewKey & " or [Company] like " & NewKey & " or [EMail] like " & NewKey & " or [Fix] like " & NewKey & " or [QQ] like " & NewKey & " or [Tel] like " & NewKey & ") order by [Name]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                StructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub
    ''' <summary>
    ''' Base GetDatas isn't Overridable, so this method shadows it. A call through an
    ''' Execution-typed reference still runs the unordered base query.
    ''' </summary>
    Public Sub GetDatas()
        StructureCollection.Clear()
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            MyOleDB.NewCmd("select * from [Client] order by [Name]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                StructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub
    ''' <summary>
    ''' Exact match on Name. If several clients share a name, only the first row the reader returns
    ''' is loaded; True means at least one row matched.
    ''' </summary>
    Public Function GetDataByName(ByVal Name As String) As Boolean
        Dim blnFunctionResult As Boolean = False
        [Structure].Clear()
        Using MyOleDB As New OleDB()
            MyOleDB.setConn(gstrConn)
            Dim NewName = New ClassAccessValue(Name).Value
            MyOleDB.NewCmd("SELECT * FROM [Client] where [Name]=" & NewName)
            MyOleDB.ExecuteReader()
            blnFunctionResult = FillData(MyOleDB.DataReader, [Structure])
        End Using

        Return blnFunctionResult
    End Function
#End Region
#Region "Delete"
    ''' <summary>
    ''' Sets Client.Payables to the sum of Payables minus the sum of Paid over that client's
    ''' ClientAccounts rows. For example, entries of 500 and 300 with 200 paid give 600. The read
    ''' uses its own connection, which is closed before the update opens another.
    ''' </summary>
    Public Sub PayablesRecalculatedByID(ByVal TheID As Long)

        Dim NewValue As Double = 0

        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            MyOleDB.NewCmd("Select sum([Payables]) as AllIn,sum([Paid]) as AllOut from [ClientAccounts] where ClientID=" & TheID)
            MyOleDB.ExecuteReader()
            ' If no row comes back, NewValue stays 0 and the client's Payables is written as 0.
            If MyOleDB.DataReader.Read Then
                NewValue = (Veltalix.String.Source(MyOleDB.DataReader.Item("AllIn").ToString).toDouble - Veltalix.String.Source(MyOleDB.DataReader.Item("AllOut").ToString).toDouble)
            End If

        End Using
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            ' Invariant formatting writes a value like 600.5 with a dot, whatever the machine's
            ' locale.
            MyOleDB.NewCmd("Update  [Client] set Payables=" & NewValue.ToString(Globalization.CultureInfo.InvariantCulture) & " where ID=" & TheID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
#End Region
End Class
End Namespace
