// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// One client connection: TDS packets, PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql,
// transaction manager requests, attention. The SQL work goes to Session (TSql/*).
using System.Net.Sockets;

namespace SqlServerStub.Tds
{
    internal sealed class TdsConnection
    {
        private const byte PktBatch = 1, PktRpc = 3, PktReply = 4, PktAttention = 6, PktTransMgr = 14, PktLogin7 = 16, PktPrelogin = 18;
        private static int spidCounter = 50;

        private readonly TcpClient client;
        private readonly object sendLock = new object();
        private readonly int spid = Interlocked.Increment(ref spidCounter);
        private NetworkStream stream;
        private int packetSize = 4096;
        private byte packetId;
        private Session session;
        private long tranId;
        private volatile bool attention;
        private Task running;

        public TdsConnection(TcpClient client) { this.client = client; }

        public void Run()
        {
            try
            {
                client.NoDelay = true;
                stream = client.GetStream();
                var msg = ReadMessage();
                if (msg.Type == PktPrelogin) { SendPrelogin(); msg = ReadMessage(); }
                if (msg.Type != PktLogin7 || !Login(msg.Data)) return;

                while (true)
                {
                    msg = ReadMessage();
                    if (msg.Type == PktAttention)
                    {
                        attention = true;
                        if (running != null) { try { session.Cancel(); } catch (Exception) { } running.Wait(); }
                        var w = new TdsWriter();
                        w.Done(0xFD, 0x20, 0, 0);
                        Send(w);
                        attention = false;
                        running = null;
                        continue;
                    }
                    running?.Wait();
                    var m = msg;
                    running = Task.Run(() => Handle(m));
                }
            }
            catch (Exception e) when (e is IOException || e is SocketException || e is ObjectDisposedException || e is EndOfStreamException) { }
            catch (Exception e) { Console.Error.WriteLine("SqlServerStub: " + e); }
            finally
            {
                try
                {
                    if (running != null && !running.IsCompleted) { session.Cancel(); running.Wait(); }
                    session?.Dispose();
                }
                catch (Exception) { }
                client.Dispose();
            }
        }

        private sealed class Message { public byte Type, Status; public byte[] Data; }

        private Message ReadMessage()
        {
            var msg = new Message();
            var data = new MemoryStream();
            var header = new byte[8];
            bool first = true;
            while (true)
            {
                stream.ReadExactly(header, 0, 8);
                int len = (header[2] << 8) | header[3];
                var payload = new byte[len - 8];
                stream.ReadExactly(payload, 0, payload.Length);
                data.Write(payload, 0, payload.Length);
                if (first) { msg.Type = header[0]; msg.Status = header[1]; first = false; }
                if ((header[1] & 0x01) != 0) break;
            }
            msg.Data = data.ToArray();
            return msg;
        }

        private void Send(TdsWriter w) => Send(PktReply, w.Buf.ToArray());

        private void Send(byte type, byte[] data)
        {
            lock (sendLock)
            {
                int max = packetSize - 8, off = 0;
                var all = new MemoryStream();
                do
                {
                    int n = Math.Min(max, data.Length - off);
                    var pkt = new byte[n + 8];
                    pkt[0] = type;
                    pkt[1] = (byte)(off + n >= data.Length ? 1 : 0);
                    pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
                    pkt[4] = (byte)(spid >> 8); pkt[5] = (byte)spid;
                    pkt[6] = ++packetId;
                    Buffer.BlockCopy(data, off, pkt, 8, n);
                    all.Write(pkt, 0, pkt.Length);
                    off += n;
                } while (off < data.Length);
                stream.Write(all.GetBuffer(), 0, (int)all.Length);
            }
        }

