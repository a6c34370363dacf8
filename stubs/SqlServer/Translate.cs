// Stand-in for Microsoft SQL Server: translates the T-SQL statements the project sends into SQLite SQL.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

/// <summary>A node of a statement: a token, a parenthesised group or a CASE ... END group.</summary>
public sealed class Node
{
    public Tok T;                 // leaf
    public List<Node> Kids;       // group
    public bool IsCase;
    public bool IsGroup => Kids != null;
    public string Out;            // translated text (leaf override)
    public static Node Leaf(Tok t) => new() { T = t };
    public static Node Raw(string s) => new() { Out = s };
    public bool Word(string w) => T != null && T.Is(w);
}

public sealed class Translator
{
    readonly Session _s;
    public readonly HashSet<string> UsedVars = new();
    public readonly List<(string param, string seq)> Sequences = new();
    public string InsertTable; // the table an INSERT writes to (its triggers fire after it)
    public Translator(Session s) { _s = s; }

    /// <summary>
    /// These table hints are removed from the statement and have no effect in this stub, while SQL
    /// Server applies them (READPAST, for example, skips locked rows and NOLOCK reads uncommitted
    /// data).
    /// </summary>
    static readonly HashSet<string> Hints = new(StringComparer.OrdinalIgnoreCase)
    { "NOLOCK", "ROWLOCK", "UPDLOCK", "READPAST", "HOLDLOCK", "TABLOCK", "TABLOCKX", "XLOCK", "READUNCOMMITTED", "READCOMMITTED", "PAGLOCK", "SERIALIZABLE", "REPEATABLEREAD", "NOWAIT" };

    static readonly Regex DateLit = new(@"^(\d{4})-?(\d{2})-?(\d{2})(?:[ T](\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?)?$");

    public static string NormalizeDateLiteral(string s)
    {
        var m = DateLit.Match(s);
        if (!m.Success) return null;
        if (s.Length == 8 || s.Length == 10 || s.Length > 10)
        {
            // A dashed 'yyyy-mm-dd' literal is always read as year-month-day here. For datetime,
            // SQL Server reads that form by the session's SET DATEFORMAT or language, so under dmy
            // '2024-01-02' means 1 February.
            if (!(s.Length == 8 && !s.Contains('-') || s.Length >= 10 && s[4] == '-' || s.Length > 8 && s[8] == ' ' && !s.Contains('-'))) return null;
            int y = int.Parse(m.Groups[1].Value), mo = int.Parse(m.Groups[2].Value), d = int.Parse(m.Groups[3].Value);
            if (y < 1753 || mo < 1 || mo > 12 || d < 1 || d > DateTime.DaysInMonth(y, mo)) return null;
            var dt = new DateTime(y, mo, d);
            if (m.Groups[4].Success)
            {
                dt = dt.AddHours(int.Parse(m.Groups[4].Value)).AddMinutes(int.Parse(m.Groups[5].Value));
                if (m.Groups[6].Success) dt = dt.AddSeconds(int.Parse(m.Groups[6].Value));
                if (m.Groups[7].Success) dt = dt.AddTicks(long.Parse(m.Groups[7].Value.PadRight(7, '0')));
            }
            return Conv.DateText(dt);
        }
        return null;
    }

    public static string Q(string s) => "'" + s.Replace("'", "''") + "'";
    static string QI(string s) => "\"" + s.Replace("\"", "\"\"") + "\"";

