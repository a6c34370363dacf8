// Stand-in for DevExpress.XtraReports.UI (XtraReport, bands, XR controls, bindings, styles, summaries) and
// DevExpress.XtraReports.DataSourceManager, with the members the 005_EvtaTix reports call. Plain stand-in: the layout the
// designers build is held in the object tree (controls, bands, bindings, parameters) and can be walked and searched;
// CreateDocument and ExportToPdf hand on to the plain renderer in Render.cs (text lines per page, a plain PDF).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using DevExpress.Drawing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraReports.Parameters;

namespace DevExpress.XtraReports
{
    public enum ScriptLanguage { CSharp, VisualBasic, JScript }

    public static class DataSourceManager
    {
        /// <summary>Data sources of the report: its own, those of its detail bands and components, and (optionally) of subreports.</summary>
        public static IEnumerable<object> GetDataSources(UI.XtraReport report, bool includeSubReports = true)
        {
            var found = new List<object>();
            Collect(report, includeSubReports, found, new HashSet<object>());
            return found;
        }

        static void Add(object ds, List<object> found)
        {
            if (ds != null && !found.Contains(ds)) found.Add(ds);
        }

        static void Collect(UI.XtraReportBase report, bool sub, List<object> found, HashSet<object> seen)
        {
            if (report == null || !seen.Add(report)) return;
            Add(report.DataSource, found);
            if (report is UI.XtraReport xr) foreach (var c in xr.ComponentStorage) if (!(c is UI.XRControl)) Add(c, found);
            foreach (UI.Band band in report.Bands) CollectControl(band, sub, found, seen);
        }

        static void CollectControl(UI.XRControl control, bool sub, List<object> found, HashSet<object> seen)
        {
            if (control is UI.XtraReportBase rb) { Collect(rb, sub, found, seen); return; }
            if (sub && control is UI.XRSubreport sr && sr.ReportSource != null) Collect(sr.ReportSource, sub, found, seen);
            foreach (UI.XRControl child in control.Controls) CollectControl(child, sub, found, seen);
        }
    }
}

namespace DevExpress.XtraReports.UI
{
    public enum ReportUnit { HundredthsOfAnInch, TenthsOfAMillimeter, Pixels, WpfPixels, Millimeter, Millimeters, Inches }
    public enum XRColumnSortOrder { None, Ascending, Descending }
    public enum ValueSuppressType { Leave, Suppress, SuppressAndShrink, MergeByValue, MergeByTag }
    public enum ProcessDuplicatesMode { Leave, Suppress, SuppressAndShrink, Merge }
    public enum ProcessDuplicatesTarget { Value, Tag }
    public enum SummaryRunning { None, Group, Page, Report }
    public enum SummaryFunc { Sum, Avg, Count, Min, Max, Custom }
    public enum PageBreak { None, BeforeBand, AfterBand, BeforeBandExceptFirstEntry, AfterBandExceptLastEntry }
    public enum GroupUnion { None, WholePage, WithFirstDetail }
    public enum GroupFooterUnion { None, WithLastDetail }
    [Flags] public enum VerticalAnchorStyles { None = 0, Top = 1, Bottom = 2, Both = Top | Bottom }
    public enum MultiColumnMode { None, UseColumnCount, UseColumnWidth }
    public enum FieldType { None, String, DateTime, TimeSpan, Byte, Int16, Int32, Float, Double, Decimal, Boolean, Guid, Int64, Object }

    public class PrintOnPageEventArgs : EventArgs
    {
        public PrintOnPageEventArgs(int pageIndex, int pageCount) { PageIndex = pageIndex; PageCount = pageCount; }
        public int PageIndex { get; }
        public int PageCount { get; }
        public bool Cancel { get; set; }
    }
    public delegate void PrintOnPageEventHandler(object sender, PrintOnPageEventArgs e);

    public class TextFormatEventArgs : EventArgs
    {
        public TextFormatEventArgs(string format, object value) { Format = format; Value = value; Text = value?.ToString(); }
        public string Format { get; set; }
        public object Value { get; set; }
        public string Text { get; set; }
    }
    public delegate void TextFormatEventHandler(object sender, TextFormatEventArgs e);

