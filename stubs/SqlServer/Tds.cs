// Stand-in for Microsoft SQL Server: the TDS 7.x wire protocol (PRELOGIN, LOGIN7, SQL batch, RPC,
// transaction-manager requests, bulk load, attention) as System.Data.SqlClient (Mono and .NET) speaks it.
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>A typed value as it travels in TDS (parameters, output parameters, result columns).</summary>
public sealed class TdsType
{
    public byte Code;          // TDS type byte
    public int Len;            // length byte/ushort of the TYPE_INFO (0xFFFF = MAX/PLP)
    public byte Prec, Scale;
    public string SqlName = "nvarchar";
    public bool Identity;      // result column is an IDENTITY column (COLMETADATA flag)
    public bool Computed;      // result column is a computed column: read-only (COLMETADATA flags)
    public TdsType Copy() => (TdsType)MemberwiseClone();

    public static TdsType NVarChar(bool max) => new() { Code = 0xE7, Len = max ? 0xFFFF : 8000, SqlName = "nvarchar" };
    public static TdsType VarBinary(bool max) => new() { Code = 0xA5, Len = max ? 0xFFFF : 8000, SqlName = "varbinary" };
    public static TdsType IntN(int len, string name) => new() { Code = 0x26, Len = len, SqlName = name };
    /// <summary>geography: a CLR type (UDT) whose values are SQL Server's serialization, sent as a PLP stream.</summary>
    public static TdsType Geography() => new() { Code = 0xF0, Len = 0xFFFF, SqlName = "geography" };
    /// <summary>hierarchyid: a CLR type (UDT) whose values are SQL Server's binary form, sent as a PLP stream.</summary>
    public static TdsType Hierarchy() => new() { Code = 0xF0, Len = 0xFFFF, SqlName = "hierarchyid" };

    /// <summary>Result column type from a T-SQL type name as declared (nvarchar(50), decimal(18,2), ...).</summary>
    public static TdsType FromSqlName(string decl)
    {
        var d = (decl ?? "").Trim().ToLowerInvariant();
        var baseName = d.Split('(')[0].Trim();
        int p1 = 18, p2 = 0;
        if (d.Contains('('))
        {
            var inner = d[(d.IndexOf('(') + 1)..].TrimEnd(')').Split(',');
            int.TryParse(inner[0].Trim(), out p1);
            if (inner.Length > 1) int.TryParse(inner[1].Trim(), out p2);
            if (inner[0].Trim() is "max" or "-1") p1 = -1;
        }
        switch (baseName)
        {
            case "int": case "integer": return IntN(4, "int");
            case "bigint": return IntN(8, "bigint");
            case "smallint": return IntN(2, "smallint");
            case "tinyint": return IntN(1, "tinyint");
            case "bit": case "boolean": return new() { Code = 0x68, Len = 1, SqlName = "bit" };
            case "float": case "double": return new() { Code = 0x6D, Len = 8, SqlName = "float" };
            case "real": return new() { Code = 0x6D, Len = 4, SqlName = "real" };
            case "decimal": case "numeric":
                if (p1 <= 0 || p1 > 38) p1 = 18;
                return new() { Code = 0x6A, Len = 17, Prec = (byte)p1, Scale = (byte)Math.Min(p2, p1), SqlName = "decimal" };
            // Money and smallmoney result columns are described as decimal(19,4) and decimal(10,4)
            // in this stub, unlike SQL Server, which sends them with the money type, so clients
            // see a decimal column.
            case "money": return new() { Code = 0x6A, Len = 17, Prec = 19, Scale = 4, SqlName = "decimal" };
            case "smallmoney": return new() { Code = 0x6A, Len = 17, Prec = 10, Scale = 4, SqlName = "decimal" };
            // In this stub, smalldatetime, datetime2 and datetimeoffset columns all become an
            // 8-byte datetime. SQL Server keeps each one's own TDS type, so here extra fractional
            // precision and any offset are lost.
            case "datetime": case "smalldatetime": case "datetime2": case "datetimeoffset":
                return new() { Code = 0x6F, Len = 8, SqlName = "datetime" };
            case "date": return new() { Code = 0x28, Len = 3, SqlName = "date" };
            case "time": return new() { Code = 0x29, Len = 5, Scale = 7, SqlName = "time" };
            case "uniqueidentifier": return new() { Code = 0x24, Len = 16, SqlName = "uniqueidentifier" };
            // Geometry, timestamp and rowversion columns come back as plain varbinary here. SQL
            // Server sends geometry as a CLR UDT and rowversion as a fixed binary(8).
            case "varbinary": case "binary": case "image": case "blob": case "timestamp": case "rowversion": case "geometry":
                return VarBinary(p1 == -1 || baseName == "image" || baseName == "blob");
            case "geography": return Geography();
            case "hierarchyid": return Hierarchy();
            default: return NVarChar(p1 == -1 || p1 > 4000 || baseName is "ntext" or "text" or "xml" or "");
        }
    }
}

