// Stand-in for DevExpress.XtraReports.Parameters: report parameters, look-up settings and the parameter panel layout
// items that 005_EvtaTix's report designers create. Values are held as given.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace DevExpress.XtraReports.Parameters
{
    public enum Orientation { Horizontal, Vertical }

    public class Parameter : Component
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public Type Type { get; set; } = typeof(string);
        public object Value { get; set; }
        public bool Visible { get; set; } = true;
        public bool MultiValue { get; set; }
        public bool AllowNull { get; set; }
        public bool SelectAllValues { get; set; }
        public LookUpSettings ValueSourceSettings { get; set; }
        public BasicExpressionBindingCollection ExpressionBindings { get; } = new BasicExpressionBindingCollection();

        /// <summary>The designer's text form of the value, converted to the parameter's type.</summary>
        public string ValueInfo
        {
            get => Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
            set => Value = value == null || Type == null || Type == typeof(string) ? (object)value
                : Convert.ChangeType(value, Nullable.GetUnderlyingType(Type) ?? Type, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    public class RangeStartParameter : Parameter { }
    public class RangeEndParameter : Parameter { }

    public abstract class LookUpSettings
    {
        public string FilterString { get; set; }
    }

    public class DynamicListLookUpSettings : LookUpSettings
    {
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string ValueMember { get; set; }
        public string DisplayMember { get; set; }
        public string SortMember { get; set; }
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
    }

    public class RangeParametersSettings : LookUpSettings
    {
        public RangeParametersSettings() { }
        public RangeParametersSettings(RangeStartParameter startParameter, RangeEndParameter endParameter) { StartParameter = startParameter; EndParameter = endParameter; }
        public RangeStartParameter StartParameter { get; set; }
        public RangeEndParameter EndParameter { get; set; }
    }

    public class ParameterCollection : Collection<Parameter>
    {
        public void AddRange(Parameter[] items) { foreach (var p in items) Add(p); }
        public Parameter this[string name]
        {
            get { foreach (var p in this) if (string.Equals(p.Name, name, StringComparison.Ordinal)) return p; return null; }
        }
    }

    public abstract class ParameterPanelLayoutItem { }

    public class BasicExpressionBindingCollection : Collection<DevExpress.XtraReports.Expressions.BasicExpressionBinding>
    {
        public void AddRange(DevExpress.XtraReports.Expressions.BasicExpressionBinding[] items) { foreach (var i in items) Add(i); }
    }

    public class ParameterLayoutItem : ParameterPanelLayoutItem
    {
        public ParameterLayoutItem(Parameter parameter, Orientation labelOrientation) { Parameter = parameter; LabelOrientation = labelOrientation; }
        public Parameter Parameter { get; }
        public Orientation LabelOrientation { get; }
    }

    public class ParameterPanelLayoutItemCollection : Collection<ParameterPanelLayoutItem>
    {
        public void AddRange(ParameterPanelLayoutItem[] items) { foreach (var i in items) Add(i); }
    }

    public class ParametersRequestEventArgs : EventArgs
    {
        public ParametersRequestEventArgs(IList<Parameter> parameters) { ParametersInformation = parameters; }
        public IList<Parameter> ParametersInformation { get; }
    }
}

namespace DevExpress.XtraReports.Expressions
{
    /// <summary>A property-to-expression binding without an event (used on parameters).</summary>
    public class BasicExpressionBinding
    {
        public BasicExpressionBinding() { }
        public BasicExpressionBinding(string propertyName, string expression) { PropertyName = propertyName; Expression = expression; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
    }
}
