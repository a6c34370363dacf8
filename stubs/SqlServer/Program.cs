// Stand-in for Microsoft SQL Server (no SQL Server runs here): a TDS endpoint on 127.0.0.1 that
// System.Data.SqlClient talks to unchanged; the T-SQL it receives runs on SQLite (Microsoft.Data.Sqlite),
// one data file per database. A database is there when it was named with --database, made by CREATE DATABASE
// or RESTORE, or its data file is in --data (and master, tempdb, model, msdb); a login to any other is refused
// (4060). BACKUP writes a copy of the data file, RESTORE reads it back; sessions are listed by sp_who. geography is
// kept in SQL Server's serialization; its geometry work is handed on to NetTopologySuite and GeographicLib (Geo.cs);
// hierarchyid in SQL Server's binary form, made and read by Microsoft.SqlServer.Types (Hier.cs).
// Start: SqlServer --port 14330 --data <dir> --schema <folder or .sql file> [--database <db>]
using System.Net;
using System.Net.Sockets;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

/// <summary>
/// Answers SQL Server clients over TDS in one process, with each database kept as a SQLite file in
/// the data directory rather than in SQL Server's own data and log files. Main reads the options,
/// loads the schema scripts and gives each accepted socket its own thread, while OpenDatabase opens
/// a database's SQLite connection, on which Connect lays views and tables shaped like SQL Server's
/// catalog. The database sets are guarded by _dbLock, and application locks are shared by all
/// sessions through _locks. The transaction log that the catalog reports is the SQLite write-ahead
/// log.
/// </summary>
public sealed class Server
{
    public string Name = "SQLSTANDIN";
    public string DataDir;
    public string DefaultDatabase = "master";
    public bool Verbose, Mars = true;
    readonly List<(string file, string text)> _schema = new();
    readonly object _dbLock = new();
    readonly HashSet<string> _initialised = new(StringComparer.OrdinalIgnoreCase);
    static readonly string[] SystemDatabases = { "master", "tempdb", "model", "msdb" };
    readonly HashSet<string> _known = new(StringComparer.OrdinalIgnoreCase);      // --database, CREATE DATABASE, RESTORE
    readonly HashSet<string> _singleUser = new(StringComparer.OrdinalIgnoreCase); // ALTER DATABASE ... SET SINGLE_USER
    readonly List<Session> _sessions = new();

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
        foreach (var db in dbs) { lock (s._dbLock) s._known.Add(db); using var c = s.OpenDatabase(db, null); }
        // Only the loopback address is bound, so unlike SQL Server, no other machine can connect.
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

    public string FileOf(string db) => Path.GetFullPath(Path.Combine(DataDir, db.ToLowerInvariant() + ".db"));

    static bool ValidName(string db) => !string.IsNullOrWhiteSpace(db) && db.IndexOfAny(Path.GetInvalidFileNameChars()) < 0;

    public bool DatabaseExists(string db) =>
        ValidName(db) && (SystemDatabases.Contains(db, StringComparer.OrdinalIgnoreCase) || _known.Contains(db) || File.Exists(FileOf(db)));