    public class StylePriority
    {
        public bool UseTextAlignment { get; set; } = true;
        public bool UseFont { get; set; } = true;
        public bool UseBackColor { get; set; } = true;
        public bool UseBorders { get; set; } = true;
        public bool UseForeColor { get; set; } = true;
        public bool UseBorderColor { get; set; } = true;
        public bool UsePadding { get; set; } = true;
        public bool UseBorderWidth { get; set; } = true;
        public bool UseBorderDashStyle { get; set; } = true;
    }

    /// <summary>A binding of a control property to an expression, evaluated when the event named by EventName fires.</summary>
    public class ExpressionBinding
    {
        public ExpressionBinding() { }
        public ExpressionBinding(string propertyName, string expression) : this("BeforePrint", propertyName, expression) { }
        public ExpressionBinding(string eventName, string propertyName, string expression)
        { EventName = eventName; PropertyName = propertyName; Expression = expression; }
        public string EventName { get; set; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
    }

    public class ExpressionBindingCollection : Collection<ExpressionBinding>
    {
        public void AddRange(ExpressionBinding[] items) { foreach (var i in items) Add(i); }
    }

    public class XRControlCollection : Collection<XRControl>
    {
        readonly XRControl owner;
        public XRControlCollection(XRControl owner) { this.owner = owner; }
        public void AddRange(XRControl[] controls) { foreach (var c in controls) Add(c); }
        public XRControl this[string name]
        {
            get { foreach (var c in this) if (string.Equals(c.Name, name, StringComparison.Ordinal)) return c; return null; }
        }
        protected override void InsertItem(int index, XRControl item) { item.Parent = owner; base.InsertItem(index, item); }
        protected override void SetItem(int index, XRControl item) { item.Parent = owner; base.SetItem(index, item); }
    }

    public class XRControl : Component, ISupportInitialize
    {
        public XRControl() { Controls = new XRControlCollection(this); }

        public string Name { get; set; }
        public float Dpi { get; set; } = 100f;
        public virtual string Text { get; set; }
        public bool Multiline { get; set; }
        public TextAlignment TextAlignment { get; set; }
        DXFont font;
        /// <summary>As DevExpress's ambient Font: a control without a font of its own takes its parent's.</summary>
        public DXFont Font { get => font ?? Parent?.Font ?? new DXFont("Arial", 9.75f); set => font = value; }
        public PaddingInfo Padding { get; set; }
        public PointFloat LocationFloat { get; set; }
        public PointF LocationF { get => new PointF(LocationFloat.X, LocationFloat.Y); set => LocationFloat = new PointFloat(value.X, value.Y); }
        public CanPublishOptions CanPublishOptions { get; } = new CanPublishOptions();
        public EditOptions EditOptions { get; } = new EditOptions();
        public SizeF SizeF { get; set; }
        public float WidthF { get => SizeF.Width; set => SizeF = new SizeF(value, SizeF.Height); }
        public virtual float HeightF { get => SizeF.Height; set => SizeF = new SizeF(SizeF.Width, value); }
        public float LeftF { get => LocationFloat.X; set => LocationFloat = new PointFloat(value, LocationFloat.Y); }
        public float TopF { get => LocationFloat.Y; set => LocationFloat = new PointFloat(LocationFloat.X, value); }
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public BorderSide Borders { get; set; }
        public float BorderWidth { get; set; }
        public BorderDashStyle BorderDashStyle { get; set; }
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public string StyleName { get; set; }
        public bool Visible { get; set; } = true;
        public string TextFormatString { get; set; }
        public bool KeepTogether { get; set; }
        public bool WordWrap { get; set; } = true;
        public ValueSuppressType ProcessNullValues { get; set; }
        public ProcessDuplicatesMode ProcessDuplicatesMode { get; set; }
        public ProcessDuplicatesTarget ProcessDuplicatesTarget { get; set; }
        public VerticalAnchorStyles AnchorVertical { get; set; }
        public string Bookmark { get; set; }
        public object Tag { get; set; }
        public bool AllowMarkupText { get; set; }
        public StylePriority StylePriority { get; } = new StylePriority();
        public ExpressionBindingCollection ExpressionBindings { get; } = new ExpressionBindingCollection();
        public XRControlCollection Controls { get; }
        public XRControl Parent { get; internal set; }

