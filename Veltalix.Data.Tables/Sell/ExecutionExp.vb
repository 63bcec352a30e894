' Adds lookup and deletion by SellCode to the Sell table class, filling the inherited Structure
' and StructureCollection.
Namespace Sell
Public Class ExecutionExp : Inherits Execution
    ''' <summary>
    ''' Needed because the base class keeps its connection string private.
    ''' </summary>
    Private gstrConn As String = ""
    Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        gstrConn = ConnStr
    End Sub
    ''' <summary>
    ''' Removes every line of a ticket; True when it had any.
    ''' </summary>
    Public Function DeleteByCode(ByVal TheCode As String) As Boolean
        Dim TheListHasItems As Boolean = False
        Me.Structure.Clear()
        Using MyOleDB As New Data.OleDB
            MyOleDB.setConn(gstrConn)
            Dim Code As String = New ClassAccessValue(TheCode).Value
            ' The SELECT runs before the DELETE, so Structure keeps the first matching line after
            ' the rows are gone. The SELECT splices in the ClassAccessValue text, while the DELETE
            ' passes the raw code as a parameter.
            MyOleDB.NewCmd("SELECT * FROM [Sell] where [SellCode]=" & Code)
            MyOleDB.ExecuteReader()
            TheListHasItems = FillData(MyOleDB.DataReader, Me.Structure)
        End Using
        Using MyOleDB As New Data.OleDB(gstrConn)
            MyOleDB.NewCmd("DELETE FROM [Sell] where [SellCode]=@SellCode")
            MyOleDB.AddParameter("@SellCode", TheCode)
            MyOleDB.ExecuteNonQuery()
        End Using
        Return TheListHasItems
    End Function
    Public Sub GetDatasByCode(ByVal TheCode As String)
        Me.StructureCollection.Clear()
        Using MyOleDB As New Data.OleDB(gstrConn)
            Dim Code As String = New ClassAccessValue(TheCode).Value
            ' Rows come back in ascending ID order and replace the whole collection.
            MyOleDB.NewCmd("select * from [Sell] where [SellCode]=" & Code & " order by [ID] asc")
            MyOleDB.ExecuteReader()
            While (MyOleDB.DataReader.Read)
                Me.StructureCollection.Add(Execution.FillData(MyOleDB.DataReader))
            End While
        End Using
    End Sub
End Class
End Namespace
