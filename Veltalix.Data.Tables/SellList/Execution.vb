' Reads and writes rows of the SellList table through OleDB, holding one current row in Structure
' and a list in StructureCollection. GetDataByID fills Structure and GetDatas rebuilds the
' collection, both through the FillData overloads. Add and UpdateByID read all their values from
' Structure, so it must be set or loaded first; UpdateByID uses Structure.ID to pick its row. Each
' call uses its own Data.OleDB, which is disposed at End Using.
Namespace SellList
Public Class Execution
    Inherits Veltalix.Data.Tables.Base
    ''' <summary>
    ''' The current row shared by Add, GetDataByID and UpdateByID. The property exposes this same
    ''' instance for editing in place.
    ''' </summary>
    Private MyStructure As [Structure] = New [Structure]
    Public ReadOnly Property [Structure]() As [Structure]
        Get
            Return MyStructure
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt by GetDatas, with one new Structure per row.
    ''' </summary>
    Private MyStructureCollection As StructureCollection = New StructureCollection
    Public ReadOnly Property StructureCollection() As StructureCollection
        Get
            Return MyStructureCollection
        End Get
    End Property
    ''' <summary>
    ''' Every method opens its own connection from this string. It is private to this class.
    ''' </summary>
    Private MyConnStr As String = ""
    Sub New(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub
    ''' <summary>
    ''' Inserts Structure as a new row. ID is omitted from the columns, and Structure.ID is not
    ''' updated afterwards.
    ''' </summary>
    Public Sub Add()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            ' Invariant formatting keeps a period as the decimal separator: 1234.75 is written as
            ' "1234.75", never "1234,75", which would split into two values.
            Dim TheAccountsBefore As String = MyStructure.AccountsBefore.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheCash As String = MyStructure.Cash.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheClientID As Double = MyStructure.ClientID
            Dim TheCode As String = New ClassAccessValue(MyStructure.Code).Value
            ' Date and Time are plain text and go through ClassAccessValue like the other text
            ' fields.
            Dim TheDate As String = New ClassAccessValue(MyStructure.Date).Value
            Dim TheStatus As String = New ClassAccessValue(MyStructure.Status).Value
            Dim TheTime As String = New ClassAccessValue(MyStructure.Time).Value
            Dim TheTotal As String = MyStructure.Total.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheTotalFinal As String = MyStructure.TotalFinal.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheUserName As String = New ClassAccessValue(MyStructure.UserName).Value
            MyOleDB.NewCmd("INSERT INTO [SellList] ([AccountsBefore],[Cash],[ClientID],[Code],[Date],[Status],[Time],[Total],[TotalFinal],[UserName]) VALUES (" & TheAccountsBefore & "," & TheCash & "," & TheClientID & "," & TheCode & "," & TheDate & "," & TheStatus & "," & TheTime & "," & TheTotal & "," & TheTotalFinal & "," & TheUserName & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Calls Read itself and copies only the first row. Structure is cleared first, so an empty
    ''' result leaves the defaults and returns False.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As [Structure]) As Boolean
        Dim TheListHasItems As Boolean = False
        DataStructure.Clear()
        If (DataReader.Read = True) Then
            TheListHasItems = True
            DataStructure.AccountsBefore() = New Veltalix.String(DataReader("AccountsBefore").ToString).toDouble
            DataStructure.Cash() = New Veltalix.String(DataReader("Cash").ToString).toDouble
            DataStructure.ClientID() = New Veltalix.String(DataReader("ClientID").ToString).toDouble
            ' A DBNull column becomes an empty string through ToString.
            DataStructure.Code() = DataReader("Code").ToString
            DataStructure.Date() = DataReader("Date").ToString
            DataStructure.ID() = New Veltalix.String(DataReader("ID").ToString).toLong
            DataStructure.Status() = DataReader("Status").ToString
            DataStructure.Time() = DataReader("Time").ToString
            DataStructure.Total() = New Veltalix.String(DataReader("Total").ToString).toDouble
            DataStructure.TotalFinal() = New Veltalix.String(DataReader("TotalFinal").ToString).toDouble
            DataStructure.UserName() = DataReader("UserName").ToString
        End If
        Return TheListHasItems
    End Function
    ''' <summary>
    ''' Expects the reader already positioned on a row by the caller's Read. Returns a fresh
    ''' Structure each time.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As [Structure]
        Dim DataStructure As New [Structure]
        DataStructure.AccountsBefore() = New Veltalix.String(DataReader("AccountsBefore").ToString).toDouble
        DataStructure.Cash() = New Veltalix.String(DataReader("Cash").ToString).toDouble
        DataStructure.ClientID() = New Veltalix.String(DataReader("ClientID").ToString).toDouble
        DataStructure.Code() = DataReader("Code").ToString
        DataStructure.Date() = DataReader("Date").ToString
        DataStructure.ID() = New Veltalix.String(DataReader("ID").ToString).toLong
        DataStructure.Status() = DataReader("Status").ToString
        DataStructure.Time() = DataReader("Time").ToString
        DataStructure.Total() = New Veltalix.String(DataReader("Total").ToString).toDouble
        DataStructure.TotalFinal() = New Veltalix.String(DataReader("TotalFinal").ToString).toDouble
        DataStructure.UserName() = DataReader("UserName").ToString
        Return DataStructure
    End Function
    ''' <summary>
    ''' True only when the ID exists; otherwise Structure stays cleared.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim TheListHasItems As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim ID As Long = TheID
            MyOleDB.NewCmd("SELECT * FROM [SellList] where [ID]=" & ID)
            MyOleDB.ExecuteReader()
            TheListHasItems = FillData(MyOleDB.DataReader, MyStructure)
        End Using
        Return TheListHasItems
    End Function
    Public Sub GetDatas()
        ' Emptied first, so only this query's rows remain.
        MyStructureCollection.Clear()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [SellList]")
            MyOleDB.ExecuteReader()
            While (MyOleDB.DataReader.Read = True)
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub
    ''' <summary>
    ''' Writes every column of Structure over the row whose ID equals Structure.ID. After Clear that
    ''' ID is 0, so load the row first to keep unchanged fields.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim TheAccountsBefore As String = MyStructure.AccountsBefore.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheCash As String = MyStructure.Cash.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheClientID As Double = MyStructure.ClientID
            Dim TheCode As String = New ClassAccessValue(MyStructure.Code).Value
            Dim TheDate As String = New ClassAccessValue(MyStructure.Date).Value
            Dim TheID As Long = MyStructure.ID
            Dim TheStatus As String = New ClassAccessValue(MyStructure.Status).Value
            Dim TheTime As String = New ClassAccessValue(MyStructure.Time).Value
            Dim TheTotal As String = MyStructure.Total.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheTotalFinal As String = MyStructure.TotalFinal.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheUserName As String = New ClassAccessValue(MyStructure.UserName).Value
            MyOleDB.NewCmd("UPDATE [SellList] SET [AccountsBefore]=" & TheAccountsBefore & ",[Cash]=" & TheCash & ",[ClientID]=" & TheClientID & ",[Code]=" & TheCode & ",[Date]=" & TheDate & ",[Status]=" & TheStatus & ",[Time]=" & TheTime & ",[Total]=" & TheTotal & ",[TotalFinal]=" & TheTotalFinal & ",[UserName]=" & TheUserName & " where [ID]=" & TheID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Deletes by ID only; cached Structure and collection values are left as they were.
    ''' </summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim ID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [SellList] WHERE [ID]=" & ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
