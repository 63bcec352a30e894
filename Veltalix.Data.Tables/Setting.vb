Imports System.Data.OleDb
''' <summary>The connection that ClsAccounts and ClsAccountsCategory work on.</summary>
Public Class Setting

    Private Shared MyConnStr As String = ""

    Public Shared Sub SetConnStr(ByVal ConnStr As String)
        MyConnStr = ConnStr
    End Sub

    Friend Shared ReadOnly Property ConnStr As String
        Get
            Return MyConnStr
        End Get
    End Property

    ''' <summary>
    ''' Runs the caller's command on its own connection, or on this one when it has none, and hands
    ''' each row to Fill.
    ''' </summary>
    Friend Shared Sub Read(ByVal Command As OleDbCommand, ByVal Fill As Action(Of OleDbDataReader))
        If Command.Connection Is Nothing Then Command.Connection = New OleDbConnection(MyConnStr)
        Command.Connection.Open()
        Using Reader As OleDbDataReader = Command.ExecuteReader()
            Do While Reader.Read
                Fill(Reader)
            Loop
        End Using
        Command.Connection.Close()
    End Sub

End Class
