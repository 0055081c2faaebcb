// SQL Server stand-in: the TDS 7.4 wire format of Microsoft SQL Server (tokens, type infos, values) as System.Data.SqlClient reads and writes it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    public enum ColType { Int, BigInt, SmallInt, TinyInt, Bit, Decimal, Money, Float, Real, NVarChar, NVarCharMax, DateTime, Guid, VarBinary, VarBinaryMax }

    public sealed class Column
    {
        public string Name;
        public ColType Type;
        public byte Scale;
        internal bool Known = true;
        public Column(string name, ColType type, byte scale = 0) { Name = name; Type = type; Scale = scale; }
    }

    sealed class TdsReader
    {
        readonly byte[] b; int pos;
        public TdsReader(byte[] data) { b = data; }
        public int Remaining => b.Length - pos;
        public byte Peek() => b[pos];
        public byte Byte() => b[pos++];
        public int UShort() { int v = BitConverter.ToUInt16(b, pos); pos += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(b, pos); pos += 4; return v; }
        public long Long() { long v = BitConverter.ToInt64(b, pos); pos += 8; return v; }
        public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(b, pos, r, 0, n); pos += n; return r; }
        public string String(int chars) { var s = Encoding.Unicode.GetString(b, pos, chars * 2); pos += chars * 2; return s; }
        public void SkipAllHeaders() { if (Remaining >= 4) { int n = BitConverter.ToInt32(b, pos); pos += n; } }

        public RpcParam Param()
        {
            var p = new RpcParam { Name = String(Byte()) };
            p.Output = (Byte() & 0x01) != 0;
            byte t = Byte();
            switch (t)
            {
                case 0x26: // INTN
                {
                    int max = Byte(), len = Byte();
                    p.Type = max == 8 ? ColType.BigInt : max == 2 ? ColType.SmallInt : max == 1 ? ColType.TinyInt : ColType.Int;
                    p.Value = len == 0 ? null : len == 1 ? Byte() : len == 2 ? (short)UShort() : len == 4 ? Int() : (object)Long();
                    break;
                }
                case 0x68: { Byte(); int len = Byte(); p.Type = ColType.Bit; p.Value = len == 0 ? null : (object)(Byte() != 0); break; }
                case 0x6D:
                {
                    int max = Byte(), len = Byte(); p.Type = max == 4 ? ColType.Real : ColType.Float;
                    if (len == 4) p.Value = BitConverter.ToSingle(Bytes(4), 0); else if (len == 8) p.Value = BitConverter.ToDouble(Bytes(8), 0);
                    break;
                }
                case 0x6E:
                {
                    Byte(); int len = Byte(); p.Type = ColType.Money;
                    if (len == 4) p.Value = Int() / 10000m;
                    else if (len == 8) { long hi = Int(), lo = (uint)Int(); p.Value = ((hi << 32) | lo) / 10000m; }
                    break;
                }
                case 0x6A: case 0x6C: // DECIMALN, NUMERICN
                {
                    Byte(); Byte(); byte scale = Byte(); int len = Byte();
                    p.Type = ColType.Decimal; p.Scale = scale;
                    if (len > 0)
                    {
                        bool pos = Byte() == 1;
                        var mag = new byte[16]; Array.Copy(Bytes(len - 1), mag, len - 1);
                        p.Value = new decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), !pos, scale);
                    }
                    break;
                }
                case 0x6F:
                {
                    Byte(); int len = Byte(); p.Type = ColType.DateTime;
                    if (len == 8) { int days = Int(); long ticks = (uint)Int(); p.Value = Tds.Epoch.AddDays(days).AddTicks(ticks * TimeSpan.TicksPerSecond / 300); }
                    else if (len == 4) { int days = UShort(), mins = UShort(); p.Value = Tds.Epoch.AddDays(days).AddMinutes(mins); }
                    break;
                }
                case 0x28: case 0x2A: case 0x2B: // DATE, DATETIME2, DATETIMEOFFSET
                {
                    int scale = t == 0x28 ? 0 : Byte(); int len = Byte(); p.Type = ColType.DateTime;
                    if (len == 0) break;
                    long time = 0; int tlen = t == 0x28 ? 0 : scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    var tb = Bytes(tlen); for (int i = tlen - 1; i >= 0; i--) time = (time << 8) | tb[i];
                    for (int i = scale; i < 7; i++) time *= 10;
                    var db = Bytes(3); int days = db[0] | (db[1] << 8) | (db[2] << 16);
                    p.Value = new DateTime(0001, 1, 1).AddDays(days).AddTicks(time);
                    if (t == 0x2B) { int offMin = (short)UShort(); p.Value = ((DateTime)p.Value).AddMinutes(offMin); }
                    break;
                }
                case 0x24: { Byte(); int len = Byte(); p.Type = ColType.Guid; if (len == 16) p.Value = new Guid(Bytes(16)); break; }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: // n/var/char, var/binary
                {
                    int max = UShort(); bool text = t != 0xA5 && t != 0xAD; bool unicode = t == 0xE7 || t == 0xEF;
                    if (text) Bytes(5);
                    p.Type = text ? (max == 0xFFFF ? ColType.NVarCharMax : ColType.NVarChar) : (max == 0xFFFF ? ColType.VarBinaryMax : ColType.VarBinary);
                    byte[] data;
                    if (max == 0xFFFF) data = Plp();
                    else { int len = UShort(); data = len == 0xFFFF ? null : Bytes(len); }
                    p.Value = data == null ? null : !text ? data : (object)(unicode ? Encoding.Unicode : Tds.Ansi).GetString(data);
                    break;
                }
                case 0x63: case 0x23: case 0x22: // NTEXT, TEXT, IMAGE
                {
                    Int(); if (t != 0x22) Bytes(5);
                    p.Type = t == 0x22 ? ColType.VarBinaryMax : ColType.NVarCharMax;
                    int len = Int();
                    byte[] data = len == -1 ? null : Bytes(len);
                    p.Value = data == null ? null : t == 0x22 ? data : (object)(t == 0x63 ? Encoding.Unicode : Tds.Ansi).GetString(data);
                    break;
                }
                default: throw new NotSupportedException($"parameter type 0x{t:X2}");
            }
            return p;
        }

        byte[] Plp()
        {
            long total = Long();
            if (total == -1) return null;
            var ms = new MemoryStream();
            for (int n; (n = Int()) != 0;) ms.Write(Bytes(n), 0, n);
            return ms.ToArray();
        }
    }

    static class Tds
    {
        public static readonly DateTime Epoch = new DateTime(1900, 1, 1);
        public static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    }

    sealed class TdsWriter
    {
        readonly MemoryStream ms = new MemoryStream();
        readonly BinaryWriter o;
        public TdsWriter() { o = new BinaryWriter(ms, Encoding.Unicode); }

        public void Send(Stream net)
        {
            var data = ms.ToArray();
            const int size = 4096 - 8;
            int off = 0;
            do
            {
                int n = Math.Min(size, data.Length - off);
                var head = new byte[] { 0x04, (byte)(off + n >= data.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, 1, 0 };
                net.Write(head, 0, 8);
                net.Write(data, off, n);
                off += n;
            } while (off < data.Length);
            net.Flush();
        }

        void BVarChar(string s) { o.Write((byte)s.Length); o.Write(Encoding.Unicode.GetBytes(s)); }
        void UsVarChar(string s) { o.Write((ushort)s.Length); o.Write(Encoding.Unicode.GetBytes(s)); }

        // Writes token + ushort length + what body writes.
        void Token(byte token, Action body)
        {
            o.Write(token);
            long at = ms.Position; o.Write((ushort)0);
            body();
            long end = ms.Position; ms.Position = at; o.Write((ushort)(end - at - 2)); ms.Position = end;
        }

        public void PreLoginResponse()
        {
            var opts = new (byte id, byte[] data)[] { (0, new byte[] { 16, 0, 0x0F, 0xA0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, new byte[0]), (4, new byte[] { 0 }) };
            int off = opts.Length * 5 + 1;
            foreach (var (id, data) in opts) { o.Write(id); o.Write((byte)(off >> 8)); o.Write((byte)off); o.Write((byte)0); o.Write((byte)data.Length); off += data.Length; }
            o.Write((byte)0xFF);
            foreach (var (_, data) in opts) o.Write(data);
        }

        public void LoginResponse(string database)
        {
            EnvString(1, database, "master");
            Token(0xE3, () => { o.Write((byte)7); o.Write((byte)5); o.Write(Tds.Collation); o.Write((byte)0); });
            Token(0xAD, () => { o.Write((byte)1); o.Write(new byte[] { 0x74, 0, 0, 4 }); BVarChar("Microsoft SQL Server"); o.Write(new byte[] { 16, 0, 0x0F, 0xA0 }); });
            // The packet size is always reported as 4096, whatever the client asked for at login,
            // where SQL Server answers with the size it agreed with the client.
            EnvString(4, "4096", "4096");
            Done(0xFD, 0, 0, 0);
        }

        public void EnvString(byte type, string now, string old) => Token(0xE3, () => { o.Write(type); BVarChar(now); BVarChar(old); });

        public void EnvTransaction(byte type, long id) => Token(0xE3, () =>
        {
            o.Write(type);
            if (type == 8) { o.Write((byte)8); o.Write(id); o.Write((byte)0); }
            else { o.Write((byte)0); o.Write((byte)8); o.Write(id); }
        });

        public void Done(byte token, ushort status, ushort cmd, long count) { o.Write(token); o.Write(status); o.Write(cmd); o.Write(count); }

        public void Error(int number, byte cls, string msg) => Message(0xAA, number, cls, msg);
        public void Info(string msg) => Message(0xAB, 0, 0, msg);
        void Message(byte token, int number, byte cls, string msg) => Token(token, () =>
        {
            o.Write(number); o.Write((byte)1); o.Write(cls); UsVarChar(msg); BVarChar("127.0.0.1"); BVarChar(""); o.Write(1);
        });

        public void ReturnStatus(int v) { o.Write((byte)0x79); o.Write(v); }

        public void ReturnValue(int ordinal, RpcParam p)
        {
            // An nvarchar or varbinary output parameter comes back typed as the MAX variant rather
            // than with its declared length, as SQL Server would send it.
            var col = new Column(p.Name, p.Type == ColType.VarBinary ? ColType.VarBinaryMax : p.Type == ColType.NVarChar ? ColType.NVarCharMax : p.Type, p.Scale);
            o.Write((byte)0xAC); o.Write((ushort)ordinal); BVarChar(p.Name); o.Write((byte)1); o.Write(0); o.Write((ushort)1);
            TypeInfo(col); Value(col, Session.Coerce(col, p.Value));
        }

        public void ColMetadata(IList<Column> cols)
        {
            o.Write((byte)0x81); o.Write((ushort)cols.Count);
            foreach (var c in cols) { o.Write(0); o.Write((ushort)0x09); TypeInfo(c); BVarChar(c.Name == null ? "" : c.Name.Length > 128 ? c.Name.Substring(0, 128) : c.Name); }
        }

        public void Row(IList<Column> cols, object[] row)
        {
            o.Write((byte)0xD1);
            for (int i = 0; i < cols.Count; i++) Value(cols[i], row[i]);
        }

        void TypeInfo(Column c)
        {
            switch (c.Type)
            {
                case ColType.Int: o.Write((byte)0x26); o.Write((byte)4); break;
                case ColType.BigInt: o.Write((byte)0x26); o.Write((byte)8); break;
                case ColType.SmallInt: o.Write((byte)0x26); o.Write((byte)2); break;
                case ColType.TinyInt: o.Write((byte)0x26); o.Write((byte)1); break;
                case ColType.Bit: o.Write((byte)0x68); o.Write((byte)1); break;
                // Every decimal is described with length 17, precision 38 and only its own scale,
                // where SQL Server sends the column's declared precision.
                case ColType.Decimal: o.Write((byte)0x6A); o.Write((byte)17); o.Write((byte)38); o.Write(c.Scale); break;
                case ColType.Money: o.Write((byte)0x6E); o.Write((byte)8); break;
                case ColType.Float: o.Write((byte)0x6D); o.Write((byte)8); break;
                case ColType.Real: o.Write((byte)0x6D); o.Write((byte)4); break;
                // Every non-MAX nvarchar is declared with 8000 as its maximum length, whatever the
                // source column allows. SQL Server sends the declared length.
                case ColType.NVarChar: o.Write((byte)0xE7); o.Write((ushort)8000); o.Write(Tds.Collation); break;
                case ColType.NVarCharMax: o.Write((byte)0xE7); o.Write((ushort)0xFFFF); o.Write(Tds.Collation); break;
                // All date and time values go out as the 8-byte legacy DATETIME type, so date,
                // datetime2 and datetimeoffset results arrive at 1/300-second precision. SQL
                // Server keeps each value's own type.
                case ColType.DateTime: o.Write((byte)0x6F); o.Write((byte)8); break;
                case ColType.Guid: o.Write((byte)0x24); o.Write((byte)16); break;
                case ColType.VarBinary: o.Write((byte)0xA5); o.Write((ushort)8000); break;
                case ColType.VarBinaryMax: o.Write((byte)0xA5); o.Write((ushort)0xFFFF); break;
            }
        }

        void Value(Column c, object v)
        {
            bool nul = v == null || v is DBNull;
            switch (c.Type)
            {
                case ColType.Int: if (nul) o.Write((byte)0); else { o.Write((byte)4); o.Write(Convert.ToInt32(v)); } break;
                case ColType.BigInt: if (nul) o.Write((byte)0); else { o.Write((byte)8); o.Write(Convert.ToInt64(v)); } break;
                case ColType.SmallInt: if (nul) o.Write((byte)0); else { o.Write((byte)2); o.Write(Convert.ToInt16(v)); } break;
                case ColType.TinyInt: if (nul) o.Write((byte)0); else { o.Write((byte)1); o.Write(Convert.ToByte(v)); } break;
                case ColType.Bit: if (nul) o.Write((byte)0); else { o.Write((byte)1); o.Write((byte)(Convert.ToBoolean(v) ? 1 : 0)); } break;
                case ColType.Float: if (nul) o.Write((byte)0); else { o.Write((byte)8); o.Write(Convert.ToDouble(v)); } break;
                case ColType.Real: if (nul) o.Write((byte)0); else { o.Write((byte)4); o.Write(Convert.ToSingle(v)); } break;
                case ColType.Money:
                    if (nul) o.Write((byte)0);
                    else { long m = (long)Math.Round(Convert.ToDecimal(v) * 10000m); o.Write((byte)8); o.Write((int)(m >> 32)); o.Write((int)m); }
                    break;
                case ColType.Decimal:
                    if (nul) { o.Write((byte)0); break; }
                    decimal d = Math.Round(Convert.ToDecimal(v), c.Scale);
                    decimal scaled = decimal.Truncate(Math.Abs(d) * Pow10(c.Scale));
                    int[] bits = decimal.GetBits(scaled);
                    o.Write((byte)17); o.Write((byte)(d < 0 ? 0 : 1)); o.Write(bits[0]); o.Write(bits[1]); o.Write(bits[2]); o.Write(0);
                    break;
                case ColType.DateTime:
                    if (nul) { o.Write((byte)0); break; }
                    var t = (DateTime)v;
                    o.Write((byte)8); o.Write((int)(t.Date - Tds.Epoch).TotalDays);
                    o.Write((uint)Math.Round(t.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond));
                    break;
                case ColType.Guid: if (nul) o.Write((byte)0); else { o.Write((byte)16); o.Write(((Guid)v).ToByteArray()); } break;
                case ColType.NVarChar: case ColType.VarBinary:
                    if (nul) o.Write((ushort)0xFFFF);
                    else { var b = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, Session.Invariant)); o.Write((ushort)b.Length); o.Write(b); }
                    break;
                case ColType.NVarCharMax: case ColType.VarBinaryMax:
                    if (nul) { o.Write(-1L); break; }
                    var p = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, Session.Invariant));
                    o.Write((long)p.Length);
                    if (p.Length > 0) { o.Write(p.Length); o.Write(p); }
                    o.Write(0);
                    break;
            }
        }

        static decimal Pow10(int n) { decimal r = 1; while (n-- > 0) r *= 10; return r; }
    }
}
