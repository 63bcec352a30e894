// Stand-in for the vendor's server (activation, heartbeat, file push), which is not here. It
// listens on the Host and Port of the program's System.json and speaks the Binary protocol: it
// answers every request, activation included, with a refusal (Status "0"), takes the heartbeats,
// and pushes the file named on its command line to each client that connects.
// Usage: LicenceServer.exe <System.json of the program> [file to push]
using System;
using System.Text;
using System.Threading;
using Veltalix.IO;
using Veltalix.Net.BinarySockets;

namespace LicenceServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("usage: LicenceServer.exe <System.json> [file to push]");
                return;
            }
            var system = new JsonFileWithEncryption(args[0]);
            string host = system.Objects["Server"].Items["Host"].Value;
            int port = int.Parse(system.Objects["Server"].Items["Port"].Value);
            Start(host, port, args.Length > 1 ? args[1] : null);
            Console.WriteLine("listening on " + host + ":" + port);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Starts listening; every request is refused.</summary>
        public static TcpServer Start(string host, int port, string pushFile)
        {
            var server = new TcpServer(host, port);
            server.AutoTimeOut = 60000;
            server.ConnectionRequest += (s, e) =>
            {
                var client = (Socket)e.Socket;
                client.HeartBeat += () => Console.WriteLine("heartbeat " + client.ID);
                client.GetBytes += (s2, e2) =>
                {
                    var request = new Json();
                    request.LoadFromString(Encoding.UTF8.GetString(e2.Bytes));
                    Console.WriteLine("request " + request.Object.ToString() + ": refused");
                    var answer = new Json();
                    answer.Items["Status"].Value = "0";
                    client.SendBytes(Encoding.UTF8.GetBytes(answer.Object.ToString()));
                };
                if (pushFile != null) client.SendFile(pushFile);
            };
            server.Start();
            return server;
        }
    }
}
