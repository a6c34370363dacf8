// Stand-in for Microsoft SQL Server: one login session - runs T-SQL batches, procedures, transactions and bulk loads
// on SQLite.
using System.Globalization;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed class Var { public string Type; public object Value = DBNull.Value; }

public sealed class Frame
{
    public Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public bool InProc;
}

sealed class ReturnSignal : Exception { public object Value; public ReturnSignal(object v) { Value = v; } }
sealed class LoopSignal : Exception { public bool Break; public LoopSignal(bool b) { Break = b; } }

sealed class ProcDef
{
    public string Name;
    public List<(string name, string type, List<Tok> def, bool output)> Params = new();
    public List<Stmt> Body;
    public string ReturnType;
}

public sealed partial class Session : IDisposable
{
    static int _nextSpid = 51;
    readonly Server _srv;
    SqliteConnection _c;
    public string Database, User, App, Host, Language = "us_english";
    readonly string _loginDatabase, _loginLanguage;
    /// <summary>Ends the client connection of this session (KILL, SET SINGLE_USER WITH ROLLBACK IMMEDIATE).</summary>
    public Action Kill;
    readonly ManualResetEventSlim _closed = new();
    /// <summary>
    /// Session ids start at 52 and only go up for the life of the process, so the id of an ended
    /// session is never handed out again, unlike SQL Server, which reuses them.
    /// </summary>
    public int Spid = Interlocked.Increment(ref _nextSpid);
    public long RowCount;
    public int TranCount, LastError, DateFirst = 7, CatchNumber;
    public string CatchMessage, LastErrorMessage;
    public readonly HashSet<string> TableVars = new(StringComparer.OrdinalIgnoreCase);
    public CultureInfo Culture = CultureInfo.GetCultureInfo("en-US");
    public string ServerName => _srv.Name;
    bool _noCount;
    /// <summary>The table whose IDENTITY column takes explicit values (SET IDENTITY_INSERT t ON), or null.</summary>
    public string IdentityInsert;
    /// <summary>An INSERT into a table with an IDENTITY column ran in this batch or procedure call: SCOPE_IDENTITY() is NULL before it.</summary>
    public bool ScopeInserted;
    long _tranId;
    static readonly Dictionary<string, ProcDef> ProcCache = new();

    public Session(Server srv, string db, string user, string app, string language = null, string host = null)
    {
        _srv = srv; User = user ?? ""; App = app ?? ""; Host = host ?? "";
        SetLanguage(language);
        Open(db);
        _loginDatabase = db; _loginLanguage = language;
        _srv.Register(this);
    }

    /// <summary>Closes the client connection and waits until the session is gone.</summary>
    public void Terminate()
    {
        try { Kill?.Invoke(); } catch { }
        _closed.Wait(TimeSpan.FromSeconds(10));
    }

    void SetLanguage(string lang)
    {
        if (string.IsNullOrEmpty(lang)) return;
        Language = lang;
        // Only a name starting with German or Deutsch changes the culture and DATEFIRST. Any other
        // name keeps the US settings, while Language still takes the name as given; SQL Server
        // knows many languages and rejects an unknown one.
        if (lang.StartsWith("German", StringComparison.OrdinalIgnoreCase) || lang.StartsWith("Deutsch", StringComparison.OrdinalIgnoreCase))
        { Culture = CultureInfo.GetCultureInfo("de-DE"); DateFirst = 1; Language = "Deutsch"; }
        else { Culture = CultureInfo.GetCultureInfo("en-US"); DateFirst = 7; }
    }

    void Open(string db)
    {
        var c = _srv.OpenDatabase(db, this);
        _c?.Dispose();
        _c = c; Database = db;
    }

    public void Dispose()
    {
        _srv.ReleaseLocks(this, false);
        try { _c?.Dispose(); } catch { }
        _srv.Unregister(this);
        _closed.Set();
    }

    public void ResetConnection()
    {
        if (TranCount > 0) { try { Raw("ROLLBACK"); } catch { } TranCount = 0; }
        _srv.ReleaseLocks(this, false);
        try
        {
            var temps = new List<string>();
            using (var cmd = _c.CreateCommand()) { cmd.CommandText = "SELECT name FROM sqlite_temp_master WHERE type = 'table'"; using var r = cmd.ExecuteReader(); while (r.Read()) temps.Add(r.GetString(0)); }
            foreach (var t in temps.Where(t => t.StartsWith('#'))) Raw($"DROP TABLE temp.\"{t}\"");
        }
        catch { }
        _noCount = false; _fmtOnly = false; _browse = false; _bulk = null; IdentityInsert = null; TableVars.Clear();
        // sp_reset_connection: back to the login's database and language (the client expects no ENVCHANGE)
        if (!string.Equals(Database, _loginDatabase, StringComparison.OrdinalIgnoreCase)) try { Open(_loginDatabase); } catch (TsqlException) { }
        SetLanguage(string.IsNullOrEmpty(_loginLanguage) ? "us_english" : _loginLanguage);
    }

    void Raw(string sql) { using var cmd = _c.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery(); }

    /// <summary>Declared column types of a table ("" when unknown).</summary>
    public Dictionary<string, string> ColumnTypes(string table)
    {
        var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        try
        {
            using var cmd = _c.CreateCommand();
            cmd.CommandText = "SELECT name, type FROM pragma_table_info($t)";
            cmd.Parameters.AddWithValue("$t", table);
            using var r = cmd.ExecuteReader();
            while (r.Read()) d[r.GetString(0)] = r.IsDBNull(1) ? "" : r.GetString(1);
        }
        catch { }
        return d;
    }

    /// <summary>Default expressions of a table's columns (the text of the column's DEFAULT, absent when none).</summary>
    public Dictionary<string, string> ColumnDefaults(string table)
    {
        var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        try
        {
            using var cmd = _c.CreateCommand();
            cmd.CommandText = "SELECT name, dflt_value FROM pragma_table_info($t) WHERE dflt_value IS NOT NULL";
            cmd.Parameters.AddWithValue("$t", table);
            using var r = cmd.ExecuteReader();
            while (r.Read()) d[r.GetString(0)] = r.GetString(1);
        }
        catch { }
        return d;
    }

    public List<string> Strings(string sql, string arg)
    {
        var r = new List<string>();
        using var cmd = _c.CreateCommand();
        cmd.CommandText = sql;
        cmd.Parameters.AddWithValue("$t", arg);
        using var rd = cmd.ExecuteReader();
        while (rd.Read()) r.Add(rd.GetValue(0).ToString());
        return r;
    }

    /// <summary>Foreign keys of other tables that reference this table.</summary>
    public List<string> ForeignKeysTo(string table) => Strings("SELECT DISTINCT name FROM __fks WHERE ref_tbl = $t AND tbl <> $t", table);
    public bool ForeignKeyExists(string name) => Strings("SELECT 1 FROM __fks WHERE name = $t", name).Count > 0;
    public bool TableExists(string table) => Strings("SELECT 1 FROM sqlite_master WHERE type = 'table' AND name = $t COLLATE NOCASE", table).Count > 0;
    /// <summary>Whether a table of the database (or a temporary one) has a geography column of this name.</summary>
    public bool IsGeographyColumn(string column) => Strings("SELECT 1 FROM (SELECT name FROM sqlite_master WHERE type = 'table' UNION ALL SELECT name FROM sqlite_temp_master WHERE type = 'table') m " +
        "JOIN pragma_table_info(m.name) p WHERE p.name = $t COLLATE NOCASE AND p.type = 'geography' LIMIT 1", column).Count > 0;
    /// <summary>The primary key columns of a table in key order.</summary>
    public List<string> PrimaryKey(string table) => Strings("SELECT name FROM pragma_table_info($t) WHERE pk > 0 ORDER BY pk", table);

    // ---------- entry points ----------
    public void ExecuteBatch(string sql, TokenWriter w, Frame frame, bool inProc)
    {
        using var request = frame == null ? Begin(sql) : null; // a client's batch (ServerState.cs)
        if (frame == null) ScopeInserted = false;
        frame ??= new Frame { InProc = inProc };
        if (_srv.Verbose) Console.Error.WriteLine($"[{Spid}] batch: {(sql.Length > 2000 ? sql[..2000] + "..." : sql)}");
        List<Stmt> stmts;
        try { stmts = new Parser(sql).ParseAll(); }
        catch (TsqlException ex) { Fail(w, frame, ex); return; }
        catch (Exception ex) { Fail(w, frame, new TsqlException(102, "Incorrect syntax: " + ex.Message, 15)); return; }
        try { RunList(stmts, frame, w); }
        catch (ReturnSignal) { }
        catch (LoopSignal) { }
        catch (BatchAbort) { }
    }

    sealed class BatchAbort : Exception { }

    void Fail(TokenWriter w, Frame f, TsqlException ex)
    {
        LastError = ex.Number; LastErrorMessage = ex.Message;
        if (_srv.Verbose) Console.Error.WriteLine($"[{Spid}] error {ex.Number}: {ex.Message}");
        w.Error(ex.Number, ex.Class, ex.Message, _srv.Name);
        w.Done(f.InProc ? (byte)0xFF : (byte)0xFD, 0x02, 0, 0);
    }