        public Band Band { get { var c = this; while (c != null && !(c is Band)) c = c.Parent; return (Band)c; } }
        public XtraReportBase Report { get { var c = Parent; while (c != null && !(c is XtraReportBase)) c = c.Parent; return (XtraReportBase)c ?? this as XtraReportBase; } }
        public XtraReport RootReport { get { XRControl c = this, root = null; while (c != null) { if (c is XtraReport r) root = r; c = c.Parent; } return (XtraReport)root; } }

        public event CancelEventHandler BeforePrint;
        public event EventHandler AfterPrint;
        public event PrintOnPageEventHandler PrintOnPage;

        protected virtual void OnBeforePrint(CancelEventArgs e) => BeforePrint?.Invoke(this, e);
        protected virtual void OnAfterPrint(EventArgs e) => AfterPrint?.Invoke(this, e);
        protected virtual void OnPrintOnPage(PrintOnPageEventArgs e) => PrintOnPage?.Invoke(this, e);
        internal void RaiseBeforePrint(CancelEventArgs e) => OnBeforePrint(e);
        internal void RaiseAfterPrint() => OnAfterPrint(EventArgs.Empty);
        internal void RaisePrintOnPage(PrintOnPageEventArgs e) => OnPrintOnPage(e);

        /// <summary>Finds a control by name among the children (and, when deep, their descendants).</summary>
        public XRControl FindControl(string name, bool ignoreCase)
        {
            var cmp = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            foreach (XRControl c in Controls)
            {
                if (string.Equals(c.Name, name, cmp)) return c;
                var f = c.FindControl(name, ignoreCase);
                if (f != null) return f;
            }
            return null;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class XRFieldEmbeddableControl : XRControl { }

    public class XRLabel : XRFieldEmbeddableControl
    {
        public bool AutoWidth { get; set; }
        /// <summary>The value the label shows (its text until a rendering pass sets another).</summary>
        public object Value { get => value ?? Text; set => this.value = value; }
        object value;
        public XRSummary Summary { get; set; } = new XRSummary();
        public event TextFormatEventHandler SummaryCalculated;
    }

    public class XRTableCell : XRLabel
    {
        public double Weight { get; set; }
        public int RowSpan { get; set; } = 1;
        public int ColumnSpan { get; set; } = 1;
        public XRTableRow Row => Parent as XRTableRow;
    }

    public class XRTableCellCollection : Collection<XRTableCell>
    {
        readonly XRTableRow owner;
        public XRTableCellCollection(XRTableRow owner) { this.owner = owner; }
        public void AddRange(XRTableCell[] cells) { foreach (var c in cells) Add(c); }
        protected override void InsertItem(int index, XRTableCell item) { base.InsertItem(index, item); owner.Controls.Insert(Math.Min(index, owner.Controls.Count), item); }
        protected override void RemoveItem(int index) { owner.Controls.Remove(this[index]); base.RemoveItem(index); }
        protected override void ClearItems() { foreach (var c in this) owner.Controls.Remove(c); base.ClearItems(); }
    }

    public class XRTableRow : XRControl
    {
        public XRTableRow() { Cells = new XRTableCellCollection(this); }
        public double Weight { get; set; }
        public XRTableCellCollection Cells { get; }
        public XRTable Table => Parent as XRTable;
    }

    public class XRTableRowCollection : Collection<XRTableRow>
    {
        readonly XRTable owner;
        public XRTableRowCollection(XRTable owner) { this.owner = owner; }
        public void AddRange(XRTableRow[] rows) { foreach (var r in rows) Add(r); }
        protected override void InsertItem(int index, XRTableRow item) { base.InsertItem(index, item); owner.Controls.Insert(Math.Min(index, owner.Controls.Count), item); }
        protected override void RemoveItem(int index) { owner.Controls.Remove(this[index]); base.RemoveItem(index); }
        protected override void ClearItems() { foreach (var r in this) owner.Controls.Remove(r); base.ClearItems(); }
    }

    public class XRTable : XRControl
    {
        public XRTable() { Rows = new XRTableRowCollection(this); }
        public XRTableRowCollection Rows { get; }
        public bool AutoWidth { get; set; }
    }

    public class XRPanel : XRControl { }

    public class XRLine : XRControl { }

    public class XRShape : XRControl
    {
        public Color FillColor { get; set; }
    }

    public class XRPageBreak : XRControl { }

    public class XRPageInfo : XRControl
    {
        public DevExpress.XtraPrinting.PageInfo PageInfo { get; set; }
        public Band RunningBand { get; set; }
    }

    public class XRPictureBox : XRControl
    {
        public DevExpress.XtraPrinting.Drawing.ImageSource ImageSource { get; set; }
        public string ImageUrl { get; set; }
        public ImageSizeMode Sizing { get; set; }
        public ImageAlignment ImageAlignment { get; set; }
    }

    public class XRBarCode : XRControl
    {
        public DevExpress.XtraPrinting.BarCode.BarCodeGeneratorBase Symbology { get; set; }
        public bool ShowText { get; set; } = true;
        public bool AutoModule { get; set; }
        public float Module { get; set; }
    }

    public class XRSubreport : XRControl
    {
        public XtraReport ReportSource { get; set; }
        public ParameterBindingCollection ParameterBindings { get; } = new ParameterBindingCollection();
        /// <summary>Rows of the subreport's data, read with the parameter values bound for the current row.</summary>
        public int ReportSourceRowCount
        {
            get
            {
                if (ReportSource == null) return 0;
                ReportRenderer.BindSubreportParameters(this);
                return ReportRenderer.Rows(ReportSource, null).Count(r => r != null);
            }
        }
    }

    public class XRSummary
    {
        public XRSummary() { }
        public XRSummary(SummaryRunning running) { Running = running; }
        public XRSummary(SummaryRunning running, SummaryFunc func, string formatString) { Running = running; Func = func; FormatString = formatString; }
        public SummaryRunning Running { get; set; }
        public SummaryFunc Func { get; set; }
        public string FormatString { get; set; }
        public bool IgnoreNullValues { get; set; }
    }

    public class XRControlStyle : Component
    {
        public string Name { get; set; }
        public DXFont Font { get; set; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public BorderSide Borders { get; set; }
        public float BorderWidth { get; set; }
        public PaddingInfo Padding { get; set; }
        public TextAlignment TextAlignment { get; set; }
        public BorderDashStyle BorderDashStyle { get; set; }
    }

    public class XRControlStyleSheet : Collection<XRControlStyle>
    {
        public void AddRange(XRControlStyle[] styles) { foreach (var s in styles) Add(s); }
        public XRControlStyle this[string name]
        {
            get { foreach (var s in this) if (s.Name == name) return s; return null; }
        }
    }

    public class XRWatermark : DevExpress.XtraPrinting.Drawing.Watermark { }

    public class XRWatermarkCollection : Collection<DevExpress.XtraPrinting.Drawing.Watermark>
    {
        public void AddRange(DevExpress.XtraPrinting.Drawing.Watermark[] items) { foreach (var w in items) Add(w); }
    }

    public class GroupField
    {
        public GroupField() { }
        public GroupField(string fieldName) : this(fieldName, XRColumnSortOrder.Ascending) { }
        public GroupField(string fieldName, XRColumnSortOrder sortOrder) { FieldName = fieldName; SortOrder = sortOrder; }
        public string FieldName { get; set; }
        public XRColumnSortOrder SortOrder { get; set; }
    }

    public class GroupFieldCollection : Collection<GroupField>
    {
        public void AddRange(GroupField[] fields) { foreach (var f in fields) Add(f); }
    }

    public class CalculatedField : Component
    {
        public CalculatedField() { }
        public CalculatedField(string dataMember, string name) { DataMember = dataMember; Name = name; }
        public string Name { get; set; }
        public string DataMember { get; set; }
        public object DataSource { get; set; }
        public string Expression { get; set; }
        public FieldType FieldType { get; set; }
        public string DisplayName { get; set; }
    }

    public class CalculatedFieldCollection : Collection<CalculatedField>
    {
        public void AddRange(CalculatedField[] fields) { foreach (var f in fields) Add(f); }
    }

    public class ParameterBinding
    {
        public ParameterBinding() { }
        public ParameterBinding(string parameterName, Parameter parameter) { ParameterName = parameterName; Parameter = parameter; }
        public ParameterBinding(string parameterName, object dataSource, string dataMember) { ParameterName = parameterName; DataSource = dataSource; DataMember = dataMember; }
        public string ParameterName { get; set; }
        public Parameter Parameter { get; set; }
        public object DataSource { get; set; }
        public string DataMember { get; set; }
    }

    public class ParameterBindingCollection : Collection<ParameterBinding>
    {
        public void AddRange(ParameterBinding[] items) { foreach (var i in items) Add(i); }
    }

    public class XRControlParameter : Parameter
    {
        public XRControlParameter() { }
        public XRControlParameter(string name, XRControl control, string propertyName) { Name = name; Control = control; PropertyName = propertyName; }
        public XRControl Control { get; set; }
        public string PropertyName { get; set; }
    }

    // ---- bands ----

    public class BandCollection : Collection<Band>
    {
        readonly XRControl owner;
        public BandCollection(XRControl owner) { this.owner = owner; }
        public void AddRange(Band[] bands) { foreach (var b in bands) Add(b); }
        public Band this[string name]
        {
            get { foreach (var b in this) if (b.Name == name) return b; return null; }
        }
        protected override void InsertItem(int index, Band item) { item.Parent = owner; base.InsertItem(index, item); }
    }

    public class Band : XRControl
    {
        float height;
        public override float HeightF { get => height; set => height = value; }
        public PageBreak PageBreak { get; set; }
    }

    public class HierarchyPrintOptions { public float Indent { get; set; } }

    public class MultiColumn
    {
        public MultiColumnMode Mode { get; set; }
        public ColumnLayout Layout { get; set; }
        public int ColumnCount { get; set; }
        public float ColumnSpacing { get; set; }
    }

    public class DetailPrintOptions { public float AcrossThenDownOffset { get; set; } }

    public class DetailBand : Band
    {
        public HierarchyPrintOptions HierarchyPrintOptions { get; } = new HierarchyPrintOptions();
        public GroupFieldCollection SortFields { get; } = new GroupFieldCollection();
        public bool FillEmptySpace { get; set; }
        public MultiColumn MultiColumn { get; } = new MultiColumn();
        public DetailPrintOptions PrintOptions { get; } = new DetailPrintOptions();
        public XRControl DrillDownControl { get; set; }
        public bool DrillDownExpanded { get; set; } = true;
        public bool KeepTogetherWithDetailReports { get; set; }
    }

    public class GroupBand : Band
    {
        public int Level { get; set; }
        public bool RepeatEveryPage { get; set; }
    }

    public class GroupHeaderBand : GroupBand
    {
        public GroupFieldCollection GroupFields { get; } = new GroupFieldCollection();
        public GroupUnion GroupUnion { get; set; }
        public XRControl DrillDownControl { get; set; }
        public bool DrillDownExpanded { get; set; } = true;
        public string GroupFilterString { get; set; }
    }

    public class GroupFooterBand : GroupBand
    {
        public GroupFooterUnion GroupUnion { get; set; }
        public bool PrintAtBottom { get; set; }
    }

    public class ReportHeaderBand : Band { }
    public class ReportFooterBand : Band { public bool PrintAtBottom { get; set; } }
    public class PageHeaderBand : Band { }
    public class PageFooterBand : Band { }
    public class TopMarginBand : Band { }
    public class BottomMarginBand : Band { }

    public class ReportPrintOptions
    {
        public bool PrintOnEmptyDataSource { get; set; } = true;
        public int DetailCountOnEmptyDataSource { get; set; } = 1;
    }

    public class XtraReportBase : Band
    {
        public XtraReportBase() { Bands = new BandCollection(this); }
        public BandCollection Bands { get; }
        object dataSource;
        public virtual object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                if (value is DevExpress.DataAccess.Sql.SqlDataSource sds)
                    sds.ReportParameters = () => (IEnumerable<object>)RootReport?.Parameters ?? (this as XtraReport)?.Parameters;
            }
        }
        public string DataMember { get; set; }
        public string FilterString { get; set; }
        public ReportPrintOptions ReportPrintOptions { get; } = new ReportPrintOptions();
        public CalculatedFieldCollection CalculatedFields { get; } = new CalculatedFieldCollection();

        public event EventHandler DataSourceDemanded;
        protected virtual void OnDataSourceDemanded(EventArgs e) => DataSourceDemanded?.Invoke(this, e);
        internal void RaiseDataSourceDemanded() => OnDataSourceDemanded(EventArgs.Empty);

        /// <summary>The row being printed, and the rows of the group (or report) an aggregate runs over.</summary>
        internal System.Data.DataRow CurrentRow { get; set; }
        internal IList<System.Data.DataRow> ScopeRows { get; set; }

        /// <summary>Value of a column in the row being printed (Nothing outside CreateDocument or for an unknown column).</summary>
        public object GetCurrentColumnValue(string columnName)
        {
            var row = CurrentRow;
            if (row == null || !row.Table.Columns.Contains(columnName)) return null;
            return row[columnName] is DBNull ? null : row[columnName];
        }

        /// <summary>Rows of the report's data source (filled on first use).</summary>
        public int RowCount => ReportRenderer.Rows(this, null).Count(r => r != null);

        public new XRControl FindControl(string name, bool ignoreCase)
        {
            var cmp = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            foreach (Band b in Bands)
            {
                if (string.Equals(b.Name, name, cmp)) return b;
                var f = b.FindControl(name, ignoreCase);
                if (f != null) return f;
            }
            return null;
        }
    }