/// <summary>One client connection: reads TDS messages, answers them through the T-SQL session.</summary>
public sealed class TdsConnection
{
    readonly NetworkStream _s;
    readonly TcpClient _client;
    readonly Server _server;
    int _packetSize = 4096;
    byte _packetId;
    Session _session;
    /// <summary>
    /// This stub reports one fixed collation for the session and writes the same bytes into every
    /// character column's TYPE_INFO. SQL Server reports the database's collation and each column's
    /// own.
    /// </summary>
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General CI_AS

    public TdsConnection(TcpClient c, Server server) { _client = c; _s = c.GetStream(); _server = server; c.NoDelay = true; }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, data) = ReadMessage();
                if (data == null) break;
                try { Dispatch(type, data); }
                catch (Exception ex) when (ex is not IOException)
                {
                    Console.Error.WriteLine("request error: " + ex);
                    // Any exception in a request is reported as error 50000, class 16, carrying
                    // the exception text, and the connection stays open. SQL Server instead sends
                    // the specific error number and state of the failure.
                    var e = new TokenWriter(); e.Error(50000, 16, "SQL Server stand-in: " + ex.Message, _server.Name); e.Done(0xFD, 2, 0, 0); Send(e);
                }
            }
        }
        catch (IOException) { }
        catch (ObjectDisposedException) { }
        catch (Exception ex) { Console.Error.WriteLine("connection error: " + ex); }
        finally { _session?.Dispose(); _s.Dispose(); }
    }

    void Dispatch(byte type, byte[] data)
    {
        switch (type)
        {
            case 18: HandlePrelogin(data); break;
            case 16: HandleLogin(data); break;
            case 1: HandleBatch(data); break;
            case 3: HandleRpc(data); break;
            case 14: HandleTransMgr(data); break;
            case 7: // bulk load data (SqlBulkCopy, after its INSERT BULK batch)
                { var b = new TokenWriter(); _session.BulkLoad(data, b); b.FinishResponse(); Send(b); break; }
            case 6: // attention: the work is already answered, acknowledge
                // This stub does not cancel anything on attention, because each request is fully
                // answered before the next message is read. SQL Server stops the running batch and
                // then sends the acknowledgement.
                var w = new TokenWriter(); w.Done(0xFD, 0x20, 0, 0); Send(w); break;
            default:
                var e = new TokenWriter(); e.Error(50000, 16, "Unsupported TDS message type " + type, _server.Name); e.Done(0xFD, 2, 0, 0); Send(e); break;
        }
    }

    // MARS: the SMP (session multiplexing) layer carries one TDS stream per session id
    sealed class Mux { public MemoryStream Buf = new(); public byte Type; public uint Received, SendSeq; }
    bool _mars, _marsRequested;
    readonly Dictionary<int, Mux> _muxes = new();
    int _curSid = -1;

    (byte, byte[]) ReadMessage()
    {
        if (_mars) return ReadMarsMessage();
        var ms = new MemoryStream();
        byte type = 0;
        var hdr = new byte[8];
        while (true)
        {
            if (!ReadExact(hdr, 8)) return (0, null);
            type = hdr[0];
            int len = (hdr[2] << 8) | hdr[3];
            var body = new byte[len - 8];
            if (!ReadExact(body, body.Length)) return (0, null);
            ms.Write(body);
            if ((hdr[1] & 0x08) != 0 || (hdr[1] & 0x10) != 0) _session?.ResetConnection();
            if ((hdr[1] & 0x01) != 0) break;
        }
        return (type, ms.ToArray());
    }

    (byte, byte[]) ReadMarsMessage()
    {
        var h = new byte[16];
        while (true)
        {
            if (!ReadExact(h, 16)) return (0, null);
            if (h[0] != 0x53) throw new IOException("bad SMP header");
            byte flags = h[1];
            int sid = BitConverter.ToUInt16(h, 2);
            int len = (int)BitConverter.ToUInt32(h, 4) - 16;
            var payload = new byte[Math.Max(0, len)];
            if (len > 0 && !ReadExact(payload, len)) return (0, null);
            switch (flags)
            {
                case 0x01: _muxes[sid] = new Mux(); break;                 // SYN
                case 0x04: _muxes.Remove(sid); break;                       // FIN
                case 0x02: break;                                           // ACK
                case 0x08:                                                  // DATA: one TDS packet
                    {
                        if (!_muxes.TryGetValue(sid, out var m)) _muxes[sid] = m = new Mux();
                        m.Received++;
                        SendSmp(0x02, sid, m, null);
                        m.Type = payload[0];
                        m.Buf.Write(payload, 8, payload.Length - 8);
                        if ((payload[1] & 0x18) != 0) _session?.ResetConnection();
                        if ((payload[1] & 0x01) != 0)
                        {
                            var data = m.Buf.ToArray(); m.Buf = new MemoryStream();
                            _curSid = sid;
                            return (m.Type, data);
                        }
                        break;
                    }
            }
        }
    }

    void SendSmp(byte flags, int sid, Mux m, byte[] data)
    {
        var h = new byte[16 + (data?.Length ?? 0)];
        h[0] = 0x53; h[1] = flags;
        BitConverter.GetBytes((ushort)sid).CopyTo(h, 2);
        BitConverter.GetBytes((uint)h.Length).CopyTo(h, 4);
        BitConverter.GetBytes(flags == 0x08 ? m.SendSeq++ : (m.SendSeq == 0 ? 0 : m.SendSeq - 1)).CopyTo(h, 8);
        BitConverter.GetBytes(m.Received + 4).CopyTo(h, 12);
        if (data != null) Buffer.BlockCopy(data, 0, h, 16, data.Length);
        _s.Write(h);
    }

    bool ReadExact(byte[] buf, int n)
    {
        int o = 0;
        while (o < n) { int r = _s.Read(buf, o, n - o); if (r <= 0) return false; o += r; }
        return true;
    }

    void Send(TokenWriter w, byte type = 4)
    {
        var data = w.ToArray();
        int max = _packetSize - 8, o = 0;
        do
        {
            int n = Math.Min(max, data.Length - o);
            bool last = o + n >= data.Length;
            var pkt = new byte[n + 8];
            pkt[0] = type; pkt[1] = (byte)(last ? 1 : 0);
            pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
            pkt[6] = ++_packetId;
            Buffer.BlockCopy(data, o, pkt, 8, n);
            if (_mars && _muxes.TryGetValue(_curSid, out var m)) SendSmp(0x08, _curSid, m, pkt);
            else _s.Write(pkt);
            o += n;
        } while (o < data.Length);
        _s.Flush();
    }

    void HandlePrelogin(byte[] d)
    {
        // the client's MARS wish (option 4)
        for (int i = 0; i + 4 < d.Length && d[i] != 0xFF; i += 5)
            if (d[i] == 4) { int off0 = d[i + 1] << 8 | d[i + 2]; _marsRequested = off0 < d.Length && d[off0] == 1 && _server.Mars; }
        // answer: VERSION, ENCRYPTION = NOT_SUP, INSTOPT = 0, THREADID, MARS (granted when asked for)
        var opts = new List<(byte, byte[])>
        {
            (0, new byte[] { 16, 0, 0x10, 0x00, 0, 0 }),
            (1, new byte[] { 2 }),
            (2, new byte[] { 0 }),
            (3, new byte[0]),
            (4, new byte[] { (byte)(_marsRequested ? 1 : 0) }),
        };
        // The answer ignores the encryption option the client sent and never offers TLS, so the
        // login travels unencrypted, unlike SQL Server, which can encrypt at least the login
        // packet.
        var w = new TokenWriter();
        int off = opts.Count * 5 + 1;
        foreach (var (t, v) in opts) { w.B(t); w.U16BE(off); w.U16BE(v.Length); off += v.Length; }
        w.B(0xFF);
        foreach (var (_, v) in opts) w.Bytes(v);
        Send(w);
    }

    static string LoginStr(byte[] d, int at)
    {
        int off = BitConverter.ToUInt16(d, at), len = BitConverter.ToUInt16(d, at + 2);
        return len == 0 ? "" : Encoding.Unicode.GetString(d, off, len * 2);
    }

    void HandleLogin(byte[] d)
    {
        int size = BitConverter.ToInt32(d, 8);
        // The password and any SSPI data in LOGIN7 are never read, so a login fails only when the
        // Session constructor throws. SQL Server authenticates the login before it sends LOGINACK.
        string host = LoginStr(d, 36), user = LoginStr(d, 40), app = LoginStr(d, 48), lang = LoginStr(d, 64), db = LoginStr(d, 68);
        if (string.IsNullOrEmpty(db)) db = _server.DefaultDatabase;
        var w = new TokenWriter();
        try
        {
            _session = new Session(_server, db, user, app, lang, host) { Kill = () => _client.Close() };
        }
        catch (Exception ex)
        {
            if (ex is TsqlException { Number: 924 } t) w.Error(t.Number, t.Class, t.Message, _server.Name);
            else w.Error(4060, 11, $"Cannot open database \"{db}\" requested by the login. The login failed.", _server.Name);
            w.Error(18456, 14, $"Login failed for user '{user}'.", _server.Name);
            w.Done(0xFD, 2, 0, 0); Send(w); return;
        }
        // A requested packet size outside 512 to 32767 is silently kept at 4096. The ENVCHANGE
        // then reports that size as both the new and the old value.
        if (size >= 512 && size <= 32767) _packetSize = size;
        w.EnvChangeStr(1, _session.Database, "master");
        w.Info(5701, 0, $"Changed database context to '{_session.Database}'.", _server.Name);
        w.EnvChangeStr(2, string.IsNullOrEmpty(lang) ? "us_english" : lang, "");
        w.EnvChangeCollation(Collation);
        w.EnvChangeStr(4, _packetSize.ToString(), _packetSize.ToString());
        // LOGINACK
        var progName = "Microsoft SQL Server";
        var body = new TokenWriter();
        body.B(1); body.Bytes(new byte[] { 0x74, 0, 0, 4 }); body.BVarChar(progName); body.Bytes(new byte[] { 16, 0, 0x10, 0x00 });
        var bb = body.ToArray();
        w.B(0xAD); w.U16((ushort)bb.Length); w.Bytes(bb);
        w.Done(0xFD, 0, 0, 0);
        Send(w);
        _mars = _marsRequested; // SMP framing starts after the login (client: CompleteLogin -> EnableMars)
    }

    static int SkipAllHeaders(byte[] d)
    {
        if (d.Length < 4) return 0;
        int total = BitConverter.ToInt32(d, 0);
        return total >= 4 && total <= d.Length ? total : 0;
    }

    void HandleBatch(byte[] d)
    {
        int o = SkipAllHeaders(d);
        var sql = Encoding.Unicode.GetString(d, o, d.Length - o);
        var w = new TokenWriter();
        _session.ExecuteBatch(sql, w, null, false);
        w.FinishResponse();
        Send(w);
    }

    void HandleRpc(byte[] d)
    {
        var r = new TdsReader(d, SkipAllHeaders(d));
        var w = new TokenWriter();
        while (r.Pos < d.Length)
        {
            string proc;
            int nameLen = r.U16();
            if (nameLen == 0xFFFF)
            {
                int id = r.U16();
                proc = id switch { 10 => "sp_executesql", 11 => "sp_prepare", 12 => "sp_execute", 13 => "sp_prepexec", 14 => "sp_prepexecrpc", 15 => "sp_unprepare", _ => "sp_proc" + id };
            }
            else proc = r.Str(nameLen);
            r.U16(); // option flags
            var pars = new List<RpcParam>();
            while (r.Pos < d.Length && d[r.Pos] != 0xFF && d[r.Pos] != 0x80 && d[r.Pos] != 0xFE)
                pars.Add(r.Param());
            _session.ExecuteRpc(proc, pars, w);
            if (r.Pos < d.Length) r.Pos++; // batch separator
        }
        w.FinishResponse();
        Send(w);
    }

    void HandleTransMgr(byte[] d)
    {
        int o = SkipAllHeaders(d);
        int req = BitConverter.ToUInt16(d, o);
        var w = new TokenWriter();
        try
        {
            switch (req)
            {
                // A begin request here ignores the isolation level and transaction name that
                // follow the request type. SQL Server applies both.
                case 5: _session.BeginTran(w); break;
                case 7:
                    _session.CommitTran(w);
                    if (d.Length > o + 3 && (d[o + 2 + 1 + d[o + 2] * 2] & 1) != 0) _session.BeginTran(w);
                    break;
                // Because save points are not kept, a rollback that names a save point still rolls
                // back the whole transaction. SQL Server returns only to that save point.
                case 8:
                    _session.RollbackTran(w);
                    if (d.Length > o + 3 && (d[o + 2 + 1 + d[o + 2] * 2] & 1) != 0) _session.BeginTran(w);
                    break;
                case 9: break; // save point: kept as no-op
                // Any other transaction-manager request, such as promoting the transaction, gets a
                // bare DONE and no action. SQL Server carries such requests out or rejects them.
                default: break;
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (Exception ex)
        {
            w.Error(50000, 16, ex.Message, _server.Name); w.Done(0xFD, 2, 0, 0);
        }
        Send(w);
    }
}

/// <summary>The rows of a table-valued parameter, by column position.</summary>
public sealed class TvpValue
{
    public string TypeName;
    public List<(TdsType type, bool skip)> Columns = new();
    public List<object[]> Rows = new();
    public override string ToString() => $"{TypeName}({Rows.Count} rows)";
}

public sealed class RpcParam
{
    public string Name = "";
    public byte Status;
    public TdsType Type;
    public object Value; // DBNull.Value for NULL
    public bool IsOutput => (Status & 1) != 0;
}

/// <summary>Reads the TYPE_INFO and values that the client sends in RPC parameters.</summary>
public sealed class TdsReader
{
    readonly byte[] _d;
    public int Pos;
    public TdsReader(byte[] d, int pos) { _d = d; Pos = pos; }
    public byte B() => _d[Pos++];
    public int U16() { int v = BitConverter.ToUInt16(_d, Pos); Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(_d, Pos); Pos += 4; return v; }
    public byte[] Bytes(int n) { var b = new byte[n]; Buffer.BlockCopy(_d, Pos, b, 0, n); Pos += n; return b; }
    public string Str(int chars) { var s = Encoding.Unicode.GetString(_d, Pos, chars * 2); Pos += chars * 2; return s; }

    public RpcParam Param()
    {
        var p = new RpcParam { Name = Str(B()) };
        p.Status = B();
        if (_d[Pos] == 0xF3) { Pos++; p.Type = TdsType.NVarChar(false); p.Value = Tvp(); return p; }
        var t = TypeInfo();
        p.Type = t;
        p.Value = Value(t);
        if (t.SqlName == "xml" && p.Value is string x) p.Value = x.TrimStart('\uFEFF');
        return p;
    }

    /// <summary>A table-valued parameter (TVP_TYPE_INFO after 0xF3): type name, column metadata, rows.</summary>
    TvpValue Tvp()
    {
        var v = new TvpValue();
        Str(B()); Str(B()); v.TypeName = Str(B()); // database, schema, type name
        int n = U16();
        if (n != 0xFFFF)
            for (int i = 0; i < n; i++)
            {
                I32(); int flags = U16(); // user type, flags
                var t = TypeInfo();
                Str(B());
                v.Columns.Add((t, (flags & 0x200) != 0)); // fDefault: the column's values are not sent
            }
        while (_d[Pos] != 0x00)
        {
            byte tok = B(); int c = U16();
            Pos += tok == 0x10 ? c * 3 : c * 2; // TVP_ORDER_UNIQUE / TVP_COLUMN_ORDERING
        }
        Pos++; // TVP_END_TOKEN
        while (B() == 0x01) // TVP_ROW_TOKEN
        {
            var row = new object[v.Columns.Count];
            for (int i = 0; i < row.Length; i++)
                row[i] = v.Columns[i].skip ? DBNull.Value : Value(new TdsType { Code = v.Columns[i].type.Code, Len = v.Columns[i].type.Len, Prec = v.Columns[i].type.Prec, Scale = v.Columns[i].type.Scale });
            v.Rows.Add(row);
        }
        return v;
    }

    /// <summary>A TYPE_INFO (RPC parameters, the COLMETADATA of a bulk load).</summary>
    public TdsType TypeInfo()
    {
        var t = new TdsType { Code = B() };
        switch (t.Code)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                t.Len = B(); break;
            case 0x6A: case 0x6C: t.Len = B(); t.Prec = B(); t.Scale = B(); break;
            case 0x28: t.Len = 3; break;
            case 0x29: case 0x2A: case 0x2B: t.Scale = B(); break;
            case 0xE7: case 0xA7: case 0xEF: case 0xAF: t.Len = U16(); Pos += 5; break;
            case 0xA5: case 0xAD: t.Len = U16(); break;
            case 0xF0: // UDT (hierarchyid, geography): database, schema and type name; the value comes as a PLP stream
                Str(B()); Str(B()); t.SqlName = Str(B()).ToLowerInvariant(); t.Len = 0xFFFF; break;
            case 0xF1: // xml: taken as nvarchar(max) (UTF-16 in PLP chunks); a schema collection is not checked
                if (B() != 0) { Str(B()); Str(B()); Str(U16()); }
                t.Code = 0xE7; t.Len = 0xFFFF; t.SqlName = "xml"; break;
            case 0x63: case 0x23: case 0x22: t.Len = I32(); if (t.Code != 0x22) Pos += 5; break;
            case 0x30: t.Len = 1; break; case 0x32: t.Len = 1; break; case 0x34: t.Len = 2; break;
            case 0x38: t.Len = 4; break; case 0x7F: t.Len = 8; break; case 0x3E: t.Len = 8; break;
            case 0x3B: t.Len = 4; break; case 0x3D: t.Len = 8; break; case 0x3A: t.Len = 4; break;
            case 0x3C: t.Len = 8; break; case 0x7A: t.Len = 4; break;
            default: throw new NotSupportedException("parameter type 0x" + t.Code.ToString("X2"));
        }
        return t;
    }

    public object Value(TdsType t)
    {
        switch (t.Code)
        {
            case 0x30: t.Code = 0x26; return (long)B();
            case 0x32: t.Code = 0x68; return B() != 0;
            case 0x34: t.Code = 0x26; return (long)BitConverter.ToInt16(Bytes(2));
            case 0x38: t.Code = 0x26; return (long)I32();
            case 0x7F: t.Code = 0x26; return BitConverter.ToInt64(Bytes(8));
            case 0x3E: t.Code = 0x6D; return BitConverter.ToDouble(Bytes(8));
            case 0x3B: t.Code = 0x6D; return (double)BitConverter.ToSingle(Bytes(4));
            case 0x3D: case 0x3A: case 0x3C: case 0x7A:
                { var fixedLen = t.Len; var b = Bytes(fixedLen); return Fixed(t.Code == 0x3D || t.Code == 0x3A ? (byte)0x6F : (byte)0x6E, b); }
        }
        switch (t.Code)
        {
            case 0xE7: case 0xA7: case 0xEF: case 0xAF: case 0xA5: case 0xAD: case 0xF0:
                {
                    byte[] raw;
                    if (t.Len == 0xFFFF)
                    {
                        ulong total = BitConverter.ToUInt64(_d, Pos); Pos += 8;
                        if (total == ulong.MaxValue) return DBNull.Value;
                        var ms = new MemoryStream();
                        while (true) { int n = I32(); if (n == 0) break; ms.Write(_d, Pos, n); Pos += n; }
                        raw = ms.ToArray();
                    }
                    else
                    {
                        int n = U16(); if (n == 0xFFFF) return DBNull.Value;
                        raw = Bytes(n);
                    }
                    if (t.Code == 0xE7 || t.Code == 0xEF) return Encoding.Unicode.GetString(raw);
                    // Varchar and text values are decoded as Latin-1 whatever collation the
                    // TYPE_INFO carried. SQL Server uses the code page of the value's collation.
                    if (t.Code == 0xA7 || t.Code == 0xAF) return Encoding.Latin1.GetString(raw);
                    return raw;
                }
            case 0x63: case 0x23: case 0x22:
                {
                    int n = I32(); if (n == -1) return DBNull.Value;
                    var raw = Bytes(n);
                    return t.Code == 0x63 ? Encoding.Unicode.GetString(raw) : t.Code == 0x23 ? Encoding.Latin1.GetString(raw) : raw;
                }
            case 0x28:
                { int n = B(); if (n == 0) return DBNull.Value; var b = Bytes(3); return new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16); }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int n = B(); if (n == 0) return DBNull.Value;
                    var b = Bytes(n);
                    int tl = t.Scale <= 2 ? 3 : t.Scale <= 4 ? 4 : 5;
                    ulong ticks = 0; for (int i = tl - 1; i >= 0; i--) ticks = ticks << 8 | b[i];
                    for (int i = t.Scale; i < 7; i++) ticks *= 10;
                    if (t.Code == 0x29) return new TimeSpan((long)ticks);
                    int days = b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16;
                    var dt = new DateTime(1, 1, 1).AddDays(days).AddTicks((long)ticks);
                    // The offset is folded into a plain DateTime and then dropped. SQL Server
                    // keeps it as part of the datetimeoffset value.
                    if (t.Code == 0x2B) dt = dt.AddMinutes(BitConverter.ToInt16(b, tl + 3));
                    return dt;
                }
            default:
                {
                    int n = B(); if (n == 0) return DBNull.Value;
                    var b = Bytes(n);
                    return Fixed(t.Code, b, t.Scale);
                }
        }
    }

    static object Fixed(byte code, byte[] b, int scale = 0)
    {
        switch (code)
        {
            case 0x26: return b.Length switch { 1 => (long)b[0], 2 => (long)BitConverter.ToInt16(b), 4 => (long)BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) };
            case 0x68: return b[0] != 0;
            case 0x6D: return b.Length == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case 0x6E:
                {
                    long v = b.Length == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b, 0) << 32) | BitConverter.ToUInt32(b, 4);
                    return v / 10000m;
                }
            case 0x6F:
                {
                    if (b.Length == 4) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                    return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0));
                }
            case 0x6A: case 0x6C:
                {
                    var mag = new System.Numerics.BigInteger(b.AsSpan(1), isUnsigned: true);
                    decimal v = (decimal)mag;
                    for (int i = 0; i < scale; i++) v /= 10m;
                    return b[0] == 0 ? -v : v;
                }
            case 0x24: return new Guid(b);
        }
        return DBNull.Value;
    }
}

