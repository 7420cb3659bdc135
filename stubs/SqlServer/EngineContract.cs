// Stands in for SQL Server: the contract between the TDS front end (TdsServer*.cs) and the T-SQL engine on SQLite (Engine*.cs).
using System;
using System.Collections.Generic;

namespace SqlServerStandIn
{
    /// <summary>One column of a result set; SqlType is a SQL Server type name: int, bigint, smallint, tinyint, bit,
    /// nvarchar, datetime, smalldatetime, money, float, decimal.</summary>
    public sealed class ResultColumn
    {
        public string Name = "";
        public string SqlType = "nvarchar";
        public byte Precision = 18;   // decimal only
        public byte Scale = 4;        // decimal only
    }

    /// <summary>What one statement gives back: a result set (Columns not null) or only a count of rows affected.</summary>
    public sealed class StatementResult
    {
        public List<ResultColumn>? Columns;          // null: no result set
        public List<object?[]> Rows = new();          // values: null, int, long, short, byte, bool, string, DateTime, decimal, double
        public int RowsAffected = -1;                 // -1: not counted (e.g. DDL, SET)
    }

    /// <summary>A SQL Server error: the TDS front end sends it as an ERROR token.</summary>
    public sealed class SqlServerError : Exception
    {
        public int Number { get; }
        public SqlServerError(string message, int number = 50000) : base(message) { Number = number; }
    }

    /// <summary>One login's session on one database (one SQLite file). Not thread-safe: one per TDS connection.</summary>
    public interface IEngineSession : IDisposable
    {
        /// <summary>Runs a T-SQL batch. Calls onResult once per statement that yields rows or a count, in order.
        /// Throws SqlServerError for the first failing statement (results already reported stay sent).
        /// parameters: names with the leading '@', values as in StatementResult.Rows (null for NULL).</summary>
        void Execute(string sql, IReadOnlyDictionary<string, object?> parameters, Action<StatementResult> onResult);
        void BeginTransaction();
        void Commit();
        void Rollback();
        bool InTransaction { get; }
    }

    // The engine (Engine*.cs) provides: public sealed class EngineSession : IEngineSession
    //     public static EngineSession Open(string dataFolder, string databaseName)  // dataFolder/databaseName.db, created when new
}
