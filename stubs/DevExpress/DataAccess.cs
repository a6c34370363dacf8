// Stand-in for DevExpress.DataAccess (Sql, ConnectionParameters, Expression, DataApi) and DevExpress.Data(.Filtering)
// as 005_EvtaTix's reports build and call them. SqlDataSource.Fill really runs the queries on SQL Server through
// System.Data.SqlClient (custom SQL, and a plain SELECT built from a SelectQuery's tables/columns/joins);
// Result(name) gives the rows read; the report renderer (Render.cs) fills a report's source when it prints it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.DataAccess
{
    /// <summary>An expression value of a query parameter, e.g. "?pUserID" (a report parameter).</summary>
    public class Expression
    {
        public Expression() { }
        public Expression(string expressionString) : this(expressionString, typeof(object)) { }
        public Expression(string expressionString, Type resultType) { ExpressionString = expressionString; ResultType = resultType; }
        public string ExpressionString { get; set; }
        public Type ResultType { get; set; }
        public override string ToString() => ExpressionString;
    }
}

namespace DevExpress.DataAccess.ConnectionParameters
{
    public abstract class DataConnectionParametersBase { }

    public class CustomStringConnectionParameters : DataConnectionParametersBase
    {
        public CustomStringConnectionParameters() { }
        public CustomStringConnectionParameters(string connectionString) { ConnectionString = connectionString; }
        public string ConnectionString { get; set; }
    }
}

namespace DevExpress.DataAccess.Sql.DataApi
{
    public interface IRow
    {
        object this[int index] { get; }
        object this[string column] { get; }
    }

    public interface ITable : IEnumerable<IRow>
    {
        string Name { get; }
        int Count { get; }
    }

    public class ResultRow : IRow
    {
        readonly DataRow row;
        internal ResultRow(DataRow row) { this.row = row; }
        public object this[int index] => row[index];
        public object this[string column] => row[column];
    }

