// Stand-in for Microsoft SQL Server: one client connection, speaking TDS 7.4 (MS-TDS) on one side and
// PostgreSQL through Npgsql on the other.
using System.Data;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStandIn;

sealed class TdsSession
{
    readonly NetworkStream _net;
    readonly NpgsqlConnection _pg = new(Program.PgConnStr);
    int _packetSize = 4096;
    int _tranCount;          // nesting of BEGIN TRAN: PostgreSQL's transaction is begun at 0->1 and ended at 1->0
    bool _rollbackAsked;     // a rollback inside the nesting ends the whole transaction in a rollback
    long _tranId;
    NpgsqlTransaction _tx;
    // Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404 (code page 950), case, kana and width insensitive.
    static readonly byte[] Collation = { 0x04, 0x04, 0xD0, 0x00, 0x00 };
    static readonly Encoding Big5 = Encoding.GetEncoding(950);

    public TdsSession(TcpClient client) { _net = client.GetStream(); }

    public async Task RunAsync()
    {
        await using var _ = _pg;
        await _pg.OpenAsync();
        while (true)
        {
            var (type, status, data) = await ReadMessageAsync();
            // On either connection-reset flag, this stub only rolls back an open transaction. SQL
            // Server also resets the session's other state, and with the skip-transaction flag it
            // keeps the transaction open.
            if ((status & 0x18) != 0 && _tranCount > 0) await EndTransactionAsync(false);   // connection reset by the pool
            var w = new TdsWriter();
            switch (type)
            {
                case 0x12: PreLogin(w); break;
                case 0x10: Login(w, data); break;
                case 0x01: await BatchAsync(w, data); break;
                case 0x03: await RpcAsync(w, data); break;
                case 0x0E: await TransactionAsync(w, data); break;
                // An attention is answered with a DONE marked as acknowledged, and nothing is
                // cancelled, because each request here has already run to its end. SQL Server
                // stops the request that is running.
                case 0x06: w.Done(0x0020, 0, 0); break;
                default: throw new InvalidDataException($"TDS message type {type}");
            }
            await SendAsync(w.ToArray());
        }
    }

    async Task<(byte, byte, byte[])> ReadMessageAsync()
    {
        var ms = new MemoryStream();
        var head = new byte[8];
        byte type, status;
        do
        {
            await _net.ReadExactlyAsync(head);
            type = head[0]; status = head[1];
            var body = new byte[((head[2] << 8) | head[3]) - 8];
            await _net.ReadExactlyAsync(body);
            ms.Write(body);
        } while ((status & 1) == 0);
        return (type, status, ms.ToArray());
    }

    async Task SendAsync(byte[] data)
    {
        int max = _packetSize - 8, off = 0;
        byte id = 1;
        do
        {
            int len = Math.Min(max, data.Length - off);
            var p = new byte[len + 8];
            p[0] = 0x04; p[1] = (byte)(off + len == data.Length ? 1 : 0);
            p[2] = (byte)((len + 8) >> 8); p[3] = (byte)(len + 8); p[6] = id++;
            Buffer.BlockCopy(data, off, p, 8, len);
            await _net.WriteAsync(p);
            off += len;
        } while (off < data.Length);
    }

    /// <summary>
    /// Encryption is reported as not supported, so the client never starts TLS. SQL Server can
    /// offer encryption.
    /// </summary>
    static void PreLogin(TdsWriter w)
    {
        // VERSION, ENCRYPTION = NOT_SUP, INSTOPT, MARS off
        byte[][] opts = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
        byte[] tokens = { 0, 1, 2, 4 };
        int off = tokens.Length * 5 + 1;
        for (int i = 0; i < opts.Length; i++)
        {
            w.Byte(tokens[i]); w.UShortBE(off); w.UShortBE(opts[i].Length); off += opts[i].Length;
        }
        w.Byte(0xFF);
        foreach (var o in opts) w.Bytes(o);
    }

