// Stand-in for Microsoft SQL Server on this machine, not the product's code.
// One client connection of the TDS server: PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql, transaction
// manager requests and attention in; LOGINACK, ENVCHANGE, COLMETADATA, ROW, DONE and ERROR out. Every
// statement runs on the client's own PostgreSQL connection.
using System.Data.SqlTypes;
using System.Globalization;
using System.Net.Sockets;
using System.Text;
using Npgsql;
using NpgsqlTypes;

sealed class Session
{
    const ushort More = 1, Err = 2, Count = 0x10, Attn = 0x20;
    /// <summary>
    /// Every connection is told this one collation, and every string column goes out with it,
    /// unlike SQL Server, which reports the collation of each database and column.
    /// </summary>
    static readonly byte[] Collation = { 0x15, 0x04, 0xD0, 0x00, 0x00 }; // Polish_CI_AS (code page 1250)
    static readonly DateTime Base1900 = new(1900, 1, 1);
    static int sessions;

    readonly TcpClient client;
    readonly Stream net;
    readonly Settings cfg;
    readonly int spid = 50 + Interlocked.Increment(ref sessions) % 30000;
    int packetSize = 4096;
    NpgsqlConnection pg;
    string user = "", db = "", txName = "";
    bool inTx;
    long txId;
    volatile bool cancelled;
    volatile NpgsqlBatch running;

