using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using DataAcessLib;
using Xunit;

namespace DataAcessLib.Tests
{
    /// <summary>
    /// Starts the built SQL Server stand-in (stubs/SqlServer) on a free port with a temporary data
    /// folder, and stops it after the tests.
    /// </summary>
    public sealed class StandInServer : IDisposable
    {
        readonly Process proc;
        /// <summary>
        /// The temporary data folder is created when the fixture is built and deleted with all its
        /// files in Dispose.
        /// </summary>
        readonly string data = Directory.CreateTempSubdirectory("standin").FullName;
        public readonly int Port;

        public StandInServer()
        {
            // The test assembly sits in tests/DataAcessLib.Tests/bin/<Configuration>/net10.0.
            var bin = new DirectoryInfo(AppContext.BaseDirectory.TrimEnd('/', '\\'));
            // The base directory is tests/DataAcessLib.Tests/bin/<Configuration>/net10.0, so five
            // Parent steps reach the repository root.
            var root = bin.Parent.Parent.Parent.Parent.Parent.FullName;
            string dll = Path.Combine(root, "stubs", "SqlServer", "bin", bin.Parent.Name, "net10.0", "SqlServerStandIn.dll");
            if (!File.Exists(dll)) throw new FileNotFoundException("Build stubs/SqlServer first.", dll);

            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();

            var psi = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true, RedirectStandardError = true };
            foreach (var a in new[] { dll, "--port", Port.ToString(), "--data", data }) psi.ArgumentList.Add(a);
            proc = Process.Start(psi);
            // Both redirected streams are read asynchronously and discarded, so the child's output
            // pipes never fill up and block it.
            proc.OutputDataReceived += (s, e) => { };
            proc.ErrorDataReceived += (s, e) => { };
            proc.BeginOutputReadLine();
            proc.BeginErrorReadLine();

            // Polls every 200 ms. The exception filter swallows a failed connect only while the 60
            // seconds have not passed and the process is still running; after that the
            // SocketException escapes and the fixture fails.
            for (var until = DateTime.Now.AddSeconds(60); ; Thread.Sleep(200))
            {
                try { using (new TcpClient("127.0.0.1", Port)) return; }
                catch (SocketException) when (DateTime.Now < until && !proc.HasExited) { }
            }
        }

        public string ConnectionString(string db) =>
            $"Data Source=127.0.0.1,{Port};Initial Catalog={db};User ID=sa;Password=x;Encrypt=False;Connect Timeout=30";

