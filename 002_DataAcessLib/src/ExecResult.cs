/*
 * Carries the outcome of ExecuteData: a state, error text and NewID, defaulting to 0.
 */
namespace DataAcessLib
{
    public class ExecResult
    {        
        public string ErrorMessage { get; internal set; }

        public DataState ExecState { get; internal set; }

        public int NewID { get; internal set; } = 0;
        
        public ExecResult() { }
    }
}
