// Stands in for SQL Server: TDS data types, decoding typed RPC parameters and encoding result columns.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>
    /// Decodes typed RPC parameters from a TdsReader into plain CLR values. Through ColumnPlan, it
    /// maps a result column's declared SQL type to one wire type, converts each engine value to
    /// that type, and writes the column's COLMETADATA entry and its ROW values.
    /// </summary>
    static class TdsTypes
    {
        // TDS type codes (MS-TDS 2.2.5.4)
        public const byte NullType = 0x1F, Int1 = 0x30, Bit = 0x32, Int2 = 0x34, Int4 = 0x38, DateTim4 = 0x3A, Flt4 = 0x3B,
            Money = 0x3C, DateTime = 0x3D, Flt8 = 0x3E, Money4 = 0x7A, Int8 = 0x7F,
            Guid = 0x24, IntN = 0x26, DecimalLegacy = 0x37, NumericLegacy = 0x3F, BitN = 0x68, DecimalN = 0x6A, NumericN = 0x6C,
            FltN = 0x6D, MoneyN = 0x6E, DateTimN = 0x6F, DateN = 0x28, TimeN = 0x29, DateTime2N = 0x2A, DateTimeOffsetN = 0x2B,
            BigVarBinary = 0xA5, BigVarChar = 0xA7, BigBinary = 0xAD, BigChar = 0xAF, NVarChar = 0xE7, NChar = 0xEF,
            Xml = 0xF1, Text = 0x23, Image = 0x22, NText = 0x63, Variant = 0x62;

        static readonly DateTime Base1900 = new(1900, 1, 1);
        const ulong PlpNull = 0xFFFFFFFFFFFFFFFF;

        /// <summary>Reads one parameter's TYPE_INFO and value (RPC parameter data) as a CLR value the engine takes.</summary>
        public static object? ReadValue(TdsReader r)
        {
            byte t = r.Byte();
            switch (t)
            {
                case NullType: return null;
                case Int1: return r.Byte();
                case Bit: return r.Byte() != 0;
                case Int2: return r.Short();
                case Int4: return r.Int();
                case Int8: return r.Long();
                // A real parameter comes out here as a double, where SQL Server keeps it as a
                // four-byte real.
                case Flt4: return (double)r.Single();
                case Flt8: return r.Double();
                case Money: return ReadMoney(r, 8);
                case Money4: return ReadMoney(r, 4);
                case DateTime: return ReadDateTime(r, 8);
                case DateTim4: return ReadDateTime(r, 4);
                case IntN:
                    {
                        r.Byte();
                        int len = r.Byte();
                        return len switch { 0 => null, 1 => r.Byte(), 2 => r.Short(), 4 => r.Int(), _ => (object)r.Long() };
                    }
                case BitN: { r.Byte(); int len = r.Byte(); return len == 0 ? null : r.Byte() != 0; }
                case FltN: { r.Byte(); int len = r.Byte(); return len == 0 ? null : len == 4 ? (double)r.Single() : r.Double(); }
                case MoneyN: { r.Byte(); int len = r.Byte(); return len == 0 ? null : ReadMoney(r, len); }
                case DateTimN: { r.Byte(); int len = r.Byte(); return len == 0 ? null : ReadDateTime(r, len); }
                case DecimalN: case NumericN: case DecimalLegacy: case NumericLegacy:
                    {
                        r.Byte();
                        r.Byte(); // precision
                        int scale = r.Byte();
                        int len = r.Byte();
                        if (len == 0) return null;
                        bool positive = r.Byte() == 1;
                        var mag = new BigInteger(r.Bytes(len - 1), isUnsigned: true);
                        decimal d = (decimal)mag;
                        for (int i = 0; i < scale; i++) d /= 10m;
                        return positive ? d : -d;
                    }
                // A uniqueidentifier parameter comes out as its text in this stub, not as a Guid
                // value as in SQL Server.
                case Guid: { r.Byte(); int len = r.Byte(); return len == 0 ? null : new Guid(r.Bytes(16)).ToString(); }
                case DateN: { int len = r.Byte(); return len == 0 ? null : new DateTime(1, 1, 1).AddDays(r.UIntN(3)); }
                case TimeN:
                    {
                        int scale = r.Byte(); int len = r.Byte();
                        // A time parameter comes out as a string in this stub, where SQL Server
                        // keeps it as the time type.
                        return len == 0 ? null : Base1900.Add(ReadTime(r, len, scale)).ToString("HH:mm:ss.fffffff", CultureInfo.InvariantCulture);
                    }
                case DateTime2N:
                    {
                        int scale = r.Byte(); int len = r.Byte();
                        if (len == 0) return null;
                        var time = ReadTime(r, len - 3, scale);
                        return new DateTime(1, 1, 1).AddDays(r.UIntN(3)).Add(time);
                    }
                case DateTimeOffsetN:
                    {
                        int scale = r.Byte(); int len = r.Byte();
                        if (len == 0) return null;
                        var time = ReadTime(r, len - 5, scale);
                        var utc = new DateTime(1, 1, 1).AddDays(r.UIntN(3)).Add(time);
                        // The offset minutes are added to the UTC value and then dropped, so a
                        // datetimeoffset parameter becomes a plain DateTime holding the clock time
                        // at that offset. SQL Server keeps it as datetimeoffset with its offset.
                        return utc.AddMinutes(r.Short());
                    }
                case BigVarChar: case BigChar: case NVarChar: case NChar: case BigVarBinary: case BigBinary:
                    {
                        int maxLen = r.UShort();
                        bool binary = t == BigVarBinary || t == BigBinary;
                        if (!binary) r.Bytes(5); // collation
                        byte[]? raw;
                        if (maxLen == 0xFFFF) raw = ReadPlp(r);
                        else { int len = r.UShort(); raw = len == 0xFFFF ? null : r.Bytes(len); }
                        if (raw == null) return null;
                        if (binary) return raw;
                        return t == NVarChar || t == NChar ? Encoding.Unicode.GetString(raw) : Encoding.Latin1.GetString(raw);
                    }
                case Text: case NText: case Image:
                    {
                        r.Int(); // max length
                        if (t != Image) r.Bytes(5);
                        int len = r.Int();
                        if (len == -1) return null;
                        var raw = r.Bytes(len);
                        return t == Image ? raw : t == NText ? Encoding.Unicode.GetString(raw) : Encoding.Latin1.GetString(raw);
                    }
                case Xml:
                    {
                        if (r.Byte() != 0) { r.BVarChar(); r.BVarChar(); r.UsVarChar(); }
                        var raw = ReadPlp(r);
                        return raw == null ? null : Encoding.Unicode.GetString(raw);
                    }
                default:
                    // Parameters of any other type, such as sql_variant or table-valued
                    // parameters, are refused here, while SQL Server accepts them.
                    throw new SqlServerError($"The stand-in does not take parameters of TDS type 0x{t:X2}.", 8016);
            }
        }

        static byte[]? ReadPlp(TdsReader r)
        {
            ulong total = (ulong)r.Long();
            if (total == PlpNull) return null;
            var ms = new System.IO.MemoryStream();
            while (true)
            {
                int chunk = r.Int();
                if (chunk == 0) break;
                var b = r.Bytes(chunk);
                ms.Write(b, 0, b.Length);
            }
            return ms.ToArray();
        }

        static decimal ReadMoney(TdsReader r, int len)
        {
            long v = len == 4 ? r.Int() : ((long)r.Int() << 32) | r.UInt();
            return v / 10000m;
        }

        static System.DateTime ReadDateTime(TdsReader r, int len)
        {
            if (len == 4)
            {
                int days = r.UShort(), mins = r.UShort();
                return Base1900.AddDays(days).AddMinutes(mins);
            }
            int d = r.Int();
            uint ticks = r.UInt();
            return Base1900.AddDays(d).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0)));
        }

        static TimeSpan ReadTime(TdsReader r, int len, int scale)
        {
            ulong v = r.UIntN(len);
            for (int i = scale; i < 7; i++) v *= 10;
            return TimeSpan.FromTicks((long)v);
        }

        // ---- result columns ----

        /// <summary>How one result column goes on the wire: its TDS type and the CLR value each row holds for it.</summary>
        public sealed class ColumnPlan
        {
            public string Name = "";
            public string Kind = "nvarchar";   // int bigint smallint tinyint bit nvarchar varbinary datetime smalldatetime date datetime2 money smallmoney float real decimal
            public byte Precision = 18, Scale = 4;
            public bool Max, Numeric;

            public static ColumnPlan For(ResultColumn c)
            {
                var p = new ColumnPlan { Name = c.Name ?? "", Precision = c.Precision, Scale = c.Scale };
                string t = (c.SqlType ?? "nvarchar").Trim().ToLowerInvariant();
                string args = "";
                int paren = t.IndexOf('(');
                if (paren >= 0) { args = t.Substring(paren + 1).TrimEnd(')', ' '); t = t.Substring(0, paren).Trim(); }
                // Type names not listed here, such as varchar, char, uniqueidentifier, time or
                // datetimeoffset, all go out as nvarchar. SQL Server sends each of these with its
                // own TDS type.
                p.Kind = t switch
                {
                    "int" or "integer" => "int",
                    "bigint" or "smallint" or "tinyint" or "bit" or "datetime" or "smalldatetime" or "date" or "datetime2"
                        or "money" or "smallmoney" or "float" or "real" => t,
                    "double" => "float",
                    "decimal" or "numeric" => "decimal",
                    "varbinary" or "binary" or "image" or "timestamp" or "rowversion" => "varbinary",
                    _ => "nvarchar",
                };
                p.Numeric = t == "numeric";
                if (args == "max" || t == "ntext" || t == "text" || t == "xml" || t == "image") p.Max = true;
                if (p.Kind == "decimal" && args.Length > 0)
                {
                    var parts = args.Split(',');
                    if (byte.TryParse(parts[0].Trim(), out var pr)) p.Precision = pr;
                    p.Scale = parts.Length > 1 && byte.TryParse(parts[1].Trim(), out var sc) ? sc : (byte)0;
                }
                if (p.Kind == "decimal")
                {
                    if (p.Precision < 1 || p.Precision > 38) p.Precision = 38;
                    if (p.Scale > p.Precision) p.Scale = p.Precision;
                }
                return p;
            }

            int DecimalBytes => Precision <= 9 ? 4 : Precision <= 19 ? 8 : Precision <= 28 ? 12 : 16;

            /// <summary>Converts a value from the engine to this column's CLR type (as SQL Server's implicit conversion would).</summary>
            public object? Convert(object? v)
            {
                if (v == null || v is DBNull) return null;
                try
                {
                    switch (Kind)
                    {
                        case "int": return checked((int)ToLong(v));
                        case "bigint": return ToLong(v);
                        case "smallint": return checked((short)ToLong(v));
                        case "tinyint": return checked((byte)ToLong(v));
                        case "bit":
                            if (v is bool b) return b;
                            if (v is string s && bool.TryParse(s.Trim(), out var sb)) return sb;
                            return ToDecimal(v) != 0;
                        case "money": case "smallmoney": return Math.Round(ToDecimal(v), 4, MidpointRounding.AwayFromZero);
                        case "decimal":
                            {
                                var d = Math.Round(ToDecimal(v), Scale, MidpointRounding.AwayFromZero);
                                if (Math.Abs(d) >= Pow10(Precision - Scale)) throw new OverflowException();
                                return d;
                            }
                        case "float": case "real":
                            return v is string fs ? double.Parse(fs, NumberStyles.Float, CultureInfo.InvariantCulture) : System.Convert.ToDouble(v, CultureInfo.InvariantCulture);
                        case "datetime": case "smalldatetime": case "date": case "datetime2":
                            {
                                var d = ToDate(v);
                                if (Kind == "date") d = d.Date;
                                if (Kind == "datetime" && d.Year < 1753) throw new OverflowException();
                                if (Kind == "smalldatetime")
                                {
                                    d = new System.DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0).AddMinutes(d.Second >= 30 ? 1 : 0);
                                    if (d.Year < 1900 || d.Year > 2079) throw new OverflowException();
                                }
                                return d;
                            }
                        case "varbinary": return v is byte[] ? v : Encoding.Unicode.GetBytes(ToText(v));
                        default: return ToText(v);
                    }
                }
                catch (Exception e) when (e is FormatException || e is OverflowException || e is InvalidCastException || e is ArgumentException)
                {
                    throw new SqlServerError($"Conversion failed when converting the value '{ToText(v)}' to data type {Kind}.", 245);
                }
            }

            static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n && i < 28; i++) r *= 10; return n > 28 ? decimal.MaxValue : r; }

            static long ToLong(object v) => v switch
            {
                bool b => b ? 1 : 0,
                double d => checked((long)Math.Truncate(d)),
                float f => checked((long)Math.Truncate(f)),
                decimal m => (long)decimal.Truncate(m),
                string s => long.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out var l) ? l
                    : (long)decimal.Truncate(decimal.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)),
                System.DateTime dt => (long)(dt - Base1900).TotalDays,
                _ => System.Convert.ToInt64(v, CultureInfo.InvariantCulture),
            };

            static decimal ToDecimal(object v) => v switch
            {
                bool b => b ? 1 : 0,
                string s => decimal.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture),
                double d => (decimal)d,
                _ => System.Convert.ToDecimal(v, CultureInfo.InvariantCulture),
            };

            static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyyMMdd",
                "yyyyMMdd HH:mm:ss.FFF", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy HH:mm" };

            static System.DateTime ToDate(object v)
            {
                switch (v)
                {
                    case System.DateTime d: return d;
                    case string s:
                        s = s.Trim();
                        if (s.Length == 0) return Base1900;
                        if (System.DateTime.TryParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out var d1)) return d1;
                        return System.DateTime.Parse(s, CultureInfo.InvariantCulture);
                    case double f: return Base1900.AddDays(f);
                    case decimal m: return Base1900.AddDays((double)m);
                    case bool: throw new InvalidCastException();
                    default: return Base1900.AddDays(System.Convert.ToDouble(v, CultureInfo.InvariantCulture));
                }
            }

            static string ToText(object v) => v switch
            {
                string s => s,
                bool b => b ? "1" : "0",
                System.DateTime d => d.ToString(d.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd 00:00:00" : d.Millisecond != 0 ? "yyyy-MM-dd HH:mm:ss.fff" : "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
                byte[] bytes => "0x" + System.Convert.ToHexString(bytes),
                double d => d.ToString("R", CultureInfo.InvariantCulture),
                _ => System.Convert.ToString(v, CultureInfo.InvariantCulture) ?? "",
            };

            /// <summary>Looks at the converted values: text or binary longer than the plain maximum goes as (max).</summary>
            public void Fit(List<object?[]> rows, int col)
            {
                // Here (max) is also chosen from the row values, where SQL Server decides it only
                // from the declared type.
                if (Kind == "nvarchar") foreach (var row in rows) { if (row[col] is string s && s.Length > 4000) { Max = true; break; } }
                if (Kind == "varbinary") foreach (var row in rows) { if (row[col] is byte[] b && b.Length > 8000) { Max = true; break; } }
            }

            /// <summary>Writes this column's part of COLMETADATA: UserType, Flags, TYPE_INFO, ColName.</summary>
            public void WriteMetadata(TdsWriter w, bool tds72)
            {
                if (tds72) w.Int(0); else w.UShort(0);
                // Every column is flagged nullable, even NOT NULL and key columns, which SQL
                // Server marks as non-nullable.
                w.UShort(0x0009); // nullable, updateable unknown
                switch (Kind)
                {
                    case "int": w.Byte(IntN); w.Byte(4); break;
                    case "bigint": w.Byte(IntN); w.Byte(8); break;
                    case "smallint": w.Byte(IntN); w.Byte(2); break;
                    case "tinyint": w.Byte(IntN); w.Byte(1); break;
                    case "bit": w.Byte(BitN); w.Byte(1); break;
                    case "datetime": w.Byte(DateTimN); w.Byte(8); break;
                    case "smalldatetime": w.Byte(DateTimN); w.Byte(4); break;
                    case "date": w.Byte(DateN); break;
                    case "datetime2": w.Byte(DateTime2N); w.Byte(7); break;
                    case "money": w.Byte(MoneyN); w.Byte(8); break;
                    case "smallmoney": w.Byte(MoneyN); w.Byte(4); break;
                    case "float": w.Byte(FltN); w.Byte(8); break;
                    case "real": w.Byte(FltN); w.Byte(4); break;
                    case "decimal": w.Byte(Numeric ? NumericN : DecimalN); w.Byte(1 + DecimalBytes); w.Byte(Precision); w.Byte(Scale); break;
                    case "varbinary": w.Byte(BigVarBinary); w.UShort(Max && tds72 ? 0xFFFF : 8000); break;
                    // Text and binary columns that are not (max) declare 8000 bytes whatever their
                    // declared length. SQL Server sends the declared size, for example 100 bytes
                    // for nvarchar(50).
                    default: w.Byte(NVarChar); w.UShort(Max && tds72 ? 0xFFFF : 8000); w.Bytes(TdsConnection.Collation); break;
                }
                w.BVarChar(Name.Length > 128 ? Name.Substring(0, 128) : Name);
            }

            /// <summary>Writes one converted value of this column in a ROW token.</summary>
            public void WriteValue(TdsWriter w, object? v, bool tds72)
            {
                switch (Kind)
                {
                    case "int": if (v == null) w.Byte(0); else { w.Byte(4); w.Int((int)v); } break;
                    case "bigint": if (v == null) w.Byte(0); else { w.Byte(8); w.Long((long)v); } break;
                    case "smallint": if (v == null) w.Byte(0); else { w.Byte(2); w.UShort((short)v); } break;
                    case "tinyint": if (v == null) w.Byte(0); else { w.Byte(1); w.Byte((byte)v); } break;
                    case "bit": if (v == null) w.Byte(0); else { w.Byte(1); w.Byte((bool)v ? 1 : 0); } break;
                    case "datetime":
                        if (v == null) { w.Byte(0); break; }
                        {
                            var d = (System.DateTime)v;
                            int days = (int)(d.Date - Base1900).TotalDays;
                            long ticks = (long)Math.Round(d.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0));
                            if (ticks >= 300L * 86400) { days++; ticks = 0; }
                            w.Byte(8); w.Int(days); w.Int((int)ticks);
                        }
                        break;
                    case "smalldatetime":
                        if (v == null) { w.Byte(0); break; }
                        {
                            var d = (System.DateTime)v;
                            w.Byte(4); w.UShort((int)(d.Date - Base1900).TotalDays); w.UShort((int)d.TimeOfDay.TotalMinutes);
                        }
                        break;
                    case "date":
                        if (v == null) { w.Byte(0); break; }
                        WriteDays(w, (System.DateTime)v, 3);
                        break;
                    case "datetime2":
                        if (v == null) { w.Byte(0); break; }
                        {
                            var d = (System.DateTime)v;
                            w.Byte(8);
                            long t = d.TimeOfDay.Ticks;
                            for (int i = 0; i < 5; i++) { w.Byte((int)(t & 0xFF)); t >>= 8; }
                            WriteDays(w, d, 0);
                        }
                        break;
                    case "money": case "smallmoney":
                        if (v == null) { w.Byte(0); break; }
                        {
                            long m = (long)((decimal)v * 10000m);
                            if (Kind == "smallmoney") { w.Byte(4); w.Int((int)m); }
                            else { w.Byte(8); w.Int((int)(m >> 32)); w.Int((int)m); }
                        }
                        break;
                    case "float": if (v == null) w.Byte(0); else { w.Byte(8); w.Long(BitConverter.DoubleToInt64Bits((double)v)); } break;
                    case "real": if (v == null) w.Byte(0); else { w.Byte(4); w.Int(BitConverter.SingleToInt32Bits((float)(double)v)); } break;
                    case "decimal":
                        if (v == null) { w.Byte(0); break; }
                        {
                            var d = (decimal)v;
                            var bits = decimal.GetBits(d);
                            int scale = (bits[3] >> 16) & 0xFF;
                            var mag = new BigInteger((uint)bits[0]) | (new BigInteger((uint)bits[1]) << 32) | (new BigInteger((uint)bits[2]) << 64);
                            for (int i = scale; i < Scale; i++) mag *= 10;
                            for (int i = Scale; i < scale; i++) mag /= 10;
                            var bytes = mag.ToByteArray(isUnsigned: true);
                            int n = DecimalBytes;
                            w.Byte(1 + n);
                            w.Byte(d < 0 ? 0 : 1);
                            for (int i = 0; i < n; i++) w.Byte(i < bytes.Length ? bytes[i] : 0);
                        }
                        break;
                    case "varbinary": WriteVarLen(w, (byte[]?)v, tds72); break;
                    default: WriteVarLen(w, v == null ? null : Encoding.Unicode.GetBytes((string)v), tds72); break;
                }
            }

            static void WriteDays(TdsWriter w, System.DateTime d, int lengthPrefix)
            {
                if (lengthPrefix > 0) w.Byte(lengthPrefix);
                int days = (int)(d.Date - new System.DateTime(1, 1, 1)).TotalDays;
                w.Byte(days); w.Byte(days >> 8); w.Byte(days >> 16);
            }

            void WriteVarLen(TdsWriter w, byte[]? data, bool tds72)
            {
                if (Max && tds72)
                {
                    if (data == null) { w.Long(-1); return; }
                    w.Long(data.Length);
                    if (data.Length > 0) { w.Int(data.Length); w.Bytes(data); }
                    w.Int(0);
                    return;
                }
                if (data == null) { w.UShort(0xFFFF); return; }
                // For a client older than TDS 7.2, a (max) value is cut to 8000 bytes here. SQL
                // Server instead sends such columns to these clients as text, ntext or image, in
                // full.
                if (data.Length > 8000) Array.Resize(ref data, 8000);
                w.UShort(data.Length);
                w.Bytes(data);
            }
        }
    }
}
