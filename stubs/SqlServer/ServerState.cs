// Stand-in for Microsoft SQL Server: what the server tells of itself, answered from what the stand-in has -
// sys.dm_exec_sessions / sys.dm_exec_requests / sys.dm_exec_sql_text (its own sessions and the batches they run; a
// session waiting on an application lock is blocked by the lock's owner), sys.dm_os_ring_buffers (a scheduler monitor
// record of its own process's CPU), sys.dm_os_process_memory and sys.configurations' max server memory (its own
// process's memory and the memory the runtime may use), sys.dm_os_wait_stats (it keeps no waits: an empty set),
// DBCC CHECKDB (SQLite's integrity check), DBCC SHRINKFILE (VACUUM of the data file, truncation of the write-ahead
// log), PARSENAME and the xml value() method.
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed partial class Session
{
    /// <summary>The batch a session runs now: its text, start, the process's CPU time then, and its handle.</summary>
    public sealed class Request { public string Text, Command; public DateTime Start; public TimeSpan Cpu; public byte[] Handle; }
    public volatile Request Current;
    public readonly DateTime LoginTime = DateTime.Now;
    public DateTime LastRequestStart = DateTime.Now, LastRequestEnd = DateTime.Now;
    /// <summary>The session whose application lock this session waits for (sp_getapplock), and since when.</summary>
    public volatile Session BlockedBy;
    public DateTime BlockedSince;

    sealed class RequestEnd : IDisposable
    {
        readonly Session _s;
        public RequestEnd(Session s) { _s = s; }
        public void Dispose() { _s.Current = null; _s.LastRequestEnd = DateTime.Now; }
    }

    /// <summary>Marks a client's batch or procedure call as the session's current request until disposed.</summary>
    IDisposable Begin(string text, string command = null)
    {
        text ??= "";
        var first = text.TrimStart().Split((char[])null, 2, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()?.ToUpperInvariant() ?? "";
        var r = new Request { Text = text, Start = DateTime.Now, Cpu = Environment.CpuUsage.TotalTime, Handle = SHA1.HashData(Encoding.Unicode.GetBytes(text)),
            Command = command ?? (first is "EXEC" or "EXECUTE" ? "EXECUTE" : first.TrimEnd(';')) };
        Current = r; LastRequestStart = r.Start;
        return new RequestEnd(this);
    }

    static readonly string[] StateTables = { "sys.dm_exec_sessions", "sys.dm_exec_requests", "sys.dm_exec_sql_text", "sys.dm_os_ring_buffers", "sys.dm_os_process_memory", "sys.dm_os_wait_stats", "sys.configurations" };
    const string StateDefs =
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_exec_sessions\"(session_id smallint, login_time datetime, host_name nvarchar(128), program_name nvarchar(128), login_name nvarchar(128), " +
        "status nvarchar(30), last_request_start_time datetime, last_request_end_time datetime, is_user_process bit, language nvarchar(128), date_first smallint, database_id smallint, open_transaction_count int);" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_exec_requests\"(session_id smallint, request_id int, start_time datetime, status nvarchar(30), command nvarchar(32), sql_handle varbinary(64), " +
        "database_id smallint, blocking_session_id smallint, wait_type nvarchar(60), wait_time int, open_transaction_count int, cpu_time int, total_elapsed_time int, language nvarchar(128), date_first smallint);" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_exec_sql_text\"(__handle varbinary(64), dbid smallint, objectid int, number smallint, encrypted bit, text nvarchar);" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_os_ring_buffers\"(ring_buffer_address varbinary(8), ring_buffer_type nvarchar(60), timestamp bigint, record nvarchar(3072));" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_os_process_memory\"(physical_memory_in_use_kb bigint, virtual_address_space_reserved_kb bigint, virtual_address_space_committed_kb bigint, memory_utilization_percentage int);" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.dm_os_wait_stats\"(wait_type nvarchar(60), waiting_tasks_count bigint, wait_time_ms bigint, max_wait_time_ms bigint, signal_wait_time_ms bigint);" +
        "CREATE TEMP TABLE IF NOT EXISTS \"sys.configurations\"(configuration_id int, name nvarchar(35), value int, minimum int, maximum int, value_in_use int, description nvarchar(255), is_dynamic bit, is_advanced bit);";

    /// <summary>Fills the server-state views a statement reads, as they are now.</summary>
    void FillServerState(string sql)
    {
        // Only the views the statement names in double quotes are rebuilt. sys.dm_os_wait_stats is
        // created and emptied but never filled, so it always reads as an empty set, whereas SQL
        // Server reports the waits it has accumulated.
        var used = StateTables.Where(t => sql.Contains("\"" + t + "\"")).ToList();
        if (used.Count == 0) return;
        Raw(StateDefs + string.Concat(used.Select(t => $"DELETE FROM temp.\"{t}\";")));
        _srv.FillDatabases(_c);
        using var cmd = _c.CreateCommand();
        void Insert(string table, params (string name, object value)[] values)
        {
            cmd.CommandText = $"INSERT INTO temp.\"{table}\" ({string.Join(", ", values.Select(v => v.name))}) VALUES ({string.Join(", ", values.Select(v => v.name == "database_id" || v.name == "dbid" ? $"(SELECT database_id FROM \"sys.databases\" WHERE name = ${v.name} COLLATE NOCASE)" : "$" + v.name))})";
            cmd.Parameters.Clear();
            foreach (var (name, value) in values) cmd.Parameters.AddWithValue("$" + name, value ?? DBNull.Value);
            cmd.ExecuteNonQuery();
        }
        var sessions = _srv.Sessions().Where(s => s.Kill != null || s == this).OrderBy(s => s.Spid).ToList();
        var now = DateTime.Now;
        var cpu = Environment.CpuUsage.TotalTime;
        foreach (var s in sessions)
        {
            var r = s.Current;
            var blocker = s.BlockedBy;
            // Only sessions with a client connection (Kill set) and the calling session are
            // listed, and each has is_user_process 1. SQL Server also lists its own system
            // sessions, with is_user_process 0.
            if (used.Contains("sys.dm_exec_sessions"))
                Insert("sys.dm_exec_sessions", ("session_id", s.Spid), ("login_time", Conv.DateText(s.LoginTime)), ("host_name", s.Host), ("program_name", s.App), ("login_name", s.User),
                    ("status", r == null ? "sleeping" : "running"), ("last_request_start_time", Conv.DateText(s.LastRequestStart)), ("last_request_end_time", Conv.DateText(s.LastRequestEnd)),
                    ("is_user_process", 1), ("language", s.Language), ("date_first", s.DateFirst), ("database_id", s.Database), ("open_transaction_count", s.TranCount));
            if (r == null) continue;
            if (used.Contains("sys.dm_exec_requests"))
                Insert("sys.dm_exec_requests", ("session_id", s.Spid), ("request_id", 0), ("start_time", Conv.DateText(r.Start)), ("status", s == this ? "running" : blocker != null ? "suspended" : "runnable"),
                    ("command", r.Command), ("sql_handle", r.Handle), ("database_id", s.Database), ("blocking_session_id", blocker?.Spid ?? 0), ("wait_type", blocker != null ? "LCK_M_X" : null),
                    ("wait_time", blocker != null ? (long)(now - s.BlockedSince).TotalMilliseconds : 0), ("open_transaction_count", s.TranCount),
                    ("cpu_time", (long)(cpu - r.Cpu).TotalMilliseconds), ("total_elapsed_time", (long)(now - r.Start).TotalMilliseconds), ("language", s.Language), ("date_first", s.DateFirst));
            if (used.Contains("sys.dm_exec_sql_text"))
            {
                cmd.CommandText = "SELECT 1 FROM temp.\"sys.dm_exec_sql_text\" WHERE __handle = $h";
                cmd.Parameters.Clear(); cmd.Parameters.AddWithValue("$h", r.Handle);
                if (cmd.ExecuteScalar() == null) Insert("sys.dm_exec_sql_text", ("__handle", r.Handle), ("dbid", s.Database), ("encrypted", 0), ("text", r.Text));
            }
        }
        using var proc = System.Diagnostics.Process.GetCurrentProcess();
        // One scheduler monitor record is built per query, its utilization measured since the
        // previous query through CpuSample, and it has no SystemIdle value. SQL Server keeps a
        // ring of such records, written at a regular interval.
        if (used.Contains("sys.dm_os_ring_buffers"))
        {
            var (id, utilization, ticks) = CpuSample(cpu);
            var record = $"<Record id=\"{id}\" type=\"RING_BUFFER_SCHEDULER_MONITOR\" time=\"{ticks}\"><SchedulerMonitorEvent><SystemHealth><ProcessUtilization>{utilization}</ProcessUtilization>" +
                $"<UserModeTime>{proc.UserProcessorTime.Ticks}</UserModeTime><KernelModeTime>{proc.PrivilegedProcessorTime.Ticks}</KernelModeTime></SystemHealth></SchedulerMonitorEvent></Record>";
            Insert("sys.dm_os_ring_buffers", ("ring_buffer_type", "RING_BUFFER_SCHEDULER_MONITOR"), ("timestamp", ticks), ("record", record));
        }
        if (used.Contains("sys.dm_os_process_memory"))
            Insert("sys.dm_os_process_memory", ("physical_memory_in_use_kb", proc.WorkingSet64 / 1024), ("virtual_address_space_reserved_kb", proc.VirtualMemorySize64 / 1024),
                ("virtual_address_space_committed_kb", proc.PrivateMemorySize64 / 1024),
                ("memory_utilization_percentage", proc.PrivateMemorySize64 > 0 ? Math.Min(100, proc.WorkingSet64 * 100 / proc.PrivateMemorySize64) : 100));
        if (used.Contains("sys.configurations"))
        {
            // max server memory is reported as the memory the .NET runtime sees as available, in
            // MB, for both value and value_in_use. In SQL Server it is a setting whose default is
            // 2147483647.
            long maxMb = GC.GetGCMemoryInfo().TotalAvailableMemoryBytes / (1024 * 1024);
            Insert("sys.configurations", ("configuration_id", 1544), ("name", "max server memory (MB)"), ("value", maxMb), ("minimum", 128), ("maximum", int.MaxValue), ("value_in_use", maxMb),
                ("description", "Maximum size of server memory (MB)"), ("is_dynamic", 1), ("is_advanced", 1));
        }
    }

    static readonly object CpuLock = new();
    static long _ringId;
    static (DateTime wall, TimeSpan cpu) _lastCpu;

    /// <summary>The process's CPU share (percent of all processors) since the previous record, or since the start.</summary>
    static (long id, long utilization, long ticks) CpuSample(TimeSpan cpu)
    {
        lock (CpuLock)
        {
            var now = DateTime.Now;
            if (_lastCpu.wall == default) { using var p = System.Diagnostics.Process.GetCurrentProcess(); _lastCpu = (p.StartTime, TimeSpan.Zero); }
            var wall = (now - _lastCpu.wall).TotalMilliseconds * Environment.ProcessorCount;
            long utilization = wall > 0 ? Math.Clamp((long)Math.Round((cpu - _lastCpu.cpu).TotalMilliseconds * 100 / wall), 0, 100) : 0;
            _lastCpu = (now, cpu);
            return (++_ringId, utilization, Environment.TickCount64);
        }
    }

    // ---------- DBCC CHECKDB [(db)] [WITH NO_INFOMSGS], DBCC SHRINKFILE (name | file_id [, target MB]) ----------
    void Dbcc(List<Tok> toks, Frame f, TokenWriter w)
    {
        var what = toks.Count > 1 ? toks[1].U : "";
        var args = new List<List<Tok>>();
        int i = 2;
        if (i < toks.Count && toks[i].Kind == K.LP)
        {
            int depth = 0, st = i + 1;
            for (; i < toks.Count; i++) { if (toks[i].Kind == K.LP) depth++; else if (toks[i].Kind == K.RP && --depth == 0) break; }
            args = Parser.SplitCommas(toks.GetRange(st, Math.Min(i, toks.Count) - st));
        }
        bool noInfo = toks.Any(t => t.Is("NO_INFOMSGS"));
        object Arg(int k) => k >= args.Count ? null : args[k].Count == 1 && args[k][0].Kind is K.Word or K.QIdent ? args[k][0].Text : Eval(args[k], f);
        byte done = f.InProc ? (byte)0xFF : (byte)0xFD;
        switch (what)
        {
            case "CHECKDB":
                {
                    var a = Arg(0);
                    var db = a == null || a is long l && l == 0 ? Database : Conv.ToText(a);
                    if (!_srv.DatabaseExists(db)) throw new TsqlException(2520, $"Could not find database '{db}'. The database either does not exist, or was dropped before a statement tried to use it. Verify if the database exists by querying the sys.databases catalog view.");
                    var findings = new List<string>();
                    using (var other = string.Equals(db, Database, StringComparison.OrdinalIgnoreCase) ? null : _srv.OpenDatabase(db, null))
                    using (var cmd = (other ?? _c).CreateCommand())
                    {
                        cmd.CommandText = "PRAGMA integrity_check";
                        using var r = cmd.ExecuteReader();
                        while (r.Read()) if (r.GetString(0) != "ok") findings.Add(r.GetString(0));
                    }
                    if (findings.Count > 0)
                    {
                        if (_tryDepth == 0) foreach (var x in findings) w.Error(8939, 16, $"Table error: {x}", _srv.Name);
                        // Allocation errors are always reported as 0. Only SQLite's integrity
                        // check runs, and each line it returns other than ok counts as one
                        // consistency error.
                        throw new TsqlException(8989, $"CHECKDB found 0 allocation errors and {findings.Count} consistency errors in database '{db}'.");
                    }
                    if (!noInfo) w.Info(8989, 0, $"CHECKDB found 0 allocation errors and 0 consistency errors in database '{db}'.", _srv.Name);
                    break;
                }
            case "SHRINKFILE":
                {
                    var file = Arg(0);
                    int fileId = file is long id ? (int)id : string.Equals(Conv.ToText(file), Database, StringComparison.OrdinalIgnoreCase) ? 1 : string.Equals(Conv.ToText(file), Database + "_log", StringComparison.OrdinalIgnoreCase) ? 2 : 0;
                    if (fileId is not (1 or 2)) throw new TsqlException(8985, $"Could not locate file '{Conv.ToText(file)}' for database '{Database}' in sys.database_files. The file either does not exist, or was dropped.");
                    var data = _srv.FileOf(Database);
                    static long Pages(string path) => File.Exists(path) ? (new FileInfo(path).Length + 8191) / 8192 : 0;
                    // the data file down to its used pages (not below the target); the log is emptied into the data file
                    if (fileId == 1 && !(Arg(1) is long mb && mb * 128 >= Pages(data))) Raw("VACUUM");
                    Raw("PRAGMA wal_checkpoint(TRUNCATE)");
                    long used;
                    using (var cmd = _c.CreateCommand())
                    {
                        cmd.CommandText = "SELECT (page_count - freelist_count) * page_size FROM pragma_page_count(), pragma_freelist_count(), pragma_page_size()";
                        used = fileId == 1 ? (Conv.ToLong(cmd.ExecuteScalar()) + 8191) / 8192 : Pages(data + "-wal");
                        cmd.CommandText = "SELECT database_id FROM \"sys.databases\" WHERE name = $n COLLATE NOCASE";
                        cmd.Parameters.AddWithValue("$n", Database);
                        _srv.FillDatabases(_c);
                        var cols = new[] { "DbId", "FileId", "CurrentSize", "MinimumSize", "UsedPages", "EstimatedPages" }.Select(n => (n, n == "DbId" ? TdsType.IntN(2, "smallint") : TdsType.IntN(4, "int"))).ToList();
                        SendTable(cols, new List<object[]> { new object[] { Conv.ToLong(cmd.ExecuteScalar()), (long)fileId, Pages(fileId == 1 ? data : data + "-wal"), used, used, used } }, w, done);
                    }
                    break;
                }
            // DBCC commands other than CHECKDB and SHRINKFILE raise error 2526 here, though SQL
            // Server accepts many more.
            default: throw new TsqlException(2526, $"Incorrect DBCC statement. Check the documentation for the correct DBCC syntax and options.");
        }
        if (!noInfo) w.Info(2528, 0, "DBCC execution completed. If DBCC printed error messages, contact your system administrator.", _srv.Name);
        w.Done(done, 0, 0, 0);
    }

    /// <summary>PARSENAME(name, part): part 1 object, 2 schema, 3 database, 4 server of a name of up to four parts
    /// ([..] or ".." quoted); NULL when the part is not there or the name is no such name.</summary>
    public static string ParseName(object name, object part)
    {
        if (name is null or DBNull || part is null or DBNull) return null;
        var s = Conv.ToText(name);
        var parts = new List<string>();
        int i = 0;
        while (true)
        {
            var sb = new StringBuilder();
            if (i < s.Length && s[i] is '[' or '"')
            {
                char close = s[i] == '[' ? ']' : '"';
                for (i++; ; i++)
                {
                    if (i >= s.Length) return null;
                    if (s[i] != close) { sb.Append(s[i]); continue; }
                    if (i + 1 < s.Length && s[i + 1] == close) { sb.Append(close); i++; continue; }
                    i++; break;
                }
                if (i < s.Length && s[i] != '.') return null;
            }
            else while (i < s.Length && s[i] != '.') sb.Append(s[i++]);
            if (sb.Length > 128) return null;
            parts.Add(sb.ToString());
            if (i >= s.Length) break;
            i++;
        }
        long n = Conv.ToLong(part);
        if (parts.Count > 4 || n < 1 || n > parts.Count) return null;
        var p = parts[parts.Count - (int)n];
        return p.Length == 0 ? null : p;
    }

    /// <summary>xml.value(XQuery, type) before its conversion: the text of the first node (or the value) the path gives.</summary>
    public static string XmlValue(object xml, object path)
    {
        if (xml is null or DBNull || path is null or DBNull) return null;
        // The path is evaluated as XPath 1.0 on an XDocument, not as XQuery, and the first node is
        // taken. SQL Server requires the path given to value() to be a singleton and raises an
        // error otherwise.
        var r = XDocument.Parse(Conv.ToText(xml)).XPathEvaluate(Conv.ToText(path));
        if (r is System.Collections.IEnumerable items and not string)
            return items.Cast<object>().Select(x => x switch { XElement e => e.Value, XAttribute a => a.Value, XText t => t.Value, _ => x.ToString() }).FirstOrDefault();
        return r is double d ? d.ToString(System.Globalization.CultureInfo.InvariantCulture) : r is bool b ? (b ? "1" : "0") : r?.ToString();
    }
}