/// <summary>Builds the token stream of a response.</summary>
public sealed class TokenWriter
{
    readonly MemoryStream _m = new();
    readonly List<int> _dones = new();
    public void B(byte b) => _m.WriteByte(b);
    public void Bytes(byte[] b) => _m.Write(b);
    public void U16(ushort v) => _m.Write(BitConverter.GetBytes(v));
    public void U16BE(int v) { B((byte)(v >> 8)); B((byte)v); }
    public void I32(int v) => _m.Write(BitConverter.GetBytes(v));
    public void I64(long v) => _m.Write(BitConverter.GetBytes(v));
    public void BVarChar(string s) { s ??= ""; B((byte)s.Length); _m.Write(Encoding.Unicode.GetBytes(s)); }
    public void USVarChar(string s) { s ??= ""; U16((ushort)s.Length); _m.Write(Encoding.Unicode.GetBytes(s)); }
    public byte[] ToArray() => _m.ToArray();
    public bool Empty => _m.Length == 0;

    public void EnvChangeStr(byte type, string nv, string ov)
    {
        var b = new TokenWriter(); b.B(type); b.BVarChar(nv); b.BVarChar(ov);
        var a = b.ToArray(); B(0xE3); U16((ushort)a.Length); Bytes(a);
    }
    public void EnvChangeCollation(byte[] coll)
    {
        B(0xE3); U16((ushort)(3 + coll.Length)); B(7); B((byte)coll.Length); Bytes(coll); B(0);
    }
    public void EnvChangeTran(byte type, long newId, long oldId)
    {
        var b = new TokenWriter(); b.B(type);
        if (newId != 0) { b.B(8); b.I64(newId); } else b.B(0);
        if (oldId != 0) { b.B(8); b.I64(oldId); } else b.B(0);
        var a = b.ToArray(); B(0xE3); U16((ushort)a.Length); Bytes(a);
    }