    static Session() => Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);

    public Session(TcpClient c, Settings s) { client = c; net = c.GetStream(); cfg = s; }

    public void Run()
    {
        Task work = Task.CompletedTask;
        try
        {
            while (Read() is { } msg)
            {
                var (type, status, data) = msg;
                if (type == 6) // attention: cancel the running request, then acknowledge
                {
                    cancelled = true;
                    Settings.Log($"[{spid}] attention");
                    try { running?.Cancel(); } catch (Exception e) { Settings.Log($"[{spid}] cancel: {e.Message}"); }
                    work.Wait();
                    cancelled = false;
                    var a = new W();
                    Done(a, 0xFD, Attn, 0, 0);
                    Send(a);
                    continue;
                }
                work.Wait();
                if (type == 18) Send(PreloginReply());
                else if (type == 16) { if (!Login(data)) break; }
                else if (pg != null && type is 1 or 3 or 14) work = Task.Run(() => Request(type, status, data));
                else break;
            }
            work.Wait();
        }
        catch (Exception e)
        {
            Settings.Log($"[{spid}] connection ended: {e.GetBaseException().Message}");
        }
        finally
        {
            if (inTx) try { Sql("ROLLBACK"); } catch (Exception) { }
            pg?.Dispose();
            client.Dispose();
        }
    }

    // Packets
    (byte, byte, byte[])? Read()
    {
        var body = new MemoryStream();
        var h = new byte[8];
        byte type = 0, status = 0;
        for (bool first = true; ; first = false)
        {
            if (!Fill(h)) return null;
            var p = new byte[((h[2] << 8) | h[3]) - 8];
            if (!Fill(p)) return null;
            if (first) { type = h[0]; status = h[1]; }
            body.Write(p);
            if ((h[1] & 1) != 0) return (type, status, body.ToArray());
        }
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, k; n < b.Length; n += k)
            if ((k = net.Read(b, n, b.Length - n)) <= 0) return false;
        return true;
    }

    void Send(W w) => Send(w.Bytes);

    void Send(byte[] data)
    {
        int max = packetSize - 8, off = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var pkt = new byte[n + 8];
            pkt[0] = 4;
            pkt[1] = (byte)(off + n >= data.Length ? 1 : 0);
            pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
            pkt[4] = (byte)(spid >> 8); pkt[5] = (byte)spid;
            pkt[6] = id++;
            Buffer.BlockCopy(data, off, pkt, 8, n);
            net.Write(pkt);
            off += n;
        } while (off < data.Length);
    }

    // Login
    static byte[] PreloginReply()
    {
        // VERSION 15.0.2000, ENCRYPTION = NOT_SUP, INSTOPT, THREADID (empty), MARS off
        var opts = new (byte id, byte[] val)[] { (0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, Array.Empty<byte>()), (4, new byte[] { 0 }) };
        // ENCRYPTION is always answered as not supported, so this stub never negotiates TLS,
        // unlike SQL Server; a client that insists on encryption cannot log in.
        var w = new W();
        int off = opts.Length * 5 + 1;
        foreach (var (id, val) in opts)
        {
            w.Write(id); w.Write((byte)(off >> 8)); w.Write((byte)off); w.Write((byte)0); w.Write((byte)val.Length);
            off += val.Length;
        }
        w.Write((byte)0xFF);
        foreach (var o in opts) w.Write(o.val);
        return w.Bytes;
    }

    bool Login(byte[] d)
    {
        string Str(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), 2 * BitConverter.ToUInt16(d, at + 2));
        int size = BitConverter.ToInt32(d, 8);
        user = Str(40);
        var pw = new byte[2 * BitConverter.ToUInt16(d, 46)];
        for (int i = 0; i < pw.Length; i++) { int b = d[BitConverter.ToUInt16(d, 44) + i] ^ 0xA5; pw[i] = (byte)((b >> 4) | (b << 4)); }
        db = Str(68);
        if (db.Length == 0) db = cfg.Database;
        var w = new W();
        // Only the SQL login name and password are checked, against the settings, and integrated
        // (Windows) authentication is not handled, unlike SQL Server.
        if (!cfg.Logins.TryGetValue(user, out var pass) || pass != Encoding.Unicode.GetString(pw))
        {
            Settings.Log($"[{spid}] login failed for '{user}'");
            Error(w, 18456, 14, $"Login failed for user '{user}'.");
            Done(w, 0xFD, Err, 0, 0);
            Send(w);
            return false;
        }
        try
        {
            pg = new NpgsqlConnection(cfg.PgConnection(db));
            pg.Open();
        }
        catch (Exception e)
        {
            Settings.Log($"[{spid}] database '{db}' for '{user}': {e.Message}");
            Error(w, 4060, 11, $"Cannot open database \"{db}\" requested by the login. The login failed.");
            Error(w, 18456, 14, $"Login failed for user '{user}'.");
            Done(w, 0xFD, Err, 0, 0);
            Send(w);
            return false;
        }
        packetSize = size is >= 512 and <= 32767 ? size : 4096;
        EnvChange(w, 1, db, "master");
        EnvChange(w, 7, Collation, Array.Empty<byte>());
        EnvChange(w, 4, packetSize.ToString(), "4096");
        const string prog = "Microsoft SQL Server";
        w.Write((byte)0xAD); w.Write((ushort)(1 + 4 + 1 + prog.Length * 2 + 4));
        w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 }); w.BVar(prog); w.Write(new byte[] { 15, 0, 0x07, 0xD0 });
        Done(w, 0xFD, 0, 0, 0);
        Send(w);
        Settings.Log($"[{spid}] '{user}' logged in to {db} (PostgreSQL {pg.Database})");
        return true;
    }

    // Requests
    void Request(byte type, byte status, byte[] data)
    {
        var w = new W();
        try
        {
            if ((status & 0x08) != 0) // RESETCONNECTION of a pooled connection: end its transaction
            {
                if (inTx) { inTx = false; Sql("ROLLBACK"); }
                EnvChange(w, 18, Array.Empty<byte>(), Array.Empty<byte>());
            }
            if (pg.FullState != System.Data.ConnectionState.Open) // PostgreSQL went away (restart, dropped database): reconnect
            {
                pg.Dispose();
                pg = new NpgsqlConnection(cfg.PgConnection(db));
                inTx = false;
                pg.Open();
            }
            var r = new R(data);
            r.Pos = data.Length >= 4 && BitConverter.ToInt32(data, 0) is int h && h >= 4 && h <= data.Length ? h : 0; // ALL_HEADERS
            if (type == 1) Batch(w, r.Ucs2((data.Length - r.Pos) / 2), null, false);
            else if (type == 3) Rpc(w, r);
            else Transaction(w, r);
        }
        catch (Exception e) when (e is not IOException)
        {
            Settings.Log($"[{spid}] request failed: {e}");
            // Any failure outside the statement handlers goes back as error 50000, class 16, with
            // PostgreSQL's or .NET's message text rather than a SQL Server error number.
            Error(w, 50000, 16, e.Message);
            Done(w, 0xFD, Err, 0, 0);
        }
        if (!cancelled) Send(w);
    }

    void Rpc(W w, R r)
    {
        int n = r.U16();
        string proc = n == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "procedure id") : r.Ucs2(n);
        r.U16(); // option flags
        string sql = null;
        var ps = new List<NpgsqlParameter>();
        for (int i = 0; r.Pos < r.D.Length && r.D[r.Pos] < 0xFE; i++)
        {
            string name = r.Ucs2(r.U8());
            r.U8(); // status flags
            var (value, type) = Value(r);
            // The declaration list in the second parameter of sp_executesql is skipped: each
            // parameter's PostgreSQL type comes from its own TDS type info alone, whereas SQL
            // Server binds the values to the declared types.
            if (i == 0) sql = value as string;
            else if (i > 1) ps.Add(new NpgsqlParameter(name, type) { Value = value ?? DBNull.Value });
        }
        // Unlike SQL Server, which runs any stored procedure, this stub serves only sp_executesql,
        // sent by name or by procedure id 10, and rejects every other RPC.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || sql == null)
            throw new NotSupportedException($"Could not find stored procedure '{proc}' (the SQL Server stand-in runs sp_executesql only).");
        Batch(w, sql, ps, true);
    }

    void Transaction(W w, R r)
    {
        int req = r.U16();
        try
        {
            if (req == 5) // begin
            {
                byte iso = r.U8();
                txName = r.Ucs2(r.U8() / 2);
                // Only repeatable read and serializable are passed on; every other isolation level
                // the client asks for starts a plain PostgreSQL BEGIN at that server's default
                // level.
                Sql(iso == 3 ? "BEGIN ISOLATION LEVEL REPEATABLE READ" : iso == 4 ? "BEGIN ISOLATION LEVEL SERIALIZABLE" : "BEGIN");
                inTx = true;
                EnvChange(w, 8, BitConverter.GetBytes(++txId + ((long)spid << 32)), Array.Empty<byte>());
            }
            else if (req is 7 or 8) // commit, rollback (to a savepoint when it names one)
            {
                string name = r.Ucs2(r.U8() / 2);
                if (req == 8 && name.Length > 0 && name != txName) Sql($"ROLLBACK TO SAVEPOINT \"{name.Replace("\"", "\"\"")}\"");
                else
                {
                    inTx = false;
                    Sql(req == 7 ? "COMMIT" : "ROLLBACK");
                    EnvChange(w, (byte)(req == 7 ? 9 : 10), Array.Empty<byte>(), BitConverter.GetBytes(txId + ((long)spid << 32)));
                }
            }
            else if (req == 9) Sql($"SAVEPOINT \"{r.Ucs2(r.U8() / 2).Replace("\"", "\"\"")}\"");
            else throw new NotSupportedException($"Transaction manager request {req} is not supported by the SQL Server stand-in.");
            Done(w, 0xFD, 0, 0, 0);
        }
        catch (Exception e) when (e is NpgsqlException or NotSupportedException)
        {
            if (req is 7 && !inTx) EnvChange(w, 10, Array.Empty<byte>(), BitConverter.GetBytes(txId + ((long)spid << 32)));
            Error(w, Number(e), 16, Message(e));
            Done(w, 0xFD, Err, 0, 0);
        }
    }

    void Sql(string sql)
    {
        using var c = new NpgsqlCommand(sql, pg);
        c.ExecuteNonQuery();
    }

    // Runs the statements of a batch one by one; inside a transaction a failing batch is undone alone
    // (a savepoint), as SQL Server leaves the transaction usable after a statement error.
    void Batch(W w, string text, List<NpgsqlParameter> ps, bool rpc)
    {
        string sql = TSql.Rewrite(text);
        var stmts = TSql.Split(sql);
        var spell = new Dictionary<string, string>();
        TSql.AddSpellings(sql, spell);
        byte done = (byte)(rpc ? 0xFF : 0xFD);
        bool sp = inTx, failed = false;
        if (cfg.LogStatements) Settings.Log($"[{spid}] {sql}");
        try
        {
            if (sp) Sql("SAVEPOINT tds_request");
            // The first failing statement ends the batch and the rest are skipped, unlike SQL
            // Server, where many statement errors let the following statements of the batch still
            // run.
            for (int i = 0; i < stmts.Count && !cancelled; i++)
                Statement(w, stmts[i], ps, spell, done, (ushort)(rpc || i < stmts.Count - 1 ? More : 0));
            if (stmts.Count == 0 && !rpc) Done(w, done, 0, 0, 0);
            if (sp) Sql("RELEASE SAVEPOINT tds_request");
        }
        catch (Exception e)
        {
            failed = true;
            if (sp) try { Sql("ROLLBACK TO SAVEPOINT tds_request; RELEASE SAVEPOINT tds_request"); } catch (NpgsqlException) { }
            if (cancelled) return;
            Settings.Log($"[{spid}] error: {Message(e)}\n    in: {text}");
            Error(w, Number(e), 16, Message(e));
            Done(w, done, (ushort)(Err | (rpc ? More : 0)), 0, 0);
        }
        if (!rpc) return;
        w.Write((byte)0x79); w.Write(failed ? 1 : 0); // RETURNSTATUS
        Done(w, 0xFE, failed ? Err : (ushort)0, 0xE0, 0);
    }

    /// <summary>
    /// Only these SQLSTATE codes get a SQL Server error number; every other PostgreSQL error, and
    /// any other exception, is reported as 50000.
    /// </summary>
    static int Number(Exception e) => (e as PostgresException)?.SqlState switch
    {
        "23505" => 2627, "23503" => 547, "23502" => 515, "42P01" => 208, "42703" => 207, "22012" => 8134, "40P01" => 1205,
        _ => 50000,
    };

    static string Message(Exception e) => e is PostgresException p ? p.MessageText : e.Message;

    void Statement(W w, string sql, List<NpgsqlParameter> ps, Dictionary<string, string> spell, byte done, ushort more)
    {
        using var batch = new NpgsqlBatch(pg);
        var cmd = new NpgsqlBatchCommand(sql);
        if (ps != null) foreach (var p in ps) cmd.Parameters.Add(p.Clone());
        batch.BatchCommands.Add(cmd);
        running = batch;
        try
        {
            using var rd = batch.ExecuteReader();
            if (rd.FieldCount > 0)
            {
                var rows = new List<object[]>();
                // Column types come from the .NET type Npgsql gives each field, so every
                // PostgreSQL type not listed in Col, such as json or arrays, reaches the client as
                // nvarchar text.
                var cols = Enumerable.Range(0, rd.FieldCount).Select(i => new Col(rd.GetFieldType(i), TSql.ColumnName(rd.GetName(i), spell, cfg.Schema))).ToArray();
                while (rd.Read() && !cancelled)
                {
                    var row = new object[cols.Length];
                    for (int i = 0; i < cols.Length; i++) row[i] = rd.GetValue(i) is { } v and not DBNull ? cols[i].Take(v) : null;
                    rows.Add(row);
                }
                while (rd.NextResult()) { }
                Result(w, cols, rows);
                Done(w, done, (ushort)(more | Count), 0xC1, rows.Count);
                return;
            }
            while (rd.NextResult()) { }
        }
        finally { running = null; }
        long n = cmd.RecordsAffected;
        ushort curCmd = cmd.StatementType switch { StatementType.Insert => 0xC3, StatementType.Delete => 0xC4, StatementType.Update => 0xC5, StatementType.Select => 0xC1, _ => 0 };
        Done(w, done, (ushort)(more | (n >= 0 ? Count : 0)), curCmd, Math.Max(n, 0));
    }

    // Result sets
    enum K { Int, Bit, Flt, Dec, Str, Bin, Dt, Dt2, Time, Guid }

    sealed class Col
    {
        public readonly string Name;
        public K Kind;
        public int Len, Scale;
        public bool Plp;

        public Col(Type t, string name)
        {
            Name = name.Length > 128 ? name[..128] : name;
            (Kind, Len) = t == typeof(short) ? (K.Int, 2) : t == typeof(int) ? (K.Int, 4) : t == typeof(long) ? (K.Int, 8)
                : t == typeof(bool) ? (K.Bit, 1) : t == typeof(float) ? (K.Flt, 4) : t == typeof(double) ? (K.Flt, 8)
                : t == typeof(decimal) ? (K.Dec, 17) : t == typeof(byte[]) ? (K.Bin, 0) : t == typeof(DateTime) || t == typeof(DateOnly) ? (K.Dt, 8)
                : t == typeof(TimeOnly) ? (K.Time, 5) : t == typeof(Guid) ? (K.Guid, 16) : (K.Str, 0);
        }

        // The value as it goes out; the column's scale, length form and date form follow the values.
        public object Take(object v)
        {
            switch (Kind)
            {
                case K.Dec: Scale = Math.Max(Scale, ((decimal)v).Scale); return v;
                case K.Bin: Plp |= ((byte[])v).Length > 8000; return v;
                case K.Time: return ((TimeOnly)v).ToTimeSpan();
                case K.Dt: case K.Dt2:
                    var d = v is DateOnly o ? o.ToDateTime(TimeOnly.MinValue) : (DateTime)v;
                    if (d.Kind == DateTimeKind.Utc) d = d.ToLocalTime();
                    if (d.Year < 1753) Kind = K.Dt2;
                    return DateTime.SpecifyKind(d, DateTimeKind.Unspecified);
                case K.Str:
                    string s = v as string ?? Text(v);
                    Plp |= s.Length > 4000;
                    return s;
                default: return v;
            }
        }

        static string Text(object v) => v switch
        {
            System.Collections.BitArray b => string.Concat(b.Cast<bool>().Select(x => x ? '1' : '0')),
            Array a => "{" + string.Join(",", a.Cast<object>().Select(Text)) + "}",
            IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
            _ => v.ToString(),
        };
    }

    static void Result(W w, Col[] cols, List<object[]> rows)
    {
        w.Write((byte)0x81); w.Write((ushort)cols.Length);
        foreach (var c in cols)
        {
            w.Write(0u); w.Write((ushort)0x0009); // user type; nullable, updatable
            switch (c.Kind)
            {
                case K.Int: w.Write((byte)0x26); w.Write((byte)c.Len); break;
                case K.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                case K.Flt: w.Write((byte)0x6D); w.Write((byte)c.Len); break;
                // Precision is always sent as 38, and the scale is the largest seen among the
                // rows, not the column's declared precision and scale as SQL Server reports them.
                case K.Dec: w.Write((byte)0x6A); w.Write((byte)17); w.Write((byte)38); w.Write((byte)c.Scale); break;
                case K.Str: w.Write((byte)0xE7); w.Write((ushort)(c.Plp ? 0xFFFF : 8000)); w.Write(Collation); break;
                case K.Bin: w.Write((byte)0xA5); w.Write((ushort)(c.Plp ? 0xFFFF : 8000)); break;
                case K.Dt: w.Write((byte)0x6F); w.Write((byte)8); break;
                case K.Dt2: w.Write((byte)0x2A); w.Write((byte)7); break;
                case K.Time: w.Write((byte)0x29); w.Write((byte)7); break;
                case K.Guid: w.Write((byte)0x24); w.Write((byte)16); break;
            }
            w.BVar(c.Name);
        }
        foreach (var row in rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < cols.Length; i++) Cell(w, cols[i], row[i]);
        }
    }

    static void Cell(W w, Col c, object v)
    {
        if (v == null)
        {
            if (c.Kind is K.Str or K.Bin) { if (c.Plp) w.Write(ulong.MaxValue); else w.Write((ushort)0xFFFF); }
            else w.Write((byte)0);
            return;
        }
        switch (c.Kind)
        {
            case K.Int:
                w.Write((byte)c.Len);
                if (c.Len == 2) w.Write((short)v); else if (c.Len == 4) w.Write((int)v); else w.Write((long)v);
                break;
            case K.Bit: w.Write((byte)1); w.Write((bool)v ? (byte)1 : (byte)0); break;
            case K.Flt: w.Write((byte)c.Len); if (c.Len == 4) w.Write((float)v); else w.Write((double)v); break;
            case K.Dec:
                var sd = SqlDecimal.ConvertToPrecScale(new SqlDecimal((decimal)v), 38, c.Scale);
                w.Write((byte)17); w.Write((byte)(sd.IsPositive ? 1 : 0));
                foreach (int part in sd.Data) w.Write(part);
                break;
            case K.Str: Var(w, c.Plp, Encoding.Unicode.GetBytes((string)v)); break;
            case K.Bin: Var(w, c.Plp, (byte[])v); break;
            // Timestamps go out as datetime, rounded to 1/300 second, unless a value before 1753
            // switched the column to datetime2, so finer fractions of a second are lost.
            case K.Dt:
                var d = (DateTime)v;
                long t = (long)Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0);
                int days = (int)(d.Date - Base1900).TotalDays;
                if (t >= 300L * 86400) { days++; t = 0; }
                w.Write((byte)8); w.Write(days); w.Write((uint)t);
                break;
            case K.Dt2:
                var d2 = (DateTime)v;
                w.Write((byte)8); Int(w, d2.TimeOfDay.Ticks, 5); Int(w, d2.Date.Ticks / TimeSpan.TicksPerDay, 3);
                break;
            case K.Time: w.Write((byte)5); Int(w, ((TimeSpan)v).Ticks, 5); break;
            case K.Guid: w.Write((byte)16); w.Write(((Guid)v).ToByteArray()); break;
        }
    }

    static void Int(W w, long v, int bytes) { for (int i = 0; i < bytes; i++) w.Write((byte)(v >> (8 * i))); }

    static void Var(W w, bool plp, byte[] b)
    {
        if (!plp) { w.Write((ushort)b.Length); w.Write(b); return; }
        w.Write((ulong)b.Length);
        if (b.Length > 0) { w.Write(b.Length); w.Write(b); }
        w.Write(0);
    }

    // Tokens
    static void Done(W w, byte token, ushort status, ushort curCmd, long count)
    {
        w.Write(token); w.Write(status); w.Write(curCmd); w.Write(count);
    }

    static void Error(W w, int number, byte cls, string msg)
    {
        const string server = "TDS-PG";
        if (msg.Length > 4000) msg = msg[..4000];
        w.Write((byte)0xAA); w.Write((ushort)(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4));
        w.Write(number); w.Write((byte)1); w.Write(cls);
        w.Write((ushort)msg.Length); w.Write(Encoding.Unicode.GetBytes(msg));
        w.BVar(server); w.BVar(""); w.Write(1);
    }

    static void EnvChange(W w, byte type, string nv, string ov)
    {
        w.Write((byte)0xE3); w.Write((ushort)(3 + 2 * (nv.Length + ov.Length)));
        w.Write(type); w.BVar(nv); w.BVar(ov);
    }

    static void EnvChange(W w, byte type, byte[] nv, byte[] ov)
    {
        w.Write((byte)0xE3); w.Write((ushort)(3 + nv.Length + ov.Length));
        w.Write(type); w.Write((byte)nv.Length); w.Write(nv); w.Write((byte)ov.Length); w.Write(ov);
    }

    // Parameters of RPC requests: TYPE_INFO and value -> .NET value and PostgreSQL type
    static (object, NpgsqlDbType) Value(R r)
    {
        byte t = r.U8();
        switch (t)
        {
            case 0x30: return Num(r, 0x26, 1); // tinyint
            case 0x34: return Num(r, 0x26, 2);
            case 0x38: return Num(r, 0x26, 4);
            case 0x7F: return Num(r, 0x26, 8);
            case 0x32: return Num(r, 0x68, 1); // bit
            case 0x3B: return Num(r, 0x6D, 4);
            case 0x3E: return Num(r, 0x6D, 8);
            case 0x7A: return Num(r, 0x6E, 4); // smallmoney
            case 0x3C: return Num(r, 0x6E, 8);
            case 0x3A: return Num(r, 0x6F, 4); // smalldatetime
            case 0x3D: return Num(r, 0x6F, 8);
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
                int max = r.U8(), len = r.U8();
                return (len == 0 ? null : Num(r, t, len).Item1, Num(null, t, max).Item2);
            case 0x6A: case 0x6C: // decimal, numeric
                r.U8();
                byte prec = r.U8(), scale = r.U8(), n = r.U8();
                if (n == 0) return (null, NpgsqlDbType.Numeric);
                bool pos = r.U8() == 1;
                var ints = new int[4];
                for (int i = 0; i < n - 1; i++) ints[i / 4] |= r.U8() << (8 * (i % 4));
                return (new SqlDecimal(prec, scale, pos, ints).Value, NpgsqlDbType.Numeric);
            case 0x28: // date
                return r.U8() == 0 ? (null, NpgsqlDbType.Date) : (DateTime.MinValue.AddDays(r.Int(3)), NpgsqlDbType.Date);
            case 0x29: case 0x2A: case 0x2B: // time, datetime2, datetimeoffset
            {
                int sc = r.U8(), l = r.U8(), tl = sc <= 2 ? 3 : sc <= 4 ? 4 : 5;
                var type = t == 0x29 ? NpgsqlDbType.Time : t == 0x2A ? NpgsqlDbType.Timestamp : NpgsqlDbType.TimestampTz;
                if (l == 0) return (null, type);
                long ticks = r.Int(tl);
                for (int i = sc; i < 7; i++) ticks *= 10;
                if (t == 0x29) return (new TimeSpan(ticks), type);
                var d = new DateTime(r.Int(3) * TimeSpan.TicksPerDay + ticks, t == 0x2A ? DateTimeKind.Unspecified : DateTimeKind.Utc);
                if (t == 0x2B) r.U16(); // offset: the value is UTC
                return (d, type);
            }
            case 0x24: // uniqueidentifier
                r.U8();
                return r.U8() == 0 ? (null, NpgsqlDbType.Uuid) : (new Guid(r.Bytes(16)), NpgsqlDbType.Uuid);
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: // n/var/char, var/binary (PLP when max)
            {
                int m = r.U16();
                var coll = t is 0xA5 or 0xAD ? null : r.Bytes(5);
                byte[] b = m == 0xFFFF ? r.Plp() : r.Short();
                return Chars(t, coll, b);
            }
            case 0x63: case 0x23: case 0x22: // ntext, text, image
            {
                r.I32();
                var coll = t == 0x22 ? null : r.Bytes(5);
                int l = r.I32();
                return Chars((byte)(t == 0x63 ? 0xE7 : t == 0x23 ? 0xA7 : 0xA5), coll, l < 0 ? null : r.Bytes(l));
            }
            default: throw new NotSupportedException($"TDS parameter type 0x{t:X2} is not supported by the SQL Server stand-in.");
        }
    }

    // INTN/BITN/FLTN/MONEYN/DATETIMN of len bytes; with r null only the type.
    static (object, NpgsqlDbType) Num(R r, byte t, int len)
    {
        switch (t)
        {
            case 0x26:
                var it = len == 8 ? NpgsqlDbType.Bigint : len == 4 ? NpgsqlDbType.Integer : NpgsqlDbType.Smallint;
                return (r == null ? null : len == 1 ? (short)r.U8() : len == 2 ? (short)r.U16() : len == 4 ? r.I32() : (object)r.Int(8), it);
            case 0x68: return (r == null ? null : r.U8() != 0, NpgsqlDbType.Boolean);
            case 0x6D: return (r == null ? null : len == 4 ? BitConverter.ToSingle(r.Bytes(4)) : (object)BitConverter.ToDouble(r.Bytes(8)), len == 4 ? NpgsqlDbType.Real : NpgsqlDbType.Double);
            case 0x6E: return (r == null ? null : len == 4 ? r.I32() / 10000m : (((long)r.I32() << 32) | (uint)r.I32()) / 10000m, NpgsqlDbType.Numeric);
            default:
                if (r == null) return (null, NpgsqlDbType.Timestamp);
                if (len == 4) return (Base1900.AddDays(r.U16()).AddMinutes(r.U16()), NpgsqlDbType.Timestamp);
                int days = r.I32();
                return (Base1900.AddDays(days).AddTicks((long)Math.Round((uint)r.I32() * 100000.0 / 3)), NpgsqlDbType.Timestamp);
        }
    }

    static (object, NpgsqlDbType) Chars(byte t, byte[] coll, byte[] b)
    {
        if (coll == null) return (b, NpgsqlDbType.Bytea);
        if (b == null) return (null, NpgsqlDbType.Text);
        if (t is 0xE7 or 0xEF) return (Encoding.Unicode.GetString(b), NpgsqlDbType.Text);
        int lang = coll[0] | (coll[1] & 0x03) << 8; // primary language of the collation's LCID
        // Languages missing from this list fall back to code page 1252, as does any collation with
        // a sort id, unlike SQL Server, which uses each collation's own code page.
        int cp = coll[4] != 0 ? 1252 : lang switch { 0x15 or 0x05 or 0x1B or 0x0E or 0x24 or 0x1A or 0x18 => 1250, 0x19 or 0x22 or 0x23 or 0x02 => 1251, 0x08 => 1253, 0x1F => 1254, _ => 1252 };
        return (Encoding.GetEncoding(cp).GetString(b), NpgsqlDbType.Text);
    }
}

sealed class W : BinaryWriter
{
    public W() : base(new MemoryStream()) { }
    public void BVar(string s) { Write((byte)s.Length); Write(Encoding.Unicode.GetBytes(s)); }
    public byte[] Bytes => ((MemoryStream)BaseStream).ToArray();
}

sealed class R
{
    public readonly byte[] D;
    public int Pos;
    public R(byte[] d) => D = d;
    public byte U8() => D[Pos++];
    public int U16() { int v = BitConverter.ToUInt16(D, Pos); Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(D, Pos); Pos += 4; return v; }
    public long Int(int n) { long v = 0; for (int i = 0; i < n; i++) v |= (long)D[Pos++] << (8 * i); return v; }
    public byte[] Bytes(int n) { var b = D[Pos..(Pos + n)]; Pos += n; return b; }
    public string Ucs2(int chars) => Encoding.Unicode.GetString(Bytes(2 * chars));
    public byte[] Short() { int n = U16(); return n == 0xFFFF ? null : Bytes(n); }
    public byte[] Plp()
    {
        ulong total = (ulong)Int(8);
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (int n; (n = I32()) > 0;) ms.Write(Bytes(n));
        return ms.ToArray();
    }
}
