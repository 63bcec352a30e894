' Exposes Accounts rows to the screens with every amount as text, converting through
' Accounts.Execution in both directions. GetDatas turns the loaded Double amounts into strings,
' and Add parses the strings back before inserting.
Imports System.Data.OleDb
''' <summary>The Accounts table as the ledger screens read it, amounts as text.</summary>
Public Class ClsAccounts : Inherits Base

    Public Class Item
        Public Property ID As Long
        Public Property [Date] As String = ""
        Public Property Category As String = ""
        Public Property Summary As String = ""
        Public Property Income As String = ""
        Public Property Outlay As String = ""
        Public Property Remarks As String = ""
        Public Property Receipt As String = ""
        Public Property Time As String = ""
    End Class

    ''' <summary>
    ''' One Item for the lifetime of the instance. Callers set its fields before calling Add.
    ''' </summary>
    Public ReadOnly Property [Structure] As New Item

    Public ReadOnly Property StructureCollection As New List(Of Item)

    ''' <summary>Lists the rows that the caller's command selects.</summary>
    Public Sub GetDatas(ByVal Command As OleDbCommand)
        StructureCollection.Clear()
        ' The single-argument FillData doesn't advance the reader, so each callback reads whatever
        ' row Setting.Read is currently on.
        Setting.Read(Command, Sub(Reader)
                                  Dim Row As Accounts.Structure = Accounts.Execution.FillData(Reader)
                                  StructureCollection.Add(New Item With {.ID = Row.ID, .Date = Row.Date, .Category = Row.Category, .Summary = Row.Summary,
                                      .Income = Row.Income.ToString, .Outlay = Row.Outlay.ToString, .Remarks = Row.Remarks, .Receipt = Row.Receipt, .Time = Row.Time})
                              End Sub)
    End Sub

    ''' <summary>Adds Structure as a new row.</summary>
    Public Sub Add()
        Using Table As New Accounts.Execution(Setting.ConnStr)
            With Table.Structure
                .Date = [Structure].Date
                .Category = [Structure].Category
                .Summary = [Structure].Summary
                ' Income and Outlay are parsed back to Double here. ID isn't copied, because Add
                ' lets the database assign it.
                .Income = New Veltalix.String([Structure].Income).toDouble
                .Outlay = New Veltalix.String([Structure].Outlay).toDouble
                .Remarks = [Structure].Remarks
                .Receipt = [Structure].Receipt
                .Time = [Structure].Time
            End With
            Table.Add()
        End Using
    End Sub

End Class
