/*
 * Declares enums for the database engine, connection behaviour and result state, and the
 * IDataAccess contract. That contract runs SQL text and returns a ResultSet, ExecResult or
 * ExecScalarResult, each in a synchronous and a Task-returning form. Transaction and connection
 * lifetime are exposed through UseTransaction, MyConnectionBehavior, and the Commit, Rollback and
 * Close members.
 */
using System;
using System.Data;
using System.Threading.Tasks;

namespace DataAcessLib
{
    public enum DbType
    {
        SqlServer,
        Sqlite,
    }
    
    public enum ConBehavior
    {
        None,
        AutoCommit,
        AutoClose,
    }

    /// <summary>
    /// ExecResult.ExecState, ExecScalarResult.ExecState and ResultSet.RetDataState all report one
    /// of these three states.
    /// </summary>
    public enum DataState
    {
        Ok,
        Empty,
        Error,
    }

    public interface IDataAccess
    {
        // DATA SOURCE AND CONNECTION DEFINITIONS        
        string EmptySign { get; }
        string ErrorSign { get; }

        Object DateDBNullValue { get; set; }
        string MyConnectionString { get; set; }
        ConBehavior MyConnectionBehavior { get; set; }
                
        bool UseTransaction { get; set; }

        void Commit();
        void Rollback();

        // closes a Connection on demand
        void Close();            
        void CommitAndClose();
        void RollbackAndClose();

        // Data Access Methods
        string DBDateFormat(string dt, bool AddTime = false);

        ResultSet GetData(string Sql, bool RaiseErr = false);
        Task<ResultSet> GetDataAsync(string Sql, bool RaiseErr = false);
        
        ExecResult ExecuteData(string Sql, bool GetNewID = false, bool RaiseErr = false);
        Task<ExecResult> ExecuteDataAsync(string Sql, bool GetNewID = false, bool RaiseErr = false);

        ExecScalarResult ExecuteScalar(string Sql, bool RaiseErr =false);
        Task<ExecScalarResult> ExecuteScalarAsync(string Sql, bool RaiseErr = false);
    }
    
}