    public class DetailReportBand : XtraReportBase
    {
        public int Level { get; set; }
        public XRControl DrillDownControl { get; set; }
        public bool DrillDownExpanded { get; set; } = true;
    }

    public class ComponentStorage : Collection<IComponent>
    {
        public void AddRange(IComponent[] items) { foreach (var i in items) Add(i); }
    }

    public class EditOptions
    {
        public bool Enabled { get; set; }
        public string EditorName { get; set; }
    }

    public class CanPublishOptions
    {
        public bool Xlsx { get; set; } = true;
        public bool Xls { get; set; } = true;
        public bool Txt { get; set; } = true;
        public bool Rtf { get; set; } = true;
        public bool Printing { get; set; } = true;
        public bool Pdf { get; set; } = true;
        public bool Mht { get; set; } = true;
        public bool Image { get; set; } = true;
        public bool Htm { get; set; } = true;
        public bool Docx { get; set; } = true;
        public bool Csv { get; set; } = true;
    }

    public class ImageItemCollection : Collection<DevExpress.XtraPrinting.Drawing.ImageItem>
    {
        public void AddRange(DevExpress.XtraPrinting.Drawing.ImageItem[] items) { foreach (var i in items) Add(i); }
    }

    public class XtraReport : XtraReportBase
    {
        public ParameterCollection Parameters { get; } = new ParameterCollection();
        public DXMargins Margins { get; set; } = new DXMargins();
        public DevExpress.Drawing.Printing.DXPaperKind PaperKind { get; set; }
        public int PageWidth { get; set; }
        public int PageHeight { get; set; }
        public float PageWidthF { get; set; }
        public float PageHeightF { get; set; }
        public bool Landscape { get; set; }
        public ReportUnit ReportUnit { get; set; }
        public ScriptLanguage ScriptLanguage { get; set; }
        public string ScriptsSource { get; set; }
        public float SnapGridSize { get; set; }
        public string Version { get; set; }
        public string DisplayName { get; set; }
        public bool RequestParameters { get; set; } = true;
        public XRControlStyleSheet StyleSheet { get; } = new XRControlStyleSheet();
        public ComponentStorage ComponentStorage { get; } = new ComponentStorage();
        public XRWatermarkCollection Watermarks { get; } = new XRWatermarkCollection();
        public XRWatermark Watermark { get; } = new XRWatermark();
        public ImageItemCollection ImageResources { get; } = new ImageItemCollection();
        public ParameterPanelLayoutItemCollection ParameterPanelLayoutItems { get; } = new ParameterPanelLayoutItemCollection();
        public PrintingSystem PrintingSystem { get; } = new PrintingSystem();
        public PageList Pages => PrintingSystem.Pages;

        public event EventHandler<ParametersRequestEventArgs> ParametersRequestSubmit;

        /// <summary>Runs the report (events, data, bands) into Pages; see Render.cs.</summary>
        public void CreateDocument() => CreateDocument(false);
        public void CreateDocument(bool buildPagesInBackground) => ReportRenderer.CreateDocument(this);

        /// <summary>Writes the created pages (created first if there are none) as a plain PDF; see Render.cs.</summary>
        public void ExportToPdf(string path) => ExportToPdf(path, null);
        public void ExportToPdf(string path, PdfExportOptions options)
        {
            if (Pages.Count == 0) CreateDocument();
            PdfOutput.Write(Pages, path);
        }
    }
}
