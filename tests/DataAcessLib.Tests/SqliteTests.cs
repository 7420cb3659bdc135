/*
 * Runs xUnit tests against DataAccessSqlite using a throwaway SQLite file. Each test builds a
 * fresh Items table with two rows: ID 1 holds 'Pen' with every column filled, and ID 2 is all
 * nulls. The tests read and write through GetData, ExecuteData, ExecuteScalar and their async
 * forms. They check the returned state, the error text or the thrown exception, and how nulls and
 * mistyped values are turned into defaults. They also cover transaction and connection behaviour
 * and the culture-dependent date strings.
 */
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using DataAcessLib;
using Microsoft.Data.Sqlite;
using Xunit;

namespace DataAcessLib.Tests
{
    /// <summary>
    /// Because it is a module initializer, this runs once when the test assembly loads, before any
    /// test. The dd/MM/yyyy strings asserted below and the inputs given to DBDateFormat therefore
    /// parse day-first on every thread.
    /// </summary>
    static class Culture
    {
        // The program runs under en-GB (dates dd/MM/yyyy).
        [ModuleInitializer]
        internal static void Init() => CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("en-GB");
    }

    /// <summary>
    /// xUnit creates a new instance for each test, so the constructor and Dispose give every test
    /// its own database. Rows inserted by a test therefore start at ID 3.
    /// </summary>
    public class SqliteTests : IDisposable
    {
        /// <summary>
        /// A new temporary subdirectory for each instance; Dispose deletes it along with everything
        /// inside it.
        /// </summary>
        readonly string dir = Directory.CreateTempSubdirectory("dal").FullName;
        readonly string cs;

        public SqliteTests()
        {
            cs = "Data Source=" + Path.Combine(dir, "t.db");
            var db = new DataAccessSqlite(cs);
            // Passing true as the third argument makes a failure throw (see
            // FailedStatements_ReportErrorOrThrow), so a broken setup stops the test at once.
            // GetData later reports these declared column types, such as money and datetime, in
            // Types.
            db.ExecuteData("create table Items (ID integer primary key autoincrement, Name nvarchar(50), Qty int, Price money, Dt datetime, Pic varbinary)", false, true);
            // The all-null second row feeds the null-replacement and default-reader tests.
            db.ExecuteData("insert into Items (Name, Qty, Price, Dt) values ('Pen', 3, 1.5, '2024-03-05 14:07:00'), (null, null, null, null)", false, true);
            db.Close();
        }

