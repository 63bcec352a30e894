' Reads and writes the ClientAccounts table, whose rows point to a client through ClientID and
' carry the Payables and Paid amounts that Client.ExecutionExp.PayablesRecalculatedByID sums.
' Execution keeps one current row and a list that GetDatas replaces in full. Callers fill the
' current row before Add or UpdateByID, and GetDataByID overwrites it. Every method opens and
' disposes its own OleDB inside Using, so no connection outlives a call. Adding, changing or
' deleting rows here does not touch Client.Payables; that recalculation has to be called
' separately.
Imports System.Data.OleDb
Imports Veltalix.Data
Namespace ClientAccounts
Public Class Execution
    Inherits Veltalix.Data.Tables.Base
    ''' <summary>
    ''' Shared current row. Its ID picks the target of UpdateByID, while Add ignores it.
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
                ' ClientID is a Long and goes into the SQL unquoted, as does the ID in every WHERE
                ' clause of this class.
                Dim NewClientID As Long = .ClientID
                Dim NewDate As String = New ClassAccessValue(.Date).Value
                ' Invariant culture keeps amounts such as 99.9 in dot-decimal form, whatever the
                ' machine's locale.
                Dim NewPaid As String = .Paid.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewPayables As String = .Payables.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewReceipt As String = New ClassAccessValue(.Receipt).Value
                Dim NewRemarks As String = New ClassAccessValue(.Remarks).Value
                Dim NewSummary As String = New ClassAccessValue(.Summary).Value
                Dim NewTime As String = New ClassAccessValue(.Time).Value
                Dim NewUserName As String = New ClassAccessValue(.UserName).Value
                ' ID is left out of the column list, so the database assigns it and MyStructure.ID
                ' is not updated.
                MyOleDB.NewCmd("INSERT INTO [ClientAccounts] " & _
                        "([ClientID],[Date],[Paid],[Payables],[Receipt],[Remarks],[Summary],[Time],[UserName]) " & _
                        "VALUES " & _
                        "(" & NewClientID & "," & NewDate & "," & NewPaid & "," & NewPayables & "," & NewReceipt & "," & NewRemarks & "," & NewSummary & "," & NewTime & "," & NewUserName & ")")
                MyOleDB.ExecuteNonQuery()
            End With
        End Using
    End Sub
#End Region
#Region "Fill Data"
    ''' <summary>
    ''' Calls Read once itself. It clears the target and fills it only if a row exists, otherwise
    ''' returning False; rows after the first are never read.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim blnReturn As Boolean = False
        DataStructure.Clear()
        If DataReader.Read Then
            blnReturn = True
            DataStructure.ClientID = New Veltalix.String(DataReader.Item("ClientID").ToString).toLong
            DataStructure.Date = DataReader.Item("Date").ToString
            DataStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
            DataStructure.Paid = New Veltalix.String(DataReader.Item("Paid").ToString).toDouble
            DataStructure.Payables = New Veltalix.String(DataReader.Item("Payables").ToString).toDouble
            DataStructure.Receipt = DataReader.Item("Receipt").ToString
            DataStructure.Remarks = DataReader.Item("Remarks").ToString
            DataStructure.Summary = DataReader.Item("Summary").ToString
            DataStructure.Time = DataReader.Item("Time").ToString
            DataStructure.UserName = DataReader.Item("UserName").ToString
        End If
        Return blnReturn
    End Function
    ''' <summary>
    ''' Expects a reader already positioned on a row, as inside the GetDatas loop, and returns a new
    ''' object per call.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As [Structure]
        Dim MyStructure As New [Structure]()
        MyStructure.ClientID = New Veltalix.String(DataReader.Item("ClientID").ToString).toLong
        MyStructure.Date = DataReader.Item("Date").ToString
        MyStructure.ID = New Veltalix.String(DataReader.Item("ID").ToString).toLong
        MyStructure.Paid = New Veltalix.String(DataReader.Item("Paid").ToString).toDouble
        MyStructure.Payables = New Veltalix.String(DataReader.Item("Payables").ToString).toDouble
        MyStructure.Receipt = DataReader.Item("Receipt").ToString
        MyStructure.Remarks = DataReader.Item("Remarks").ToString
        MyStructure.Summary = DataReader.Item("Summary").ToString
        MyStructure.Time = DataReader.Item("Time").ToString
        MyStructure.UserName = DataReader.Item("UserName").ToString
        Return MyStructure
    End Function
#End Region
#Region "GetData"
    ''' <summary>
    ''' MyStructure is cleared first, so a missing ID leaves defaults in it instead of the
    ''' previously loaded entry.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim NewFunctionResult As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewID As Long = TheID
                MyOleDB.NewCmd("SELECT * FROM [ClientAccounts] where [ID]=" & NewID)
                MyOleDB.ExecuteReader()
                NewFunctionResult = FillData(MyOleDB.DataReader, MyStructure)
            End With
        End Using
        Return NewFunctionResult
    End Function
#End Region
#Region "GetDatas"
    ''' <summary>
    ''' Clears the list first, then appends one new Structure per row. Rows arrive in whatever order
    ''' the database returns, since there is no ORDER BY.
    ''' </summary>
    Public Sub GetDatas()
        MyStructureCollection.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [ClientAccounts]")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read()
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub
#End Region
#Region "Update By"
    ''' <summary>
    ''' All columns, including ClientID, are overwritten for the row with MyStructure.ID. Changing
    ''' ClientID here moves the entry to another client, and neither client's Payables is
    ''' recalculated by this call.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New OleDB(MyConnStr)
            With MyStructure
                Dim NewClientID As Long = .ClientID
                Dim NewDate As String = New ClassAccessValue(.Date).Value
                Dim NewID As Long = .ID
                Dim NewPaid As String = .Paid.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewPayables As String = .Payables.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim NewReceipt As String = New ClassAccessValue(.Receipt).Value
                Dim NewRemarks As String = New ClassAccessValue(.Remarks).Value
                Dim NewSummary As String = New ClassAccessValue(.Summary).Value
                Dim NewTime As String = New ClassAccessValue(.Time).Value
                Dim NewUserName As String = New ClassAccessValue(.UserName).Value
                MyOleDB.NewCmd("UPDATE [ClientAccounts] SET " & _
                        "[ClientID]=" & NewClientID & "," & _
                        "[Date]=" & NewDate & "," & _
                        "[Paid]=" & NewPaid & "," & _
                        "[Payables]=" & NewPayables & "," & _
                        "[Receipt]=" & NewReceipt & "," & _
                        "[Remarks]=" & NewRemarks & "," & _
                        "[Summary]=" & NewSummary & "," & _
                        "[Time]=" & NewTime & "," & _
                        "[UserName]=" & NewUserName & _
                        " where [ID]=" & NewID)
                MyOleDB.ExecuteNonQuery()
            End With
        End Using
    End Sub
#End Region
#Region "Delete By"
    ''' <summary>
    ''' A missing ID affects no rows and raises nothing. Client.Payables stays as it was until it is
    ''' recalculated.
    ''' </summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New OleDB(MyConnStr)
            Dim NewID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [ClientAccounts] WHERE [ID]=" & NewID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
#End Region

End Class
End Namespace
