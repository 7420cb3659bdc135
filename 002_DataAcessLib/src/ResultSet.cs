/*
 * Holds a tabular query result as rows of object arrays, with Header and Types arrays in the same
 * column order, and reads single cells by column name. A lookup compares the field name with each
 * Header entry exactly and case-sensitively, then indexes Data[row] at the matching position. The
 * typed accessors wrap this lookup and turn failures into fixed defaults.
 */
using System;
using System.Collections.Generic;

namespace DataAcessLib
{
    public class ResultSet
    {
        /// <summary>
        /// Each row array is indexed by the same position as the matching Header and Types entries.
        /// </summary>
        public List<object[]> Data { get; internal set; } = new List<object[]>();

        public string[] Header { get; internal set; }
        // gets the type as a string, which is better to read within queries
        public string[] Types { get; internal set; } 

        public int Count { get; internal set; }

        public int FieldsCount { get; internal set; } 

        public string ErrorMessage { get; internal set; }

        public DataState RetDataState { get; internal set; }
        
        public ResultSet() { }

        /// <summary>
        /// Searches Header in order, so with a duplicated column name the earlier column is always
        /// read. An unknown field throws ArgumentException, and a row outside Data throws
        /// ArgumentOutOfRangeException from the list indexer.
        /// </summary>
        public Object Value(string field, int row = 0)
        {
            for (int i = 0; i < Header.Length; i++)
            {
                if (Header[i] == field) return Data[row][i];
            }
            throw new ArgumentException("Invalid fied name or row.", "Data Access");
        }
        
        /// <summary>
        /// Any failure from Value, including an unknown field or a bad row, is caught and yields 0.
        /// The Int64 and Double accessors below behave the same way.
        /// </summary>
        public int ValueInt32(string field, int row = 0)
        {
            try
            {
                return Convert.ToInt32(Value(field, row));
            }
            catch (Exception)
            {
                return 0;
            }
        }
        
        public Int64 ValueInt64(string field, int row = 0)
        {
            try
            {
                return Convert.ToInt64(Value(field, row));
            }
            catch (Exception)
            {
                return 0;
            }
        }                
        
        public double ValueDouble(string field, int row = 0)
        {
            try
            {
                return Convert.ToDouble(Value(field, row));
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Searches Header itself so it can also read the column's type name. An unknown field
        /// leaves value null and itype empty, which returns an empty string instead of throwing. A
        /// bad row index still throws, because it is read outside any try.
        /// </summary>
        public string ValueString(string field, int row = 0, string format="")
        {
            object value=null;
            string itype = "";
            for (int i = 0; i < Header.Length; i++)
            {
                if (Header[i] == field)
                {
                    value= Data[row][i];
                    itype = Types[i];
                    break;
                }
            }

            // Only date and time type names are formatted. An empty format gives two-digit day,
            // then month, then four-digit year, with the culture's date separator. A DBNull in
            // such a column makes Convert.ToDateTime throw, so the result is "".
            switch (itype)
            {
                case "date":
                case "datetimeoffset":
                case "datetime2":
                case "smalldatetime":
                case "datetime":
                case "time":
                    try
                    {
                        var dtvalue = Convert.ToDateTime(value);
                        if(String.IsNullOrWhiteSpace(format))
                        {
                            return dtvalue.ToString("dd/MM/yyyy");
                        }
                        else
                        {
                            return dtvalue.ToString(format);
                        }                        
                    }
                    catch (Exception)
                    {
                        return "";
                    }

            }
            try
            {
                return Convert.ToString(value);
            }
            catch (Exception)
            {
                return "";
            }
        }

        // 0,1,"true", "false" compatible
        public bool ValueBool(string field, int row = 0)
        {
            // Value is called outside the try, so an unknown field or a bad row throws here
            // instead of returning false.
            Object value = Value(field, row);
            try
            {
                if (value == null) return false;
                if (value.ToString() == "0") return false;
                if (value.ToString() == "1") return true;
                return Convert.ToBoolean(value);
            }
            catch (Exception)
            {
                return false;
            }            
        }

        public DateTime ValueDateTime(string field, int row = 0)
        {
            try
            {
                return Convert.ToDateTime(Value(field, row));                
            }
            catch (Exception)
            {
                return new DateTime(1900,1,1,0,0,0);
            }
        }

        public DateTime? ValueNullableDateTime(string field, int row = 0)
        {
            try
            {
                var val = Value(field, row);
                // DBNull maps to null. Any other failure still returns the same fixed fallback as
                // ValueDateTime rather than null.
                if (val is DBNull) return null;

                return Convert.ToDateTime(Value(field, row));
            }
            catch (Exception)
            {
                return new DateTime(1900, 1, 1, 0, 0, 0);
            }
        }

    }
}
