// Stand-in for the point-of-sale SQL Server that the project reaches through System.Data.SqlClient.
// A small TDS 7.4 server on 127.0.0.1, ports 1433 (POS), 53800 (head office) and 1400 (stores): it answers
// PRELOGIN (no encryption), LOGIN7, SQL batches, sp_executesql RPCs and ATTENTION, and hands every
// statement to SQLite through Db (TSql.cs). Data in $STUBS_DATA/sqlserver (default stubs/.data/sqlserver).
// Usage: mono SqlServerStandIn.exe SEEDFILE... (each new catalog is made by running the seed files in order)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServerStandIn
{
    /// <summary>
    /// Accepts connections on three loopback ports with one thread per connection and answers TDS
    /// messages by running their SQL on SQLite through Db; unlike SQL Server it checks no
    /// credentials and offers no encryption.
    /// </summary>
    static class Program
    {
        static void Main(string[] args)
        {
            var data = Environment.GetEnvironmentVariable("STUBS_DATA");
            var dir = Path.Combine(string.IsNullOrEmpty(data) ? Path.Combine("stubs", ".data") : data, "sqlserver");
            Directory.CreateDirectory(dir);
            Db.Init(dir, args);
            foreach (var port in new[] { 1433, 53800, 1400 })
            {
                var listener = new TcpListener(IPAddress.Loopback, port);
                listener.Start();
                new Thread(() =>
                {
                    while (true)
                    {
                        var client = listener.AcceptTcpClient();
                        new Thread(() => new Session(client, port).Run()) { IsBackground = true }.Start();
                    }
                }).Start();
            }
            Console.WriteLine("SQL Server stand-in on 127.0.0.1:1433, 53800 and 1400, data in " + Path.GetFullPath(dir));
        }
    }

    /// <summary>One client connection: TDS messages in, token streams out.</summary>
    class Session
    {
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS
        readonly TcpClient client;
        readonly Stream net;
        readonly int port;
        int packetSize = 4096, loginPacketSize;
        string catalog;
        byte packetId;
        Db db;

        public Session(TcpClient client, int port)
        {
            this.client = client;
            net = client.GetStream();
            this.port = port;
        }

        public void Run()
        {
            try
            {
                byte type, status;
                byte[] m;
                while ((m = Receive(out type, out status)) != null)
                {
                    if ((status & 0x08) != 0 && db != null) db.Reset();   // RESETCONNECTION: a pooled connection reused
                    if (type == 0x12) Send(PreLogin());
                    else if (type == 0x10) { Send(Login(m)); packetSize = loginPacketSize; }
                    else if (type == 0x01) Send(Answer(Encoding.Unicode.GetString(m, Headers(m), m.Length - Headers(m)), null, false));
                    else if (type == 0x03) Send(Rpc(m));
                    else if (type == 0x06) { var w = new Tokens(); Done(w, 0xFD, 0x20, 0, 0); Send(w.Bytes); }
                    else Send(Failure(new Tokens(), "Unsupported request type " + type, 0xFD));
                }
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally
            {
                if (db != null) db.Dispose();
                client.Close();
            }
        }

        static int Headers(byte[] m) => BitConverter.ToInt32(m, 0);   // ALL_HEADERS: its total length comes first

        byte[] Receive(out byte type, out byte status)
        {
            var body = new MemoryStream();
            var h = new byte[8];
            type = status = 0;
            for (bool first = true; first || (h[1] & 1) == 0; first = false)
            {
                if (!Fill(h)) return null;
                if (first) { type = h[0]; status = h[1]; }
                var b = new byte[(h[2] << 8 | h[3]) - 8];
                if (!Fill(b)) return null;
                body.Write(b, 0, b.Length);
            }
            return body.ToArray();
        }

        bool Fill(byte[] b)
        {
            for (int o = 0, r; o < b.Length; o += r)
                if ((r = net.Read(b, o, b.Length - o)) <= 0) return false;
            return true;
        }

        void Send(byte[] data)
        {
            int o = 0;
            do
            {
                int n = Math.Min(packetSize - 8, data.Length - o);
                var p = new byte[n + 8];
                p[0] = 4;
                p[1] = (byte)(o + n >= data.Length ? 1 : 0);
                p[2] = (byte)((n + 8) >> 8);
                p[3] = (byte)(n + 8);
                p[5] = 0x33;
                p[6] = ++packetId;
                Buffer.BlockCopy(data, o, p, 8, n);
                net.Write(p, 0, p.Length);
                o += n;
            } while (o < data.Length);
        }

        static byte[] PreLogin()
        {
            // VERSION 13.0.4001, ENCRYPTION not supported, INSTOPT, THREADID, MARS off
            var data = new[] { new byte[] { 13, 0, 0x0F, 0xA1, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var w = new MemoryStream();
            int off = data.Length * 5 + 1;
            for (int i = 0; i < data.Length; i++)
            {
                w.Write(new[] { (byte)i, (byte)(off >> 8), (byte)off, (byte)0, (byte)data[i].Length }, 0, 5);
                off += data[i].Length;
            }
            w.WriteByte(0xFF);
            foreach (var d in data) w.Write(d, 0, d.Length);
            return w.ToArray();
        }

        byte[] Login(byte[] m)
        {
            // Only the packet size and the database name are read from LOGIN7; the user name and
            // password are never checked, whereas SQL Server refuses a wrong login.
            loginPacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)));
            catalog = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2);
            var w = new Tokens();
            try { db = Db.Open(port, catalog); }
            catch (Exception e) { return Failure(w, "Cannot open database \"" + catalog + "\": " + Db.Message(e), 0xFD); }
            w.Token(0xE3, t => { t.Write((byte)1); t.BVarChar(catalog); t.BVarChar("master"); });
            w.Token(0xE3, t => { t.Write((byte)7); t.Write((byte)5); t.Write(Collation); t.Write((byte)0); });
            w.Token(0xAD, t => { t.Write((byte)1); t.Write(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("Microsoft SQL Server"); t.Write(new byte[] { 13, 0, 0x0F, 0xA1 }); });
            w.Token(0xE3, t => { t.Write((byte)4); t.BVarChar(loginPacketSize.ToString()); t.BVarChar("4096"); });
            Done(w, 0xFD, 0, 0, 0);
            return w.Bytes;
        }

        /// <summary>sp_executesql: the statement, the declarations, then the named values.</summary>
        byte[] Rpc(byte[] m)
        {
            var r = new Reader(m) { Pos = Headers(m) };
            int len = r.U16();
            var proc = len == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "") : r.Str(len);
            r.U16();
            var values = new List<KeyValuePair<string, object>>();
            try
            {
                while (r.Pos < m.Length)
                {
                    var name = r.Str(r.U8());
                    r.U8();
                    values.Add(new KeyValuePair<string, object>(name, r.Value()));
                }
            }
            catch (NotSupportedException e) { return Failure(new Tokens(), e.Message, 0xFE); }
            // Only sp_executesql runs; any other procedure name, including a stored procedure that
            // SQL Server would execute, gets the not-found error.
            if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0)
                return Failure(new Tokens(), "Could not find stored procedure '" + proc + "'.", 0xFE);
            var prms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            // The first two values, the statement and its declaration list, are skipped, so
            // declared parameter types are ignored and each value keeps the type the client sent,
            // where SQL Server converts it to the declared type.
            foreach (var v in values.Skip(2)) prms[v.Key] = v.Value;
            return Answer(values[0].Value as string ?? "", prms, true);
        }

        /// <summary>The token stream for a batch: per statement a result set or a count, an ERROR on failure.</summary>
        byte[] Answer(string sql, Dictionary<string, object> prms, bool rpc)
        {
            var w = new Tokens();
            var results = new List<Result>();
            string error = null;
            try { db.Run(sql, prms, results); }
            catch (Exception e)
            {
                error = Db.Message(e);
                Console.Error.WriteLine(port + " " + catalog + ": " + error + " in: " + (sql.Length > 300 ? sql.Substring(0, 300) + "..." : sql));
            }
            byte done = rpc ? (byte)0xFF : (byte)0xFD;
            for (int i = 0; i < results.Count; i++)
            {
                var res = results[i];
                int more = rpc || error != null || i < results.Count - 1 ? 1 : 0;
                if (res.Names == null) { Done(w, done, more | (res.Count >= 0 ? 0x10 : 0), 0, res.Count); continue; }
                var cols = res.Names.Select((n, c) => Col.For(res.Types[c], res.Rows, c)).ToArray();
                w.Write((byte)0x81);
                w.Write((ushort)cols.Length);
                for (int c = 0; c < cols.Length; c++)
                {
                    w.Write(0);
                    w.Write((ushort)1);   // nullable
                    cols[c].WriteType(w);
                    // Names holding characters other than letters, digits, underscores and spaces
                    // are sent empty, while SQL Server keeps any alias.
                    w.BVarChar(Regex.IsMatch(res.Names[c], @"^[\w ]*$") ? res.Names[c] : "");   // an expression has no name
                }
                foreach (var row in res.Rows)
                {
                    w.Write((byte)0xD1);
                    for (int c = 0; c < cols.Length; c++) cols[c].WriteValue(w, row[c]);
                }
                Done(w, done, more | 0x10, 0xC1, res.Rows.Count);
            }
            if (error != null) return Failure(w, error, rpc ? (byte)0xFE : (byte)0xFD);
            if (rpc) { w.Write((byte)0x79); w.Write(0); Done(w, 0xFE, 0, 0, 0); }
            else if (results.Count == 0) Done(w, 0xFD, 0, 0, 0);
            return w.Bytes;
        }

        static byte[] Failure(Tokens w, string message, byte done)
        {
            w.Token(0xAA, t =>
            {
                // Every error carries number 50000, state 1 and class 16, so SqlException.Number
                // never shows the error number SQL Server would raise for the same fault.
                t.Write(50000);
                t.Write((byte)1);
                t.Write((byte)16);
                t.Write((ushort)message.Length);
                t.Write(Encoding.Unicode.GetBytes(message));
                t.BVarChar("127.0.0.1");
                t.BVarChar("");
                t.Write(1);
            });
            if (done == 0xFE) { w.Write((byte)0x79); w.Write(0); }
            Done(w, done, 2, 0, 0);
            return w.Bytes;
        }

        static void Done(Tokens w, byte token, int status, int command, long count)
        {
            w.Write(token);
            w.Write((ushort)status);
            w.Write((ushort)command);
            w.Write(Math.Max(0, count));
        }
    }

    class Tokens : BinaryWriter
    {
        public Tokens() : base(new MemoryStream()) { }
        public byte[] Bytes => ((MemoryStream)BaseStream).ToArray();

        public void BVarChar(string s)
        {
            Write((byte)s.Length);
            Write(Encoding.Unicode.GetBytes(s));
        }

        /// <summary>A token whose body has a two-byte length.</summary>
        public void Token(byte token, Action<Tokens> body)
        {
            var t = new Tokens();
            body(t);
            Write(token);
            Write((ushort)t.Bytes.Length);
            Write(t.Bytes);
        }

        public void Plp(byte[] b)
        {
            if (b == null) { Write(ulong.MaxValue); return; }
            Write((ulong)b.Length);
            if (b.Length > 0) { Write(b.Length); Write(b); }
            Write(0);
        }
    }

    /// <summary>Reads the typed parameter values of an RPC request.</summary>
    class Reader
    {
        readonly byte[] b;
        public int Pos;
        public Reader(byte[] b) { this.b = b; }
        public int U8() => b[Pos++];
        public int U16() { Pos += 2; return BitConverter.ToUInt16(b, Pos - 2); }
        public string Str(int chars) => Encoding.Unicode.GetString(Take(chars * 2));

        public byte[] Take(int n)
        {
            var r = new byte[n];
            Buffer.BlockCopy(b, Pos, r, 0, n);
            Pos += n;
            return r;
        }

        public object Value()
        {
            int t = U8();
            switch (t)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:   // INTN BITN FLTN MONEYN DATETIMN GUID
                    {
                        U8();
                        int n = U8();
                        if (n == 0) return DBNull.Value;
                        var v = Take(n);
                        var day0 = new DateTime(1900, 1, 1);
                        if (t == 0x26) return n == 1 ? v[0] : n == 2 ? BitConverter.ToInt16(v, 0) : n == 4 ? BitConverter.ToInt32(v, 0) : BitConverter.ToInt64(v, 0);
                        if (t == 0x68) return v[0] != 0;
                        if (t == 0x6D) return n == 4 ? BitConverter.ToSingle(v, 0) : BitConverter.ToDouble(v, 0);
                        if (t == 0x6E) return (n == 4 ? BitConverter.ToInt32(v, 0) : (long)BitConverter.ToInt32(v, 0) << 32 | BitConverter.ToUInt32(v, 4)) / 10000m;
                        if (t == 0x6F) return n == 4 ? day0.AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                            : day0.AddDays(BitConverter.ToInt32(v, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(v, 4) * (TimeSpan.TicksPerSecond / 300.0)));
                        return new Guid(v);
                    }
                case 0x6A: case 0x6C:   // DECIMALN NUMERICN
                    {
                        U8(); U8();
                        int scale = U8(), n = U8();
                        if (n == 0) return DBNull.Value;
                        bool positive = U8() == 1;
                        var d = (decimal)new BigInteger(Take(n - 1).Concat(new byte[] { 0 }).ToArray());
                        for (int i = 0; i < scale; i++) d /= 10;
                        return positive ? d : -d;
                    }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:   // (N)VARCHAR (N)CHAR VARBINARY BINARY
                    {
                        int max = U16();
                        bool text = t != 0xA5 && t != 0xAD;
                        if (text) Pos += 5;
                        byte[] v;
                        if (max == 0xFFFF) v = Plp();
                        else { int n = U16(); v = n == 0xFFFF ? null : Take(n); }
                        if (v == null) return DBNull.Value;
                        if (!text) return v;
                        return t == 0xE7 || t == 0xEF ? Encoding.Unicode.GetString(v) : Encoding.GetEncoding(1252).GetString(v);
                    }
            }
            throw new NotSupportedException("Parameter type 0x" + t.ToString("X2") + " is not supported by the stand-in.");
        }

        byte[] Plp()
        {
            Pos += 8;
            if (BitConverter.ToUInt64(b, Pos - 8) == ulong.MaxValue) return null;
            var s = new MemoryStream();
            for (int n; (n = (int)BitConverter.ToUInt32(b, Pos)) != 0; Pos += n) { Pos += 4; s.Write(b, Pos, n); }
            Pos += 4;
            return s.ToArray();
        }
    }

    /// <summary>How one result column travels: its TDS type from the declared SQL Server type or, for an
    /// expression or a value the declared type cannot hold, from the values.</summary>
    class Col
    {
        enum K { Int, BigInt, Bit, Float, Dec, Date, Text, Bin }
        K kind;
        int scale = 4;

        public static Col For(string decl, List<object[]> rows, int i)
        {
            var c = new Col();
            var vals = rows.Select(r => r[i]).Where(v => v != null && !(v is DBNull)).ToList();
            var x = Regex.Match(decl.ToLowerInvariant(), @"^\W*(\w*)[^(]*(\(\s*\d+\s*,\s*(\d+)\s*\))?");
            var t = x.Groups[1].Value;
            if (x.Groups[3].Success) c.scale = Math.Min(28, int.Parse(x.Groups[3].Value));
            c.kind = Regex.IsMatch(t, "^(int|integer|smallint|tinyint)$") ? K.Int : t == "bigint" ? K.BigInt : t == "bit" ? K.Bit
                : Regex.IsMatch(t, "^(float|real|double)$") ? K.Float : Regex.IsMatch(t, "^(decimal|numeric|money|smallmoney)$") ? K.Dec
                : Regex.IsMatch(t, "date|time") ? K.Date : Regex.IsMatch(t, "^(image|varbinary|binary|blob)$") ? K.Bin : K.Text;
            if (t == "" || !vals.All(c.Fits)) c.Infer(vals);
            return c;
        }

        bool Fits(object v)
        {
            bool integral = v is long || v is int || v is short || v is byte || v is bool;
            switch (kind)
            {
                case K.Int: return integral && Convert.ToInt64(v) >= int.MinValue && Convert.ToInt64(v) <= int.MaxValue;
                case K.BigInt: case K.Bit: return integral;
                case K.Float: return integral || v is double || v is float || v is decimal;
                case K.Dec:
                    if (!integral && !(v is double) && !(v is decimal)) return false;
                    try { Convert.ToDecimal(v); return true; } catch (OverflowException) { return false; }
                case K.Date: DateTime d; return v is DateTime || v is string && Db.TryDate((string)v, out d);
                case K.Bin: return v is byte[];
                default: return !(v is byte[]);
            }
        }

        void Infer(List<object> vals)
        {
            scale = 0;
            kind = K.Text;
            if (vals.Count > 0)
                foreach (var k in new[] { K.Int, K.BigInt, K.Dec, K.Float, K.Bin })
                {
                    kind = k;
                    if (vals.All(Fits)) break;
                    kind = K.Text;
                }
            if (kind == K.Dec)
                foreach (var v in vals) scale = Math.Max(scale, (decimal.GetBits(Convert.ToDecimal(v) / 1.000000000000000000000000000000000m)[3] >> 16) & 0xFF);
            if (kind == K.Text && vals.Count > 0 && vals.All(v => v is string && Regex.IsMatch((string)v, @"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d"))) kind = K.Date;
        }

        /// <summary>
        /// Smallint and tinyint columns go out as int, text and binary columns as nvarchar(max) and
        /// varbinary(max), decimals with precision 38 and every date or time type as datetime, so
        /// the reported types and sizes can differ from the declared SQL Server column.
        /// </summary>
        public void WriteType(Tokens w)
        {
            switch (kind)
            {
                case K.Int: w.Write(new byte[] { 0x26, 4 }); break;
                case K.BigInt: w.Write(new byte[] { 0x26, 8 }); break;
                case K.Bit: w.Write(new byte[] { 0x68, 1 }); break;
                case K.Float: w.Write(new byte[] { 0x6D, 8 }); break;
                case K.Dec: w.Write(new byte[] { 0x6A, 17, 38, (byte)scale }); break;
                case K.Date: w.Write(new byte[] { 0x6F, 8 }); break;
                case K.Bin: w.Write(new byte[] { 0xA5, 0xFF, 0xFF }); break;
                default: w.Write(new byte[] { 0xE7, 0xFF, 0xFF }); w.Write(Session.Collation); break;
            }
        }

        public void WriteValue(Tokens w, object v)
        {
            var inv = CultureInfo.InvariantCulture;
            bool nul = v == null || v is DBNull;
            if (nul && kind != K.Text && kind != K.Bin) { w.Write((byte)0); return; }
            switch (kind)
            {
                case K.Int: w.Write((byte)4); w.Write(Convert.ToInt32(v)); break;
                case K.BigInt: w.Write((byte)8); w.Write(Convert.ToInt64(v)); break;
                case K.Bit: w.Write((byte)1); w.Write((byte)(Convert.ToBoolean(v) ? 1 : 0)); break;
                case K.Float: w.Write((byte)8); w.Write(Convert.ToDouble(v, inv)); break;
                case K.Dec:
                    {
                        var d = Math.Round(Convert.ToDecimal(v), scale, MidpointRounding.AwayFromZero);
                        var bits = decimal.GetBits(d);
                        var n = (new BigInteger((uint)bits[2]) << 64 | new BigInteger((uint)bits[1]) << 32 | (uint)bits[0])
                            * BigInteger.Pow(10, scale - ((bits[3] >> 16) & 0xFF));
                        var mag = new byte[16];
                        var nb = n.ToByteArray();
                        Array.Copy(nb, mag, Math.Min(16, nb.Length));
                        w.Write((byte)17);
                        w.Write((byte)(d < 0 ? 0 : 1));
                        w.Write(mag);
                        break;
                    }
                case K.Date:
                    {
                        DateTime d;
                        if (v is DateTime) d = (DateTime)v; else Db.TryDate((string)v, out d);
                        int days = (d.Date - new DateTime(1900, 1, 1)).Days;
                        long ticks = (long)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                        if (ticks >= 300L * 86400) { days++; ticks -= 300L * 86400; }
                        w.Write((byte)8);
                        w.Write(days);
                        w.Write((uint)ticks);
                        break;
                    }
                case K.Bin: w.Plp(nul ? null : (byte[])v); break;
                default:
                    w.Plp(nul ? null : Encoding.Unicode.GetBytes(v is DateTime ? ((DateTime)v).ToString(Db.Stamp, inv)
                        : v is bool ? ((bool)v ? "1" : "0") : Convert.ToString(v, inv)));
                    break;
            }
        }
    }
}