    void Msg(byte token, int number, byte cls, string text, string server, string proc, int line)
    {
        var b = new TokenWriter();
        b.I32(number); b.B(1); b.B(cls); b.USVarChar(text); b.BVarChar(server); b.BVarChar(proc ?? ""); b.I32(line);
        var a = b.ToArray(); B(token); U16((ushort)a.Length); Bytes(a);
    }
    public void Error(int number, byte cls, string text, string server, string proc = "", int line = 1) => Msg(0xAA, number, cls, text, server, proc, line);
    public void Info(int number, byte cls, string text, string server) => Msg(0xAB, number, cls, text, server, "", 1);

    /// <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    public void Done(byte token, ushort status, ushort curCmd, long rows)
    {
        _dones.Add((int)_m.Length);
        B(token); U16(status); U16(curCmd); I64(rows);
    }

    /// <summary>Marks every DONE but the last one with DONE_MORE; adds a final DONE where none is.</summary>
    public void FinishResponse()
    {
        if (_dones.Count == 0) { Done(0xFD, 0, 0, 0); return; }
        var buf = _m.GetBuffer();
        for (int i = 0; i < _dones.Count - 1; i++) buf[_dones[i] + 1] |= 1;
    }

    public void ReturnStatus(int v) { B(0x79); I32(v); }

