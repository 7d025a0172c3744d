// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// Builds the TDS token stream of a response (LOGINACK, ENVCHANGE, COLMETADATA, ROW, DONE, ERROR).
using System.Numerics;
using System.Text;

namespace SqlServerStub.Tds
{
    internal sealed class TdsWriter
    {
        // Polish_CI_AS (LCID 0x0415, code page 1250)
        public static readonly byte[] Collation = { 0x15, 0x04, 0xD0, 0x00, 0x00 };
        private static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        public readonly MemoryStream Buf = new MemoryStream();
        private readonly BinaryWriter w;

        public TdsWriter() { w = new BinaryWriter(Buf); }

        public void Byte(int b) => w.Write((byte)b);
        public void UShort(int v) => w.Write((ushort)v);
        public void Int(int v) => w.Write(v);
        public void Long(long v) => w.Write(v);
        public void Bytes(byte[] b) => w.Write(b);
        private void BVarChar(string s) { Byte(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        public void LoginAck()
        {
            const string prog = "Microsoft SQL Server";
            Byte(0xAD); UShort(1 + 4 + 1 + prog.Length * 2 + 4);
            // TDS 7.4 and version 12.0.2000 are sent whatever the client asked for. SQL Server
            // instead acknowledges the TDS version it negotiated with the client.
            Byte(1); Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });   // TDS 7.4
            BVarChar(prog);
            Bytes(new byte[] { 12, 0, 0x07, 0xD0 });                  // 12.0.2000
        }

        public void EnvString(int type, string newValue, string oldValue)
        {
            Byte(0xE3); UShort(3 + 2 * (newValue.Length + oldValue.Length));
            Byte(type); BVarChar(newValue); BVarChar(oldValue);
        }

        public void EnvBytes(int type, byte[] newValue, byte[] oldValue)
        {
            Byte(0xE3); UShort(3 + newValue.Length + oldValue.Length);
            Byte(type); Byte(newValue.Length); Bytes(newValue); Byte(oldValue.Length); Bytes(oldValue);
        }

        // token: 0xFD DONE, 0xFE DONEPROC, 0xFF DONEINPROC; status: 1 MORE, 2 ERROR, 0x10 COUNT, 0x20 ATTN
        public void Done(int token, int status, int curCmd, long rows)
        {
            Byte(token); UShort(status); UShort(curCmd); Long(rows);
        }

        public void Error(int number, int cls, string message)
        {
            const string server = "SqlServerStub";
            if (message.Length > 4000) message = message.Substring(0, 4000);
            Byte(0xAA); UShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4);
            // State and line number are fixed at 1 and the procedure name is left empty, while SQL
            // Server reports the real ones.
            Int(number); Byte(1); Byte(cls);
            UShort(message.Length); Bytes(Encoding.Unicode.GetBytes(message));
            BVarChar(server); Byte(0); Int(1);
        }

        public void ReturnStatus(int value) { Byte(0x79); Int(value); }

