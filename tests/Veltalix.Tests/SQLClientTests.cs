/*
 * Runs Veltalix.Data's SQL Server clients against a catalog named freshly for each run. One test
 * shows WebSQLClient reading its connection string from Conn.ini. The other shows that after a
 * failed command the same OleDB or SQLClient object still runs the next one.
 */
using System;
using System.Data;
using System.IO;
using Veltalix.Data;
using Xunit;

public class SQLClientTests
{
    [Fact]
    public void SQLClientAndWebSQLClientRunOnTheServerStringsCatalog()
    {
        // A new GUID per run keeps catalogs from colliding between runs.
        string serverString = "Data Source=127.0.0.1;Initial Catalog=Shop" + Guid.NewGuid().ToString("N") + ";User Id=sa;Password=x;";
        using (var db = new SQLClient(serverString))
        {
            db.ExecuteNonQuery("create table [Note] ([Text] text)");
            db.NewCmd("insert into [Note] ([Text]) values (@Text)");
            // The value goes in as a parameter, so its apostrophe needs no escaping.
            db.AddParameter("@Text", "it's kept", SqlDbType.NVarChar, 50);
            db.ExecuteNonQuery();
        }
        // WebSQLClient reads its connection string from Conn.ini in the folder above its assembly's, from any current folder.
        string dll = typeof(WebSQLClient).Assembly.Location;
        // Conn.ini goes two directory levels up from the DLL path: the folder above the one
        // holding the assembly.
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(dll)), "Conn.ini"), serverString);
        string cwd = Environment.CurrentDirectory;
        // Moving the current folder to temp proves Conn.ini is found from the assembly's location.
        Environment.CurrentDirectory = Path.GetTempPath();
        try
        {
            using (var web = new WebSQLClient())
            {
                web.ExecuteReader("select [Text] from [Note]");
                Assert.True(web.DataReader.Read());
                Assert.Equal("it's kept", web.DataReader["Text"]);
            }
        }
        finally
        {
            // Restored in finally so later tests run in the original folder.
            Environment.CurrentDirectory = cwd;
        }
    }

    [Fact]
    public void AFailedCommandClosesTheConnectionSoTheSameObjectRunsTheNext()
    {
        using (var ole = new OleDB(TestDatabase.NewDatabase()))
        using (var sql = new SQLClient("Data Source=127.0.0.1;Initial Catalog=Shop" + Guid.NewGuid().ToString("N") + ";User Id=sa;Password=x;"))
        {
            // Each failing insert or select must throw, whether it returns no rows or a reader.
            Assert.ThrowsAny<Exception>(() => ole.ExecuteNonQuery("insert into [Missing] values (1)"));
            Assert.ThrowsAny<Exception>(() => ole.ExecuteReader("select * from [Missing]"));
            // A command that succeeds right after the failures shows the object can still run.
            ole.ExecuteNonQuery("create table [Note] ([Text] text)");
            Assert.ThrowsAny<Exception>(() => sql.ExecuteNonQuery("insert into [Missing] values (1)"));
            Assert.ThrowsAny<Exception>(() => sql.ExecuteReader("select * from [Missing]"));
            sql.ExecuteNonQuery("create table [Note] ([Text] text)");
        }
    }
}
