' Maps rows of the Dealer table to and from a typed record, and runs insert, select, update and
' delete statements for it over OleDB. Structure keeps every column as a named text entry in a
' ClassStructureCollection and exposes typed properties that convert values on read and write.
' Execution owns one current Structure and a collection of Structures, and fills or saves them
' with SQL built by string concatenation. ExecutionExp adds keyword search, lookup by name, and a
' recount of a dealer's Payables from the DealerAccounts table. Add and UpdateByID both read from
' Execution.Structure, so callers must fill or load it first.
Namespace Dealer
Public Class [Structure]
    ''' <summary>
    ''' Holds the eleven column values by name; the typed properties below reach them through
    ''' positions that Clear caches.
    ''' </summary>
    Private MyStructure As New ClassStructureCollection

    ''' <summary>
    ''' Position of each column inside MyStructure, set only in Clear, so the typed properties can
    ''' skip the name lookup.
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

    Public Sub New()
        ' Clear must run here so that every entry exists and every cached position is set before
        ' any typed property is used.
        Clear()
    End Sub

    ''' <summary>
    ''' Resets each column to its empty value: text to "" and the numeric ID and Payables to 0. It
    ''' reads each column's position right after assigning it, so the cached indexes always match
    ''' the entries just written.
    ''' </summary>
    Public Sub Clear()
        MyStructure.Item("Address").Value = ""
        gAddressIndex = MyStructure.GetIndex("Address")
        MyStructure.Item("Code").Value = ""
        gCodeIndex = MyStructure.GetIndex("Code")
        MyStructure.Item("Company").Value = ""
        gCompanyIndex = MyStructure.GetIndex("Company")
        MyStructure.Item("EMail").Value = ""
        gEMailIndex = MyStructure.GetIndex("EMail")
        MyStructure.Item("Fix").Value = ""
        gFixIndex = MyStructure.GetIndex("Fix")
        MyStructure.Item("ID").Value = 0
        gIDIndex = MyStructure.GetIndex("ID")
        MyStructure.Item("Name").Value = ""
        gNameIndex = MyStructure.GetIndex("Name")
        MyStructure.Item("Payables").Value = 0
        gPayablesIndex = MyStructure.GetIndex("Payables")
        MyStructure.Item("QQ").Value = ""
        gQQIndex = MyStructure.GetIndex("QQ")
        MyStructure.Item("Remarks").Value = ""
        gRemarksIndex = MyStructure.GetIndex("Remarks")
        MyStructure.Item("Tel").Value = ""
        gTelIndex = MyStructure.GetIndex("Tel")
    End Sub

    ''' <summary>
    ''' Default indexer that reads or writes any column by name as raw text, bypassing the Long and
    ''' Double conversions that ID and Payables apply.
    ''' </summary>
    Default Public Property Properties(ByVal Name As String) As String
        Get
            Return MyStructure.Item(Name).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(Name).Value = value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return MyStructure.Item(gAddressIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gAddressIndex).Value = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return MyStructure.Item(gCodeIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gCodeIndex).Value = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return MyStructure.Item(gCompanyIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gCompanyIndex).Value = value
        End Set
    End Property

    Public Property EMail() As String
        Get
            Return MyStructure.Item(gEMailIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gEMailIndex).Value = value
        End Set
    End Property

    Public Property Fix() As String
        Get
            Return MyStructure.Item(gFixIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gFixIndex).Value = value
        End Set
    End Property

    ''' <summary>
    ''' The ID is kept as text in the collection and converted back through Veltalix.String on read.
    ''' A value set here is stored as its Long.ToString form.
    ''' </summary>
    Public Property ID() As Long
        Get
            Return CType(MyStructure.Item(gIDIndex).Value, Veltalix.String).toLong
        End Get
        Set(ByVal value As Long)
            MyStructure.Item(gIDIndex).Value = value.ToString
        End Set
    End Property

    Public Property Name() As String
        Get
            Return MyStructure.Item(gNameIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gNameIndex).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, like ID. The setter stores the Double's default ToString and the getter parses
    ''' it back through Veltalix.String, so every value written and read passes through that text
    ''' form.
    ''' </summary>
    Public Property Payables() As Double
        Get
            Return CType(MyStructure.Item(gPayablesIndex).Value, Veltalix.String).toDouble
        End Get
        Set(ByVal value As Double)
            MyStructure.Item(gPayablesIndex).Value = value.ToString
        End Set
    End Property

    Public Property QQ() As String
        Get
            Return MyStructure.Item(gQQIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gQQIndex).Value = value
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

    Public Property Tel() As String
        Get
            Return MyStructure.Item(gTelIndex).Value
        End Get
        Set(ByVal value As String)
            MyStructure.Item(gTelIndex).Value = value
        End Set
    End Property
End Class

''' <summary>
''' Typed list of Structure records, filled by GetDatas and GetDatasByKey.
''' </summary>
Public Class StructureCollection
    Inherits ObjectModel.Collection(Of [Structure])
End Class

