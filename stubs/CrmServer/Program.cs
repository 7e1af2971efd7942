// Stand-in for the CRM web API used by TelviVelRaldavia.RaldaviaWS (the real CRM cannot be had here).
// Usage: mono CrmServer.exe <Config.xml | port> [data.json]
using System;
using System.Threading;

namespace CrmServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: CrmServer.exe <Config.xml | port> [data.json]");
                return 2;
            }
            string data = args.Length > 1 ? args[1] : System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json");
            var server = int.TryParse(args[0], out int port) ? new Server(port, "", data) : Server.FromConfig(args[0], data);
            server.Start();
            Console.WriteLine("CRM stand-in listening on " + server.Prefix);
            var stop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.WaitOne();
            server.Stop();
            return 0;
        }
    }
}
