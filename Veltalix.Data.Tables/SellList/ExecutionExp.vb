' Loads one SellList row by its Code into the inherited Structure, keeping its own copy of the
' connection string because the base field is private. Only the first matching row is read, and
' True means one was found.
Namespace SellList
Public Class ExecutionExp : Inherits Execution
    Private gstrConn As String = ""
    Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        gstrConn = ConnStr
    End Sub
    Public Function GetDataByCode(ByVal TheCode As String) As Boolean
        Dim TheListHasItems As Boolean = False
        Me.Structure.Clear()
        Using MyOleDB As New OleDB
            MyOleDB.setConn(gstrConn)
            Dim Code As String = New ClassAccessValue(TheCode).Value
            MyOleDB.NewCmd("SELECT * FROM [SellList] where [Code]=" & Code)
            MyOleDB.ExecuteReader()
            TheListHasItems = FillData(MyOleDB.DataReader, Me.Structure)
        End Using
        Return TheListHasItems
    End Function
End Class
End Namespace
