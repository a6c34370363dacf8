// Stand-in for Microsoft SQL Server: value conversions and the T-SQL built-in functions (registered in SQLite).
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public static class Conv
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";

    public static string DateText(DateTime d) => d.ToString(DateFormat, Inv);
    /// <summary>A datetime as SQL Server holds it: rounded to 1/300 s (.000, .003, .007), in whole milliseconds as SqlClient reads it.</summary>
    public static DateTime Round300(DateTime d) { long t = ((d - d.Date).Ticks * 3 + 50000) / 100000; return d.Date.AddTicks((t * 10 + 1) / 3 * TimeSpan.TicksPerMillisecond); }

    public static bool IsTextType(string t)
    {
        t = t.ToLowerInvariant();
        return t.Contains("char") || t.StartsWith("text") || t.StartsWith("ntext") || t.StartsWith("sysname") || t.StartsWith("xml") || t.StartsWith("uniqueidentifier");
    }
    public static bool IsDateType(string t)
    {
        t = t.ToLowerInvariant().Split('(')[0].Trim();
        return t is "datetime" or "date" or "smalldatetime" or "datetime2" or "datetimeoffset";
    }

    /// <summary>SQLite function that brings a value for a column of this declared type into its stored form.</summary>
    public static string StoreFunc(string declType)
    {
        var t = declType.ToLowerInvariant().Split('(')[0].Trim();
        if (IsDateType(t)) return t == "date" ? "tsql_store_date" : t == "datetime" ? "tsql_store_datetime" : "tsql_store_datetime2";
        if (t == "bit") return "tsql_store_bit";
        if (t == "uniqueidentifier") return "tsql_store_guid";
        if (t is "decimal" or "numeric" or "money" or "smallmoney") return "tsql_store_dec" + (t.EndsWith("money") ? "4" : Regex.Match(declType, @",\s*(\d+)").Groups[1].Value is { Length: > 0 } sc ? sc : "0");
        return null;
    }

    public static string ToText(object v) => v switch
    {
        null or DBNull => null,
        string s => s,
        double d => d.ToString("R", Inv),
        float f => f.ToString("R", Inv),
        decimal m => m.ToString(Inv),
        DateTime dt => DateText(dt),
        bool b => b ? "1" : "0",
        byte[] b => Encoding.Unicode.GetString(b),
        Guid g => g.ToString().ToUpperInvariant(),
        IFormattable f => f.ToString(null, Inv),
        _ => v.ToString(),
    };

    public static long ToLong(object v) => v switch
    {
        long l => l,
        int i => i,
        bool b => b ? 1 : 0,
        double d => (long)Math.Truncate(d),
        decimal m => (long)Math.Truncate(m),
        string s => s.Trim().Length == 0 ? 0 : long.TryParse(s.Trim(), NumberStyles.Integer, Inv, out var l) ? l : (long)Math.Truncate(double.Parse(s.Trim(), Inv)),
        _ => Convert.ToInt64(v, Inv),
    };

    public static double ToDouble(object v) => v switch
    {
        double d => d,
        long l => l,
        string s => double.Parse(s.Trim(), NumberStyles.Float, Inv),
        _ => Convert.ToDouble(v, Inv),
    };

    public static decimal ToDecimal(object v) => v switch
    {
        decimal m => m,
        double d => (decimal)d,
        long l => l,
        string s => decimal.Parse(s.Trim(), NumberStyles.Float, Inv),
        _ => Convert.ToDecimal(v, Inv),
    };

    public static bool ToBool(object v) => v switch
    {
        bool b => b,
        long l => l != 0,
        double d => d != 0,
        string s => s.Trim() is "1" or "true" or "True" or "TRUE" || (double.TryParse(s, NumberStyles.Float, Inv, out var d) && d != 0),
        _ => Convert.ToBoolean(v, Inv),
    };

    public static Guid ToGuid(object v) => v switch { Guid g => g, byte[] b when b.Length == 16 => new Guid(b), _ => Guid.Parse(ToText(v)) };
    public static byte[] ToBytes(object v) => v switch { byte[] b => b, string s => Encoding.Unicode.GetBytes(s), _ => Encoding.UTF8.GetBytes(ToText(v)) };

    static readonly string[] DateFormats =
    {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
        "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.FFF", "yyyyMMdd HH:mm", "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy HH:mm", "d.M.yyyy", "d.M.yyyy H:mm:ss",
        "yyyy.MM.dd", "yyyy/MM/dd", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss", "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy", "dd.MM.yy", "HH:mm:ss", "HH:mm",
    };

    public static bool TryDate(object v, out DateTime d)
    {
        d = default;
        switch (v)
        {
            case DateTime dt: d = dt; return true;
            case null or DBNull: return false;
            case long l: d = new DateTime(1900, 1, 1).AddDays(l); return true;
            case double x: d = new DateTime(1900, 1, 1).AddDays(x); return true;
            case string s:
                s = s.Trim();
                if (DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, out d)) return true;
                // A string that no listed format takes is read the German way, whatever the
                // session's language or DATEFORMAT. SQL Server reads ambiguous dates by those
                // settings.
                return DateTime.TryParse(s, CultureInfo.GetCultureInfo("de-DE"), DateTimeStyles.AllowWhiteSpaces, out d);
        }
        return false;
    }
    public static DateTime ToDate(object v) => TryDate(v, out var d) ? d : throw new TsqlException(241, "Conversion failed when converting date and/or time from character string.");

    public static bool LooksLikeStoredDate(string s) => s.Length == 23 && s[4] == '-' && s[7] == '-' && s[10] == ' ' && s[13] == ':' && s[19] == '.';

    /// <summary>Value as it goes into SQLite (parameters, variables).</summary>
    public static object ToSqlite(object v) => v switch
    {
        null => DBNull.Value,
        bool b => b ? 1L : 0L,
        int i => (long)i,
        short s => (long)s,
        byte b => (long)b,
        decimal m => (double)m,
        float f => (double)f,
        DateTime d => DateText(d),
        Guid g => g.ToString().ToUpperInvariant(),
        TimeSpan t => t.ToString(@"hh\:mm\:ss"),
        _ => v,
    };

    /// <summary>Brings a value to a declared T-SQL type (variables, CAST, CONVERT).</summary>
    public static object Coerce(object v, string type, object style = null)
    {
        if (v == null || v is DBNull) return DBNull.Value;
        var t = (type ?? "").ToLowerInvariant().Replace(" ", "");
        var b = t.Split('(')[0];
        int len = -1;
        if (t.Contains('(')) int.TryParse(t[(t.IndexOf('(') + 1)..].Split(',', ')')[0], out len);
        try
        {
            switch (b)
            {
                // All integer types become a long with no range check, so 300 cast to tinyint or
                // 3000000000 to int stay as they are, where SQL Server raises an arithmetic
                // overflow.
                case "int": case "bigint": case "smallint": case "tinyint": case "integer":
                    if (v is string s0 && s0.Trim().Length == 0) return 0L;
                    if (v is string sd && LooksLikeStoredDate(sd)) return (long)(ToDate(sd) - new DateTime(1900, 1, 1)).TotalDays;
                    if (v is string si && !long.TryParse(si.Trim(), NumberStyles.Integer, Inv, out _)) throw new TsqlException(245, $"Conversion failed when converting the nvarchar value '{si}' to data type int.");
                    return ToLong(v);
                // A string that is neither a truth word nor a number gives 0 here, where SQL
                // Server refuses it with error 245.
                case "bit": return ToBool(v) ? 1L : 0L;
                case "float": case "real": case "double": return v is string sf && sf.Trim().Length == 0 ? 0.0 : ToDouble(v);
                case "decimal": case "numeric": case "money": case "smallmoney":
                    {
                        // The value goes through double, so digits past double precision are lost,
                        // and the precision p in decimal(p,s) is never checked. SQL Server keeps
                        // up to 38 digits and raises an overflow when p is exceeded.
                        var d = ToDouble(v);
                        int scale = b is "money" or "smallmoney" ? 4 : 0;
                        var inner = t.Contains('(') ? t[(t.IndexOf('(') + 1)..].TrimEnd(')').Split(',') : null;
                        if (inner != null && inner.Length > 1) int.TryParse(inner[1], out scale);
                        else if (inner == null && b is "decimal" or "numeric") scale = 0;
                        return Math.Abs(d) < 1e28 ? (double)Math.Round((decimal)d, Math.Min(scale, 28), MidpointRounding.AwayFromZero) : d; // rounded as a decimal: 1.005 gives 1.01, as in SQL Server
                    }
                case "datetime": return DateText(Round300(ParseDate(v, style)));
                // smalldatetime keeps its seconds here, though SQL Server rounds it to the minute,
                // and datetimeoffset loses its offset.
                case "smalldatetime": case "datetime2": case "datetimeoffset":
                    return DateText(ParseDate(v, style));
                case "date": return DateText(ParseDate(v, style).Date);
                // Fractions of a second are dropped, where SQL Server's time type keeps them.
                case "time": return ParseDate(v, style).ToString("HH:mm:ss", Inv);
                case "uniqueidentifier": return ToGuid(v).ToString().ToUpperInvariant();
                case "varbinary": case "binary": case "image": return v is byte[] ? v : ToBytes(v);
                case "hierarchyid": return v is byte[] ? v : Hier.FromText(ToText(v));
                case "nvarchar": case "varchar": case "nchar": case "char": case "text": case "ntext": case "sysname": case "xml":
                    {
                        string s;
                        if (v is string sv && style != null && !(style is DBNull) && LooksLikeStoredDate(sv)) s = FormatStyle(ToDate(sv), (int)ToLong(style));
                        else if (v is double dd) s = dd.ToString(Inv);
                        else s = ToText(v);
                        if (len > 0 && s.Length > len) s = s[..len];
                        if (len < 0 && !t.Contains('(') && s.Length > 30 && b is not ("text" or "ntext" or "xml" or "sysname")) s = s[..30];
                        return s;
                    }
            }
        }
        catch (TsqlException) { throw; }
        catch (Exception) { throw new TsqlException(245, $"Conversion failed when converting the value '{ToText(v)}' to data type {b}."); }
        return v;
    }

    static DateTime ParseDate(object v, object style)
    {
        if (v is string s && style != null && style is not DBNull)
        {
            var st = (int)ToLong(style);
            var fmts = st switch
            {
                102 => new[] { "yyyy.MM.dd", "yyyy.M.d" }, 104 => new[] { "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yyyy HH:mm:ss" }, 103 => new[] { "dd/MM/yyyy", "d/M/yyyy", "dd/MM/yyyy HH:mm:ss" },
                101 => new[] { "MM/dd/yyyy" }, 112 => new[] { "yyyyMMdd" }, 23 => new[] { "yyyy-MM-dd" }, 120 => new[] { "yyyy-MM-dd HH:mm:ss" }, 121 => new[] { "yyyy-MM-dd HH:mm:ss.FFFFFFF" },
                4 => new[] { "dd.MM.yy" }, 3 => new[] { "dd/MM/yy" }, 1 => new[] { "MM/dd/yy" }, _ => Array.Empty<string>(),
            };
            if (DateTime.TryParseExact(s.Trim(), fmts, Inv, DateTimeStyles.AllowWhiteSpaces, out var d)) return d;
        }
        return ToDate(v);
    }

    static string FormatStyle(DateTime d, int style) => style switch
    {
        0 or 100 => d.ToString("MMM d yyyy h:mmtt", Inv),
        1 => d.ToString("MM/dd/yy", Inv), 101 => d.ToString("MM/dd/yyyy", Inv),
        2 => d.ToString("yy.MM.dd", Inv), 102 => d.ToString("yyyy.MM.dd", Inv),
        3 => d.ToString("dd/MM/yy", Inv), 103 => d.ToString("dd/MM/yyyy", Inv),
        4 => d.ToString("dd.MM.yy", Inv), 104 => d.ToString("dd.MM.yyyy", Inv),
        5 => d.ToString("dd-MM-yy", Inv), 105 => d.ToString("dd-MM-yyyy", Inv),
        8 or 108 => d.ToString("HH:mm:ss", Inv),
        10 => d.ToString("MM-dd-yy", Inv), 110 => d.ToString("MM-dd-yyyy", Inv),
        12 => d.ToString("yyMMdd", Inv), 112 => d.ToString("yyyyMMdd", Inv),
        20 or 120 => d.ToString("yyyy-MM-dd HH:mm:ss", Inv),
        21 or 121 => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv),
        23 => d.ToString("yyyy-MM-dd", Inv),
        126 => d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv),
        _ => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv),
    };

    static bool IsNull(object v) => v == null || v is DBNull;

    public static int DatePart(string part, DateTime d, int dateFirst) => part switch
    {
        "year" or "yy" or "yyyy" => d.Year,
        "quarter" or "qq" or "q" => (d.Month - 1) / 3 + 1,
        "month" or "mm" or "m" => d.Month,
        "dayofyear" or "dy" or "y" => d.DayOfYear,
        "day" or "dd" or "d" => d.Day,
        "week" or "wk" or "ww" => (d.DayOfYear - 1 + ((int)new DateTime(d.Year, 1, 1).DayOfWeek - dateFirst % 7 + 7) % 7) / 7 + 1,
        "iso_week" or "isowk" or "isoww" => ISOWeek.GetWeekOfYear(d),
        "weekday" or "dw" or "w" => (((int)d.DayOfWeek - dateFirst % 7 + 7) % 7) + 1,
        "hour" or "hh" => d.Hour,
        "minute" or "mi" or "n" => d.Minute,
        "second" or "ss" or "s" => d.Second,
        "millisecond" or "ms" => d.Millisecond,
        _ => throw new TsqlException(155, $"'{part}' is not a recognized datepart option."),
    };

    static DateTime DateAdd(string part, long n, DateTime d) => part switch
    {
        "year" or "yy" or "yyyy" => d.AddYears((int)n),
        "quarter" or "qq" or "q" => d.AddMonths((int)n * 3),
        "month" or "mm" or "m" => d.AddMonths((int)n),
        "day" or "dd" or "d" or "dayofyear" or "dy" or "y" or "weekday" or "dw" or "w" => d.AddDays(n),
        "week" or "wk" or "ww" => d.AddDays(7 * n),
        "hour" or "hh" => d.AddHours(n),
        "minute" or "mi" or "n" => d.AddMinutes(n),
        "second" or "ss" or "s" => d.AddSeconds(n),
        "millisecond" or "ms" => d.AddMilliseconds(n),
        _ => throw new TsqlException(155, $"'{part}' is not a recognized dateadd option."),
    };

    /// <summary>
    /// Results are longs with no overflow check, where SQL Server's DATEDIFF returns int and raises
    /// an error when the count does not fit.
    /// </summary>
    static long DateDiff(string part, DateTime a, DateTime b) => part switch
    {
        "year" or "yy" or "yyyy" => b.Year - a.Year,
        "quarter" or "qq" or "q" => (b.Year - a.Year) * 4 + (b.Month - 1) / 3 - (a.Month - 1) / 3,
        "month" or "mm" or "m" => (b.Year - a.Year) * 12 + b.Month - a.Month,
        "day" or "dd" or "d" or "dayofyear" or "dy" or "y" or "weekday" or "dw" or "w" => (long)(b.Date - a.Date).TotalDays,
        "week" or "wk" or "ww" => (long)Math.Floor(((b.Date - a.Date).TotalDays + (int)a.DayOfWeek) / 7.0), // Sunday boundaries
        "hour" or "hh" => (long)(Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)).TotalHours,
        "minute" or "mi" or "n" => (long)(Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)).TotalMinutes,
        "second" or "ss" or "s" => (long)(Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)).TotalSeconds,
        "millisecond" or "ms" => (long)(b - a).TotalMilliseconds,
        _ => throw new TsqlException(155, $"'{part}' is not a recognized datediff option."),
    };
    static DateTime Trunc(DateTime d, long unit) => new(d.Ticks - d.Ticks % unit);

    static object Num(object v)
    {
        if (v is long or double) return v;
        if (v is string s)
        {
            if (long.TryParse(s.Trim(), NumberStyles.Integer, Inv, out var l)) return l;
            if (double.TryParse(s.Trim(), NumberStyles.Float, Inv, out var d)) return d;
            throw new TsqlException(245, $"Conversion failed when converting the nvarchar value '{s}' to data type int.");
        }
        return ToDouble(v);
    }

    /// <summary>Registers the T-SQL built-ins on a SQLite connection.</summary>
    public static void Register(SqliteConnection c, Session s)
    {
        c.CreateFunction("tsql_add", (object a, object b) =>
        {
            if (IsNull(a) || IsNull(b)) return null;
            if (a is string sa && b is string sb) return sa + sb;
            if (a is string da && LooksLikeStoredDate(da)) return DateText(ToDate(da).AddDays(ToDouble(b)));
            if (b is string db && LooksLikeStoredDate(db)) return DateText(ToDate(db).AddDays(ToDouble(a)));
            if (a is byte[] ba && b is byte[] bb) return (object)ba.Concat(bb).ToArray();
            var x = Num(a); var y = Num(b);
            // Integers are added as 64-bit longs in unchecked arithmetic. There is no int-range
            // overflow error as in SQL Server, and a long overflow wraps around.
            if (x is long lx && y is long ly) return lx + ly;
            return (object)(ToDouble(x) + ToDouble(y));
        }, isDeterministic: true);
        c.CreateFunction("tsql_sub", (object a, object b) =>
        {
            if (IsNull(a) || IsNull(b)) return null;
            if (a is string da && LooksLikeStoredDate(da))
            {
                // Two dates subtract to a number of days as a double, where SQL Server's datetime
                // minus datetime gives a datetime.
                if (b is string db2 && LooksLikeStoredDate(db2)) return (ToDate(da) - ToDate(db2)).TotalDays;
                return DateText(ToDate(da).AddDays(-ToDouble(b)));
            }
            var x = Num(a); var y = Num(b);
            if (x is long lx && y is long ly) return lx - ly;
            return (object)(ToDouble(x) - ToDouble(y));
        }, isDeterministic: true);
        c.CreateFunction("tsql_convert", (string type, object v, object style) => Sql(Coerce(v, type, style)), isDeterministic: true);
        // Every failure gives null, where SQL Server's TRY_CONVERT still raises an error for a
        // conversion that is not allowed at all.
        c.CreateFunction("tsql_tryconvert", (string type, object v, object style) => { try { return Sql(Coerce(v, type, style)); } catch { return null; } }, isDeterministic: true);
        c.CreateFunction("tsql_store_datetime", (object v, object _) => IsNull(v) ? null : v is string s && s.Length == 0 ? DateText(new DateTime(1900, 1, 1)) : DateText(Round300(ToDate(v))), isDeterministic: true);
        c.CreateFunction("tsql_store_datetime2", (object v, object _) => IsNull(v) ? null : v is string s && s.Length == 0 ? DateText(new DateTime(1900, 1, 1)) : DateText(ToDate(v)), isDeterministic: true);
        c.CreateFunction("tsql_store_date", (object v, object _) => IsNull(v) ? null : DateText(ToDate(v).Date), isDeterministic: true);
        c.CreateFunction("tsql_store_bit", (object v, object _) => IsNull(v) ? null : (object)(ToBool(v) ? 1L : 0L), isDeterministic: true);
        for (int k = 0; k <= 38; k++) { var sc = k; c.CreateFunction("tsql_store_dec" + sc, (object v, object _) => Sql(Coerce(v, $"decimal(38,{sc})")), isDeterministic: true); }
        c.CreateFunction("tsql_store_guid", (object v, object _) => IsNull(v) ? null : ToGuid(v).ToString().ToUpperInvariant(), isDeterministic: true);
        c.CreateFunction("tsql_dateadd", (string p, object n, object d) => IsNull(n) || IsNull(d) ? null : DateText(DateAdd(p, ToLong(n), ToDate(d))), isDeterministic: true);
        c.CreateFunction("tsql_datediff", (string p, object a, object b) => IsNull(a) || IsNull(b) ? null : (object)DateDiff(p, ToDate(a), ToDate(b)), isDeterministic: true);
        c.CreateFunction("tsql_datepart", (string p, object d) => IsNull(d) ? null : (object)(long)DatePart(p, ToDate(d), s.DateFirst));
        // YEAR, MONTH, DAY: deterministic, as in SQL Server (a computed column may use them)
        c.CreateFunction("tsql_ymd", (string p, object d) => IsNull(d) ? null : (object)(long)DatePart(p, ToDate(d), 7), isDeterministic: true);
        c.CreateFunction("tsql_datename", (string p, object d) =>
        {
            if (IsNull(d)) return null;
            var dt = ToDate(d); var ci = s.Culture;
            return p switch { "month" or "mm" or "m" => ci.DateTimeFormat.GetMonthName(dt.Month), "weekday" or "dw" or "w" => ci.DateTimeFormat.GetDayName(dt.DayOfWeek), _ => DatePart(p, dt, s.DateFirst).ToString() };
        });
        c.CreateFunction("tsql_datefromparts", (object y, object m, object d) => IsNull(y) || IsNull(m) || IsNull(d) ? null : DateText(new DateTime((int)ToLong(y), (int)ToLong(m), (int)ToLong(d))), isDeterministic: true);
        c.CreateFunction("tsql_eomonth", (object d, object add) => { if (IsNull(d)) return null; var dt = ToDate(d).AddMonths((int)ToLong(add)); return DateText(new DateTime(dt.Year, dt.Month, DateTime.DaysInMonth(dt.Year, dt.Month))); }, isDeterministic: true);
        c.CreateFunction("tsql_isdate", (object v) => !IsNull(v) && TryDate(v is string ? v : ToText(v), out _) ? 1L : 0L, isDeterministic: true);
        c.CreateFunction("tsql_isnumeric", (object v) => v is long or double ? 1L : v is string str && double.TryParse(str.Trim(), NumberStyles.Any, Inv, out _) ? 1L : 0L, isDeterministic: true);
        // the length of LEFT and SUBSTRING: a negative one is refused
        c.CreateFunction("tsql_length", (object n) => !IsNull(n) && ToDouble(n) < 0 ? throw new TsqlException(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.") : n, isDeterministic: true);
        c.CreateFunction("tsql_right", (object v, object n) => { if (IsNull(v) || IsNull(n)) return null; var str = ToText(v); int k = (int)Math.Max(0, ToLong(n)); return k >= str.Length ? str : str[^k..]; }, isDeterministic: true);
        c.CreateFunction("tsql_charindex", (object f, object v, object st) =>
        {
            if (IsNull(f) || IsNull(v)) return null;
            int start = IsNull(st) ? 1 : (int)Math.Max(1, ToLong(st));
            var str = ToText(v); if (start > str.Length) return 0L;
            // Always searches case-insensitively, whatever the collation, where SQL Server's
            // CHARINDEX follows the collation.
            return (object)(long)(str.IndexOf(ToText(f), start - 1, StringComparison.OrdinalIgnoreCase) + 1);
        }, isDeterministic: true);
        c.CreateFunction("tsql_replicate", (object v, object n) => IsNull(v) || IsNull(n) ? null : string.Concat(Enumerable.Repeat(ToText(v), (int)Math.Max(0, ToLong(n)))), isDeterministic: true);
        // A result longer than the requested length is returned whole, where SQL Server's STR
        // returns asterisks instead.
        c.CreateFunction("tsql_str", (object v, object len, object dec) => IsNull(v) ? null : Math.Round(ToDouble(v), (int)ToLong(dec)).ToString("F" + ToLong(dec), Inv).PadLeft((int)ToLong(len)), isDeterministic: true);
        c.CreateFunction("tsql_ceiling", (object v) => IsNull(v) ? null : v is long ? v : Math.Ceiling(ToDouble(v)), isDeterministic: true);
        c.CreateFunction("tsql_floor", (object v) => IsNull(v) ? null : v is long ? v : Math.Floor(ToDouble(v)), isDeterministic: true);
        c.CreateFunction("tsql_power", (object v, object e) => IsNull(v) || IsNull(e) ? null : (object)Math.Pow(ToDouble(v), ToDouble(e)), isDeterministic: true);
        c.CreateFunction("tsql_newid", () => Guid.NewGuid().ToString().ToUpperInvariant());
        c.CreateFunction("tsql_objname", (string n) =>
        {
            if (n == null) return null;
            var parts = n.Split('.').Select(x => x.Trim().Trim('[', ']', '"')).Where(x => x.Length > 0).ToArray();
            return parts.Length == 0 ? n : parts[^1];
        }, isDeterministic: true);
        // Gives the same fixed answers on every machine, where SQL Server reports its actual
        // build, edition and collation.
        c.CreateFunction("tsql_serverproperty", (string p) => (p ?? "").ToLowerInvariant() switch
        {
            "productversion" => "16.0.1000.6", "productmajorversion" => "16", "productminorversion" => "0", "edition" => "Developer Edition (64-bit)", "productlevel" => "RTM", "engineedition" => "3",
            "machinename" or "servername" => s.ServerName, "collation" => "Latin1_General_CI_AS", "ismultiuser" or "isfulltextinstalled" => "0",
            _ => null,
        });
        c.CreateFunction("tsql_readfile", (string path, string kind) =>
        {
            if (Path.DirectorySeparatorChar == '/' && path != null) path = path.Replace('\\', '/');
            if (!File.Exists(path)) throw new TsqlException(4860, $"Cannot bulk load. The file \"{path}\" does not exist or you don't have file access rights.");
            return kind == "SINGLE_BLOB" ? File.ReadAllBytes(path) : (object)File.ReadAllText(path);
        });
        c.CreateFunction("tsql_format", (object v, string fmt, string culture) =>
        {
            if (IsNull(v) || fmt == null) return null;
            var ci = culture != null ? CultureInfo.GetCultureInfo(culture) : s.Culture;
            if (v is string str && LooksLikeStoredDate(str)) return ToDate(str).ToString(fmt, ci);
            if (v is long l) return l.ToString(fmt, ci);
            if (v is double d) return d.ToString(fmt, ci);
            if (v is string s2 && TryDate(s2, out var dt) && s2.Contains('-')) return dt.ToString(fmt, ci);
            return ToText(v);
        });
        c.CreateFunction("tsql_parsename", (object n, object p) => Session.ParseName(n, p), isDeterministic: true);
        c.CreateFunction("tsql_xmlvalue", (object x, object p) => Session.XmlValue(x, p), isDeterministic: true);
        // the collations COLLATE names (Translate.cs Collate): SQL Server's case and accent sensitivity
        foreach (var (name, o) in new[] { ("ci_ai", CompareOptions.IgnoreCase | CompareOptions.IgnoreNonSpace), ("ci_as", CompareOptions.IgnoreCase),
                                          ("cs_ai", CompareOptions.IgnoreNonSpace), ("cs_as", CompareOptions.None) })
        {
            c.CreateCollation("tsql_" + name, (a, b) => Inv.CompareInfo.Compare(a, b, o));
        }
        c.CreateFunction("tsql_like", (object v, object p, object esc, string coll) => IsNull(v) || IsNull(p) ? null : (object)(Like(ToText(v), ToText(p), IsNull(esc) ? "" : ToText(esc), coll) ? 1L : 0L), isDeterministic: true);
        // a column's DEFAULT (NEXT VALUE FOR seq) (Translate.cs ColumnDef), as Session.Command takes NEXT VALUE FOR
        c.CreateFunction("tsql_nextval", (string seq) => NextValue(c, seq));
        Geo.Register(c, s);
    }

    /// <summary>NEXT VALUE FOR seq: the sequence's current value, which then moves on by its increment.</summary>
    public static object NextValue(SqliteConnection c, string seq)
    {
        using var sc = c.CreateCommand();
        // No minimum, maximum or CYCLE is applied, so the value keeps moving on, where SQL Server
        // raises an error or cycles when a sequence runs out.
        sc.CommandText = "UPDATE __seq SET nextval = nextval + inc WHERE name = $n COLLATE NOCASE RETURNING nextval - inc";
        sc.Parameters.AddWithValue("$n", seq);
        return sc.ExecuteScalar() ?? throw new TsqlException(208, $"Invalid object name '{seq}'.");
    }

    /// <summary>T-SQL LIKE (%, _, [set], [^set], ESCAPE) under a collation's case (ci/cs) and accent (ai/as) sensitivity.</summary>
    public static bool Like(string v, string p, string esc, string coll)
    {
        static string NoAccents(string t) => string.Concat(t.Normalize(NormalizationForm.FormD).Where(ch => CharUnicodeInfo.GetUnicodeCategory(ch) != UnicodeCategory.NonSpacingMark));
        if (coll.EndsWith("ai")) { v = NoAccents(v); p = NoAccents(p); }
        var re = new StringBuilder("^");
        for (int i = 0; i < p.Length; i++)
        {
            int close = p[i] == '[' ? p.IndexOf(']', Math.Min(i + 2, p.Length)) : -1;
            if (esc.Length > 0 && p[i] == esc[0] && i + 1 < p.Length) re.Append(Regex.Escape(p[++i].ToString()));
            else if (p[i] == '%') re.Append(".*");
            else if (p[i] == '_') re.Append('.');
            else if (close > 0) { re.Append('[').Append(p[(i + 1)..close].Replace("\\", "\\\\").Replace("[", "\\[")).Append(']'); i = close; }
            else re.Append(Regex.Escape(p[i].ToString()));
        }
        var opt = RegexOptions.Singleline | (coll.StartsWith("ci") ? RegexOptions.IgnoreCase | RegexOptions.CultureInvariant : 0);
        return Regex.IsMatch(v, re.Append('$').ToString(), opt);
    }

    static object Sql(object v) => v is DBNull ? null : v;
}
