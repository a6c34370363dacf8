// Stand-in for the DevExpress XtraReports document engine (CreateDocument) and its PDF export (ExportToPdf), a renderer.
// Plain stand-in: CreateDocument raises the report's events as DevExpress does (DataSourceDemanded, BeforePrint of the report,
// its bands and controls, PrintOnPage, AfterPrint), runs the report's SqlDataSource queries, and walks the bands once per data
// row (group headers when their fields change, detail, detail reports, subreports, group and report footers). Each visible
// text control (XRLabel, XRTableCell) adds one line, "its text", with its expression bindings ([Column], ?parameter,
// [ReportItems.control].[Property] and the usual functions: Iif, Concat, FormatString, IsNullOrEmpty, sumSum …) evaluated on
// the current row; a detail report without a data source prints on its parent's. Nothing is laid out:
// a page holds lines, and a new page starts at a page break. ExportToPdf writes those lines, one per line, as a plain PDF
// through PDFsharp 6.2.4 (a served package; fonts: Arial on Windows, else DejaVu Sans or the first TrueType font found).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using DevExpress.DataAccess.Sql;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    internal sealed class ReportRenderer
    {
        readonly PageList pages;
        readonly HashSet<Band> printedOnce = new HashSet<Band>();

        ReportRenderer(PageList pages) { this.pages = pages; }

        Page CurrentPage => pages[pages.Count - 1];

        void NewPage() => pages.Add(new Page { Index = pages.Count });

        internal static void CreateDocument(XtraReport report)
        {
            report.Pages.Clear();
            var r = new ReportRenderer(report.Pages);
            r.NewPage();
            report.RaiseDataSourceDemanded();
            if (!r.Raise(report)) return;
            r.RenderBands(report, Rows(report, null));
            report.RaiseAfterPrint();
        }

        /// <summary>Evaluates the control's BeforePrint bindings and raises its BeforePrint; false when it is not printed.</summary>
        bool Raise(XRControl c)
        {
            ApplyBindings(c);
            var e = new CancelEventArgs();
            c.RaiseBeforePrint(e);
            return !e.Cancel && c.Visible;
        }

        /// <summary>The rows a report (or detail report) prints: its data source's table, filtered by its FilterString.
        /// A detail report on its parent's own list prints the parent's current row; on a relation ("Query.Relation"), the
        /// rows that match it. No data source: one empty row, as DevExpress prints the detail once.</summary>
        internal static List<DataRow> Rows(XtraReportBase report, XtraReportBase parent)
        {
            var ds = DataSourceOf(report) as SqlDataSource;
            if (ds == null) return new List<DataRow> { null };
            string member = report.DataMember ?? "";
            List<DataRow> rows;
            if (parent != null && ReferenceEquals(ds, DataSourceOf(parent)) && (member == "" || member == (parent.DataMember ?? "")))
                rows = parent.CurrentRow == null ? new List<DataRow>() : new List<DataRow> { parent.CurrentRow };
            else
            {
                ds.EnsureFilled();
                var dot = member.IndexOf('.');
                var table = ds.Table(dot < 0 ? member : member.Substring(0, dot));
                rows = table == null ? new List<DataRow>() : table.Rows.Cast<DataRow>().ToList();
                if (dot >= 0)
                {
                    var rel = ds.Relations.FirstOrDefault(r => r.MasterQueryName + r.DetailQueryName == member.Substring(dot + 1) || r.DetailQueryName == member.Substring(dot + 1));
                    var detail = rel == null ? null : ds.Table(rel.DetailQueryName);
                    var master = parent?.CurrentRow;
                    rows = detail == null || master == null ? new List<DataRow>() : detail.Rows.Cast<DataRow>().Where(d =>
                        rel.KeyColumns.All(k => Equals(Convert.ToString(master[k.ParentKeyColumn]), Convert.ToString(d[k.NestedKeyColumn])))).ToList();
                }
            }
            if (!string.IsNullOrWhiteSpace(report.FilterString))
            {
                var filter = Expr.TryParse(report.FilterString);
                if (filter != null) rows = rows.Where(r => Expr.Truth(filter(new ExprContext(report, r, rows)))).ToList();
            }
            return rows;
        }

        /// <summary>A detail report without a data source of its own uses its parent's, as DevExpress does.</summary>
        static object DataSourceOf(XtraReportBase report) =>
            report == null ? null : report.DataSource ?? (report is DetailReportBand ? DataSourceOf(report.Parent as XtraReportBase) : null);

        void RenderBands(XtraReportBase report, List<DataRow> rows)
        {
            var bands = report.Bands.Cast<Band>().ToList();
            var headers = bands.OfType<GroupHeaderBand>().OrderByDescending(b => b.Level).ToList();
            var footers = bands.OfType<GroupFooterBand>().OrderBy(b => b.Level).ToList();
            var detail = bands.OfType<DetailBand>().FirstOrDefault();
            var detailReports = bands.OfType<DetailReportBand>().OrderBy(b => b.Level).ToList();

            report.CurrentRow = rows.FirstOrDefault();
            Print(bands.OfType<TopMarginBand>().FirstOrDefault(), report, rows);
            Print(bands.OfType<ReportHeaderBand>().FirstOrDefault(), report, rows);
            // The page header prints once, before the first row, and the page footer further down
            // prints once after the report footer. DevExpress repeats both on every page.
            Print(bands.OfType<PageHeaderBand>().FirstOrDefault(), report, rows);

            for (int i = 0; i < rows.Count; i++)
            {
                // Rows are grouped in the order the query returns them. A change in the text of
                // any group field from the previous row starts a new group, so unsorted data shows
                // the same group several times, whereas DevExpress sorts by the group fields
                // before grouping.
                int changed = i == 0 ? 0 : headers.FindIndex(h => GroupKey(headers, h, rows[i]) != GroupKey(headers, h, rows[i - 1]));
                if (i > 0 && changed >= 0) PrintFooters(footers, headers[changed].Level, report, rows, i - 1);
                if (changed >= 0)
                    for (int k = changed; k < headers.Count; k++)
                    {
                        report.CurrentRow = rows[i];
                        Print(headers[k], report, GroupRows(headers, headers[k], rows, i));
                    }
                report.CurrentRow = rows[i];
                Print(detail, report, rows);
                foreach (var dr in detailReports)
                {
                    report.CurrentRow = rows[i];
                    if (!Raise(dr)) continue;
                    RenderBands(dr, Rows(dr, report));
                    dr.RaiseAfterPrint();
                }
            }
            if (rows.Count > 0) PrintFooters(footers, int.MaxValue, report, rows, rows.Count - 1);

            report.CurrentRow = rows.LastOrDefault();
            Print(bands.OfType<ReportFooterBand>().FirstOrDefault(), report, rows);
            Print(bands.OfType<PageFooterBand>().FirstOrDefault(), report, rows);
            Print(bands.OfType<BottomMarginBand>().FirstOrDefault(), report, rows);
        }

        static string GroupKey(List<GroupHeaderBand> headers, GroupHeaderBand upTo, DataRow row)
        {
            var parts = new List<string>();
            foreach (var h in headers)
            {
                foreach (GroupField f in h.GroupFields)
                    parts.Add(row != null && row.Table.Columns.Contains(f.FieldName) ? Convert.ToString(row[f.FieldName], CultureInfo.InvariantCulture) : "");
                if (h == upTo) break;
            }
            return string.Join("\u0001", parts);
        }

        static List<DataRow> GroupRows(List<GroupHeaderBand> headers, GroupHeaderBand h, List<DataRow> rows, int last)
        {
            var key = GroupKey(headers, h, rows[last]);
            int first = last;
            while (first > 0 && GroupKey(headers, h, rows[first - 1]) == key) first--;
            while (last < rows.Count - 1 && GroupKey(headers, h, rows[last + 1]) == key) last++;
            return rows.GetRange(first, last - first + 1);
        }

        void PrintFooters(List<GroupFooterBand> footers, int upToLevel, XtraReportBase report, List<DataRow> rows, int last)
        {
            var headers = report.Bands.OfType<GroupHeaderBand>().OrderByDescending(b => b.Level).ToList();
            foreach (var f in footers.Where(f => f.Level <= upToLevel))
            {
                report.CurrentRow = rows[last];
                var h = headers.FirstOrDefault(x => x.Level == f.Level);
                Print(f, report, h == null ? rows : GroupRows(headers, h, rows, last));
            }
        }

        void Print(Band band, XtraReportBase report, List<DataRow> scope)
        {
            if (band == null) return;
            report.ScopeRows = scope;
            if (!Raise(band)) return;
            bool first = printedOnce.Add(band);
            if (band.PageBreak == PageBreak.BeforeBand || (band.PageBreak == PageBreak.BeforeBandExceptFirstEntry && !first)) BreakPage();
            // Controls are printed one after another in the order of the band's Controls
            // collection. Their positions and sizes are not used, while DevExpress lays them out
            // by them.
            foreach (XRControl c in band.Controls.ToList()) PrintControl(c);
            // AfterBandExceptLastEntry breaks after every entry here, the last one too, where
            // DevExpress leaves out the break after the last entry. BreakPage starts no page while
            // the current one is empty, so repeated breaks never give blank pages.
            if (band.PageBreak == PageBreak.AfterBand || band.PageBreak == PageBreak.AfterBandExceptLastEntry) BreakPage();
            band.RaiseAfterPrint();
        }

        void BreakPage() { if (CurrentPage.Lines.Count > 0) NewPage(); }

        void PrintControl(XRControl c)
        {
            var sub = c as XRSubreport;
            if (sub != null) BindSubreportParameters(sub);
            if (!Raise(c)) return;
            // The page index and count passed here are those of the pages created so far, so the
            // count grows as the document goes on, while DevExpress passes the document's final
            // page count.
            c.RaisePrintOnPage(new PrintOnPageEventArgs(pages.Count - 1, pages.Count));
            if (sub != null && sub.ReportSource != null)
            {
                var rs = sub.ReportSource;
                rs.RaiseDataSourceDemanded();
                if (Raise(rs)) { RenderBands(rs, Rows(rs, null)); rs.RaiseAfterPrint(); }
            }
            else if (c is XRPageBreak) BreakPage();
            else if (c is XRLabel label)
            {
                var text = EmbeddedFields(label);
                // Only labels add output. Each line of the text becomes one trimmed line on the
                // page, and a blank text adds nothing, whereas DevExpress draws the text inside
                // the control's bounds with its font.
                if (!string.IsNullOrWhiteSpace(text))
                    foreach (var line in text.Replace("\r\n", "\n").Split('\n')) CurrentPage.Lines.Add(line.Trim());
            }
            foreach (XRControl child in c.Controls.ToList()) PrintControl(child);
            c.RaiseAfterPrint();
        }

        /// <summary>A label's text with its embedded fields ("Nr. [AuftragsErinnID]") put in from the current row.</summary>
        static string EmbeddedFields(XRLabel label)
        {
            var text = label.Text;
            if (string.IsNullOrEmpty(text) || text.IndexOf('[') < 0 || label.ExpressionBindings.Any(b => b.PropertyName == "Text")) return text;
            var report = label.Report;
            var ctx = new ExprContext(report, report?.CurrentRow, report?.ScopeRows);
            return System.Text.RegularExpressions.Regex.Replace(text, @"\[([^\[\]]+)\]", m =>
            {
                var field = m.Groups[1].Value.Split('!');           // [Name!format]
                var parts = field[0].Split('.');
                var row = ctx.Row;
                bool known = (parts.Length == 2 && parts[0] == "Parameters") || (row != null && (row.Table.Columns.Contains(field[0]) || row.Table.Columns.Contains(parts[parts.Length - 1])));
                return known ? Expr.Format(ctx.Column(parts), field.Length > 1 ? "{0:" + field[1] + "}" : null) : m.Value;
            });
        }

        /// <summary>Parameter bindings of a subreport: a report parameter's value, or a column of the current row.</summary>
        internal static void BindSubreportParameters(XRSubreport sub)
        {
            if (sub.ReportSource == null) return;
            foreach (ParameterBinding b in sub.ParameterBindings)
            {
                var target = sub.ReportSource.Parameters[b.ParameterName];
                if (target == null) continue;
                if (b.Parameter != null) target.Value = b.Parameter.Value;
                else if (!string.IsNullOrEmpty(b.DataMember))
                {
                    var row = sub.Report?.CurrentRow;
                    var col = b.DataMember.Substring(b.DataMember.LastIndexOf('.') + 1);
                    target.Value = row != null && row.Table.Columns.Contains(col) ? row[col] : null;
                }
            }
        }

        /// <summary>Bindings of the BeforePrint event: Text (formatted by TextFormatString) and Visible; others are held, not applied.</summary>
        static void ApplyBindings(XRControl c)
        {
            foreach (ExpressionBinding b in c.ExpressionBindings)
            {
                if (b.EventName != null && b.EventName != "BeforePrint") continue;
                if (b.PropertyName != "Text" && b.PropertyName != "Visible") continue;
                var f = Expr.TryParse(b.Expression);
                if (f == null) continue;
                var report = c as XtraReportBase ?? c.Report;
                object v;
                try { v = f(new ExprContext(report, report?.CurrentRow, report?.ScopeRows)); }
                catch (Exception) { continue; }
                if (b.PropertyName == "Visible") { c.Visible = Expr.Truth(v); continue; }
                if (c is XRLabel l) l.Value = v;
                c.Text = Expr.Format(v, c.TextFormatString);
            }
        }
    }

    /// <summary>What an expression sees: the current row, the rows an aggregate runs over, and the report's parameters.</summary>
    internal sealed class ExprContext
    {
        internal ExprContext(XtraReportBase report, DataRow row, IList<DataRow> scope) { Report = report; Row = row; Scope = scope ?? new List<DataRow>(); }
        internal XtraReportBase Report { get; }
        internal DataRow Row { get; }
        internal IList<DataRow> Scope { get; }
        internal ExprContext At(DataRow row) => new ExprContext(Report, row, Scope);

        internal object Column(string[] parts)
        {
            if (parts.Length == 2 && parts[0] == "Parameters") return Parameter(parts[1]);
            if (parts.Length == 3 && parts[0] == "ReportItems")         // [ReportItems.lblHeader].[Text]: a control's property
            {
                var control = (Report?.RootReport ?? Report as XtraReport)?.FindControl(parts[1], false);
                return control?.GetType().GetProperty(parts[2])?.GetValue(control);
            }
            if (Row == null) return null;
            var full = string.Join(".", parts);
            var name = Row.Table.Columns.Contains(full) ? full : parts[parts.Length - 1];
            return Row.Table.Columns.Contains(name) ? Nz(Row[name]) : null;
        }

        internal object Parameter(string name)
        {
            for (XRControl c = Report; c != null; c = c.Parent)
                if (c is XtraReport r && r.Parameters[name] != null) return r.Parameters[name].Value;
            return null;
        }

        static object Nz(object v) => v is DBNull ? null : v;
    }

    /// <summary>The DevExpress criteria language, as far as the reports use it, compiled to functions of an ExprContext.</summary>
    internal static class Expr
    {
        internal static Func<ExprContext, object> TryParse(string text)
        {
            if (string.IsNullOrWhiteSpace(text)) return null;
            try
            {
                var p = new Parser(text);
                var f = p.Or();
                return p.AtEnd ? f : null;
            }
            catch (FormatException) { return null; }
        }

        internal static bool Truth(object v)
        {
            if (v == null) return false;
            if (v is bool b) return b;
            if (v is string s) return bool.TryParse(s, out var sb) ? sb : s.Length > 0;
            try { return Convert.ToDouble(v, CultureInfo.InvariantCulture) != 0; } catch (Exception) { return true; }
        }

        internal static string Format(object v, string format)
        {
            if (v == null) return "";
            if (!string.IsNullOrEmpty(format)) try { return string.Format(CultureInfo.CurrentCulture, format, v); } catch (FormatException) { }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        static bool IsNumber(object v) => v is sbyte || v is byte || v is short || v is ushort || v is int || v is uint || v is long
            || v is ulong || v is float || v is double || v is decimal;

        static int Compare(object a, object b)
        {
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            if ((IsNumber(a) || a is bool) && (IsNumber(b) || b is bool)) return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            if (a is DateTime da && b is DateTime db) return da.CompareTo(db);
            return string.CompareOrdinal(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture));
        }

        static object Arith(string op, object a, object b)
        {
            if (op == "+" && (a is string || b is string)) return Convert.ToString(a, CultureInfo.CurrentCulture) + Convert.ToString(b, CultureInfo.CurrentCulture);
            if (a == null || b == null) return null;
            decimal x = Convert.ToDecimal(a), y = Convert.ToDecimal(b);
            switch (op) { case "+": return x + y; case "-": return x - y; case "*": return x * y; default: return y == 0 ? (object)null : x / y; }
        }

        static object Call(string name, List<Func<ExprContext, object>> args, ExprContext c)
        {
            object A(int i) => i < args.Count ? args[i](c) : null;
            string S(int i) => Convert.ToString(A(i), CultureInfo.CurrentCulture) ?? "";
            switch (name.ToLowerInvariant())
            {
                case "iif":
                    for (int i = 0; i + 1 < args.Count; i += 2) if (Truth(args[i](c))) return args[i + 1](c);
                    return args.Count % 2 == 1 ? args[args.Count - 1](c) : null;
                case "concat": return string.Concat(args.Select((a, i) => S(i)));
                case "formatstring": return string.Format(CultureInfo.CurrentCulture, S(0), args.Skip(1).Select(a => a(c)).ToArray());
                case "isnullorempty": return string.IsNullOrEmpty(S(0));
                case "isnull": return args.Count > 1 ? A(0) ?? A(1) : A(0) == null;
                case "todecimal": return A(0) == null ? (object)null : Convert.ToDecimal(A(0), CultureInfo.CurrentCulture);
                case "todouble": return A(0) == null ? (object)null : Convert.ToDouble(A(0), CultureInfo.CurrentCulture);
                case "toint": return A(0) == null ? (object)null : Convert.ToInt32(A(0), CultureInfo.CurrentCulture);
                case "tostr": return S(0);
                case "trim": return S(0).Trim();
                case "upper": return S(0).ToUpper();
                case "lower": return S(0).ToLower();
                case "len": return S(0).Length;
                case "contains": return S(0).Contains(S(1));
                case "startswith": return S(0).StartsWith(S(1), StringComparison.Ordinal);
                case "getdisplaytext": return A(0);
                case "localdatetimenow": case "now": return DateTime.Now;
                case "today": case "localdatetimetoday": return DateTime.Today;
            }
            var agg = name.ToLowerInvariant();
            if (agg.StartsWith("sum") && agg.Length > 3) agg = agg.Substring(3);
            var values = c.Scope.Select(r => args.Count > 0 ? args[0](c.At(r)) : r).Where(v => v != null).ToList();
            switch (agg)
            {
                case "sum": return values.Sum(v => Convert.ToDecimal(v));
                case "count": return values.Count;
                case "avg": return values.Count == 0 ? (object)null : values.Average(v => Convert.ToDecimal(v));
                case "min": return values.Count == 0 ? null : values.Aggregate((a, b) => Compare(a, b) <= 0 ? a : b);
                case "max": return values.Count == 0 ? null : values.Aggregate((a, b) => Compare(a, b) >= 0 ? a : b);
            }
            // A function name outside the lists above throws only when the expression is
            // evaluated, not when it is parsed. DevExpress's criteria language has many more
            // functions.
            throw new FormatException("unknown function " + name);
        }

        sealed class Parser
        {
            readonly string s;
            int i;
            internal Parser(string text) { s = text; }
            internal bool AtEnd { get { Skip(); return i >= s.Length; } }

            void Skip() { while (i < s.Length && char.IsWhiteSpace(s[i])) i++; }

            bool Eat(string tok, bool word = false)
            {
                Skip();
                if (string.Compare(s, i, tok, 0, tok.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
                if (word && i + tok.Length < s.Length && (char.IsLetterOrDigit(s[i + tok.Length]) || s[i + tok.Length] == '_')) return false;
                i += tok.Length;
                return true;
            }

            internal Func<ExprContext, object> Or()
            {
                var l = And();
                while (Eat("or", true) || Eat("||")) { var a = l; var r = And(); l = c => Truth(a(c)) || Truth(r(c)); }
                return l;
            }

            Func<ExprContext, object> And()
            {
                var l = Not();
                while (Eat("and", true) || Eat("&&")) { var a = l; var r = Not(); l = c => Truth(a(c)) && Truth(r(c)); }
                return l;
            }

            Func<ExprContext, object> Not()
            {
                if (Eat("not", true) || Eat("!")) { var a = Not(); return c => !Truth(a(c)); }
                return Cmp();
            }

            Func<ExprContext, object> Cmp()
            {
                var l = Add();
                foreach (var op in new[] { "<>", "!=", "<=", ">=", "==", "=", "<", ">" })
                    if (Eat(op))
                    {
                        var r = Add();
                        switch (op)
                        {
                            case "<>": case "!=": return c => Compare(l(c), r(c)) != 0;
                            case "<=": return c => Compare(l(c), r(c)) <= 0;
                            case ">=": return c => Compare(l(c), r(c)) >= 0;
                            case "<": return c => Compare(l(c), r(c)) < 0;
                            case ">": return c => Compare(l(c), r(c)) > 0;
                            default: return c => Compare(l(c), r(c)) == 0;
                        }
                    }
                return l;
            }

            Func<ExprContext, object> Add()
            {
                var l = Mul();
                for (;;)
                {
                    string op = Eat("+") ? "+" : Eat("-") ? "-" : null;
                    if (op == null) return l;
                    var a = l; var r = Mul(); l = c => Arith(op, a(c), r(c));
                }
            }

            Func<ExprContext, object> Mul()
            {
                var l = Unary();
                for (;;)
                {
                    string op = Eat("*") ? "*" : Eat("/") ? "/" : null;
                    if (op == null) return l;
                    var a = l; var r = Unary(); l = c => Arith(op, a(c), r(c));
                }
            }

            Func<ExprContext, object> Unary()
            {
                if (Eat("-")) { var a = Unary(); return c => Arith("-", 0m, a(c)); }
                return Primary();
            }

            Func<ExprContext, object> Primary()
            {
                Skip();
                if (i >= s.Length) throw new FormatException("end of expression");
                char ch = s[i];
                if (Eat("(")) { var e = Or(); if (!Eat(")")) throw new FormatException(")"); return e; }
                if (ch == '\'')
                {
                    var sb = new System.Text.StringBuilder();
                    for (i++; ; i++)
                    {
                        if (i >= s.Length) throw new FormatException("string");
                        if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i++; } else { i++; break; } }
                        else sb.Append(s[i]);
                    }
                    var str = sb.ToString();
                    return c => str;
                }
                if (char.IsDigit(ch))
                {
                    int st = i;
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    var num = decimal.Parse(s.Substring(st, i - st), CultureInfo.InvariantCulture);
                    // Every number literal becomes a decimal, and a trailing m, d or f is skipped,
                    // whereas DevExpress reads 1.5 as a double and 1.5m as a decimal.
                    if (i < s.Length && "mMdDfF".IndexOf(s[i]) >= 0) i++;
                    return c => num;
                }
                if (ch == '?')
                {
                    i++;
                    var name = Word();
                    return c => c.Parameter(name);
                }
                if (ch == '[')
                {
                    var parts = new List<string>();
                    do
                    {
                        Skip();
                        if (s[i] != '[') throw new FormatException("[");
                        int end = s.IndexOf(']', i);
                        if (end < 0) throw new FormatException("]");
                        parts.AddRange(s.Substring(i + 1, end - i - 1).Split('.'));
                        i = end + 1;
                    } while (PeekMember() && Eat("."));
                    var arr = parts.ToArray();
                    return c => c.Column(arr);
                }
                var w = Word();
                if (w.Equals("true", StringComparison.OrdinalIgnoreCase)) return c => true;
                if (w.Equals("false", StringComparison.OrdinalIgnoreCase)) return c => false;
                if (w.Equals("null", StringComparison.OrdinalIgnoreCase) || w.Equals("?", StringComparison.Ordinal)) return c => null;
                if (!Eat("(")) throw new FormatException("function " + w);
                var args = new List<Func<ExprContext, object>>();
                if (!Eat(")"))
                {
                    do args.Add(Or()); while (Eat(","));
                    if (!Eat(")")) throw new FormatException(")");
                }
                return c => Call(w, args, c);
            }

            bool PeekMember() { Skip(); return i + 1 < s.Length && s[i] == '.' && s[i + 1] == '['; }

            string Word()
            {
                int st = i;
                while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_')) i++;
                if (i == st) throw new FormatException("name");
                return s.Substring(st, i - st);
            }
        }
    }

    /// <summary>Writes the lines of the created pages as a plain PDF (PDFsharp), continuing on a new sheet when a page is full.</summary>
    internal static class PdfOutput
    {
        internal static void Write(IEnumerable<Page> pages, string path)
        {
            if (PdfSharp.Fonts.GlobalFontSettings.FontResolver == null) PdfSharp.Fonts.GlobalFontSettings.FontResolver = new FontResolver();
            var doc = new PdfSharp.Pdf.PdfDocument();
            var font = new PdfSharp.Drawing.XFont("Arial", 9);
            // Every line is set in the one face FontResolver supplies, at 9 points, 40 points from
            // the left and top edges and 12 points apart. The report's own fonts, sizes, margins
            // and paper kind are not used, as DevExpress's export uses them.
            const double left = 40, top = 40, lineHeight = 12;
            foreach (var page in pages.DefaultIfEmpty(new Page()))
            {
                var lines = page.Lines.SelectMany(Wrap).ToList();
                // An A4 sheet is 842 points tall, so it holds (842 - 80) / 12 = 63.5, that is 63
                // lines. A page with more lines goes on to further sheets, and a page with no
                // lines still gives one blank sheet, because the loop always runs for start 0.
                int perSheet = (int)((842 - 2 * top) / lineHeight);
                for (int start = 0; start == 0 || start < lines.Count; start += perSheet)
                {
                    var sheet = doc.AddPage();
                    sheet.Size = PdfSharp.PageSize.A4;
                    using (var g = PdfSharp.Drawing.XGraphics.FromPdfPage(sheet))
                        for (int n = start; n < Math.Min(lines.Count, start + perSheet); n++)
                            g.DrawString(lines[n], font, PdfSharp.Drawing.XBrushes.Black, left, top + (n - start + 1) * lineHeight);
                }
            }
            var dir = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
            doc.Save(path);
        }

        static IEnumerable<string> Wrap(string line)
        {
            const int width = 100;
            // Lines are cut every 100 characters, mid-word if need be, so a 230-character line
            // gives pieces of 100, 100 and 30. DevExpress wraps text within a control's width
            // instead.
            for (int i = 0; i < line.Length; i += width) yield return line.Substring(i, Math.Min(width, line.Length - i));
        }

        /// <summary>One TrueType face for every font the reports name: Arial on Windows, else DejaVu Sans or the first .ttf found.</summary>
        sealed class FontResolver : PdfSharp.Fonts.IFontResolver
        {
            static byte[] data;

            /// <summary>
            /// Every family maps to the same face, with the bold and italic flags ignored, so the
            /// PDF shows neither bold nor italic text.
            /// </summary>
            public PdfSharp.Fonts.FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
                => new PdfSharp.Fonts.FontResolverInfo("StandInFace");

            public byte[] GetFont(string faceName)
            {
                // The font file is read once, and its bytes are kept for every later request.
                if (data != null) return data;
                var candidates = new List<string>
                {
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf"),
                    "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
                };
                foreach (var dir in new[] { "/usr/share/fonts", "/usr/local/share/fonts" })
                    if (Directory.Exists(dir)) candidates.AddRange(Directory.EnumerateFiles(dir, "*.ttf", SearchOption.AllDirectories).OrderBy(f => f));
                var file = candidates.FirstOrDefault(f => !string.IsNullOrEmpty(f) && File.Exists(f))
                    ?? throw new FileNotFoundException("DevExpress stand-in: no TrueType font found for the PDF export.");
                return data = File.ReadAllBytes(file);
            }
        }
    }
}
