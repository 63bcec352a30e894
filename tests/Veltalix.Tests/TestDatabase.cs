using System;
using System.IO;

/// <summary>A fresh database made from the program's schema, and the host's shipped output.</summary>
static class TestDatabase
{
    public static string NewDatabase()
    {
        string file = Path.Combine(Path.GetTempPath(), "Shop-" + Guid.NewGuid().ToString("N") + ".db");
        string conn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + file;
        using (var db = new Veltalix.Data.OleDB(conn))
            db.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data.sql")));
        return conn;
    }

    /// <summary>A copy of the host's output folder, as the build leaves it.</summary>
    public static string HostFolder()
    {
        string built = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../ixvodex/bin/Debug"));
        string copy = Path.Combine(Path.GetTempPath(), "ixvodex-" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        foreach (string f in Directory.GetFiles(built, "*", SearchOption.AllDirectories))
        {
            string target = Path.Combine(copy, f.Substring(built.Length + 1));
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            File.Copy(f, target);
        }
        return copy;
    }
}
