// Stand-in for Microsoft SQL Server: T-SQL lexer and statement parser (batches, procedure bodies).
using System.Text;

namespace SqlServerStandIn;

public enum K { Word, QIdent, Var, GVar, Str, Num, Op, LP, RP, Comma, Semi, Dot }

public sealed class Tok
{
    public K Kind;
    public string Text;      // Word/QIdent: name, Var: @name, Str: content, Num/Op: text
    public bool Unicode;     // N'...'
    public int Start, End;   // position in source
    public string U => Kind == K.Word ? Text.ToUpperInvariant() : null;
    public bool Is(string word) => Kind == K.Word && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
    public bool IsOp(string op) => Kind == K.Op && Text == op;
    public override string ToString() => Text;
    public Tok Clone() => (Tok)MemberwiseClone();
}

public static class Lexer
{
    public static List<Tok> Lex(string s)
    {
        var r = new List<Tok>();
        int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int depth = 0;
                do
                {
                    if (i + 1 < n && s[i] == '/' && s[i + 1] == '*') { depth++; i += 2; }
                    else if (i + 1 < n && s[i] == '*' && s[i + 1] == '/') { depth--; i += 2; }
                    else i++;
                } while (depth > 0 && i < n);
                continue;
            }
            int st = i;
            if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; var t = Str(s, ref i); t.Unicode = true; t.Start = st; r.Add(t); continue; }
            if (c == '\'') { var t = Str(s, ref i); t.Start = st; r.Add(t); continue; }
            if (c == '[')
            {
                var sb = new StringBuilder(); i++;
                while (i < n) { if (s[i] == ']') { if (i + 1 < n && s[i + 1] == ']') { sb.Append(']'); i += 2; continue; } i++; break; } sb.Append(s[i++]); }
                r.Add(new Tok { Kind = K.QIdent, Text = sb.ToString(), Start = st, End = i }); continue;
            }
            // Unlike SQL Server, where SET QUOTED_IDENTIFIER OFF makes double quotes delimit a
            // string, this stub always reads a double-quoted run as an identifier.
            if (c == '"')
            {
                var sb = new StringBuilder(); i++;
                while (i < n) { if (s[i] == '"') { if (i + 1 < n && s[i + 1] == '"') { sb.Append('"'); i += 2; continue; } i++; break; } sb.Append(s[i++]); }
                r.Add(new Tok { Kind = K.QIdent, Text = sb.ToString(), Start = st, End = i }); continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    r.Add(new Tok { Kind = K.Num, Text = s[st..i], Start = st, End = i }); continue;
                }
                while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                r.Add(new Tok { Kind = K.Num, Text = s[st..i], Start = st, End = i }); continue;
            }
            if (c == '@' || c == '#' || c == '_' || char.IsLetter(c))
            {
                i++;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                var w = s[st..i];
                var kind = w.StartsWith("@@") ? K.GVar : w.StartsWith('@') ? K.Var : K.Word;
                r.Add(new Tok { Kind = kind, Text = w, Start = st, End = i }); continue;
            }
            i++;
            K k = c switch { '(' => K.LP, ')' => K.RP, ',' => K.Comma, ';' => K.Semi, '.' => K.Dot, _ => K.Op };
            string op = c.ToString();
            if (k == K.Op && i < n)
            {
                var two = s.Substring(st, 2);
                if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>" or "+=" or "-=" or "*=" or "/=" or "%=" or "||" or "::") { op = two; i++; }
            }
            r.Add(new Tok { Kind = k, Text = op, Start = st, End = i });
        }
        return r;
    }

    static Tok Str(string s, ref int i)
    {
        var sb = new StringBuilder(); i++;
        while (i < s.Length)
        {
            if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; }
            sb.Append(s[i++]);
        }
        return new Tok { Kind = K.Str, Text = sb.ToString(), End = i };
    }

    /// <summary>Splits a script at lines holding only GO.</summary>
    public static IEnumerable<string> SplitGo(string script)
    {
        var sb = new StringBuilder();
        foreach (var line in script.Replace("\r\n", "\n").Split('\n'))
        {
            // A GO line with a repeat count, such as "GO 3", is not taken as a separator here,
            // unlike sqlcmd and Management Studio, which run the batch that many times.
            if (line.Trim().TrimEnd(';').Equals("GO", StringComparison.OrdinalIgnoreCase)) { if (sb.Length > 0) yield return sb.ToString(); sb.Clear(); }
            else sb.Append(line).Append('\n');
        }
        if (sb.ToString().Trim().Length > 0) yield return sb.ToString();
    }
}

