// Stand-in for Microsoft SQL Server (no SQL Server runs here): a TDS endpoint on 127.0.0.1 that
// System.Data.SqlClient talks to unchanged; the T-SQL it receives runs on SQLite (Microsoft.Data.Sqlite),
// one data file per database. Start: SqlServer --port 14330 --data <dir> --schema <folder or .sql file>
using System.Net;
using System.Net.Sockets;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed class Server
{
    public string Name = "SQLSTANDIN";
    public string DataDir;
    public string DefaultDatabase = "master";
    public bool Verbose, Mars = true;
    readonly List<(string file, string text)> _schema = new();
    readonly object _dbLock = new();
    readonly HashSet<string> _initialised = new(StringComparer.OrdinalIgnoreCase);

    public static int Main(string[] args)
    {
        var s = new Server();
        int port = 14330;
        var schema = new List<string>();
        var dbs = new List<string>();
        for (int i = 0; i < args.Length; i++)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[++i]); break;
                case "--data": s.DataDir = args[++i]; break;
                case "--schema": schema.Add(args[++i]); break;
                case "--database": dbs.Add(args[++i]); break;
                case "--verbose": s.Verbose = true; break;
                case "--no-mars": s.Mars = false; break;
                case "--exit-with": ExitWith(int.Parse(args[++i])); break;
                default: Console.Error.WriteLine("usage: SqlServer --port N --data DIR [--schema DIR|FILE]... [--database NAME]... [--verbose] [--no-mars] [--exit-with PID]"); return 2;
            }
        }
        s.DataDir ??= Path.Combine(Path.GetTempPath(), "sqlserver-standin");
        Directory.CreateDirectory(s.DataDir);
        foreach (var sc in schema)
        {
            var files = Directory.Exists(sc) ? Directory.GetFiles(sc, "*.sql").OrderBy(f => Path.GetFileName(f), StringComparer.Ordinal).ToArray() : new[] { sc };
            foreach (var f in files) s._schema.Add((f, File.ReadAllText(f)));
        }
        foreach (var db in dbs) { using var c = s.OpenDatabase(db, null); }
        var l = new TcpListener(IPAddress.Loopback, port);
        l.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{port} (data: {s.DataDir}, schema files: {s._schema.Count})");
        while (true)
        {
            var c = l.AcceptTcpClient();
            var conn = new TdsConnection(c, s);
            new Thread(conn.Run) { IsBackground = true }.Start();
        }
    }

    /// <summary>Ends the stand-in when the process that started it (a test run) is gone.</summary>
    static void ExitWith(int pid)
    {
        new Thread(() =>
        {
            while (true)
            {
                Thread.Sleep(1000);
                try { if (System.Diagnostics.Process.GetProcessById(pid).HasExited) Environment.Exit(0); }
                catch (ArgumentException) { Environment.Exit(0); }
            }
        }) { IsBackground = true }.Start();
    }

    public string FileOf(string db) => Path.Combine(DataDir, db.ToLowerInvariant() + ".db");

    /// <summary>Opens (creating on first use, with the schema) the SQLite file of a database.</summary>
    public SqliteConnection OpenDatabase(string db, Session session)
    {
        if (string.IsNullOrWhiteSpace(db) || db.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) throw new TsqlException(911, $"Database '{db}' does not exist.");
        lock (_dbLock)
        {
            var file = FileOf(db);
            bool isNew = !File.Exists(file) && !_initialised.Contains(db);
            var c = Connect(file, session);
            if (isNew)
            {
                _initialised.Add(db);
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, src TEXT); CREATE TABLE IF NOT EXISTS __seq(name TEXT PRIMARY KEY COLLATE NOCASE, nextval INTEGER, inc INTEGER); CREATE TABLE IF NOT EXISTS __types(name TEXT PRIMARY KEY COLLATE NOCASE, def TEXT);";
                    cmd.ExecuteNonQuery();
                }
                LoadSchema(db);
            }
            return c;
        }
    }

    SqliteConnection Connect(string file, Session session)
    {
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Pooling = false, DefaultTimeout = 30 }.ToString());
        c.Open();
        using (var cmd = c.CreateCommand())
        {
            cmd.CommandText = "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=30000; " +
                "CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, src TEXT); CREATE TABLE IF NOT EXISTS __seq(name TEXT PRIMARY KEY COLLATE NOCASE, nextval INTEGER, inc INTEGER); CREATE TABLE IF NOT EXISTS __types(name TEXT PRIMARY KEY COLLATE NOCASE, def TEXT);" +
                "CREATE TEMP VIEW \"sys.objects\" AS SELECT name COLLATE NOCASE AS name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'X' END AS type, rowid AS object_id FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\\_\\_%' ESCAPE '\\' UNION ALL SELECT name, 'P', -rowid FROM __procs;" +
                "CREATE TEMP VIEW \"sys.tables\" AS SELECT name COLLATE NOCASE AS name, rowid AS object_id FROM sqlite_master WHERE type = 'table' AND name NOT LIKE '\\_\\_%' ESCAPE '\\';" +
                "CREATE TEMP VIEW \"sys.views\" AS SELECT name COLLATE NOCASE AS name, rowid AS object_id FROM sqlite_master WHERE type = 'view';" +
                "CREATE TEMP VIEW \"sys.procedures\" AS SELECT name FROM __procs;" +
                "CREATE TEMP VIEW \"INFORMATION_SCHEMA.TABLES\" AS SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\\_\\_%' ESCAPE '\\' AND name <> 'sqlite_sequence';" +
                "CREATE TEMP VIEW \"INFORMATION_SCHEMA.COLUMNS\" AS SELECT 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, " +
                "replace(lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END), 'integer', 'int') AS DATA_TYPE, CASE WHEN p.\"notnull\" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, " +
                "CASE WHEN instr(p.type, '(') > 0 THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH, p.dflt_value AS COLUMN_DEFAULT " +
                "FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\';" +
                "CREATE TEMP TABLE \"sys.databases\"(name TEXT COLLATE NOCASE, database_id INTEGER);";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "INSERT INTO \"sys.databases\" VALUES ($n, $i)";
            var pn = cmd.Parameters.Add("$n", SqliteType.Text); var pi = cmd.Parameters.Add("$i", SqliteType.Integer);
            int id = 1;
            foreach (var n in new[] { "master", "tempdb", "model", "msdb" }.Concat(Directory.GetFiles(DataDir, "*.db").Select(Path.GetFileNameWithoutExtension)).Distinct(StringComparer.OrdinalIgnoreCase))
            { pn.Value = n; pi.Value = id++; cmd.ExecuteNonQuery(); }
        }
        if (session != null) Conv.Register(c, session);
        return c;
    }

    void LoadSchema(string db)
    {
        if (_schema.Count == 0) return;
        var s = new Session(this, db, "sa", "schema");
        try
        {
            foreach (var (file, text) in _schema)
            {
                foreach (var batch in Lexer.SplitGo(text))
                {
                    var w = new TokenWriter();
                    s.LastErrorMessage = null;
                    s.ExecuteBatch(batch, w, null, false);
                    var err = s.LastErrorMessage;
                    if (err != null) Console.Error.WriteLine($"schema {Path.GetFileName(file)} ({db}): {err}\n  in: {batch.Trim().Split('\n')[0]}");
                }
            }
        }
        finally { s.Dispose(); }
    }

    // ---------- application locks (sp_getapplock) ----------
    readonly Dictionary<string, (Session owner, bool tran, int count)> _locks = new(StringComparer.OrdinalIgnoreCase);

    public int GetAppLock(Session s, string res, bool tran, int timeoutMs)
    {
        var until = timeoutMs < 0 ? DateTime.MaxValue : DateTime.UtcNow.AddMilliseconds(timeoutMs);
        lock (_locks)
        {
            while (true)
            {
                if (!_locks.TryGetValue(res, out var l) || l.owner == s)
                {
                    _locks[res] = (s, tran, (l.owner == s ? l.count : 0) + 1);
                    return l.owner == s ? 1 : 0;
                }
                var left = until - DateTime.UtcNow;
                if (left <= TimeSpan.Zero) return -1;
                Monitor.Wait(_locks, left > TimeSpan.FromSeconds(1) ? TimeSpan.FromSeconds(1) : left);
            }
        }
    }

    public bool ReleaseAppLock(Session s, string res)
    {
        lock (_locks)
        {
            if (!_locks.TryGetValue(res, out var l) || l.owner != s) return false;
            if (l.count > 1) _locks[res] = (s, l.tran, l.count - 1); else _locks.Remove(res);
            Monitor.PulseAll(_locks);
            return true;
        }
    }

    public void ReleaseLocks(Session s, bool tranOnly)
    {
        lock (_locks)
        {
            foreach (var k in _locks.Where(x => x.Value.owner == s && (!tranOnly || x.Value.tran)).Select(x => x.Key).ToList()) _locks.Remove(k);
            Monitor.PulseAll(_locks);
        }
    }

    // ---------- BACKUP DATABASE ... TO DISK ----------
    public void Backup(string db, string path, SqliteConnection current)
    {
        if (Path.DirectorySeparatorChar == '/') path = path.Replace('\\', '/');
        var dir = Path.GetDirectoryName(path);
        if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
        if (File.Exists(path)) File.Delete(path);
        var c = current ?? Connect(FileOf(db), null);
        try
        {
            using var cmd = c.CreateCommand();
            cmd.CommandText = "VACUUM INTO $p";
            cmd.Parameters.AddWithValue("$p", path);
            cmd.ExecuteNonQuery();
        }
        finally { if (current == null) c.Dispose(); }
    }
}