    // ---------- pre-pass on flat tokens ----------
    List<Tok> Prepass(List<Tok> src)
    {
        var t = src.Select(x => x.Clone()).ToList();
        var r = new List<Tok>();
        for (int i = 0; i < t.Count; i++)
        {
            var x = t[i];
            bool name(int k) => k < t.Count && (t[k].Kind == K.Word || t[k].Kind == K.QIdent);
            bool dot(int k) => k < t.Count && t[k].Kind == K.Dot;
            // db.dbo.x / db..x / dbo.x
            if (name(i) && dot(i + 1) && name(i + 2) && t[i + 2].Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) && dot(i + 3)) { i += 3; continue; }
            if (name(i) && dot(i + 1) && dot(i + 2)) { i += 2; continue; }
            if (name(i) && x.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) && dot(i + 1) && (r.Count == 0 || r[^1].Kind != K.Dot)) { i++; continue; }
            if (name(i) && (x.Text.Equals("sys", StringComparison.OrdinalIgnoreCase) || x.Text.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase)) && dot(i + 1) && name(i + 2))
            {
                r.Add(new Tok { Kind = K.QIdent, Text = x.Text.ToLowerInvariant() == "sys" ? "sys." + t[i + 2].Text.ToLowerInvariant() : "INFORMATION_SCHEMA." + t[i + 2].Text.ToUpperInvariant() });
                i += 2; continue;
            }
            // table hints
            if ((x.Is("WITH") && i + 1 < t.Count && t[i + 1].Kind == K.LP && i + 2 < t.Count && Hints.Contains(t[i + 2].Text)) ||
                (x.Kind == K.LP && i + 1 < t.Count && Hints.Contains(t[i + 1].Text) && r.Count > 0 && (r[^1].Kind == K.Word || r[^1].Kind == K.QIdent)))
            {
                int j = i; while (j < t.Count && t[j].Kind != K.RP) j++;
                i = j; continue;
            }
            if (x.Is("NEXT") && i + 2 < t.Count && t[i + 1].Is("VALUE") && t[i + 2].Is("FOR"))
            {
                int j = i + 3; string seq = t[j].Text;
                while (j + 2 < t.Count && t[j + 1].Kind == K.Dot) { j += 2; seq = t[j].Text; }
                var p = "@__seq" + Sequences.Count;
                Sequences.Add((p, seq));
                r.Add(new Tok { Kind = K.Var, Text = p });
                i = j; continue;
            }
            if (x.Kind == K.Var && _s.TableVars.Contains(x.Text)) { r.Add(new Tok { Kind = K.QIdent, Text = "#" + x.Text.ToLowerInvariant() }); continue; }
            if (x.Kind == K.Var) { x.Text = x.Text.ToLowerInvariant(); UsedVars.Add(x.Text); }
            r.Add(x);
        }
        return r;
    }

    // ---------- tree ----------
    static List<Node> Tree(List<Tok> t, ref int i, bool inParen, bool inCase)
    {
        var r = new List<Node>();
        while (i < t.Count)
        {
            var x = t[i];
            if (x.Kind == K.LP) { i++; var g = Tree(t, ref i, true, false); r.Add(new Node { Kids = g }); continue; }
            if (x.Kind == K.RP) { if (inParen) { i++; return r; } i++; r.Add(Node.Leaf(x)); continue; }
            if (x.Is("CASE")) { i++; var g = Tree(t, ref i, false, true); g.Insert(0, Node.Leaf(x)); r.Add(new Node { Kids = g, IsCase = true }); continue; }
            if (x.Is("END") && inCase) { i++; r.Add(Node.Leaf(x)); return r; }
            r.Add(Node.Leaf(x)); i++;
        }
        return r;
    }

    static string Emit(List<Node> ns)
    {
        var sb = new StringBuilder();
        foreach (var n in ns) { if (sb.Length > 0) sb.Append(' '); sb.Append(Emit(n)); }
        return sb.ToString();
    }
    static string Emit(Node n)
    {
        if (n.Out != null) return n.Out;
        if (n.IsGroup) return n.IsCase ? Emit(n.Kids) : "(" + Emit(n.Kids) + ")";
        var t = n.T;
        return t.Kind switch
        {
            K.QIdent => QI(t.Text),
            K.Str => Q(t.Text),
            K.Word when t.Text.StartsWith('#') => QI(t.Text),
            _ => t.Text,
        };
    }

    static bool IsName(Node n) => n.T != null && (n.T.Kind == K.Word || n.T.Kind == K.QIdent);

    // ---------- expressions ----------
    static readonly HashSet<string> NonOperand = new(StringComparer.OrdinalIgnoreCase)
    {
        "AND","OR","NOT","SELECT","FROM","WHERE","THEN","ELSE","WHEN","AS","ON","SET","IS","IN","LIKE","BETWEEN","VALUES","ORDER","GROUP","BY",
        "HAVING","JOIN","INNER","LEFT","RIGHT","OUTER","FULL","CROSS","UNION","ALL","DISTINCT","TOP","INTO","RETURN","INSERT","UPDATE","DELETE",
        "IF","WHILE","PRINT","DESC","ASC","LIMIT","OFFSET","EXISTS","ESCAPE","NULL","END","CASE","OVER","PARTITION","ROWS","FETCH","NEXT","ONLY","RETURNING","COLLATE","WITH","DEFAULT","CONSTRAINT","PRIMARY","KEY","REFERENCES","UNIQUE","CHECK","IDENTITY","EXEC","EXECUTE","DECLARE"
    };

    void Transform(List<Node> ns)
    {
        Pivot(ns);
        Geography(ns);
        for (int i = 0; i < ns.Count; i++)
        {
            var n = ns[i];
            if (n.IsGroup) { Transform(n.Kids); continue; }
            var t = n.T; if (t == null) continue;
            if (t.Kind == K.Str)
            {
                var d = NormalizeDateLiteral(t.Text);
                if (d != null) n.Out = Q(d);
                // 'True'/'False' compared with a bit column: SQL Server converts them to 1/0
                else if ((t.Text.Equals("True", StringComparison.OrdinalIgnoreCase) || t.Text.Equals("False", StringComparison.OrdinalIgnoreCase)) &&
                         ((i > 0 && IsCompare(ns[i - 1])) || (i + 1 < ns.Count && IsCompare(ns[i + 1]))))
                    n.Out = t.Text.Equals("True", StringComparison.OrdinalIgnoreCase) ? "1" : "0";
                continue;
            }
            if (t.Kind == K.GVar) { n.Out = GlobalVar(t.Text); continue; }
            if (t.Kind == K.QIdent && ApplyKeys.TryGetValue(t.Text, out var keys) && i >= 2 && ns[i - 1].Word("APPLY") && ns[i - 2].Word("CROSS") && i + 1 < ns.Count && ns[i + 1].IsGroup)
            {
                // CROSS APPLY sys.dm_os_volume_stats(database_id, file_id) AS v, sys.dm_exec_sql_text(sql_handle) AS t: the
                // stand-in's table joined on the arguments
                Transform(ns[i + 1].Kids);
                var va = Args(ns[i + 1].Kids);
                ns.RemoveAt(i + 1);
                int k = i + 1;
                if (k < ns.Count && ns[k].Word("AS")) k++;
                var alias = k < ns.Count && IsName(ns[k]) && !ClauseEnd.Contains(ns[k].T.Text) ? ns[k].T.Text : null;
                ns.Insert(alias != null ? k + 1 : i + 1, Node.Raw("ON " + string.Join(" AND ", keys.Select((key, a) => $"{QI(alias ?? t.Text)}.{key} = ({Emit(va[a])})"))));
                ns[i - 2] = Node.Raw("JOIN");
                ns.RemoveAt(i - 1);
                i--;
                continue;
            }
            if ((t.Kind == K.QIdent || t.Kind == K.Word) && i > 0 && (ns[i - 1].Word("FROM") || ns[i - 1].Word("JOIN")) && i + 1 < ns.Count && ns[i + 1].IsGroup && !ns[i + 1].IsCase)
            {
                // inline table-valued function: FROM f(args) -> FROM (its SELECT with the arguments put in) AS f
                var tvf = _s.InlineTableFunction(t.Text);
                if (tvf != null)
                {
                    Transform(ns[i + 1].Kids);
                    var args = Args(ns[i + 1].Kids);
                    var body = new Translator(_s).Statement(Lexer.Lex(tvf.Value.Select), out _);
                    for (int k = 0; k < tvf.Value.Params.Count; k++)
                        body = System.Text.RegularExpressions.Regex.Replace(body, System.Text.RegularExpressions.Regex.Escape(tvf.Value.Params[k]) + @"(?![\w@#$])",
                            "(" + (k < args.Count ? Emit(args[k]) : "NULL").Replace("$", "$$") + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                    ns.RemoveAt(i + 1);
                    bool alias = i + 1 < ns.Count && (ns[i + 1].Word("AS") || (IsName(ns[i + 1]) && !NonOperand.Contains(ns[i + 1].T.U)));
                    n.Out = "(" + body + ")" + (alias ? "" : " AS " + QI(t.Text));
                    continue;
                }
            }
            if (t.Kind == K.QIdent && i + 1 < ns.Count && ns[i + 1].IsGroup && !ns[i + 1].IsCase && (i == 0 || ns[i - 1].T == null || ns[i - 1].T.Kind != K.Dot))
            {
                _s.EnsureUdf(t.Text);
                continue;
            }
            if (t.Is("value") && i >= 2 && ns[i - 1].T?.Kind == K.Dot && ns[i - 1].Out == null && i + 1 < ns.Count && ns[i + 1].IsGroup && !ns[i + 1].IsCase)
            {
                // xml: x.value('XQuery', 'type') -> the path's text (ServerState.cs) converted to the type
                Transform(ns[i + 1].Kids);
                var xa = Args(ns[i + 1].Kids);
                int j = i - 2;
                while (j >= 2 && ns[j - 1].T?.Kind == K.Dot && ns[j - 1].Out == null && IsName(ns[j - 2])) j -= 2;
                var raw = Node.Raw($"tsql_convert({(xa.Count > 1 ? Emit(xa[1]) : "NULL")}, tsql_xmlvalue({Emit(ns.GetRange(j, i - 1 - j))}, {Emit(xa[0])}), NULL)");
                ns.RemoveRange(j, i + 2 - j);
                ns.Insert(j, raw);
                i = j;
                continue;
            }
            if (t.Kind == K.Word)
            {
                var u = t.U;
                if (u is "CURRENT_TIMESTAMP") { n.Out = GetDateSql; continue; }
                if (u is "SYSTEM_USER" or "CURRENT_USER" or "SESSION_USER") { n.Out = Q(_s.User); continue; }
                if (u == "TRUE" || u == "FALSE") continue;
                if (i + 1 < ns.Count && ns[i + 1].IsGroup && !ns[i + 1].IsCase && (i == 0 || ns[i - 1].T == null || ns[i - 1].T.Kind != K.Dot))
                {
                    var res = Function(u, ns[i + 1].Kids);
                    if (res != null) { n.Out = res; ns.RemoveAt(i + 1); }
                    else if (!NonOperand.Contains(u) && !SqliteFuncs.Contains(u)) _s.EnsureUdf(t.Text);
                }
            }
        }
        Top(ns);
        OffsetFetch(ns);
        NestedJoins(ns);
        Plus(ns);
        Collate(ns);
    }

    // COLLATE <SQL Server collation>: its case and accent sensitivity (_CI/_CS, _AI/_AS; _BIN binary) as a collation
    // registered in Conv.Register; SQLite's LIKE ignores collations, so a LIKE on a collated operand is tsql_like under it
    void Collate(List<Node> ns)
    {
        for (int i = 1; i + 1 < ns.Count; i++)
        {
            if (!ns[i].Word("COLLATE") || ns[i].Out != null || !IsName(ns[i + 1])) continue;
            var name = ns[i + 1].T.Text.ToUpperInvariant();
            var coll = name.Contains("_BIN") ? null : (name.Contains("_CS") ? "cs" : "ci") + (name.Contains("_AI") ? "_ai" : "_as");
            ns[i + 1].Out = coll == null ? "BINARY" : "tsql_" + coll;
            int k = i + 2, e = i + 3, j = i - 1;
            bool not = k < ns.Count && ns[k].Word("NOT");
            if (not) { k++; e++; }
            var pat = coll != null && k < ns.Count && ns[k].Word("LIKE") ? ReadTerm(ns, ref e) : null;
            if (pat == null) continue;
            var esc = "NULL";
            if (e + 1 < ns.Count && ns[e].Word("ESCAPE")) { esc = Emit(ns[e + 1]); e += 2; }
            if (ns[j].IsGroup && !ns[j].IsCase && j > 0 && IsName(ns[j - 1])) j--;
            while (j >= 2 && ns[j - 1].T?.Kind == K.Dot && IsName(ns[j - 2])) j -= 2;
            var raw = Node.Raw($"{(not ? "NOT " : "")}tsql_like({Emit(ns.GetRange(j, i - j))}, {Emit(pat)}, {esc}, '{coll}')");
            ns.RemoveRange(j, e - j);
            ns.Insert(j, raw);
            i = j;
        }
    }

    // ---------- source [AS] s PIVOT (AGG(col) FOR f IN ([v1], ...)) -> (SELECT <the source's other columns>,
    // AGG(CASE WHEN f = 'v1' THEN col END) AS [v1], ... FROM source [AS] s GROUP BY <the other columns>) ----------
    void Pivot(List<Node> ns)
    {
        for (int p = 1; p + 1 < ns.Count; p++)
        {
            if (!ns[p].Word("PIVOT") || !ns[p + 1].IsGroup) continue;
            var spec = ns[p + 1].Kids;
            int f = spec.FindIndex(n => n.Word("FOR"));
            if (f != 2 || !spec[1].IsGroup || f + 3 >= spec.Count || !spec[f + 2].Word("IN") || !spec[f + 3].IsGroup) continue;
            // the source: a table or a bracketed query, and its alias
            int s = p - 1;
            if (s > 0 && IsName(ns[s]) && (ns[s - 1].Word("AS") || ns[s - 1].IsGroup || IsName(ns[s - 1]) && !ns[s - 1].Word("FROM") && !ns[s - 1].Word("JOIN")))
                s -= ns[s - 1].Word("AS") ? 2 : 1;
            var cols = ns[s].IsGroup ? Args(ns[s].Kids.Skip(1).TakeWhile(n => !n.Word("FROM")).ToList()).Select(a => a.LastOrDefault(IsName)?.T.Text)
                : _s.ColumnTypes(ns[s].T.Text).Keys;
            string col = spec[1].Kids.Last(IsName).T.Text, by = spec[f + 1].T.Text;
            var keep = cols.Where(c => c != null && !c.Equals(col, StringComparison.OrdinalIgnoreCase) && !c.Equals(by, StringComparison.OrdinalIgnoreCase)).Select(QI).ToList();
            var values = Args(spec[f + 3].Kids).Select(a => $"{Emit(spec[0])}(CASE WHEN {QI(by)} = {Q(a[0].T.Text)} THEN {QI(col)} END) AS {QI(a[0].T.Text)}");
            var sel = new List<Node> { Node.Raw("SELECT " + string.Join(", ", keep.Concat(values))), Node.Leaf(new Tok { Kind = K.Word, Text = "FROM" }) };
            sel.AddRange(ns.GetRange(s, p - s));
            if (keep.Count > 0) sel.Add(Node.Raw("GROUP BY " + string.Join(", ", keep)));
            ns.RemoveRange(s, p + 2 - s);
            ns.Insert(s, new Node { Kids = sel });
        }
    }

    // ---------- geography: geography::Point(...), x.STIntersects(...), x.Lat -> geo_static / geo_call (Geo.cs) ----------
    void Geography(List<Node> ns)
    {
        string GeoArgs(List<Node> kids) { Transform(kids); var e = Emit(kids); return e.Length == 0 ? "" : ", " + e; }
        for (int i = 0; i < ns.Count; i++)
        {
            if ((ns[i].Word("geography") || ns[i].Word("geometry")) && ns[i].Out == null && i + 3 < ns.Count && ns[i + 1].T?.IsOp("::") == true
                && IsName(ns[i + 2]) && ns[i + 3].IsGroup && !ns[i + 3].IsCase)
            {
                ns[i] = Node.Raw($"geo_static({Q(ns[i + 2].T.Text)}{GeoArgs(ns[i + 3].Kids)})");
                ns.RemoveRange(i + 1, 3);
                continue;
            }
            if (ns[i].T?.Kind != K.Dot || ns[i].Out != null || i == 0 || i + 1 >= ns.Count || !IsName(ns[i + 1])) continue;
            var name = ns[i + 1].T.Text;
            bool call = i + 2 < ns.Count && ns[i + 2].IsGroup && !ns[i + 2].IsCase;
            if (!(call ? Geo.Methods : Geo.Properties).Contains(name)) continue;
            // the instance: a geography call just rewritten, a variable, or a column ([alias.]column)
            int j = i - 1;
            if (ns[j].Out?.StartsWith("geo_") != true)
            {
                if (!IsName(ns[j]) && ns[j].T?.Kind != K.Var) continue;
                while (j >= 2 && ns[j - 1].T?.Kind == K.Dot && ns[j - 1].Out == null && IsName(ns[j - 2])) j -= 2;
                if (!call && j == i - 1 && ns[j].T.Kind != K.Var && !_s.IsGeographyColumn(ns[j].T.Text)) continue; // else t.Lat: column Lat of t
            }
            var recv = Emit(ns.GetRange(j, i - j));
            var raw = Node.Raw($"geo_call({Q(name)}, {recv}{(call ? GeoArgs(ns[i + 2].Kids) : "")})");
            ns.RemoveRange(j, (call ? i + 3 : i + 2) - j);
            ns.Insert(j, raw);
            i = j;
        }
    }

    // ---------- A JOIN B JOIN C ON c1 ON c2  ->  A JOIN (B JOIN C ON c1) ON c2 ----------
    static readonly HashSet<string> ClauseEnd = new(StringComparer.OrdinalIgnoreCase) { "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "OPTION", "SET", "OUTPUT", "FOR" };
    static bool IsJoinStart(Node n) => n.Out == null && (n.Word("INNER") || n.Word("LEFT") || n.Word("RIGHT") || n.Word("FULL") || n.Word("OUTER") || n.Word("CROSS") || n.Word("JOIN"));

    static void NestedJoins(List<Node> ns)
    {
        for (int f = 0; f < ns.Count; f++)
        {
            if (!ns[f].Word("FROM")) continue;
            int end = f + 1;
            while (end < ns.Count && !(ns[end].T != null && ns[end].Out == null && (ClauseEnd.Contains(ns[end].T.Text) || ns[end].T.Kind == K.Semi)) && ns[end].Out?.StartsWith("LIMIT") != true && !ns[end].Word("FROM")) end++;
            var src = ns.GetRange(f + 1, end - f - 1);
            // only when a joined table is followed by another JOIN before its ON
            bool nested = false;
            for (int i = 0; i < src.Count; i++)
                if (src[i].Word("JOIN") && !(i > 0 && src[i - 1].Word("CROSS")))
                {
                    int k = i + 1; SkipRef(src, ref k);
                    if (k < src.Count && IsJoinStart(src[k])) { nested = true; break; }
                }
            if (!nested) continue;
            int p = 0;
            var rebuilt = Source(src, ref p, false);
            rebuilt.AddRange(src.Skip(p));
            ns.RemoveRange(f + 1, end - f - 1);
            ns.InsertRange(f + 1, rebuilt);
        }
    }

    static void SkipRef(List<Node> src, ref int k)
    {
        if (k < src.Count) k++;
        while (k + 1 < src.Count && src[k].T?.Kind == K.Dot) k += 2;
        if (k < src.Count && src[k].Word("AS")) k++;
        if (k < src.Count && IsName(src[k]) && !IsJoinStart(src[k]) && !src[k].Word("ON") && src[k].T.Kind != K.Comma) k++;
    }

    static List<Node> Source(List<Node> src, ref int p, bool nestedRight)
    {
        var left = new List<Node>();
        int st = p; SkipRef(src, ref p); left.AddRange(src.GetRange(st, p - st));
        bool any = false;
        while (p < src.Count && IsJoinStart(src[p]))
        {
            any = true;
            var op = new List<Node>();
            while (p < src.Count && IsJoinStart(src[p])) { op.Add(src[p]); if (src[p++].Word("JOIN")) break; }
            bool cross = op.Any(o => o.Word("CROSS"));
            var right = Source(src, ref p, true);
            var joined = new List<Node>(left); joined.AddRange(op);
            joined.AddRange(right); // a nested join comes back as one bracketed node, a plain table (with its alias) as it is
            if (!cross && p < src.Count && src[p].Word("ON"))
            {
                joined.Add(src[p++]);
                int cs = p;
                while (p < src.Count && !IsJoinStart(src[p]) && !src[p].Word("ON") && src[p].T?.Kind != K.Comma) p++;
                joined.AddRange(src.GetRange(cs, p - cs));
            }
            left = joined;
        }
        return nestedRight && any ? new List<Node> { new Node { Kids = left } } : left;
    }

    static readonly HashSet<string> SqliteFuncs = new(StringComparer.OrdinalIgnoreCase)
    { "COUNT", "SUM", "MIN", "MAX", "AVG", "ABS", "UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "REPLACE", "COALESCE", "NULLIF", "ROW_NUMBER", "RANK", "DENSE_RANK", "VALUES", "IN", "EXISTS", "OVER", "CHAR", "INTO", "TABLE" };

    static bool IsCompare(Node n) => n.T != null && n.Out == null && (n.T.IsOp("=") || n.T.IsOp("<>") || n.T.IsOp("!="));

    string NowSql => "strftime('%Y-%m-%d %H:%M:%f','now','localtime')";
    // GETDATE(), CURRENT_TIMESTAMP: a datetime (1/300 s), as SQL Server gives it; SYSDATETIME() a datetime2
    string GetDateSql => "tsql_store_datetime(" + NowSql + ", NULL)";

    string GlobalVar(string g) => g.ToUpperInvariant() switch
    {
        "@@IDENTITY" => "last_insert_rowid()",
        "@@ROWCOUNT" => _s.RowCount.ToString(),
        "@@TRANCOUNT" => _s.TranCount.ToString(),
        "@@ERROR" => _s.LastError.ToString(),
        "@@SPID" => _s.Spid.ToString(),
        "@@VERSION" => Q("Microsoft SQL Server 2022 (stand-in on SQLite)"),
        "@@SERVERNAME" => Q(_s.ServerName),
        "@@FETCH_STATUS" => "-1",
        "@@DATEFIRST" => _s.DateFirst.ToString(),
        "@@LANGUAGE" => Q(_s.Language),
        _ => "NULL",
    };

    static List<List<Node>> Args(List<Node> kids)
    {
        var r = new List<List<Node>>(); var cur = new List<Node>();
        foreach (var k in kids)
        {
            if (k.T != null && k.T.Kind == K.Comma && k.Out == null) { r.Add(cur); cur = new(); continue; }
            cur.Add(k);
        }
        if (cur.Count > 0 || r.Count > 0) r.Add(cur);
        return r;
    }

    static string PartName(List<Node> a) => Q(a.Count > 0 ? (a[0].T?.Text ?? Emit(a)).Trim('\'').ToLowerInvariant() : "");

    static string TypeText(List<Node> a)
    {
        var sb = new StringBuilder();
        foreach (var n in a) sb.Append(n.IsGroup ? "(" + string.Join("", n.Kids.Select(k => k.T?.Text ?? Emit(k))) + ")" : n.T?.Text ?? Emit(n));
        return sb.ToString();
    }

    string Function(string u, List<Node> kids)
    {
        // arguments are transformed first (kids already transformed by caller order? do it here)
        var a = Args(kids);
        string A(int k) => k < a.Count ? Emit(a[k]) : "NULL";
        switch (u)
        {
            case "CAST":
                {
                    int asAt = kids.FindLastIndex(k => k.Word("AS"));
                    if (asAt < 0) return null;
                    var val = kids.Take(asAt).ToList(); var type = kids.Skip(asAt + 1).ToList();
                    Transform(val);
                    return $"tsql_convert({Q(TypeText(type))}, {Emit(val)}, NULL)";
                }
            case "TRY_CAST":
                {
                    int asAt = kids.FindLastIndex(k => k.Word("AS"));
                    var val = kids.Take(asAt).ToList(); var type = kids.Skip(asAt + 1).ToList();
                    Transform(val);
                    return $"tsql_tryconvert({Q(TypeText(type))}, {Emit(val)}, NULL)";
                }
        }
        foreach (var arg in a) Transform(arg);
        switch (u)
        {
            case "GETDATE": return GetDateSql;
            // The SYSDATETIME translation carries milliseconds only (strftime's %f is SS.SSS),
            // whereas SQL Server's datetime2 result has 100-nanosecond precision.
            case "SYSDATETIME": return NowSql;
            case "GETUTCDATE": return "tsql_store_datetime(strftime('%Y-%m-%d %H:%M:%f','now'), NULL)";
            case "SYSUTCDATETIME": return "strftime('%Y-%m-%d %H:%M:%f','now')";
            case "ISNULL":
                // ISNULL has its first argument's type: a column's value comes through a subquery whose last part names the
                // column, so that SQLite gives the result that column's declared type (decimal(18,2) stays decimal(18,2))
                if (a[0].Count is 1 or 3 && a[0].Where((n, i) => i % 2 == 0 ? IsName(n) && n.Out == null && !n.Word("NULL") : n.T?.Kind == K.Dot).Count() == a[0].Count)
                    return $"(SELECT {A(1)} WHERE {A(0)} IS NULL UNION ALL SELECT {A(0)} WHERE {A(0)} IS NOT NULL)";
                return $"ifnull({A(0)}, {A(1)})";
            case "IIF": return $"(CASE WHEN {A(0)} THEN {A(1)} ELSE {A(2)} END)";
            case "LEN": return $"length(rtrim({A(0)}, ' '))";
            case "QUOTENAME": return $"('[' || replace({A(0)}, ']', ']]') || ']')";
            // SQLite's length() counts characters for text, while SQL Server's DATALENGTH counts
            // bytes, so an nvarchar value gives half the SQL Server figure.
            case "DATALENGTH": return $"length({A(0)})";
            case "LEFT": return $"substr({A(0)}, 1, tsql_length({A(1)}))";
            case "RIGHT": return $"tsql_right({A(0)}, {A(1)})";
            case "SUBSTRING": return $"substr({A(0)}, {A(1)}, tsql_length({A(2)}))";
            case "CHARINDEX": return $"tsql_charindex({A(0)}, {A(1)}, {(a.Count > 2 ? A(2) : "1")})";
            // PATINDEX gets no translation in this stub (null), while SQL Server returns the start
            // position of the pattern.
            case "PATINDEX": return null;
            case "CONVERT": return $"tsql_convert({Q(TypeText(a[0]))}, {A(1)}, {(a.Count > 2 ? A(2) : "NULL")})";
            case "TRY_CONVERT": return $"tsql_tryconvert({Q(TypeText(a[0]))}, {A(1)}, {(a.Count > 2 ? A(2) : "NULL")})";
            case "DATEADD": return $"tsql_dateadd({PartName(a[0])}, {A(1)}, {A(2)})";
            case "DATEDIFF": return $"tsql_datediff({PartName(a[0])}, {A(1)}, {A(2)})";
            case "DATEPART": return $"tsql_datepart({PartName(a[0])}, {A(1)})";
            case "DATENAME": return $"tsql_datename({PartName(a[0])}, {A(1)})";
            case "YEAR": return $"tsql_ymd('year', {A(0)})";
            case "MONTH": return $"tsql_ymd('month', {A(0)})";
            case "DAY": return $"tsql_ymd('day', {A(0)})";
            case "DATEFROMPARTS": return $"tsql_datefromparts({A(0)}, {A(1)}, {A(2)})";
            case "EOMONTH": return $"tsql_eomonth({A(0)}, {(a.Count > 1 ? A(1) : "0")})";
            case "ISDATE": return $"tsql_isdate({A(0)})";
            case "ISNUMERIC": return $"tsql_isnumeric({A(0)})";
            case "FORMAT": return $"tsql_format({A(0)}, {A(1)}, {(a.Count > 2 ? A(2) : "NULL")})";
            case "STR": return $"tsql_str({A(0)}, {(a.Count > 1 ? A(1) : "10")}, {(a.Count > 2 ? A(2) : "0")})";
            case "CONCAT": return "(" + string.Join(" || ", a.Select(x => $"ifnull({Emit(x)}, '')")) + ")";
            case "CEILING": return $"tsql_ceiling({A(0)})";
            case "FLOOR": return $"tsql_floor({A(0)})";
            case "POWER": return $"tsql_power({A(0)}, {A(1)})";
            case "SQRT": return $"tsql_power({A(0)}, 0.5)";
            // Any third argument is ignored here. In SQL Server, ROUND(x, n, f) with a nonzero f
            // truncates instead of rounding.
            case "ROUND": return $"round({A(0)}, {A(1)})";
            case "REPLICATE": return $"tsql_replicate({A(0)}, {A(1)})";
            case "SPACE": return $"tsql_replicate(' ', {A(0)})";
            case "NEWID": return "tsql_newid()";
            case "ASCII": case "UNICODE": return $"unicode({A(0)})";
            case "NCHAR": return $"char({A(0)})";
            case "STRING_AGG": return $"group_concat({A(0)}, {A(1)})";
            case "PARSENAME": return $"tsql_parsename({A(0)}, {A(1)})";
            case "SCOPE_IDENTITY": return _s.ScopeInserted ? "last_insert_rowid()" : "NULL";
            case "IDENT_CURRENT": return $"(SELECT seq FROM sqlite_sequence WHERE name = tsql_objname({A(0)}) COLLATE NOCASE)";
            // the catalog's own names are kept apart from the query's columns: OBJECT_ID(name) means the query's column
            case "OBJECT_ID": return $"(SELECT __oid FROM ({ObjectIds}) WHERE __oname = tsql_objname({A(0)}) COLLATE NOCASE LIMIT 1)";
            case "OBJECT_NAME": return $"(SELECT __oname FROM ({ObjectIds}) WHERE __oid = ({A(0)}) LIMIT 1)";
            case "TYPE_ID": return $"(SELECT rowid FROM __types WHERE name = tsql_objname({A(0)}) COLLATE NOCASE)";
            case "DB_NAME": return a.Count == 0 ? Q(_s.Database) : $"(SELECT __dbname FROM ({DatabaseIds}) WHERE __dbid = ({A(0)}))";
            case "DB_ID": return $"(SELECT __dbid FROM ({DatabaseIds}) WHERE __dbname = {(a.Count == 0 ? Q(_s.Database) : "(" + A(0) + ")")} COLLATE NOCASE)";
            case "SERVERPROPERTY": return $"tsql_serverproperty({A(0)})";
            case "SUSER_SNAME": case "SUSER_NAME": case "USER_NAME": case "CURRENT_USER": return Q(_s.User);
            case "HOST_NAME": return Q(Environment.MachineName);
            case "APP_NAME": return Q(_s.App);
            case "ERROR_MESSAGE": return Q(_s.CatchMessage ?? "");
            case "ERROR_NUMBER": return _s.CatchNumber.ToString();
            // ERROR_SEVERITY, ERROR_STATE and ERROR_LINE are fixed at 16, 1 and 1, and
            // ERROR_PROCEDURE is always NULL here. SQL Server returns the values of the error
            // actually caught.
            case "ERROR_SEVERITY": return "16";
            case "ERROR_STATE": return "1";
            case "ERROR_LINE": return "1";
            case "ERROR_PROCEDURE": return "NULL";
            // XACT_STATE gives only 1 or 0 here. SQL Server also returns -1 for a transaction that
            // can no longer commit.
            case "XACT_STATE": return _s.TranCount > 0 ? "1" : "0";
            case "OPENROWSET":
                if (a.Count > 0 && a[0].Count > 1 && a[0][0].Word("BULK"))
                    return $"(SELECT tsql_readfile({Emit(a[0].Skip(1).ToList())}, {Q(a.Count > 1 ? Emit(a[1]).ToUpperInvariant() : "SINGLE_CLOB")}) AS BulkColumn)";
                return null;
            case "CHOOSE": return $"(CASE {A(0)} " + string.Join(" ", a.Skip(1).Select((x, k) => $"WHEN {k + 1} THEN {Emit(x)}")) + " END)";
        }
        return null;
    }

    const string ObjectIds = "SELECT name AS __oname, rowid AS __oid FROM sqlite_master WHERE type IN ('table','view') UNION ALL SELECT name, 1000000 + rowid FROM sqlite_temp_master WHERE type = 'table' " +
        "UNION ALL SELECT name, -rowid FROM __procs UNION ALL SELECT name, 500000000 + min(id) FROM __fks GROUP BY name";
    /// <summary>The server-state functions CROSS APPLY joins as tables, with the columns their arguments match.</summary>
    static readonly Dictionary<string, string[]> ApplyKeys = new() { ["sys.dm_os_volume_stats"] = new[] { "database_id", "file_id" }, ["sys.dm_exec_sql_text"] = new[] { "__handle" } };
    const string DatabaseIds = "SELECT name AS __dbname, database_id AS __dbid FROM \"sys.databases\"";

    // TOP n / TOP (n) -> LIMIT n at the end of the list
    static void Top(List<Node> ns)
    {
        for (int i = 0; i < ns.Count; i++)
        {
            if (!ns[i].Word("TOP")) continue;
            if (i > 0 && !(ns[i - 1].Word("SELECT") || ns[i - 1].Word("DISTINCT") || ns[i - 1].Word("ALL"))) continue;
            var val = ns[i + 1];
            string n = Emit(val);
            int remove = 2;
            bool percent = i + 2 < ns.Count && ns[i + 2].Word("PERCENT");
            if (percent) remove++;
            if (i + remove + 1 < ns.Count && ns[i + remove].Word("WITH") && ns[i + remove + 1].Word("TIES")) remove += 2;
            ns.RemoveRange(i, remove);
            // end of this SELECT: the end of the list, or before a following UNION at this level
            int end = ns.Count;
            for (int j = i; j < ns.Count; j++) if (ns[j].Word("UNION") || ns[j].Word("EXCEPT") || ns[j].Word("INTERSECT")) { end = j; break; }
            // TOP n PERCENT is removed with no LIMIT, so all rows come back. WITH TIES is dropped,
            // so rows tied with the n-th are cut. SQL Server returns that share of the rows, and
            // with WITH TIES it keeps the ties.
            if (!percent) ns.Insert(end, Node.Raw("LIMIT " + n));
        }
    }

    // ORDER BY ... OFFSET n ROWS [FETCH NEXT m ROWS ONLY] -> LIMIT m OFFSET n
    static void OffsetFetch(List<Node> ns)
    {
        int o = ns.FindIndex(n => n.Word("OFFSET"));
        if (o < 0 || o + 2 >= ns.Count || !(ns[o + 2].Word("ROWS") || ns[o + 2].Word("ROW"))) return;
        string off = Emit(ns[o + 1]), lim = "-1";
        int end = o + 3;
        if (end + 4 < ns.Count + 1 && end < ns.Count && ns[end].Word("FETCH"))
        {
            lim = Emit(ns[end + 2]);
            end += 5; // FETCH NEXT m ROWS ONLY
        }
        ns.RemoveRange(o, Math.Min(end, ns.Count) - o);
        ns.Insert(o, Node.Raw($"LIMIT {lim} OFFSET {off}"));
    }

    // '+' -> tsql_add (string concatenation or addition, decided on the values)
    static bool IsOperand(Node n)
    {
        if (n.IsGroup) return true;
        // the separators put between rebuilt VALUES/SET items ("," and "func(") are no operands: "1, -2" keeps its sign
        if (n.Out != null) return n.Out != "," && !n.Out.EndsWith("(");
        var t = n.T;
        return t.Kind switch
        {
            K.Str or K.Num or K.Var or K.GVar or K.QIdent => true,
            K.Word => !NonOperand.Contains(t.Text),
            _ => false,
        };
    }

    static void Plus(List<Node> ns)
    {
        if (!ns.Any(n => n.T != null && (n.T.IsOp("+") || n.T.IsOp("-")) && n.Out == null)) return;
        int i = 0;
        var r = new List<Node>();
        while (i < ns.Count)
        {
            bool prevOperand = r.Count > 0 && IsOperand(r[^1]);
            if (!IsOperand(ns[i]) && !(ns[i].T != null && (ns[i].T.IsOp("-") || ns[i].T.IsOp("+") || ns[i].T.IsOp("~")) && !prevOperand))
            { r.Add(ns[i]); i++; continue; }
            // parse additive expression: term ((+|-) term)*
            int st = i;
            var terms = new List<List<Node>>(); var ops = new List<string>();
            var term = ReadTerm(ns, ref i);
            if (term == null) { r.Add(ns[st]); i = st + 1; continue; }
            terms.Add(term);
            while (i < ns.Count && ns[i].T != null && ns[i].Out == null && (ns[i].T.IsOp("+") || ns[i].T.IsOp("-")))
            {
                int save = i; var op = ns[i].T.Text; i++;
                var t2 = ReadTerm(ns, ref i);
                if (t2 == null) { i = save; break; }
                ops.Add(op); terms.Add(t2);
            }
            if (ops.Count == 0) { r.AddRange(ns.GetRange(st, i - st)); continue; }
            string acc = Emit(terms[0]);
            for (int k = 0; k < ops.Count; k++)
                acc = ops[k] == "+" ? $"tsql_add({acc}, {Emit(terms[k + 1])})" : $"tsql_sub({acc}, {Emit(terms[k + 1])})";
            r.Add(Node.Raw(acc));
        }
        ns.Clear(); ns.AddRange(r);
    }

    // term: unary* primary ((*|/|%) unary* primary)*
    static List<Node> ReadTerm(List<Node> ns, ref int i)
    {
        var r = new List<Node>();
        while (true)
        {
            while (i < ns.Count && ns[i].T != null && ns[i].Out == null && (ns[i].T.IsOp("-") || ns[i].T.IsOp("+") || ns[i].T.IsOp("~"))) r.Add(ns[i++]);
            if (i >= ns.Count || !IsOperand(ns[i])) return null;
            r.Add(ns[i++]);
            // dotted names and function calls
            while (i + 1 < ns.Count && ns[i].T != null && ns[i].T.Kind == K.Dot) { r.Add(ns[i++]); r.Add(ns[i++]); }
            if (i < ns.Count && ns[i].IsGroup && !ns[i].IsCase && r[^1].T != null && (r[^1].T.Kind == K.Word || r[^1].T.Kind == K.QIdent)) r.Add(ns[i++]);
            // a window function's OVER (...) belongs to its call
            if (i + 1 < ns.Count && ns[i].T != null && ns[i].T.Kind == K.Word && ns[i].T.Text.Equals("OVER", StringComparison.OrdinalIgnoreCase) && ns[i + 1].IsGroup) { r.Add(ns[i++]); r.Add(ns[i++]); }
            if (i < ns.Count && ns[i].T != null && ns[i].Out == null && (ns[i].T.IsOp("*") || ns[i].T.IsOp("/") || ns[i].T.IsOp("%"))) { r.Add(ns[i++]); continue; }
            return r;
        }
    }

    // ---------- statements ----------
    public string Statement(List<Tok> toks, out string kind)
    {
        var t = Prepass(toks);
        int p = 0;
        var ns = Tree(t, ref p, false, false);
        kind = ns.Count > 0 && ns[0].T != null ? ns[0].T.U ?? "" : "";
        if (kind == "WITH")
        {
            // CTE: the statement kind is the first main keyword after the CTE groups
            foreach (var n in ns) if (n.Word("SELECT") || n.Word("INSERT") || n.Word("UPDATE") || n.Word("DELETE")) { kind = n.T.U; break; }
        }
        if (kind == "CREATE" || kind == "ALTER" || kind == "DROP" || kind == "TRUNCATE") return Ddl(ns, ref kind);
        // query hints (OPTION (RECOMPILE) ...) end a statement; SQLite has none
        int opt = ns.FindIndex(n => n.Word("OPTION"));
        if (opt > 0 && opt + 1 < ns.Count && ns[opt + 1].IsGroup) ns.RemoveRange(opt, 2);
        bool plain = ns.Count > 0 && !ns[0].Word("WITH");
        if (kind == "SELECT" && plain) SelectInto(ns, ref kind);
        if (kind == "INSERT" && plain) Insert(ns);
        if (kind == "UPDATE" && plain) Update(ns);
        if (kind == "DELETE" && plain) Delete(ns);
        Transform(ns);
        return Emit(ns);
    }

    /// <summary>Translates an expression to SQLite (for SET, IF, RETURN, DECLARE).</summary>
    public string Expression(List<Tok> toks)
    {
        var t = Prepass(toks); int p = 0;
        var ns = Tree(t, ref p, false, false);
        Transform(ns);
        return Emit(ns);
    }

    void SelectInto(List<Node> ns, ref string kind)
    {
        int into = ns.FindIndex(n => n.Word("INTO"));
        if (into < 0) return;
        var target = ns[into + 1];
        var name = target.T.Text;
        ns.RemoveRange(into, 2);
        ns.Insert(0, Node.Raw("CREATE " + (name.StartsWith('#') ? "TEMP " : "") + "TABLE " + QI(name) + " AS"));
        kind = "SELECTINTO";
    }

    void Insert(List<Node> ns)
    {
        // INSERT [INTO] t [(cols)] [OUTPUT ...] VALUES (...) | SELECT ...
        int k = 1;
        if (k < ns.Count && ns[k].Word("INTO")) k++;
        if (k >= ns.Count) return;
        var table = InsertTable = ns[k].T?.Text;
        k++;
        List<string> cols = null;
        if (k < ns.Count && ns[k].IsGroup) { cols = Args(ns[k].Kids).Select(a => a.LastOrDefault()?.T?.Text).ToList(); k++; }
        // an IDENTITY column takes a value only while SET IDENTITY_INSERT is ON for its table
        if (cols != null && table != null && _s.IdentityColumn(table) is string idc && cols.Contains(idc, StringComparer.OrdinalIgnoreCase)
            && !string.Equals(_s.IdentityInsert, table, StringComparison.OrdinalIgnoreCase))
            throw new TsqlException(544, $"Cannot insert explicit value for identity column in table '{table}' when IDENTITY_INSERT is set to OFF.");
        Output(ns, k, ns.Count);
        // wrap values of date, bit and decimal columns so that they are stored in the canonical form (Conv.StoreFunc)
        int v = ns.FindIndex(n => n.Word("VALUES"));
        if (v < 0 && cols != null && table != null) { InsertSelect(ns, k, table, cols); return; }
        if (v < 0 || table == null) return;
        var types = _s.ColumnTypes(table);
        if (cols == null) cols = types.Keys.ToList();
        Dictionary<string, string> defaults = null;
        for (int j = v + 1; j < ns.Count; j++)
        {
            if (!ns[j].IsGroup) continue;
            var args = Args(ns[j].Kids);
            if (args.Count != cols.Count) continue;
            var newKids = new List<Node>();
            for (int c = 0; c < args.Count; c++)
            {
                if (c > 0) newKids.Add(Node.Raw(","));
                // VALUES (..., DEFAULT, ...): the column's default (SQLite has no DEFAULT keyword there)
                if (args[c].Count == 1 && args[c][0].Word("DEFAULT"))
                {
                    defaults ??= _s.ColumnDefaults(table);
                    args[c] = new List<Node> { Node.Raw(cols[c] != null && defaults.TryGetValue(cols[c], out var dv) ? "(" + dv + ")" : "NULL") };
                }
                var f = cols[c] != null && types.TryGetValue(cols[c], out var ty) ? Conv.StoreFunc(ty) : null;
                if (f != null) { newKids.Add(Node.Raw(f + "(")); newKids.AddRange(args[c]); newKids.Add(Node.Raw(", NULL)")); }
                else newKids.AddRange(args[c]);
            }
            ns[j].Kids = newKids;
        }
    }

    // INSERT t (cols) SELECT ...: the selected values of date, bit and decimal columns are stored in the canonical form as well (SQL Server
    // converts them to the column's type), the SELECT read as WITH __ins(__c0, ...) AS (SELECT ...) SELECT f(__c0), ... FROM __ins
    void InsertSelect(List<Node> ns, int from, string table, List<string> cols)
    {
        int s = ns.FindIndex(from, n => n.Word("SELECT"));
        if (s < 0) return;
        var types = _s.ColumnTypes(table);
        var funcs = cols.Select(c => c != null && types.TryGetValue(c, out var ty) ? Conv.StoreFunc(ty) : null).ToList();
        if (funcs.All(f => f == null)) return;
        // the first SELECT's list must give one value per column (no *)
        int n = 1;
        for (int j = s + 1; j < ns.Count && !(ns[j].Word("FROM") || ns[j].Word("UNION") || ns[j].Word("WHERE")); j++)
        {
            if (ns[j].T?.Kind == K.Comma) n++;
            else if (ns[j].T != null && ns[j].T.IsOp("*") && (ns[j - 1].Word("SELECT") || ns[j - 1].T?.Kind is K.Comma or K.Dot)) return;
        }
        if (n != cols.Count) return;
        var inner = new Node { Kids = ns.GetRange(s, ns.Count - s) };
        ns.RemoveRange(s, ns.Count - s);
        ns.Add(Node.Raw("WITH __ins(" + string.Join(", ", cols.Select((_, c) => "__c" + c)) + ") AS"));
        ns.Add(inner);
        ns.Add(Node.Raw("SELECT " + string.Join(", ", funcs.Select((f, c) => f == null ? "__c" + c : $"{f}(__c{c}, NULL)")) + " FROM __ins"));
    }

    void Output(List<Node> ns, int from, int to)
    {
        int o = ns.FindIndex(from, n => n.Word("OUTPUT"));
        if (o < 0) return;
        int e = o + 1;
        while (e < ns.Count && !(ns[e].Word("VALUES") || ns[e].Word("SELECT") || ns[e].Word("WHERE") || ns[e].Word("FROM") || ns[e].Word("DEFAULT"))) e++;
        var outNodes = ns.GetRange(o + 1, e - o - 1);
        ns.RemoveRange(o, e - o);
        // Inserted.X / Deleted.X -> X
        var cleaned = new List<Node>();
        for (int i = 0; i < outNodes.Count; i++)
        {
            // Only the Inserted. or Deleted. prefix is dropped, so in an UPDATE a Deleted.x column
            // reads through SQLite's RETURNING, which gives the value after the change. SQL
            // Server's Deleted gives the value before it.
            if ((outNodes[i].Word("INSERTED") || outNodes[i].Word("DELETED")) && i + 1 < outNodes.Count && outNodes[i + 1].T?.Kind == K.Dot) { i++; continue; }
            cleaned.Add(outNodes[i]);
        }
        ns.Add(Node.Raw("RETURNING"));
        ns.AddRange(cleaned);
    }

    static readonly HashSet<string> JoinWords = new(StringComparer.OrdinalIgnoreCase) { "INNER", "JOIN", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "ON", "WHERE" };

    void Update(List<Node> ns)
    {
        // UPDATE t SET ... [OUTPUT ...] [FROM ...] [WHERE ...]
        if (ns.Count > 3 && ns[1].Word("TOP"))
        {
            // UPDATE TOP (n) t SET ... [FROM ...] [WHERE ...] -> UPDATE t SET ... WHERE rowid IN (SELECT t.rowid FROM ... [WHERE ...] LIMIT n)
            var n = Emit(ns[2]);
            ns.RemoveRange(1, 2);
            var t = ns[1].T?.Text;
            int set1 = ns.FindIndex(x => x.Word("SET"));
            int from1 = set1 < 0 ? -1 : ns.FindIndex(set1 + 1, x => x.Word("FROM"));
            int where1 = set1 < 0 ? -1 : ns.FindIndex(set1 + 1, x => x.Word("WHERE"));
            int cut = from1 > 0 ? from1 : where1;
            if (t == null || cut < 0) return;
            var sub = new List<Node> { Node.Raw($"SELECT {QI(t)}.rowid") };
            if (from1 < 0) sub.Add(Node.Raw("FROM " + QI(t)));
            sub.AddRange(ns.GetRange(cut, ns.Count - cut));
            sub.Add(Node.Raw("LIMIT " + n));
            ns.RemoveRange(cut, ns.Count - cut);
            ns.Add(Node.Raw("WHERE rowid IN"));
            ns.Add(new Node { Kids = sub });
        }
        var target = ns[1].T?.Text;
        int setAt = ns.FindIndex(n => n.Word("SET"));
        if (setAt < 0) return;
        int from = ns.FindIndex(setAt + 1, n => n.Word("FROM"));
        int where = ns.FindIndex(setAt + 1, n => n.Word("WHERE"));
        // the real table behind an alias: UPDATE t1 SET ... FROM tbl t1
        string real = target, alias = null;
        if (from > 0 && from + 2 < ns.Count && IsName(ns[from + 1]))
        {
            int k = from + 2;
            if (ns[k].Word("AS")) k++;
            if (k < ns.Count && IsName(ns[k]) && !JoinWords.Contains(ns[k].T.Text) && string.Equals(ns[k].T.Text, target, StringComparison.OrdinalIgnoreCase))
            { real = ns[from + 1].T.Text; alias = target; }
            // or joined further on: UPDATE t1 SET ... FROM a INNER JOIN tbl t1 ON ...
            int end = where > 0 ? where : ns.Count;
            for (int j = from + 2; alias == null && j + 1 < end; j++)
            {
                int m = ns[j + 1].Word("AS") ? j + 2 : j + 1;
                if (ns[j - 1].Word("JOIN") && IsName(ns[j]) && m < end && IsName(ns[m]) && string.Equals(ns[m].T.Text, target, StringComparison.OrdinalIgnoreCase))
                { real = ns[j].T.Text; alias = target; }
            }
        }
        var types = real != null ? _s.ColumnTypes(real) : new();
        // SET col = value: no qualifier on the left (SQLite), date, bit and decimal values in their stored form
        int setEnd = new[] { from, where, ns.FindIndex(setAt + 1, n => n.Word("OUTPUT")), ns.FindIndex(setAt + 1, n => n.Out == "WHERE rowid IN") }.Where(x => x > 0).DefaultIfEmpty(ns.Count).Min();
        var assigns = Args(ns.GetRange(setAt + 1, setEnd - setAt - 1));
        var rebuilt = new List<Node>();
        foreach (var a in assigns)
        {
            if (rebuilt.Count > 0) rebuilt.Add(Node.Raw(","));
            int eq = a.FindIndex(n => n.T != null && n.T.IsOp("="));
            if (eq >= 3 && a[eq - 2].T?.Kind == K.Dot) { a.RemoveRange(0, eq - 1); eq = 1; }
            var col = eq > 0 ? a[eq - 1].T?.Text : null;
            var f = col != null && types.TryGetValue(col, out var ty) ? Conv.StoreFunc(ty) : null;
            if (f != null) { rebuilt.AddRange(a.Take(eq + 1)); rebuilt.Add(Node.Raw(f + "(")); rebuilt.AddRange(a.Skip(eq + 1)); rebuilt.Add(Node.Raw(", NULL)")); }
            else rebuilt.AddRange(a);
        }
        ns.RemoveRange(setAt + 1, setEnd - setAt - 1);
        ns.InsertRange(setAt + 1, rebuilt);
        Output(ns, setAt, ns.Count);
        from = ns.FindIndex(setAt + 1, n => n.Word("FROM"));
        if (from < 0) return;
        where = ns.FindIndex(from, n => n.Word("WHERE"));
        int ret = ns.FindIndex(from, n => n.Out == "RETURNING");
        int fromEnd = where >= 0 ? where : ret >= 0 ? ret : ns.Count;
        var fromNodes = ns.GetRange(from + 1, fromEnd - from - 1);
        var whereNodes = where >= 0 ? ns.GetRange(where + 1, (ret >= 0 ? ret : ns.Count) - where - 1) : new List<Node>();
        var tail = ret >= 0 ? ns.GetRange(ret, ns.Count - ret) : new List<Node>();
        if (fromNodes.Count == 1 && string.Equals(fromNodes[0].T?.Text, target, StringComparison.OrdinalIgnoreCase))
        { ns.RemoveRange(from, fromEnd - from); return; }
        if (UpdateFromJoins(ns, from, fromNodes, whereNodes, tail, real, alias)) return;
        // first FROM item is the target itself: take it out, its join condition goes to WHERE (SQLite UPDATE ... FROM)
        if (!(IsName(fromNodes[0]) && (string.Equals(fromNodes[0].T.Text, real, StringComparison.OrdinalIgnoreCase)))) return;
        int i = 1;
        if (i < fromNodes.Count && fromNodes[i].Word("AS")) i++;
        if (alias != null || (i < fromNodes.Count && IsName(fromNodes[i]) && !JoinWords.Contains(fromNodes[i].T.Text) && fromNodes[i].T.Kind != K.Comma)) i++;
        var rest = fromNodes.Skip(i).ToList();
        var cond = new List<Node>();
        if (rest.Count > 0 && rest[0].T?.Kind == K.Comma) rest.RemoveAt(0);
        else if (rest.Count > 0)
        {
            int j = 0;
            while (j < rest.Count && (rest[j].Word("INNER") || rest[j].Word("LEFT") || rest[j].Word("RIGHT") || rest[j].Word("OUTER") || rest[j].Word("CROSS") || rest[j].Word("JOIN"))) j++;
            rest.RemoveRange(0, j);
            int on = rest.FindIndex(n => n.Word("ON"));
            if (on >= 0)
            {
                int next = rest.FindIndex(on + 1, n => n.Word("INNER") || n.Word("LEFT") || n.Word("RIGHT") || n.Word("JOIN") || n.Word("CROSS") || n.Word("FULL"));
                if (next < 0) next = rest.Count;
                cond = rest.GetRange(on + 1, next - on - 1);
                rest.RemoveRange(on, next - on);
            }
        }
        ns.RemoveRange(from, ns.Count - from);
        ns[1] = Node.Raw(QI(real) + (alias != null ? " AS " + QI(alias) : ""));
        if (rest.Count > 0) { ns.Add(Node.Raw("FROM")); ns.AddRange(rest); }
        if (cond.Count > 0 || whereNodes.Count > 0)
        {
            ns.Add(Node.Raw("WHERE"));
            if (cond.Count > 0) ns.Add(new Node { Kids = cond });
            if (cond.Count > 0 && whereNodes.Count > 0) ns.Add(Node.Raw("AND"));
            if (whereNodes.Count > 0) ns.Add(new Node { Kids = whereNodes });
        }
        ns.AddRange(tail);
    }

    static bool IsJoinWord(Node n) => n.Word("INNER") || n.Word("LEFT") || n.Word("RIGHT") || n.Word("FULL") || n.Word("OUTER") || n.Word("CROSS") || n.Word("JOIN");

    /// <summary>
    /// UPDATE t SET ... FROM ... with t among the FROM items, as SQL Server runs it: SQLite's UPDATE ... FROM holds the target
    /// apart and lets no ON clause name it, so t's item goes and each inner (or cross) join becomes a comma join whose ON
    /// condition goes to the WHERE (the same rows); outer joins stay. False where that cannot be done (t outer-joined, APPLY).
    /// </summary>
    bool UpdateFromJoins(List<Node> ns, int from, List<Node> fromNodes, List<Node> whereNodes, List<Node> tail, string real, string alias)
    {
        var items = new List<(List<Node> join, List<Node> table, List<Node> on)>();
        for (int i = 0; i < fromNodes.Count;)
        {
            var join = new List<Node>();
            while (i < fromNodes.Count && (fromNodes[i].T?.Kind == K.Comma || IsJoinWord(fromNodes[i]))) join.Add(fromNodes[i++]);
            int s = i;
            while (i < fromNodes.Count && !fromNodes[i].Word("ON") && fromNodes[i].T?.Kind != K.Comma && !IsJoinWord(fromNodes[i])) i++;
            var table = fromNodes.GetRange(s, i - s);
            var on = new List<Node>();
            if (i < fromNodes.Count && fromNodes[i].Word("ON"))
                for (i++; i < fromNodes.Count && fromNodes[i].T?.Kind != K.Comma && !IsJoinWord(fromNodes[i]); i++) on.Add(fromNodes[i]);
            if (table.Count == 0 || table.Any(n => n.Word("APPLY"))) return false;
            items.Add((join, table, on));
        }
        int t = items.FindIndex(it => IsName(it.table[0]) && string.Equals(it.table[0].T.Text, real, StringComparison.OrdinalIgnoreCase)
            && (alias == null || string.Equals(it.table[^1].T?.Text, alias, StringComparison.OrdinalIgnoreCase)));
        if (t < 0) return false;
        var conds = new List<List<Node>>();
        var rest = new List<Node>();
        for (int k = 0; k < items.Count; k++)
        {
            var (join, table, on) = items[k];
            bool inner = join.All(n => n.Word("INNER") || n.Word("CROSS") || n.Word("JOIN") || n.T?.Kind == K.Comma);
            if (k == t && !inner) return false;
            if (inner && on.Count > 0) conds.Add(on);
            if (k == t) continue;
            if (inner) { if (rest.Count > 0) rest.Add(Node.Raw(",")); rest.AddRange(table); continue; }
            if (rest.Count == 0) return false;
            rest.AddRange(join); rest.AddRange(table);
            if (on.Count > 0) { rest.Add(Node.Raw("ON")); rest.AddRange(on); }
        }
        var tt = items[t].table;
        var a = alias ?? (tt.Count > 1 && IsName(tt[^1]) ? tt[^1].T.Text : null);
        ns.RemoveRange(from, ns.Count - from);
        ns[1] = Node.Raw(QI(real) + (a != null ? " AS " + QI(a) : ""));
        if (rest.Count > 0) { ns.Add(Node.Raw("FROM")); ns.AddRange(rest); }
        if (whereNodes.Count > 0) conds.Add(whereNodes);
        for (int k = 0; k < conds.Count; k++) { ns.Add(Node.Raw(k == 0 ? "WHERE" : "AND")); ns.Add(new Node { Kids = conds[k] }); }
        ns.AddRange(tail);
        return true;
    }

    void Delete(List<Node> ns)
    {
        // DELETE [FROM] t FROM ... WHERE ... -> DELETE FROM t WHERE rowid IN (SELECT t.rowid FROM ... WHERE ...)
        int k = 1;
        if (k < ns.Count && ns[k].Word("FROM")) k++;
        if (k >= ns.Count) return;
        var target = ns[k].T?.Text;
        int from2 = ns.FindIndex(k + 1, n => n.Word("FROM"));
        if (from2 < 0) { if (k == 1) ns.Insert(1, Node.Raw("FROM")); return; }
        var rest = ns.GetRange(from2, ns.Count - from2);
        string real = target;
        for (int i = 1; i + 1 < rest.Count; i++)
            if (IsName(rest[i]) && !JoinWords.Contains(rest[i].T.Text) && !rest[i].Word("AS") && IsName(rest[i + 1]) && string.Equals(rest[i + 1].T.Text, target, StringComparison.OrdinalIgnoreCase)) real = rest[i].T.Text;
            else if (i + 2 < rest.Count && rest[i + 1].Word("AS") && IsName(rest[i]) && string.Equals(rest[i + 2].T?.Text, target, StringComparison.OrdinalIgnoreCase)) real = rest[i].T.Text;
        var sub = new List<Node> { Node.Raw($"SELECT {QI(target)}.rowid") };
        sub.AddRange(rest);
        ns.RemoveRange(1, ns.Count - 1);
        ns.Add(Node.Raw("FROM " + QI(real) + " WHERE rowid IN"));
        ns.Add(new Node { Kids = sub });
    }

    // ---------- DDL ----------
    string Ddl(List<Node> ns, ref string kind)
    {
        var what = ns.Count > 1 ? ns[1].T?.U : null;
        // TRUNCATE becomes a plain DELETE here. An AUTOINCREMENT table keeps its sqlite_sequence
        // value after a DELETE, so the identity counter is not reset, while SQL Server's TRUNCATE
        // TABLE reseeds the identity column.
        if (kind == "TRUNCATE") { kind = "DELETE"; return "DELETE FROM " + QI(ns[2].T.Text); }
        if (kind == "CREATE" && what == "TABLE") return CreateTable(ns);
        if (kind == "CREATE" && (what == "SEQUENCE"))
        {
            long start = 1, inc = 1;
            for (int i = 3; i < ns.Count; i++)
            {
                // a negative value comes as two tokens: "-" and the number
                long Num(int at) => Emit(ns[at]).Trim() == "-" && at + 1 < ns.Count ? -long.Parse(Emit(ns[at + 1]).Trim()) : long.Parse(Emit(ns[at]).Replace(" ", ""));
                // Only START WITH and INCREMENT BY are read, and the start defaults to 1.
                // MINVALUE, MAXVALUE and CYCLE are ignored, while SQL Server enforces them and by
                // default starts an ascending sequence at its type's minimum.
                if (ns[i].Word("START") && i + 2 < ns.Count) start = Num(i + 2);
                if (ns[i].Word("INCREMENT") && i + 2 < ns.Count) inc = Num(i + 2);
            }
            kind = "DDL";
            return $"INSERT OR REPLACE INTO __seq(name, nextval, inc) VALUES ({Q(ns[2].T.Text)}, {start}, {inc})";
        }
        if ((kind == "CREATE" || kind == "ALTER") && what == "VIEW")
        {
            int asAt = ns.FindIndex(n => n.Word("AS"));
            var body = ns.GetRange(asAt + 1, ns.Count - asAt - 1);
            var sel = body.Where(n => !(n.T != null && n.T.Kind == K.Semi)).ToList();
            var name = ns[2].T.Text;
            var selKind = "SELECT";
            SelectInto(sel, ref selKind);
            Transform(sel);
            var alter = kind == "ALTER";
            kind = "DDL";
            return (alter ? $"DROP VIEW IF EXISTS {QI(name)}; " : "") + $"CREATE VIEW {QI(name)} AS " + Emit(sel);
        }
        if (kind == "CREATE" && (what == "INDEX" || what == "UNIQUE" || what == "NONCLUSTERED" || what == "CLUSTERED"))
        {
            int on = ns.FindIndex(n => n.Word("ON"));
            int idx = ns.FindIndex(n => n.Word("INDEX"));
            var cols = ns[on + 2];
            kind = "DDL";
            // Only the first token of each index column is kept, so ASC/DESC are dropped, and no
            // INCLUDE list or filtering WHERE is carried over. CLUSTERED and NONCLUSTERED both
            // give a plain SQLite index.
            var colList = string.Join(", ", Args(cols.Kids).Select(a => Emit(a.Take(1).ToList())));
            return $"CREATE {(what == "UNIQUE" ? "UNIQUE " : "")}INDEX IF NOT EXISTS {QI(ns[idx + 1].T.Text)} ON {QI(ns[on + 1].T.Text)} ({colList})";
        }
        if (kind == "DROP")
        {
            kind = "DDL";
            bool ifExists = ns.Count > 3 && ns[2].Word("IF");
            int nameAt = ifExists ? 4 : 2;
            var names = Args(ns.GetRange(nameAt, ns.Count - nameAt)).Select(a => a.Last().T.Text).ToList();
            if (what is "PROCEDURE" or "PROC" or "FUNCTION" or "TRIGGER") return string.Join("; ", names.Select(n => $"DELETE FROM __procs WHERE name = {Q(n)} COLLATE NOCASE"));
            if (what == "SEQUENCE") return string.Join("; ", names.Select(n => $"DELETE FROM __seq WHERE name = {Q(n)} COLLATE NOCASE"));
            if (what == "INDEX") return string.Join("; ", names.Select(n => $"DROP INDEX IF EXISTS {QI(n)}"));
            if (what == "TABLE")
            {
                // SQL Server keeps a table that another table's foreign key references
                foreach (var n in names)
                {
                    var fk = _s.ForeignKeysTo(n).FirstOrDefault();
                    if (fk != null) throw new TsqlException(3726, $"Could not drop object '{n}' because it is referenced by a FOREIGN KEY constraint.");
                }
                return string.Join("; ", names.Select(n => $"DROP TABLE {(ifExists ? "IF EXISTS " : "")}{QI(n)}" + (n.StartsWith('#') ? "" : $"; DELETE FROM __fks WHERE tbl = {Q(n)}")));
            }
            return string.Join("; ", names.Select(n => $"DROP {what} {(ifExists ? "IF EXISTS " : "")}{QI(n)}"));
        }
        if (kind == "ALTER" && what == "TABLE")
        {
            kind = "DDL";
            var table = ns[2].T.Text;
            int k = 3;
            if (ns[k].Word("WITH") && k + 1 < ns.Count && (ns[k + 1].Word("CHECK") || ns[k + 1].Word("NOCHECK"))) k += 2;
            var act = ns[k].T?.U;
            if (act == "ADD")
            {
                var sql = new List<string>();
                foreach (var c in Args(ns.GetRange(k + 1, ns.Count - k - 1)))
                {
                    if (c.Count == 0) continue;
                    // Of the constraints added by ALTER TABLE, only foreign keys are recorded
                    // here. PRIMARY KEY, UNIQUE, CHECK and DEFAULT constraints added this way are
                    // not applied, while SQL Server enforces them.
                    if (c[0].Word("CONSTRAINT") || c[0].Word("PRIMARY") || c[0].Word("FOREIGN") || c[0].Word("UNIQUE") || c[0].Word("CHECK") || c[0].Word("DEFAULT"))
                    {
                        // of the table constraints only foreign keys are kept (in the stand-in's catalog)
                        var fk = TableForeignKey(c, table);
                        if (fk != null) sql.Add(ForeignKeyRows(table, new List<Fk> { fk }, null));
                        continue;
                    }
                    _fks.Clear();
                    sql.Add($"ALTER TABLE {QI(table)} ADD COLUMN " + ColumnDef(c, out _));
                    if (_fks.Count > 0) sql.Add(ForeignKeyRows(table, _fks, null));
                }
                return string.Join("; ", sql.Where(x => x.Length > 0));
            }
            if (act == "DROP")
            {
                if (ns[k + 1].Word("CONSTRAINT"))
                {
                    // a foreign key leaves the catalog; other constraints are not kept
                    int c0 = k + 2;
                    if (c0 + 1 < ns.Count && ns[c0].Word("IF") && ns[c0 + 1].Word("EXISTS")) c0 += 2;
                    var names = Args(ns.GetRange(c0, ns.Count - c0)).Where(a => a.Count > 0).Select(a => Q(a.Last().T.Text));
                    return $"DELETE FROM __fks WHERE tbl = {Q(table)} AND name IN ({string.Join(", ", names)})";
                }
                int c = ns[k + 1].Word("COLUMN") ? k + 2 : k + 1;
                // SQL Server binds a view's columns when the view runs, so a column that views name can be dropped (and
                // added again); SQLite checks every view on DROP COLUMN, so the views step aside and come back unchanged
                return string.Join("; ", _s.Strings("SELECT name FROM sqlite_master WHERE type = $t", "view").Select(v => "DROP VIEW " + QI(v))
                    .Append($"ALTER TABLE {QI(table)} DROP COLUMN {QI(ns[c].T.Text)}").Concat(_s.Strings("SELECT sql FROM sqlite_master WHERE type = $t", "view")));
            }
            // ALTER TABLE actions other than ADD and DROP, such as ALTER COLUMN, translate to
            // empty SQL in this stub, whereas SQL Server changes the table.
            return "";
        }
        kind = "DDL";
        return "";
    }

    string CreateTable(List<Node> ns)
    {
        var name = ns[2].T.Text;
        var body = ns[3];
        var defs = new List<string>();
        string identityCol = null;
        var pk = new List<string>();
        _fks.Clear();
        var fks = new List<Fk>();
        string colPk = null;
        foreach (var a in Args(body.Kids))
        {
            if (a.Count == 0) continue;
            var f = a[0];
            // In CREATE TABLE, a table-level UNIQUE or CHECK constraint is dropped here, and only
            // PRIMARY KEY columns and foreign keys are kept. SQL Server enforces both.
            if (f.Word("CONSTRAINT") || f.Word("PRIMARY") || f.Word("FOREIGN") || f.Word("UNIQUE") || f.Word("CHECK") || f.Word("INDEX"))
            {
                int p = a.FindIndex(n => n.Word("PRIMARY"));
                if (p >= 0)
                {
                    var g = a.Skip(p).FirstOrDefault(n => n.IsGroup);
                    if (g != null) pk.AddRange(Args(g.Kids).Select(x => x[0].T.Text));
                }
                var fk = TableForeignKey(a, name);
                if (fk != null) fks.Add(fk);
                continue;
            }
            var def = ColumnDef(a, out bool ident);
            if (ident) identityCol = a[0].T.Text;
            if (def.EndsWith(" PRIMARY KEY") || def.Contains(" PRIMARY KEY ")) colPk = a[0].T.Text;
            defs.Add(def);
        }
        fks.InsertRange(0, _fks);
        if (pk.Count > 0 && !(pk.Count == 1 && string.Equals(pk[0], identityCol, StringComparison.OrdinalIgnoreCase)))
            defs.Add((identityCol != null ? "UNIQUE (" : "PRIMARY KEY (") + string.Join(", ", pk.Select(QI)) + ")"); // the IDENTITY column is SQLite's key
        else if (pk.Count == 1 && identityCol == null) defs.Add("PRIMARY KEY (" + QI(pk[0]) + ")");
        var create = "CREATE " + (name.StartsWith('#') ? "TEMP " : "") + "TABLE " + QI(name) + " (" + string.Join(", ", defs) + ")";
        // foreign keys are not kept for temporary tables (as in SQL Server)
        if (fks.Count == 0 || name.StartsWith('#')) return create;
        return create + "; " + ForeignKeyRows(name, fks, pk.Count > 0 ? pk : colPk != null ? new List<string> { colPk } : new List<string>());
    }

    // ---------- foreign keys: kept in __fks (SQLite does not name them), read by sys.foreign_keys ----------
    public sealed class Fk { public string Name, RefTable, OnDelete = "NO_ACTION", OnUpdate = "NO_ACTION"; public List<string> Cols = new(), RefCols = new(); }
    readonly List<Fk> _fks = new();

    /// <summary>REFERENCES t [(cols)] [ON DELETE|UPDATE action]..., from a[i] = REFERENCES; i ends on the last node read.</summary>
    static Fk References(List<Node> a, ref int i, string name, List<string> cols)
    {
        var fk = new Fk { Name = name, Cols = cols };
        i++;
        while (i + 2 < a.Count && a[i + 1].T?.Kind == K.Dot) i += 2; // schema.table
        fk.RefTable = a[i].T?.Text;
        if (i + 1 < a.Count && a[i + 1].IsGroup) { i++; fk.RefCols = Args(a[i].Kids).Where(x => x.Count > 0).Select(x => x[0].T.Text).ToList(); }
        while (i + 2 < a.Count && a[i + 1].Word("ON") && (a[i + 2].Word("DELETE") || a[i + 2].Word("UPDATE")))
        {
            bool del = a[i + 2].Word("DELETE");
            i += 3;
            if (i >= a.Count) break;
            string act = a[i].T?.U ?? "";
            if ((act == "NO" || act == "SET") && i + 1 < a.Count) { act += "_" + a[i + 1].T?.U; i++; }
            if (del) fk.OnDelete = act; else fk.OnUpdate = act;
        }
        if (i + 3 < a.Count && a[i + 1].Word("NOT") && a[i + 2].Word("FOR") && a[i + 3].Word("REPLICATION")) i += 3;
        return fk;
    }

    /// <summary>[CONSTRAINT name] FOREIGN KEY (cols) REFERENCES ... as a table constraint; null for other constraints.</summary>
    static Fk TableForeignKey(List<Node> a, string table)
    {
        int f = a.FindIndex(n => n.Word("FOREIGN"));
        int r = a.FindIndex(n => n.Word("REFERENCES"));
        if (f < 0 || r < 0) return null;
        string name = a[0].Word("CONSTRAINT") ? a[1].T?.Text : null;
        var cols = a.Skip(f).FirstOrDefault(n => n.IsGroup) is { } g ? Args(g.Kids).Where(x => x.Count > 0).Select(x => x[0].T.Text).ToList() : new List<string>();
        return References(a, ref r, name, cols);
    }

    /// <summary>The rows of __fks for the foreign keys of a table (ownPk: the key of the table itself, for a key that references it).</summary>
    string ForeignKeyRows(string table, List<Fk> fks, List<string> ownPk)
    {
        var sql = new List<string>();
        foreach (var fk in fks)
        {
            bool self = string.Equals(fk.RefTable, table, StringComparison.OrdinalIgnoreCase);
            var name = fk.Name ?? $"FK__{Cut(table, 9)}__{Cut(fk.Cols.FirstOrDefault() ?? "", 5)}__{Random.Shared.NextInt64():X16}";
            if (!self && !_s.TableExists(fk.RefTable)) throw new TsqlException(1767, $"Foreign key '{name}' references invalid table '{fk.RefTable}'.");
            var refCols = fk.RefCols.Count > 0 ? fk.RefCols : self && ownPk != null ? ownPk : _s.PrimaryKey(fk.RefTable);
            if (refCols.Count != fk.Cols.Count) throw new TsqlException(1778, $"Column '{fk.RefTable}' is not the same length or scale as referencing column in foreign key '{name}'.");
            if (_s.ForeignKeyExists(name)) throw new TsqlException(2714, $"There is already an object named '{name}' in the database.");
            for (int k = 0; k < fk.Cols.Count; k++)
                sql.Add($"INSERT INTO __fks(name, ord, tbl, col, ref_tbl, ref_col, on_delete, on_update) VALUES ({Q(name)}, {k + 1}, {Q(table)}, {Q(fk.Cols[k])}, {Q(fk.RefTable)}, {Q(refCols[k])}, {Q(fk.OnDelete)}, {Q(fk.OnUpdate)})");
        }
        return string.Join("; ", sql);
    }

    static string Cut(string s, int n) => s.Length > n ? s[..n] : s;

    string ColumnDef(List<Node> a, out bool identity)
    {
        identity = false;
        var col = a[0].T.Text;
        int i = 1;
        // computed column
        if (i < a.Count && a[i].Word("AS"))
        {
            var e = a.Skip(i + 1).TakeWhile(n => !n.Word("PERSISTED")).ToList();
            Transform(e);
            return QI(col) + " GENERATED ALWAYS AS (" + Emit(e) + ") VIRTUAL";
        }
        var type = new StringBuilder(a[i].T.Text); i++;
        if (i < a.Count && a[i].IsGroup) { type.Append('(').Append(string.Join("", a[i].Kids.Select(k => k.T?.Text))).Append(')'); i++; }
        var t = type.ToString().ToLowerInvariant().Replace("(max)", "(-1)");
        bool notNull = false, pkey = false, unique = false;
        string def = null, constraint = null;
        for (; i < a.Count; i++)
        {
            var n = a[i];
            if (n.Word("CONSTRAINT") && i + 1 < a.Count) { constraint = a[i + 1].T?.Text; i++; continue; }
            if (n.Word("REFERENCES")) { _fks.Add(References(a, ref i, constraint, new List<string> { col })); constraint = null; continue; }
            // The IDENTITY(seed, increment) group is skipped, so SQLite's AUTOINCREMENT numbers
            // from 1 in steps of 1. SQL Server starts at the seed and adds the increment.
            if (n.Word("IDENTITY")) { identity = true; if (i + 1 < a.Count && a[i + 1].IsGroup) i++; }
            else if (n.Word("NOT") && i + 1 < a.Count && a[i + 1].Word("NULL")) { notNull = true; i++; }
            else if (n.Word("PRIMARY")) { pkey = true; i++; }
            else if (n.Word("UNIQUE")) unique = true;
            else if (n.Word("DEFAULT"))
            {
                var e = new List<Node> { a[i + 1] }; i++;
                if (a[i].T?.Text is "-" or "+" && i + 1 < a.Count) { e.Add(a[i + 1]); i++; }   // DEFAULT -1
                Transform(e);
                def = Emit(e);
                if (!def.StartsWith('(')) def = "(" + def + ")";
                // DEFAULT (NEXT VALUE FOR seq): the sequence's next value for each row that gives the column none
                foreach (var (p, seq) in Sequences.Where(q => def.Contains(q.param)).ToList()) { def = def.Replace(p, $"tsql_nextval({Q(seq)})"); Sequences.Remove((p, seq)); }
            }
            else if (n.Word("CHECK")) i++;
        }
        if (identity) return QI(col) + " INTEGER PRIMARY KEY AUTOINCREMENT";
        var sb = new StringBuilder(QI(col) + " " + t);
        // SQLite's NOCASE folds only ASCII letters, so 'é' and 'É' still compare unequal. A SQL
        // Server case-insensitive collation treats them as equal.
        if (Conv.IsTextType(t)) sb.Append(" COLLATE NOCASE");
        if (notNull) sb.Append(" NOT NULL");
        if (def != null) sb.Append(" DEFAULT " + def);
        if (pkey) sb.Append(" PRIMARY KEY");
        if (unique) sb.Append(" UNIQUE");
        return sb.ToString();
    }
}