    public void ColMetadata(IList<(string name, TdsType type)> cols)
    {
        B(0x81); U16((ushort)cols.Count);
        foreach (var (name, t) in cols)
        {
            I32(0); U16((ushort)(0x0001 | (t.Computed ? 0x0020 : 0x0008) | (t.Identity ? 0x0010 : 0))); // nullable, updateable unknown or (computed) read-only, identity
            TypeInfo(t);
            BVarChar(name ?? "");
        }
    }

    /// <summary>Browse mode, after COLMETADATA: TABNAME (the base tables, one-part names) and COLINFO (per column its
    /// table's number, 0 for an expression; status 0x04 expression, 0x08 key, 0x20 named other than its base column).</summary>
    public void BrowseInfo(IList<string> tables, int[] tableNum, byte[] status, string[] baseCol)
    {
        var b = new TokenWriter();
        foreach (var t in tables) { b.B(1); b.USVarChar(t); }
        var a = b.ToArray(); B(0xA4); U16((ushort)a.Length); Bytes(a);
        b = new TokenWriter();
        for (int i = 0; i < status.Length; i++) { b.B((byte)(i + 1)); b.B((byte)tableNum[i]); b.B(status[i]); if ((status[i] & 0x20) != 0) b.BVarChar(baseCol[i]); }
        a = b.ToArray(); B(0xA5); U16((ushort)a.Length); Bytes(a);
    }

