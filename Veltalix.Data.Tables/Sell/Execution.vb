' Reads and writes rows of the Sell table through OleDB, keeping one current row in Structure and
' a list of rows in StructureCollection. GetDataByID and GetDatas load data through the two
' FillData overloads, which copy reader columns into Structure objects. Add and UpdateByID take
' every value from Structure, so a caller must set or load Structure first. UpdateByID also needs
' Structure.ID to name its row. Each method opens its own Data.OleDB inside Using, so that object
' is disposed before the method returns.
Namespace Sell
Public Class Execution
    Inherits Veltalix.Data.Tables.Base
    ''' <summary>
    ''' The single current row used by Add, GetDataByID and UpdateByID. The property returns this
    ''' same object, so callers edit it in place.
    ''' </summary>
    Private MyStructure As Sell.Structure = New Sell.Structure
    Public ReadOnly Property [Structure]() As Sell.Structure
        Get
            Return MyStructure
        End Get
    End Property
    ''' <summary>
    ''' Filled only by GetDatas. Each item is a separate Structure built by the one-argument
    ''' FillData.
    ''' </summary>
    Private MyStructureCollection As StructureCollection = New StructureCollection
    Public ReadOnly Property StructureCollection() As StructureCollection
        Get
            Return MyStructureCollection
        End Get
    End Property
    ''' <summary>
    ''' Every method opens a new connection from this string. It is private, so derived classes keep
    ''' their own copy.
    ''' </summary>
    Private MyConnStr As String = ""
    Sub New(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub
    ''' <summary>
    ''' Inserts Structure as a new row. ID is not in the column list and Structure.ID is left
    ''' unchanged, so after Add it does not identify the inserted row.
    ''' </summary>
    Public Sub Add()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            ' Numbers are formatted with the invariant culture so the decimal separator is always
            ' a period. For example, 12.5 becomes "12.5" where the current culture might write
            ' "12,5", which would read as two entries in the VALUES list.
            Dim TheAmount As String = MyStructure.Amount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheCess As String = MyStructure.Cess.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheDiscount As String = MyStructure.Discount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim ThePrice As String = MyStructure.Price.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheProductID As Double = MyStructure.ProductID
            ' Text fields go through ClassAccessValue, and its Value is placed into the command
            ' text unchanged.
            Dim TheProductName As String = New ClassAccessValue(MyStructure.ProductName).Value
            Dim TheProductPrice As String = MyStructure.ProductPrice.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim TheSellCode As String = New ClassAccessValue(MyStructure.SellCode).Value
            Dim TheTotal As String = MyStructure.Total.ToString(Globalization.CultureInfo.InvariantCulture)
            MyOleDB.NewCmd("INSERT INTO [Sell] ([Amount],[Cess],[Discount],[Price],[ProductID],[ProductName],[ProductPrice],[Remarks],[SellCode],[Total]) VALUES (" & TheAmount & "," & TheCess & "," & TheDiscount & "," & ThePrice & "," & TheProductID & "," & TheProductName & "," & TheProductPrice & "," & TheRemarks & "," & TheSellCode & "," & TheTotal & ")")
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Advances the reader itself and copies only the first row; any further rows are left unread.
    ''' Structure is cleared first, so on an empty result it keeps its defaults and False is
    ''' returned.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader, ByVal DataStructure As Sell.Structure) As Boolean
        Dim TheListHasItems As Boolean = False
        DataStructure.Clear()
        If (DataReader.Read = True) Then
            TheListHasItems = True
            DataStructure.Amount = New Veltalix.String(DataReader("Amount").ToString).toDouble
            DataStructure.Cess = New Veltalix.String(DataReader("Cess").ToString).toDouble
            DataStructure.Discount = New Veltalix.String(DataReader("Discount").ToString).toDouble
            DataStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
            DataStructure.Price = New Veltalix.String(DataReader("Price").ToString).toDouble
            DataStructure.ProductID = New Veltalix.String(DataReader("ProductID").ToString).toDouble
            DataStructure.ProductName = DataReader("ProductName").ToString
            DataStructure.ProductPrice = New Veltalix.String(DataReader("ProductPrice").ToString).toDouble
            DataStructure.Remarks = DataReader("Remarks").ToString
            DataStructure.SellCode = DataReader("SellCode").ToString
            DataStructure.Total = New Veltalix.String(DataReader("Total").ToString).toDouble
        End If
        Return TheListHasItems
    End Function
    ''' <summary>
    ''' Does not call Read, so the caller must already have moved the reader onto a row, as the
    ''' GetDatas loop does. Each call returns a new Structure for that row.
    ''' </summary>
    Public Shared Function FillData(ByVal DataReader As System.Data.OleDb.OleDbDataReader) As Sell.Structure
        Dim DataStructure As New Sell.Structure
        DataStructure.Amount = New Veltalix.String(DataReader("Amount").ToString).toDouble
        DataStructure.Cess = New Veltalix.String(DataReader("Cess").ToString).toDouble
        DataStructure.Discount = New Veltalix.String(DataReader("Discount").ToString).toDouble
        DataStructure.ID = New Veltalix.String(DataReader("ID").ToString).toLong
        DataStructure.Price = New Veltalix.String(DataReader("Price").ToString).toDouble
        DataStructure.ProductID = New Veltalix.String(DataReader("ProductID").ToString).toDouble
        DataStructure.ProductName = DataReader("ProductName").ToString
        DataStructure.ProductPrice = New Veltalix.String(DataReader("ProductPrice").ToString).toDouble
        DataStructure.Remarks = DataReader("Remarks").ToString
        DataStructure.SellCode = DataReader("SellCode").ToString
        DataStructure.Total = New Veltalix.String(DataReader("Total").ToString).toDouble
        Return DataStructure
    End Function
    ''' <summary>
    ''' Returns True only when a row with this ID exists; otherwise Structure is left at its cleared
    ''' defaults.
    ''' </summary>
    Public Function GetDataByID(ByVal TheID As Long) As Boolean
        Dim TheListHasItems As Boolean = False
        MyStructure.Clear()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim ID As Long = TheID
            MyOleDB.NewCmd("SELECT * FROM [Sell] where [ID]=" & ID)
            MyOleDB.ExecuteReader()
            TheListHasItems = FillData(MyOleDB.DataReader, MyStructure)
        End Using
        Return TheListHasItems
    End Function
    Public Sub GetDatas()
        ' Emptied first, so the collection holds only this query's rows, and an empty table leaves
        ' it empty.
        MyStructureCollection.Clear()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            MyOleDB.NewCmd("SELECT * FROM [Sell]")
            MyOleDB.ExecuteReader()
            While (MyOleDB.DataReader.Read = True)
                MyStructureCollection.Add(FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub
    ''' <summary>
    ''' Overwrites every column of the row whose ID equals Structure.ID. A cleared Structure has ID
    ''' 0, so the command would then target ID 0. Load the row with GetDataByID before editing, so
    ''' that fields you leave alone keep their stored values.
    ''' </summary>
    Public Sub UpdateByID()
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim TheAmount As String = MyStructure.Amount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheCess As String = MyStructure.Cess.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheDiscount As String = MyStructure.Discount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheID As Long = MyStructure.ID
            Dim ThePrice As String = MyStructure.Price.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheProductID As Double = MyStructure.ProductID
            Dim TheProductName As String = New ClassAccessValue(MyStructure.ProductName).Value
            Dim TheProductPrice As String = MyStructure.ProductPrice.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim TheRemarks As String = New ClassAccessValue(MyStructure.Remarks).Value
            Dim TheSellCode As String = New ClassAccessValue(MyStructure.SellCode).Value
            Dim TheTotal As String = MyStructure.Total.ToString(Globalization.CultureInfo.InvariantCulture)
            MyOleDB.NewCmd("UPDATE [Sell] SET [Amount]=" & TheAmount & ",[Cess]=" & TheCess & ",[Discount]=" & TheDiscount & ",[Price]=" & ThePrice & ",[ProductID]=" & TheProductID & ",[ProductName]=" & TheProductName & ",[ProductPrice]=" & TheProductPrice & ",[Remarks]=" & TheRemarks & ",[SellCode]=" & TheSellCode & ",[Total]=" & TheTotal & " where [ID]=" & TheID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Removes the row with this ID. Structure and StructureCollection are not touched and may
    ''' still hold the deleted values.
    ''' </summary>
    Public Sub DeleteByID(ByVal TheID As Long)
        Using MyOleDB As New Data.OleDB(MyConnStr)
            Dim ID As Long = TheID
            MyOleDB.NewCmd("DELETE FROM [Sell] WHERE [ID]=" & ID)
            MyOleDB.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
