// Stand-in for Syncfusion's SfDataGrid (Syncfusion.SfGrid.WPF, namespace Syncfusion.UI.Xaml.Grid) and the grid
// types the parts use: columns (GridColumnBase/GridColumn/GridTextColumn), stacked header rows, selected cells
// (GridCellInfo), GridIndexResolver, GridCell/RowGenerator, header cell controls, RowColumnIndex and the visual
// container. The grid shows its records in a plain WPF DataGrid: one column per GridColumn (HeaderText, Width,
// MappingName / DisplayBinding, CellStyle, HeaderStyle), each cell a GridCell made by the RowGenerator and holding
// a TextBlock, so GridCell subclasses see the cell text as the real grid gives it. Stacked headers are held
// (not drawn).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Syncfusion.Data;
using Syncfusion.UI.Xaml.ScrollAxis;

[assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.Grid")]

namespace Syncfusion.UI.Xaml.ScrollAxis
{
    /// <summary>A row/column position in the grid.</summary>
    public struct RowColumnIndex
    {
        public RowColumnIndex(int rowIndex, int columnIndex) { RowIndex = rowIndex; ColumnIndex = columnIndex; }
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }
        public override string ToString() { return "R" + RowIndex + "C" + ColumnIndex; }
    }
}

namespace Syncfusion.UI.Xaml.Grid
{
    public enum GridSelectionMode { None, Single, Multiple, Extended }
    public enum GridSelectionUnit { Row, Cell, Any }

    public abstract class GridColumnBase : DependencyObject
    {
        public static readonly DependencyProperty MappingNameProperty = Reg<string>(nameof(MappingName), null);
        public static readonly DependencyProperty HeaderTextProperty = Reg<string>(nameof(HeaderText), null);
        public static readonly DependencyProperty WidthProperty = Reg<double>(nameof(Width), double.NaN);
        public static readonly DependencyProperty CellStyleProperty = Reg<Style>(nameof(CellStyle), null);
        public static readonly DependencyProperty HeaderStyleProperty = Reg<Style>(nameof(HeaderStyle), null);
        public static readonly DependencyProperty AllowSortingProperty = Reg<bool>(nameof(AllowSorting), true);
        public static readonly DependencyProperty AllowResizingProperty = Reg<bool>(nameof(AllowResizing), true);
        public static readonly DependencyProperty AllowFilteringProperty = Reg<bool>(nameof(AllowFiltering), false);
        public static readonly DependencyProperty IsHiddenProperty = Reg<bool>(nameof(IsHidden), false);

        protected static DependencyProperty Reg<T>(string name, T def)
        {
            return DependencyProperty.Register(name, typeof(T), typeof(GridColumnBase), new PropertyMetadata(def, (d, e) => ((GridColumnBase)d).Changed?.Invoke((GridColumnBase)d, e.Property)));
        }

        internal event Action<GridColumnBase, DependencyProperty> Changed;

        public string MappingName { get { return (string)GetValue(MappingNameProperty); } set { SetValue(MappingNameProperty, value); } }
        public string HeaderText { get { return (string)GetValue(HeaderTextProperty); } set { SetValue(HeaderTextProperty, value); } }
        public double Width { get { return (double)GetValue(WidthProperty); } set { SetValue(WidthProperty, value); } }
        public Style CellStyle { get { return (Style)GetValue(CellStyleProperty); } set { SetValue(CellStyleProperty, value); } }
        public Style HeaderStyle { get { return (Style)GetValue(HeaderStyleProperty); } set { SetValue(HeaderStyleProperty, value); } }
        public bool AllowSorting { get { return (bool)GetValue(AllowSortingProperty); } set { SetValue(AllowSortingProperty, value); } }
        public bool AllowResizing { get { return (bool)GetValue(AllowResizingProperty); } set { SetValue(AllowResizingProperty, value); } }
        public bool AllowFiltering { get { return (bool)GetValue(AllowFilteringProperty); } set { SetValue(AllowFilteringProperty, value); } }
        public bool IsHidden { get { return (bool)GetValue(IsHiddenProperty); } set { SetValue(IsHiddenProperty, value); } }