        // One result set: COLMETADATA then a ROW token per row.
        public void ResultSet(List<ResultColumn> cols, List<object[]> rows)
        {
            int n = cols.Count;
            var kind = new Type[n];
            var plp = new bool[n];
            var prec = new int[n];
            var scale = new int[n];
            for (int i = 0; i < n; i++)
            {
                Type t = cols[i].ClrType;
                if (t == typeof(float)) t = typeof(double);
                if (t == typeof(byte)) t = typeof(short);
                if (t != typeof(short) && t != typeof(int) && t != typeof(long) && t != typeof(bool) && t != typeof(decimal)
                    && t != typeof(double) && t != typeof(DateTime) && t != typeof(byte[]) && t != typeof(Guid)) t = typeof(string);
                kind[i] = t;
                if (t == typeof(string))
                    plp[i] = rows.Any(r => r[i] != DBNull.Value && r[i] != null && AsString(r[i]).Length > 4000);
                if (t == typeof(decimal))
                {
                    prec[i] = cols[i].Precision; scale[i] = cols[i].Scale;
                    if (prec[i] < 1 || prec[i] > 38)
                    {
                        prec[i] = 38;
                        scale[i] = rows.Select(r => r[i] is decimal d ? (decimal.GetBits(d)[3] >> 16) & 0xFF : 0).DefaultIfEmpty(0).Max();
                    }
                    if (scale[i] > prec[i]) scale[i] = prec[i];
                }
            }

            Byte(0x81); UShort(n);
            for (int i = 0; i < n; i++)
            {
                // Every column is declared nullable, unlike SQL Server, which reports each
                // column's actual nullability.
                Int(0); UShort(0x0001);   // user type, flags: nullable
                Type t = kind[i];
                if (t == typeof(short)) { Byte(0x26); Byte(2); }
                else if (t == typeof(int)) { Byte(0x26); Byte(4); }
                else if (t == typeof(long)) { Byte(0x26); Byte(8); }
                else if (t == typeof(bool)) { Byte(0x68); Byte(1); }
                else if (t == typeof(double)) { Byte(0x6D); Byte(8); }
                else if (t == typeof(DateTime)) { Byte(0x6F); Byte(8); }
                else if (t == typeof(Guid)) { Byte(0x24); Byte(16); }
                else if (t == typeof(decimal)) { Byte(0x6A); Byte(17); Byte(prec[i]); Byte(scale[i]); }
                else if (t == typeof(byte[])) { Byte(0xA5); UShort(0xFFFF); }
                else { Byte(0xE7); UShort(plp[i] ? 0xFFFF : 8000); Bytes(Collation); }
                string name = cols[i].Name ?? "";
                BVarChar(name.Length > 128 ? name.Substring(0, 128) : name);
            }

            foreach (object[] row in rows)
            {
                Byte(0xD1);
                for (int i = 0; i < n; i++) Value(kind[i], plp[i], scale[i], row[i]);
            }
        }

        private static string AsString(object v) => v is string s ? s : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);

        private void Value(Type t, bool plp, int scale, object v)
        {
            bool isNull = v == null || v == DBNull.Value;
            if (t == typeof(string) || t == typeof(byte[]))
            {
                if (isNull) { if (plp || t == typeof(byte[])) Long(-1); else UShort(0xFFFF); return; }
                byte[] data = t == typeof(byte[]) ? (byte[])v : Encoding.Unicode.GetBytes(AsString(v));
                if (plp || t == typeof(byte[]))
                {
                    Long(data.Length);
                    if (data.Length > 0) { Int(data.Length); Bytes(data); }
                    Int(0);
                }
                else { UShort(data.Length); Bytes(data); }
                return;
            }
            if (isNull) { Byte(0); return; }
            if (t == typeof(short)) { Byte(2); w.Write(Convert.ToInt16(v)); }
            else if (t == typeof(int)) { Byte(4); w.Write(Convert.ToInt32(v)); }
            else if (t == typeof(long)) { Byte(8); w.Write(Convert.ToInt64(v)); }
            else if (t == typeof(bool)) { Byte(1); Byte(Convert.ToBoolean(v) ? 1 : 0); }
            else if (t == typeof(double)) { Byte(8); w.Write(Convert.ToDouble(v)); }
            else if (t == typeof(Guid)) { Byte(16); Bytes(((Guid)v).ToByteArray()); }
            else if (t == typeof(DateTime))
            {
                DateTime d = (DateTime)v;
                int days = (d.Date - Base1900).Days;
                int ticks = (int)(d.TimeOfDay.Ticks / (double)TimeSpan.TicksPerMillisecond * 0.3 + 0.5);
                if (ticks >= 300 * 86400) { days++; ticks = 0; }
                Byte(8); Int(days); Int(ticks);
            }
            else if (t == typeof(decimal))
            {
                decimal d = Convert.ToDecimal(v);
                if (scale <= 28) d = Math.Round(d, scale, MidpointRounding.AwayFromZero);
                int[] bits = decimal.GetBits(d);
                int have = (bits[3] >> 16) & 0xFF;
                var mag = new BigInteger((uint)bits[0]) | (new BigInteger((uint)bits[1]) << 32) | (new BigInteger((uint)bits[2]) << 64);
                mag *= BigInteger.Pow(10, scale - have);
                byte[] b = new byte[16];
                mag.ToByteArray(true, false).CopyTo(b, 0);
                Byte(17); Byte(d < 0 ? 0 : 1); Bytes(b);
            }
        }
    }
}
