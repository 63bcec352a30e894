// Stand-in for the database engines behind System.Data.OleDb (the Access edition's Jet and the
// SQL Server edition's "Provider=sqloledb") and behind System.Data.SqlClient: Mono implements no
// OleDb, and neither Jet nor SQL Server can be had here. It hands every command on to SQLite
// through Mono.Data.Sqlite. Its files are compiled into Veltalix.Data, where a source type wins
// over the framework's. A connection string names a SQLite file: the Jet "Data Source" path
// (with '\' turned into '/'), or, for a server string, "<Initial Catalog>.db" beside the program.
using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace DataEngine
{
    /// <summary>What the OleDb and SqlClient stand-ins share: one SQLite connection.</summary>
    public abstract class EngineConnection : IDisposable
    {
        internal readonly SqliteConnection Inner;

        protected EngineConnection(string connectionString)
        {
            ConnectionString = connectionString;
            Inner = new SqliteConnection("Data Source=" + FileOf(connectionString));
        }

        public string ConnectionString { get; private set; }

        public void Open() { Inner.Open(); }

        public void Close() { Inner.Close(); }

        public void Dispose() { Inner.Dispose(); }

        /// <summary>The SQLite file that a Jet or server connection string names.</summary>
        public static string FileOf(string connectionString)
        {
            string source = null, catalog = null;
            foreach (string part in connectionString.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq < 0) continue;
                string key = part.Substring(0, eq).Trim().ToLowerInvariant();
                string value = part.Substring(eq + 1).Trim();
                if (key == "data source") source = value;
                if (key == "initial catalog" || key == "database") catalog = value;
            }
            if (catalog != null)
                return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, catalog + ".db");
            return (source ?? "").Replace('\\', '/');
        }
    }

    /// <summary>A command with named parameters, its text translated from Jet's dialect.</summary>
    public abstract class EngineCommand : IDisposable
    {
        static readonly Regex Top = new Regex(@"^\s*select\s+top\s+(\d+)\s+", RegexOptions.IgnoreCase);
        static readonly Regex LikePattern = new Regex(@"\blike\s+'(?:[^']|'')*'", RegexOptions.IgnoreCase);
        static readonly Regex OneCharacterGroup = new Regex(@"\[(.)\]");

        internal readonly SqliteCommand Inner = new SqliteCommand();

        public string CommandText { get; set; }

        protected abstract EngineConnection EngineConnection { get; }

        /// <summary>
        /// SQLite has no TOP n: it becomes LIMIT n. Nor has its LIKE Jet's character groups: a group of one
        /// character in a LIKE pattern, as Jet's escapes of [ and ] ("[[]", "[]]"), becomes that character.
        /// </summary>
        public static string Translate(string sql)
        {
            sql = LikePattern.Replace(sql, like => OneCharacterGroup.Replace(like.Value, "$1"));
            Match m = Top.Match(sql);
            return m.Success ? "select " + sql.Substring(m.Length) + " limit " + m.Groups[1].Value : sql;
        }

        internal SqliteCommand Prepare()
        {
            Inner.Connection = EngineConnection.Inner;
            Inner.CommandText = Translate(CommandText);
            return Inner;
        }

        public int ExecuteNonQuery()
        {
            return Prepare().ExecuteNonQuery();
        }

        public void Dispose() { Inner.Dispose(); }
    }

    /// <summary>A forward-only reader whose values read as the engines' did.</summary>
    public abstract class EngineReader : IDisposable
    {
        readonly SqliteDataReader _inner;

        internal EngineReader(SqliteDataReader inner)
        {
            _inner = inner;
        }

        public bool Read() { return _inner.Read(); }

        public object this[string name] { get { return _inner[name]; } }

        public bool IsClosed { get { return _inner.IsClosed; } }

        public void Close() { _inner.Close(); }

        public void Dispose() { _inner.Dispose(); }
    }
}
