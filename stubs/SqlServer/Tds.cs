// Stand-in for SQL Server: the TDS 7.4 protocol as Mono's managed SqlClient speaks it (PRELOGIN without TLS, LOGIN7,
// SQL batches, RPC sp_executesql, transaction manager requests, RESETCONNECTION, ATTENTION).
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Serves one client connection over TDS: it answers PRELOGIN and LOGIN7, then passes each batch,
/// RPC and transaction request to the session and writes the results back as tokens. Unlike SQL
/// Server, it rejects packet and parameter types outside its switches with error 50000.
/// </summary>
public class TdsConnection : ISink
{
    static readonly byte[] Collation = { 0x04, 0x08, 0xD0, 0x00, 0x00 }; // LCID 0x0804, case-insensitive
    static long nextTran = 1;
    readonly TcpClient client;
    readonly NetworkStream ns;
    readonly MemoryStream w = new();
    Session S;
    int packetSize = 4096;
    bool failed, inRpc;

    public TdsConnection(TcpClient c) { client = c; ns = c.GetStream(); }

    // ---------------------------------------------------------------- packets

    (byte type, byte status, byte[] data)? ReadMessage()
    {
        var body = new MemoryStream(); byte type = 0, status = 0; bool first = true;
        var h = new byte[8];
        while (true)
        {
            if (!ReadFull(h, 8)) return null;
            int len = h[2] << 8 | h[3];
            var p = new byte[len - 8];
            if (!ReadFull(p, p.Length)) return null;
            if (first) { type = h[0]; status = h[1]; first = false; }
            body.Write(p);
            if ((h[1] & 1) != 0) return (type, status, body.ToArray());
        }
    }

    bool ReadFull(byte[] b, int n)
    {
        for (int o = 0; o < n;) { int k = ns.Read(b, o, n - o); if (k <= 0) return false; o += k; }
        return true;
    }

