// Stand-in for System.Data.OleDb on SQLite: see Engine.cs.
using System;
using System.Data;
using DataEngine;

namespace System.Data.OleDb
{
    public sealed class OleDbConnection : EngineConnection
    {
        public OleDbConnection(string connectionString) : base(connectionString) { }

        /// <summary>The tables (restriction 3 "TABLE") or one table's columns (restriction 2).</summary>
        public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
        {
            DataTable result = new DataTable();
            // Restrictions are ignored for tables, and any schema guid other than Tables is read
            // as columns; the real provider filters by the restrictions and returns more columns,
            // such as TABLE_TYPE.
            if (schema == OleDbSchemaGuid.Tables)
            {
                result.Columns.Add("TABLE_NAME");
                using (var cmd = Inner.CreateCommand())
                {
                    cmd.CommandText = "select name from sqlite_master where type='table'";
                    using (var r = cmd.ExecuteReader())
                        while (r.Read()) result.Rows.Add(r.GetString(0));
                }
            }
            else
            {
                result.Columns.Add("TABLE_NAME");
                result.Columns.Add("COLUMN_NAME");
                string table = Convert.ToString(restrictions[2]);
                using (var cmd = Inner.CreateCommand())
                {
                    cmd.CommandText = "pragma table_info([" + table.Replace("]", "]]") + "])";
                    using (var r = cmd.ExecuteReader())
                        while (r.Read()) result.Rows.Add(table, r["name"]);
                }
            }
            return result;
        }
    }

    public static class OleDbSchemaGuid
    {
        public static readonly Guid Tables = new Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d");
        public static readonly Guid Columns = new Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d");
    }

    public sealed class OleDbCommand : EngineCommand
    {
        public OleDbCommand(string sql, OleDbConnection connection)
        {
            CommandText = sql;
            Connection = connection;
            Parameters = new OleDbParameterCollection(Inner);
        }

        public OleDbConnection Connection { get; set; }

        public OleDbParameterCollection Parameters { get; private set; }

        protected override EngineConnection EngineConnection { get { return Connection; } }

        public OleDbDataReader ExecuteReader(CommandBehavior behavior)
        {
            return new OleDbDataReader(Prepare().ExecuteReader(behavior));
        }

        public OleDbDataReader ExecuteReader()
        {
            return ExecuteReader(CommandBehavior.Default);
        }
    }

    public sealed class OleDbParameterCollection
    {
        readonly Mono.Data.Sqlite.SqliteCommand _cmd;

        internal OleDbParameterCollection(Mono.Data.Sqlite.SqliteCommand cmd) { _cmd = cmd; }

        public void AddWithValue(string name, object value)
        {
            // Binds by name in SQLite, whereas real OleDb binds by position to ? markers and
            // ignores the name; it also returns nothing here.
            _cmd.Parameters.AddWithValue(name, value);
        }
    }

    public sealed class OleDbDataReader : EngineReader
    {
        internal OleDbDataReader(Mono.Data.Sqlite.SqliteDataReader inner) : base(inner) { }
    }
}
