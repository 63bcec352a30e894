' Reads and writes the Product table over OLE DB, building each SQL statement as text. Execution
' holds one Structure as a single-row buffer for GetDataByID, Add and UpdateByID, and one
' StructureCollection that GetDatas refills. Callers read or edit these through the read-only
' properties, then call the method that uses them. Each method opens its own connection from the
' stored string and disposes it before returning. ExecutionExp adds name and keyword lookups into
' the same buffers and rewrites Product.Stock from ProductStock totals.
Imports System.Data.OleDb
Imports Veltalix

Namespace Product
    Public Class Execution
        Inherits Veltalix.Data.Tables.Base
        ''' <summary>
        ''' The Structure property returns this same object, so a caller's edits to it are exactly
        ''' what Add and UpdateByID write.
        ''' </summary>
        Private MyStructure As New Veltalix.Data.Tables.Product.Structure
        Private MyStructureCollection As New Veltalix.Data.Tables.Product.StructureCollection
        Private MyConnStr As String = ""
#Region " 定义 "
        Public Sub New(ByVal ConnStr As String)
            MyConnStr = ConnStr
        End Sub

        Public ReadOnly Property [Structure]() As Veltalix.Data.Tables.Product.Structure
            Get
                Return MyStructure
            End Get
        End Property

        Public ReadOnly Property StructureCollection() As Veltalix.Data.Tables.Product.StructureCollection
            Get
                Return MyStructureCollection
            End Get
        End Property
#End Region