    public class ResultTable : ITable
    {
        readonly DataTable table;
        internal ResultTable(DataTable table) { this.table = table; }
        public string Name => table.TableName;
        public int Count => table.Rows.Count;
        public IEnumerator<IRow> GetEnumerator() { foreach (DataRow r in table.Rows) yield return new ResultRow(r); }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace DevExpress.DataAccess.Sql
{
    using DevExpress.DataAccess.ConnectionParameters;
    using DevExpress.DataAccess.Sql.DataApi;

    public class QueryParameter
    {
        public QueryParameter() { }
        public QueryParameter(string name, Type type, object value) { Name = name; Type = type; Value = value; }
        public string Name { get; set; }
        public Type Type { get; set; }
        public object Value { get; set; }
    }

    public class QueryParameterCollection : Collection<QueryParameter>
    {
        public void AddRange(QueryParameter[] items) { foreach (var i in items) Add(i); }
        public QueryParameter this[string name] { get { foreach (var p in this) if (p.Name == name) return p; return null; } }
    }

    public abstract class SqlQuery
    {
        public string Name { get; set; }
        public string MetaSerializable { get; set; }
        public QueryParameterCollection Parameters { get; } = new QueryParameterCollection();
        internal abstract string BuildCommandText();
        internal virtual CommandType CommandType => CommandType.Text;
    }

    public class CustomSqlQuery : SqlQuery
    {
        public CustomSqlQuery() { }
        public CustomSqlQuery(string name, string sql) { Name = name; Sql = sql; }
        public string Sql { get; set; }
        internal override string BuildCommandText() => Sql;
    }

    public class Table
    {
        public Table() { }
        public Table(string name) { Name = name; }
        public string Name { get; set; }
        public string Alias { get; set; }
        public string MetaSerializable { get; set; }
        internal string Ref => "[" + (string.IsNullOrEmpty(Alias) ? Name : Alias).Replace("]", "]]") + "]";
        internal string Source => "[" + Name.Replace(".", "].[").Replace("]]", "]") + "]" + (string.IsNullOrEmpty(Alias) ? "" : " AS [" + Alias + "]");
    }

    public abstract class CriteriaExpressionBase { internal abstract string ToSql(); }

    public class ColumnExpression : CriteriaExpressionBase
    {
        public ColumnExpression() { }
        public ColumnExpression(Table table, string columnName) { Table = table; ColumnName = columnName; }
        public Table Table { get; set; }
        public string ColumnName { get; set; }
        internal override string ToSql() => (Table != null ? Table.Ref + "." : "") + "[" + ColumnName.Replace("]", "]]") + "]";
    }

    public class CustomExpression : CriteriaExpressionBase
    {
        public CustomExpression() { }
        public CustomExpression(string expression) { Expression = expression; }
        public string Expression { get; set; }
        internal override string ToSql() => Expression;
    }

    public class Column
    {
        public CriteriaExpressionBase Expression { get; set; }
        public string Alias { get; set; }
    }

    public class Group
    {
        public CriteriaExpressionBase Expression { get; set; }
    }

    public class Sorting
    {
        public CriteriaExpressionBase Expression { get; set; }
        public ListSortDirection Direction { get; set; } = ListSortDirection.Ascending;
    }

    public class RelationColumnInfo
    {
        public RelationColumnInfo() { }
        public RelationColumnInfo(string parentKeyColumn, string nestedKeyColumn) { ParentKeyColumn = parentKeyColumn; NestedKeyColumn = nestedKeyColumn; }
        public string ParentKeyColumn { get; set; }
        public string NestedKeyColumn { get; set; }
    }

    public class Join
    {
        public Table Parent { get; set; }
        public Table Nested { get; set; }
        public List<RelationColumnInfo> KeyColumns { get; } = new List<RelationColumnInfo>();
    }

    public class MasterDetailInfo
    {
        public string MasterQueryName { get; set; }
        public string DetailQueryName { get; set; }
        public List<RelationColumnInfo> KeyColumns { get; } = new List<RelationColumnInfo>();
    }

    public class MasterDetailInfoCollection : Collection<MasterDetailInfo>
    {
        public void AddRange(MasterDetailInfo[] items) { foreach (var i in items) Add(i); }
    }

    /// <summary>A query given as tables, columns, joins, groups and sort order; Fill turns it into one SELECT.
    /// FilterString/GroupFilterString are report criteria, not SQL, and are held but not applied.</summary>
    public class SelectQuery : SqlQuery
    {
        public SelectQuery() { }
        public SelectQuery(string name) { Name = name; }
        public List<Table> Tables { get; } = new List<Table>();
        public List<Column> Columns { get; } = new List<Column>();
        public List<Join> Relations { get; } = new List<Join>();
        public List<Group> Groups { get; } = new List<Group>();
        public List<Sorting> Sorting { get; } = new List<Sorting>();
        public string FilterString { get; set; }
        public string GroupFilterString { get; set; }

        internal override string BuildCommandText()
        {
            var sb = new StringBuilder("SELECT ");
            sb.Append(Columns.Count == 0 ? "*" : string.Join(", ", Columns.Select(c =>
                c.Expression.ToSql() + (string.IsNullOrEmpty(c.Alias) ? "" : " AS [" + c.Alias.Replace("]", "]]") + "]"))));
            if (Tables.Count > 0)
            {
                sb.Append(" FROM ").Append(Tables[0].Source);
                var joined = new HashSet<Table> { Tables[0] };
                foreach (var j in Relations)
                {
                    var t = joined.Contains(j.Nested) ? j.Parent : j.Nested;
                    var other = t == j.Nested ? j.Parent : j.Nested;
                    sb.Append(" LEFT JOIN ").Append(t.Source).Append(" ON ");
                    sb.Append(string.Join(" AND ", j.KeyColumns.Select(k =>
                        other.Ref + ".[" + (t == j.Nested ? k.ParentKeyColumn : k.NestedKeyColumn) + "] = " +
                        t.Ref + ".[" + (t == j.Nested ? k.NestedKeyColumn : k.ParentKeyColumn) + "]")));
                    joined.Add(t);
                }
                foreach (var t in Tables.Where(t => !joined.Contains(t))) sb.Append(" CROSS JOIN ").Append(t.Source);
            }
            if (Groups.Count > 0) sb.Append(" GROUP BY ").Append(string.Join(", ", Groups.Select(g => g.Expression.ToSql())));
            if (Sorting.Count > 0)
                sb.Append(" ORDER BY ").Append(string.Join(", ", Sorting.Select(s => s.Expression.ToSql() + (s.Direction == ListSortDirection.Descending ? " DESC" : ""))));
            return sb.ToString();
        }
    }

    public class SqlQueryCollection : Collection<SqlQuery>
    {
        public void AddRange(SqlQuery[] items) { foreach (var i in items) Add(i); }
        public SqlQuery this[string name] { get { foreach (var q in this) if (q.Name == name) return q; return null; } }
    }

    public class ConnectionOptions
    {
        public int? DbCommandTimeout { get; set; }
        public int CommandTimeout { get => DbCommandTimeout ?? 30; set => DbCommandTimeout = value; }
    }

    public class SqlDataSource : Component, IListSource
    {
        readonly Dictionary<string, DataTable> results = new Dictionary<string, DataTable>(StringComparer.OrdinalIgnoreCase);

        public SqlDataSource() { }
        public SqlDataSource(IContainer container) { container?.Add(this); }
        public SqlDataSource(DataConnectionParametersBase connectionParameters) { ConnectionParameters = connectionParameters; }
        public SqlDataSource(string connectionName) { ConnectionName = connectionName; }

        public string Name { get; set; }
        public string ConnectionName { get; set; }
        public DataConnectionParametersBase ConnectionParameters { get; set; }
        public ConnectionOptions ConnectionOptions { get; } = new ConnectionOptions();
        public SqlQueryCollection Queries { get; } = new SqlQueryCollection();
        public MasterDetailInfoCollection Relations { get; } = new MasterDetailInfoCollection();
        public string ResultSchemaSerializable { get; set; }

        public ITable Result(string queryName) => results.TryGetValue(queryName, out var t) ? new ResultTable(t) : null;

        /// <summary>The schema is read from the data on the next Fill.</summary>
        public void RebuildResultSchema() => results.Clear();

        /// <summary>Set when a report takes this source: its parameters answer "?name" query parameters.</summary>
        internal Func<IEnumerable<object>> ReportParameters { get; set; }

        public void Fill() => Fill(ReportParameters?.Invoke());

        /// <summary>Parameter values of the last Fill; a report's renderer fills again when they have changed.</summary>
        string filledWith;

        static string ParameterKey(IEnumerable<object> ps) => ps == null ? "" : string.Join("\u0001", ps.Select(p =>
            p?.GetType().GetProperty("Name")?.GetValue(p) + "=" + Convert.ToString(p?.GetType().GetProperty("Value")?.GetValue(p), System.Globalization.CultureInfo.InvariantCulture)));

        internal void EnsureFilled()
        {
            var ps = ReportParameters?.Invoke();
            if (results.Count == 0 || filledWith != ParameterKey(ps)) Fill(ps);
        }

        /// <summary>The rows of a query (the first one when no name is given).</summary>
        internal DataTable Table(string queryName)
        {
            if (string.IsNullOrEmpty(queryName)) return Queries.Count == 0 ? null : results.TryGetValue(Queries[0].Name ?? "", out var f) ? f : null;
            return results.TryGetValue(queryName, out var t) ? t : null;
        }

        /// <summary>Runs every query and keeps its rows under the query name. Parameters whose value is an
        /// expression ("?name") take the value from the given report parameters (IParameter-like: Name/Value).</summary>
        public void Fill(IEnumerable<object> reportParameters)
        {
            var cs = ConnectionString();
            var byName = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            if (reportParameters != null)
                foreach (var p in reportParameters)
                {
                    var n = p?.GetType().GetProperty("Name")?.GetValue(p) as string;
                    if (n != null) byName[n] = p.GetType().GetProperty("Value")?.GetValue(p);
                }
            results.Clear();
            filledWith = ParameterKey(reportParameters);
            using (var con = new SqlConnection(cs))
            {
                con.Open();
                foreach (var q in Queries)
                {
                    if (string.IsNullOrWhiteSpace(q.BuildCommandText())) { results[q.Name ?? ""] = new DataTable(q.Name); continue; }  // no SQL given: no rows
                    using (var cmd = new SqlCommand(q.BuildCommandText(), con) { CommandType = q.CommandType })
                    {
                        if (ConnectionOptions.DbCommandTimeout.HasValue) cmd.CommandTimeout = ConnectionOptions.DbCommandTimeout.Value;
                        foreach (var p in q.Parameters)
                        {
                            object v = p.Value;
                            if (v is Expression ex)
                            {
                                var s = (ex.ExpressionString ?? "").Trim();
                                // Only an expression of the form "?name" is resolved here, to the
                                // report parameter of that name (matched case-insensitively). Any
                                // other expression, or a name with no such parameter, is sent as
                                // DBNull, whereas DevExpress evaluates the whole expression in its
                                // criteria language.
                                v = s.StartsWith("?") && byName.TryGetValue(s.Substring(1), out var pv) ? pv : null;
                            }
                            var name = p.Name.StartsWith("@") ? p.Name : "@" + p.Name;
                            cmd.Parameters.AddWithValue(name, v ?? DBNull.Value);
                        }
                        var dt = new DataTable(q.Name);
                        using (var da = new SqlDataAdapter(cmd)) da.Fill(dt);
                        results[q.Name ?? ""] = dt;
                    }
                }
            }
        }

        internal string ConnectionString()
        {
            string raw = (ConnectionParameters as CustomStringConnectionParameters)?.ConnectionString;
            if (raw == null && ConnectionName != null)
                raw = System.Configuration.ConfigurationManager.ConnectionStrings[ConnectionName]?.ConnectionString;
            if (raw == null) throw new InvalidOperationException("SqlDataSource '" + Name + "' has no connection.");
            var b = new DbConnectionStringBuilder { ConnectionString = raw };
            // DevExpress connection strings carry an XpoProvider key that picks the database
            // provider. SqlConnection rejects that keyword, so it is removed here and every source
            // is opened as SQL Server.
            b.Remove("XpoProvider");
            return b.ConnectionString;
        }

        bool IListSource.ContainsListCollection => true;
        IList IListSource.GetList() => results.Values.ToList();
    }
}