        public void Dispose()
        {
            // Kill(true) also ends child processes. WaitForExit comes before the folder is
            // deleted, so no data files are still held open.
            if (!proc.HasExited) proc.Kill(true);
            proc.WaitForExit();
            Directory.Delete(data, true);
        }
    }

    /// <summary>
    /// xUnit builds a new SqlServerTests instance for each test, so the constructor below runs per
    /// test, but all tests share one StandInServer.
    /// </summary>
    public class SqlServerTests : IClassFixture<StandInServer>
    {
        readonly string cs;

        public SqlServerTests(StandInServer server)
        {
            // A new database (a new file in the stand-in's data folder) for each test.
            cs = server.ConnectionString("Db" + Guid.NewGuid().ToString("N"));
            var db = new DataAccessSqlServer(cs);
            // The identity gives the seeded rows IDs 1, 2 and 3, and row 2 is all NULL. Later
            // tests rely on this: the next insert gets ID 4, and COUNT(*) starts at 3.
            foreach (var sql in new[] {
                "CREATE TABLE Items (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50), Qty int, Price money, Dt datetime)",
                "INSERT INTO Items (Name, Qty, Price, Dt) VALUES ('Pen', 3, 1.5, '2024-03-05T14:07:00')",
                "INSERT INTO Items (Name, Qty, Price, Dt) VALUES (NULL, NULL, NULL, NULL)",
                "INSERT INTO Items (Name, Qty, Price, Dt) VALUES ('Cap', 1, 2, '2024-05-03T00:00:00')" })
                db.ExecuteData(sql, false, true);
            db.Close();
        }

        /// <summary>
        /// Counts through its own AutoClose connection, separate from any connection or transaction
        /// the test holds.
        /// </summary>
        int Count(string where = "") => new DataAccessSqlServer(cs, false, ConBehavior.AutoClose).ExecuteScalar("SELECT COUNT(*) FROM Items " + where).ValueInt32();

        [Fact]
        public void GetData_Ok_HeaderSqlTypesAndRows()
        {
            var rs = new DataAccessSqlServer(cs).GetData("SELECT ID, Name, Qty, Price, Dt FROM Items ORDER BY ID");
            Assert.Equal(DataState.Ok, rs.RetDataState);
            Assert.Equal(3, rs.Count);
            Assert.Equal(new[] { "ID", "Name", "Qty", "Price", "Dt" }, rs.Header);
            // Types come back as the declared SQL type names, for example money for Price rather
            // than decimal.
            Assert.Equal(new[] { "int", "nvarchar", "int", "money", "datetime" }, rs.Types);
            Assert.Equal("Pen", rs.ValueString("Name"));
            Assert.Equal(3, rs.ValueInt32("Qty"));
            Assert.Equal(1.5, rs.ValueDouble("Price"));
            Assert.Equal(new DateTime(2024, 3, 5, 14, 7, 0), rs.ValueDateTime("Dt"));
            // The datetime 2024-03-05 14:07 reads back as text in day/month/year form without its
            // time: "05/03/2024".
            Assert.Equal("05/03/2024", rs.ValueString("Dt"));
        }

        [Fact]
        public void GetData_Empty_KeepsHeader()
        {
            // No row has ID 99; the result is Empty, but the column header is still filled.
            var rs = new DataAccessSqlServer(cs).GetData("SELECT ID, Name FROM Items WHERE ID = 99");
            Assert.Equal(DataState.Empty, rs.RetDataState);
            Assert.Equal(new[] { "ID", "Name" }, rs.Header);
        }

        [Fact]
        public void GetData_Error_GivesTheServersMessage()
        {
            var db = new DataAccessSqlServer(cs);
            var rs = db.GetData("SELECT * FROM Nope");
            Assert.Equal(DataState.Error, rs.RetDataState);
            Assert.Contains("Invalid object name 'Nope'", rs.ErrorMessage);
            // With the extra argument true, GetData throws, where without it it returns the error
            // in the result.
            Assert.Contains("Nope", Assert.ThrowsAny<Exception>(() => db.GetData("SELECT * FROM Nope", true)).Message);
        }

        [Fact]
        public void GetData_ReplacesNullsByType()
        {
            var db = new DataAccessSqlServer(cs);
            // Row 2's NULLs become "" for nvarchar, 0 for int and money, and DBNull.Value for
            // datetime. Setting DateDBNullValue changes the datetime replacement, here to "".
            Assert.Equal(new object[] { "", 0, 0, DBNull.Value }, db.GetData("SELECT Name, Qty, Price, Dt FROM Items WHERE ID = 2").Data[0]);
            db.DateDBNullValue = "";
            Assert.Equal("", db.GetData("SELECT Dt FROM Items WHERE ID = 2").Data[0][0]);
        }

        [Fact]
        public void ExecuteData_WithGetNewID_GivesTheIdentity()
        {
            var db = new DataAccessSqlServer(cs);
            var r = db.ExecuteData("INSERT INTO Items (Name) VALUES ('Ink')", true);
            Assert.Equal(DataState.Ok, r.ExecState);
            // The three seeded rows took IDs 1 to 3, so the new row gets 4.
            Assert.Equal(4, r.NewID);
            Assert.Equal("Ink", db.GetData("SELECT Name FROM Items WHERE ID = 4").ValueString("Name"));
        }

        [Fact]
        public void ExecuteScalar_GivesFirstValue()
        {
            var r = new DataAccessSqlServer(cs).ExecuteScalar("SELECT Name FROM Items ORDER BY ID");
            Assert.Equal(DataState.Ok, r.ExecState);
            // Only the first column of the first row by ID is returned: "Pen".
            Assert.Equal("Pen", r.Value());
        }

        [Fact]
        public async Task AsyncTwins_WorkLikeTheirSyncForms()
        {
            var db = new DataAccessSqlServer(cs);
            // Three seeded rows plus this insert give ID 4 and a count of 4 below.
            Assert.Equal(4, (await db.ExecuteDataAsync("INSERT INTO Items (Name, Qty) VALUES ('Ink', 7)", true)).NewID);
            Assert.Equal(7, (await db.GetDataAsync("SELECT Qty FROM Items WHERE ID = 4")).ValueInt32("Qty"));
            Assert.Equal(4, (await db.ExecuteScalarAsync("SELECT COUNT(*) FROM Items")).ValueInt32());
        }

        [Fact]
        public void Transaction_CommittedIsKept_RolledBackIsNot()
        {
            // With true, the object works inside a transaction that CommitAndClose or
            // RollbackAndClose ends.
            var t1 = new DataAccessSqlServer(cs, true);
            t1.ExecuteData("INSERT INTO Items (Name) VALUES ('Kept')");
            t1.CommitAndClose();
            var t2 = new DataAccessSqlServer(cs, true);
            t2.ExecuteData("INSERT INTO Items (Name) VALUES ('Dropped')");
            // The uncommitted row is visible inside its own transaction before the rollback.
            Assert.Equal(1, t2.ExecuteScalar("SELECT COUNT(*) FROM Items WHERE Name = 'Dropped'").ValueInt32());
            t2.RollbackAndClose();
            Assert.Equal(1, Count("WHERE Name = 'Kept'"));
            Assert.Equal(0, Count("WHERE Name = 'Dropped'"));
            // A failed statement leaves the shared transaction to the caller.
            var t3 = new DataAccessSqlServer(cs, true);
            t3.ExecuteData("INSERT INTO Items (Name) VALUES ('Kept')");
            // The failed insert gives Error but does not roll back; the earlier and later inserts
            // are still committed. That gives 3 'Kept' rows: one from t1 and two from t3.
            Assert.Equal(DataState.Error, t3.ExecuteData("INSERT INTO Nope VALUES (1)").ExecState);
            Assert.Equal(DataState.Ok, t3.ExecuteData("INSERT INTO Items (Name) VALUES ('Kept')").ExecState);
            t3.CommitAndClose();
            Assert.Equal(3, Count("WHERE Name = 'Kept'"));
        }

        [Fact]
        public void AutoClose_ClosesAfterEachCall_AndReopens()
        {
            var db = new DataAccessSqlServer(cs, false, ConBehavior.AutoClose);
            Assert.Equal(DataState.Ok, db.GetData("SELECT * FROM Items").RetDataState);
            // AutoClose leaves the connection closed after each call and reopens it for the next
            // one.
            Assert.Equal(ConnectionState.Closed, db.MyDc.State);
            Assert.Equal(DataState.Ok, db.ExecuteData("INSERT INTO Items (Name) VALUES ('Ink')").ExecState);
            // Three seeded rows plus 'Ink' make 4.
            Assert.Equal(4, db.ExecuteScalar("SELECT COUNT(*) FROM Items").ValueInt32());
            Assert.Equal(ConnectionState.Closed, db.MyDc.State);
        }

        [Fact]
        public void AutoCommitTransaction_FailedCallsRollBack_AndLaterCallsRunInANewOne()
        {
            var db = new DataAccessSqlServer(cs, true, ConBehavior.AutoCommit);
            // Each batch inserts 'Lost' and then fails on the missing table. Under AutoCommit the
            // failure rolls back the insert, and the calls after it run in a new transaction.
            Assert.Equal(DataState.Error, db.ExecuteScalar("INSERT INTO Items (Name) VALUES ('Lost'); SELECT x FROM Nope").ExecState);
            Assert.Equal(DataState.Error, db.GetData("INSERT INTO Items (Name) VALUES ('Lost'); SELECT x FROM Nope").RetDataState);
            Assert.Equal(DataState.Ok, db.GetData("SELECT * FROM Items").RetDataState);
            Assert.Equal(DataState.Ok, db.ExecuteData("INSERT INTO Items (Name) VALUES ('Ink')").ExecState);
            db.Close();
            // Both 'Lost' inserts are gone, while 'Ink' from the later call is kept after Close.
            Assert.Equal(0, Count("WHERE Name = 'Lost'"));
            Assert.Equal(1, Count("WHERE Name = 'Ink'"));
        }

        [Fact]
        public void DBDateFormat_FindsTheRightRow()
        {
            var db = new DataAccessSqlServer(cs);
            // "03/05/2024" is read day first, as 3 May 2024. Dt >= that date matches only Cap
            // (2024-05-03 00:00), not Pen (5 March) or the NULL row.
            var day = db.GetData("SELECT Name FROM Items WHERE Dt >= " + db.DBDateFormat("03/05/2024"));
            Assert.Equal(new[] { "Cap" }, day.Data.ConvertAll(r => (string)r[0]));
            // With the time included, "05/03/2024 14:07" is 5 March 2024 14:07, which equals
            // exactly Pen's Dt.
            Assert.Equal("Pen", db.ExecuteScalar("SELECT Name FROM Items WHERE Dt = " + db.DBDateFormat("05/03/2024 14:07", true)).ValueString());
        }
    }
}