// ---------- statements ----------
public abstract class Stmt { public int Line; }
public sealed class BlockStmt : Stmt { public List<Stmt> Body = new(); }
public sealed class IfStmt : Stmt { public List<Tok> Cond; public Stmt Then, Else; }
public sealed class WhileStmt : Stmt { public List<Tok> Cond; public Stmt Body; }
public sealed class DeclareStmt : Stmt { public List<(string name, string type, List<Tok> init)> Vars = new(); }
public sealed class SetVarStmt : Stmt { public string Name; public string Op; public List<Tok> Expr; }
public sealed class SetOptionStmt : Stmt { public List<Tok> Toks; }
public sealed class ReturnStmt : Stmt { public List<Tok> Expr; }
public sealed class ExecStmt : Stmt { public string RetVar; public string Proc; public List<Tok> Dynamic; public List<(string name, List<Tok> expr, bool output)> Args = new(); }
public sealed class TranStmt : Stmt { public string Kind; }
public sealed class TryStmt : Stmt { public BlockStmt Try, Catch; }
public sealed class RaiseStmt : Stmt { public List<List<Tok>> Args; public bool Throw; }
public sealed class PrintStmt : Stmt { public List<Tok> Expr; }
public sealed class CreateProcStmt : Stmt { public string Name; public string Source; public bool Alter; }
/// <summary>CREATE TYPE name AS TABLE (...) (Def = "TABLE(...)"; other types are kept as no table type) and DROP TYPE.</summary>
public sealed class TypeStmt : Stmt { public string Name; public string Def; public bool Drop, IfExists; }
public sealed class UseStmt : Stmt { public string Db; }
public sealed class BackupStmt : Stmt { public string Db; public List<Tok> Path; }
public sealed class RestoreStmt : Stmt { public List<Tok> Toks; }
public sealed class AlterDbStmt : Stmt { public List<Tok> Toks; }
public sealed class LoopCtlStmt : Stmt { public bool Break; }
public sealed class SqlStmt : Stmt { public List<Tok> Toks; public string First; }

public sealed class Parser
{
    static readonly HashSet<string> StartKw = new(StringComparer.OrdinalIgnoreCase)
    {
        "SELECT","INSERT","UPDATE","DELETE","DECLARE","SET","IF","ELSE","WHILE","BEGIN","END","RETURN","EXEC","EXECUTE",
        "CREATE","DROP","ALTER","PRINT","RAISERROR","THROW","TRUNCATE","USE","COMMIT","ROLLBACK","SAVE","BACKUP","WITH",
        "MERGE","BREAK","CONTINUE","GRANT","DENY","REVOKE","OPEN","CLOSE","FETCH","DEALLOCATE","WAITFOR","RESTORE","KILL","CHECKPOINT","DBCC"
    };
    readonly List<Tok> _t;
    readonly string _src;
    int _p;
    public Parser(string src) { _src = src; _t = Lexer.Lex(src); }

    Tok Cur => _p < _t.Count ? _t[_p] : null;
    Tok Peek(int k = 1) => _p + k < _t.Count ? _t[_p + k] : null;
    bool AtWord(string w) => Cur != null && Cur.Is(w);

    public List<Stmt> ParseAll()
    {
        var r = new List<Stmt>();
        while (Cur != null)
        {
            if (Cur.Kind == K.Semi) { _p++; continue; }
            // a batch that starts with a procedure's name runs it (EXEC may be left out there)
            if (r.Count == 0 && Cur.Kind == K.Word && !StartKw.Contains(Cur.Text) && !(Peek() is { } nx && (nx.Kind == K.Op || nx.Kind == K.LP)))
            { _p--; r.Add(Exec()); continue; }
            r.Add(ParseStmt());
        }
        return r;
    }

