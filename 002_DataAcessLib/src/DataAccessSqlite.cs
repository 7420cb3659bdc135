/*
 * Runs SQL text against a SQLite database through Microsoft.Data.Sqlite over one connection that
 * the constructor opens. Each data method wraps its outcome in a ResultSet, ExecResult or
 * ExecScalarResult with a DataState, and throws only when RaiseErr is set. When UseTransaction is
 * true, every command joins MyTrans. ConBehavior.None keeps that one transaction open across calls
 * for the caller to end. Other behaviors commit or roll back at the end of each call, and
 * CallTransaction begins the next one. AutoClose also closes the connection after each call. New
 * row IDs come from a separate last_insert_rowid() query, and null replacement matches declared
 * type names in lower case.
 */
using System;
using System.Linq;
using Microsoft.Data.Sqlite;
using System.Threading.Tasks;

namespace DataAcessLib
{
    public class DataAccessSqlite : IDataAccess
    {
        /// <summary>
        /// Current transaction, shared by every command issued while it is active.
        /// </summary>
        public SqliteTransaction MyTrans;
        /// <summary>
        /// Single connection used by every call. It is opened in the constructor and reopened by
        /// any data method that finds it closed.
        /// </summary>
        public SqliteConnection MyDc = new SqliteConnection();
        public string EmptySign => "‚";
        public string ErrorSign => "…";

        /// <summary>
        /// FixDbNullValues puts this value in place of a null date or time column. It defaults to
        /// DBNull.Value, so such nulls stay DBNull unless a caller sets another value before
        /// reading.
        /// </summary>
        public object DateDBNullValue { get; set; } = DBNull.Value;

        public string MyConnectionString { get; set; }
        public ConBehavior MyConnectionBehavior { get; set; }
        public bool UseTransaction { get; set; }

        /// <summary>
        /// Opening here makes a bad connection string throw from construction rather than from the
        /// first query. With the provider's default open mode, a missing database file is created
        /// instead.
        /// </summary>
        public DataAccessSqlite(string _ConStr, bool _UseTransaction = false, ConBehavior _ConBehavior = ConBehavior.None)
        {
            MyConnectionString = _ConStr;
            MyConnectionBehavior = _ConBehavior;
            UseTransaction = _UseTransaction;
            MyDc.ConnectionString = MyConnectionString;
            MyDc.Open();
            // MyTrans is only assigned here and in CallTransaction, so with UseTransaction false it
            // stays null. Every use of it is guarded by UseTransaction.
            if (_UseTransaction) MyTrans = MyDc.BeginTransaction();

        }
        /// <summary>
        /// Does nothing when UseTransaction is false. The connection stays open, and MyTrans keeps
        /// the ended transaction object.
        /// </summary>
        public void Commit()
        {
            if (UseTransaction) MyTrans.Commit();
        }
        /// <summary>
        /// Does nothing when UseTransaction is false. Only a behavior other than None makes
        /// CallTransaction replace the ended transaction on the next call.
        /// </summary>
        public void Rollback()
        {
            if (UseTransaction) MyTrans.Rollback();
        }
        /// <summary>
        /// Closes the connection only. A later data call reopens it, and CallTransaction begins a
        /// new transaction only when the behavior is not None.
        /// </summary>
        public void Close()
        {
            MyDc.Close();
        }
        /// <summary>
        /// A transaction already committed by an earlier call is not committed again. A failed
        /// commit still closes the connection and is thrown to the caller.
        /// </summary>
        public void CommitAndClose()
        {
            // A committed or rolled-back SqliteTransaction reports a null Connection. That is how
            // a transaction ended by a per-call behavior is recognised.
            if (UseTransaction && MyTrans.Connection != null)
            {
                try
                {
                    MyTrans.Commit();
                }
                catch (Exception)
                {
                    MyDc.Close();
                    throw;
                }
            }

            MyDc.Close();
        }
        /// <summary>
        /// Errors from the rollback are swallowed, so Close always runs.
        /// </summary>
        public void RollbackAndClose()
        {
            if (UseTransaction)
            {
                try
                {
                    // Also runs when a per-call commit has already ended the transaction. Any
                    // error from that is swallowed by the empty catch.
                    MyTrans.Rollback();
                }
                catch (Exception)
                {
                }
            }
            MyDc.Close();
        }

