// Plain stand-in for Microsoft SQL Server: listens on 127.0.0.1 and answers each client through a TdsSession.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServer
{
    public static class Program
    {
        /// <summary>SqlServer.exe [port, default 1433]; runs until it is stopped (Ctrl-C or kill).</summary>
        public static int Main(string[] args)
        {
            int port = 1433;
            if (args.Length > 0 && !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: SqlServer.exe [port]");
                return 2;
            }
            var resultSets = new ResultSets(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ResultSets.txt"));
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," + port + ": every read finds nothing, every write is accepted; " +
                resultSets.Count + " procedures answer with their own columns (ResultSets.txt)");
            int next = 0;
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var session = new TdsSession(client, Interlocked.Increment(ref next), resultSets);
                new Thread(session.Run) { IsBackground = true }.Start();
            }
        }
    }
}