    Stmt ParseStmt()
    {
        while (Cur != null && Cur.Kind == K.Semi) _p++;
        if (Cur == null) return new BlockStmt();
        var t = Cur;
        var u = t.U ?? "";
        if (t.Kind != K.Word) return Generic();
        switch (u)
        {
            case "BEGIN":
                {
                    var nx = Peek()?.U;
                    if (nx is "TRAN" or "TRANSACTION" or "DISTRIBUTED")
                    {
                        _p += nx == "DISTRIBUTED" ? 3 : 2;
                        SkipTranName();
                        return new TranStmt { Kind = "BEGIN" };
                    }
                    if (nx == "TRY")
                    {
                        _p += 2; var tr = Block("TRY");
                        BlockStmt ca = new();
                        if (AtWord("BEGIN") && Peek()?.U == "CATCH") { _p += 2; ca = Block("CATCH"); }
                        return new TryStmt { Try = tr, Catch = ca };
                    }
                    _p++;
                    return Block(null);
                }
            case "IF":
                {
                    _p++;
                    var s = new IfStmt { Cond = Expr(false) };
                    s.Then = ParseStmt();
                    while (Cur?.Kind == K.Semi) _p++;
                    if (AtWord("ELSE")) { _p++; s.Else = ParseStmt(); }
                    return s;
                }
            case "WHILE":
                { _p++; var s = new WhileStmt { Cond = Expr(false) }; s.Body = ParseStmt(); return s; }
            case "BREAK": _p++; return new LoopCtlStmt { Break = true };
            case "CONTINUE": _p++; return new LoopCtlStmt { Break = false };
            case "DECLARE":
                {
                    // SQL Server supports DECLARE name CURSOR, but this stub throws error 50000
                    // for it. The check only looks at the token two places ahead, so the CURSOR
                    // keyword must come right after the variable name.
                    if (Peek(2)?.U == "CURSOR") throw new TsqlException(50000, "Cursors are not supported by this SQL Server stand-in");
                    _p++;
                    var d = new DeclareStmt();
                    while (true)
                    {
                        var name = Cur.Text.ToLowerInvariant(); _p++;
                        if (AtWord("AS")) _p++;
                        var type = TypeName();
                        List<Tok> init = null;
                        if (Cur != null && Cur.IsOp("=")) { _p++; init = Expr(true); }
                        d.Vars.Add((name, type, init));
                        if (Cur != null && Cur.Kind == K.Comma) { _p++; continue; }
                        break;
                    }
                    return d;
                }
            case "SET":
                {
                    var nx = Peek();
                    if (nx != null && nx.Kind == K.Var)
                    {
                        _p += 2;
                        var op = Cur.Text; _p++;
                        return new SetVarStmt { Name = nx.Text.ToLowerInvariant(), Op = op, Expr = Expr(false) };
                    }
                    int st = _p; _p++;
                    while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text) && !Cur.Is("SET"))) _p++;
                    return new SetOptionStmt { Toks = _t.GetRange(st, _p - st) };
                }
            case "RETURN":
                {
                    _p++;
                    List<Tok> e = null;
                    if (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text))) e = Expr(false);
                    else if (Cur != null && Cur.Is("SELECT") == false && Cur.Kind == K.LP) e = Expr(false);
                    return new ReturnStmt { Expr = e };
                }
            case "EXEC": case "EXECUTE": return Exec();
            case "COMMIT": case "ROLLBACK": case "SAVE":
                {
                    _p++;
                    if (AtWord("TRAN") || AtWord("TRANSACTION") || AtWord("WORK")) { _p++; SkipTranName(); }
                    return new TranStmt { Kind = u };
                }
            case "PRINT": _p++; return new PrintStmt { Expr = Expr(false) };
            case "RAISERROR":
                {
                    _p++;
                    var args = new List<List<Tok>>();
                    if (Cur?.Kind == K.LP)
                    {
                        var inner = GroupTokens();
                        args = SplitCommas(inner);
                    }
                    // The options after WITH (LOG, NOWAIT, SETERROR) are read past and dropped,
                    // because RaiseStmt has no field for them. SQL Server applies them, for
                    // example writing to the error log or sending the message at once.
                    while (AtWord("WITH")) { _p++; while (Cur != null && Cur.Kind == K.Word && !StartKw.Contains(Cur.Text)) { _p++; if (Cur?.Kind == K.Comma) _p++; } }
                    return new RaiseStmt { Args = args };
                }
            case "THROW":
                {
                    _p++;
                    var args = new List<List<Tok>>();
                    if (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text)))
                    {
                        for (int i = 0; i < 3; i++) { args.Add(Expr(true)); if (Cur?.Kind == K.Comma) _p++; else break; }
                    }
                    return new RaiseStmt { Args = args, Throw = true };
                }
            case "USE": { _p++; var db = Cur.Text; _p++; return new UseStmt { Db = db }; }
            case "BACKUP":
                {
                    // The DATABASE or LOG keyword is skipped without being kept, so a log backup
                    // is recorded the same way as a full database backup, unlike SQL Server, which
                    // treats them differently.
                    _p++; _p++; // DATABASE/LOG
                    var db = Cur.Kind == K.Var ? Cur.Text.ToLowerInvariant() : Cur.Text; _p++;
                    if (AtWord("TO")) _p++;
                    if (AtWord("DISK")) _p++;
                    if (Cur != null && Cur.IsOp("=")) _p++;
                    var path = Expr(true);
                    // The backup options after WITH (for example INIT, FORMAT or COMPRESSION) are
                    // skipped and not stored in BackupStmt, whereas SQL Server applies them.
                    if (AtWord("WITH")) { _p++; while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text))) _p++; }
                    return new BackupStmt { Db = db, Path = path };
                }
            case "RESTORE":
                {
                    // RESTORE DATABASE|FILELISTONLY|VERIFYONLY ... FROM DISK = ... [WITH option, ...]
                    int st = _p; _p++;
                    while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text) && !Cur.Is("WITH"))) _p++;
                    return new RestoreStmt { Toks = _t.GetRange(st, _p - st) };
                }
            case "DBCC":
                {
                    // DBCC command [(arguments)] [WITH option, ...]
                    int st = _p; _p++;
                    while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text) && !Cur.Is("WITH"))) _p++;
                    return new SqlStmt { Toks = _t.GetRange(st, _p - st), First = "DBCC" };
                }
            case "DROP" when Peek()?.U == "TYPE":
                {
                    int at = _p + 2; bool ifExists = false;
                    if (_t.Count > at + 1 && _t[at].Is("IF") && _t[at + 1].Is("EXISTS")) { at += 2; ifExists = true; }
                    var name = ObjName(ref at);
                    _p = at;
                    return new TypeStmt { Name = name, Drop = true, IfExists = ifExists };
                }
            case "CREATE": case "ALTER":
                {
                    if (u == "ALTER" && Peek()?.U == "DATABASE")
                    {
                        // ALTER DATABASE x SET SINGLE_USER WITH ROLLBACK IMMEDIATE | SET MULTI_USER | ...
                        int st = _p; _p++;
                        while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text) && !Cur.Is("SET") && !Cur.Is("WITH") && !(Cur.Is("ROLLBACK") && _t[_p - 1].Is("WITH")))) _p++;
                        return new AlterDbStmt { Toks = _t.GetRange(st, _p - st) };
                    }
                    int k = 1;
                    if (Peek()?.U == "OR" && Peek(2)?.U == "ALTER") k = 3;
                    var what = Peek(k)?.U;
                    if (what is "PROCEDURE" or "PROC" or "FUNCTION" or "TRIGGER")
                    {
                        int nameAt = _p + k + 1;
                        var name = ObjName(ref nameAt);
                        // SQL Server rejects CREATE or ALTER of a procedure, function or trigger
                        // that is not the first statement of its batch. This stub accepts one
                        // anywhere and takes everything from its first token to the end of the
                        // batch as its source.
                        var src = _src[t.Start..];
                        _p = _t.Count;
                        return new CreateProcStmt { Name = name, Source = src, Alter = u == "ALTER" || k == 3 };
                    }
                    if (what == "TYPE" && u == "CREATE")
                    {
                        int nameAt = _p + k + 1;
                        var name = ObjName(ref nameAt);
                        _p = nameAt;
                        if (AtWord("AS")) _p++;
                        var def = TypeName();
                        // CREATE TYPE name FROM base_type, which SQL Server accepts as an alias
                        // type, keeps no definition here. TypeName reads the FROM keyword as the
                        // type, and Def is null for anything that is not TABLE(...).
                        return new TypeStmt { Name = name, Def = def.StartsWith("TABLE(", StringComparison.OrdinalIgnoreCase) ? def : null };
                    }
                    if (what == "VIEW")
                    {
                        int st = _p; _p = _t.Count;
                        return new SqlStmt { Toks = _t.GetRange(st, _p - st), First = u };
                    }
                    return Generic();
                }
        }
        return Generic();
    }

    void SkipTranName() { if (Cur != null && (Cur.Kind == K.Word && !StartKw.Contains(Cur.Text) || Cur.Kind == K.Var)) _p++; }

    string ObjName(ref int at)
    {
        string name = null;
        while (at < _t.Count)
        {
            var t = _t[at];
            if (t.Kind == K.Dot && (name == null || _t[at - 1].Kind == K.Dot)) { at++; continue; } // ..proc, db..proc
            if (t.Kind == K.Word || t.Kind == K.QIdent) { name = t.Text; at++; if (at < _t.Count && _t[at].Kind == K.Dot) { at++; continue; } }
            break;
        }
        return name;
    }

    BlockStmt Block(string endWord)
    {
        var b = new BlockStmt();
        while (Cur != null && !AtWord("END")) { if (Cur.Kind == K.Semi) { _p++; continue; } b.Body.Add(ParseStmt()); }
        if (Cur != null) _p++; // END
        if (endWord != null && AtWord(endWord)) _p++;
        return b;
    }

    List<Tok> GroupTokens()
    {
        int depth = 0, st = _p;
        do { if (Cur.Kind == K.LP) depth++; else if (Cur.Kind == K.RP) depth--; _p++; } while (depth > 0 && Cur != null);
        return _t.GetRange(st + 1, _p - st - 2);
    }

    public static List<List<Tok>> SplitCommas(List<Tok> toks)
    {
        var r = new List<List<Tok>>(); var cur = new List<Tok>(); int depth = 0;
        foreach (var t in toks)
        {
            if (t.Kind == K.LP) depth++; else if (t.Kind == K.RP) depth--;
            if (t.Kind == K.Comma && depth == 0) { r.Add(cur); cur = new(); continue; }
            cur.Add(t);
        }
        if (cur.Count > 0 || r.Count > 0) r.Add(cur);
        return r;
    }

    string TypeName()
    {
        if (Cur == null) return "sql_variant";
        var sb = new StringBuilder(Cur.Text); _p++;
        while (Cur?.Kind == K.Dot && Peek() != null) { sb.Append('.').Append(Peek().Text); _p += 2; } // schema.type
        if (sb.ToString().Equals("TABLE", StringComparison.OrdinalIgnoreCase) && Cur?.Kind == K.LP)
        { var inner = GroupTokens(); return "TABLE(" + string.Join(" ", inner.Select(x => x.Kind == K.QIdent ? "[" + x.Text + "]" : x.Kind == K.Str ? "'" + x.Text.Replace("'", "''") + "'" : x.Text)) + ")"; } // a string keeps its quotes
        if (Cur?.Kind == K.Word && (Cur.Is("VARYING") || Cur.Is("PRECISION"))) _p++;
        if (Cur?.Kind == K.LP)
        {
            var inner = GroupTokens();
            sb.Append('(').Append(string.Join("", inner.Select(x => x.Text))).Append(')');
        }
        return sb.ToString();
    }

    /// <summary>Tokens of an expression: up to a statement keyword, ';' (or ',' if stopAtComma) at depth 0.</summary>
    List<Tok> Expr(bool stopAtComma)
    {
        var r = new List<Tok>(); int depth = 0;
        while (Cur != null)
        {
            var t = Cur;
            if (depth == 0)
            {
                if (t.Kind == K.Semi || (stopAtComma && t.Kind == K.Comma) || t.Kind == K.RP) break;
                if (t.Kind == K.Word && StartKw.Contains(t.Text) && r.Count > 0) break;
                if (t.Kind == K.Word && StartKw.Contains(t.Text) && r.Count == 0 && !t.Is("SELECT")) break;
                if (stopAtComma && (t.Is("OUTPUT") || t.Is("OUT"))) break;
            }
            if (t.Kind == K.LP || t.Is("CASE")) depth++;
            else if ((t.Kind == K.RP || t.Is("END")) && depth > 0) depth--;
            r.Add(t); _p++;
        }
        return r;
    }

    Stmt Exec()
    {
        _p++;
        var s = new ExecStmt();
        if (Cur?.Kind == K.LP) { s.Dynamic = GroupTokens(); return s; }
        if (Cur?.Kind == K.Var && Peek()?.IsOp("=") == true) { s.RetVar = Cur.Text.ToLowerInvariant(); _p += 2; }
        if (Cur?.Kind == K.Var) { s.Dynamic = new List<Tok> { Cur }; _p++; return s; }
        int at = _p; s.Proc = ObjName(ref at); _p = at;
        while (Cur != null && Cur.Kind != K.Semi && !(Cur.Kind == K.Word && StartKw.Contains(Cur.Text)))
        {
            string name = null;
            if (Cur.Kind == K.Var && Peek()?.IsOp("=") == true) { name = Cur.Text.ToLowerInvariant(); _p += 2; }
            var e = Expr(true);
            bool output = false;
            if (AtWord("OUTPUT") || AtWord("OUT")) { output = true; _p++; }
            s.Args.Add((name, e, output));
            if (Cur?.Kind == K.Comma) _p++; else break;
        }
        return s;
    }

    Stmt Generic()
    {
        int st = _p; int depth = 0;
        var first = Cur.U ?? "";
        bool sawValues = false, sawSet = false, sawMain = false;
        string prev = null;
        _p++;
        if (first == "WITH") { }
        else if (first is "SELECT" or "INSERT" or "UPDATE" or "DELETE") sawMain = first == "SELECT";
        while (Cur != null)
        {
            var t = Cur;
            if (t.Kind == K.LP || t.Is("CASE")) depth++;
            else if (t.Kind == K.RP) { if (depth == 0) break; depth--; }
            else if (t.Is("END") && depth > 0) depth--;
            else if (depth == 0)
            {
                if (t.Kind == K.Semi) break;
                if (t.Kind == K.Word && StartKw.Contains(t.Text))
                {
                    var u = t.U; bool cont = false;
                    switch (u)
                    {
                        case "SELECT":
                            cont = prev is "UNION" or "ALL" or "EXCEPT" or "INTERSECT" || (first == "INSERT" && !sawValues && !sawMain) || (first == "WITH" && !sawMain);
                            if (cont) sawMain = true;
                            break;
                        case "SET":
                            cont = (first == "UPDATE" || (first == "WITH" && sawMain)) && !sawSet; if (cont) sawSet = true;
                            if (first is "ALTER" or "CREATE" && prev is "DELETE" or "UPDATE") cont = true; // ON DELETE SET NULL
                            break;
                        case "WITH": cont = (Peek()?.Kind == K.LP && _p > st + 1) || first is "CREATE" or "ALTER"; break;
                        case "INSERT": case "UPDATE": case "DELETE":
                            cont = prev == "ON" || (first == "WITH" && !sawMain);
                            if (first == "WITH" && !sawMain && prev != "ON") first = u; // the statement a CTE belongs to
                            break;
                        case "IF": cont = prev is "TABLE" or "VIEW" or "PROCEDURE" or "PROC" or "FUNCTION" or "INDEX" or "SEQUENCE" or "TRIGGER"; break;
                        case "EXEC": case "EXECUTE": cont = first == "INSERT" && !sawValues && !sawMain; break;
                        case "ALTER": cont = first == "ALTER"; break;
                        case "FETCH": cont = prev is "ROWS" or "ROW"; break;
                        case "DROP": cont = first == "ALTER"; break;
                    }
                    if (!cont) break;
                }
                if (t.Is("VALUES")) sawValues = true;
            }
            prev = t.U;
            _p++;
        }
        if (_p == st) _p++;
        return new SqlStmt { Toks = _t.GetRange(st, _p - st), First = first };
    }
}

public sealed class TsqlException : Exception
{
    public int Number; public byte Class; public int State = 1;
    // the last one raised on this thread: of one that a built-in function throws inside SQLite only the message comes back
    [ThreadStatic] public static TsqlException Last;
    public TsqlException(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; Last = this; }
}
