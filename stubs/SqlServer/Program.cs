// Stand-in for Microsoft SQL Server: a TDS server on 127.0.0.1 that runs the SQL it receives on SQLite,
// one database file per catalogue in the data folder.
// Usage: SqlServer.exe <port> <dataFolder> [catalogue=script.sql ...]
// A script (T-SQL, batches separated by GO) runs when its catalogue's file does not exist yet.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: SqlServer.exe <port> <dataFolder> [catalogue=script.sql ...]");
                return 2;
            }
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
            int port = int.Parse(args[0]);
            Engine.DataDir = Path.GetFullPath(args[1]);
            Directory.CreateDirectory(Engine.DataDir);
            if (!File.Exists(Engine.PathOf("master"))) Engine.Open("master").Dispose();

            for (int i = 2; i < args.Length; i++)
            {
                var cs = args[i].Split(new[] { '=' }, 2);
                if (cs.Length != 2) { Console.Error.WriteLine("not catalogue=script: " + args[i]); return 2; }
                if (File.Exists(Engine.PathOf(cs[0]))) continue;
                try
                {
                    using (var conn = Engine.Open(cs[0]))
                        foreach (var batch in Translator.SplitScript(File.ReadAllText(cs[1])))
                            foreach (var r in Engine.Run(conn, batch, null)) { }
                }
                catch (Exception ex)
                {
                    File.Delete(Engine.PathOf(cs[0]));
                    Console.Error.WriteLine(cs[1] + ": " + ex.Message);
                    return 1;
                }
            }

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("Listening on 127.0.0.1:" + port);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                client.NoDelay = true;
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
