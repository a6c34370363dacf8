// Stand-in for DevExpress.XtraReports.UI.XRCrossTab and DevExpress.XtraReports.UI.CrossTab (cells, fields, row/column
// definitions) as the 005_EvtaTix designer rptLohnartenübersicht builds them. Layout is held, nothing is computed or drawn.
using System.Collections.ObjectModel;

namespace DevExpress.XtraReports.UI.CrossTab
{
    public enum TotalsPosition { AfterData, BeforeData }

    public class XRCrossTabCell : XRTableCell
    {
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
    }

    public abstract class CrossTabFieldBase
    {
        public string FieldName { get; set; }
    }
    public class CrossTabRowField : CrossTabFieldBase { public XRColumnSortOrder SortOrder { get; set; } = XRColumnSortOrder.Ascending; }
    public class CrossTabColumnField : CrossTabFieldBase { public XRColumnSortOrder SortOrder { get; set; } = XRColumnSortOrder.Ascending; }
    public class CrossTabDataField : CrossTabFieldBase { }

    public abstract class CrossTabDefinitionBase
    {
        public bool Visible { get; set; } = true;
    }
    public class CrossTabColumnDefinition : CrossTabDefinitionBase
    {
        public CrossTabColumnDefinition(float width) { Width = width; }
        public float Width { get; set; }
    }
    public class CrossTabRowDefinition : CrossTabDefinitionBase
    {
        public CrossTabRowDefinition(float height) { Height = height; }
        public float Height { get; set; }
    }

    public class CrossTabLayoutOptions { public TotalsPosition ColumnTotalsPosition { get; set; } }

    public class RangeCollection<T> : Collection<T>
    {
        public void AddRange(T[] items) { foreach (var i in items) Add(i); }
    }
}

namespace DevExpress.XtraReports.UI
{
    using DevExpress.XtraReports.UI.CrossTab;

    public class XRCrossTab : XRControl
    {
        public XRCrossTab() { Cells = new XRControlCollection(this); }
        public XRControlCollection Cells { get; }
        public RangeCollection<CrossTabColumnDefinition> ColumnDefinitions { get; } = new RangeCollection<CrossTabColumnDefinition>();
        public RangeCollection<CrossTabRowDefinition> RowDefinitions { get; } = new RangeCollection<CrossTabRowDefinition>();
        public RangeCollection<CrossTabColumnField> ColumnFields { get; } = new RangeCollection<CrossTabColumnField>();
        public RangeCollection<CrossTabRowField> RowFields { get; } = new RangeCollection<CrossTabRowField>();
        public RangeCollection<CrossTabDataField> DataFields { get; } = new RangeCollection<CrossTabDataField>();
        public RangeCollection<XRControlParameter> Parameters { get; } = new RangeCollection<XRControlParameter>();
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string FilterString { get; set; }
        public string DataAreaStyleName { get; set; }
        public string GeneralStyleName { get; set; }
        public string HeaderAreaStyleName { get; set; }
        public string TotalAreaStyleName { get; set; }
        public CrossTabLayoutOptions LayoutOptions { get; } = new CrossTabLayoutOptions();
        public DetailPrintOptions PrintOptions { get; } = new DetailPrintOptions();
    }
}