    void Login(TdsWriter w, byte[] data)
    {
        // Only the packet size is read from the login. The user name, password and database it
        // names are ignored, so every login succeeds and the PostgreSQL database is reported. SQL
        // Server checks the credentials.
        _packetSize = BitConverter.ToInt32(data, 8);
        if (_packetSize < 512 || _packetSize > 32767) _packetSize = 4096;
        string db = _pg.Database;
        w.EnvChange(1, db, "master");
        w.Byte(0xE3); w.UShort(3 + Collation.Length); w.Byte(7); w.Byte(Collation.Length); w.Bytes(Collation); w.Byte(0);
        w.EnvChange(2, "us_english", "");
        var prog = Encoding.Unicode.GetBytes("Microsoft SQL Server");
        w.Byte(0xAD); w.UShort(1 + 4 + 1 + prog.Length + 4);
        w.Byte(1); w.Bytes(new byte[] { 0x74, 0, 0, 4 }); w.Byte(prog.Length / 2); w.Bytes(prog); w.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
        w.EnvChange(4, _packetSize.ToString(), "4096");
        w.Done(0, 0, 0);
    }

    static int SkipHeaders(byte[] data) => data.Length >= 4 ? BitConverter.ToInt32(data, 0) : 0;

    async Task BatchAsync(TdsWriter w, byte[] data)
    {
        int off = SkipHeaders(data);
        string sql = Encoding.Unicode.GetString(data, off, data.Length - off);
        await RunAsync(w, sql, new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase), false);
    }

    async Task RpcAsync(TdsWriter w, byte[] data)
    {
        var r = new TdsReader(data, SkipHeaders(data));
        int nameLen = r.UShort();
        string proc = nameLen == 0xFFFF ? "#" + r.UShort() : r.Chars(nameLen);
        r.UShort(); // option flags
        var values = new List<(string Name, object Value)>();
        while (!r.End)
        {
            string name = r.Chars(r.Byte());
            r.Byte(); // status flags
            values.Add((name, r.Value()));
        }
        // Only sp_executesql, given by name or as procedure id 10, is run. Any other procedure
        // throws and ends the connection, whereas SQL Server runs any stored procedure.
        if (proc != "#10" && !proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            throw new InvalidDataException("RPC " + proc);
        var prms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        foreach (var (n, v) in values.Skip(2)) prms[n.StartsWith('@') ? n : "@" + n] = v;
        await RunAsync(w, (string)values[0].Value, prms, true);
    }

    async Task TransactionAsync(TdsWriter w, byte[] data)
    {
        var r = new TdsReader(data, SkipHeaders(data));
        int request = r.UShort();
        if (request == 5)
        {
            if (_tranCount++ == 0)
            {
                _tx = await _pg.BeginTransactionAsync();
                _rollbackAsked = false;
                var id = BitConverter.GetBytes(++_tranId);
                w.Byte(0xE3); w.UShort(3 + 8); w.Byte(8); w.Byte(8); w.Bytes(id); w.Byte(0);
            }
        }
        else if (request == 7 || request == 8)
        {
            // A rollback at an inner level only marks the transaction, which is rolled back once
            // the count reaches 0. SQL Server rolls back the whole transaction at once and sets
            // the count to 0.
            if (request == 8) _rollbackAsked = true;
            if (_tranCount > 0 && --_tranCount == 0)
            {
                await EndTransactionAsync(!_rollbackAsked);
                var id = BitConverter.GetBytes(_tranId);
                w.Byte(0xE3); w.UShort(3 + 8); w.Byte(request == 7 ? 9 : 10); w.Byte(0); w.Byte(8); w.Bytes(id);
            }
        }
        w.Done(0, 0, 0);
    }

    async Task EndTransactionAsync(bool commit)
    {
        _tranCount = 0;
        if (_tx == null) return;
        try { if (commit) await _tx.CommitAsync(); else await _tx.RollbackAsync(); }
        finally { await _tx.DisposeAsync(); _tx = null; }
    }

    async Task RunAsync(TdsWriter w, string tsql, Dictionary<string, object> prms, bool rpc)
    {
        byte doneInProc = rpc ? (byte)0xFF : (byte)0xFD;
        List<Statement> statements;
        try { statements = TSql.Translate(tsql, prms.Keys); }
        catch (Exception ex) { Error(w, ex, rpc); return; }
        foreach (var st in statements)
        {
            try
            {
                if (_tx != null) await ExecAsync("SAVEPOINT standin");
                await using (var cmd = new NpgsqlCommand(st.Sql, _pg, _tx))
                {
                    foreach (var p in st.Parameters) cmd.Parameters.Add(PgParameter(prms[p]));
                    await using var rd = await cmd.ExecuteReaderAsync();
                    do
                    {
                        if (rd.FieldCount > 0)
                        {
                            long n = await WriteResultAsync(w, rd, st);
                            w.Done(doneInProc, 0x11, 0xC1, n);
                        }
                    } while (await rd.NextResultAsync());
                    if (rd.FieldCount == 0) w.Done(doneInProc, rd.RecordsAffected >= 0 ? 0x11 : 0x01, st.Command, Math.Max(0, rd.RecordsAffected));
                }
                if (st.DefinesTable) await Compat.SaveAsync(_pg, _tx, st);
                if (_tx != null) await ExecAsync("RELEASE SAVEPOINT standin");
            }
            catch (PostgresException ex)
            {
                if (_tx != null) await ExecAsync("ROLLBACK TO SAVEPOINT standin");
                Error(w, ex, rpc);
                // The first failing statement ends the whole batch. SQL Server goes on with the
                // next statement after statement-level errors such as a duplicate key.
                return;
            }
        }
        // The RPC return status is always 0 in this stub.
        if (rpc) { w.Byte(0x79); w.Int(0); }
        w.Done((byte)(rpc ? 0xFE : 0xFD), 0, 0, 0);
    }

    async Task ExecAsync(string sql)
    {
        await using var cmd = new NpgsqlCommand(sql, _pg, _tx);
        await cmd.ExecuteNonQueryAsync();
    }

    static void Error(TdsWriter w, Exception ex, bool rpc)
    {
        int number = ex is PostgresException pe ? pe.SqlState switch
        {
            "23505" => 2627, "42P01" => 208, "42703" => 207, "22012" => 8134, "23502" => 515, "23503" => 547, _ => 50000
        } : 50000;
        var msg = Encoding.Unicode.GetBytes(ex is PostgresException pg ? pg.MessageText : ex.Message);
        var server = Encoding.Unicode.GetBytes("standin");
        w.Byte(0xAA); w.UShort(4 + 1 + 1 + 2 + msg.Length + 1 + server.Length + 1 + 4);
        w.Int(number); w.Byte(1); w.Byte(16); w.UShort(msg.Length / 2); w.Bytes(msg);
        w.Byte(server.Length / 2); w.Bytes(server); w.Byte(0); w.Int(1);
        if (rpc) { w.Byte(0x79); w.Int(-6); }
        w.Done((byte)(rpc ? 0xFE : 0xFD), 0x02, 0, 0);
    }

    static NpgsqlParameter PgParameter(object v) => v switch
    {
        null => new NpgsqlParameter { Value = DBNull.Value, NpgsqlDbType = NpgsqlDbType.Unknown },
        string s => new NpgsqlParameter { Value = s, NpgsqlDbType = NpgsqlDbType.Unknown },
        DateTime d => new NpgsqlParameter { Value = d, NpgsqlDbType = NpgsqlDbType.Timestamp },
        byte b => new NpgsqlParameter { Value = (short)b },
        _ => new NpgsqlParameter { Value = v },
    };

    // Buffers the rows (to size the columns), then writes COLMETADATA and the ROW tokens.
    static async Task<long> WriteResultAsync(TdsWriter w, NpgsqlDataReader rd, Statement st)
    {
        int n = rd.FieldCount;
        var rows = new List<object[]>();
        while (await rd.ReadAsync())
        {
            var row = new object[n];
            for (int i = 0; i < n; i++) row[i] = rd.IsDBNull(i) ? null : ReadValue(rd, i);
            rows.Add(row);
        }
        var cols = new Column[n];
        for (int i = 0; i < n; i++)
        {
            var t = rd.GetFieldType(i);
            if (t == typeof(decimal) || t == typeof(double) || t == typeof(float) || t == typeof(long) || t == typeof(int) ||
                t == typeof(short) || t == typeof(bool) || t == typeof(DateTime) || t == typeof(byte[]) || t == typeof(Guid)) { }
            else t = typeof(string);
            // Column types here come from the values read, not from the table's definition. A
            // decimal goes out as decimal(38, s), with s the largest scale among the rows (at most
            // 20). A text or binary column becomes max only when some value is longer than 4000.
            // Types outside the list are sent as nvarchar text.
            int scale = 0, len = 1;
            foreach (var row in rows)
            {
                if (row[i] is decimal d) scale = Math.Max(scale, Math.Min(20, (int)((decimal.GetBits(d)[3] >> 16) & 0xFF)));
                if (row[i] is string s) len = Math.Max(len, s.Length);
                if (row[i] is byte[] b) len = Math.Max(len, b.Length);
                if (t == typeof(string) && row[i] != null && row[i] is not string) row[i] = Convert.ToString(row[i], System.Globalization.CultureInfo.InvariantCulture);
            }
            cols[i] = new Column(st.ColumnName(rd.GetName(i)), t, scale, len);
        }
        w.Byte(0x81); w.UShort(n);
        foreach (var c in cols) c.WriteMeta(w);
        foreach (var row in rows)
        {
            w.Byte(0xD1);
            for (int i = 0; i < n; i++) cols[i].WriteValue(w, row[i]);
        }
        return rows.Count;
    }

    static object ReadValue(NpgsqlDataReader rd, int i)
    {
        var t = rd.GetFieldType(i);
        if (t == typeof(DateOnly)) return rd.GetDateTime(i);
        if (t == typeof(decimal))
        {
            try { return rd.GetDecimal(i); }
            catch (OverflowException) { return (decimal)rd.GetDouble(i); }
        }
        return rd.GetValue(i);
    }

    sealed record Column(string Name, Type Type, int Scale, int Length)
    {
        bool Max => Length > 4000;

        public void WriteMeta(TdsWriter w)
        {
            w.Int(0); w.UShort(0x0001);
            if (Type == typeof(int) || Type == typeof(short) || Type == typeof(long)) { w.Byte(0x26); w.Byte(Size); }
            else if (Type == typeof(bool)) { w.Byte(0x68); w.Byte(1); }
            else if (Type == typeof(double) || Type == typeof(float)) { w.Byte(0x6D); w.Byte(8); }
            else if (Type == typeof(decimal)) { w.Byte(0x6A); w.Byte(17); w.Byte(38); w.Byte(Scale); }
            else if (Type == typeof(DateTime)) { w.Byte(0x6F); w.Byte(8); }
            else if (Type == typeof(Guid)) { w.Byte(0x24); w.Byte(16); }
            else if (Type == typeof(byte[])) { w.Byte(0xA5); w.UShort(Max ? 0xFFFF : 8000); }
            else { w.Byte(0xE7); w.UShort(Max ? 0xFFFF : 8000); w.Bytes(Collation); }
            w.BVarChar(Name);
        }

        int Size => Type == typeof(short) ? 2 : Type == typeof(long) ? 8 : 4;

        public void WriteValue(TdsWriter w, object v)
        {
            if (Type == typeof(string) || Type == typeof(byte[]))
            {
                byte[] b = v == null ? null : v as byte[] ?? Encoding.Unicode.GetBytes((string)v);
                if (Max)
                {
                    if (b == null) { w.Long(-1); return; }
                    w.Long(b.Length);
                    if (b.Length > 0) { w.Int(b.Length); w.Bytes(b); }
                    w.Int(0);
                }
                else if (b == null) w.UShort(0xFFFF);
                else { w.UShort(b.Length); w.Bytes(b); }
                return;
            }
            if (v == null) { w.Byte(0); return; }
            switch (v)
            {
                case short s: w.Byte(Size); WriteInt(w, s); break;
                case int i: w.Byte(Size); WriteInt(w, i); break;
                case long l: w.Byte(Size); WriteInt(w, l); break;
                case bool b: w.Byte(1); w.Byte(b ? 1 : 0); break;
                case double d: w.Byte(8); w.Bytes(BitConverter.GetBytes(d)); break;
                case float f: w.Byte(8); w.Bytes(BitConverter.GetBytes((double)f)); break;
                case decimal m: w.Byte(17); WriteDecimal(w, m, Scale); break;
                case DateTime dt: w.Byte(8); WriteDateTime(w, dt); break;
                case Guid g: w.Byte(16); w.Bytes(g.ToByteArray()); break;
            }
        }

        void WriteInt(TdsWriter w, long v)
        {
            if (Size == 2) w.UShort((ushort)(short)v); else if (Size == 4) w.Int((int)v); else w.Long(v);
        }
    }

    static void WriteDecimal(TdsWriter w, decimal m, int scale)
    {
        int[] bits = decimal.GetBits(m);
        int s = (bits[3] >> 16) & 0xFF;
        var mant = new BigInteger((uint)bits[0]) | (new BigInteger((uint)bits[1]) << 32) | (new BigInteger((uint)bits[2]) << 64);
        if (s < scale) mant *= BigInteger.Pow(10, scale - s);
        else if (s > scale) mant = BigInteger.Divide(mant + BigInteger.Pow(10, s - scale) / 2, BigInteger.Pow(10, s - scale));
        w.Byte(m < 0 ? 0 : 1);
        var bytes = new byte[16];
        var mb = mant.ToByteArray();
        Buffer.BlockCopy(mb, 0, bytes, 0, Math.Min(16, mb.Length));
        w.Bytes(bytes);
    }

    /// <summary>
    /// Every date and time value, date columns included, is sent as datetime. Its time is rounded
    /// to 1/300 second, and a rounding that reaches midnight moves to 0:00 of the next day. SQL
    /// Server keeps the date and datetime2 types.
    /// </summary>
    static void WriteDateTime(TdsWriter w, DateTime dt)
    {
        var basis = new DateTime(1900, 1, 1);
        int days = (int)Math.Floor((dt.Date - basis).TotalDays);
        long ticks = (long)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
        if (ticks >= 300L * 86400) { days++; ticks = 0; }
        w.Int(days); w.Int((int)ticks);
    }

    // Reads the typed values of RPC parameters (TYPE_INFO followed by the value).
    sealed class TdsReader(byte[] d, int p)
    {
        public bool End => p >= d.Length;
        public int Byte() => d[p++];
        public int UShort() { int v = BitConverter.ToUInt16(d, p); p += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(d, p); p += 4; return v; }
        public byte[] Take(int n) { var b = d[p..(p + n)]; p += n; return b; }
        public string Chars(int n) => Encoding.Unicode.GetString(Take(n * 2));

        public object Value()
        {
            int type = Byte();
            switch (type)
            {
                case 0x1F: return null;
                case 0x30: return (short)Byte();
                case 0x32: return Byte() != 0;
                case 0x34: return (short)UShort();
                case 0x38: return Int();
                case 0x7F: return BitConverter.ToInt64(Take(8));
                case 0x3E: return BitConverter.ToDouble(Take(8));
                case 0x3B: return (double)BitConverter.ToSingle(Take(4));
                case 0x3C: return Money(Take(8));
                case 0x7A: return Int() / 10000m;
                case 0x3D: return DateTimeOf(Take(8));
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    var b = Take(n);
                    return type switch
                    {
                        0x26 => n == 1 ? (short)b[0] : n == 2 ? BitConverter.ToInt16(b) : n == 4 ? BitConverter.ToInt32(b) : BitConverter.ToInt64(b),
                        0x68 => b[0] != 0,
                        0x6D => n == 4 ? (double)BitConverter.ToSingle(b) : BitConverter.ToDouble(b),
                        0x6E => n == 4 ? BitConverter.ToInt32(b) / 10000m : Money(b),
                        0x6F => n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2)) : DateTimeOf(b),
                        _ => new Guid(b),
                    };
                }
                case 0x6A: case 0x6C:
                {
                    Byte(); Byte(); int scale = Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    var b = Take(n);
                    var mag = new BigInteger(b.AsSpan(1), isUnsigned: true);
                    decimal v = (decimal)mag;
                    for (int i = 0; i < scale; i++) v /= 10;
                    return b[0] == 0 ? -v : v;
                }
                case 0x28:
                {
                    int n = Byte();
                    return n == 0 ? null : Date(Take(3));
                }
                case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    var b = Take(n);
                    int tlen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long t = 0;
                    for (int i = tlen - 1; i >= 0; i--) t = (t << 8) | b[i];
                    var time = TimeSpan.FromTicks(t * (long)Math.Pow(10, 7 - scale));
                    if (type == 0x29) return time.ToString();
                    return Date(b[tlen..(tlen + 3)]) + time;
                }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    int max = UShort();
                    bool text = type != 0xA5 && type != 0xAD;
                    if (text) Take(5);
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int n = UShort(); b = n == 0xFFFF ? null : Take(n); }
                    if (b == null) return null;
                    if (!text) return b;
                    return type is 0xE7 or 0xEF ? Encoding.Unicode.GetString(b) : Big5.GetString(b);
                }
                case 0x23: case 0x63:
                {
                    Int(); Take(5);
                    int n = Int();
                    if (n == -1) return null;
                    var b = Take(n);
                    return type == 0x63 ? Encoding.Unicode.GetString(b) : Big5.GetString(b);
                }
                default: throw new InvalidDataException($"parameter type 0x{type:X2}");
            }
        }

        byte[] Plp()
        {
            long total = BitConverter.ToInt64(Take(8));
            if (total == -1) return null;
            var ms = new MemoryStream();
            for (int n = Int(); n != 0; n = Int()) ms.Write(Take(n));
            return ms.ToArray();
        }

        static decimal Money(byte[] b) => ((long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
        static DateTime DateTimeOf(byte[] b) => new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
        static DateTime Date(byte[] b) => DateTime.MinValue.AddDays(b[0] | b[1] << 8 | b[2] << 16);
    }
}

sealed class TdsWriter
{
    readonly MemoryStream _ms = new();
    public byte[] ToArray() => _ms.ToArray();
    public void Byte(int b) => _ms.WriteByte((byte)b);
    public void Bytes(byte[] b) => _ms.Write(b);
    public void UShort(int v) { Byte(v); Byte(v >> 8); }
    public void UShortBE(int v) { Byte(v >> 8); Byte(v); }
    public void Int(int v) => Bytes(BitConverter.GetBytes(v));
    public void Long(long v) => Bytes(BitConverter.GetBytes(v));
    public void BVarChar(string s) { Byte(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    public void EnvChange(int type, string newValue, string oldValue)
    {
        Byte(0xE3); UShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2);
        Byte(type); BVarChar(newValue); BVarChar(oldValue);
    }

    public void Done(int status, int curCmd, long rows) => Done(0xFD, status, curCmd, rows);

    public void Done(byte token, int status, int curCmd, long rows)
    {
        Byte(token); UShort(status); UShort(curCmd); Long(rows);
    }
}
