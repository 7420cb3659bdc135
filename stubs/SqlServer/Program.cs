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
            string? execDb = null, execSql = null;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
                else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
                else if (args[i] == "--schema" && i + 1 < args.Length) SchemaFile = Path.GetFullPath(args[++i]);
                else if (args[i] == "--exec" && i + 2 < args.Length) { execDb = args[++i]; execSql = args[++i]; }
                else
                {
                    Console.Error.WriteLine("usage: SqlServerStandIn [--port 1433] [--data ./data] [--schema new-database.sql] [--exec <database> <T-SQL>]");
                    return 2;
                }
            }
            if (execDb != null) return Exec(Path.GetFullPath(data), execDb, execSql!);
            var server = new TdsServer(Path.GetFullPath(data));
            server.Start(port);
            Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{server.Port}, data in {Path.GetFullPath(data)}");
            Console.Out.Flush();
            server.Run();
            return 0;
        }

        /// <summary>--exec: runs one batch on a database of the data folder (created with --schema when new) and prints
        /// its rows tab-separated, as a command-line query tool would.</summary>
        static int Exec(string dataFolder, string database, string sql)
        {
            bool isNew = !File.Exists(Path.Combine(dataFolder, database + ".db"));
            Directory.CreateDirectory(dataFolder);
            using var session = EngineSession.Open(dataFolder, database);
            var none = new System.Collections.Generic.Dictionary<string, object?>();
            try
            {
                if (isNew && SchemaFile != null) session.Execute(File.ReadAllText(SchemaFile), none, _ => { });
                session.Execute(sql, none, r =>
                {
                    if (r.Columns == null) { Console.WriteLine($"({r.RowsAffected} rows affected)"); return; }
                    Console.WriteLine(string.Join("\t", r.Columns.ConvertAll(c => c.Name)));
                    foreach (var row in r.Rows) Console.WriteLine(string.Join("\t", row));
                });
                return 0;
            }
            catch (SqlServerError e) { Console.Error.WriteLine(e.Message); return 1; }
        }
    }
}