        /// <summary>
        /// A behavior other than None ends the transaction at the end of each call, so the next
        /// call starts a new one.
        /// </summary>
        private SqliteTransaction CallTransaction()
        {
            // Under None the constructor's transaction is returned unchanged. Otherwise a null
            // Connection means the previous call's commit or rollback ended it, and a new one is
            // begun on MyDc.
            if (MyConnectionBehavior != ConBehavior.None && MyTrans.Connection == null) MyTrans = MyDc.BeginTransaction();
            return MyTrans;
        }

        /// <summary>
        /// Builds an SQLite datetime() fragment around the date, for splicing into query text.
        /// Convert.ToDateTime parses with the current culture and throws on text it cannot read.
        /// Example: "2024-03-05" without AddTime gives " datetime('2024-03-05') ", which is
        /// '2024-03-05 00:00:00', the form stored dates take.
        /// </summary>
        public string DBDateFormat(string dt, bool AddTime = false)
        {
            if (AddTime)
            {
                // With AddTime the time of day is kept: "2024-03-05 14:30" gives "
                // datetime('2024-03-05 14:30:00') ".
                return string.Format(" datetime('{0:yyyy-MM-dd HH:mm:ss}') ", Convert.ToDateTime(dt));
            }
            return string.Format(" datetime('{0:yyyy-MM-dd}') ", Convert.ToDateTime(dt));
        }
        /// <summary>
        /// Reads every row into a ResultSet: column names and type names first, then one object
        /// array per row with nulls replaced. The state is Ok when at least one row came back,
        /// Empty when none did, and Error with the message on failure. Error is thrown only when
        /// RaiseErr is true.
        /// </summary>
        public ResultSet GetData(string Sql,bool RaiseErr=false)
        {
            ResultSet RetData = new ResultSet();

            SqliteCommand Cmd = new SqliteCommand();
            SqliteDataReader DbReader = null;
            try
            {
                // AutoClose, or an earlier Close, can leave the connection closed, so it is
                // reopened before use.
                if (MyDc.State == System.Data.ConnectionState.Closed)
                {
                    MyDc.Open();
                }
                Cmd.Connection = MyDc;
                // Microsoft.Data.Sqlite rejects a command on a connection with an open transaction
                // unless the command names it, so every command is given MyTrans while
                // UseTransaction is on.
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                DbReader = Cmd.ExecuteReader();
                //Header 
                RetData.Header = new string[DbReader.FieldCount];
                RetData.Types = new string[DbReader.FieldCount];
                // Holds the column count for now. It is replaced by the row count after the reader
                // closes.
                RetData.Count = DbReader.FieldCount;

                for (int i = 0; i < DbReader.FieldCount; i++)
                {
                    RetData.Header[i] = DbReader.GetName(i);
                    // These type names are what FixDbNullValues matches, after lowering them.
                    RetData.Types[i] = DbReader.GetDataTypeName(i);
                }

                if (DbReader.HasRows)
                {

                    //data
                    while (DbReader.Read())
                    {
                        // A new array per row, because each array is stored in Data rather than
                        // reused.
                        object[] tmp = new object[DbReader.FieldCount];
                        DbReader.GetValues(tmp);
                        FixDbNullValues(ref tmp,RetData.Types);
                        RetData.Data.Add(tmp);
                    }

                    RetData.RetDataState = DataState.Ok;
                }
                else
                {
                    RetData.RetDataState = DataState.Empty;
                }
                // Closed before the commit below, so no reader is still open when the transaction
                // ends.
                DbReader.Close();
                // Example: two rows of four columns end with Count 2 and FieldsCount 4.
                RetData.Count = RetData.Data.Count;
                RetData.FieldsCount = RetData.Header.Count();
                // Per-call behaviors commit here, so the work is durable once the call returns Ok.
                // Under None it waits for the caller's Commit.
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
            }
            catch (Exception ex)
            {
                RetData.RetDataState = DataState.Error;
                RetData.ErrorMessage = ex.Message;
                // The reader may have been opened before the failure. The null check covers a
                // failure inside ExecuteReader itself.
                DbReader?.Close();
                // After this rollback, CallTransaction on the next call sees a null Connection and
                // begins a fresh transaction.
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                // Only the message is carried over, not the original exception type or stack
                // trace. The finally block still runs first.
                if (RaiseErr) throw new Exception(ex.Message);
            } finally
            {
                Cmd.Dispose();
                // Runs on success, error and rethrow alike, so under AutoClose the connection is
                // closed after every call.
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
            }
            return RetData;

        }
        /// <summary>
        /// Follows the same flow as GetData, with the execute and the row reads awaited. Opening,
        /// null replacement, commit and rollback stay synchronous.
        /// </summary>
        public async Task<ResultSet> GetDataAsync(string Sql, bool RaiseErr = false)
        {
            ResultSet RetData = new ResultSet();

            SqliteCommand Cmd = new SqliteCommand();
            SqliteDataReader DbReader = null;
            try
            {
                if (MyDc.State == System.Data.ConnectionState.Closed)
                {
                    MyDc.Open();
                }
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                DbReader = await Cmd.ExecuteReaderAsync();
                //Header 
                RetData.Header = new string[DbReader.FieldCount];
                RetData.Types = new string[DbReader.FieldCount];
                RetData.Count = DbReader.FieldCount;

                for (int i = 0; i < DbReader.FieldCount; i++)
                {
                    RetData.Header[i] = DbReader.GetName(i);
                    RetData.Types[i] = DbReader.GetDataTypeName(i);
                }

                if (DbReader.HasRows)
                {

                    //data
                    while (await DbReader.ReadAsync())
                    {
                        object[] tmp = new object[DbReader.FieldCount];
                        DbReader.GetValues(tmp);
                        FixDbNullValues(ref tmp, RetData.Types);
                        RetData.Data.Add(tmp);
                    }

                    RetData.RetDataState = DataState.Ok;
                }
                else
                {
                    RetData.RetDataState = DataState.Empty;
                }
                DbReader.Close();
                RetData.Count = RetData.Data.Count;
                RetData.FieldsCount = RetData.Header.Count();
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
            }
            catch (Exception ex)
            {
                RetData.RetDataState = DataState.Error;
                RetData.ErrorMessage = ex.Message;
                DbReader?.Close();
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                if (RaiseErr) throw new Exception(ex.Message);
            }
            finally
            {
                Cmd.Dispose();
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
            }
            return RetData;

        }

