' Adds date-based loads of Accounts rows to Execution and fills the inherited StructureCollection
' in ascending ID order. GetDatasByDate matches the Date text exactly, while
' GetDatasByDateStartWith matches only its beginning.
Namespace Accounts
Public Class ExecutionExp : Inherits Execution

#Region "实例化过程"

    Public Sub New(ByVal ConnStr As String)
        MyBase.New(ConnStr)
        ' Kept here because the base class field that holds the connection string is private.
        gstrConn = ConnStr
    End Sub

#End Region

#Region "事件方法"

    Private gstrConn As String = ""

#End Region

#Region "普通方法"

    Public Sub GetDatasByDate(ByVal TheDate As String)
        MyBase.StructureCollection.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(gstrConn)
            Dim s_Date As String = New Veltalix.Data.Tables.ClassAccessValue(TheDate).Value
            MyOleDB.NewCmd("select * from [Accounts] where [Date]=" & s_Date & " order by [ID] asc")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                MyBase.StructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub

    Public Sub GetDatasByDateStartWith(ByVal TheDate As String)
        MyBase.StructureCollection.Clear()
        Using MyOleDB As New Veltalix.Data.OleDB(gstrConn)
            ' KeyValue doubles quotes and brackets square brackets but adds no outer quotes, so
            ' "ab" becomes 'ab%', with % as the trailing wildcard.
            Dim s_Date As String = "'" & New Veltalix.Data.Tables.ClassAccessValue(TheDate).KeyValue & "%'"
            MyOleDB.NewCmd("select * from [Accounts] where [Date] like " & s_Date & " order by [ID] asc")
            MyOleDB.ExecuteReader()
            Do While MyOleDB.DataReader.Read
                MyBase.StructureCollection.Add(FillData(MyOleDB.DataReader))
            Loop
        End Using
    End Sub

#End Region

End Class
End Namespace
