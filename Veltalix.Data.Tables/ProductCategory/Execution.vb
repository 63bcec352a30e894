' Reads and writes the ProductCategory table over OLE DB with the same layout as the Product code:
' one Structure buffer shared by GetDataByID, Add and UpdateByID, one StructureCollection refilled
' by GetDatas, and a connection opened and disposed inside every call.
' Product.ExecutionExp.GetDatasByKey joins Product.Belong to this table's ID. ExecutionExp here
' lists the categories whose Belong or BelongPath equals a given value.
Imports System.Data.OleDb
Imports Veltalix

Namespace ProductCategory
    Public Class Execution
        Inherits Veltalix.Data.Tables.Base
        ''' <summary>
        ''' Edited through the Structure property before Add or UpdateByID, and overwritten by
        ''' GetDataByID.
        ''' </summary>
        Private MyStructure As New Veltalix.Data.Tables.ProductCategory.Structure
        Private MyStructureCollection As New Veltalix.Data.Tables.ProductCategory.StructureCollection
        Private MyConnStr As String = ""
#Region " 定义 "
        Public Sub New(ByVal ConnStr As String)
            MyConnStr = ConnStr
        End Sub

        Public ReadOnly Property [Structure]() As Veltalix.Data.Tables.ProductCategory.Structure
            Get
                Return MyStructure
            End Get
        End Property

        Public ReadOnly Property StructureCollection() As Veltalix.Data.Tables.ProductCategory.StructureCollection
            Get
                Return MyStructureCollection
            End Get
        End Property
#End Region

#Region " 方法 "
        ''' <summary>
        ''' Inserts Belong, BelongPath, Initials and Name from the buffer. ID is not written and the
        ''' buffer's ID is not refreshed, so the new row's ID is only seen after a reload.
        ''' </summary>
        Public Sub Add()
            Using Conn As New OleDB(MyConnStr)
                Dim mBelong As Double = MyStructure.Belong
                Dim mBelongPath As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.BelongPath)).Value
                Dim mInitials As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials)).Value
                Dim mName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name)).Value

                Conn.NewCmd("INSERT INTO [ProductCategory] ([Belong],[BelongPath],[Initials],[Name]) VALUES (" & mBelong & "," & mBelongPath & "," & mInitials & "," & mName & ")")
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Advances the reader once and copies that single row; an empty result leaves the target
        ''' cleared and returns False.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader, ByVal DataStructure As Veltalix.Data.Tables.ProductCategory.Structure) As Boolean
            Dim bolReturn As Boolean = False

            DataStructure.Clear()
            If DataReader.Read() Then
                bolReturn = True
                DataStructure.Belong = (New Veltalix.String((DataReader("Belong").ToString()))).toDouble
                DataStructure.BelongPath = DataReader("BelongPath").ToString()
                DataStructure.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
                DataStructure.Initials = DataReader("Initials").ToString()
                DataStructure.Name = DataReader("Name").ToString()

            End If

            Return bolReturn
        End Function

        ''' <summary>
        ''' Expects the reader to be on a row already, as in the Read loops below, and builds a
        ''' fresh Structure from it.
        ''' </summary>
        Public Shared Function FillData(ByVal DataReader As OleDbDataReader) As Veltalix.Data.Tables.ProductCategory.Structure
            Dim Values As New Veltalix.Data.Tables.ProductCategory.Structure

            Values.Belong = (New Veltalix.String((DataReader("Belong").ToString()))).toDouble
            Values.BelongPath = DataReader("BelongPath").ToString()
            Values.ID = (New Veltalix.String((DataReader("ID").ToString()))).toLong
            Values.Initials = DataReader("Initials").ToString()
            Values.Name = DataReader("Name").ToString()

            Return Values
        End Function

        ''' <summary>
        ''' Clears the buffer before querying, so a missing ID leaves no stale category behind;
        ''' returns whether a row was found.
        ''' </summary>
        Public Function GetDataByID(ByVal TheID As Long) As Boolean
            Dim bolReturn As Boolean = False
            MyStructure.Clear()
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("SELECT * FROM [ProductCategory] where [ID]=" & mTheID)
                Conn.ExecuteReader()

                bolReturn = Execution.FillData(Conn.DataReader, MyStructure)
            End Using
            Return bolReturn
        End Function

        Public Sub GetDatas()
            ' Cleared first so repeated loads replace the list rather than grow it.
            MyStructureCollection.Clear()
            Using Conn As New OleDB(MyConnStr)
                Conn.NewCmd("SELECT * FROM [ProductCategory]")
                Conn.ExecuteReader()

                While Conn.DataReader.Read
                    MyStructureCollection.Add(FillData(Conn.DataReader))
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Every column is overwritten from the buffer for the row whose ID equals its ID; changing
        ''' Belong or BelongPath here does not touch rows that refer to this category.
        ''' </summary>
        Public Sub UpdateByID()
            Using Conn As New OleDB(MyConnStr)
                Dim mBelong As Double = MyStructure.Belong
                Dim mBelongPath As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.BelongPath)).Value
                Dim mID As Long = MyStructure.ID
                Dim mInitials As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Initials)).Value
                Dim mName As String = (New Veltalix.Data.Tables.ClassAccessValue(MyStructure.Name)).Value

                Conn.NewCmd("UPDATE [ProductCategory] SET [Belong]=" & mBelong & ",[BelongPath]=" & mBelongPath & ",[Initials]=" & mInitials & ",[Name]=" & mName & " where [ID]=" & mID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Only this row is removed; Product rows whose Belong pointed to it are left unchanged,
        ''' and GetDatasByKey then leaves them out of its join.
        ''' </summary>
        Public Sub DeleteByID(ByVal TheID As Long)
            Using Conn As New OleDB(MyConnStr)
                Dim mTheID As Long = TheID
                Conn.NewCmd("DELETE FROM [ProductCategory] WHERE [ID]=" & mTheID)
                Conn.ExecuteNonQuery()
            End Using
        End Sub
#End Region
    End Class

    Public Class ExecutionExp
        Inherits Execution
        ''' <summary>
        ''' Copy of the connection string, since the base keeps its own private.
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
        ''' Exact equality, not LIKE, so a row matches only when its whole BelongPath text equals
        ''' the argument.
        ''' </summary>
        Public Sub GetDatasByBelongPath(ByVal BelongPath As String)
            Me.StructureCollection.Clear()
            Using Conn As New OleDB()
                Conn.setConn(gstrConn)
                Dim mBelongPath As String = (New Veltalix.Data.Tables.ClassAccessValue(BelongPath)).Value
                Conn.NewCmd("SELECT * FROM [ProductCategory] where [BelongPath]=" & mBelongPath)
                Conn.ExecuteReader()

                While Conn.DataReader.Read
                    Me.StructureCollection.Add(Execution.FillData(Conn.DataReader))
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Lists rows whose Belong equals BelongID; the collection is emptied first, so no match
        ''' leaves it empty.
        ''' </summary>
        Public Sub GetDatasByBelong(ByVal BelongID As Long)
            Me.StructureCollection.Clear()
            Using Conn As New OleDB()
                Conn.setConn(gstrConn)
                Conn.NewCmd("SELECT * FROM [ProductCategory] where [Belong]=" & BelongID)
                Conn.ExecuteReader()

                While Conn.DataReader.Read
                    Me.StructureCollection.Add(Execution.FillData(Conn.DataReader))
                End While
            End Using
        End Sub

#End Region
    End Class
End Namespace
