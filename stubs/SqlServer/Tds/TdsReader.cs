// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// Reads the payload of a TDS request: LOGIN7 fields, ALL_HEADERS, RPC parameter values.
using System.Text;

namespace SqlServerStub.Tds
{
    internal sealed class TdsReader
    {
        private static readonly DateTime Base1900 = new DateTime(1900, 1, 1);
        private readonly byte[] b;
        public int Pos;

        public TdsReader(byte[] data) { b = data; }

        public bool AtEnd => Pos >= b.Length;
        public byte Peek() => b[Pos];
        public byte Byte() => b[Pos++];
        public ushort UShort() { ushort v = BitConverter.ToUInt16(b, Pos); Pos += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(b, Pos); Pos += 4; return v; }
        public uint UInt() => (uint)Int();
        public long Long() { long v = BitConverter.ToInt64(b, Pos); Pos += 8; return v; }
        public byte[] Bytes(int n) { var r = new byte[n]; Buffer.BlockCopy(b, Pos, r, 0, n); Pos += n; return r; }
        public string Unicode(int chars) { string s = Encoding.Unicode.GetString(b, Pos, chars * 2); Pos += chars * 2; return s; }
        public string BVarChar() => Unicode(Byte());
        public string Rest() => Unicode((b.Length - Pos) / 2);

        // LOGIN7 string field: offset/length (in characters) pair at position 'at' of the record
        public string LoginString(int at)
        {
            int off = BitConverter.ToUInt16(b, at), len = BitConverter.ToUInt16(b, at + 2);
            return Encoding.Unicode.GetString(b, off, len * 2);
        }

        public string LoginPassword(int at)
        {
            int off = BitConverter.ToUInt16(b, at), len = BitConverter.ToUInt16(b, at + 2);
            var p = new byte[len * 2];
            for (int i = 0; i < p.Length; i++)
            {
                int x = b[off + i] ^ 0xA5;
                p[i] = (byte)(((x & 0x0F) << 4) | (x >> 4));
            }
            return Encoding.Unicode.GetString(p);
        }

        public void SkipAllHeaders() { int total = Int(); Pos += total - 4; }

        // TYPE_INFO followed by the value, as SqlClient sends RPC parameters
        public object ParamValue()
        {
            byte type = Byte();
            int len;
            switch (type)
            {
                case 0x26: // INTN
                    Byte(); len = Byte();
                    if (len == 0) return DBNull.Value;
                    // A tinyint parameter comes back as short here, while SQL Server keeps it as
                    // tinyint.
                    if (len == 1) return (short)Byte();
                    if (len == 2) return (short)UShort();
                    if (len == 4) return Int();
                    return Long();
                case 0x68: // BITN
                    Byte(); len = Byte();
                    return len == 0 ? DBNull.Value : Byte() != 0;
                case 0x6D: // FLTN
                    Byte(); len = Byte();
                    if (len == 0) return DBNull.Value;
                    if (len == 4) return (double)BitConverter.Int32BitsToSingle(Int());
                    return BitConverter.Int64BitsToDouble(Long());
                case 0x6A: case 0x6C: // DECIMALN, NUMERICN
                {
                    Byte(); Byte(); byte scale = Byte();
                    len = Byte();
                    if (len == 0) return DBNull.Value;
                    bool positive = Byte() == 1;
                    byte[] mag = new byte[16];
                    Buffer.BlockCopy(Bytes(len - 1), 0, mag, 0, len - 1);
                    return new decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), !positive, scale);
                }
                case 0x6E: // MONEYN
                    Byte(); len = Byte();
                    if (len == 0) return DBNull.Value;
                    if (len == 4) return Int() / 10000m;
                    { long hi = Int(); long lo = UInt(); return ((hi << 32) | lo) / 10000m; }
                case 0x6F: // DATETIMEN
                    Byte(); len = Byte();
                    if (len == 0) return DBNull.Value;
                    if (len == 4) { int d = UShort(); int m = UShort(); return Base1900.AddDays(d).AddMinutes(m); }
                    { int days = Int(); uint ticks = UInt(); return Base1900.AddDays(days).AddTicks((long)(ticks / 0.3 + 0.5) * TimeSpan.TicksPerMillisecond); }
                case 0x28: // DATEN
                    len = Byte();
                    return len == 0 ? DBNull.Value : DateTime.MinValue.AddDays(Date3());
                case 0x2A: // DATETIME2N
                {
                    byte scale = Byte(); len = Byte();
                    if (len == 0) return DBNull.Value;
                    long t = 0;
                    for (int i = 0; i < len - 3; i++) t |= (long)Byte() << (8 * i);
                    for (int i = scale; i < 7; i++) t *= 10;
                    return DateTime.MinValue.AddDays(Date3()).AddTicks(t);
                }
                case 0x24: // GUIDN
                    Byte(); len = Byte();
                    return len == 0 ? DBNull.Value : new Guid(Bytes(16));
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: // NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR
                {
                    int max = UShort();
                    byte[] coll = Bytes(5);
                    byte[] data = max == 0xFFFF ? Plp() : ShortData();
                    if (data == null) return DBNull.Value;
                    return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : CodePage(coll).GetString(data);
                }
                case 0x63: case 0x23: // NTEXT, TEXT
                {
                    Int();
                    byte[] coll = Bytes(5);
                    len = Int();
                    if (len == -1) return DBNull.Value;
                    byte[] data = Bytes(len);
                    return type == 0x63 ? Encoding.Unicode.GetString(data) : CodePage(coll).GetString(data);
                }
                case 0xA5: case 0xAD: // BIGVARBINARY, BIGBINARY
                {
                    int max = UShort();
                    byte[] data = max == 0xFFFF ? Plp() : ShortData();
                    return data ?? (object)DBNull.Value;
                }
                case 0x22: // IMAGE
                    Int(); len = Int();
                    return len == -1 ? DBNull.Value : Bytes(len);
                default:
                    // Types not listed, such as time, datetimeoffset, sql_variant, XML, UDT and
                    // table-valued parameters, throw here, although SQL Server accepts them.
                    throw new SqlError($"Typ parametru TDS 0x{type:X2} nie jest obsługiwany.");
            }
        }

        private int Date3() { int d = Byte() | (Byte() << 8) | (Byte() << 16); return d; }

        private byte[] ShortData()
        {
            int len = UShort();
            return len == 0xFFFF ? null : Bytes(len);
        }

        private byte[] Plp()
        {
            long total = Long();
            if (total == -1) return null;
            var ms = new MemoryStream();
            for (int chunk = Int(); chunk != 0; chunk = Int()) ms.Write(Bytes(chunk), 0, chunk);
            return ms.ToArray();
        }

        private static Encoding CodePage(byte[] coll)
        {
            int lcid = coll[0] | (coll[1] << 8) | ((coll[2] & 0x0F) << 16);
            // Only LCID 0x0415 maps to code page 1250, and every other collation falls back to
            // 1252. SQL Server decodes with the code page of the collation actually sent.
            return Encoding.GetEncoding(lcid == 0x0415 ? 1250 : 1252);
        }
    }
}
