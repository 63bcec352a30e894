Imports System.IO

''' <summary>A fresh database made from the program's schema, as the build makes it.</summary>
Friend Module TestDatabase
    Friend Function NewDatabase() As String
        Dim dbFile As String = Path.Combine(Path.GetTempPath(), "Shop-" & Guid.NewGuid().ToString("N") & ".db")
        Dim conn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbFile
        Using db As New Veltalix.Data.OleDB(conn)
            db.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data.sql")))
        End Using
        Return conn
    End Function
End Module