    public void TypeInfo(TdsType t)
    {
        B(t.Code);
        switch (t.Code)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24: case 0x6E: B((byte)t.Len); break;
            case 0x6A: case 0x6C: B(17); B(t.Prec); B(t.Scale); break;
            case 0x28: break;
            case 0x29: case 0x2A: case 0x2B: B(t.Scale); break;
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: U16((ushort)t.Len); Bytes(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
            case 0xA5: case 0xAD: U16((ushort)t.Len); break;
            // UDT columns are always described as sys types in the current database, with the
            // assembly name taken from the Hier or Geo class. SQL Server names the actual schema
            // and the assembly registered for the type.
            case 0xF0: U16(0xFFFF); BVarChar(""); BVarChar("sys"); BVarChar(t.SqlName); USVarChar(t.SqlName == "hierarchyid" ? Hier.AssemblyQualifiedName : Geo.AssemblyQualifiedName); break;
        }
    }

    public void Row(IList<TdsType> types, object[] values)
    {
        B(0xD1);
        for (int i = 0; i < types.Count; i++) Value(types[i], values[i]);
    }

    public void Value(TdsType t, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (t.Code)
        {
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: case 0xF0:
                {
                    byte[] raw = null;
                    if (!isNull && t.Code == 0xF0 && t.SqlName == "hierarchyid" && v is string path) v = Hier.FromText(path);
                    if (!isNull) raw = t.Code is 0xA5 or 0xAD or 0xF0 ? Conv.ToBytes(v) : t.Code == 0xA7 || t.Code == 0xAF ? Encoding.Latin1.GetBytes(Conv.ToText(v)) : Encoding.Unicode.GetBytes(Conv.ToText(v));
                    if (t.Len == 0xFFFF)
                    {
                        if (isNull) { I64(-1); return; }
                        I64(raw.Length);
                        if (raw.Length > 0) { I32(raw.Length); Bytes(raw); }
                        I32(0);
                    }
                    else
                    {
                        if (isNull) { U16(0xFFFF); return; }
                        if (raw.Length > t.Len) Array.Resize(ref raw, t.Len);
                        U16((ushort)raw.Length); Bytes(raw);
                    }
                    return;
                }
        }
        if (isNull) { B(0); return; }
        switch (t.Code)
        {
            case 0x26:
                {
                    long l = Conv.ToLong(v);
                    B((byte)t.Len);
                    if (t.Len == 1) B((byte)l); else if (t.Len == 2) U16((ushort)(short)l); else if (t.Len == 4) I32((int)l); else I64(l);
                    return;
                }
            case 0x68: B(1); B((byte)(Conv.ToBool(v) ? 1 : 0)); return;
            case 0x6D:
                if (t.Len == 4) { B(4); Bytes(BitConverter.GetBytes((float)Conv.ToDouble(v))); }
                else { B(8); Bytes(BitConverter.GetBytes(Conv.ToDouble(v))); }
                return;
            case 0x6E:
                { long m = (long)Math.Round(Conv.ToDecimal(v) * 10000m); B(8); I32((int)(m >> 32)); I32((int)m); return; }
            case 0x6A: case 0x6C:
                {
                    decimal d = Math.Round(Conv.ToDecimal(v), t.Scale);
                    bool neg = d < 0; if (neg) d = -d;
                    var big = new System.Numerics.BigInteger(d * (decimal)Math.Pow(10, t.Scale));
                    var mag = big.ToByteArray(isUnsigned: true);
                    B(17); B((byte)(neg ? 0 : 1));
                    var buf = new byte[16]; Buffer.BlockCopy(mag, 0, buf, 0, Math.Min(16, mag.Length)); Bytes(buf);
                    return;
                }
            case 0x6F:
                {
                    var dt = Conv.ToDate(v);
                    var baseD = new DateTime(1900, 1, 1);
                    int days = (int)(dt.Date - baseD).TotalDays;
                    uint ticks = (uint)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                    if (t.Len == 4) { B(4); U16((ushort)days); U16((ushort)((dt - dt.Date).TotalMinutes)); return; }
                    B(8); I32(days); I32((int)ticks);
                    return;
                }
            case 0x28:
                { int days = (int)(Conv.ToDate(v).Date - DateTime.MinValue).TotalDays; B(3); B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16)); return; }
            case 0x29: case 0x2A:
                {
                    long ticks; int days = 0;
                    if (v is TimeSpan ts) ticks = ts.Ticks;
                    else { var dt = Conv.ToDate(v); ticks = (dt - dt.Date).Ticks; days = (int)(dt.Date - DateTime.MinValue).TotalDays; if (t.Code == 0x29) { if (v is string s && TimeSpan.TryParse(s, out var ts2)) ticks = ts2.Ticks; } }
                    for (int i = t.Scale; i < 7; i++) ticks /= 10;
                    int tl = t.Scale <= 2 ? 3 : t.Scale <= 4 ? 4 : 5;
                    B((byte)(tl + (t.Code == 0x2A ? 3 : 0)));
                    for (int i = 0; i < tl; i++) B((byte)(ticks >> (8 * i)));
                    if (t.Code == 0x2A) { B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16)); }
                    return;
                }
            case 0x24: B(16); Bytes(Conv.ToGuid(v).ToByteArray()); return;
        }
        throw new NotSupportedException("type 0x" + t.Code.ToString("X2"));
    }
}