    /// <summary>Opens (creating on first use, with the schema) the SQLite file of an existing database.</summary>
    public SqliteConnection OpenDatabase(string db, Session session)
    {
        lock (_dbLock)
        {
            if (!DatabaseExists(db)) throw new TsqlException(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
            if (session != null && _singleUser.Contains(db) && Sessions().Any(x => x != session && string.Equals(x.Database, db, StringComparison.OrdinalIgnoreCase)))
                throw new TsqlException(924, $"Database '{db}' is already open and can only have one user at a time.", 14);
            var file = FileOf(db);
            bool isNew = !File.Exists(file) && !_initialised.Contains(db);
            var c = Connect(db, session);
            if (isNew)
            {
                _initialised.Add(db);
                LoadSchema(db);
            }
            return c;
        }
    }

    /// <summary>CREATE DATABASE: a new data file with the schema.</summary>
    public void CreateDatabase(string db)
    {
        lock (_dbLock)
        {
            if (!ValidName(db)) throw new TsqlException(102, $"Incorrect syntax near '{db}'.", 15);
            if (DatabaseExists(db)) throw new TsqlException(1801, $"Database '{db}' already exists. Choose a different database name.");
            _known.Add(db);
            using var c = OpenDatabase(db, null);
        }
    }

    /// <summary>
    /// Unlike SQL Server, every object here lies in the single schema dbo (schema_id 1), and
    /// sys.schemas lists only that one. Object ids are SQLite rowids: negative for procedures, and
    /// 500000000 plus the first row id for foreign keys. Every table with a primary key shows it as
    /// clustered index 1, whether or not it was declared clustered.
    /// </summary>
    const string CatalogViews =
        "CREATE TABLE IF NOT EXISTS __procs(name TEXT PRIMARY KEY COLLATE NOCASE, src TEXT); CREATE TABLE IF NOT EXISTS __seq(name TEXT PRIMARY KEY COLLATE NOCASE, nextval INTEGER, inc INTEGER); CREATE TABLE IF NOT EXISTS __types(name TEXT PRIMARY KEY COLLATE NOCASE, def TEXT);" +
        // foreign keys as CREATE/ALTER TABLE declared them (SQLite keeps no names for them): one row per column pair
        "CREATE TABLE IF NOT EXISTS __fks(id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE, ord INTEGER, tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, ref_tbl TEXT COLLATE NOCASE, ref_col TEXT COLLATE NOCASE, on_delete TEXT, on_update TEXT);" +
        "CREATE TEMP VIEW \"sys.schemas\" AS SELECT 1 AS schema_id, 'dbo' AS name, 1 AS principal_id;" +
        "CREATE TEMP VIEW \"sys.foreign_keys\" AS SELECT f.name COLLATE NOCASE AS name, 500000000 + min(f.id) AS object_id, 1 AS schema_id, 'F' AS type, 'FOREIGN_KEY_CONSTRAINT' AS type_desc, " +
        "(SELECT rowid FROM sqlite_master WHERE type = 'table' AND name = f.tbl COLLATE NOCASE) AS parent_object_id, (SELECT rowid FROM sqlite_master WHERE type = 'table' AND name = f.ref_tbl COLLATE NOCASE) AS referenced_object_id, " +
        "CASE f.on_delete WHEN 'CASCADE' THEN 1 WHEN 'SET_NULL' THEN 2 WHEN 'SET_DEFAULT' THEN 3 ELSE 0 END AS delete_referential_action, f.on_delete AS delete_referential_action_desc, " +
        "CASE f.on_update WHEN 'CASCADE' THEN 1 WHEN 'SET_NULL' THEN 2 WHEN 'SET_DEFAULT' THEN 3 ELSE 0 END AS update_referential_action, f.on_update AS update_referential_action_desc, 0 AS is_disabled, 0 AS is_not_trusted " +
        "FROM __fks f GROUP BY f.name;" +
        "CREATE TEMP VIEW \"sys.foreign_key_columns\" AS SELECT 500000000 + (SELECT min(g.id) FROM __fks g WHERE g.name = f.name) AS constraint_object_id, f.ord AS constraint_column_id, " +
        "(SELECT rowid FROM sqlite_master WHERE type = 'table' AND name = f.tbl COLLATE NOCASE) AS parent_object_id, (SELECT p.cid + 1 FROM pragma_table_xinfo(f.tbl) p WHERE p.name = f.col COLLATE NOCASE) AS parent_column_id, " +
        "(SELECT rowid FROM sqlite_master WHERE type = 'table' AND name = f.ref_tbl COLLATE NOCASE) AS referenced_object_id, (SELECT p.cid + 1 FROM pragma_table_xinfo(f.ref_tbl) p WHERE p.name = f.ref_col COLLATE NOCASE) AS referenced_column_id " +
        "FROM __fks f;" +
        "CREATE TEMP VIEW \"sys.objects\" AS SELECT name COLLATE NOCASE AS name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'X' END AS type, rowid AS object_id, 1 AS schema_id, 0 AS parent_object_id FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\\_\\_%' ESCAPE '\\' " +
        "UNION ALL SELECT name, 'P', -rowid, 1, 0 FROM __procs UNION ALL SELECT name, 'F', object_id, 1, parent_object_id FROM \"sys.foreign_keys\";" +
        "CREATE TEMP VIEW \"sys.tables\" AS SELECT name COLLATE NOCASE AS name, rowid AS object_id, 1 AS schema_id FROM sqlite_master WHERE type = 'table' AND name NOT LIKE '\\_\\_%' ESCAPE '\\';" +
        "CREATE TEMP VIEW \"sys.views\" AS SELECT name COLLATE NOCASE AS name, rowid AS object_id, 1 AS schema_id FROM sqlite_master WHERE type = 'view';" +
        "CREATE TEMP VIEW \"sys.procedures\" AS SELECT name FROM __procs;" +
        "CREATE TEMP VIEW sysobjects AS SELECT name, type AS xtype, object_id AS id FROM \"sys.objects\";" +
        // columns, primary keys and indexes as SQLite holds them; an IDENTITY column is SQLite's INTEGER PRIMARY KEY AUTOINCREMENT
        "CREATE TEMP VIEW \"sys.columns\" AS SELECT m.rowid AS object_id, p.name COLLATE NOCASE AS name, p.cid + 1 AS column_id, " +
        "CASE WHEN p.\"notnull\" OR p.pk > 0 THEN 0 ELSE 1 END AS is_nullable, CASE WHEN p.pk = 1 AND p.type = 'INTEGER' AND m.sql LIKE '%AUTOINCREMENT%' THEN 1 ELSE 0 END AS is_identity, " +
        "CASE WHEN p.hidden IN (2, 3) THEN 1 ELSE 0 END AS is_computed " +
        "FROM sqlite_master m JOIN pragma_table_xinfo(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND m.name NOT LIKE 'sqlite\\_%' ESCAPE '\\' AND p.hidden <> 1;" +
        "CREATE TEMP VIEW \"sys.indexes\" AS " +
        "SELECT m.rowid AS object_id, 'PK_' || m.name AS name, 1 AS index_id, 1 AS type, 'CLUSTERED' AS type_desc, 1 AS is_unique, 1 AS is_primary_key, 0 AS is_unique_constraint " +
        "FROM sqlite_master m WHERE m.type = 'table' AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND m.name NOT LIKE 'sqlite\\_%' ESCAPE '\\' AND EXISTS (SELECT 1 FROM pragma_table_info(m.name) p WHERE p.pk > 0) " +
        "UNION ALL SELECT m.rowid, NULL, 0, 0, 'HEAP', 0, 0, 0 " +
        "FROM sqlite_master m WHERE m.type = 'table' AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND m.name NOT LIKE 'sqlite\\_%' ESCAPE '\\' AND NOT EXISTS (SELECT 1 FROM pragma_table_info(m.name) p WHERE p.pk > 0) " +
        "UNION ALL SELECT m.rowid, il.name, il.seq + 2, 2, 'NONCLUSTERED', il.\"unique\", 0, CASE il.origin WHEN 'u' THEN 1 ELSE 0 END " +
        "FROM sqlite_master m JOIN pragma_index_list(m.name) il WHERE m.type = 'table' AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND il.origin <> 'pk';" +
        "CREATE TEMP VIEW \"sys.index_columns\" AS " +
        "SELECT m.rowid AS object_id, 1 AS index_id, p.pk AS index_column_id, p.cid + 1 AS column_id, p.pk AS key_ordinal, 0 AS is_descending_key, 0 AS is_included_column " +
        "FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND p.pk > 0 " +
        "UNION ALL SELECT m.rowid, il.seq + 2, ii.seqno + 1, ii.cid + 1, ii.seqno + 1, 0, 0 " +
        "FROM sqlite_master m JOIN pragma_index_list(m.name) il JOIN pragma_index_info(il.name) ii WHERE m.type = 'table' AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND il.origin <> 'pk';" +
        "CREATE TEMP VIEW \"INFORMATION_SCHEMA.TABLES\" AS SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\\_\\_%' ESCAPE '\\' AND name <> 'sqlite_sequence';" +
        "CREATE TEMP VIEW \"INFORMATION_SCHEMA.COLUMNS\" AS SELECT 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, " +
        "replace(lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END), 'integer', 'int') AS DATA_TYPE, CASE WHEN p.\"notnull\" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, " +
        "CASE WHEN instr(p.type, '(') > 0 THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH, p.dflt_value AS COLUMN_DEFAULT " +
        "FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE '\\_\\_%' ESCAPE '\\';" +
        "CREATE TEMP TABLE \"sys.databases\"(name TEXT COLLATE NOCASE, database_id INTEGER);" +
        // the files of every database (its SQLite data file and write-ahead log) and the volumes they lie on
        "CREATE TEMP TABLE \"sys.master_files\"(database_id INTEGER, file_id INTEGER, type INTEGER, type_desc TEXT, data_space_id INTEGER, name TEXT COLLATE NOCASE, physical_name TEXT, " +
        "state INTEGER, state_desc TEXT, size INTEGER, max_size INTEGER, growth INTEGER, is_percent_growth INTEGER, is_read_only INTEGER);" +
        "CREATE TEMP TABLE \"sys.dm_os_volume_stats\"(database_id INTEGER, file_id INTEGER, volume_mount_point TEXT, volume_id TEXT, logical_volume_name TEXT, file_system_type TEXT, " +
        "total_bytes INTEGER, available_bytes INTEGER, is_read_only INTEGER);" +
        // the files of this database: the SQLite data file and its write-ahead log
        "CREATE TEMP TABLE sysfiles(fileid INTEGER, groupid INTEGER, size INTEGER, maxsize INTEGER, growth INTEGER, status INTEGER, perf INTEGER, name TEXT COLLATE NOCASE, filename TEXT);" +
        "CREATE TEMP VIEW \"sys.sysfiles\" AS SELECT * FROM sysfiles;" +
        "CREATE TEMP VIEW \"sys.database_files\" AS SELECT fileid AS file_id, CASE groupid WHEN 0 THEN 1 ELSE 0 END AS type, CASE groupid WHEN 0 THEN 'LOG' ELSE 'ROWS' END AS type_desc, name, filename AS physical_name, size, maxsize AS max_size, growth FROM sysfiles;";

    SqliteConnection Connect(string db, Session session)
    {
        var file = FileOf(db);
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Pooling = false, DefaultTimeout = 30 }.ToString());
        c.Open();
        // a double-quoted name that no column answers is refused (SQL Server's 207), not read as a string literal
        SQLitePCL.raw.sqlite3_db_config(c.Handle, SQLitePCL.raw.SQLITE_DBCONFIG_DQS_DML, 0, out int _);
        SQLitePCL.raw.sqlite3_db_config(c.Handle, SQLitePCL.raw.SQLITE_DBCONFIG_DQS_DDL, 0, out int _);
        using (var cmd = c.CreateCommand())
        {
            cmd.CommandText = "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=30000; " + CatalogViews;
            cmd.ExecuteNonQuery();
            // The second sysfiles row, shown as the log file, is SQLite's write-ahead log and not
            // a SQL Server transaction log.
            cmd.CommandText = "INSERT INTO sysfiles VALUES (1, 1, $s1, -1, 8192, 2, 0, $n1, $f1), (2, 0, $s2, 268435456, 10, 66, 0, $n2, $f2)";
            long Pages(string f) => File.Exists(f) ? (new FileInfo(f).Length + 8191) / 8192 : 0;
            cmd.Parameters.AddWithValue("$n1", db); cmd.Parameters.AddWithValue("$f1", file); cmd.Parameters.AddWithValue("$s1", Pages(file));
            cmd.Parameters.AddWithValue("$n2", db + "_log"); cmd.Parameters.AddWithValue("$f2", file + "-wal"); cmd.Parameters.AddWithValue("$s2", Pages(file + "-wal"));
            cmd.ExecuteNonQuery();
        }
        FillDatabases(c);
        if (session != null) Conv.Register(c, session);
        return c;
    }

    /// <summary>sys.databases of a connection (the system databases and every data file in --data), sys.master_files (the
    /// data file and write-ahead log of each database that has its file, sizes in 8 KB pages) and sys.dm_os_volume_stats
    /// (the volume each of those files lies on).</summary>
    public void FillDatabases(SqliteConnection c)
    {
        using var cmd = c.CreateCommand();
        cmd.CommandText = "DELETE FROM \"sys.databases\"; DELETE FROM \"sys.master_files\"; DELETE FROM \"sys.dm_os_volume_stats\"";
        cmd.ExecuteNonQuery();
        cmd.CommandText = "INSERT INTO \"sys.databases\" VALUES ($n, $i)";
        var pn = cmd.Parameters.Add("$n", SqliteType.Text); var pi = cmd.Parameters.Add("$i", SqliteType.Integer);
        using var mf = c.CreateCommand();
        mf.CommandText = "INSERT INTO \"sys.master_files\" VALUES ($i, $f, $t, CASE $t WHEN 0 THEN 'ROWS' ELSE 'LOG' END, 1 - $t, $n, $p, 0, 'ONLINE', $s, " +
            "CASE $t WHEN 0 THEN -1 ELSE 268435456 END, CASE $t WHEN 0 THEN 8192 ELSE 10 END, $t, 0); " +
            "INSERT INTO \"sys.dm_os_volume_stats\" VALUES ($i, $f, $vm, $vm, $vl, $vt, $vs, $va, 0)";
        foreach (var x in new[] { "$i", "$f", "$t", "$n", "$p", "$s", "$vm", "$vl", "$vt", "$vs", "$va" }) mf.Parameters.AddWithValue(x, DBNull.Value);
        DriveInfo[] drives = null;
        int id = 1;
        // Database ids come from the position in this list: master 1, tempdb 2, model 3, msdb 4,
        // then the data files in name order. Adding a file can therefore renumber the ones after
        // it, whereas SQL Server keeps the database_id a database got when it was made.
        foreach (var n in SystemDatabases.Concat(Directory.GetFiles(DataDir, "*.db").Select(Path.GetFileNameWithoutExtension).OrderBy(x => x, StringComparer.Ordinal)).Distinct(StringComparer.OrdinalIgnoreCase))
        {
            pn.Value = n; pi.Value = id; cmd.ExecuteNonQuery();
            var file = FileOf(n);
            if (File.Exists(file))
            {
                drives ??= DriveInfo.GetDrives();
                var drive = drives.Where(d => file.StartsWith(d.RootDirectory.FullName, StringComparison.Ordinal)).OrderByDescending(d => d.RootDirectory.FullName.Length).FirstOrDefault();
                object vm = DBNull.Value, vl = DBNull.Value, vt = DBNull.Value, vs = DBNull.Value, va = DBNull.Value;
                try { if (drive != null) { vm = drive.RootDirectory.FullName; vl = drive.VolumeLabel; vt = drive.DriveFormat; vs = drive.TotalSize; va = drive.AvailableFreeSpace; } }
                catch (Exception ex) when (ex is IOException or UnauthorizedAccessException) { }
                mf.Parameters["$vm"].Value = vm; mf.Parameters["$vl"].Value = vl; mf.Parameters["$vt"].Value = vt; mf.Parameters["$vs"].Value = vs; mf.Parameters["$va"].Value = va;
                foreach (var (fileId, type, path, name) in new[] { (1, 0, file, n), (2, 1, file + "-wal", n + "_log") })
                {
                    mf.Parameters["$i"].Value = id; mf.Parameters["$f"].Value = fileId; mf.Parameters["$t"].Value = type; mf.Parameters["$n"].Value = name; mf.Parameters["$p"].Value = path;
                    mf.Parameters["$s"].Value = File.Exists(path) ? (new FileInfo(path).Length + 8191) / 8192 : 0;
                    mf.ExecuteNonQuery();
                }
            }
            id++;
        }
    }

    void LoadSchema(string db)
    {
        // A new user database gets the objects of the --schema scripts rather than a copy of
        // model, as CREATE DATABASE makes in SQL Server.
        if (_schema.Count == 0 || SystemDatabases.Contains(db, StringComparer.OrdinalIgnoreCase)) return; // master, tempdb … hold no program tables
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

    /// <summary>
    /// Every application lock here is exclusive, since there is no lock mode. It returns 0 for a
    /// new grant, 1 when this session already holds the resource and -1 on timeout, whereas SQL
    /// Server returns 1 for a grant made after waiting.
    /// </summary>
    public int GetAppLock(Session s, string res, bool tran, int timeoutMs)
    {
        var until = timeoutMs < 0 ? DateTime.MaxValue : DateTime.UtcNow.AddMilliseconds(timeoutMs);
        lock (_locks)
        {
            while (true)
            {
                if (!_locks.TryGetValue(res, out var l) || l.owner == s)
                {
                    s.BlockedBy = null;
                    _locks[res] = (s, tran, (l.owner == s ? l.count : 0) + 1);
                    return l.owner == s ? 1 : 0;
                }
                var left = until - DateTime.UtcNow;
                if (left <= TimeSpan.Zero) { s.BlockedBy = null; return -1; }
                if (s.BlockedBy == null) s.BlockedSince = DateTime.Now;
                s.BlockedBy = l.owner; // sys.dm_exec_requests' blocking_session_id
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

    // ---------- sessions (sp_who, KILL, single-user mode) ----------
    public void Register(Session s) { lock (_sessions) _sessions.Add(s); }
    public void Unregister(Session s) { lock (_sessions) _sessions.Remove(s); }
    public List<Session> Sessions() { lock (_sessions) return _sessions.ToList(); }

    public void Kill(int spid, Session by)
    {
        if (spid == by.Spid) throw new TsqlException(6104, "Cannot use KILL to kill your own process.");
        var s = Sessions().FirstOrDefault(x => x.Spid == spid && x.Kill != null) ?? throw new TsqlException(6106, $"Process ID {spid} is not an active process ID.");
        s.Terminate();
    }

    /// <summary>ALTER DATABASE ... SET SINGLE_USER | RESTRICTED_USER | MULTI_USER [WITH ROLLBACK IMMEDIATE | NO_WAIT].</summary>
    public void SetUserAccess(string db, string access, bool rollback, Session by)
    {
        // RESTRICTED_USER here only ends or refuses the other sessions and records nothing, so
        // later logins are not limited as in SQL Server. When rollback is false and others are in
        // the database, this fails at once with 5070, where SQL Server without a termination
        // clause waits for them to leave.
        lock (_dbLock)
        {
            if (!DatabaseExists(db)) throw new TsqlException(5011, $"User does not have permission to alter database '{db}', the database does not exist, or the database is not in a state that allows access checks.", 14);
            if (access == "MULTI_USER") { _singleUser.Remove(db); return; }
            var others = Sessions().Where(x => x != by && x.Kill != null && string.Equals(x.Database, db, StringComparison.OrdinalIgnoreCase)).ToList();
            if (others.Count > 0 && !rollback) throw new TsqlException(5070, $"Database state cannot be changed while other users are using the database '{db}'");
            foreach (var o in others) o.Terminate();
            if (access == "SINGLE_USER") _singleUser.Add(db);
        }
    }

    // ---------- BACKUP DATABASE ... TO DISK / RESTORE ... FROM DISK ----------
    static string LocalPath(string path) => Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;

    /// <summary>A copy of the data file (VACUUM INTO) that names the database it came from.</summary>
    public void Backup(string db, string path, SqliteConnection current)
    {
        if (!DatabaseExists(db)) throw new TsqlException(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        var given = path;
        path = LocalPath(path);
        var dir = Path.GetDirectoryName(path);
        if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
            throw new TsqlException(3201, $"Cannot open backup device '{given}'. Operating system error 3(The system cannot find the path specified.).");
        // A file already at the path is replaced, whereas SQL Server's BACKUP by default appends a
        // new backup set to the media it finds there.
        if (File.Exists(path)) File.Delete(path);
        var c = current ?? Connect(db, null);
        try
        {
            using var cmd = c.CreateCommand();
            cmd.CommandText = "VACUUM INTO $p";
            cmd.Parameters.AddWithValue("$p", path);
            cmd.ExecuteNonQuery();
        }
        finally { if (current == null) c.Dispose(); }
        using var b = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path, Pooling = false }.ToString());
        b.Open();
        using var w = b.CreateCommand();
        w.CommandText = "CREATE TABLE __backup(database_name TEXT, physical_name TEXT, backup_finish_date TEXT); INSERT INTO __backup VALUES ($d, $f, $t)";
        w.Parameters.AddWithValue("$d", db); w.Parameters.AddWithValue("$f", FileOf(db)); w.Parameters.AddWithValue("$t", Conv.DateText(DateTime.Now));
        w.ExecuteNonQuery();
    }

    /// <summary>The database a backup file holds and the data file it was taken from.</summary>
    public (string db, string file) BackupSet(string path)
    {
        path = LocalPath(path);
        if (!File.Exists(path)) throw new TsqlException(3201, $"Cannot open backup device '{path}'. Operating system error 2(The system cannot find the file specified.).");
        try
        {
            using var b = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path, Mode = SqliteOpenMode.ReadOnly, Pooling = false }.ToString());
            b.Open();
            using var cmd = b.CreateCommand();
            cmd.CommandText = "SELECT database_name, physical_name FROM __backup";
            using var r = cmd.ExecuteReader();
            if (r.Read()) return (r.GetString(0), r.GetString(1));
        }
        catch (SqliteException) { }
        throw new TsqlException(3241, $"The media family on device '{path}' is incorrectly formed. SQL Server cannot process this media family.");
    }

    /// <summary>RESTORE DATABASE: the data file becomes the backup's content (SQLite's online backup).</summary>
    public long Restore(string db, string path, bool replace, Session by)
    {
        lock (_dbLock)
        {
            if (!ValidName(db)) throw new TsqlException(102, $"Incorrect syntax near '{db}'.", 15);
            // The physical name held in the backup is not used: the database is always restored to
            // its own file in the data directory, whereas SQL Server restores to the recorded file
            // paths unless MOVE names others.
            var (from, _) = BackupSet(path);
            if (string.Equals(by.Database, db, StringComparison.OrdinalIgnoreCase))
                throw new TsqlException(3102, $"RESTORE cannot process database '{db}' because it is in use by this session. It is recommended that the master database be used when performing this operation.");
            if (Sessions().Any(x => x != by && string.Equals(x.Database, db, StringComparison.OrdinalIgnoreCase)))
                throw new TsqlException(3101, "Exclusive access could not be obtained because the database is in use.");
            if (DatabaseExists(db) && !replace && !string.Equals(from, db, StringComparison.OrdinalIgnoreCase))
                throw new TsqlException(3154, $"The backup set holds a backup of a database other than the existing '{db}' database.");
            using var src = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = LocalPath(path), Mode = SqliteOpenMode.ReadOnly, Pooling = false }.ToString());
            using var dst = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = FileOf(db), Pooling = false, DefaultTimeout = 30 }.ToString());
            src.Open(); dst.Open();
            src.BackupDatabase(dst);
            using var cmd = dst.CreateCommand();
            cmd.CommandText = "PRAGMA journal_mode=WAL; DROP TABLE IF EXISTS __backup";
            cmd.ExecuteNonQuery();
            cmd.CommandText = "PRAGMA page_count";
            var pages = Convert.ToInt64(cmd.ExecuteScalar());
            _known.Add(db); _initialised.Add(db);
            return pages;
        }
    }
}
