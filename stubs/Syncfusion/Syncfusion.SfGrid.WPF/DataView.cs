// Stand-in for the Syncfusion.Data view types the grid hands out (SfDataGrid.View and its property access
// provider): values of a record (DataRowView, DataRow, dictionary or object property) by mapping name.
using System.Collections;
using System.ComponentModel;
using System.Data;

namespace Syncfusion.Data
{
    public interface IPropertyAccessProvider
    {
        object GetValue(object record, string propName);
        bool SetValue(object record, string propName, object value);
    }

    public interface ICollectionViewAdv
    {
        IEnumerable SourceCollection { get; }
        IPropertyAccessProvider GetPropertyAccessProvider();
    }

    internal sealed class PropertyAccess : IPropertyAccessProvider
    {
        public object GetValue(object record, string propName)
        {
            if (record == null || propName == null) return null;
            if (record is DataRowView v) return v.Row.Table.Columns.Contains(propName) ? v[propName] : null;
            if (record is DataRow r) return r.Table.Columns.Contains(propName) ? r[propName] : null;
            // Complex mapping names such as "Customer.Name" are looked up as one property name
            // here, so they give null, whereas Syncfusion's property access provider follows such
            // dotted paths.
            if (record is IDictionary d) return d.Contains(propName) ? d[propName] : null;
            var p = TypeDescriptor.GetProperties(record).Find(propName, true);
            return p?.GetValue(record);
        }

        public bool SetValue(object record, string propName, object value)
        {
            if (record is DataRowView v && v.Row.Table.Columns.Contains(propName)) { v[propName] = value ?? System.DBNull.Value; return true; }
            if (record is DataRow r && r.Table.Columns.Contains(propName)) { r[propName] = value ?? System.DBNull.Value; return true; }
            if (record is IDictionary d) { d[propName] = value; return true; }
            var p = record == null ? null : TypeDescriptor.GetProperties(record).Find(propName, true);
            if (p == null || p.IsReadOnly) return false;
            p.SetValue(record, value);
            return true;
        }
    }
}