        public void Dispose()
        {
            // Pooled connections keep the database file open, so the pools are cleared first to
            // let the recursive delete remove it.
            SqliteConnection.ClearAllPools();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Opens its own connection, so it sees only committed rows and not those pending in a
        /// test's open transaction. SQLite returns count(*) as a 64-bit integer, hence the cast to
        /// long.
        /// </summary>
        long Count(string where = "") => (long)new DataAccessSqlite(cs).ExecuteScalar("select count(*) from Items " + where).Data;

        // Jobs

        [Fact]
        public void GetData_Ok_HeaderTypesAndRows()
        {
            var rs = new DataAccessSqlite(cs).GetData("select ID, Name, Qty, Price, Dt from Items order by ID");
            Assert.Equal(DataState.Ok, rs.RetDataState);
            Assert.Equal(2, rs.Count);
            Assert.Equal(5, rs.FieldsCount);
            Assert.Equal(new[] { "ID", "Name", "Qty", "Price", "Dt" }, rs.Header);
            Assert.Equal(new[] { "nvarchar", "money", "datetime" }, new[] { rs.Types[1], rs.Types[3], rs.Types[4] });
            Assert.Equal("Pen", rs.ValueString("Name"));
            Assert.Equal(3, rs.ValueInt32("Qty"));
            Assert.Equal(1.5, rs.ValueDouble("Price"));
            // A datetime column read as a string is formatted as a date only, day first, under the
            // en-GB culture.
            Assert.Equal("05/03/2024", rs.ValueString("Dt"));
        }

        [Fact]
        public void GetData_Empty_KeepsHeader()
        {
            // No rows match, yet the column names are still filled from the query.
            var rs = new DataAccessSqlite(cs).GetData("select ID, Name from Items where ID = 99");
            Assert.Equal(DataState.Empty, rs.RetDataState);
            Assert.Equal(0, rs.Count);
            Assert.Equal(new[] { "ID", "Name" }, rs.Header);
        }

        [Fact]
        public void GetData_Error_GivesMessageOrThrows()
        {
            var db = new DataAccessSqlite(cs);
            var rs = db.GetData("select * from Nope");
            Assert.Equal(DataState.Error, rs.RetDataState);
            Assert.Contains("no such table: Nope", rs.ErrorMessage);
            // The second argument set to true turns the Error result into a thrown exception
            // carrying the same SQLite message.
            Assert.Contains("no such table: Nope", Assert.ThrowsAny<Exception>(() => db.GetData("select * from Nope", true)).Message);
        }

        [Fact]
        public void GetData_ReplacesNullsByType()
        {
            var db = new DataAccessSqlite(cs);
            var row = db.GetData("select Name, Qty, Price, Dt, Pic from Items where ID = 2").Data[0];
            // Nulls are replaced by column type: text becomes "", int and money become 0,
            // varbinary becomes an empty byte array, and datetime becomes DBNull.Value by default.
            Assert.Equal(new object[] { "", 0, 0, DBNull.Value, new byte[0] }, row);
            // DateDBNullValue sets what a null datetime is replaced with; here it becomes an empty
            // string.
            db.DateDBNullValue = "";
            Assert.Equal("", db.GetData("select Dt from Items where ID = 2").Data[0][0]);
        }

        [Fact]
        public void ExecuteData_WithGetNewID_GivesTheNewRowID()
        {
            var db = new DataAccessSqlite(cs);
            // With the new-ID flag set, NewID holds the autoincrement key, which is 3 after the
            // two setup rows. Without the flag it stays 0.
            var r = db.ExecuteData("insert into Items (Name) values ('Ink')", true);
            Assert.Equal(DataState.Ok, r.ExecState);
            Assert.Equal(3, r.NewID);
            Assert.Equal("Ink", db.GetData("select Name from Items where ID = 3").ValueString("Name"));
            Assert.Equal(0, db.ExecuteData("insert into Items (Name) values ('Cap')").NewID);
        }

        [Fact]
        public void ExecuteScalar_GivesFirstValue()
        {
            var r = new DataAccessSqlite(cs).ExecuteScalar("select Name from Items order by ID");
            Assert.Equal(DataState.Ok, r.ExecState);
            Assert.Equal("Pen", r.Value());
        }

        [Fact]
        public async Task AsyncTwins_WorkLikeTheirSyncForms()
        {
            var db = new DataAccessSqlite(cs);
            var ins = await db.ExecuteDataAsync("insert into Items (Name, Qty) values ('Ink', 7)", true);
            Assert.Equal(3, ins.NewID);
            var rs = await db.GetDataAsync("select Name, Qty from Items where ID = 3");
            Assert.Equal(DataState.Ok, rs.RetDataState);
            Assert.Equal(7, rs.ValueInt32("Qty"));
            Assert.Equal(3, (await db.ExecuteScalarAsync("select count(*) from Items")).ValueInt32());
            Assert.Equal(DataState.Error, (await db.GetDataAsync("select * from Nope")).RetDataState);
        }

        [Fact]
        public void Transaction_CommittedIsKept_RolledBackIsNot()
        {
            // The true argument opens a transaction. t2 sees its own uncommitted insert, while the
            // separate connection in Count does not see it after the rollback.
            var t1 = new DataAccessSqlite(cs, true);
            t1.ExecuteData("insert into Items (Name) values ('Kept')");
            t1.CommitAndClose();
            var t2 = new DataAccessSqlite(cs, true);
            t2.ExecuteData("insert into Items (Name) values ('Dropped')");
            Assert.Equal(1, t2.ExecuteScalar("select count(*) from Items where Name = 'Dropped'").ValueInt32());
            t2.RollbackAndClose();
            Assert.Equal(1, Count("where Name = 'Kept'"));
            Assert.Equal(0, Count("where Name = 'Dropped'"));
        }

        [Fact]
        public void AutoClose_ClosesAfterEachCall_AndReopens()
        {
            // With AutoClose the connection is closed after every call and reopened by the next
            // one, whatever the kind of call.
            var db = new DataAccessSqlite(cs, false, ConBehavior.AutoClose);
            Assert.Equal(DataState.Ok, db.GetData("select * from Items").RetDataState);
            Assert.Equal(ConnectionState.Closed, db.MyDc.State);
            Assert.Equal(DataState.Ok, db.ExecuteData("insert into Items (Name) values ('Ink')").ExecState);
            Assert.Equal(3, db.ExecuteScalar("select count(*) from Items").ValueInt32());
            Assert.Equal(DataState.Ok, db.GetData("select * from Items").RetDataState);
            Assert.Equal(ConnectionState.Closed, db.MyDc.State);
        }

        [Fact]
        public void ResultSetReaders_GoodAndBadInput()
        {
            var rs = new DataAccessSqlite(cs).GetData("select * from Items order by ID");
            // ValueBool reads Qty 3 as true because it is non-zero.
            Assert.Equal(3L, rs.ValueInt64("Qty"));
            Assert.True(rs.ValueBool("Qty"));
            Assert.Equal(new DateTime(2024, 3, 5, 14, 7, 0), rs.ValueDateTime("Dt"));
            Assert.Equal("2024-03-05 14:07", rs.ValueString("Dt", 0, "yyyy-MM-dd HH:mm"));
            // Readers on bad input fall back to defaults: text read as a number gives 0, an
            // unknown column gives 0 or "", and a non-date gives 1 January 1900. Row index 1 is
            // the all-null row, so its Dt gives null or "".
            Assert.Equal(0, rs.ValueInt32("Name"));
            Assert.Equal(0, rs.ValueDouble("Nope"));
            Assert.Equal("", rs.ValueString("Nope"));
            Assert.Equal(new DateTime(1900, 1, 1), rs.ValueDateTime("Name"));
            Assert.Null(rs.ValueNullableDateTime("Dt", 1));
            Assert.Equal("", rs.ValueString("Dt", 1));
            // Only Value and ValueBool throw ArgumentException for an unknown column; the other
            // readers return defaults.
            Assert.Throws<ArgumentException>(() => rs.Value("Nope"));
            Assert.Throws<ArgumentException>(() => rs.ValueBool("Nope"));
        }

        [Fact]
        public void ExecScalarReaders_GoodAndBadInput()
        {
            var db = new DataAccessSqlite(cs);
            var price = db.ExecuteScalar("select Price from Items where ID = 1");
            Assert.Equal(1.5, price.ValueDouble());
            Assert.Equal("1.5", price.ValueString());
            Assert.True(db.ExecuteScalar("select '1'").ValueBool());
            Assert.Equal(new DateTime(2024, 3, 5, 14, 7, 0), db.ExecuteScalar("select Dt from Items where ID = 1").ValueDateTime());

            // No row leaves Data null, while a SQL null gives DBNull.Value. The readers treat both
            // alike, giving 0, "" and 1 January 1900.
            var none = db.ExecuteScalar("select Name from Items where ID = 99");
            Assert.Null(none.Data);
            Assert.Equal(0, none.ValueInt32());
            Assert.Equal("", none.ValueString());
            var nul = db.ExecuteScalar("select Dt from Items where ID = 2");
            Assert.Equal(DBNull.Value, nul.Data);
            Assert.Equal(new DateTime(1900, 1, 1), nul.ValueDateTime());
            Assert.Equal("", nul.ValueString());
            // Non-numeric text gives 0 from ValueInt64 and false from ValueBool.
            var text = db.ExecuteScalar("select 'abc'");
            Assert.Equal(0, text.ValueInt64());
            Assert.False(text.ValueBool());
        }

        // Rules and error paths

        [Fact]
        public void FailedStatements_ReportErrorOrThrow()
        {
            var db = new DataAccessSqlite(cs);
            // A failed insert reports Error, carries the SQLite message, and leaves NewID at 0
            // even with the new-ID flag set.
            var r = db.ExecuteData("insert into Nope values (1)", true);
            Assert.Equal(DataState.Error, r.ExecState);
            Assert.Contains("no such table: Nope", r.ErrorMessage);
            Assert.Equal(0, r.NewID);
            var s = db.ExecuteScalar("select x from Nope");
            Assert.Equal(DataState.Error, s.ExecState);
            Assert.Null(s.Data);
            Assert.ThrowsAny<Exception>(() => db.ExecuteData("insert into Nope values (1)", false, true));
            Assert.ThrowsAny<Exception>(() => db.ExecuteScalar("select x from Nope", true));
        }

        [Fact]
        public void FailedStatementInTransaction_LeavesTheTransactionToTheCaller()
        {
            // A failed statement does not end the transaction: later inserts still succeed. After
            // Commit the object still accepts statements, and CommitAndClose still succeeds,
            // keeping both 'Ink' rows.
            var db = new DataAccessSqlite(cs, true);
            db.ExecuteData("insert into Items (Name) values ('Ink')");
            Assert.Equal(DataState.Error, db.ExecuteData("insert into Nope values (1)").ExecState);
            Assert.Equal(DataState.Ok, db.ExecuteData("insert into Items (Name) values ('Ink')").ExecState);
            db.Commit();
            Assert.Equal(DataState.Error, db.ExecuteData("insert into Nope values (1)").ExecState);
            db.CommitAndClose();
            Assert.Equal(2, Count("where Name = 'Ink'"));
        }

        [Fact]
        public void FailedCommit_IsThrownAndTheConnectionClosed()
        {
            // The foreign key is deferred, so SQLite checks it only at commit. 'Foreign Keys=True'
            // turns checking on for the transaction's connection only.
            new DataAccessSqlite(cs).ExecuteData("create table Lines (ID integer, ItemID int references Items(ID) deferrable initially deferred)");
            var db = new DataAccessSqlite(cs + ";Foreign Keys=True", true);
            Assert.Equal(DataState.Ok, db.ExecuteData("insert into Lines values (1, 99)").ExecState);
            // The insert pointing at the missing item 99 succeeds, but the commit fails.
            // CommitAndClose throws and still closes the connection, and the row is not kept.
            Assert.ThrowsAny<Exception>(() => db.CommitAndClose());
            Assert.Equal(ConnectionState.Closed, db.MyDc.State);
            Assert.Equal(0L, new DataAccessSqlite(cs).ExecuteScalar("select count(*) from Lines").Data);
        }

        [Fact]
        public void AutoCommitTransaction_FailedCallsRollBack_AndLaterCallsRunInANewOne()
        {
            // In AutoCommit mode a failed call rolls back its whole batch, including the 'Lost'
            // insert that ran before the bad select. The next call runs in a new transaction, and
            // its 'Ink' row is kept once the connection is closed.
            var db = new DataAccessSqlite(cs, true, ConBehavior.AutoCommit);
            Assert.Equal(DataState.Error, db.ExecuteScalar("insert into Items (Name) values ('Lost'); select x from Nope").ExecState);
            Assert.Equal(DataState.Error, db.GetData("insert into Items (Name) values ('Lost'); select x from Nope").RetDataState);
            Assert.Equal(DataState.Ok, db.GetData("select * from Items").RetDataState);
            Assert.Equal(DataState.Ok, db.ExecuteData("insert into Items (Name) values ('Ink')").ExecState);
            db.Close();
            Assert.Equal(0, Count("where Name = 'Lost'"));
            Assert.Equal(1, Count("where Name = 'Ink'"));
        }

        [Fact]
        public void DBDateFormat_FindsTheRightRow()
        {
            var db = new DataAccessSqlite(cs);
            // DBDateFormat turns a day-first date string into a literal that SQLite can compare
            // with stored Dt values. The half-open range from 05/03 to 06/03 catches the 14:07
            // row. With the second argument true the time is included, so an exact match works.
            Assert.Equal("Pen", db.ExecuteScalar("select Name from Items where Dt >= " + db.DBDateFormat("05/03/2024") + " and Dt < " + db.DBDateFormat("06/03/2024")).ValueString());
            Assert.Equal("Pen", db.ExecuteScalar("select Name from Items where Dt = " + db.DBDateFormat("05/03/2024 14:07", true)).ValueString());
        }
    }
}
