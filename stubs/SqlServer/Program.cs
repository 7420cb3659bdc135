// Stands in for SQL Server: the console program (sqlservr) that serves TDS clients on 127.0.0.1.
using System;
using System.IO;

namespace SqlServerStandIn
{
    public static class Program
    {
        /// <summary>A T-SQL file run into each database that a login creates new (--schema).</summary>
        public static string? SchemaFile;

        public static int Main(string[] args)
        {
            int port = 1433;
            string data = "data";
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
                else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
                else if (args[i] == "--schema" && i + 1 < args.Length) SchemaFile = Path.GetFullPath(args[++i]);
                else
                {
                    Console.Error.WriteLine("usage: SqlServerStandIn [--port 1433] [--data ./data] [--schema new-database.sql]");
                    return 2;
                }
            }
            var server = new TdsServer(Path.GetFullPath(data));
            server.Start(port);
            Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{server.Port}, data in {Path.GetFullPath(data)}");
            Console.Out.Flush();
            server.Run();
            return 0;
        }
    }
}
