// A stand-in for SQL Server, for running and testing the suite here (not part of the product).
// TdsConnection: one client connection, on its own thread. Speaks TDS 7.2 as Mono's SqlClient uses it:
// PRELOGIN (no encryption), LOGIN7 (any SQL login), SQL batches, RPC sp_executesql with parameters,
// transaction-manager requests (begin, commit, rollback, savepoints) and attention. It reports server
// version 9.0, so that SqlClient's GetSchema asks INFORMATION_SCHEMA.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    class TdsConnection
    {
        const byte SqlBatch = 1, Rpc = 3, Reply = 4, Attention = 6, TransMgr = 14, Login7 = 16, PreLogin = 18;
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // Latin1_General, case-insensitive
        static int nextSpid = 51;
        static readonly bool Trace = Environment.GetEnvironmentVariable("STANDIN_TRACE") == "1";

        readonly TcpClient client;
        readonly Stream net;
        int packetSize = 4096;
        readonly int spid;
        byte packetId;
        Session session;
        long tranId;
        int newPacketSize;

        public TdsConnection(TcpClient c)
        {
            client = c;
            client.NoDelay = true;
            net = c.GetStream();
            spid = System.Threading.Interlocked.Increment(ref nextSpid);
        }

        public void Serve()
        {
            try
            {
                byte type, status;
                byte[] msg;
                while ((msg = ReadMessage(out type, out status)) != null)
                {
                    if ((status & 0x08) != 0 && session != null) session.Reset();   // pooled connection handed out again
                    var w = new TokenWriter();
                    if (Trace) Console.Error.WriteLine("[" + spid + "] type " + type + " status " + status + " " + BitConverter.ToString(msg, 0, Math.Min(msg.Length, 64)));
                    if ((status & 0x08) != 0 && type != Login7 && type != PreLogin) w.EnvReset();
                    try
                    {
                        switch (type)
                        {
                            case PreLogin: SendPreLogin(); continue;
                            case Login7: DoLogin(msg, w); break;
                            case SqlBatch: DoBatch(msg, w); break;
                            case Rpc: DoRpc(msg, w); break;
                            case TransMgr: DoTransMgr(msg, w); break;
                            case Attention: w.Done(0x20, 0, 0); break;
                            // Message types without a case here, such as bulk load, get an error
                            // reply instead of being processed as SQL Server would process them.
                            default: throw new SqlError(50000, "TDS message type " + type + " is not supported by the stand-in.");
                        }
                    }
                    catch (SqlError e)
                    {
                        if (Trace) Console.Error.WriteLine("[" + spid + "] error " + e.Message);
                        w = new TokenWriter();
                        w.Error(e.Number, e.Message);
                        w.Done(0x02, 0, 0);
                    }
                    catch (Exception e)
                    {
                        if (Trace) Console.Error.WriteLine("[" + spid + "] " + e);
                        w = new TokenWriter();
                        w.Error(50000, e.GetType().Name + ": " + e.Message);
                        w.Done(0x02, 0, 0);
                    }
                    Send(w.ToArray());
                    if (newPacketSize > 0) { packetSize = newPacketSize; newPacketSize = 0; }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            finally
            {
                if (session != null) session.Dispose();
                client.Close();
            }
        }

        // ---------- packets ----------
        byte[] ReadMessage(out byte type, out byte status)
        {
            var body = new MemoryStream();
            type = 0; status = 0;
            var hdr = new byte[8];
            while (true)
            {
                if (!ReadFull(hdr, 8)) return null;
                type = hdr[0];
                status |= hdr[1];
                int len = (hdr[2] << 8) | hdr[3];
                var data = new byte[len - 8];
                if (!ReadFull(data, data.Length)) return null;
                body.Write(data, 0, data.Length);
                if ((hdr[1] & 0x01) != 0) return body.ToArray();
            }
        }

        bool ReadFull(byte[] buf, int n)
        {
            int got = 0;
            while (got < n) { int r = net.Read(buf, got, n - got); if (r <= 0) return false; got += r; }
            return true;
        }

        void Send(byte[] payload)
        {
            int max = packetSize - 8, off = 0;
            do
            {
                int n = Math.Min(max, payload.Length - off);
                var pkt = new byte[n + 8];
                pkt[0] = Reply;
                pkt[1] = (byte)(off + n >= payload.Length ? 1 : 0);
                pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
                pkt[4] = (byte)(spid >> 8); pkt[5] = (byte)spid;
                pkt[6] = ++packetId;
                Buffer.BlockCopy(payload, off, pkt, 8, n);
                net.Write(pkt, 0, pkt.Length);
                off += n;
            } while (off < payload.Length);
            net.Flush();
        }

        // ---------- PRELOGIN and LOGIN7 ----------
        void SendPreLogin()
        {
            // options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off)
            var data = new byte[] { 9, 0, 0x05, 0x77, 0, 0,  2,  0,  0, 0, 0, 0,  0 };
            // The reply always declares encryption unsupported and MARS off, so the session stays
            // unencrypted, whereas SQL Server can negotiate TLS at this step.
            var opts = new[] { new[] { 0, 0, 6 }, new[] { 1, 6, 1 }, new[] { 2, 7, 1 }, new[] { 3, 8, 4 }, new[] { 4, 12, 1 } };
            int hdrLen = opts.Length * 5 + 1;
            var ms = new MemoryStream();
            foreach (var o in opts)
            {
                int off = hdrLen + o[1];
                ms.WriteByte((byte)o[0]); ms.WriteByte((byte)(off >> 8)); ms.WriteByte((byte)off); ms.WriteByte(0); ms.WriteByte((byte)o[2]);
            }
            ms.WriteByte(0xFF);
            ms.Write(data, 0, data.Length);
            Send(ms.ToArray());
        }

        /// <summary>
        /// Any login is accepted without checking user or password, unlike SQL Server. A missing
        /// database name falls back to a fixed catalog rather than the login's default database.
        /// </summary>
        void DoLogin(byte[] m, TokenWriter w)
        {
            int requested = BitConverter.ToInt32(m, 8);
            int dbOff = BitConverter.ToUInt16(m, 68), dbLen = BitConverter.ToUInt16(m, 70);
            string db = dbLen > 0 ? Encoding.Unicode.GetString(m, dbOff, dbLen * 2) : "GARVADOR";
            session = new Session { Catalog = db };
            w.EnvChange(1, db, "master");
            w.EnvCollation(Collation);
            w.EnvChange(2, "us_english", "");
            int size = requested >= 512 && requested <= 32767 ? requested : 4096;
            w.EnvChange(4, size.ToString(CultureInfo.InvariantCulture), "4096");
            // LOGINACK: interface SQL, TDS 7.2, program name, version 9.0.1399
            var ack = new TokenWriter();
            ack.Byte(1); ack.Byte(0x72); ack.Byte(0x09); ack.Byte(0x00); ack.Byte(0x02);
            ack.BVarChar("Microsoft SQL Server"); ack.Byte(9); ack.Byte(0); ack.Byte(0x05); ack.Byte(0x77);
            w.Byte(0xAD); w.UShort(ack.Length); w.Bytes(ack.ToArray());
            w.Done(0, 0, 0);
            newPacketSize = size;
        }

        // ---------- requests ----------
        static int SkipHeaders(byte[] m)
        {
            if (m.Length >= 4)
            {
                int total = BitConverter.ToInt32(m, 0);
                if (total >= 4 && total <= m.Length && total < 1024 && m[2] == 0 && m[3] == 0) return total;
            }
            return 0;
        }

        void DoBatch(byte[] m, TokenWriter w)
        {
            int off = SkipHeaders(m);
            string sql = Encoding.Unicode.GetString(m, off, m.Length - off);
            WriteResults(w, session.Run(sql, null), false);
        }

        void WriteResults(TokenWriter w, List<Result> results, bool inProc)
        {
            for (int i = 0; i < results.Count; i++)
            {
                var r = results[i];
                if (r.Columns != null) w.Results(r);
                ushort st = (ushort)(r.Count >= 0 ? 0x10 : 0);
                if (inProc || i < results.Count - 1) st |= 0x01;
                if (inProc) w.DoneInProc(st, r.CurCmd, r.Count < 0 ? 0 : r.Count);
                else w.Done(st, r.CurCmd, r.Count < 0 ? 0 : r.Count);
            }
        }

        void DoRpc(byte[] m, TokenWriter w)
        {
            var rd = new TdsReader(m, SkipHeaders(m));
            int nameLen = rd.UShort();
            // Of the procedure IDs that SQL Server accepts in place of a name, only 10
            // (sp_executesql) is recognised here. Any other ID becomes a name that fails the check
            // below.
            string proc = nameLen == 0xFFFF ? (rd.UShort() == 10 ? "sp_executesql" : "?") : rd.Unicode(nameLen);
            rd.UShort();   // option flags
            var args = new List<KeyValuePair<string, object>>();
            while (!rd.End && m[rd.Pos] != 0x80 && m[rd.Pos] != 0xFF && m[rd.Pos] != 0xFE)
            {
                string name = rd.Unicode(rd.Byte());
                // The parameter status byte is read and ignored, so output parameters are never
                // sent back, unlike SQL Server, which returns their values after the procedure.
                rd.Byte();   // status
                args.Add(new KeyValuePair<string, object>(name, rd.Value()));
            }
            // Only sp_executesql runs here. Every other procedure name gets error 2812, whereas
            // SQL Server would run a stored procedure of that name.
            if (!string.Equals(proc, "sp_executesql", StringComparison.OrdinalIgnoreCase) || args.Count == 0)
                throw new SqlError(2812, "Could not find stored procedure '" + proc + "'.");
            string sql = Convert.ToString(args[0].Value);
            var ps = args.GetRange(Math.Min(2, args.Count), Math.Max(0, args.Count - 2));
            WriteResults(w, session.Run(sql, ps), true);
            w.Byte(0x79); w.Int(0);                    // RETURNSTATUS 0
            w.Byte(0xFE); w.UShort(0); w.UShort(0xE0); w.Long(0);   // DONEPROC
        }

        void DoTransMgr(byte[] m, TokenWriter w)
        {
            var rd = new TdsReader(m, SkipHeaders(m));
            int req = rd.UShort();
            switch (req)
            {
                case 5:   // begin
                    session.Begin();
                    w.EnvTran(8, ++tranId);
                    break;
                case 7:   // commit
                    session.Commit();
                    w.EnvTran(9, tranId);
                    break;
                case 8:   // rollback [to savepoint]
                    {
                        string name = rd.Unicode(rd.Byte() / 2);   // names here carry their length in bytes
                        session.Rollback(name);
                        if (name.Length == 0) w.EnvTran(10, tranId);
                        break;
                    }
                case 9:   // save
                    session.Save(rd.Unicode(rd.Byte() / 2));
                    break;
                // Only begin, commit, rollback and save are handled. Other transaction-manager
                // requests, such as promote, fail here, though SQL Server supports them.
                default: throw new SqlError(50000, "Transaction request " + req + " is not supported by the stand-in.");
            }
            w.Done(0, 0, 0);
        }
    }

    // Reads RPC parameter values (TYPE_INFO + value) from a TDS message.
    class TdsReader
    {
        readonly byte[] m;
        public int Pos;
        public TdsReader(byte[] msg, int pos) { m = msg; Pos = pos; }
        public bool End { get { return Pos >= m.Length; } }
        public byte Byte() { return m[Pos++]; }
        public int UShort() { int v = BitConverter.ToUInt16(m, Pos); Pos += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(m, Pos); Pos += 4; return v; }
        public long Long() { long v = BitConverter.ToInt64(m, Pos); Pos += 8; return v; }
        public string Unicode(int chars) { string s = Encoding.Unicode.GetString(m, Pos, chars * 2); Pos += chars * 2; return s; }
        byte[] Take(int n) { var b = new byte[n]; Buffer.BlockCopy(m, Pos, b, 0, n); Pos += n; return b; }

        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        public object Value()
        {
            byte t = Byte();
            switch (t)
            {
                case 0x1F: return null;
                case 0x30: return (int)Byte();
                case 0x32: return Byte() != 0;
                case 0x34: return (int)(short)UShort();
                case 0x38: return Int();
                case 0x7F: return Long();
                case 0x3B: { float f = BitConverter.ToSingle(m, Pos); Pos += 4; return (double)f; }
                case 0x3E: { double d = BitConverter.ToDouble(m, Pos); Pos += 8; return d; }
                case 0x3C: return Money(8);
                case 0x7A: return Money(4);
                case 0x3D: return DateTimeValue(8);
                case 0x3A: return DateTimeValue(4);
            }
            if (t == 0x26 || t == 0x68 || t == 0x6D || t == 0x6E || t == 0x6F || t == 0x24)
            {
                Byte();   // max length
                int len = Byte();
                if (len == 0) return null;
                switch (t)
                {
                    case 0x26: return len == 1 ? (long)Byte() : len == 2 ? (long)(short)UShort() : len == 4 ? (long)Int() : Long();
                    case 0x68: return Byte() != 0;
                    case 0x6D: if (len == 4) { float f = BitConverter.ToSingle(m, Pos); Pos += 4; return (double)f; } else { double d = BitConverter.ToDouble(m, Pos); Pos += 8; return d; }
                    case 0x6E: return Money(len);
                    case 0x6F: return DateTimeValue(len);
                    default: return new Guid(Take(16)).ToString();
                }
            }
            if (t == 0x6A || t == 0x6C)
            {
                Byte(); Byte(); int scale = Byte();
                int len = Byte();
                if (len == 0) return null;
                bool positive = Byte() == 1;
                var mag = Take(len - 1);
                var b = new byte[16]; Buffer.BlockCopy(mag, 0, b, 0, Math.Min(16, mag.Length));
                return new decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), !positive, (byte)scale);
            }
            if (t == 0x28 || t == 0x29 || t == 0x2A || t == 0x2B)
            {
                int scale = t == 0x28 ? 0 : Byte();
                int len = Byte();
                if (len == 0) return null;
                int timeLen = t == 0x28 ? 0 : scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                long ticks = 0;
                for (int i = 0; i < timeLen; i++) ticks |= (long)Byte() << (8 * i);
                long time = ticks * (long)Math.Pow(10, 7 - scale);
                int days = Byte() | (Byte() << 8) | (Byte() << 16);
                // The datetimeoffset offset is read and dropped, so the value becomes a plain
                // DateTime with no offset, unlike SQL Server, which keeps the offset.
                if (t == 0x2B) UShort();
                return new DateTime(1, 1, 1).AddDays(days).AddTicks(time);
            }
            if (t == 0xA7 || t == 0xAF || t == 0xE7 || t == 0xEF || t == 0xA5 || t == 0xAD)
            {
                int max = UShort();
                bool chars = t != 0xA5 && t != 0xAD;
                if (chars) Pos += 5;
                bool unicode = t == 0xE7 || t == 0xEF;
                byte[] data;
                if (max == 0xFFFF) data = Plp();
                else { int len = UShort(); data = len == 0xFFFF ? null : Take(len); }
                if (data == null) return null;
                if (!chars) return data;
                return unicode ? Encoding.Unicode.GetString(data) : Latin1(data);
            }
            if (t == 0x23 || t == 0x63 || t == 0x22)
            {
                Int();
                if (t != 0x22) Pos += 5;
                int len = Int();
                if (len < 0) return null;
                var data = Take(len);
                return t == 0x63 ? Encoding.Unicode.GetString(data) : t == 0x23 ? Latin1(data) : (object)data;
            }
            // Types not listed above, such as xml, sql_variant or table-valued parameters, are
            // rejected with an error, though SQL Server accepts them.
            throw new SqlError(50000, "Parameter type 0x" + t.ToString("X2") + " is not supported by the stand-in.");
        }

        static string Latin1(byte[] b) { return Encoding.GetEncoding(28591).GetString(b); }

        byte[] Plp()
        {
            long total = Long();
            if (total == -1) return null;
            var ms = new MemoryStream();
            while (true) { int n = Int(); if (n == 0) break; ms.Write(m, Pos, n); Pos += n; }
            return ms.ToArray();
        }

        decimal Money(int len)
        {
            if (len == 4) return Int() / 10000m;
            long hi = Int(); uint lo = (uint)Int();
            return ((hi << 32) | lo) / 10000m;
        }

        DateTime DateTimeValue(int len)
        {
            if (len == 4) { int d = UShort(), mins = UShort(); return Base1900.AddDays(d).AddMinutes(mins); }
            int days = Int(); uint t = (uint)Int();
            return Base1900.AddDays(days).AddMilliseconds(Math.Round(t * 10 / 3.0));
        }
    }
}
