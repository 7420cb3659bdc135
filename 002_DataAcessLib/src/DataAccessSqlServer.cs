/*
 * Runs SQL text against SQL Server over one connection, MyDc, which the constructor opens. Each
 * data method returns rows, an affected-statement result or a scalar wrapped in a result object
 * with a DataState, and throws only when RaiseErr is set. When UseTransaction is true, every
 * command joins MyTrans. With ConBehavior.None that single transaction spans all calls and the
 * caller ends it through Commit, Rollback or a close method. Any other behavior commits after each
 * successful call and rolls back after a failed one, and CallTransaction then begins a fresh
 * transaction for the next call. AutoClose also closes the connection in each call's finally
 * block, and the next call reopens it.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using System.Threading.Tasks;

namespace DataAcessLib
{
    public class DataAccessSqlServer : IDataAccess
    {
        /// <summary>
        /// Current transaction. With UseTransaction false it stays null, because only the
        /// constructor and CallTransaction assign it and every use sits behind a UseTransaction
        /// check.
        /// </summary>
        public SqlTransaction MyTrans;
        /// <summary>
        /// Single connection shared by every call. It is opened in the constructor and reopened by
        /// any data method that finds it closed.
        /// </summary>
        public SqlConnection MyDc = new SqlConnection();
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
        /// Opens the connection at once, so a bad connection string or an unreachable server throws
        /// here rather than on the first query. With _UseTransaction the transaction starts
        /// immediately and covers all later commands until it is ended.
        /// </summary>
        public DataAccessSqlServer(string _ConStr, bool _UseTransaction=false, ConBehavior _ConBehavior = ConBehavior.None)
        {
            MyConnectionString = _ConStr;
            MyConnectionBehavior = _ConBehavior;
            UseTransaction = _UseTransaction;
            MyDc.ConnectionString = MyConnectionString;
            MyDc.Open();
            if (_UseTransaction) MyTrans = MyDc.BeginTransaction();

        }
        /// <summary>
        /// Does nothing when UseTransaction is false, and the connection stays open either way.
        /// </summary>
        public void Commit()
        {
            if (UseTransaction) MyTrans.Commit();
        }
        public void Rollback()
        {
            if (UseTransaction) MyTrans.Rollback();
        }
        public void Close()
        {
            // Closes the connection only. A later data call reopens it, but CallTransaction begins
            // a new transaction only when the behavior is not None.
            MyDc.Close();
        }
        /// <summary>
        /// A transaction already ended by an earlier call has nothing to commit. A failed commit
        /// still closes the connection and is thrown to the caller.
        /// </summary>
        public void CommitAndClose()
        {
            // An ended SqlTransaction reports a null Connection. That is how a transaction already
            // committed or rolled back by a per-call behavior is detected here.
            if (UseTransaction && MyTrans.Connection != null)
            {
                try
                {
                    MyTrans.Commit();
                }
                catch (Exception){ MyDc.Close(); throw; }
            }

            MyDc.Close();
        }
        /// <summary>
        /// Errors from the rollback are swallowed so the close still runs. One such error is a
        /// transaction that a per-call commit has already ended.
        /// </summary>
        public void RollbackAndClose()
        {
            if (UseTransaction)
            {
                try
                {
                    MyTrans.Rollback();
                }
                catch (Exception ){ }
            }
            MyDc.Close();
        }

        /// <summary>
        /// A behavior other than None ends the transaction at the end of each call, so the next
        /// call starts a new one.
        /// </summary>
        private SqlTransaction CallTransaction()
        {
            // Under None the constructor's transaction is returned as it is. Otherwise a null
            // Connection marks MyTrans as ended by the previous call's commit or rollback, and a
            // new one is begun on MyDc.
            if (MyConnectionBehavior != ConBehavior.None && MyTrans.Connection == null) MyTrans = MyDc.BeginTransaction();
            return MyTrans;
        }

        /// <summary>
        /// Turns date text into a T-SQL convert fragment for splicing into query text.
        /// Convert.ToDateTime parses with the current culture and throws on text it cannot read.
        /// Without AddTime, style 103 reads day/month/year and the time is dropped. With AddTime,
        /// style 20 reads year first with hours, minutes and seconds. Example: "2024-03-05" without
        /// AddTime gives " convert(smalldatetime,'05/03/2024',103) " when the culture's date
        /// separator is '/'.
        /// </summary>
        public string DBDateFormat(string dt, bool AddTime = false)
        {
            if (AddTime)
            {
                return string.Format(" convert(smalldatetime,'{0:yyyy/MM/dd HH:mm:ss}',20) ", Convert.ToDateTime(dt));
            }
            return string.Format(" convert(smalldatetime,'{0:dd/MM/yyyy}',103) ", Convert.ToDateTime(dt));
        }
        /// <summary>
        /// Reads every row of the query into a ResultSet. Header and Types come from the reader's
        /// column metadata, and each row is copied into its own object array with nulls replaced by
        /// FixDbNullValues. The state is Ok when at least one row came back, Empty when none did,
        /// and Error with the exception message on failure. Error is returned rather than thrown
        /// unless RaiseErr is true.
        /// </summary>
        public ResultSet GetData(string Sql,bool RaiseErr=false)
        {
            ResultSet RetData = new ResultSet();

            SqlCommand Cmd = new SqlCommand();
            SqlDataReader DbReader = null;
            try
            {
                // AutoClose, or an earlier Close, can leave the connection closed, so it is
                // reopened before use.
                if (MyDc.State == ConnectionState.Closed)
                {
                    MyDc.Open();
                }
                Cmd.Connection = MyDc;
                // SqlClient requires a command on a connection with a pending local transaction to
                // carry that transaction, so every command gets it while UseTransaction is on.
                if(UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                DbReader = Cmd.ExecuteReader();
                //Header 
                RetData.Header = new string[DbReader.FieldCount];
                RetData.Types = new string[DbReader.FieldCount];
                // Holds the column count for now. It is replaced by the row count once reading
                // ends.
                RetData.Count = DbReader.FieldCount;

                for (int i = 0; i < DbReader.FieldCount; i++)
                {
                    RetData.Header[i] = DbReader.GetName(i);
                    // These server type names, such as int or nvarchar, are the keys
                    // FixDbNullValues switches on.
                    RetData.Types[i] = DbReader.GetDataTypeName(i);
                }

                if (DbReader.HasRows)
                {

                    //data
                    while (DbReader.Read())
                    {
                        // A new array per row, because each array is kept in Data rather than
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
                // Closed before the commit below, so the reader is no longer open on the
                // connection when the transaction ends.
                DbReader.Close();
                // Example: a query returning three rows of five columns ends with Count 3 and
                // FieldsCount 5.
                RetData.Count = RetData.Data.Count;
                RetData.FieldsCount = RetData.Header.Count();
                // Per-call behaviors commit here, so the work is durable when the call returns Ok.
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
                // The rollback ends the per-call transaction, so CallTransaction on the next call
                // sees a null Connection and begins a new one.
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Rollback();
                // Only the message is carried over, not the original exception type or stack
                // trace. The finally block still runs before the new exception leaves.
                if (RaiseErr) throw new Exception(ex.Message);
            } finally
            {
                Cmd.Dispose();
                // Runs after success, error and rethrow alike, so under AutoClose the connection
                // never stays open between calls.
                if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
            }
            return RetData;

        }
        /// <summary>
        /// Follows the same flow as GetData, with the execute and the row reads awaited. Opening
        /// the connection, null replacement, commit and rollback stay synchronous.
        /// </summary>
        public async Task<ResultSet> GetDataAsync(string Sql, bool RaiseErr = false)
        {
            ResultSet RetData = new ResultSet();

            SqlCommand Cmd = new SqlCommand();
            SqlDataReader DbReader = null;
            try
            {
                if (MyDc.State == ConnectionState.Closed)
                {
                    MyDc.Open();
                }
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                DbReader =await Cmd.ExecuteReaderAsync();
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
        /// Non-query execution. A connection closed by AutoClose is reopened first.
        /// </summary>
        public ExecResult ExecuteData(string Sql, bool GetNewID = false, bool RaiseErr = false)
        {
            ExecResult RetValue = new ExecResult();

            SqlCommand Cmd = new SqlCommand();
            try
            {
                if (MyDc.State == ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                if (GetNewID)
                {
                    // SCOPE_IDENTITY() in the same batch gives the identity this statement made; an
                    // insert made by a trigger is in another scope and is not reported.
                    Cmd.CommandText = Sql + "\r\nSelect SCOPE_IDENTITY()";
                    // Convert.ToInt32 throws if no identity exists yet (DBNull) or the value
                    // exceeds int. That path reports Error, and rolls back unless the behavior is None.
                    RetValue.NewID = Convert.ToInt32(Cmd.ExecuteScalar());
                }
                else Cmd.ExecuteNonQuery();
                if (UseTransaction && MyConnectionBehavior != ConBehavior.None) MyTrans.Commit();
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
              // Both steps run on every path. Here the close comes before Cmd.Dispose, the reverse
              // of the read methods.
              if (MyConnectionBehavior == ConBehavior.AutoClose) MyDc.Close();
              Cmd.Dispose();
            }
            return RetValue;
        }
        /// <summary>
        /// Same as ExecuteData, with the statement awaited. The SCOPE_IDENTITY query is appended to
        /// the same batch, so the insert and the identity read run in one round trip.
        /// </summary>
        public async Task<ExecResult> ExecuteDataAsync(string Sql, bool GetNewID = false, bool RaiseErr = false)
        {
            ExecResult RetValue = new ExecResult();

            SqlCommand Cmd = new SqlCommand();
            try
            {
                if (MyDc.State == ConnectionState.Closed) MyDc.Open();
                Cmd.Connection = MyDc;
                if (UseTransaction) Cmd.Transaction = CallTransaction();
                Cmd.CommandText = Sql;
                if (GetNewID)
                {
                    Cmd.CommandText = Sql + "\r\nSelect SCOPE_IDENTITY()";
                    RetValue.NewID = Convert.ToInt32(await Cmd.ExecuteScalarAsync());
                }
                else await Cmd.ExecuteNonQueryAsync();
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
        /// Data holds whatever SqlCommand.ExecuteScalar gives: the first column of the first row,
        /// null when the query yields no rows, and DBNull.Value when that value is null, since
        /// FixDbNullValues is not applied here. On error Data is reset to null.
        /// </summary>
        public ExecScalarResult ExecuteScalar(string Sql, bool RaiseErr = false)
        {
            ExecScalarResult RetValue = new ExecScalarResult();
            SqlCommand Cmd = new SqlCommand();
            try
            {
                if (MyDc.State == ConnectionState.Closed) MyDc.Open();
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
            SqlCommand Cmd = new SqlCommand();
            try
            {
                if (MyDc.State == ConnectionState.Closed) MyDc.Open();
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
        /// Replaces DBNull in each cell according to the column's type name, compared exactly as
        /// the server returned it. Every numeric type gets a boxed int 0, so a null decimal or
        /// bigint comes back as int. Character types get an empty string, binary types an empty
        /// byte array, and date and time types DateDBNullValue. Any other type name, such as
        /// uniqueidentifier or xml, keeps DBNull. Example: a row {5, DBNull, DBNull} typed int,
        /// nvarchar, datetime becomes {5, "", DateDBNullValue}.
        /// </summary>
        private void FixDbNullValues(ref object[] dt, string[] Types)
        {
            for (int i = 0; i < dt.Length; i++)
            {
                if (dt[i] == DBNull.Value)
                {
                    switch (Types[i])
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
                            dt[i] = 0;break;
                        case "date":
                        case "datetimeoffset":
                        case "datetime2":
                        case "smalldatetime":
                        case "datetime":
                        case "time":
                            dt[i] = DateDBNullValue;break;
                        case "char":
                        case "varchar":
                        case "text":
                        case "nchar":
                        case "nvarchar":
                        case "ntext":
                            dt[i] = ""; break;
                        case "binary":
                        case "varbinary":
                        case "image":
                            dt[i] = new byte[0];break;

                    }
                    
                }

            }
        }
    }
}