        private void SendPrelogin()
        {
            // options VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS, then 0xFF
            byte[][] values = { new byte[] { 12, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var w = new TdsWriter();
            int off = values.Length * 5 + 1;
            for (int i = 0; i < values.Length; i++)
            {
                w.Byte(i); w.Byte(off >> 8); w.Byte(off); w.Byte(0); w.Byte(values[i].Length);
                off += values[i].Length;
            }
            w.Byte(0xFF);
            foreach (var v in values) w.Bytes(v);
            Send(w);
        }

        private bool Login(byte[] data)
        {
            var r = new TdsReader(data);
            int requested = BitConverter.ToInt32(data, 8);
            string user = r.LoginString(40), password = r.LoginPassword(44), database = r.LoginString(68);
            var w = new TdsWriter();
            try
            {
                session = new Session(user, password, database);
            }
            catch (Exception e)
            {
                w.Error(e is SqlError se ? se.Number : 18456, 14, e is SqlError ? e.Message : $"Login failed for user '{user}'.");
                w.Done(0xFD, 0x02, 0, 0);
                Send(w);
                return false;
            }
            int size = requested <= 0 ? 4096 : Math.Clamp(requested, 512, 32767);
            w.LoginAck();
            w.EnvString(1, session.Database ?? database, "master");
            w.EnvBytes(7, TdsWriter.Collation, new byte[0]);
            w.EnvString(4, size.ToString(), packetSize.ToString());
            w.Done(0xFD, 0, 0, 0);
            Send(w);
            packetSize = size;
            return true;
        }

        private void Handle(Message msg)
        {
            var w = new TdsWriter();
            try
            {
                if ((msg.Status & 0x18) != 0)   // RESETCONNECTION (0x08) / ...SKIPTRAN (0x10): pooled connection reused
                {
                    // A reset here only rolls back an open transaction and answers with ENVCHANGE
                    // 18. SQL Server also resets session state such as temporary tables and SET
                    // options.
                    if ((msg.Status & 0x08) != 0 && session.InTransaction) session.Rollback();
                    w.EnvBytes(18, new byte[0], new byte[0]);
                }
                var r = new TdsReader(msg.Data);
                switch (msg.Type)
                {
                    case PktBatch:
                        r.SkipAllHeaders();
                        Execute(w, r.Rest(), new List<SqlParam>(), false, true);
                        break;
                    case PktRpc:
                        r.SkipAllHeaders();
                        while (!r.AtEnd) Rpc(w, r);
                        break;
                    case PktTransMgr:
                        r.SkipAllHeaders();
                        TransMgr(w, r);
                        break;
                    default:
                        // Bulk load packets (type 7) end up here as an error, whereas SQL Server
                        // accepts them.
                        w.Error(50000, 16, $"Pakiet TDS typu {msg.Type} nie jest obsługiwany.");
                        w.Done(0xFD, 0x02, 0, 0);
                        break;
                }
            }
            catch (Exception e)
            {
                if (!attention) Console.Error.WriteLine("SqlServerStub: " + e);
                w = new TdsWriter();
                w.Error(e is SqlError se ? se.Number : 50000, 16, e.Message);
                w.Done(0xFD, 0x02, 0, 0);
            }
            if (attention) return;   // the client discards everything up to the attention acknowledgement
            try { Send(w); } catch (Exception) { }
        }

        private void Rpc(TdsWriter w, TdsReader r)
        {
            int nameLen = r.UShort();
            // Only a name ending in sp_executesql or ProcID 10 is run here. Any other procedure or
            // ProcID ends in error 2812, while SQL Server would execute it.
            string proc = nameLen == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "?") : r.Unicode(nameLen);
            r.UShort();   // option flags
            var values = new List<object>();
            var prms = new List<SqlParam>();
            while (!r.AtEnd && r.Peek() != 0xFF && r.Peek() != 0x80)
            {
                string name = r.BVarChar();
                byte status = r.Byte();
                object value = r.ParamValue();
                values.Add(value);
                if (values.Count > 2) prms.Add(new SqlParam { Name = name, Value = value, IsOutput = (status & 1) != 0 });
            }
            bool more = !r.AtEnd;
            if (more) r.Byte();   // batch separator
            if (!proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0)
            {
                w.Error(2812, 16, $"Could not find stored procedure '{proc}'.");
                w.Done(0xFE, 0x02 | (more ? 1 : 0), 0, 0);
                return;
            }
            Execute(w, values[0] as string ?? "", prms, true, !more);
        }

        // Runs one batch of statements and writes its results; rpc: DONEINPROC per statement + DONEPROC.
        private void Execute(TdsWriter w, string sql, List<SqlParam> prms, bool rpc, bool last)
        {
            bool wasInTran = session.InTransaction;
            string database = session.Database;
            List<StatementResult> results = null;
            SqlError error = null;
            try { results = session.Execute(sql, prms); }
            catch (SqlError e) { error = e; }
            TranEnvChange(w, wasInTran, error == null);
            if (session.Database != database) w.EnvString(1, session.Database, database);   // USE
            int final = last ? 0 : 1;
            if (error != null)
            {
                w.Error(error.Number, 16, error.Message);
                w.Done(rpc ? 0xFE : 0xFD, 0x02 | final, 0, 0);
                return;
            }
            for (int i = 0; i < results.Count; i++)
            {
                var res = results[i];
                bool isSet = res.Columns != null && res.Columns.Count > 0;
                if (isSet) w.ResultSet(res.Columns, res.Rows);
                long count = isSet ? res.Rows.Count : res.RowsAffected;
                int status = (count >= 0 ? 0x10 : 0) | (rpc || i < results.Count - 1 ? 1 : final);
                w.Done(rpc ? 0xFF : 0xFD, status, isSet ? 0xC1 : 0, Math.Max(count, 0));
            }
            // The return status is always 0, and no RETURNVALUE tokens are written for output
            // parameters, unlike SQL Server, which sends their values back.
            if (rpc) { w.ReturnStatus(0); w.Done(0xFE, final, 0, 0); }
            else if (results.Count == 0) w.Done(0xFD, final, 0, 0);
        }

        // Tells the client when a statement (BEGIN TRAN / COMMIT / ROLLBACK in the SQL text) changed the transaction state.
        private void TranEnvChange(TdsWriter w, bool wasInTran, bool ok)
        {
            if (!wasInTran && session.InTransaction) w.EnvBytes(8, BitConverter.GetBytes(++tranId), new byte[0]);
            else if (wasInTran && !session.InTransaction) w.EnvBytes(ok ? 9 : 10, new byte[0], BitConverter.GetBytes(tranId));
        }

        private void TransMgr(TdsWriter w, TdsReader r)
        {
            int request = r.UShort();
            bool wasInTran = session.InTransaction;
            switch (request)
            {
                // The isolation level and transaction name carried by the begin request are
                // ignored here, while SQL Server applies them.
                case 5:   // TM_BEGIN_XACT
                    session.BeginTransaction();
                    break;
                case 7:   // TM_COMMIT_XACT
                case 8:   // TM_ROLLBACK_XACT
                    r.BVarChar();
                    bool beginNew = (r.Byte() & 1) != 0;
                    if (request == 7) session.Commit(); else session.Rollback();
                    w.EnvBytes(request == 7 ? 9 : 10, new byte[0], BitConverter.GetBytes(tranId));
                    wasInTran = false;
                    if (beginNew) session.BeginTransaction();
                    break;
                default:
                    // Other requests, such as save, promote or distributed-transaction ones, are
                    // rejected here, while SQL Server handles them.
                    throw new SqlError($"Żądanie menedżera transakcji {request} nie jest obsługiwane.");
            }
            if (session.InTransaction && !wasInTran) w.EnvBytes(8, BitConverter.GetBytes(++tranId), new byte[0]);
            w.Done(0xFD, 0, 0, 0);
        }
    }
}
