/*
 * Gives the same pattern over SqlClient: one SQL Server connection, one current command and the
 * last reader. setConn must run before NewCmd or any execute call, and AddParameter adds to the
 * command that NewCmd or an SQL overload built. Non-query runs open and close the connection each
 * time, while a reader keeps it open until the reader is closed, through
 * CommandBehavior.CloseConnection.
 */
using System;
using System.Data.SqlClient;
using System.Data;
namespace Veltalix.Data
{
    public class SQLClient : IDisposable
    {
        #region 参数
        System.Data.SqlClient.SqlDataReader Reader;
        System.Data.SqlClient.SqlCommand SQLCmd;
        string myConnStr = "";
        SqlConnection Conn = null;
        #endregion

        #region 构造函数
        public SQLClient()
        {
            Reader = null;
        }
        public SQLClient(string ConnStr)
        {
            Reader = null;
            setConn(ConnStr);
        }
        #endregion

        #region 属性
        public void setConn(string ConnStr)
        {
            myConnStr = ConnStr;
            Conn = new SqlConnection(myConnStr);
        }
        public string ConnStr
        {
            get { return myConnStr; }
        }
        public SqlDataReader DataReader
        {
            get { return Reader; }
        }
        public void NewCmd(String SQL)
        {
            SQLCmd = new SqlCommand(SQL, Conn);
        }
        public void AddParameter(String PName, Object PValue, SqlDbType PType)
        {
            // Add appends, so the last entry is the parameter just added; SqlClient binds by name,
            // so PName must match the name used in the SQL.
            SQLCmd.Parameters.Add(PName, PType);
            SQLCmd.Parameters[SQLCmd.Parameters.Count - 1].Value = PValue;
        }
        public void AddParameter(String PName, Object PValue, SqlDbType PType, int pSize)
        {
            // pSize sets the parameter's size, as used for string and binary types.
            SQLCmd.Parameters.Add(PName, PType, pSize);
            SQLCmd.Parameters[SQLCmd.Parameters.Count - 1].Value = PValue;
        }
        #endregion

        #region 方法
        /// <summary>
        /// 使用已建立的 SQLCmd 命令
        /// </summary>
        public void ExecuteReader()
        {
            Conn.Open();
            // If the reader cannot be created, the connection is closed before rethrowing; on
            // success it closes when Reader does.
            try { Reader = SQLCmd.ExecuteReader(CommandBehavior.CloseConnection); }
            catch { Conn.Close(); throw; }
        }
        /// <summary>
        /// 重新另外使用新的 SQL 命令重建 SQLCmd 命令
        /// </summary>
        public void ExecuteReader(string SQL)
        {
            Conn.Open();
            // Replaces the current command, so parameters added earlier are dropped.
            SQLCmd = new SqlCommand(SQL, Conn);
            try { Reader = SQLCmd.ExecuteReader(CommandBehavior.CloseConnection); }
            catch { Conn.Close(); throw; }
        }
        /// <summary>
        /// 使用已建立的 SQLCmd 命令
        /// </summary>
        public void ExecuteNonQuery()
        {
            Conn.Open();
            // Closing in finally makes each call self-contained; the affected-row count is
            // discarded.
            try { SQLCmd.ExecuteNonQuery(); }
            finally { Conn.Close(); }
        }
        /// <summary>
        /// 重新另外使用新的 SQL 命令重建 SQLCmd 命令
        /// </summary>
        public void ExecuteNonQuery(string SQL)
        {
            Conn.Open();
            SQLCmd = new SqlCommand(SQL, Conn);
            try { SQLCmd.ExecuteNonQuery(); }
            finally { Conn.Close(); }
        }
        #endregion

        #region IDisposable 成员

        public void Dispose()
        {
            // Closing the reader first also closes Conn through CloseConnection, so the later
            // Close is harmless.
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
