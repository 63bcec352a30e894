' Adds a load of all AccountsCategory rows, sorted by Code, into the inherited
' StructureCollection.
Namespace AccountsCategory
Public Class ExecutionExp : Inherits Execution

#Region "实例化过程"
    Public Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        ' Needed because the base class keeps its connection string private.
        gstrConn = ConnStr
    End Sub
#End Region

#Region "事件方法"

    Private gstrConn As String = ""

#End Region

#Region "普通方法"

    Public Sub GetDatasOrderCode()
        Me.StructureCollection.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(gstrConn)
            MyOleDB.NewCmd("SELECT * FROM [AccountsCategory] order by [code] asc")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                ' Read has already put the reader on this row, so the overload without a structure
                ' argument is used.
                Me.StructureCollection.Add(Execution.FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub

#End Region

End Class
End Namespace