''' <summary>
''' Works on one table row at a time through MyStructure and on whole result sets through
''' MyStructureCollection. Each call opens its own OleDB object inside Using, so it is disposed even
''' when the statement throws.
''' </summary>
Public Class Execution
    Inherits Base

    Private MyStructure As New [Structure]
    Private MyStructureCollection As New StructureCollection
    Private MyConnStr As String = ""

    Public Sub New(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub

    ''' <summary>
    ''' Returns the live record, not a copy, so callers edit it in place before calling Add or
    ''' UpdateByID.
    ''' </summary>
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
    ''' Inserts MyStructure as a new row. ID is left out of the column list, so the row's ID does
    ''' not come from the record. Each text value comes from ClassAccessValue.Value and is spliced
    ''' in with no added quotes, so that Value must already be in SQL literal form.
    ''' </summary>
    Public Sub Add()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim sAddress As String = New ClassAccessValue(MyStructure.Address).Value
            Dim sCode As String = New ClassAccessValue(MyStructure.Code).Value
            Dim sCompany As String = New ClassAccessValue(MyStructure.Company).Value
            Dim sEMail As String = New ClassAccessValue(MyStructure.EMail).Value
            Dim sFix As String = New ClassAccessValue(MyStructure.Fix).Value
            Dim sName As String = New ClassAccessValue(MyStructure.Name).Value
            ' Formatted with the invariant culture so the decimal separator is always a dot. For
            ' example, 1234.5 becomes "1234.5" even where the current culture would write
            ' "1234,5", which the statement would read as two values.
            Dim fPayables As String = MyStructure.Payables.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim sQQ As String = New ClassAccessValue(MyStructure.QQ).Value
            Dim sRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim sTel As String = New ClassAccessValue(MyStructure.Tel).Value
            MyOleDB.NewCmd("INSERT INTO [Dealer] ([Address],[Code],[Company],[EMail],[Fix],[Name],[Payables],[QQ],[Remarks],[Tel]) VALUES (" & sAddress & "," & sCode & "," & sCompany & "," & sEMail & "," & sFix & "," & sName & "," & fPayables & "," & sQQ & "," & sRemarks & "," & sTel & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Advances the reader by one row itself and copies that row into DataStructure. It returns
    ''' False, leaving DataStructure cleared, when there is no row. Only the first row of a result
    ''' is used, so this overload suits single-row lookups.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim ReturnBoolean As Boolean = False
        ' Clearing first means a failed read never leaves values from an earlier record behind.
        DataStructure.Clear()
        If DataReader.Read Then
            ReturnBoolean = True
            DataStructure.Address = DataReader("Address").ToString
            DataStructure.Code = DataReader("Code").ToString
            DataStructure.Company = DataReader("Company").ToString
            DataStructure.EMail = DataReader("EMail").ToString
            DataStructure.Fix = DataReader("Fix").ToString
            DataStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
            DataStructure.Name = DataReader("Name").ToString
            DataStructure.Payables = New Veltalix.String(DataReader("Payables").ToString).toDouble
            DataStructure.QQ = DataReader("QQ").ToString
            DataStructure.Remarks = DataReader("Remarks").ToString
            DataStructure.Tel = DataReader("Tel").ToString
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Unlike the overload above, this does not call Read; the caller must already have the reader
    ''' on a row, as the loops in GetDatas and GetDatasByKey do. It returns a new Structure each
    ''' time, so each collection entry is a separate object.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As [Structure]
        Dim ReturnStructure As New [Structure]
        ReturnStructure.Address = DataReader("Address").ToString
        ReturnStructure.Code = DataReader("Code").ToString
        ReturnStructure.Company = DataReader("Company").ToString
        ReturnStructure.EMail = DataReader("EMail").ToString
        ReturnStructure.Fix = DataReader("Fix").ToString
        ReturnStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
        ReturnStructure.Name = DataReader("Name").ToString
        ReturnStructure.Payables = New Veltalix.String(DataReader("Payables").ToString).toDouble
        ReturnStructure.QQ = DataReader("QQ").ToString
        ReturnStructure.Remarks = DataReader("Remarks").ToString
        ReturnStructure.Tel = DataReader("Tel").ToString
        Return ReturnStructure
    End Function

    ''' <summary>
    ''' Loads the row with the given ID into MyStructure and returns whether one was found; on
    ''' False, MyStructure is left cleared.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim ReturnBoolean As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim iID As Long = TheID
            ' The ID is a Long, so concatenating it yields only digits and needs no quoting.
            MyOleDB.NewCmd("SELECT * FROM [Dealer] where [ID]=" & iID)
            MyOleDB.ExecuteReader()
            ReturnBoolean = FillData(MyOleDB.DataReader, MyStructure)
        End Using
        Return ReturnBoolean
    End Function

    Public Sub GetDatas()
        ' Emptied first so the collection holds only this query's rows. They appear in the order
        ' the reader returns them, since the query has no ORDER BY.
        MyStructureCollection.Clear()
        Using MyOleDB As New OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [Dealer]")
            MyOleDB.ExecuteReader()
            While MyOleDB.DataReader.Read
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Writes every column of MyStructure back to the row whose ID equals MyStructure.ID. If the ID
    ''' was never set it is 0 after Clear, and the WHERE clause then targets ID 0.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New OleDB(MyConnStr)
            Dim sAddress As String = New ClassAccessValue(MyStructure.Address).Value
            Dim sCode As String = New ClassAccessValue(MyStructure.Code).Value
            Dim sCompany As String = New ClassAccessValue(MyStructure.Company).Value
            Dim sEMail As String = New ClassAccessValue(MyStructure.EMail).Value
            Dim sFix As String = New ClassAccessValue(MyStructure.Fix).Value
            Dim iID As Long = MyStructure.ID
            Dim sName As String = New ClassAccessValue(MyStructure.Name).Value
            Dim fPayables As String = MyStructure.Payables.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim sQQ As String = New ClassAccessValue(MyStructure.QQ).Value
            Dim sRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim sTel As String = New ClassAccessValue(MyStructure.Tel).Value
            MyOleDB.NewCmd("UPDATE [Dealer] SET [Address]=" & sAddress & ",[Code]=" & sCode & ",[Company]=" & sCompany & ",[EMail]=" & sEMail & ",[Fix]=" & sFix & ",[Name]=" & sName & ",[Payables]=" & fPayables & ",[QQ]=" & sQQ & ",[Remarks]=" & sRemarks & ",[Tel]=" & sTel & " where [ID]=" & iID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New OleDB(MyConnStr)
            Dim iID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [Dealer] WHERE [ID]=" & iID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
End Class

''' <summary>
''' Extends Execution with queries that need the connection string; the base keeps its copy private,
''' so this constructor stores its own.
''' </summary>
Public Class ExecutionExp
    Inherits Execution
    Private gstrConn As String = ""

    Public Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        gstrConn = ConnStr
    End Sub

    ''' <summary>
    ''' Replaces StructureCollection's contents with every dealer whose Name, Code, Company, EMail,
    ''' Fix, QQ or Tel contains Key, sorted by Name. Address and Remarks are not searched.
    ''' </summary>
    Public Sub GetDatasByKey(ByVal Key As String)
        StructureCollection.Clear()
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            ' KeyValue is wrapped in % wildcards and quotes here, so the key abc becomes '%abc%'
            ' and matches any value that contains abc.
            Dim strKey As String = "'%" & New ClassAccessValue(Key).KeyValue & "%'"
            MyOleDB.NewCmd("select * from [Dealer] where ([Name] like " & strKey & " or [Code] like " & strKey & "or [Company] like " & strKey & " or [EMail] like " & strKey & " or [Fix] like " & strKey & " or [QQ] like " & strKey & " or [Tel] like " & strKey & ") order by [Name]")
            MyOleDB.ExecuteReader()
            While MyOleDB.DataReader.Read
                Me.StructureCollection.Add(FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Loads the first row whose Name equals TheName into Structure and returns whether one was
    ''' found. Any further rows with the same name are ignored.
    ''' </summary>
    Public Function GetDataByName(ByVal TheName As String) As Boolean
        Dim ReturnBoolean As Boolean = False
        Me.Structure.Clear()
        Using MyOleDB As New OleDB
            Dim strStr As String
            MyOleDB.setConn(gstrConn)
            strStr = New ClassAccessValue(TheName).Value
            MyOleDB.NewCmd("SELECT * FROM [Dealer] where [Name]=" & strStr)
            MyOleDB.ExecuteReader()
            ReturnBoolean = FillData(MyOleDB.DataReader, Me.Structure)
        End Using
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Recomputes a dealer's Payables as the total of Payables minus the total of Paid across that
    ''' dealer's DealerAccounts rows, matched on ClientID, and writes the result to the Dealer row
    ''' with the same ID. For example, account rows with Payables 100 and 50 and Paid 30 give 150 -
    ''' 30 = 120. Only the database is changed, so an already loaded Structure keeps its old
    ''' Payables until it is reloaded.
    ''' </summary>
    Public Sub PayablesRecalculatedByID(ByVal TheID As Long)
        Dim AllIn As Double = 0
        Dim AllOut As Double = 0
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            MyOleDB.NewCmd("Select sum([Payables]) as AllIn,sum([Paid]) as AllOut from [DealerAccounts] where ClientID=" & TheID)
            MyOleDB.ExecuteReader()
            ' AllIn and AllOut stay 0 if the reader yields no row.
            If MyOleDB.DataReader.Read Then
                AllIn = Veltalix.String.Source(MyOleDB.DataReader("AllIn").ToString).toDouble
                AllOut = Veltalix.String.Source(MyOleDB.DataReader("AllOut").ToString).toDouble
            End If
        End Using

        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            ' Uses a second connection, opened after the first has been disposed, so the read is
            ' finished before the update runs. The difference is formatted with the invariant
            ' culture so it is written with a dot as the decimal separator.
            MyOleDB.NewCmd("Update  [Dealer] set Payables=" & (AllIn - AllOut).ToString(Globalization.CultureInfo.InvariantCulture) & " where ID=" & TheID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
