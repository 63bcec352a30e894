Imports System.Data.OleDb
''' <summary>The AccountsCategory table as the ledger screens read it.</summary>
Public Class ClsAccountsCategory : Inherits Base

    Public ReadOnly Property StructureCollection As New AccountsCategory.StructureCollection

    ''' <summary>Lists the rows that the caller's command selects.</summary>
    Public Sub GetDatas(ByVal Command As OleDbCommand)
        StructureCollection.Clear()
        Setting.Read(Command, Sub(Reader) StructureCollection.Add(AccountsCategory.Execution.FillData(Reader)))
    End Sub

End Class
