// Stand-in for System.Data.SqlClient on SQLite: see Engine.cs.
using System.Data;
using DataEngine;

namespace System.Data.SqlClient
{
    public sealed class SqlConnection : EngineConnection
    {
        public SqlConnection(string connectionString) : base(connectionString) { }
    }

    public sealed class SqlCommand : EngineCommand
    {
        public SqlCommand(string sql, SqlConnection connection)
        {
            CommandText = sql;
            Connection = connection;
            Parameters = new SqlParameterCollection(Inner);
        }

        public SqlConnection Connection { get; set; }

        public SqlParameterCollection Parameters { get; private set; }

        protected override EngineConnection EngineConnection { get { return Connection; } }

        public SqlDataReader ExecuteReader(CommandBehavior behavior)
        {
            return new SqlDataReader(Prepare().ExecuteReader(behavior));
        }
    }

    public sealed class SqlParameterCollection
    {
        readonly Mono.Data.Sqlite.SqliteCommand _cmd;

        internal SqlParameterCollection(Mono.Data.Sqlite.SqliteCommand cmd) { _cmd = cmd; }

        public int Count { get { return _cmd.Parameters.Count; } }

        public SqlParameter this[int index] { get { return new SqlParameter(_cmd.Parameters[index]); } }

        public SqlParameter Add(string name, SqlDbType type)
        {
            // The SqlDbType is ignored and every parameter gets DbType.Object, unlike SqlClient,
            // which gives it the named type.
            var p = _cmd.Parameters.Add(name, DbType.Object);
            return new SqlParameter(p);
        }

        public SqlParameter Add(string name, SqlDbType type, int size)
        {
            // The size is dropped as well.
            return Add(name, type);
        }
    }

    public sealed class SqlParameter
    {
        readonly Mono.Data.Sqlite.SqliteParameter _inner;

        internal SqlParameter(Mono.Data.Sqlite.SqliteParameter inner) { _inner = inner; }

        public object Value
        {
            get { return _inner.Value; }
            set { _inner.Value = value; }
        }
    }

    public sealed class SqlDataReader : EngineReader
    {
        internal SqlDataReader(Mono.Data.Sqlite.SqliteDataReader inner) : base(inner) { }
    }
}