        /// <summary>
        /// Runs a non-query statement. With GetNewID it then reuses the same command, connection
        /// and transaction to read last_insert_rowid(). That function reports the last successful
        /// insert on this connection, so a statement that inserted nothing gives the rowid of an
        /// earlier insert, or 0 if none happened yet.
        /// </summary>
        public ExecResult ExecuteData(string Sql, bool GetNewID = false, bool RaiseErr = false)
        {
            ExecResult RetValue = new ExecResult();

            SqliteCommand Cmd = new SqliteCommand();
            try
            {
                // AutoClose closes the connection after each call, so it is reopened here.
                if (MyDc.State == System.Data.ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                // Runs before the rowid query, so the insert has already happened when
                // last_insert_rowid() is read.
                Cmd.ExecuteNonQuery();
                if (GetNewID)
                {
                    // Replacing the text keeps Connection and Transaction, so the second query
                    // sees the insert even before the commit.
                    Cmd.CommandText = "Select last_insert_rowid()";
                    // Convert.ToInt32 throws OverflowException once the rowid exceeds int range.
                    // That is caught, the call is reported as Error, and the insert is rolled back
                    // when a transaction is in use with a behavior other than None.
                    RetValue.NewID = Convert.ToInt32(Cmd.ExecuteScalar());
                }
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
                // The state is set only after the commit, so a failing commit reports Error.
                RetValue.ExecState = DataState.Ok;
            }
            catch (Exception ex)
            {
                RetValue.ExecState = DataState.Error;
                RetValue.ErrorMessage = ex.Message;
                // With ConBehavior.None the shared transaction stays open for the caller to end.
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                if (RaiseErr) throw new Exception(ex.Message);
            }
            finally
            {
                // Both steps run on every path. Here the close comes before Cmd.Dispose, the
                // reverse of the read methods.
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
                Cmd.Dispose();
            }
            return RetValue;
        }
        /// <summary>
        /// Same as ExecuteData, with the statement and the rowid query awaited. The two run one
        /// after another, so the rowid still follows the insert.
        /// </summary>
        public async Task<ExecResult> ExecuteDataAsync(string Sql, bool GetNewID = false, bool RaiseErr = false)
        {
            ExecResult RetValue = new ExecResult();

            SqliteCommand Cmd = new SqliteCommand();
            try
            {
                if (MyDc.State == System.Data.ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                await Cmd.ExecuteNonQueryAsync();
                if (GetNewID)
                {
                    Cmd.CommandText = "Select last_insert_rowid()";
                    RetValue.NewID = Convert.ToInt32(await Cmd.ExecuteScalarAsync());
                }
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
                RetValue.ExecState = DataState.Ok;
            }
            catch (Exception ex)
            {
                RetValue.ExecState = DataState.Error;
                RetValue.ErrorMessage = ex.Message;
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                if (RaiseErr) throw new Exception(ex.Message);
            }
            finally
            {
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
                Cmd.Dispose();
            }
            return RetValue;
        }

        /// <summary>
        /// Data holds whatever SqliteCommand.ExecuteScalar gives: the first column of the first
        /// row, null when the query yields no rows, and DBNull.Value when that value is null, since
        /// FixDbNullValues is not applied. On error Data is reset to null.
        /// </summary>
        public ExecScalarResult ExecuteScalar(string Sql, bool RaiseErr = false)
        {
            ExecScalarResult RetValue = new ExecScalarResult();
            SqliteCommand Cmd = new SqliteCommand();
            try
            {
                if (MyDc.State == System.Data.ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                object tmp = Cmd.ExecuteScalar();
                RetValue.Data = tmp;
                // The state is set before the commit, so a failing commit turns it into Error in
                // the catch block.
                RetValue.ExecState = DataState.Ok;
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
            }
            catch (Exception ex)
            {
                RetValue.Data = null;
                RetValue.ExecState = DataState.Error;
                RetValue.ErrorMessage = ex.Message;
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                if (RaiseErr) throw new Exception(ex.Message);
            }
            finally
            {
                Cmd.Dispose();
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
            }
            return RetValue;
        }
        /// <summary>
        /// Same as ExecuteScalar, with the command awaited.
        /// </summary>
        public async Task<ExecScalarResult> ExecuteScalarAsync(string Sql, bool RaiseErr = false)
        {
            ExecScalarResult RetValue = new ExecScalarResult();
            SqliteCommand Cmd = new SqliteCommand();
            try
            {
                if (MyDc.State == System.Data.ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                object tmp = await Cmd.ExecuteScalarAsync();
                RetValue.Data = tmp;
                RetValue.ExecState = DataState.Ok;
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
            }
            catch (Exception ex)
            {
                RetValue.Data = null;
                RetValue.ExecState = DataState.Error;
                RetValue.ErrorMessage = ex.Message;
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                if (RaiseErr) throw new Exception(ex.Message);
            }
            finally
            {
                Cmd.Dispose();
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
            }
            return RetValue;
        }
        /// <summary>
        /// Replaces DBNull in place according to the column's declared type name, which must match
        /// a case, compared in lower case: the provider gives some declared names in upper case
        /// (int as INT). Any other type name keeps DBNull.
        /// </summary>
        private void FixDbNullValues(ref object[] dt, string[] Types)
        {
            for (int i = 0; i < dt.Length; i++)
            {
                if (dt[i] == DBNull.Value)
                {
                    // Example: a column declared TEXT gives "text" and its nulls become "". A
                    // column declared INTEGER gives "integer", which no case lists, so its nulls
                    // stay DBNull.
                    switch (Types[i].ToLowerInvariant())
                    {
                        case "int":
                        case "bigint":
                        case "numeric":
                        case "bit":
                        case "smallint":
                        case "decimal":
                        case "smallmoney":
                        case "tinyint":
                        case "money":
                        case "float":
                        case "real":
                            // A boxed int 0 for every numeric name, so a null real or decimal
                            // column comes back as int, not double or decimal.
                            dt[i] = 0; break;
                        case "date":
                        case "datetimeoffset":
                        case "datetime2":
                        case "smalldatetime":
                        case "datetime":
                        case "time":
                            // Whatever DateDBNullValue holds when the row is read. Changing it
                            // later does not alter rows already returned.
                            dt[i] = DateDBNullValue; break;
                        case "char":
                        case "varchar":
                        case "text":
                        case "nchar":
                        case "nvarchar":
                        case "ntext":
                            // Character types get an empty string, so an empty value and a null
                            // read the same afterwards.
                            dt[i] = ""; break;
                        case "binary":
                        case "varbinary":
                        case "image":
                            // A new empty array for each null cell, so no two cells share one
                            // array.
                            dt[i] = new byte[0]; break;

                    }

                }

            }
        }
    }
}