        /// <summary>Binding for the shown value; without it the MappingName is bound.</summary>
        public BindingBase DisplayBinding { get; set; }
        public BindingBase ValueBinding { get; set; }

        internal BindingBase ShownBinding()
        {
            if (DisplayBinding != null) return DisplayBinding;
            if (string.IsNullOrEmpty(MappingName)) return null;
            return new Binding(MappingName) { Mode = BindingMode.OneWay };
        }
    }

    public abstract class GridColumn : GridColumnBase { }

    public class GridTextColumn : GridColumn
    {
        public static readonly DependencyProperty TextTrimmingProperty = Reg<TextTrimming>(nameof(TextTrimming), TextTrimming.None);
        public static readonly DependencyProperty TextWrappingProperty = Reg<TextWrapping>(nameof(TextWrapping), TextWrapping.NoWrap);
        public TextTrimming TextTrimming { get { return (TextTrimming)GetValue(TextTrimmingProperty); } set { SetValue(TextTrimmingProperty, value); } }
        public TextWrapping TextWrapping { get { return (TextWrapping)GetValue(TextWrappingProperty); } set { SetValue(TextWrappingProperty, value); } }
    }

    /// <summary>The grid's columns; Suspend/Resume hold back the rebuild of the shown columns while many change.</summary>
    public class Columns : ObservableCollection<GridColumn>
    {
        private int suspended;
        internal event Action Rebuild;