    void Send()
    {
        var data = w.ToArray(); w.SetLength(0);
        int max = packetSize - 8, id = 1;
        for (int o = 0; o < data.Length || o == 0; o += max)
        {
            int n = Math.Min(max, data.Length - o); bool last = o + n >= data.Length;
            var h = new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, (byte)id++, 0 };
            ns.Write(h); ns.Write(data, o, n);
            if (last) break;
        }
        ns.Flush();
    }

    void B(int b) => w.WriteByte((byte)b);
    void U16(int v) { B(v); B(v >> 8); }
    void I32(int v) { U16(v); U16(v >> 16); }
    void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    void Bytes(byte[] b) => w.Write(b);
    void BVar(string s) { B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    void USVar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    /// <summary>Writes a token with a 2-byte length: the body is written by f.</summary>
    void Token(int token, Action f)
    {
        B(token); long at = w.Position; U16(0); f();
        long end = w.Position; w.Position = at; U16((int)(end - at - 2)); w.Position = end;
    }

    void EnvChange(int type, string nv, string ov) => Token(0xE3, () => { B(type); BVar(nv); BVar(ov); });
    void EnvChange(int type, byte[] nv, byte[] ov) => Token(0xE3, () => { B(type); B(nv.Length); Bytes(nv); B(ov.Length); Bytes(ov); });
    void DoneToken(int token, int status, long rows) { B(token); U16(status); U16(0); I64(rows); }

    // ---------------------------------------------------------------- session

    public void Run()
    {
        try
        {
            var m = ReadMessage();
            if (m?.type == 0x12)
            {
                // PRELOGIN answer: VERSION, ENCRYPTION = NOT_SUP (no TLS), INSTOPT, THREADID, MARS off
                byte[] opts = { 0x00, 0, 26, 0, 6, 0x01, 0, 32, 0, 1, 0x02, 0, 33, 0, 1, 0x03, 0, 34, 0, 4, 0x04, 0, 38, 0, 1, 0xFF };
                Bytes(opts); Bytes(new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }); B(2); B(0); I32(0); B(0);
                Send();
                m = ReadMessage();
            }
            if (m?.type != 0x10) return;
            Login(m.Value.data);
            while ((m = ReadMessage()) != null)
            {
                var (type, status, data) = m.Value;
                if ((status & 0x18) != 0) S.Reset((status & 0x10) != 0);
                failed = false;
                switch (type)
                {
                    case 0x01: Batch(data); break;
                    case 0x03: Rpc(data); break;
                    case 0x0E: Tm(data); break;
                    case 0x06: DoneToken(0xFD, 0x20, 0); break;
                    default: Error(new SqlError(50000, $"TDS packet type {type} not supported by the stand-in")); DoneToken(0xFD, 2, 0); break;
                }
                Send();
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        catch (Exception e) { Console.Error.WriteLine("connection failed: " + e); }
        finally { S?.Dispose(); client.Close(); }
    }

    void Login(byte[] d)
    {
        int ps = BitConverter.ToInt32(d, 8);
        string Str(int at) { int off = BitConverter.ToUInt16(d, at), len = BitConverter.ToUInt16(d, at + 2); return Encoding.Unicode.GetString(d, off, len * 2); }
        // Unlike SQL Server, no user name or password is checked and the database name is taken as
        // given, so every well-formed LOGIN7 is accepted.
        string db = Str(68); if (db == "") db = "master";
        S = new Session { Out = this };
        packetSize = ps >= 512 && ps <= 32767 ? ps : 4096;
        EnvChange(1, db, "master");
        EnvChange(7, Collation, Array.Empty<byte>());
        EnvChange(2, "us_english", "");
        EnvChange(4, packetSize.ToString(), "4096");
        // The LOGINACK reports a fixed TDS version and server version, where SQL Server reports
        // those of the running instance.
        Token(0xAD, () => { B(1); Bytes(new byte[] { 0x74, 0, 0, 4 }); BVar("Microsoft SQL Server"); Bytes(new byte[] { 15, 0, 0x07, 0xD0 }); });
        DoneToken(0xFD, 0, 0);
        Send();
    }

    static int SkipHeaders(byte[] d) => BitConverter.ToInt32(d, 0);

    void Batch(byte[] d)
    {
        int at = SkipHeaders(d);
        var text = Encoding.Unicode.GetString(d, at, d.Length - at);
        if (Program.Verbose) Console.Error.WriteLine("batch: " + text);
        S.RunBatch(text);
        DoneToken(0xFD, failed ? 2 : 0, 0);
    }

    void Tm(byte[] d)
    {
        int at = SkipHeaders(d), req = BitConverter.ToUInt16(d, at);
        try
        {
            var desc = BitConverter.GetBytes(Interlocked.Increment(ref nextTran));
            // Only BEGIN, COMMIT and ROLLBACK requests act here; other transaction manager
            // requests get a bare DONE, and the isolation level and name in a BEGIN request are
            // ignored. Each request draws a new descriptor, so COMMIT and ROLLBACK report a
            // different one from the one BEGIN gave, whereas SQL Server reports the descriptor of
            // the transaction that ends.
            switch (req)
            {
                case 5: S.Begin(); EnvChange(8, desc, Array.Empty<byte>()); break;
                case 7: S.Commit(); EnvChange(9, Array.Empty<byte>(), desc); break;
                case 8: S.Rollback(); EnvChange(10, Array.Empty<byte>(), desc); break;
            }
        }
        catch (Exception e) { Error(e as SqlError ?? new SqlError(50000, e.Message)); }
        DoneToken(0xFD, failed ? 2 : 0, 0);
    }

    // ---------------------------------------------------------------- RPC

    class Reader
    {
        public byte[] D; public int P;
        public int B() => D[P++];
        public int U16() { int v = BitConverter.ToUInt16(D, P); P += 2; return v; }
        public int I32() { int v = BitConverter.ToInt32(D, P); P += 4; return v; }
        public long I64() { long v = BitConverter.ToInt64(D, P); P += 8; return v; }
        public byte[] Take(int n) { var r = new byte[n]; Array.Copy(D, P, r, 0, n); P += n; return r; }
        public string UStr(int chars) => Encoding.Unicode.GetString(Take(chars * 2));
    }

    static Encoding CodePage(byte[] coll)
    {
        int lcid = coll[0] | coll[1] << 8 | (coll[2] & 0x0F) << 16;
        return Encoding.GetEncoding((lcid & 0xFFFF) switch { 0x0804 or 0x1004 => 936, 0x0404 or 0x0C04 => 950, 0x0411 => 932, 0x0412 => 949, _ => 1252 });
    }

    /// <summary>Reads one RPC parameter value: its T-SQL type and its CLR value.</summary>
    static (SqlType, object) Param(Reader r)
    {
        int t = r.B();
        int len = 0, prec = 0, scale = 0; byte[] coll = null;
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24: len = r.B(); break;
            case 0x6A: case 0x6C: len = r.B(); prec = r.B(); scale = r.B(); break;
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: len = r.U16(); coll = r.Take(5); break;
            case 0xA5: case 0xAD: len = r.U16(); break;
            case 0x23: case 0x63: len = r.I32(); coll = r.Take(5); break;
            case 0x22: len = r.I32(); break;
            case 0x29: case 0x2A: case 0x2B: scale = r.B(); break;
            case 0x28: break;
            case 0x30: len = 1; break; case 0x32: len = 1; break; case 0x34: len = 2; break; case 0x38: len = 4; break; case 0x7F: len = 8; break;
            case 0x3B: len = 4; break; case 0x3E: len = 8; break; case 0x3D: len = 8; break; case 0x3A: len = 4; break; case 0x3C: len = 8; break; case 0x7A: len = 4; break;
            case 0x1F: return (null, null);
            default: throw new SqlError(50000, $"RPC parameter type 0x{t:X2} not supported by the stand-in");
        }
        bool fixedLen = t is 0x30 or 0x32 or 0x34 or 0x38 or 0x7F or 0x3B or 0x3E or 0x3D or 0x3A or 0x3C or 0x7A;
        byte[] Plp()
        {
            long total = r.I64(); if (total == -1) return null;
            var ms = new MemoryStream();
            for (int n; (n = r.I32()) != 0;) ms.Write(r.Take(n));
            return ms.ToArray();
        }
        switch (t)
        {
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    byte[] b; if (len == 0xFFFF) b = Plp(); else { int n = r.U16(); b = n == 0xFFFF ? null : r.Take(n); }
                    bool uni = t is 0xE7 or 0xEF, bin = t is 0xA5 or 0xAD;
                    var type = bin ? (len == 0xFFFF ? SqlType.Binary : new SqlType("varbinary", len)) : len == 0xFFFF ? SqlType.Text : new SqlType("nvarchar", uni ? len / 2 : len);
                    return (type, b == null ? null : bin ? b : uni ? Encoding.Unicode.GetString(b) : CodePage(coll).GetString(b));
                }
            case 0x23: case 0x63: case 0x22:
                {
                    int n = r.I32(); var b = n == -1 ? null : r.Take(n);
                    return (t == 0x22 ? SqlType.Binary : SqlType.Text, b == null ? null : t == 0x22 ? b : t == 0x63 ? Encoding.Unicode.GetString(b) : CodePage(coll).GetString(b));
                }
        }
        int vl = fixedLen ? len : r.B();
        if (t is 0x28 or 0x29 or 0x2A or 0x2B)
        {
            if (vl == 0) return (SqlType.DateTime, null);
            var b = r.Take(vl); long ticks = 0; int tl = vl - (t == 0x28 ? 0 : 3) - (t == 0x2B ? 2 : 0);
            if (t != 0x28) { for (int i = tl - 1; i >= 0 && t != 0x28; i--) ticks = ticks << 8 | b[i]; for (int i = scale; i < 7; i++) ticks *= 10; }
            int dOff = t == 0x29 ? -1 : t == 0x28 ? 0 : tl;
            var date = dOff < 0 ? new DateTime(1900, 1, 1) : new DateTime(1, 1, 1).AddDays(b[dOff] | b[dOff + 1] << 8 | b[dOff + 2] << 16);
            return (SqlType.DateTime, date.AddTicks(ticks));
        }
        if (vl == 0) return (t switch { 0x26 or 0x38 => SqlType.Int, 0x24 => SqlType.Guid, 0x6F or 0x3D => SqlType.DateTime, 0x68 => SqlType.Bit, 0x6D => SqlType.Float, _ => null }, null);
        switch (t)
        {
            case 0x26: case 0x30: case 0x34: case 0x38: case 0x7F:
                return vl switch { 1 => (new SqlType("tinyint"), (long)r.B()), 2 => (new SqlType("smallint"), (long)(short)r.U16()), 4 => (SqlType.Int, (long)r.I32()), _ => (SqlType.BigInt, r.I64()) };
            case 0x68: case 0x32: return (SqlType.Bit, r.B() != 0 ? 1L : 0L);
            case 0x6D: case 0x3B: case 0x3E: return vl == 4 ? (new SqlType("real"), (double)BitConverter.ToSingle(r.Take(4))) : (SqlType.Float, BitConverter.ToDouble(r.Take(8)));
            case 0x6F: case 0x3D: case 0x3A:
                if (vl == 4) { int days = r.U16(), mins = r.U16(); return (SqlType.DateTime, new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)); }
                else { int days = r.I32(); long t300 = (uint)r.I32(); return (SqlType.DateTime, new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(t300 * 10_000_000.0 / 300))); }
            case 0x6E: case 0x3C: case 0x7A:
                if (vl == 4) return (new SqlType("decimal", 0, 10, 4), r.I32() / 10000.0);
                { long hi = r.I32(); long lo = (uint)r.I32(); return (new SqlType("decimal", 0, 19, 4), (hi << 32 | lo) / 10000.0); }
            case 0x24: return (SqlType.Guid, new Guid(r.Take(16)));
            case 0x6A: case 0x6C:
                {
                    int sign = r.B(); var mag = r.Take(vl - 1);
                    var bi = new System.Numerics.BigInteger(mag.Concat(new byte[] { 0 }).ToArray());
                    var dec = (decimal)bi / (decimal)Math.Pow(10, scale);
                    return (new SqlType("decimal", 0, prec, scale), sign == 0 ? -dec : dec);
                }
        }
        throw new SqlError(50000, $"RPC parameter type 0x{t:X2} not supported by the stand-in");
    }

    void Rpc(byte[] d)
    {
        var r = new Reader { D = d, P = SkipHeaders(d) };
        var calls = new List<(string name, List<(string, SqlType, object)> ps)>();
        try
        {
            while (r.P < d.Length)
            {
                int nl = r.U16(); string name;
                // SQL Server accepts the other well-known procedure ids, such as sp_prepare,
                // sp_execute and the cursor procedures; this stub names only id 10 and rejects the
                // rest further down.
                if (nl == 0xFFFF) { int id = r.U16(); name = id == 10 ? "sp_executesql" : "#" + id; } else name = r.UStr(nl);
                r.U16();
                var ps = new List<(string, SqlType, object)>();
                while (r.P < d.Length && r.D[r.P] != 0xFF && r.D[r.P] != 0xFE)
                {
                    // The parameter status flags are read and dropped, so OUTPUT parameters get no
                    // RETURNVALUE tokens back, unlike SQL Server.
                    string pn = r.UStr(r.B()); r.B();
                    var (t, v) = Param(r);
                    ps.Add((pn, t, v));
                }
                calls.Add((name, ps));
                if (r.P < d.Length) r.P++;
            }
        }
        catch (Exception e) when (e is not IOException)
        {
            Error(e as SqlError ?? new SqlError(50000, "RPC request not understood by the stand-in: " + e.Message)); DoneToken(0xFE, 2, 0); return;
        }
        for (int i = 0; i < calls.Count; i++)
        {
            var (name, ps) = calls[i];
            failed = false; inRpc = true; S.InProc = true;
            try
            {
                if (Program.Verbose) Console.Error.WriteLine($"rpc {name}: " + string.Join(", ", ps.Select(p => p.Item1 + "=" + p.Item3)));
                if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    S.PushFrame(ps.Skip(2).Select(p => (p.Item1, p.Item2, p.Item3)));
                    try { S.RunBatch(Conv.ToStr(ps[0].Item3)); } finally { S.PopFrame(); }
                }
                else if (name.StartsWith("#")) throw new SqlError(50000, $"RPC procedure id {name[1..]} not supported by the stand-in");
                else
                {
                    try { S.CallProc(name, ps.Select(p => (p.Item1 == "" ? null : p.Item1, p.Item3)).ToList(), out _); }
                    catch (SqlError e) { Error(e); }
                }
            }
            catch (SqlError e) { Error(e); }
            catch (Exception e) { Error(new SqlError(50000, e.Message)); }
            finally { inRpc = false; S.InProc = false; }
            // The return status is always 0 here, where SQL Server sends the procedure's own
            // return value.
            B(0x79); I32(0);
            DoneToken(0xFE, (i < calls.Count - 1 ? 1 : 0) | (failed ? 2 : 0), 0);
        }
    }

    // ---------------------------------------------------------------- results (ISink)

    public void Info(string msg) => Message(0xAB, 0, 0, msg);
    public void Error(SqlError e) { failed = true; if (Program.Verbose) Console.Error.WriteLine("error: " + e.Message); Message(0xAA, e.Number, e.Class, e.Message); }
    void Message(int token, int number, int cls, string msg) => Token(token, () => { I32(number); B(1); B(cls); USVar(msg); BVar("127.0.0.1"); BVar(""); I32(1); });

    /// <summary>DONE (DONEINPROC inside RPCs and procedures); a SELECT's count is marked by CurCmd 0xC1, which SqlClient leaves out of RecordsAffected.</summary>
    public void Done(bool count, long rows, bool select) { B(S.InProc || inRpc ? 0xFF : 0xFD); U16(1 | (count ? 0x10 : 0)); U16(select ? 0xC1 : 0); I64(rows); }

    public void Result(Result r, bool browse)
    {
        long start = w.Position;
        try { WriteResult(r, browse); }
        catch (Exception e) when (e is not SqlError) { w.SetLength(start); w.Position = start; throw new SqlError(50000, "The stand-in could not send the result: " + e.Message); }
    }

    void WriteResult(Result r, bool browse)
    {
        B(0x81); U16(r.Cols.Count);
        foreach (var c in r.Cols)
        {
            I32(0);
            U16((c.Nullable ? 1 : 0) | 0x08 | (c.Identity ? 0x10 : 0));
            TypeInfo(c);
            BVar(c.Name);
        }
        if (browse)
        {
            var tables = r.Cols.Where(c => c.BaseTable != null).Select(c => c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
            // Each base table is sent under schema dbo, whatever schema SQL Server would report
            // for it.
            Token(0xA4, () => { foreach (var t in tables) { B(2); USVar("dbo"); USVar(t); } });
            Token(0xA5, () =>
            {
                for (int i = 0; i < r.Cols.Count; i++)
                {
                    var c = r.Cols[i]; int tn = c.BaseTable == null ? 0 : tables.FindIndex(t => t.Equals(c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1;
                    bool diff = c.BaseName != null && c.BaseName != c.Name;
                    B(i + 1); B(tn); B((tn == 0 ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (diff ? 0x20 : 0));
                    if (diff) BVar(c.BaseName);
                }
            });
        }
        foreach (var row in r.Rows)
        {
            B(0xD1);
            for (int i = 0; i < r.Cols.Count; i++) Value(r.Cols[i], row[i]);
        }
    }

    static int DecBytes(int p) => p <= 9 ? 4 : p <= 19 ? 8 : p <= 28 ? 12 : 16;

    void TypeInfo(Col c)
    {
        var t = c.Type; bool n = c.Nullable;
        switch (t.Name)
        {
            case "int": if (n) { B(0x26); B(4); } else B(0x38); break;
            case "bigint": if (n) { B(0x26); B(8); } else B(0x7F); break;
            case "smallint": if (n) { B(0x26); B(2); } else B(0x34); break;
            case "tinyint": if (n) { B(0x26); B(1); } else B(0x30); break;
            case "bit": if (n) { B(0x68); B(1); } else B(0x32); break;
            case "float": if (n) { B(0x6D); B(8); } else B(0x3E); break;
            case "real": if (n) { B(0x6D); B(4); } else B(0x3B); break;
            case "datetime": if (n) { B(0x6F); B(8); } else B(0x3D); break;
            case "decimal": B(0x6A); B(1 + DecBytes(t.Prec)); B(t.Prec); B(t.Scale); break;
            case "uniqueidentifier": B(0x24); B(16); break;
            case "varbinary": B(0xA5); U16(t.Len < 0 ? 0xFFFF : t.Len); break;
            // Types not listed above, such as varchar, date or time, are sent as nvarchar, where
            // SQL Server sends each in its own wire type.
            default: B(0xE7); U16(t.Len < 0 || t.Len > 4000 ? 0xFFFF : Math.Max(1, t.Len) * 2); Bytes(Collation); break;
        }
    }

    void Value(Col c, object v)
    {
        var t = c.Type; bool n = c.Nullable;
        switch (t.Name)
        {
            case "int": if (n) { if (v == null) { B(0); break; } B(4); } I32((int)v); break;
            case "bigint": if (n) { if (v == null) { B(0); break; } B(8); } I64((long)v); break;
            case "smallint": if (n) { if (v == null) { B(0); break; } B(2); } U16((short)v); break;
            case "tinyint": if (n) { if (v == null) { B(0); break; } B(1); } B((byte)v); break;
            case "bit": if (n) { if (v == null) { B(0); break; } B(1); } B((bool)v ? 1 : 0); break;
            case "float": if (n) { if (v == null) { B(0); break; } B(8); } Bytes(BitConverter.GetBytes((double)v)); break;
            case "real": if (n) { if (v == null) { B(0); break; } B(4); } Bytes(BitConverter.GetBytes((float)v)); break;
            case "datetime":
                {
                    if (n) { if (v == null) { B(0); break; } B(8); }
                    var d = (DateTime)v; var b = new DateTime(1900, 1, 1);
                    I32((int)(d.Date - b).TotalDays); I32((int)Math.Round(d.TimeOfDay.Ticks * 300.0 / 10_000_000));
                    break;
                }
            case "decimal":
                {
                    if (v == null) { B(0); break; }
                    int size = DecBytes(t.Prec); B(1 + size);
                    var m = (decimal)v; B(m < 0 ? 0 : 1);
                    var scaled = System.Numerics.BigInteger.Parse(Math.Abs(m).ToString("F" + t.Scale, System.Globalization.CultureInfo.InvariantCulture).Replace(".", ""));
                    var bits = scaled.ToByteArray();
                    for (int i = 0; i < size; i++) B(i < bits.Length ? bits[i] : 0);
                    break;
                }
            case "uniqueidentifier": if (v == null) { B(0); break; } B(16); Bytes(((Guid)v).ToByteArray()); break;
            case "varbinary": Var(v == null ? null : (byte[])v, t.Len < 0); break;
            default: Var(v == null ? null : Encoding.Unicode.GetBytes((string)v), t.Len < 0 || t.Len > 4000); break;
        }
    }

    void Var(byte[] b, bool plp)
    {
        if (!plp) { if (b == null) U16(0xFFFF); else { U16(b.Length); Bytes(b); } return; }
        if (b == null) { I64(-1); return; }
        I64(b.Length);
        if (b.Length > 0) { I32(b.Length); Bytes(b); }
        I32(0);
    }
}
