/*
 * Wraps one OLE DB connection, one current command and the last reader, so callers can build a
 * command, add parameters and run it as a reader or a non-query. setConn, called directly or
 * through the SQL Server and Access string builders, must run before any execute or schema method,
 * because each of those opens Conn itself. Non-query runs open and close the connection around
 * each call. A reader run leaves the connection open, tied to the reader through
 * CommandBehavior.CloseConnection, and Dispose closes whatever reader and connection remain.
 */
using System;
using System.Data;
using System.Data.OleDb;
namespace Veltalix.Data
{
    public class OleDB : IDisposable
    {
        #region 参数
        /// <summary>
        /// Last reader from ExecuteReader; it keeps Conn open until the caller closes it or Dispose
        /// runs.
        /// </summary>
        OleDbDataReader Reader;
        /// <summary>
        /// Current command, built by NewCmd or the SQL overloads and reused by the parameterless
        /// execute methods, so parameters from AddParameter apply to the next parameterless call.
        /// </summary>
        OleDbCommand SQLCmd;
        string myConnStr = "";
        OleDbConnection Conn = null;
        #endregion

        #region 构造函数
        public OleDB()
        {
            Reader = null;
        }
        public OleDB(string ConnStr)
        {
            Reader = null;
            setConn(ConnStr);
        }
        #endregion

        #region 属性
        public OleDbCommand Command
        {
            get { return SQLCmd; }
            set { SQLCmd = value; }
        }
        public void setConn(string ConnStr)
        {
            myConnStr = ConnStr;
            // Each call makes a new, unopened connection; a command built earlier keeps the
            // previous one, so call NewCmd after setConn.
            Conn = new OleDbConnection(myConnStr);
        }
        public void setSQLServerConn(string Server, string DBName, string User, string Password)
        {
            // Builds a sqloledb string with user and password login and hands it to setConn.
            setConn("Provider=sqloledb; " +
                "Data Source=" + Server + "; " +
                "Initial Catalog=" + DBName + "; " +
                "User Id=" + User + "; " +
                "Password=" + Password + ";");
        }
        public void setAccessConn(string DataSource, string Password)
        {
            // Defaults to the Jet 4.0 provider; the three-argument overload lets callers name
            // another provider.
            setAccessConn("Microsoft.Jet.OLEDB.4.0", DataSource, Password);
        }
        public void setAccessConn(string Provider, string DataSource, string Password)
        {
            // The password goes into the Jet database password property, which is needed to open a
            // password-protected Access file.
            setConn("Provider=" + Provider + ";" +
                "data source=" + DataSource + ";" +
                "Jet OLEDB:Database Password=" + Password);
        }
        public OleDbConnection Connection
        {
            get { return Conn; }
        }
        public string ConnStr
        {
            get { return myConnStr; }
        }
        public OleDbDataReader DataReader
        {
            get { return Reader; }
        }
        public void NewCmd(String SQL)
        {
            // Binds the new command to the current Conn and drops any parameters added to the
            // previous command.
            SQLCmd = new OleDbCommand(SQL, Conn);
        }
        public void AddParameter(string PName, object PValue)
        {
            // AddWithValue infers the type from the value; OLE DB binds parameters by position,
            // not by name, so calls must follow the order of the ? placeholders.
            SQLCmd.Parameters.AddWithValue(PName, PValue);
        }
        #endregion

        #region 方法
        /// <summary>
        /// 使用已建立的 SQLCmd 命令
        /// </summary>
        public void ExecuteReader()
        {
            // A failed Open throws before the try; if creating the reader fails, the connection is
            // closed and the exception rethrown.
            Conn.Open();
            try { Reader = SQLCmd.ExecuteReader(CommandBehavior.CloseConnection); }
            catch { Conn.Close(); throw; }
        }
        /// <summary>
        /// 重新另外使用新的 SQL 命令重建 SQLCmd 命令
        /// </summary>
        public void ExecuteReader(string SQL)
        {
            Conn.Open();
            // Replaces SQLCmd, so parameters added beforehand are discarded.
            SQLCmd = new OleDbCommand(SQL, Conn);
            try { Reader = SQLCmd.ExecuteReader(CommandBehavior.CloseConnection); }
            catch { Conn.Close(); throw; }
        }
        /// <summary>
        /// 使用已建立的 SQLCmd 命令
        /// </summary>
        public void ExecuteNonQuery()
        {
            Conn.Open();
            // finally closes the connection whether or not the command throws; no row count is
            // returned.
            try { SQLCmd.ExecuteNonQuery(); }
            finally { Conn.Close(); }
        }
        /// <summary>
        /// 重新另外使用新的 SQL 命令重建 SQLCmd 命令
        /// </summary>
        public void ExecuteNonQuery(string SQL)
        {
            Conn.Open();
            SQLCmd = new OleDbCommand(SQL, Conn);
            try { SQLCmd.ExecuteNonQuery(); }
            finally { Conn.Close(); }
        }
        /// <summary>
        /// 判断是否相同表格已存在
        /// </summary>
        public bool TableExists(string tabName)
        {
            bool result = false;
            Conn.Open();
            tabName = tabName.ToLower();
            // Only the TABLE_TYPE restriction is set, so every user table comes back and the name
            // is matched here, case-insensitively, by lowering both sides.
            DataTable Tab = Conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
            if (Tab != null)
            {
                // Finds the TABLE_NAME column by caption, then scans its rows; break leaves only
                // the inner loop.
                for (int i = 0; i < Tab.Columns.Count; i++)
                {
                    if (Tab.Columns[i].Caption == "TABLE_NAME")
                    {
                        for (int j = 0; j < Tab.Rows.Count; j++)
                        {
                            if (Tab.Rows[j][i].ToString().ToLower() == tabName)
                            {
                                result = true;
                                break;
                            }
                        }
                    }
                }
            }
            Conn.Close();
            return result;
        }
        /// <summary>
        /// 判断表格中是否已存在相同字段
        /// </summary>
        public bool ColumnExists(string tabName,string colName)
        {
            bool result = false;
            Conn.Open();
            tabName = tabName.ToLower();
            if (colName != null) colName = colName.ToLower();
            // The third restriction is the table name, so only that table's columns return. A null
            // colName never matches, because ToString().ToLower() yields a string.
            DataTable Tab = Conn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, new object[] { null, null, tabName, null });
            if (Tab != null)
            {
                for (int j = 0; j < Tab.Rows.Count; j++)
                {
                    if (Tab.Rows[j]["COLUMN_NAME"].ToString().ToLower() == colName)
                    {
                        result = true;
                        break;
                    }
                }
            }
            Conn.Close();
            return result;
        }
        #endregion

        #region IDisposable 成员

        public void Dispose()
        {
            // The reader is closed first; through CloseConnection that also closes Conn, and
            // closing an already closed connection again has no effect.
            if (Reader != null)
            {
                if (!Reader.IsClosed) Reader.Close();
                Reader.Dispose();
            }
            if (Conn != null)
            {
                Conn.Close();
                Conn.Dispose();
            }
        }

        #endregion
    }
}
