/*
 * Wraps one scalar value from ExecuteScalar with its state and error text, and converts it on
 * request. Each typed accessor passes Data to a Convert call and returns a fixed fallback when
 * that call throws: 0, an empty string, false, or a fixed early DateTime. A fallback cannot be
 * told apart from a real stored value of the same kind.
 */
using System;

namespace DataAcessLib
{
    public class ExecScalarResult
    {
        public string ErrorMessage { get; internal set; }

        public DataState ExecState { get; internal set; }

        public Object Data { get; internal set; }

        public string DataType { get; internal set; }

        public ExecScalarResult() { }
        
        public Object Value()
        {
            return Data;
        }

        /// <summary>
        /// A null Data gives 0 from Convert itself. A non-numeric string such as "abc" throws
        /// FormatException and also yields 0.
        /// </summary>
        public int ValueInt32()
        {
            try
            {
                return Convert.ToInt32(Data);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        public Int64 ValueInt64()
        {
            try
            {
                return Convert.ToInt64(Data);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        public double ValueDouble()
        {
            try
            {
                return Convert.ToDouble(Data);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        public string ValueString()
        {
            try
            {
                return Convert.ToString(Data);
            }
            catch (Exception)
            {
                return "";
            }
        }

        public bool ValueBool()
        {            
            try
            {
                // "0" and "1" are checked first because Convert.ToBoolean on a string parses only
                // "True" or "False". Without these checks the string "1" would throw and return
                // false.
                if (Data == null) return false;
                if (Data.ToString() == "0") return false;
                if (Data.ToString() == "1") return true;
                return Convert.ToBoolean(Data);
            }
            catch (Exception)
            {
                return false;
            }
        }          
        
        public DateTime ValueDateTime()
        {
            try
            {
                return Convert.ToDateTime(Data);
            }
            catch (Exception)
            {
                return new DateTime(1900, 1, 1, 0, 0, 0);
            }
        }



    }
}
