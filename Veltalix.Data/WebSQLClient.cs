/*
 * Configures the base SQLClient from a Conn.ini file found two directories above the executing
 * assembly's file. The file's whole text is passed to setConn.
 */
using System.IO;
using System.Reflection;
namespace Veltalix.Data
{
    public class WebSQLClient : SQLClient
    {
        public WebSQLClient()
        {
            string codebase = new System.Uri(getPath()).LocalPath;
            string newPath = Directory.GetParent(codebase).ToString();
            // The first GetParent gives the assembly's folder, and this one gives that folder's
            // parent.
            newPath = Directory.GetParent(newPath).ToString();
            newPath = newPath + "\\Conn.ini";
            System.IO.FileStream fs = new System.IO.FileStream(newPath, System.IO.FileMode.Open);
            System.IO.StreamReader sr = new System.IO.StreamReader(fs);
            setConn(sr.ReadToEnd());
            sr.Close();
            fs.Close();
        }
        private string getPath()
        {
            return Assembly.GetExecutingAssembly().CodeBase;
        }
    }
}