        public void Suspend() { suspended++; }
        public void Resume() { if (suspended > 0 && --suspended == 0) Rebuild?.Invoke(); }

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            base.OnCollectionChanged(e);
            if (suspended == 0) Rebuild?.Invoke();
        }
    }

    public class StackedColumn : DependencyObject
    {
        public string HeaderText { get; set; }
        /// <summary>Mapping names of the columns under this header, comma separated.</summary>
        public string ChildColumns { get; set; }
        public string MappingName { get; set; }
    }

    public class StackedColumns : ObservableCollection<StackedColumn> { }

    public class StackedHeaderRow : DependencyObject
    {
        public string Name { get; set; }
        public StackedColumns StackedColumns { get; } = new StackedColumns();
    }

    public class StackedHeaderRows : ObservableCollection<StackedHeaderRow> { }

    /// <summary>One selected cell: its record, column and whether it is a data (record) cell.</summary>
    public class GridCellInfo
    {
        public GridCellInfo(GridColumn column, object rowData, bool isDataRowCell = true)
        {
            Column = column;
            RowData = rowData;
            IsDataRowCell = isDataRowCell;
        }
        public GridColumn Column { get; }
        public object RowData { get; }
        public bool IsDataRowCell { get; }
    }

    /// <summary>Records that came into and left the selection.</summary>
    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs(IList<object> added, IList<object> removed) { AddedItems = added; RemovedItems = removed; }
        public IList<object> AddedItems { get; }
        public IList<object> RemovedItems { get; }
    }

    public class GridSelectionChangedEventArgs : SelectionChangedEventArgs
    {
        public GridSelectionChangedEventArgs(IList<object> added, IList<object> removed) : base(added, removed) { }
    }

    public class SortColumnDescription
    {
        public string ColumnName { get; set; }
        public System.ComponentModel.ListSortDirection SortDirection { get; set; }
    }

    /// <summary>Sort columns added and removed by a click on a column header.</summary>
    public class GridSortColumnsChangedEventArgs : EventArgs
    {
        public GridSortColumnsChangedEventArgs(IList<SortColumnDescription> added, IList<SortColumnDescription> removed) { AddedItems = added; RemovedItems = removed; }
        public IList<SortColumnDescription> AddedItems { get; }
        public IList<SortColumnDescription> RemovedItems { get; }
    }

    /// <summary>A double click on a cell: its record and column.</summary>
    public class GridCellDoubleTappedEventArgs : EventArgs
    {
        public GridCellDoubleTappedEventArgs(object record, GridColumn column) { Record = record; Column = column; }
        public object Record { get; }
        public GridColumn Column { get; }
    }

    /// <summary>A column is being resized to Width; Cancel keeps its former width.</summary>
    public class ResizingColumnsEventArgs : System.ComponentModel.CancelEventArgs
    {
        public ResizingColumnsEventArgs(int columnIndex, double width) { ColumnIndex = columnIndex; Width = width; }
        public int ColumnIndex { get; }
        public double Width { get; set; }
    }

    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);

    /// <summary>A cell of the grid; the RowGenerator makes one per shown cell.</summary>
    public class GridCell : ContentControl, IDisposable
    {
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        protected virtual void Dispose(bool isDisposing) { if (isDisposing) Content = null; }
    }

    public class GridHeaderCellControl : ContentControl { }
    public class GridStackedHeaderCellControl : ContentControl { }

    /// <summary>Makes the cells of a grid; subclasses give their own GridCell type.</summary>
    public class RowGenerator
    {
        public RowGenerator(SfDataGrid dataGrid) { Owner = dataGrid; }
        protected SfDataGrid Owner { get; }
        protected virtual GridCell GetGridCell<T>() where T : GridCell { return Activator.CreateInstance<T>(); }
        internal GridCell MakeCell() { return GetGridCell<GridCell>(); }
    }

    /// <summary>Heights of the grid's rows by index (rows without a height set use the default).</summary>
    public class LineSizeCollection
    {
        private readonly Dictionary<int, double> sizes = new Dictionary<int, double>();
        public double DefaultLineSize { get; set; } = 24;
        public double this[int index]
        {
            get { return sizes.TryGetValue(index, out double v) ? v : DefaultLineSize; }
            set { sizes[index] = value; }
        }
    }

    /// <summary>The panel of the grid's rows, with the row heights.</summary>
    public class VisualContainer : Panel
    {
        /// <summary>
        /// Heights set here are stored but never reach the shown rows, because the records are
        /// drawn by the inner WPF DataGrid and this container is never put in the visual tree. In
        /// Syncfusion, the visual container lays the rows out at these heights.
        /// </summary>
        public LineSizeCollection RowHeights { get; } = new LineSizeCollection();
    }

    /// <summary>A grid of records with columns, cell selection and stacked header rows.</summary>
    public class SfDataGrid : Control
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(object), typeof(SfDataGrid),
            new PropertyMetadata(null, (d, e) => ((SfDataGrid)d).inner.ItemsSource = ToEnumerable(e.NewValue)));
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(SfDataGrid),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((SfDataGrid)d).inner.SelectedItem = e.NewValue));
        public static readonly DependencyProperty SelectedIndexProperty = DependencyProperty.Register(nameof(SelectedIndex), typeof(int), typeof(SfDataGrid),
            new FrameworkPropertyMetadata(-1, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((SfDataGrid)d).inner.SelectedIndex = (int)e.NewValue));
        public static readonly DependencyProperty FrozenColumnCountProperty = DependencyProperty.Register(nameof(FrozenColumnCount), typeof(int), typeof(SfDataGrid),
            new PropertyMetadata(0, (d, e) => ((SfDataGrid)d).inner.FrozenColumnCount = Math.Max(0, (int)e.NewValue)));
        public static readonly DependencyProperty SelectionModeProperty = DependencyProperty.Register(nameof(SelectionMode), typeof(GridSelectionMode), typeof(SfDataGrid),
            new PropertyMetadata(GridSelectionMode.Single, (d, e) => ((SfDataGrid)d).ApplySelectionMode()));
        public static readonly DependencyProperty SelectionUnitProperty = DependencyProperty.Register(nameof(SelectionUnit), typeof(GridSelectionUnit), typeof(SfDataGrid),
            new PropertyMetadata(GridSelectionUnit.Row, (d, e) => ((SfDataGrid)d).ApplySelectionMode()));

        private readonly DataGrid inner = new DataGrid
        {
            AutoGenerateColumns = false, CanUserAddRows = false, CanUserDeleteRows = false, IsReadOnly = true,
            SelectionUnit = DataGridSelectionUnit.FullRow, SelectionMode = DataGridSelectionMode.Single
        };
        private readonly Dictionary<DataGridColumn, GridColumn> shown = new Dictionary<DataGridColumn, GridColumn>();
        private RowGenerator rowGenerator;

        public SfDataGrid()
        {
            rowGenerator = new RowGenerator(this);
            Columns.Rebuild += BuildColumns;
            inner.SelectionChanged += OnInnerSelectionChanged;
            inner.SelectedCellsChanged += (s, e) => { if (SelectionUnit != GridSelectionUnit.Row) RaiseSelection(e.AddedCells.Select(c => c.Item).ToList(), e.RemovedCells.Select(c => c.Item).ToList()); };
            DefaultStyleKey = GetType();
            AddVisualChild(inner);
            Loaded += (s, e) => { if (!Licensing.SyncfusionLicenseProvider.IsLicenseValid) Licensing.SyncfusionLicenseProvider.NoteUnlicensed(); };
        }

        protected override int VisualChildrenCount { get { return 1; } }
        protected override System.Windows.Media.Visual GetVisualChild(int index) { return inner; }
        protected override Size MeasureOverride(Size constraint) { inner.Measure(constraint); return inner.DesiredSize; }
        protected override Size ArrangeOverride(Size arrangeBounds) { inner.Arrange(new Rect(arrangeBounds)); return arrangeBounds; }

        public object ItemsSource { get { return GetValue(ItemsSourceProperty); } set { SetValue(ItemsSourceProperty, value); } }
        public object SelectedItem { get { return GetValue(SelectedItemProperty); } set { SetValue(SelectedItemProperty, value); } }
        public int SelectedIndex { get { return (int)GetValue(SelectedIndexProperty); } set { SetValue(SelectedIndexProperty, value); } }
        public int FrozenColumnCount { get { return (int)GetValue(FrozenColumnCountProperty); } set { SetValue(FrozenColumnCountProperty, value); } }
        public GridSelectionMode SelectionMode { get { return (GridSelectionMode)GetValue(SelectionModeProperty); } set { SetValue(SelectionModeProperty, value); } }
        public GridSelectionUnit SelectionUnit { get { return (GridSelectionUnit)GetValue(SelectionUnitProperty); } set { SetValue(SelectionUnitProperty, value); } }
        public Columns Columns { get; } = new Columns();
        public StackedHeaderRows StackedHeaderRows { get; } = new StackedHeaderRows();
        public ObservableCollection<object> SelectedItems { get; } = new ObservableCollection<object>();
        internal VisualContainer Container { get; } = new VisualContainer();

        public RowGenerator RowGenerator
        {
            get { return rowGenerator; }
            set { rowGenerator = value ?? new RowGenerator(this); BuildColumns(); }
        }

        /// <summary>The records as the grid shows them, with access to their values by mapping name.</summary>
        public ICollectionViewAdv View { get { return new GridView(this); } }

        public event GridSelectionChangedEventHandler SelectionChanged;
        public event EventHandler<GridSortColumnsChangedEventArgs> SortColumnsChanged;
        public event EventHandler<GridCellDoubleTappedEventArgs> CellDoubleTapped;
        public event EventHandler<ResizingColumnsEventArgs> ResizingColumns;

        /// <summary>The selected cells, in row then column order.</summary>
        public List<GridCellInfo> GetSelectedCells()
        {
            var result = new List<GridCellInfo>();
            if (SelectionUnit == GridSelectionUnit.Row)
            {
                foreach (var item in inner.SelectedItems)
                    foreach (var c in Columns) result.Add(new GridCellInfo(c, item, IsRecord(item)));
                return result;
            }
            foreach (var cell in inner.SelectedCells)
                if (cell.Column != null && shown.TryGetValue(cell.Column, out GridColumn col))
                    result.Add(new GridCellInfo(col, cell.Item, IsRecord(cell.Item)));
            return result.OrderBy(c => inner.Items.IndexOf(c.RowData)).ThenBy(c => Columns.IndexOf(c.Column)).ToList();
        }

        /// <summary>Selects the cell of a record in a column (optionally clearing the other selected cells first).</summary>
        public void SelectCell(object rowData, GridColumn column, bool needToClearSelection = false)
        {
            var dc = shown.FirstOrDefault(p => p.Value == column).Key;
            if (dc == null || rowData == null) return;
            if (needToClearSelection) ClearSelections(false);
            if (SelectionUnit == GridSelectionUnit.Row) { inner.SelectedItem = rowData; return; }
            var info = new DataGridCellInfo(rowData, dc);
            if (!inner.SelectedCells.Contains(info)) inner.SelectedCells.Add(info);
        }

        /// <summary>
        /// exceptCurrentRow is ignored in this stub, so the current row loses its selection too.
        /// Syncfusion keeps the current row selected when it is true.
        /// </summary>
        public void ClearSelections(bool exceptCurrentRow)
        {
            if (SelectionUnit == GridSelectionUnit.Row) inner.UnselectAll(); else inner.UnselectAllCells();
        }

        /// <summary>Scrolls the given row (header rows first, as GridIndexResolver counts) and column into view.</summary>
        public void ScrollInView(RowColumnIndex rowColumnIndex)
        {
            int record = rowColumnIndex.RowIndex - HeaderLineCount;
            object item = record >= 0 && record < inner.Items.Count ? inner.Items[record] : null;
            int col = rowColumnIndex.ColumnIndex;
            DataGridColumn column = col >= 0 && col < inner.Columns.Count ? inner.Columns[col] : null;
            if (item != null || column != null) inner.ScrollIntoView(item ?? (inner.Items.Count > 0 ? inner.Items[0] : null), column);
        }

        /// <summary>Header lines above the first record: the column header and the stacked header rows.</summary>
        internal int HeaderLineCount { get { return 1 + StackedHeaderRows.Count; } }
        internal IList Records { get { return inner.Items; } }

        private static IEnumerable ToEnumerable(object source)
        {
            if (source is System.Data.DataTable t) return t.DefaultView;
            if (source is System.Data.DataSet ds && ds.Tables.Count > 0) return ds.Tables[0].DefaultView;
            return source as IEnumerable;
        }

        private static bool IsRecord(object item) { return item != null && item != CollectionView.NewItemPlaceholder; }

        private void ApplySelectionMode()
        {
            inner.SelectionUnit = SelectionUnit == GridSelectionUnit.Row ? DataGridSelectionUnit.FullRow : SelectionUnit == GridSelectionUnit.Cell ? DataGridSelectionUnit.Cell : DataGridSelectionUnit.CellOrRowHeader;
            // Multiple is mapped to Extended here, so choosing many rows needs Ctrl or Shift as in
            // a WPF DataGrid. In Syncfusion, Multiple toggles a row's selection with each plain
            // click.
            inner.SelectionMode = SelectionMode == GridSelectionMode.Single ? DataGridSelectionMode.Single : DataGridSelectionMode.Extended;
            // None is made by turning off hit testing, so clicks, column resizing and sorting by
            // header all stop here too. In Syncfusion, None only turns off selection.
            inner.IsHitTestVisible = SelectionMode != GridSelectionMode.None;
        }

        private void OnInnerSelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (!ReferenceEquals(e.OriginalSource, inner)) return;
            e.Handled = true;
            SelectedItems.Clear();
            foreach (var i in inner.SelectedItems) SelectedItems.Add(i);
            SetCurrentValue(SelectedItemProperty, inner.SelectedItem);
            SetCurrentValue(SelectedIndexProperty, inner.SelectedIndex);
            RaiseSelection(e.AddedItems.Cast<object>().ToList(), e.RemovedItems.Cast<object>().ToList());
        }

        private void RaiseSelection(IList<object> added, IList<object> removed)
        {
            SelectionChanged?.Invoke(this, new GridSelectionChangedEventArgs(added, removed));
        }

        /// <summary>
        /// This handler is not attached to the inner grid's Sorting event, so SortColumnsChanged is
        /// never raised in this stub, while the inner DataGrid still sorts on a header click.
        /// Syncfusion raises SortColumnsChanged after each header-click sort.
        /// </summary>
        private void OnInnerSorting(object sender, DataGridSortingEventArgs e)
        {
            if (!shown.TryGetValue(e.Column, out GridColumn col)) return;
            var removed = inner.Columns.Where(c => c.SortDirection.HasValue && shown.ContainsKey(c))
                .Select(c => new SortColumnDescription { ColumnName = shown[c].MappingName, SortDirection = c.SortDirection.Value }).ToList();
            var direction = e.Column.SortDirection == System.ComponentModel.ListSortDirection.Ascending
                ? System.ComponentModel.ListSortDirection.Descending : System.ComponentModel.ListSortDirection.Ascending;
            var added = new List<SortColumnDescription> { new SortColumnDescription { ColumnName = col.MappingName, SortDirection = direction } };
            Dispatcher.BeginInvoke(new Action(() => SortColumnsChanged?.Invoke(this, new GridSortColumnsChangedEventArgs(added, removed))));
        }

        /// <summary>
        /// This handler is not attached to any event, so CellDoubleTapped is never raised in this
        /// stub. Syncfusion raises it on a double tap of a cell.
        /// </summary>
        private void OnInnerDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            DependencyObject d = e.OriginalSource as DependencyObject;
            while (d != null && !(d is DataGridCell)) d = System.Windows.Media.VisualTreeHelper.GetParent(d);
            if (!(d is DataGridCell cell) || cell.Column == null || !shown.TryGetValue(cell.Column, out GridColumn col)) return;
            CellDoubleTapped?.Invoke(this, new GridCellDoubleTappedEventArgs(cell.DataContext, col));
        }

        private void OnInnerWidthChanged(CellColumn dc, double oldWidth)
        {
            double width = dc.Width.IsAbsolute ? dc.Width.Value : dc.ActualWidth;
            var args = new ResizingColumnsEventArgs(inner.Columns.IndexOf(dc), width);
            ResizingColumns?.Invoke(this, args);
            if (args.Cancel) dc.RestoreWidth(oldWidth);
            else if (shown.TryGetValue(dc, out GridColumn col)) col.Width = width;
        }

        internal void BuildColumns()
        {
            inner.Columns.Clear();
            shown.Clear();
            foreach (var c in Columns)
            {
                var dc = new CellColumn(this, c);
                shown[dc] = c;
                inner.Columns.Add(dc);
                c.Changed -= OnColumnChanged;
                c.Changed += OnColumnChanged;
            }
        }

        private void OnColumnChanged(GridColumnBase c, DependencyProperty p)
        {
            var dc = shown.FirstOrDefault(x => x.Value == c).Key as CellColumn;
            if (dc == null) return;
            if (p == GridColumnBase.MappingNameProperty || p == GridColumnBase.CellStyleProperty) { BuildColumns(); return; }
            dc.Apply();
        }

        /// <summary>A shown column: its cells are GridCells from the grid's RowGenerator holding a TextBlock.</summary>
        private sealed class CellColumn : DataGridColumn
        {
            // Column headers are shown in GridHeaderCellControls (Content = header text), as the real grid's are.
            private static readonly DataTemplate HeaderCell = MakeHeaderTemplate();

            private static DataTemplate MakeHeaderTemplate()
            {
                var f = new FrameworkElementFactory(typeof(GridHeaderCellControl));
                f.SetBinding(ContentControl.ContentProperty, new Binding());
                var t = new DataTemplate { VisualTree = f };
                t.Seal();
                return t;
            }

            private readonly SfDataGrid grid;
            private readonly GridColumn column;

            private bool restoring;
            private double lastWidth = double.NaN;

            public CellColumn(SfDataGrid grid, GridColumn column)
            {
                this.grid = grid;
                this.column = column;
                Apply();
                lastWidth = Width.IsAbsolute ? Width.Value : double.NaN;
                System.ComponentModel.DependencyPropertyDescriptor.FromProperty(WidthProperty, typeof(DataGridColumn)).AddValueChanged(this, (s, e) =>
                {
                    if (restoring || applying) return;
                    double old = lastWidth;
                    lastWidth = Width.IsAbsolute ? Width.Value : ActualWidth;
                    grid.OnInnerWidthChanged(this, old);
                });
            }

            public void RestoreWidth(double width)
            {
                restoring = true;
                Width = double.IsNaN(width) ? DataGridLength.Auto : new DataGridLength(width);
                lastWidth = width;
                restoring = false;
            }

            private bool applying;

            public void Apply()
            {
                applying = true;
                Header = column.HeaderText ?? column.MappingName;
                HeaderTemplate = HeaderCell;
                if (!double.IsNaN(column.Width)) Width = new DataGridLength(column.Width);
                // A HeaderStyle is kept only when its TargetType is DataGridColumnHeader or a base
                // of it. A style aimed at GridHeaderCellControl, the type Syncfusion applies
                // HeaderStyle to, is therefore dropped here and the header keeps its default look.
                HeaderStyle = column.HeaderStyle != null && column.HeaderStyle.TargetType.IsAssignableFrom(typeof(System.Windows.Controls.Primitives.DataGridColumnHeader)) ? column.HeaderStyle : null;
                CanUserSort = column.AllowSorting;
                CanUserResize = column.AllowResizing;
                Visibility = column.IsHidden ? Visibility.Collapsed : Visibility.Visible;
                SortMemberPath = column.MappingName;
                applying = false;
            }

            protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
            {
                var gridCell = grid.RowGenerator.MakeCell();
                if (column.CellStyle != null && column.CellStyle.TargetType.IsInstanceOfType(gridCell)) gridCell.Style = column.CellStyle;
                var text = new TextBlock();
                if (column is GridTextColumn tc) { text.TextTrimming = tc.TextTrimming; text.TextWrapping = tc.TextWrapping; }
                gridCell.Content = text;
                var b = column.ShownBinding();
                if (b != null) BindingOperations.SetBinding(text, TextBlock.TextProperty, b);
                return gridCell;
            }

            protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem) { return GenerateElement(cell, dataItem); }
        }

        /// <summary>
        /// A new view is made on every read of View, even before ItemsSource is set, when its
        /// SourceCollection is null. Syncfusion keeps one view per ItemsSource and View stays null
        /// until a source is given.
        /// </summary>
        private sealed class GridView : ICollectionViewAdv
        {
            private readonly SfDataGrid grid;
            public GridView(SfDataGrid grid) { this.grid = grid; }
            public IEnumerable SourceCollection { get { return grid.inner.ItemsSource; } }
            public IPropertyAccessProvider GetPropertyAccessProvider() { return new PropertyAccess(); }
        }
    }

    /// <summary>Converts between record/column positions and the grid's row/column indexes (header rows counted).</summary>
    public static class GridIndexResolver
    {
        public static int ResolveToRowIndex(SfDataGrid dataGrid, object rowData)
        {
            int record = dataGrid.Records.IndexOf(rowData);
            return record < 0 ? -1 : record + dataGrid.HeaderLineCount;
        }

        public static int ResolveToRowIndex(SfDataGrid dataGrid, int recordIndex) { return recordIndex + dataGrid.HeaderLineCount; }

        public static int ResolveToRecordIndex(SfDataGrid dataGrid, int rowIndex) { return rowIndex - dataGrid.HeaderLineCount; }

        public static int ResolveToGridVisibleColumnIndex(SfDataGrid dataGrid, int columnIndex) { return columnIndex; }

        public static int ResolveToGridColumnIndex(SfDataGrid dataGrid, int visibleColumnIndex) { return visibleColumnIndex; }
    }
}

namespace Syncfusion.UI.Xaml.Grid
{
    public static class SelectionHelper
    {
        /// <summary>The record shown at a grid row index (header rows counted), or Nothing outside the records.</summary>
        public static object GetRecordAtRowIndex(SfDataGrid dataGrid, int rowIndex)
        {
            int record = GridIndexResolver.ResolveToRecordIndex(dataGrid, rowIndex);
            return record >= 0 && record < dataGrid.Records.Count ? dataGrid.Records[record] : null;
        }
    }
}

namespace Syncfusion.UI.Xaml.Grid.Helpers
{
    public static class GridHelper
    {
        /// <summary>The row panel of the grid, with its row heights.</summary>
        public static VisualContainer GetVisualContainer(SfDataGrid dataGrid) { return dataGrid?.Container; }
        /// <summary>Builds the shown columns again from the grid's column collection.</summary>
        public static void RefreshColumns(SfDataGrid dataGrid) { dataGrid?.BuildColumns(); }
    }
}