#Region " 方法 "
        ''' <summary>
        ''' Inserts the buffer as a new row; ID is not written and the buffer's ID stays as it was.
        ''' Text from ClassAccessValue.Value goes into the SQL as-is, with no quotes added here.
        ''' Price, PurchasePrice, SafeStock and Stock use the invariant culture, so 12.5 stays 12.5
        ''' where the current culture would write 12,5.
        ''' </summary>
        Public Sub Add()
            Using Conn As New OleDB(MyConnStr)
                Dim mBelong As Double = MyStructure.Belong
                Dim mBelongPath As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.BelongPath)).Value
                Dim mCode As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Code)).Value
                Dim mInitials As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials)).Value
                Dim mName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name)).Value
                Dim mPrice As String = MyStructure.Price.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mPurchasePrice As String = MyStructure.PurchasePrice.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mSafeStock As String = MyStructure.SafeStock.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mStock As String = MyStructure.Stock.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mUnit As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Unit)).Value

                Conn.NewCmd("INSERT INTO [Product] ([Belong],[BelongPath],[Code],[Initials],[Name],[Price],[PurchasePrice],[SafeStock],[Stock],[Unit]) VALUES (" & mBelong & "," & mBelongPath & "," & mCode & "," & mInitials & "," & mName & "," & mPrice & "," & mPurchasePrice & "," & mSafeStock & "," & mStock & "," & mUnit & ")")
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Calls Read itself and copies only the first row, so pass a reader that has not been
        ''' advanced. The target is cleared first, so on an empty result it returns False and holds
        ''' what Clear leaves.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As Veltalix.Data.Tables.Product.Structure) As Boolean
            Dim bolReturn As Boolean = False

            DataStructure.Clear()
            If DataReader.Read() Then
                bolReturn = True
                DataStructure.Belong = (New Veltalix.String((DataReader("Belong").ToString()))).toDouble
                DataStructure.BelongPath = DataReader("BelongPath").ToString()
                DataStructure.Code = DataReader("Code").ToString()
                DataStructure.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
                DataStructure.Initials = DataReader("Initials").ToString()
                DataStructure.Name = DataReader("Name").ToString()
                DataStructure.Price = (New Veltalix.String((DataReader("Price").ToString()))).toDouble
                DataStructure.PurchasePrice = (New Veltalix.String((DataReader("PurchasePrice").ToString()))).toDouble
                DataStructure.SafeStock = (New Veltalix.String((DataReader("SafeStock").ToString()))).toDouble
                DataStructure.Stock = (New Veltalix.String((DataReader("Stock").ToString()))).toDouble
                DataStructure.Unit = DataReader("Unit").ToString()

            End If

            Return bolReturn
        End Function

        ''' <summary>
        ''' Copies the row the reader is already on and never calls Read; a new Structure per call
        ''' keeps list entries independent.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As Veltalix.Data.Tables.Product.Structure
            Dim Values As New Veltalix.Data.Tables.Product.Structure

            Values.Belong = (New Veltalix.String((DataReader("Belong").ToString()))).toDouble
            Values.BelongPath = DataReader("BelongPath").ToString()
            Values.Code = DataReader("Code").ToString()
            Values.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
            Values.Initials = DataReader("Initials").ToString()
            Values.Name = DataReader("Name").ToString()
            Values.Price = (New Veltalix.String((DataReader("Price").ToString()))).toDouble
            Values.PurchasePrice = (New Veltalix.String((DataReader("PurchasePrice").ToString()))).toDouble
            Values.SafeStock = (New Veltalix.String((DataReader("SafeStock").ToString()))).toDouble
            Values.Stock = (New Veltalix.String((DataReader("Stock").ToString()))).toDouble
            Values.Unit = DataReader("Unit").ToString()

            Return Values
        End Function

        ''' <summary>
        ''' True when a row with this ID exists; the buffer is cleared either way.
        ''' </summary>
        Public Function GetDataByID(ByVal TheID As Long) As Boolean
            Dim bolReturn As Boolean = False
            MyStructure.Clear()
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("SELECT * FROM [Product] where [ID]=" & mTheID)
                Conn.ExecuteReader()

                bolReturn = Execution.FillData(Conn.DataReader, MyStructure)
            End Using
            Return bolReturn
        End Function

        Public Sub GetDatas()
            MyStructureCollection.Clear()
            Using Conn As New OleDB(MyConnStr)
                Conn.NewCmd("SELECT * FROM [Product]")
                Conn.ExecuteReader()

                ' The loop does the reading and the copy uses the overload without Read, so no row
                ' is skipped.
                While Conn.DataReader.Read
                    MyStructureCollection.Add(FillData(Conn.DataReader))
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Overwrites every column of the row whose ID equals the buffer's ID, so any field the
        ''' caller did not set is written with whatever the buffer holds; load with GetDataByID
        ''' before editing to keep the others.
        ''' </summary>
        Public Sub UpdateByID()
            Using Conn As New OleDB(MyConnStr)
                Dim mBelong As Double = MyStructure.Belong
                Dim mBelongPath As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.BelongPath)).Value
                Dim mCode As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Code)).Value
                Dim mID As Long = MyStructure.ID
                Dim mInitials As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials)).Value
                Dim mName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name)).Value
                Dim mPrice As String = MyStructure.Price.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mPurchasePrice As String = MyStructure.PurchasePrice.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mSafeStock As String = MyStructure.SafeStock.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mStock As String = MyStructure.Stock.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim mUnit As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Unit)).Value

                Conn.NewCmd("UPDATE [Product] SET [Belong]=" & mBelong & ",[BelongPath]=" & mBelongPath & ",[Code]=" & mCode & ",[Initials]=" & mInitials & ",[Name]=" & mName & ",[Price]=" & mPrice & ",[PurchasePrice]=" & mPurchasePrice & ",[SafeStock]=" & mSafeStock & ",[Stock]=" & mStock & ",[Unit]=" & mUnit & " where [ID]=" & mID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' The buffer and collection are not touched, so they may still hold the deleted row.
        ''' </summary>
        Public Sub DeleteByID(ByVal TheID As Long)
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("DELETE FROM [Product] WHERE [ID]=" & mTheID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub
#End Region
    End Class

    Public Class ExecutionExp
        Inherits Execution
        ''' <summary>
        ''' The base keeps its connection string private, so this copy is what the lookups pass to
        ''' setConn.
        ''' </summary>
        Private gstrConn As String = ""

#Region " 定义 "
        Public Sub New(ByVal ConnStr As String)
            MyBase.New(ConnStr)
            gstrConn = ConnStr
        End Sub
#End Region

#Region " 方法 "
        ''' <summary>
        ''' Exact match on Name; when several products share it, only the first row returned is
        ''' copied into the buffer.
        ''' </summary>
        Public Function GetDataByName(ByVal Name As String) As Boolean
            Dim bolReturn As Boolean = False
            Me.Structure.Clear()
            Using Conn As New OleDB()
                Conn.setConn(gstrConn)
                Dim mName As String = (New Veltalix.Data.Tables.ClassAccessValue(Name)).Value
                Conn.NewCmd("SELECT * FROM [Product] where [Name]=" & mName)
                Conn.ExecuteReader()

                bolReturn = Execution.FillData(Conn.DataReader, Me.Structure)
            End Using
            Return bolReturn
        End Function

        ''' <summary>
        ''' Searches category Name and Initials and product Name, Initials and Code for Key as a
        ''' substring, sorted by product name. The join on Belong = ProductCategory.ID drops
        ''' products whose Belong matches no category. True when at least one row is found.
        ''' </summary>
        Public Function GetDatasByKey(ByVal Key As String) As Boolean
            Dim bolReturn As Boolean = False
            Me.StructureCollection.Clear()
            Using Conn As New OleDB()
                Conn.setConn(gstrConn)
                ' Unlike Value, KeyValue gets its quotes and % wildcards here; if it returns ab
                ' unchanged, the pattern is '%ab%'.
                Dim mKey As String = "'%" & (New Veltalix.Data.Tables.ClassAccessValue(Key)).KeyValue & "%'"
                Conn.NewCmd("select [Product].*,[ProductCategory].[Name] as [BelongName] from [Product],[ProductCategory] where [Product].[Belong]=[ProductCategory].[ID] and ([ProductCategory].Name like " & mKey & " or [ProductCategory].Initials like " & mKey & " or [Product].Name like " & mKey & " or [Product].Initials like " & mKey & " or [Product].Code like " & mKey & ") order by [Product].[Name] asc")
                Conn.ExecuteReader()
                While Conn.DataReader.Read
                    Dim tmpData As Veltalix.Data.Tables.Product.Structure = Execution.FillData(Conn.DataReader)
                    ' BelongName exists only in the join, so it is set through the Structure's
                    ' string indexer after FillData.
                    tmpData("BelongName") = Conn.DataReader("BelongName").ToString()
                    Me.StructureCollection.Add(tmpData)
                    bolReturn = True
                End While
            End Using
            Return bolReturn
        End Function

        ''' <summary>
        ''' Sets Stock to total In minus total Out over this product's ProductStock rows, ignoring
        ''' the old value: In rows of 30 and 10 with an Out row of 12 give 40 - 12 = 28.
        ''' </summary>
        Public Sub StockRecalculatedByID(ByVal TheID As Long)
            Dim dblStock As Double = 0
            Using Conn As New OleDB()
                Conn.setConn(gstrConn)

                ' TheID is quoted, so ProductID is compared as text, the form in which
                ' ProductStock's structure keeps it.
                Conn.NewCmd("Select sum([In]) as AllIn,sum([Out]) as AllOut from [ProductStock] where ProductID='" & TheID & "'")
                Conn.ExecuteReader()
                ' With no row, dblStock stays 0 and Stock is written as 0.
                If Conn.DataReader.Read() Then
                    dblStock = Veltalix.String.Source(Conn.DataReader("AllIn").ToString()).toDouble - Veltalix.String.Source(Conn.DataReader("AllOut").ToString()).toDouble
                End If
            End Using

            Using Conn As New OleDB()
                Conn.setConn(gstrConn)

                ' The invariant culture keeps a fractional total such as 27.5 in dot form.
                Conn.NewCmd("Update [Product] set Stock=" & dblStock.ToString(Globalization.CultureInfo.InvariantCulture) & " where ID=" & TheID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub
#End Region
    End Class
End Namespace
