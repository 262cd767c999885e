// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// Start: mono SqlServerStandIn.exe <port> <database file> <schema script>
// Listens on 127.0.0.1:<port> and speaks the TDS that Mono's System.Data.SqlClient sends; the SQL goes
// to one SQLite file, built from the T-SQL schema script when the file does not exist yet.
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
                Console.Error.WriteLine("usage: SqlServerStandIn.exe <port> <database file> [<schema script>]");
                return 2;
            }
            int port = int.Parse(args[0]);
            Session.FilePath = Path.GetFullPath(args[1]);
            if (!File.Exists(Session.FilePath))
            {
                if (args.Length < 3) { Console.Error.WriteLine("no database file and no schema script"); return 2; }
                Session.Build(Session.FilePath, args[2]);
            }
            Session.LoadBitColumns();
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + ", database " + Session.FilePath);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                var t = new Thread(() => new TdsConnection(client).Serve()) { IsBackground = true };
                t.Start();
            }
        }
    }
}
