// Stands in for SQL Server: byte readers and writers for TDS messages (little-endian, UCS-2 text).
using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>Builds the payload of one TDS response message.</summary>
    sealed class TdsWriter
    {
        readonly MemoryStream _ms = new();

        public long Position => _ms.Position;
        public void Byte(int v) => _ms.WriteByte((byte)v);
        public void UShort(int v) { Byte(v); Byte(v >> 8); }
        public void Int(int v) { UShort(v); UShort(v >> 16); }
        public void Long(long v) { Int((int)v); Int((int)(v >> 32)); }
        public void Bytes(byte[] b) => _ms.Write(b, 0, b.Length);
        public void Ucs2(string s) => Bytes(Encoding.Unicode.GetBytes(s));
        public void BVarChar(string s) { Byte(s.Length); Ucs2(s); }
        public void UsVarChar(string s) { UShort(s.Length); Ucs2(s); }
        public void Append(TdsWriter other) => other._ms.WriteTo(_ms);
        public byte[] ToArray() => _ms.ToArray();

        public void PatchUShort(long pos, int v)
        {
            var buf = _ms.GetBuffer();
            buf[pos] = (byte)v;
            buf[pos + 1] = (byte)(v >> 8);
        }

        public int ReadUShortAt(long pos)
        {
            var buf = _ms.GetBuffer();
            return buf[pos] | (buf[pos + 1] << 8);
        }
    }

    /// <summary>Reads the payload of one TDS request message.</summary>
    sealed class TdsReader
    {
        readonly byte[] _b;
        public int Pos;

        public TdsReader(byte[] b, int pos = 0) { _b = b; Pos = pos; }

        public int Length => _b.Length;
        public bool AtEnd => Pos >= _b.Length;

        void Need(int n)
        {
            if (Pos + n > _b.Length) throw new InvalidDataException("TDS message shorter than its contents say.");
        }

        public byte Byte() { Need(1); return _b[Pos++]; }
        public ushort UShort() { Need(2); var v = (ushort)(_b[Pos] | (_b[Pos + 1] << 8)); Pos += 2; return v; }
        public short Short() => (short)UShort();
        public int Int() { Need(4); var v = BitConverter.ToInt32(_b, Pos); Pos += 4; return v; }
        public uint UInt() => (uint)Int();
        public long Long() { Need(8); var v = BitConverter.ToInt64(_b, Pos); Pos += 8; return v; }
        public float Single() { Need(4); var v = BitConverter.ToSingle(_b, Pos); Pos += 4; return v; }
        public double Double() { Need(8); var v = BitConverter.ToDouble(_b, Pos); Pos += 8; return v; }
        public byte[] Bytes(int n) { Need(n); var r = new byte[n]; Array.Copy(_b, Pos, r, 0, n); Pos += n; return r; }
        public string Ucs2(int chars) { Need(chars * 2); var s = Encoding.Unicode.GetString(_b, Pos, chars * 2); Pos += chars * 2; return s; }
        public string BVarChar() => Ucs2(Byte());
        public string UsVarChar() => Ucs2(UShort());

        /// <summary>Unsigned little-endian integer of n bytes (n up to 8).</summary>
        public ulong UIntN(int n)
        {
            Need(n);
            ulong v = 0;
            for (int i = n - 1; i >= 0; i--) v = (v << 8) | _b[Pos + i];
            Pos += n;
            return v;
        }
    }
}
