// Stand-in for SQL Server: NOT SQL Server. A small TDS server on 127.0.0.1 that lets the suite's own
// System.Data.SqlClient code run unchanged; it keeps each database (Initial Catalog) in one SQLite file in a data
// folder, accepts any login, and turns the T-SQL forms the suite sends into SQLite (see TSqlTranslator.cs).
//   dotnet SqlServerStandIn.dll --port 1433 --data <folder> --schema <database/FlexReport.sql>
// Every database created here (any name but master) gets the schema file applied first.
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

static class Program
{
    static int Main(string[] args)
    {
        int port = 1433;
        string data = "data", schema = null;
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[i + 1]); break;
                case "--data": data = args[i + 1]; break;
                case "--schema": schema = args[i + 1]; break;
                default:
                    Console.Error.WriteLine("usage: SqlServerStandIn --port N --data FOLDER [--schema FILE.sql]");
                    return 2;
            }
        }
        Directory.CreateDirectory(data);
        var store = new DatabaseStore(Path.GetFullPath(data), schema == null ? null : File.ReadAllText(schema));
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{port}; databases in {Path.GetFullPath(data)}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            client.NoDelay = true;
            new Thread(() => new TdsSession(client, store).Run()) { IsBackground = true }.Start();
        }
    }
}
