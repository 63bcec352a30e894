' Maps rows of the DealerAccounts table to a typed record, and runs insert, select, update and
' delete statements for it over OleDB, in the same shape as the Dealer namespace. Each row carries
' a ClientID plus Payables and Paid amounts. Dealer.ExecutionExp.PayablesRecalculatedByID sums
' those two columns per ClientID to set a dealer's balance. Structure stores every column as text
' with cached positions, and Execution holds one current record and a collection, building each
' SQL statement by concatenation.
Namespace DealerAccounts
Public Class [Structure]
    ''' <summary>
    ''' Holds the ten column values by name; the typed properties reach them through positions that
    ''' Clear caches.
    ''' </summary>
    Private MyStructure As New ClassStructureCollection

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

    Public Sub New()
        ' Runs Clear so every entry exists and every cached index is set before any property is
        ' read.
        Clear()
    End Sub

    ''' <summary>
    ''' Resets ClientID, ID, Paid and Payables to 0 and the text columns to "". It caches each
    ''' column's position right after assigning it, so the indexes match the entries just written.
    ''' </summary>
    Public Sub Clear()
        MyStructure.Item("ClientID").Value = 0
        gClientIDIndex = MyStructure.GetIndex("ClientID")
        MyStructure.Item("Date").Value = ""
        gDateIndex = MyStructure.GetIndex("Date")
        MyStructure.Item("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")
        MyStructure.Item("Paid").Value = 0
        gPaidIndex = MyStructure.GetIndex("Paid")
        MyStructure.Item("Payables").Value = 0
        gPayablesIndex = MyStructure.GetIndex("Payables")
        MyStructure.Item("Receipt").Value = ""
        gReceiptIndex = MyStructure.GetIndex("Receipt")
        MyStructure.Item("Remarks").Value = ""
        gRemarksIndex = MyStructure.GetIndex("Remarks")
        MyStructure.Item("Summary").Value = ""
        gSummaryIndex = MyStructure.GetIndex("Summary")
        MyStructure.Item("Time").Value = ""
        gTimeIndex = MyStructure.GetIndex("Time")
        MyStructure.Item("UserName").Value = ""
        gUserNameIndex = MyStructure.GetIndex("UserName")
    End Sub

    ''' <summary>
    ''' Reads or writes any column by name as raw text, skipping the numeric conversions that the
    ''' typed properties apply.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure.Item(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(Name).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Double, though the Payables recount matches it against Dealer IDs. It is stored as
    ''' text and parsed back through Veltalix.String on read.
    ''' </summary>
    Public Property ClientID() As Double
        Get
            Return CType(MyStructure.Item(gClientIDIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gClientIDIndex).Value = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Kept and written as plain text, not as a date value; the same holds for Time.
    ''' </summary>
    Public Property [Date]() As String
        Get
            Return MyStructure.Item(gDateIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gDateIndex).Value = value
        End Set
    End Property

    Public Property ID() As Long
        Get
            Return CType(MyStructure.Item(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure.Item(gIDIndex).Value = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Amount paid. The Dealer recount subtracts the sum of this column from the sum of Payables.
    ''' </summary>
    Public Property Paid() As Double
        Get
            Return CType(MyStructure.Item(gPaidIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gPaidIndex).Value = value.ToString
        End Set
    End Property

    Public Property Payables() As Double
        Get
            Return CType(MyStructure.Item(gPayablesIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gPayablesIndex).Value = value.ToString
        End Set
    End Property

    Public Property Receipt() As String
        Get
            Return MyStructure.Item(gReceiptIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gReceiptIndex).Value = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return MyStructure.Item(gRemarksIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gRemarksIndex).Value = value
        End Set
    End Property

    Public Property Summary() As String
        Get
            Return MyStructure.Item(gSummaryIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gSummaryIndex).Value = value
        End Set
    End Property

    Public Property Time() As String
        Get
            Return MyStructure.Item(gTimeIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gTimeIndex).Value = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return MyStructure.Item(gUserNameIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gUserNameIndex).Value = value
        End Set
    End Property
End Class

Public Class StructureCollection
    Inherits ObjectModel.Collection(Of [Structure])
End Class

''' <summary>
''' Works on one row through MyStructure and on whole result sets through MyStructureCollection.
''' Each call opens a fresh OleDB object inside Using, so it is disposed even on error.
''' </summary>
Public Class Execution
    Inherits Base

    Private MyStructure As New [Structure]
    Private MyStructureCollection As New StructureCollection
    Private MyConnStr As String = ""

    Public Sub New(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub

    Public ReadOnly Property [Structure]() As [Structure]
        Get
            Return MyStructure
        End Get
    End Property

    Public ReadOnly Property StructureCollection() As StructureCollection
        Get
            Return MyStructureCollection
        End Get
    End Property

    ''' <summary>
    ''' Inserts MyStructure as a new row, leaving ID out of the column list. Text values from
    ''' ClassAccessValue.Value are spliced in without added quotes, so they must already be SQL
    ''' literals. Adding a row does not change the Dealer's stored Payables by itself.
    ''' </summary>
    Public Sub Add()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim fClientID As Double = MyStructure.ClientID
            Dim sDate As String = New ClassAccessValue(MyStructure.Date).Value
            ' Formatted with the invariant culture so the decimal separator is always a dot. For
            ' example, 12.5 becomes "12.5" rather than "12,5", which would split into two entries
            ' in the VALUES list.
            Dim fPaid As String = MyStructure.Paid.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim fPayables As String = MyStructure.Payables.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim sReceipt As String = New ClassAccessValue(MyStructure.Receipt).Value
            Dim sRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim sSummary As String = New ClassAccessValue(MyStructure.Summary).Value
            Dim sTime As String = New ClassAccessValue(MyStructure.Time).Value
            Dim sUserName As String = New ClassAccessValue(MyStructure.UserName).Value
            MyOleDB.NewCmd("INSERT INTO [DealerAccounts] ([ClientID],[Date],[Paid],[Payables],[Receipt],[Remarks],[Summary],[Time],[UserName]) VALUES (" & fClientID & "," & sDate & "," & fPaid & "," & fPayables & "," & sReceipt & "," & sRemarks & "," & sSummary & "," & sTime & "," & sUserName & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Calls Read itself and copies only the first row into DataStructure. It returns False, with
    ''' DataStructure cleared, when the result is empty.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim ReturnBoolean As Boolean = False
        DataStructure.Clear()
        If DataReader.Read Then
            ReturnBoolean = True
            DataStructure.ClientID = New Veltalix.String(DataReader("ClientID").ToString).toDouble
            DataStructure.Date = DataReader("Date").ToString
            DataStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
            DataStructure.Paid = New Veltalix.String(DataReader("Paid").ToString).toDouble
            DataStructure.Payables = New Veltalix.String(DataReader("Payables").ToString).toDouble
            DataStructure.Receipt = DataReader("Receipt").ToString
            DataStructure.Remarks = DataReader("Remarks").ToString
            DataStructure.Summary = DataReader("Summary").ToString
            DataStructure.Time = DataReader("Time").ToString
            DataStructure.UserName = DataReader("UserName").ToString
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Expects the caller's Read loop to have already placed the reader on a row. It returns a new
    ''' Structure each time, so collection entries are independent.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As [Structure]
        Dim ReturnStructure As New [Structure]
        ReturnStructure.ClientID = New Veltalix.String(DataReader("ClientID").ToString).toDouble
        ReturnStructure.Date = DataReader("Date").ToString
        ReturnStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
        ReturnStructure.Paid = New Veltalix.String(DataReader("Paid").ToString).toDouble
        ReturnStructure.Payables = New Veltalix.String(DataReader("Payables").ToString).toDouble
        ReturnStructure.Receipt = DataReader("Receipt").ToString
        ReturnStructure.Remarks = DataReader("Remarks").ToString
        ReturnStructure.Summary = DataReader("Summary").ToString
        ReturnStructure.Time = DataReader("Time").ToString
        ReturnStructure.UserName = DataReader("UserName").ToString
        Return ReturnStructure
    End Function

    ''' <summary>
    ''' Loads the row with that ID into MyStructure; returns False and leaves the record cleared
    ''' when no row matches.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim ReturnBoolean As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim iID As Long = TheID
            MyOleDB.NewCmd("SELECT * FROM [DealerAccounts] where [ID]=" & iID)
            MyOleDB.ExecuteReader()
            ReturnBoolean = FillData(MyOleDB.DataReader, MyStructure)
        End Using
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Replaces the collection with every row of the table, in reader order, since the query has no
    ''' ORDER BY.
    ''' </summary>
    Public Sub GetDatas()
        MyStructureCollection.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [DealerAccounts]")
            MyOleDB.ExecuteReader()
            While MyOleDB.DataReader.Read
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Rewrites every column of the row whose ID equals MyStructure.ID, so the record must be
    ''' loaded, or its ID set, first; after Clear the ID is 0.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim fClientID As Double = MyStructure.ClientID
            Dim sDate As String = New ClassAccessValue(MyStructure.Date).Value
            Dim iID As Long = MyStructure.ID
            Dim fPaid As String = MyStructure.Paid.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim fPayables As String = MyStructure.Payables.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim sReceipt As String = New ClassAccessValue(MyStructure.Receipt).Value
            Dim sRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim sSummary As String = New ClassAccessValue(MyStructure.Summary).Value
            Dim sTime As String = New ClassAccessValue(MyStructure.Time).Value
            Dim sUserName As String = New ClassAccessValue(MyStructure.UserName).Value
            MyOleDB.NewCmd("UPDATE [DealerAccounts] SET [ClientID]=" & fClientID & ",[Date]=" & sDate & ",[Paid]=" & fPaid & ",[Payables]=" & fPayables & ",[Receipt]=" & sReceipt & ",[Remarks]=" & sRemarks & ",[Summary]=" & sSummary & ",[Time]=" & sTime & ",[UserName]=" & sUserName & " where [ID]=" & iID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Removes one row by ID. The Dealer's stored Payables keeps its old value until the recount
    ''' runs.
    ''' </summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New OleDB(MyConnStr)
            Dim iID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [DealerAccounts] WHERE [ID]=" & iID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
