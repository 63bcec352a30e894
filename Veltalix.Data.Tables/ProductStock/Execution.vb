' Reads and writes the ProductStock table over OLE DB; its rows record In and Out quantities
' against a ProductID. A single Structure buffer serves GetDataByID, Add and UpdateByID, GetDatas
' refills the StructureCollection, and each call opens and disposes its own connection. None of
' these methods touch Product. Product.ExecutionExp.StockRecalculatedByID sums In minus Out over
' these rows, so it must run after rows are added, changed or deleted for Product.Stock to match.
Imports System.Data.OleDb
Imports Veltalix

Namespace ProductStock
    Public Class Execution
        Inherits Veltalix.Data.Tables.Base
        ''' <summary>
        ''' Shared by the single-row methods and exposed by reference through the Structure
        ''' property.
        ''' </summary>
        Private MyStructure As New Veltalix.Data.Tables.ProductStock.Structure
        Private MyStructureCollection As New Veltalix.Data.Tables.ProductStock.StructureCollection
        Private MyConnStr As String = ""
#Region " 定义 "
        Public Sub New(ByVal ConnStr As String)
            MyConnStr = ConnStr
        End Sub

        Public ReadOnly Property [Structure]() As Veltalix.Data.Tables.ProductStock.Structure
            Get
                Return MyStructure
            End Get
        End Property

        Public ReadOnly Property StructureCollection() As Veltalix.Data.Tables.ProductStock.StructureCollection
            Get
                Return MyStructureCollection
            End Get
        End Property
#End Region

#Region " 方法 "
        ''' <summary>
        ''' Inserts one movement from the buffer without an ID. In and Out are written with the
        ''' invariant culture, so 2.5 stays 2.5 under a comma culture. Every other field, Date and
        ''' Time included, is text from ClassAccessValue.Value placed into the SQL as-is.
        ''' </summary>
        Public Sub Add()
            Using Conn As New OleDB(MyConnStr)
                Dim mDate As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Date)).Value
                Dim mIn As String = MyStructure.In.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mOut As String = MyStructure.Out.ToString(Globalization.CultureInfo.InvariantCulture)
                ' ProductID is held as text here, and Product's stock recalculation compares it in
                ' quoted form.
                Dim mProductID As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.ProductID)).Value
                Dim mRemarks As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Remarks)).Value
                Dim mSellCode As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.SellCode)).Value
                Dim mSummary As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Summary)).Value
                Dim mTime As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Time)).Value
                Dim mUserName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.UserName)).Value

                Conn.NewCmd("INSERT INTO [ProductStock] ([Date],[In],[Out],[ProductID],[Remarks],[SellCode],[Summary],[Time],[UserName]) VALUES (" & mDate & "," & mIn & "," & mOut & "," & mProductID & "," & mRemarks & "," & mSellCode & "," & mSummary & "," & mTime & "," & mUserName & ")")
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Moves the reader forward once and copies that row alone; returns False with the target
        ''' cleared when nothing is read.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As Veltalix.Data.Tables.ProductStock.Structure) As Boolean
            Dim bolReturn As Boolean = False

            DataStructure.Clear()
            If DataReader.Read() Then
                bolReturn = True
                ' Date and Time are kept as the reader's ToString text, so their form depends on
                ' the column type and the current culture.
                DataStructure.Date = DataReader("Date").ToString()
                DataStructure.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
                DataStructure.In = (New Veltalix.String((DataReader("In").ToString()))).toDouble
                DataStructure.Out = (New Veltalix.String((DataReader("Out").ToString()))).toDouble
                DataStructure.ProductID = DataReader("ProductID").ToString()
                DataStructure.Remarks = DataReader("Remarks").ToString()
                DataStructure.SellCode = DataReader("SellCode").ToString()
                DataStructure.Summary = DataReader("Summary").ToString()
                DataStructure.Time = DataReader("Time").ToString()
                DataStructure.UserName = DataReader("UserName").ToString()

            End If

            Return bolReturn
        End Function

        ''' <summary>
        ''' Used once Read has returned True; returns a new Structure so every collection entry is
        ''' its own object.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As Veltalix.Data.Tables.ProductStock.Structure
            Dim Values As New Veltalix.Data.Tables.ProductStock.Structure

            Values.Date = DataReader("Date").ToString()
            Values.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
            Values.In = (New Veltalix.String((DataReader("In").ToString()))).toDouble
            Values.Out = (New Veltalix.String((DataReader("Out").ToString()))).toDouble
            Values.ProductID = DataReader("ProductID").ToString()
            Values.Remarks = DataReader("Remarks").ToString()
            Values.SellCode = DataReader("SellCode").ToString()
            Values.Summary = DataReader("Summary").ToString()
            Values.Time = DataReader("Time").ToString()
            Values.UserName = DataReader("UserName").ToString()

            Return Values
        End Function

        ''' <summary>
        ''' The buffer is cleared before the query, so a False result leaves it with no data from
        ''' earlier calls.
        ''' </summary>
        Public Function GetDataByID(ByVal TheID As Long) As Boolean
            Dim bolReturn As Boolean = False
            MyStructure.Clear()
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("SELECT * FROM [ProductStock] where [ID]=" & mTheID)
                Conn.ExecuteReader()

                bolReturn = Execution.FillData(Conn.DataReader, MyStructure)
            End Using
            Return bolReturn
        End Function

        Public Sub GetDatas()
            ' Cleared first so each call replaces the list instead of appending.
            MyStructureCollection.Clear()
            Using Conn As New OleDB(MyConnStr)
                Conn.NewCmd("SELECT * FROM [ProductStock]")
                Conn.ExecuteReader()

                ' Each Read moves to the next row, which the non-reading FillData then copies.
                While Conn.DataReader.Read
                    MyStructureCollection.Add(FillData(Conn.DataReader))
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Writes all fields of the buffer to the row whose ID equals the buffer's ID; changing In
        ''' or Out here leaves Product.Stock unchanged until it is recalculated.
        ''' </summary>
        Public Sub UpdateByID()
            Using Conn As New OleDB(MyConnStr)
                Dim mDate As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Date)).Value
                Dim mID As Long = MyStructure.ID
                Dim mIn As String = MyStructure.In.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mOut As String = MyStructure.Out.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mProductID As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.ProductID)).Value
                Dim mRemarks As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Remarks)).Value
                Dim mSellCode As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.SellCode)).Value
                Dim mSummary As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Summary)).Value
                Dim mTime As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Time)).Value
                Dim mUserName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.UserName)).Value

                Conn.NewCmd("UPDATE [ProductStock] SET [Date]=" & mDate & ",[In]=" & mIn & ",[Out]=" & mOut & ",[ProductID]=" & mProductID & ",[Remarks]=" & mRemarks & ",[SellCode]=" & mSellCode & ",[Summary]=" & mSummary & ",[Time]=" & mTime & ",[UserName]=" & mUserName & " where [ID]=" & mID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Deleting a movement also leaves Product.Stock as it was; the next StockRecalculatedByID
        ''' for that product drops this row's In and Out from the totals.
        ''' </summary>
        Public Sub DeleteByID(ByVal TheID As Long)
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("DELETE FROM [ProductStock] WHERE [ID]=" & mTheID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub
#End Region
    End Class

End Namespace