    public void ExecuteRpc(string proc, List<RpcParam> pars, TokenWriter w)
    {
        if (_srv.Verbose) Console.Error.WriteLine($"[{Spid}] rpc {proc}: " + string.Join(", ", pars.Select(p => $"{p.Name}={(Conv.ToText(p.Value) is string t && t.Length > 200 ? t[..200] + "..." : Conv.ToText(p.Value))}")));
        using var request = proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && pars.Count > 0 ? Begin(Conv.ToText(pars[0].Value)) : Begin(proc, "EXECUTE");
        var frame = new Frame { InProc = true };
        ScopeInserted = false;
        int status = 0;
        var outputs = new List<(int ordinal, RpcParam p, Func<object> get)>();
        try
        {
            if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                var stmt = Conv.ToText(pars[0].Value) ?? "";
                var defs = pars.Count > 1 ? ParseParamDefs(Conv.ToText(pars[1].Value) ?? "") : new();
                for (int i = 0; i < defs.Count; i++)
                {
                    var (name, type, _, _) = defs[i];
                    var p = pars.Skip(2).FirstOrDefault(x => x.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) ?? (i + 2 < pars.Count && pars[i + 2].Name == "" ? pars[i + 2] : null);
                    var tableDef = TableTypeDef(type);
                    if (tableDef != null) { FillTableParam(name, tableDef, p?.Value, frame, w); continue; }
                    // a date sent as text ('yyyyMMdd', as 003's FormatDateToSQLDate gives it) compares with date columns
                    // as SQL Server converts it: brought to the stored form, as date literals are
                    var v = new Var { Type = type, Value = p == null ? DBNull.Value : Conv.Coerce(Conv.ToSqlite(p.Value), type) };
                    if (v.Value is string ps && Translator.NormalizeDateLiteral(ps) is string pd) v.Value = pd;
                    frame.Vars[name] = v;
                    if (p != null && p.IsOutput) outputs.Add((pars.IndexOf(p), p, () => v.Value));
                }
                bool noCount = _noCount; var identityInsert = IdentityInsert;
                ExecuteBatch(stmt, w, frame, true);
                _noCount = noCount; IdentityInsert = identityInsert;
            }
            else
            {
                var args = pars.Select(p => (name: p.Name.ToLowerInvariant(), value: Conv.ToSqlite(p.Value), output: p.IsOutput)).ToList();
                var result = CallProc(proc, args, w, frame);
                status = result.status;
                foreach (var p in pars.Where(p => p.IsOutput))
                {
                    var key = p.Name.ToLowerInvariant();
                    if (result.outputs.TryGetValue(key, out var val)) outputs.Add((pars.IndexOf(p), p, () => val));
                }
            }
        }
        catch (TsqlException ex) { Fail(w, frame, ex); w.ReturnStatus(-6); w.Done(0xFE, 0x02, 0, 0); return; }
        catch (BatchAbort) { w.ReturnStatus(-6); w.Done(0xFE, 0x02, 0, 0); return; } // an error raised in the procedure, already sent
        catch (SqliteException ex) { Fail(w, frame, Map(ex)); w.ReturnStatus(-6); w.Done(0xFE, 0x02, 0, 0); return; }
        w.ReturnStatus(status);
        foreach (var (ordinal, p, get) in outputs)
        {
            w.B(0xAC); w.U16((ushort)ordinal); w.BVarChar(p.Name); w.B(1); w.I32(0); w.U16(1);
            w.TypeInfo(p.Type); w.Value(p.Type, get());
        }
        w.Done(0xFE, 0, 0, 0);
    }

    static List<(string name, string type, List<Tok> def, bool output)> ParseParamDefs(string text)
    {
        var r = new List<(string, string, List<Tok>, bool)>();
        var toks = Lexer.Lex(text);
        foreach (var part in Parser.SplitCommas(toks))
        {
            if (part.Count == 0 || part[0].Kind != K.Var) continue;
            int i = 1;
            if (i < part.Count && part[i].Is("AS")) i++;
            var type = new StringBuilder();
            if (i < part.Count) { type.Append(part[i].Text); i++; }
            while (i + 1 < part.Count && part[i].Kind == K.Dot) { type.Append('.').Append(part[i + 1].Text); i += 2; } // schema.type
            if (i < part.Count && part[i].Kind == K.LP)
            {
                type.Append('(');
                i++;
                while (i < part.Count && part[i].Kind != K.RP) { type.Append(part[i].Text); i++; }
                type.Append(')'); i++;
            }
            List<Tok> def = null; bool output = false;
            for (; i < part.Count; i++)
            {
                if (part[i].IsOp("=")) { def = new(); i++; while (i < part.Count && !part[i].Is("OUTPUT") && !part[i].Is("OUT") && !part[i].Is("READONLY")) def.Add(part[i++]); i--; }
                else if (part[i].Is("OUTPUT") || part[i].Is("OUT")) output = true;
            }
            r.Add((part[0].Text.ToLowerInvariant(), type.ToString(), def, output));
        }
        return r;
    }

    // ---------- procedures ----------
    (int status, Dictionary<string, object> outputs) CallProc(string name, List<(string name, object value, bool output)> args, TokenWriter w, Frame caller)
    {
        var lname = name.ToLowerInvariant();
        var outs = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        object Arg(string pname, int pos)
        {
            var a = args.FirstOrDefault(x => x.name == pname);
            if (a.name != null) return a.value;
            return pos < args.Count && string.IsNullOrEmpty(args[pos].name) ? args[pos].value : null;
        }
        switch (lname)
        {
            case "sp_getapplock":
                {
                    var res = Conv.ToText(Arg("@resource", 0));
                    var owner = Conv.ToText(Arg("@lockowner", 2)) ?? "Transaction";
                    var to = Arg("@locktimeout", 3);
                    int timeout = to == null || to is DBNull ? -1 : (int)Conv.ToLong(to);
                    if (owner.Equals("Transaction", StringComparison.OrdinalIgnoreCase) && TranCount == 0)
                        throw new TsqlException(1223, "Cannot obtain a lock on resource because the lock owner is Transaction and no transaction is open.");
                    return (_srv.GetAppLock(this, res, owner.Equals("Transaction", StringComparison.OrdinalIgnoreCase), timeout), outs);
                }
            case "sp_updatestats": return (0, outs);   // statistics: SQLite keeps none to refresh
            case "sp_releaseapplock":
                return (_srv.ReleaseAppLock(this, Conv.ToText(Arg("@resource", 0))) ? 0 : -999, outs);
            case "sp_who":
                {
                    // the sessions of the server: spid, ecid, status, loginame, hostname, blk, dbname, cmd, request_id
                    var cols = new List<(string, TdsType)> { ("spid", TdsType.IntN(2, "smallint")), ("ecid", TdsType.IntN(2, "smallint")), ("status", TdsType.NVarChar(false)),
                        ("loginame", TdsType.NVarChar(false)), ("hostname", TdsType.NVarChar(false)), ("blk", TdsType.NVarChar(false)), ("dbname", TdsType.NVarChar(false)),
                        ("cmd", TdsType.NVarChar(false)), ("request_id", TdsType.IntN(4, "int")) };
                    var who = Conv.ToText(Arg("@loginame", 0));
                    // blk is always 0, and cmd is SELECT for the caller and AWAITING COMMAND for
                    // every other session, even one waiting on an application lock. SQL Server's
                    // sp_who shows the blocking spid and each request's actual command.
                    var rows = _srv.Sessions().Where(x => x.Kill != null && (who == null || x.User.Equals(who, StringComparison.OrdinalIgnoreCase) || who.Equals(x.Spid.ToString())))
                        .OrderBy(x => x.Spid)
                        .Select(x => new object[] { (long)x.Spid, 0L, x == this ? "runnable" : "sleeping", x.User, x.Host, "0", x.Database, x == this ? "SELECT" : "AWAITING COMMAND", 0L }).ToList();
                    SendTable(cols, rows, w, 0xFF);
                    return (0, outs);
                }
            case "sp_tablecollations_100": case "sp_tablecollations_90": case "sp_tablecollations":
                {
                    // what SqlBulkCopy asks before it loads: the collation of each column of the target table, in column order
                    var obj = Conv.ToText(Arg("@object", 0)) ?? "";
                    var table = obj.Split('.').Select(x => x.Trim().Trim('[', ']', '"')).LastOrDefault(x => x.Length > 0) ?? obj;
                    var cols = new List<(string, TdsType)> { ("colid", TdsType.IntN(4, "int")), ("name", TdsType.NVarChar(false)), ("tds_collation", TdsType.VarBinary(false)), ("collation", TdsType.NVarChar(false)) };
                    var rows = new List<object[]>();
                    foreach (var (col, type, _, _) in TableColumns(table))
                    {
                        bool text = type.ToLowerInvariant().Contains("char") || type.ToLowerInvariant() is "text" or "ntext";
                        // Every character column is reported with Latin1_General_CI_AS and one
                        // fixed TDS collation, whatever the column was declared with. SQL Server
                        // reports each column's own collation.
                        rows.Add(new object[] { (long)(rows.Count + 1), col, text ? new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 } : DBNull.Value, text ? "Latin1_General_CI_AS" : DBNull.Value });
                    }
                    SendTable(cols, rows, w, 0xFF);
                    return (0, outs);
                }
            case "sp_executesql":
                {
                    // EXEC sp_executesql @stmt, N'@p int', @p = 1
                    var rpc = new List<RpcParam>();
                    foreach (var a in args) rpc.Add(new RpcParam { Name = a.name ?? "", Value = a.value, Type = TdsType.NVarChar(true), Status = (byte)(a.output ? 1 : 0) });
                    var stmt = Conv.ToText(rpc[0].Value);
                    var defs = rpc.Count > 1 ? ParseParamDefs(Conv.ToText(rpc[1].Value) ?? "") : new();
                    var f = new Frame { InProc = true };
                    for (int i = 0; i < defs.Count; i++)
                    {
                        var p = rpc.Skip(2).FirstOrDefault(x => x.Name.Equals(defs[i].name, StringComparison.OrdinalIgnoreCase)) ?? (i + 2 < rpc.Count && rpc[i + 2].Name == "" ? rpc[i + 2] : null);
                        if (TableTypeDef(defs[i].type) is string tableDef) { FillTableParam(defs[i].name, tableDef, p?.Value, f, w); continue; }
                        f.Vars[defs[i].name] = new Var { Type = defs[i].type, Value = p == null ? DBNull.Value : Conv.Coerce(p.Value, defs[i].type) };
                    }
                    ExecuteBatchInner(stmt, w, f);
                    foreach (var d in defs) if (d.output) outs[d.name] = f.Vars[d.name].Value;
                    return (0, outs);
                }
        }
        var def = LoadProc(name);
        var frame = new Frame { InProc = true };
        for (int i = 0; i < def.Params.Count; i++)
        {
            var (pn, type, dflt, _) = def.Params[i];
            var a = args.FirstOrDefault(x => x.name == pn);
            object v;
            if (a.name == null && i < args.Count && string.IsNullOrEmpty(args[i].name)) a = args[i];
            var tableDef = TableTypeDef(type);
            if (tableDef != null) { FillTableParam(pn, tableDef, a.value, frame, w); continue; }
            if (a.name != null || (i < args.Count && string.IsNullOrEmpty(args[i].name) && a.value != null))
                v = a.value is DefaultMarker ? (dflt != null ? Eval(dflt, frame) : DBNull.Value) : Conv.Coerce(a.value, type);
            else if (dflt != null) v = Conv.Coerce(Eval(dflt, frame), type);
            else throw new TsqlException(201, $"Procedure or function '{def.Name}' expects parameter '{pn}', which was not supplied.");
            frame.Vars[pn] = new Var { Type = type, Value = v };
        }
        int status = 0;
        bool noCount = _noCount; var identityInsert = IdentityInsert; // SET options made in a procedure end with it
        try { RunList(def.Body, frame, w); }
        catch (ReturnSignal r) { status = r.Value == null || r.Value is DBNull ? 0 : (int)Conv.ToLong(r.Value); }
        finally { _noCount = noCount; IdentityInsert = identityInsert; }
        foreach (var p in def.Params) if (p.output) outs[p.name] = frame.Vars[p.name].Value;
        return (status, outs);
    }

    // ---------- user-defined table types (CREATE TYPE ... AS TABLE) ----------
    sealed class TableRef { public string Name; }

    /// <summary>"TABLE(...)" of a user-defined table type, or null when the name is no table type.</summary>
    string TableTypeDef(string type)
    {
        if (string.IsNullOrEmpty(type) || type.StartsWith("TABLE(", StringComparison.OrdinalIgnoreCase) || type.Contains('(')) return null;
        using var cmd = _c.CreateCommand();
        cmd.CommandText = "SELECT def FROM __types WHERE name = $n COLLATE NOCASE";
        cmd.Parameters.AddWithValue("$n", type.Split('.').Last().Trim('[', ']'));
        return cmd.ExecuteScalar() as string;
    }

    /// <summary>A table-valued parameter becomes the session table "#name" (as table variables are), filled from the
    /// caller's table variable or from the rows sent with the RPC.</summary>
    void FillTableParam(string pname, string tableDef, object value, Frame f, TokenWriter w)
    {
        var target = "#" + pname;
        TableVars.Add(pname);
        if (value is TableRef tr && tr.Name.Equals(target, StringComparison.OrdinalIgnoreCase)) return;
        Raw($"DROP TABLE IF EXISTS temp.\"{target}\"");
        RunSql(new SqlStmt { Toks = Lexer.Lex("CREATE TABLE [" + target + "] " + tableDef[5..]) }, f, w);
        if (value is TableRef src) { Raw($"INSERT INTO temp.\"{target}\" SELECT * FROM temp.\"{src.Name}\""); return; }
        if (value is not TvpValue tvp || tvp.Rows.Count == 0) return;
        var cols = new List<string>();
        using (var c = _c.CreateCommand()) { c.CommandText = $"SELECT name FROM pragma_table_info('{target.Replace("'", "''")}')"; using var r = c.ExecuteReader(); while (r.Read()) cols.Add(r.GetString(0)); }
        using var cmd = _c.CreateCommand();
        int n = Math.Min(cols.Count, tvp.Columns.Count);
        cmd.CommandText = $"INSERT INTO temp.\"{target}\" (" + string.Join(", ", cols.Take(n).Select(c => "\"" + c + "\"")) + ") VALUES (" + string.Join(", ", Enumerable.Range(0, n).Select(i => "$p" + i)) + ")";
        var ps = Enumerable.Range(0, n).Select(i => cmd.Parameters.Add("$p" + i, SqliteType.Text)).ToList();
        var types = ColumnTypes(target);
        foreach (var row in tvp.Rows)
        {
            for (int i = 0; i < n; i++) ps[i].Value = Conv.ToSqlite(Conv.Coerce(Conv.ToSqlite(row[i]), types.TryGetValue(cols[i], out var ct) ? ct : ""));
            cmd.ExecuteNonQuery();
        }
    }

    void ExecuteBatchInner(string sql, TokenWriter w, Frame f)
    {
        var stmts = new Parser(sql).ParseAll();
        try { RunList(stmts, f, w); } catch (ReturnSignal) { }
    }

    sealed class DefaultMarker { }

    ProcDef LoadProc(string name)
    {
        string src = null;
        if (name.Contains('.')) name = name.Split('.').Last().Trim('[', ']'); // an RPC names the procedure with its schema
        using (var cmd = _c.CreateCommand())
        {
            cmd.CommandText = "SELECT src FROM __procs WHERE name = $n COLLATE NOCASE";
            cmd.Parameters.AddWithValue("$n", name);
            src = cmd.ExecuteScalar() as string;
        }
        if (src == null) throw new TsqlException(2812, $"Could not find stored procedure '{name}'.");
        lock (ProcCache) if (ProcCache.TryGetValue(src, out var cached)) return cached;
        var toks = Lexer.Lex(src);
        int i = 1;
        if (toks[i].Is("OR")) i += 2;
        i++; // PROC
        var def = new ProcDef { Name = name };
        while (i + 1 < toks.Count && toks[i + 1].Kind == K.Dot) i += 2;
        i++;
        if (i < toks.Count && toks[i].Kind == K.Var == false && toks[i].Kind == K.Num) i += 2; // ;1
        bool paren = i < toks.Count && toks[i].Kind == K.LP;
        if (paren) i++;
        int depth = 0, st = i;
        while (i < toks.Count && !(depth == 0 && toks[i].Is("AS") && (i == st || toks[i - 1].Kind != K.Var)))
        {
            if (toks[i].Kind == K.LP) depth++;
            if (toks[i].Kind == K.RP) depth--;
            if (depth < 0) { depth = 0; }
            if (toks[i].Is("WITH") && depth == 0) break;
            i++;
        }
        if (i < toks.Count && toks[i].Is("WITH")) while (i < toks.Count && !toks[i].Is("AS")) i++;
        int end = i;
        for (int k = st; k < i; k++) if (toks[k].Is("RETURNS")) { if (end > k) end = k; def.ReturnType = toks[k + 1].Text + (toks[k + 2].Kind == K.LP ? src[toks[k + 2].Start..toks[toks.FindIndex(k + 2, t => t.Kind == K.RP)].End] : ""); break; }
        if (paren) { int j = end - 1; while (j > st && toks[j].Kind != K.RP) j--; if (j > st) end = j; }
        var ptext = end > st ? src[toks[st].Start..toks[end - 1].End] : "";
        def.Params = ParseParamDefs(ptext);
        var body = i + 1 < toks.Count ? src[toks[i + 1].Start..] : "";
        def.Body = new Parser(body).ParseAll();
        lock (ProcCache) ProcCache[src] = def;
        return def;
    }

    // ---------- inline table-valued functions (CREATE FUNCTION f(@p ...) RETURNS TABLE AS RETURN (SELECT ...)) ----------
    /// <summary>The parameter names (lower case) and the SELECT of an inline table-valued function; null if name is none.</summary>
    public (List<string> Params, string Select)? InlineTableFunction(string name)
    {
        string src;
        using (var cmd = _c.CreateCommand())
        {
            cmd.CommandText = "SELECT src FROM __procs WHERE name = $n COLLATE NOCASE";
            cmd.Parameters.AddWithValue("$n", name);
            src = cmd.ExecuteScalar() as string;
        }
        if (src == null) return null;
        var m = System.Text.RegularExpressions.Regex.Match(src, @"^\s*(?:CREATE|ALTER)\s+(?:OR\s+ALTER\s+)?FUNCTION\s+[^(]*\((?<p>.*?)\)\s*RETURNS\s+TABLE\s+(?:WITH\s+\w+\s+)?AS\s+RETURN\s*(?<b>.*)$",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
        if (!m.Success) return null;
        var ps = System.Text.RegularExpressions.Regex.Matches(m.Groups["p"].Value, @"@\w+").Cast<System.Text.RegularExpressions.Match>().Select(x => x.Value.ToLowerInvariant()).ToList();
        var body = m.Groups["b"].Value.Trim().TrimEnd(';').Trim();
        if (body.StartsWith("(") && body.EndsWith(")")) body = body.Substring(1, body.Length - 2);
        return (ps, body);
    }

    // ---------- scalar user functions (CREATE FUNCTION ... RETURNS type) ----------
    readonly HashSet<string> _udfs = new(StringComparer.OrdinalIgnoreCase);

    /// <summary>Registers a scalar function of the database on this connection; false if there is none.</summary>
    public bool EnsureUdf(string name)
    {
        if (_udfs.Contains(name)) return true;
        using (var cmd = _c.CreateCommand())
        {
            cmd.CommandText = "SELECT 1 FROM __procs WHERE name = $n COLLATE NOCASE AND src LIKE '%FUNCTION%'";
            cmd.Parameters.AddWithValue("$n", name);
            if (cmd.ExecuteScalar() == null) return false;
        }
        _c.CreateFunction(name, (object[] args) => CallUdf(name, args), false);
        _udfs.Add(name);
        return true;
    }

    object CallUdf(string name, object[] args)
    {
        var def = LoadProc(name);
        var frame = new Frame { InProc = true };
        for (int i = 0; i < def.Params.Count; i++)
        {
            var (pn, type, dflt, _) = def.Params[i];
            frame.Vars[pn] = new Var { Type = type, Value = i < args.Length ? Conv.Coerce(args[i] ?? DBNull.Value, type) : dflt != null ? Eval(dflt, frame) : DBNull.Value };
        }
        object result = DBNull.Value;
        try { RunList(def.Body, frame, new TokenWriter()); }
        catch (ReturnSignal r) { result = r.Value ?? DBNull.Value; }
        catch (BatchAbort) { throw new InvalidOperationException(LastErrorMessage); }
        result = Conv.Coerce(result, def.ReturnType);
        return result is DBNull ? null : result;
    }

    // ---------- statements ----------
    void RunList(List<Stmt> list, Frame f, TokenWriter w)
    {
        foreach (var s in list) Run(s, f, w);
    }

    void Run(Stmt s, Frame f, TokenWriter w)
    {
        try { RunInner(s, f, w); }
        catch (SqliteException ex) { Raise(Map(ex), f, w); }
        catch (TsqlException ex) { Raise(ex, f, w); }
    }

    int _tryDepth;
    void Raise(TsqlException ex, Frame f, TokenWriter w)
    {
        LastError = ex.Number;
        if (_tryDepth > 0) throw new CaughtError(ex);
        Fail(w, f, ex);
        throw new BatchAbort();
    }
    sealed class CaughtError : Exception { public TsqlException Err; public CaughtError(TsqlException e) : base(e.Message) { Err = e; } }

    TsqlException Map(SqliteException ex)
    {
        var m = ex.Message;
        var msg = m;
        int q1 = m.IndexOf('\''), q2 = m.LastIndexOf('\'');
        if (m.StartsWith("SQLite Error") && q1 >= 0 && q2 > q1) msg = m[(q1 + 1)..q2];
        if (TsqlException.Last is { } raised && raised.Message == msg) return raised;
        // Only a few SQLite messages map to SQL Server error numbers. Any other SQLite error
        // surfaces as error 50000 carrying SQLite's own text.
        if (msg.StartsWith("no such table: ")) return new TsqlException(208, $"Invalid object name '{msg[15..].Replace("main.", "")}'.");
        if (msg.StartsWith("no such column: ")) return new TsqlException(207, $"Invalid column name '{msg[16..].Split(" - should")[0].Replace("\"", "")}'.");
        // Every UNIQUE failure becomes error 2627, SQL Server's number for a PRIMARY KEY or UNIQUE
        // constraint. SQL Server raises 2601 instead for a duplicate in a unique index, and its
        // message names the object and the duplicate key value.
        if (msg.StartsWith("UNIQUE constraint failed")) return new TsqlException(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" + msg[25..] + ").", 14);
        if (msg.StartsWith("NOT NULL constraint failed: ")) return new TsqlException(515, $"Cannot insert the value NULL into column '{msg[28..]}'; column does not allow nulls. INSERT fails.");
        if (msg.Contains("already exists")) return new TsqlException(2714, "There is already an object named " + msg.Replace("table ", "").Replace(" already exists", "") + " in the database.");
        if (msg.Contains("syntax error")) return new TsqlException(102, "Incorrect syntax: " + msg, 15);
        return new TsqlException(50000, msg);
    }

    void RunInner(Stmt s, Frame f, TokenWriter w)
    {
        switch (s)
        {
            case BlockStmt b: RunList(b.Body, f, w); break;
            case IfStmt i:
                if (Truth(i.Cond, f)) { if (i.Then != null) Run(i.Then, f, w); }
                else if (i.Else != null) Run(i.Else, f, w);
                break;
            case WhileStmt wh:
                for (int guard = 0; Truth(wh.Cond, f); guard++)
                {
                    try { Run(wh.Body, f, w); }
                    catch (LoopSignal ls) { if (ls.Break) break; }
                }
                break;
            case LoopCtlStmt lc: throw new LoopSignal(lc.Break);
            case DeclareStmt d:
                foreach (var (name, declType, init) in d.Vars)
                {
                    var type = TableTypeDef(declType) ?? declType;
                    if (type.StartsWith("TABLE(", StringComparison.OrdinalIgnoreCase))
                    {
                        // a table variable is a temp table "#@name" for the session (apart from a temp table #name)
                        TableVars.Add(name);
                        Raw($"DROP TABLE IF EXISTS temp.\"#{name}\"");
                        var ddl = "CREATE TABLE [#" + name + "] " + type[5..];
                        RunSql(new SqlStmt { Toks = Lexer.Lex(ddl) }, f, w);
                        continue;
                    }
                    var v = new Var { Type = type };
                    TableVars.Remove(name); // a scalar of the name of an earlier table variable
                    if (init != null) v.Value = Conv.Coerce(Eval(init, f), type);
                    f.Vars[name] = v;
                }
                break;
            case SetVarStmt sv:
                {
                    if (!f.Vars.TryGetValue(sv.Name, out var v)) throw new TsqlException(137, $"Must declare the scalar variable \"{sv.Name}\".", 15);
                    var val = Eval(sv.Expr, f);
                    if (sv.Op != "=")
                    {
                        var opTok = new Tok { Kind = K.Op, Text = sv.Op[..1] };
                        var expr = new List<Tok> { new Tok { Kind = K.Var, Text = sv.Name }, opTok, new Tok { Kind = K.LP, Text = "(" } };
                        expr.AddRange(sv.Expr); expr.Add(new Tok { Kind = K.RP, Text = ")" });
                        val = Eval(expr, f);
                    }
                    v.Value = Conv.Coerce(val, v.Type);
                    break;
                }
            case SetOptionStmt so: SetOption(so.Toks, w); break;
            case ReturnStmt r: throw new ReturnSignal(r.Expr == null ? null : Eval(r.Expr, f));
            case ExecStmt e: Exec(e, f, w); break;
            case TranStmt t:
                switch (t.Kind)
                {
                    case "BEGIN": BeginTran(w); break;
                    case "COMMIT": CommitTran(w); break;
                    case "ROLLBACK": RollbackTran(w); break;
                }
                if (!f.InProc) w.Done(0xFD, 0, 0, 0);
                break;
            case TryStmt ts:
                {
                    _tryDepth++;
                    try { Run(ts.Try, f, w); _tryDepth--; }
                    catch (CaughtError ce)
                    {
                        _tryDepth--;
                        CatchMessage = ce.Err.Message; CatchNumber = ce.Err.Number;
                        Run(ts.Catch, f, w);
                    }
                    catch { _tryDepth--; throw; }
                    break;
                }
            case RaiseStmt rs:
                {
                    if (rs.Throw && rs.Args.Count == 0) throw new TsqlException(CatchNumber == 0 ? 50000 : CatchNumber, CatchMessage ?? "");
                    if (rs.Throw) throw new TsqlException((int)Conv.ToLong(Eval(rs.Args[0], f)), Conv.ToText(Eval(rs.Args[1], f)));
                    var msg = Conv.ToText(Eval(rs.Args[0], f)) ?? "";
                    int sev = rs.Args.Count > 1 ? (int)Conv.ToLong(Eval(rs.Args[1], f)) : 16;
                    var fmtArgs = rs.Args.Skip(3).Select(a => Eval(a, f)).ToList();
                    int ai = 0;
                    // Each placeholder, with its flags, width and precision, is replaced by the
                    // plain text of the next argument. So %5d gives no padding and %.3s no
                    // truncation here, unlike SQL Server.
                    msg = System.Text.RegularExpressions.Regex.Replace(msg, @"%[-+ 0#]*\d*(?:\.\d+)?[dsiuxXo]", m => ai < fmtArgs.Count ? Conv.ToText(fmtArgs[ai++]) : m.Value);
                    if (sev <= 10) { w.Info(50000, (byte)sev, msg, _srv.Name); break; }
                    // The error number is always 50000, even when the first argument is a number,
                    // which is used as the message text instead of being looked up in
                    // sys.messages. A severity above 18 is lowered to 18, whereas SQL Server
                    // requires WITH LOG for it.
                    throw new TsqlException(50000, msg, (byte)Math.Min(sev, 18));
                }
            case PrintStmt p: w.Info(0, 0, Conv.ToText(Eval(p.Expr, f)) ?? "", _srv.Name); break;
            case CreateProcStmt cp:
                {
                    using var cmd = _c.CreateCommand();
                    cmd.CommandText = cp.Alter ? "INSERT OR REPLACE INTO __procs(name, src) VALUES ($n, $s)" : "INSERT INTO __procs(name, src) VALUES ($n, $s)";
                    cmd.Parameters.AddWithValue("$n", cp.Name); cmd.Parameters.AddWithValue("$s", cp.Source);
                    try { cmd.ExecuteNonQuery(); }
                    catch (SqliteException) { throw new TsqlException(2714, $"There is already an object named '{cp.Name}' in the database."); }
                    if (!f.InProc) w.Done(0xFD, 0, 0, 0);
                    break;
                }
            case TypeStmt ty:
                {
                    using var cmd = _c.CreateCommand();
                    cmd.CommandText = ty.Drop ? "DELETE FROM __types WHERE name = $n" : "INSERT INTO __types(name, def) VALUES ($n, $d)";
                    cmd.Parameters.AddWithValue("$n", ty.Name);
                    if (!ty.Drop && ty.Def == null) { if (!f.InProc) w.Done(0xFD, 0, 0, 0); break; }
                    if (!ty.Drop) cmd.Parameters.AddWithValue("$d", ty.Def);
                    try { if (cmd.ExecuteNonQuery() == 0 && ty.Drop && !ty.IfExists) throw new TsqlException(218, $"Could not find the type '{ty.Name}' because it does not exist or you do not have permission."); }
                    catch (SqliteException) { throw new TsqlException(219, $"The type '{ty.Name}' already exists, or you do not have permission to create it."); }
                    if (!f.InProc) w.Done(0xFD, 0, 0, 0);
                    break;
                }
            case UseStmt u:
                Open(u.Db);
                w.EnvChangeStr(1, u.Db, Database);
                w.Done(0xFD, 0, 0, 0);
                break;
            case BackupStmt bk:
                {
                    var path = Conv.ToText(Eval(bk.Path, f));
                    var db = bk.Db.StartsWith('@') ? Conv.ToText(Eval(new List<Tok> { new Tok { Kind = K.Var, Text = bk.Db } }, f)) : bk.Db;
                    try { _srv.Backup(db, path, string.Equals(Database, db, StringComparison.OrdinalIgnoreCase) ? _c : null); }
                    catch (TsqlException ex) when (ex.Number == 3201)
                    {
                        // as SQL Server: the device's error, then the statement's (the one a CATCH block sees)
                        if (_tryDepth == 0) w.Error(ex.Number, ex.Class, ex.Message, _srv.Name);
                        throw new TsqlException(3013, "BACKUP DATABASE is terminating abnormally.");
                    }
                    w.Info(3014, 0, $"BACKUP DATABASE successfully processed.", _srv.Name);
                    w.Done(0xFD, 0, 0, 0);
                    break;
                }
            case RestoreStmt rs: Restore(rs.Toks, f, w); break;
            case AlterDbStmt ad: AlterDatabase(ad.Toks, f, w); break;
            case SqlStmt q: RunSql(q, f, w); break;
        }
    }

    string DbName(Tok t, Frame f) => t.Kind == K.Var ? Conv.ToText(Eval(new List<Tok> { t }, f)) : t.Is("CURRENT") ? Database : t.Text;

    /// <summary>The tokens after "name =" up to the next comma or WITH at depth 0 (an option's value).</summary>
    static List<Tok> OptionValue(List<Tok> toks, ref int i)
    {
        var r = new List<Tok>(); int depth = 0;
        for (; i < toks.Count; i++)
        {
            var t = toks[i];
            if (depth == 0 && (t.Kind == K.Comma || t.Is("WITH"))) break;
            if (t.Kind == K.LP) depth++; else if (t.Kind == K.RP) depth--;
            r.Add(t);
        }
        return r;
    }

    /// <summary>RESTORE DATABASE x FROM DISK = path [WITH REPLACE, MOVE ..., STATS ...] | RESTORE FILELISTONLY | VERIFYONLY FROM DISK = path.</summary>
    void Restore(List<Tok> toks, Frame f, TokenWriter w)
    {
        var what = toks.Count > 1 ? toks[1].U : null;
        int i = 2;
        string db = null;
        if (what is "DATABASE" or "LOG") db = DbName(toks[i++], f);
        else if (what is not ("FILELISTONLY" or "VERIFYONLY" or "HEADERONLY" or "LABELONLY")) throw new TsqlException(155, $"'{toks.ElementAtOrDefault(1)}' is not a recognized RESTORE option.", 15);
        string path = null;
        bool replace = false;
        for (; i < toks.Count; i++)
        {
            if (toks[i].Is("DISK") && i + 1 < toks.Count && toks[i + 1].IsOp("="))
            {
                i += 2;
                path ??= Conv.ToText(Eval(OptionValue(toks, ref i), f));
                i--;
            }
            else if (toks[i].Is("REPLACE")) replace = true;
        }
        if (path == null) throw new TsqlException(3206, "No entry in sysdevices for backup device. Update sysdevices and rerun statement.");
        switch (what)
        {
            case "FILELISTONLY":
                {
                    var (from, file) = _srv.BackupSet(path);
                    var cols = new List<(string, TdsType)> { ("LogicalName", TdsType.NVarChar(false)), ("PhysicalName", TdsType.NVarChar(false)), ("Type", TdsType.NVarChar(false)),
                        ("FileGroupName", TdsType.NVarChar(false)), ("Size", TdsType.FromSqlName("bigint")), ("MaxSize", TdsType.FromSqlName("bigint")), ("FileId", TdsType.FromSqlName("bigint")) };
                    var size = new FileInfo(Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path).Length;
                    SendTable(cols, new List<object[]> { new object[] { from, file, "D", "PRIMARY", size, 35184372080640L, 1L }, new object[] { from + "_log", file + "-wal", "L", DBNull.Value, 0L, 2199023255552L, 2L } },
                        w, f.InProc ? (byte)0xFF : (byte)0xFD);
                    break;
                }
            case "VERIFYONLY":
                _srv.BackupSet(path);
                w.Info(3262, 0, "The backup set on file 1 is valid.", _srv.Name);
                w.Done(0xFD, 0, 0, 0);
                break;
            case "DATABASE":
                {
                    var pages = _srv.Restore(db, path, replace, this);
                    // Progress is reported once, as 100 percent, whatever STATS asks for. SQL
                    // Server sends a message at each step.
                    w.Info(3211, 0, "100 percent processed.", _srv.Name);
                    w.Info(3014, 0, $"RESTORE DATABASE successfully processed {pages} pages.", _srv.Name);
                    w.Done(0xFD, 0, 0, 0);
                    break;
                }
            // RESTORE LOG, HEADERONLY and LABELONLY pass the checks above but end here with error
            // 3032, though SQL Server runs them.
            default: throw new TsqlException(3032, $"RESTORE {what} is not supported by this SQL Server stand-in (it restores whole databases).");
        }
    }

    /// <summary>ALTER DATABASE x SET SINGLE_USER | RESTRICTED_USER | MULTI_USER [WITH ROLLBACK IMMEDIATE]; other settings are kept as no-ops.</summary>
    void AlterDatabase(List<Tok> toks, Frame f, TokenWriter w)
    {
        var db = DbName(toks[2], f);
        int set = toks.FindIndex(t => t.Is("SET"));
        var access = set > 0 && set + 1 < toks.Count ? toks[set + 1].U : null;
        if (access is "SINGLE_USER" or "RESTRICTED_USER" or "MULTI_USER")
        {
            int with = toks.FindIndex(set, t => t.Is("WITH"));
            bool rollback = with > 0 && with + 1 < toks.Count && toks[with + 1].Is("ROLLBACK");
            _srv.SetUserAccess(db, access, rollback, this);
        }
        else if (!_srv.DatabaseExists(db))
            throw new TsqlException(5011, $"User does not have permission to alter database '{db}', the database does not exist, or the database is not in a state that allows access checks.", 14);
        if (!f.InProc) w.Done(0xFD, 0, 0, 0);
    }

    void SetOption(List<Tok> toks, TokenWriter w)
    {
        var opt = toks.Count > 1 ? toks[1].U : "";
        var val = toks.Count > 2 ? toks[^1] : null;
        switch (opt)
        {
            case "NOCOUNT": _noCount = val != null && val.Is("ON"); break;
            case "FMTONLY": _fmtOnly = val != null && val.Is("ON"); break;
            case "NO_BROWSETABLE": _browse = val != null && val.Is("ON"); break;
            // DATEFIRST takes any number, without the check SQL Server makes that it lies between
            // 1 and 7. Options not named in this switch are accepted and ignored.
            case "DATEFIRST": DateFirst = (int)Conv.ToLong(val.Text); break;
            case "LANGUAGE": SetLanguage(val.Text); break;
            case "IDENTITY_INSERT": IdentityInsert = val.Is("ON") ? toks[^2].Text : null; break; // SET IDENTITY_INSERT [dbo.]t ON|OFF
        }
    }

    void Exec(ExecStmt e, Frame f, TokenWriter w)
    {
        if (e.Dynamic != null)
        {
            var sql = Conv.ToText(Eval(e.Dynamic, f)) ?? "";
            ExecuteBatchInner(sql, w, new Frame { InProc = true });
            return;
        }
        // a positional argument after a named one is refused, as SQL Server refuses it
        for (int i = 1; i < e.Args.Count; i++)
            if (e.Args[i].name == null && e.Args[i - 1].name != null)
                throw new TsqlException(119, $"Must pass parameter number {i + 1} and subsequent parameters as '@name = value'. After the form '@name = value' has been used, all subsequent parameters must be passed in the form '@name = value'.", 15);
        var args = new List<(string name, object value, bool output)>();
        foreach (var (name, expr, output) in e.Args)
        {
            if (expr.Count == 1 && expr[0].Is("DEFAULT")) { args.Add((name, new DefaultMarker(), output)); continue; }
            if (expr.Count == 1 && expr[0].Kind == K.Var && TableVars.Contains(expr[0].Text)) { args.Add((name, new TableRef { Name = "#" + expr[0].Text.ToLowerInvariant() }, output)); continue; }
            args.Add((name, Eval(expr, f), output));
        }
        var (status, outs) = CallProc(e.Proc, args, w, f);
        // OUTPUT arguments flow back into the caller's variables
        var def = e.Proc.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) ? null : LoadProc(e.Proc);
        for (int i = 0; i < e.Args.Count; i++)
        {
            var (name, expr, output) = e.Args[i];
            if (!output || expr.Count != 1 || expr[0].Kind != K.Var) continue;
            var pname = name ?? (def != null && i < def.Params.Count ? def.Params[i].name : null);
            if (pname != null && outs.TryGetValue(pname, out var v) && f.Vars.TryGetValue(expr[0].Text.ToLowerInvariant(), out var target))
                target.Value = Conv.Coerce(v, target.Type);
        }
        if (e.RetVar != null)
        {
            if (!f.Vars.TryGetValue(e.RetVar, out var rv)) throw new TsqlException(137, $"Must declare the scalar variable \"{e.RetVar}\".", 15);
            rv.Value = (long)status;
        }
        w.Done(0xFE, 0, 0xE0, 0);
    }

    // ---------- expressions ----------
    object Eval(List<Tok> expr, Frame f)
    {
        if (expr == null || expr.Count == 0) return DBNull.Value;
        var tr = new Translator(this);
        var sql = "SELECT " + tr.Expression(expr);
        using var cmd = Command(sql, tr, f);
        var v = cmd.ExecuteScalar();
        return v ?? DBNull.Value;
    }

    bool Truth(List<Tok> cond, Frame f)
    {
        var tr = new Translator(this);
        var sql = "SELECT CASE WHEN " + tr.Expression(cond) + " THEN 1 ELSE 0 END";
        using var cmd = Command(sql, tr, f);
        return Conv.ToLong(cmd.ExecuteScalar()) == 1;
    }

    SqliteCommand Command(string sql, Translator tr, Frame f)
    {
        if (sql.Contains("\"sys.databases\"") || sql.Contains("\"sys.master_files\"") || sql.Contains("\"sys.dm_os_volume_stats\"")) _srv.FillDatabases(_c);
        if (sql.Contains("\"sys.dm_") || sql.Contains("\"sys.configurations\"")) FillServerState(sql);
        var cmd = _c.CreateCommand();
        cmd.CommandText = sql;
        foreach (var v in tr.UsedVars)
        {
            if (v.StartsWith("@__seq")) continue;
            if (!f.Vars.TryGetValue(v, out var var)) { cmd.Dispose(); throw new TsqlException(137, $"Must declare the scalar variable \"{v}\".", 15); }
            var val = Conv.ToSqlite(var.Value);
            // a date sent as text ('20260302', '2026-03-02 10:00') compares and stores as a date literal of that form does;
            // a (max) text variable holds text, not a date value (e.g. an XML fragment's '2026-03-01')
            if (val is string s && !(var.Type ?? "").Replace(" ", "").EndsWith("(max)", StringComparison.OrdinalIgnoreCase) && Translator.NormalizeDateLiteral(s) is string d) val = d;
            cmd.Parameters.AddWithValue(v, val);
        }
        foreach (var (p, seq) in tr.Sequences) cmd.Parameters.AddWithValue(p, Conv.NextValue(_c, seq));
        return cmd;
    }

    void RunSql(SqlStmt q, Frame f, TokenWriter w)
    {
        var toks = q.Toks;
        if (toks.Count == 0) return;
        var first = toks[0].U;
        // Permission statements, WAITFOR and cursor statements do nothing here and send no DONE
        // token. SQL Server carries them out, and WAITFOR DELAY waits.
        if (first is "GRANT" or "DENY" or "REVOKE" or "WAITFOR" or "OPEN" or "CLOSE" or "DEALLOCATE" or "FETCH") return;
        // CREATE or ALTER FUNCTION run as a statement fails here with error 50000, while SQL
        // Server creates the function.
        if (first is "CREATE" or "ALTER" && toks.Count > 1 && toks[1].Is("FUNCTION"))
            throw new TsqlException(50000, "CREATE FUNCTION is not supported by this SQL Server stand-in");
        byte done = f.InProc ? (byte)0xFF : (byte)0xFD;
        switch (first)
        {
            case "KILL":
                if (toks.Count < 2) throw new TsqlException(102, "Incorrect syntax near 'KILL'.", 15);
                _srv.Kill((int)Conv.ToLong(Eval(toks.GetRange(1, 1), f)), this);
                w.Done(done, 0, 0, 0);
                return;
            case "CHECKPOINT": // the write-ahead log into the data file
                Raw("PRAGMA wal_checkpoint(PASSIVE)");
                w.Done(done, 0, 0, 0);
                return;
            case "CREATE" when toks.Count > 2 && toks[1].Is("DATABASE"):
                _srv.CreateDatabase(DbName(toks[2], f));
                w.Done(done, 0, 0, 0);
                return;
            case "INSERT" when toks.Count > 2 && toks[1].Is("BULK"):
                InsertBulk(toks, w);
                return;
            case "DBCC":
                Dbcc(toks, f, w);
                return;
        }
        // SET FMTONLY ON: the statements' result columns, no rows and no changes
        if (_fmtOnly && first != "SELECT") { w.Done(done, 0, 0, 0); return; }
        // SELECT @v = expr, ... [FROM ...]: assignment
        List<string> assign = null;
        int sel = 1;
        if (first == "SELECT" && toks.Count > 3 && toks[1].Is("TOP")) sel = toks[2].Kind == K.LP ? 5 : 3;
        if (first == "SELECT" && toks.Count > sel + 1 && toks[sel].Kind == K.Var && toks[sel + 1].IsOp("="))
        {
            assign = new();
            var nt = toks.Take(sel).ToList();
            int depth = 0, i = sel;
            bool itemStart = true;
            for (; i < toks.Count; i++)
            {
                var t = toks[i];
                if (depth == 0 && (t.Is("FROM") || t.Is("WHERE") || t.Is("ORDER") || t.Is("GROUP") || t.Is("UNION"))) break;
                if (itemStart && t.Kind == K.Var && i + 1 < toks.Count && toks[i + 1].IsOp("=")) { assign.Add(t.Text.ToLowerInvariant()); i++; itemStart = false; continue; }
                if (t.Kind == K.LP || t.Is("CASE")) depth++;
                if ((t.Kind == K.RP || t.Is("END")) && depth > 0) depth--;
                itemStart = depth == 0 && t.Kind == K.Comma;
                nt.Add(t);
            }
            nt.AddRange(toks.Skip(i));
            toks = nt;
        }
        var tr = new Translator(this);
        var sql = tr.Statement(toks, out var kind);
        if (_srv.Verbose) Console.Error.WriteLine($"[{Spid}]   -> {(sql.Length > 2000 ? sql[..2000] + "..." : sql)}");
        if (string.IsNullOrWhiteSpace(sql)) { if (!f.InProc) w.Done(0xFD, 0, 0, 0); return; }
        using var cmd = Command(sql, tr, f);
        if (kind == "INSERT" && tr.InsertTable != null && IdentityColumn(tr.InsertTable) != null) ScopeInserted = true;
        byte doneTok = f.InProc ? (byte)0xFF : (byte)0xFD;
        if (assign != null)
        {
            using var r = cmd.ExecuteReader();
            long n = 0;
            while (r.Read())
            {
                n++;
                for (int k = 0; k < assign.Count && k < r.FieldCount; k++)
                {
                    if (!f.Vars.TryGetValue(assign[k], out var v)) throw new TsqlException(137, $"Must declare the scalar variable \"{assign[k]}\".", 15);
                    v.Value = Conv.Coerce(r.GetValue(k), v.Type);
                }
            }
            RowCount = n;
            return;
        }
        bool returnsRows = kind == "SELECT" || sql.Contains(" RETURNING ") || kind == "SELECTINTO" == false && sql.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase);
        if (kind == "SELECTINTO") returnsRows = false;
        if (returnsRows)
        {
            using var r = cmd.ExecuteReader();
            do
            {
                if (r.FieldCount == 0) continue;
                SendRows(r, w, doneTok, kind, _fmtOnly);
            } while (r.NextResult());
            return;
        }
        // Only INSERT fires triggers, and only AFTER or FOR triggers whose event list names
        // INSERT. UPDATE and DELETE fire none, INSTEAD OF triggers never run and no deleted table
        // exists, unlike SQL Server.
        var triggers = kind == "INSERT" && tr.InsertTable != null ? Triggers(tr.InsertTable, "INSERT") : null;
        long before = triggers != null ? MaxRowid(tr.InsertTable) : 0;
        int affected = cmd.ExecuteNonQuery();
        ushort curCmd = kind switch { "INSERT" => 0xC3, "UPDATE" => 0xC5, "DELETE" => 0xC4, "SELECTINTO" => 0xC1, _ => 0 };
        RowCount = curCmd == 0 ? 0 : Math.Max(affected, 0);
        if (kind == "SELECTINTO") { using var c2 = _c.CreateCommand(); c2.CommandText = "SELECT changes()"; RowCount = Conv.ToLong(c2.ExecuteScalar()); }
        if (triggers != null) FireTriggers(triggers, tr.InsertTable, before, w);
        w.Done(doneTok, (ushort)(curCmd != 0 && !_noCount ? 0x10 : 0), curCmd, RowCount);
    }

    // ---------- AFTER (FOR) INSERT triggers: run once after the statement, "inserted" holding its new rows ----------
    static readonly System.Text.RegularExpressions.Regex TriggerHead = new(@"^\s*(?:CREATE|ALTER)\s+(?:OR\s+ALTER\s+)?TRIGGER\s+\S+\s+ON\s+(?:\[?dbo\]?\.)?(?:\[(?<t>[^\]]+)\]|(?<t>[^\s\[\]]+))\s+(?:AFTER|FOR)\s+(?<e>\w+(?:\s*,\s*\w+)*)\s+AS\s(?<b>.*)$",
        System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);

    /// <summary>The bodies of the table's triggers on the event; null if it has none.</summary>
    List<ProcDef> Triggers(string table, string ev)
    {
        List<ProcDef> r = null;
        using var cmd = _c.CreateCommand();
        cmd.CommandText = "SELECT name, src FROM __procs WHERE substr(src, 1, 40) LIKE '%TRIGGER%'";
        using var rd = cmd.ExecuteReader();
        while (rd.Read())
        {
            var src = rd.GetString(1);
            var m = TriggerHead.Match(src);
            if (!m.Success || !m.Groups["t"].Value.Equals(table, StringComparison.OrdinalIgnoreCase)
                || !m.Groups["e"].Value.Split(',').Any(e => e.Trim().Equals(ev, StringComparison.OrdinalIgnoreCase))) continue;
            ProcDef def;
            lock (ProcCache) if (!ProcCache.TryGetValue(src, out def)) ProcCache[src] = def = new ProcDef { Name = rd.GetString(0), Body = new Parser(m.Groups["b"].Value).ParseAll() };
            (r ??= new()).Add(def);
        }
        return r;
    }

    long MaxRowid(string table) { using var cmd = _c.CreateCommand(); cmd.CommandText = $"SELECT ifnull(max(rowid), 0) FROM main.\"{table.Replace("\"", "\"\"")}\""; return Conv.ToLong(cmd.ExecuteScalar()); }

    void FireTriggers(List<ProcDef> triggers, string table, long before, TokenWriter w)
    {
        // the statement's new rows: SQLite numbers them after the highest rowid the table had
        Raw($"DROP VIEW IF EXISTS temp.inserted; CREATE TEMP VIEW inserted AS SELECT * FROM main.\"{table.Replace("\"", "\"\"")}\" WHERE rowid > {before} AND rowid <= {MaxRowid(table)}");
        bool noCount = _noCount; long rows = RowCount; // a trigger's SET options and row counts end with it
        try { foreach (var t in triggers) try { RunList(t.Body, new Frame { InProc = true }, w); } catch (ReturnSignal) { } }
        finally { _noCount = noCount; RowCount = rows; Raw("DROP VIEW IF EXISTS temp.inserted"); }
    }

    static bool IsPlainName(string n) => n.Length > 0 && n[0] != '@' && n.All(ch => char.IsLetterOrDigit(ch) || ch == '_' || ch == ' ' || ch == '#' || ch == '@' || ch == '$' || ch == '-' || ch == '.') && !n.Contains('(');

    void SendRows(SqliteDataReader r, TokenWriter w, byte doneTok, string kind, bool metadataOnly = false)
    {
        int n = r.FieldCount;
        var rows = new List<object[]>();
        var decl = new string[n];
        var identity = new bool[n];
        var baseCol = new string[n];
        var tables = new List<string>(); var tableNum = new int[n]; var status = new byte[n]; var computed = new bool[n];
        bool first = true;
        while (!metadataOnly && r.Read())
        {
            if (first) { for (int i = 0; i < n; i++) decl[i] = SafeDecl(r, i); first = false; }
            var vals = new object[n];
            r.GetValues(vals);
            rows.Add(vals);
        }
        if (first) for (int i = 0; i < n; i++) decl[i] = SafeDecl(r, i);
        try
        {
            var schema = r.GetSchemaTable();
            var cache = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
            var roles = new Dictionary<string, Dictionary<string, (bool key, bool computed)>>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < n && i < schema.Rows.Count; i++)
            {
                var tbl = schema.Rows[i]["BaseTableName"] as string; var col = schema.Rows[i]["BaseColumnName"] as string;
                status[i] = 0x04; // browse mode: an expression, unless a table's column
                if (string.IsNullOrEmpty(tbl) || string.IsNullOrEmpty(col)) continue;
                baseCol[i] = col;
                if (!cache.TryGetValue(tbl, out var types)) cache[tbl] = types = ColumnTypes(tbl);
                if (types.TryGetValue(col, out var full) && !string.IsNullOrEmpty(full)) decl[i] = full;
                identity[i] = string.Equals(IdentityColumn(tbl), col, StringComparison.OrdinalIgnoreCase);
                if (!roles.TryGetValue(tbl, out var role)) roles[tbl] = role = ColumnRoles(tbl);
                role.TryGetValue(col, out var ro);
                computed[i] = ro.computed;
                if (!tables.Contains(tbl, StringComparer.OrdinalIgnoreCase)) tables.Add(tbl);
                tableNum[i] = tables.FindIndex(t => string.Equals(t, tbl, StringComparison.OrdinalIgnoreCase)) + 1;
                status[i] = (byte)((ro.key ? 0x08 : 0) | (string.Equals(r.GetName(i), col, StringComparison.OrdinalIgnoreCase) ? 0 : 0x20));
            }
        }
        catch { }
        var cols = new List<(string, TdsType)>();
        for (int i = 0; i < n; i++)
        {
            var name = r.GetName(i);
            // a table's own column keeps its name whatever it holds ([Größe/Menge]); other names that are not plain are
            // SQLite's text of an unnamed expression, which SQL Server sends without a name
            if (!IsPlainName(name) && !string.Equals(name, baseCol[i], StringComparison.OrdinalIgnoreCase)) name = "";
            var t = TypeOf(decl[i], rows, i);
            t.Identity = identity[i]; t.Computed = computed[i];
            cols.Add((name, t));
        }
        SendTable(cols, rows, w, doneTok, _browse ? tw => tw.BrowseInfo(tables, tableNum, status, baseCol) : null);
    }

    /// <summary>One result set: COLMETADATA, the rows, DONE with the row count.</summary>
    void SendTable(List<(string, TdsType)> cols, List<object[]> rows, TokenWriter w, byte doneTok, Action<TokenWriter> browseInfo = null)
    {
        var tw = new TokenWriter();
        try
        {
            tw.ColMetadata(cols);
            browseInfo?.Invoke(tw);
            var types = cols.Select(c => c.Item2).ToList();
            foreach (var row in rows) tw.Row(types, row);
        }
        catch (TsqlException) { throw; }
        catch (Exception ex) { throw new TsqlException(245, "Conversion failed: " + ex.Message); }
        w.Bytes(tw.ToArray());
        RowCount = rows.Count;
        w.Done(doneTok, (ushort)(_noCount ? 0 : 0x10), 0xC1, rows.Count);
    }

    /// <summary>The IDENTITY column of a table (the stand-in makes it SQLite's INTEGER PRIMARY KEY AUTOINCREMENT), or null.</summary>
    public string IdentityColumn(string table)
    {
        using var cmd = _c.CreateCommand();
        cmd.CommandText = "SELECT p.name FROM pragma_table_info($t) p WHERE p.pk = 1 AND p.type = 'INTEGER' AND (SELECT count(*) FROM pragma_table_info($t) WHERE pk > 0) = 1 " +
            "AND EXISTS (SELECT 1 FROM sqlite_master WHERE name = $t COLLATE NOCASE AND sql LIKE '%AUTOINCREMENT%' UNION ALL SELECT 1 FROM sqlite_temp_master WHERE name = $t COLLATE NOCASE AND sql LIKE '%AUTOINCREMENT%')";
        cmd.Parameters.AddWithValue("$t", table);
        return cmd.ExecuteScalar() as string;
    }

    /// <summary>A table's columns by name: part of its primary key, computed (SQLite's generated column).</summary>
    Dictionary<string, (bool key, bool computed)> ColumnRoles(string table)
    {
        var d = new Dictionary<string, (bool, bool)>(StringComparer.OrdinalIgnoreCase);
        using var cmd = _c.CreateCommand();
        cmd.CommandText = "SELECT name, pk, hidden FROM pragma_table_xinfo($t)";
        cmd.Parameters.AddWithValue("$t", table);
        using var rd = cmd.ExecuteReader();
        while (rd.Read()) d[rd.GetString(0)] = (rd.GetInt64(1) > 0, rd.GetInt64(2) is 2 or 3);
        return d;
    }

    /// <summary>The columns of a table in their order, as SELECT * gives them: name, declared type, default (SQL), NOT NULL.</summary>
    List<(string name, string type, string dflt, bool notNull)> TableColumns(string table)
    {
        var r = new List<(string, string, string, bool)>();
        using var cmd = _c.CreateCommand();
        cmd.CommandText = "SELECT name, type, dflt_value, \"notnull\" FROM pragma_table_xinfo($t) WHERE hidden <> 1 ORDER BY cid";
        cmd.Parameters.AddWithValue("$t", table);
        using var rd = cmd.ExecuteReader();
        while (rd.Read()) r.Add((rd.GetString(0), rd.IsDBNull(1) ? "" : rd.GetString(1), rd.IsDBNull(2) ? null : rd.GetString(2), rd.GetInt64(3) != 0));
        return r;
    }

    // ---------- bulk load (SqlBulkCopy): INSERT BULK t (...) WITH (...), then a BULK LOAD message of rows ----------
    sealed class BulkTarget { public string Table; public bool KeepNulls; }
    BulkTarget _bulk;
    bool _fmtOnly;
    bool _browse; // SET NO_BROWSETABLE ON (SqlClient's CommandBehavior.KeyInfo): result sets carry TABNAME and COLINFO

    void InsertBulk(List<Tok> toks, TokenWriter w)
    {
        int i = 2;
        string table = null;
        while (i < toks.Count && toks[i].Kind is K.Word or K.QIdent or K.Dot) { if (toks[i].Kind != K.Dot) table = toks[i].Text; i++; }
        if (table == null || TableColumns(table).Count == 0) throw new TsqlException(208, $"Invalid object name '{table}'.");
        int with = toks.FindIndex(i, t => t.Is("WITH"));
        _bulk = new BulkTarget { Table = table, KeepNulls = with > 0 && toks.Skip(with).Any(t => t.Is("KEEP_NULLS")) };
        w.Done(0xFD, 0, 0, 0);
    }

    /// <summary>The BULK LOAD message (TDS packet type 7): COLMETADATA and ROW tokens, inserted into the INSERT BULK table.</summary>
    public void BulkLoad(byte[] d, TokenWriter w)
    {
        var frame = new Frame();
        var target = _bulk;
        _bulk = null;
        try
        {
            if (target == null) throw new TsqlException(4804, "While reading current row from host, a premature end-of-message was encountered--an incoming data stream was interrupted when the server expected to see more data. The host program may have terminated. Ensure that you are using a supported client application programming interface (API).");
            var r = new TdsReader(d, d.Length > 0 && d[0] == 0x81 ? 0 : SkipAllHeaders(d));
            if (r.B() != 0x81) throw new TsqlException(4804, "The bulk load data holds no column metadata.");
            int n = r.U16();
            var meta = new List<(string name, TdsType type)>();
            for (int k = 0; k < n; k++)
            {
                r.I32(); r.U16(); // user type, flags
                var t = r.TypeInfo();
                meta.Add((r.Str(r.B()), t));
            }
            var rows = new List<object[]>();
            while (r.Pos < d.Length)
            {
                var tok = r.B();
                if (tok == 0xFD) break; // DONE: end of the rows
                if (tok != 0xD1) throw new TsqlException(4804, $"Unexpected token 0x{tok:X2} in the bulk load data.");
                rows.Add(meta.Select(m => r.Value(m.type.Copy())).ToArray());
            }
            var columns = TableColumns(target.Table).ToDictionary(c => c.name, StringComparer.OrdinalIgnoreCase);
            var names = meta.Select(m => m.name).ToList();
            foreach (var name in names)
                if (!columns.ContainsKey(name)) throw new TsqlException(207, $"Invalid column name '{name}'.");
            var cmd = _c.CreateCommand();
            // without KEEP_NULLS a NULL takes the column's default, as in SQL Server's bulk load
            cmd.CommandText = $"INSERT INTO \"{target.Table.Replace("\"", "\"\"")}\" (" + string.Join(", ", names.Select(x => "\"" + x.Replace("\"", "\"\"") + "\"")) + ") VALUES (" +
                string.Join(", ", names.Select((x, k) => !target.KeepNulls && columns[x].dflt != null ? $"ifnull($p{k}, {columns[x].dflt})" : $"$p{k}")) + ")";
            var pars = names.Select((x, k) => cmd.Parameters.AddWithValue("$p" + k, DBNull.Value)).ToList();
            if (_srv.Verbose) Console.Error.WriteLine($"[{Spid}] bulk load: {rows.Count} rows -> {cmd.CommandText}");
            Raw("SAVEPOINT bulkload");
            try
            {
                foreach (var row in rows)
                {
                    for (int k = 0; k < names.Count; k++)
                    {
                        var v = Conv.ToSqlite(row[k]);
                        var type = columns[names[k]].type;
                        pars[k].Value = string.IsNullOrEmpty(type) ? v : Conv.Coerce(v, type);
                    }
                    cmd.ExecuteNonQuery();
                }
                Raw("RELEASE bulkload");
            }
            catch
            {
                Raw("ROLLBACK TO bulkload"); Raw("RELEASE bulkload");
                throw;
            }
            finally { cmd.Dispose(); }
            RowCount = rows.Count;
            w.Done(0xFD, 0x10, 0, rows.Count);
        }
        catch (TsqlException ex) { Fail(w, frame, ex); }
        catch (SqliteException ex) { Fail(w, frame, Map(ex)); }
    }

    static int SkipAllHeaders(byte[] d)
    {
        if (d.Length < 4) return 0;
        int total = BitConverter.ToInt32(d, 0);
        return total >= 4 && total <= d.Length ? total : 0;
    }

    static string SafeDecl(SqliteDataReader r, int i)
    {
        try { return r.GetDataTypeName(i); } catch { return null; }
    }

    static TdsType TypeOf(string decl, List<object[]> rows, int i)
    {
        if (!string.IsNullOrEmpty(decl) && decl is not ("INTEGER" or "REAL" or "TEXT" or "BLOB" or "NUM" or "INT" or "NUMERIC"))
        {
            var t = TdsType.FromSqlName(decl);
            if (t.Code == 0xE7 && t.Len != 0xFFFF && rows.Any(x => x[i] is string s && s.Length > 4000)) t = TdsType.NVarChar(true);
            return t;
        }
        bool any = false, allLong = true, allNum = true, allDate = true, anyBlob = false, allGeo = true, big = false, longStr = false;
        foreach (var row in rows)
        {
            var v = row[i];
            if (v is DBNull || v == null) continue;
            any = true;
            if (v is long l) { if (l > int.MaxValue || l < int.MinValue) big = true; allDate = false; }
            else if (v is double) { allLong = false; allDate = false; }
            else if (v is string s) { allLong = false; allNum = false; if (!Conv.LooksLikeStoredDate(s)) allDate = false; if (s.Length > 4000) longStr = true; }
            else if (v is byte[] b) { anyBlob = true; allLong = false; allNum = false; allDate = false; if (!Geo.TryRead(b, out _)) allGeo = false; }
        }
        // A column with no specific declared type gets its type from the values it holds. All-NULL
        // columns become int, float or nvarchar by SQLite's reported type, and whole numbers
        // become int or bigint by range. So one expression can change type from one result to the
        // next, where SQL Server derives it from the expression.
        if (!any) return decl == "INTEGER" ? TdsType.IntN(4, "int") : decl == "REAL" ? TdsType.FromSqlName("float") : TdsType.NVarChar(false);
        if (anyBlob) return allGeo && rows.All(x => x[i] is byte[] or DBNull or null) ? TdsType.Geography() : TdsType.VarBinary(true); // geography worked out in the statement
        if (allLong) return big ? TdsType.IntN(8, "bigint") : TdsType.IntN(4, "int");
        if (allNum) return TdsType.FromSqlName("float");
        if (allDate) return TdsType.FromSqlName("datetime");
        return TdsType.NVarChar(longStr);
    }

    // ---------- transactions ----------
    public void BeginTran(TokenWriter w)
    {
        if (TranCount == 0)
        {
            // BEGIN IMMEDIATE takes SQLite's write lock at once, so another session's BEGIN
            // TRANSACTION waits or fails until this one ends. SQL Server lets transactions run
            // side by side and locks only what they touch.
            Raw("BEGIN IMMEDIATE");
            _tranId = Random.Shared.NextInt64(1, long.MaxValue);
            w.EnvChangeTran(8, _tranId, 0);
        }
        TranCount++;
    }

    public void CommitTran(TokenWriter w)
    {
        if (TranCount == 0) throw new TsqlException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount--;
        if (TranCount == 0)
        {
            Raw("COMMIT");
            w.EnvChangeTran(9, 0, _tranId);
            _srv.ReleaseLocks(this, true);
        }
    }

    public void RollbackTran(TokenWriter w)
    {
        if (TranCount == 0) throw new TsqlException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount = 0;
        Raw("ROLLBACK");
        w.EnvChangeTran(10, 0, _tranId);
        _srv.ReleaseLocks(this, true);
    }
}
