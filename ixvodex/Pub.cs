/*
 * Holds process-wide state shared by the forms: the program folder and connection string, the
 * loaded settings files and session, and assembly details. It also derives a hardware key from
 * disk serial numbers, preferring the disk that holds the program folder. That disk is found
 * through /proc/mounts and /sys/block. It also sends one JSON request to a server over the Binary
 * protocol and waits for a single answer.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using Veltalix.IO;
using Veltalix.Hardware;

namespace ixvodex
{
    /// <summary>
    /// 全局公用
    /// </summary>
    public static class Pub
    {
        /// <summary>
        /// LocalPath has its trailing separators trimmed and one added back, so it ends in exactly
        /// one separator whatever BaseDirectory returns.
        /// </summary>
        public static class Strings
        {
            /// <summary>程序所在目录(以分隔符结尾)，设置文件都在这里</summary>
            public static string LocalPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            /// <summary>
            /// Stays "" until set; the login and password forms read it.
            /// </summary>
            public static string ConnectionString = "";
        }

        public static class Jsons
        {
            /// <summary>
            /// These are null until assigned, and RegDialog reads System's Server entry, so System
            /// must be loaded before online activation.
            /// </summary>
            public static JsonFileWithEncryption System;
            public static JsonFileWithEncryption Plug;
            public static JsonFileWithEncryption Reg;
            /// <summary>本次运行的会话(不保存)</summary>
            public static Json Session = new Json();
        }

        public static class App
        {
            public static Veltalix.Net.TcpClient TcpClient;
            public const string DevelopmentCode = "ixvodex";
            public static string Release = "";

            static T Attribute<T>() where T : Attribute
            {
                // FirstOrDefault yields null when the attribute is absent, and casting null
                // succeeds, so the properties below check for null.
                return (T)typeof(Pub).Assembly.GetCustomAttributes(typeof(T), false).FirstOrDefault();
            }

            public static string AssemblyTitle { get { var a = Attribute<AssemblyTitleAttribute>(); return a == null ? "" : a.Title; } }
            public static string AssemblyVersion { get { return typeof(Pub).Assembly.GetName().Version.ToString(); } }
            public static string AssemblyCopyright { get { var a = Attribute<AssemblyCopyrightAttribute>(); return a == null ? "" : a.Copyright; } }
        }

        /// <summary>第一块硬盘的序列号</summary>
        public static string GetFirstHardKey()
        {
            var disks = DiskDrive.GetWin32DiskDrives();
            // An empty string when no disk is reported.
            return disks.Count > 0 ? disks[0].SerialNumber : "";
        }

        /// <summary>程序所在硬盘的序列号</summary>
        public static string GetLocalHardKey()
        {
            string disk = DiskOf(Strings.LocalPath);
            foreach (var d in DiskDrive.GetWin32DiskDrives())
                if (d.PNPDeviceID == disk) return d.SerialNumber;
            return GetFirstHardKey();
        }

        /// <summary>The block device (such as "sda") of the mount that holds a path, or "".</summary>
        static string DiskOf(string path)
        {
            string device = "", mount = "";
            // Among the /dev/ mounts whose mount point begins the path, the longest wins. For
            // /home/u/app/ with / on /dev/sda2 and /home on /dev/sda3, device becomes sda3.
            // Without /proc/mounts nothing is read.
            foreach (string line in File.Exists("/proc/mounts") ? File.ReadAllLines("/proc/mounts") : new string[0])
            {
                string[] f = line.Split(' ');
                if (f.Length > 1 && f[0].StartsWith("/dev/") && path.StartsWith(f[1]) && f[1].Length > mount.Length)
                {
                    device = Path.GetFileName(f[0]);
                    mount = f[1];
                }
            }
            // A partition is a folder under its disk in /sys/block.
            foreach (string disk in Directory.Exists("/sys/block") ? Directory.GetDirectories("/sys/block") : new string[0])
                if (device != "" && Directory.Exists(Path.Combine(disk, device))) return Path.GetFileName(disk);
            return device;
        }

        /// <summary>
        /// 向服务器发送请求(Binary协议)，等待应答并填入response；服务器无法连接或无应答时返回false
        /// </summary>
        public static bool GetServerRequest(string host, int port, Json request, Json response)
        {
            try
            {
                using (var client = new System.Net.Sockets.TcpClient())
                {
                    // Connecting gets 3 seconds, and a timeout returns false; a refused connection
                    // throws into the catch below.
                    if (!client.ConnectAsync(host, port).Wait(3000)) return false;
                    var protocol = new Veltalix.Net.Binary(client.Client);
                    string answer = null;
                    var got = new ManualResetEvent(false);
                    // Set wakes the wait below once an answer has arrived.
                    protocol.GetBytes += (s, e) => { answer = Encoding.UTF8.GetString(e.Bytes); got.Set(); };
                    protocol.Start();
                    protocol.SendBytes(Encoding.UTF8.GetBytes(request.Object.ToString()));
                    // The answer gets 5 seconds. Stop runs before the result is checked, so the
                    // protocol is stopped on both paths.
                    bool ok = got.WaitOne(5000);
                    protocol.Stop();
                    if (!ok) return false;
                    // response is filled only on success; when false is returned it is left as it
                    // was passed in.
                    response.LoadFromString(answer);
                    return true;
                }
            }
            catch (Exception)
            {
                // Any exception, including a failed connect, turns into false.
                return false;
            }
        }

        /// <summary>结束程序</summary>
        public static void Exit()
        {
            // Ends the process at once with exit code 0.
            Environment.Exit(0);
        }
    }
}
