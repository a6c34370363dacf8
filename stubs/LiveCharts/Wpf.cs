// Stand-in for LiveCharts.Wpf 0.9 (namespaces LiveCharts.Wpf and LiveCharts.Wpf.Charts.Base): series, axes,
// separators, CartesianChart, PieChart and Gauge on WPF base classes. The charts hold their series/values and
// draw them plainly (lines, steps, points, columns, pie slices, a gauge arc, labels and legend), redrawing when
// the series or their values change.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using LiveCharts.Wpf.Charts.Base;

namespace LiveCharts.Wpf
{
    internal static class Dp
    {
        public static DependencyProperty Reg<TOwner, T>(string name, T def = default(T))
        {
            return DependencyProperty.Register(name, typeof(T), typeof(TOwner),
                new FrameworkPropertyMetadata(def, FrameworkPropertyMetadataOptions.AffectsRender, (d, e) => Chart.Redraw(d)));
        }
    }

    /// <summary>Where an axis writes its labels.</summary>
    public enum AxisLabelsPosition { LeftOutside, LeftInside, RightInside, RightOutside }

    public abstract class Series : FrameworkElement, ISeriesView
    {
        public static readonly DependencyProperty TitleProperty = Dp.Reg<Series, string>(nameof(Title));
        public static readonly DependencyProperty ValuesProperty = DependencyProperty.Register(nameof(Values), typeof(IChartValues), typeof(Series),
            new FrameworkPropertyMetadata(null, OnValuesChanged));
        public static readonly DependencyProperty DataLabelsProperty = Dp.Reg<Series, bool>(nameof(DataLabels));
        public static readonly DependencyProperty StrokeProperty = Dp.Reg<Series, Brush>(nameof(Stroke));
        public static readonly DependencyProperty FillProperty = Dp.Reg<Series, Brush>(nameof(Fill));
        public static readonly DependencyProperty StrokeThicknessProperty = Dp.Reg<Series, double>(nameof(StrokeThickness), 2d);

        public string Title { get { return (string)GetValue(TitleProperty); } set { SetValue(TitleProperty, value); } }
        public IChartValues Values { get { return (IChartValues)GetValue(ValuesProperty); } set { SetValue(ValuesProperty, value); } }
        public bool DataLabels { get { return (bool)GetValue(DataLabelsProperty); } set { SetValue(DataLabelsProperty, value); } }
        public Brush Stroke { get { return (Brush)GetValue(StrokeProperty); } set { SetValue(StrokeProperty, value); } }
        public Brush Fill { get { return (Brush)GetValue(FillProperty); } set { SetValue(FillProperty, value); } }
        public double StrokeThickness { get { return (double)GetValue(StrokeThicknessProperty); } set { SetValue(StrokeThicknessProperty, value); } }

        private static void OnValuesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The charts holding this series draw again when the values are replaced or change.
            var s = (Series)d;
            if (e.OldValue is INotifyCollectionChanged o) o.CollectionChanged -= s.OnValuesCollectionChanged;
            if (e.NewValue is INotifyCollectionChanged n) n.CollectionChanged += s.OnValuesCollectionChanged;
            Chart.Redraw(s);
        }

        private void OnValuesCollectionChanged(object sender, NotifyCollectionChangedEventArgs e) { Chart.Redraw(this); }

        internal double[] Numbers() { return Values == null ? new double[0] : Values.AsDoubles().ToArray(); }
    }

    public class LineSeries : Series
    {
        /// <summary>
        /// LineSmoothness is never read, so segments are always straight lines; LiveCharts curves
        /// the line by this factor, where 0 gives straight segments.
        /// </summary>
        public static readonly DependencyProperty LineSmoothnessProperty = Dp.Reg<LineSeries, double>(nameof(LineSmoothness), 0.7);
        /// <summary>
        /// Only whether PointGeometry is null matters here: any non-null geometry draws a circle of
        /// PointGeometrySize, whereas LiveCharts draws the shape given.
        /// </summary>
        public static readonly DependencyProperty PointGeometryProperty = Dp.Reg<LineSeries, Geometry>(nameof(PointGeometry), new EllipseGeometry(new Point(0, 0), 0.5, 0.5));
        public static readonly DependencyProperty PointGeometrySizeProperty = Dp.Reg<LineSeries, double>(nameof(PointGeometrySize), 8d);
        public double LineSmoothness { get { return (double)GetValue(LineSmoothnessProperty); } set { SetValue(LineSmoothnessProperty, value); } }
        public Geometry PointGeometry { get { return (Geometry)GetValue(PointGeometryProperty); } set { SetValue(PointGeometryProperty, value); } }
        public double PointGeometrySize { get { return (double)GetValue(PointGeometrySizeProperty); } set { SetValue(PointGeometrySizeProperty, value); } }
    }

    public class StepLineSeries : Series { }
    public class ScatterSeries : Series { }
    public class ColumnSeries : Series { }
    public class PieSeries : Series { }

    public class Separator : FrameworkElement
    {
        /// <summary>
        /// Step is never read and no separator lines are drawn apart from the plot's baseline;
        /// LiveCharts draws a separator line across the plot at each step.
        /// </summary>
        public static readonly DependencyProperty StepProperty = Dp.Reg<Separator, double>(nameof(Step), double.NaN);
        public static readonly DependencyProperty StrokeThicknessProperty = Dp.Reg<Separator, double>(nameof(StrokeThickness), 1d);
        public static readonly DependencyProperty StrokeProperty = Dp.Reg<Separator, Brush>(nameof(Stroke), new SolidColorBrush(Color.FromArgb(60, 128, 128, 128)));
        public double Step { get { return (double)GetValue(StepProperty); } set { SetValue(StepProperty, value); } }
        public double StrokeThickness { get { return (double)GetValue(StrokeThicknessProperty); } set { SetValue(StrokeThicknessProperty, value); } }
        public Brush Stroke { get { return (Brush)GetValue(StrokeProperty); } set { SetValue(StrokeProperty, value); } }
    }

    [System.Windows.Markup.ContentProperty("Separator")]
    public class Axis : FrameworkElement
    {
        /// <summary>
        /// Title, LabelsPosition, FontSize and FontWeight of an axis are not read: no axis title is
        /// written and labels always use size 11, unlike LiveCharts, which applies them.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = Dp.Reg<Axis, string>(nameof(Title));
        public static readonly DependencyProperty LabelsProperty = Dp.Reg<Axis, IList<string>>(nameof(Labels));
        public static readonly DependencyProperty LabelFormatterProperty = Dp.Reg<Axis, Func<double, string>>(nameof(LabelFormatter));
        public static readonly DependencyProperty MinValueProperty = Dp.Reg<Axis, double>(nameof(MinValue), double.NaN);
        public static readonly DependencyProperty MaxValueProperty = Dp.Reg<Axis, double>(nameof(MaxValue), double.NaN);
        public static readonly DependencyProperty ShowLabelsProperty = Dp.Reg<Axis, bool>(nameof(ShowLabels), true);
        public static readonly DependencyProperty SeparatorProperty = Dp.Reg<Axis, Separator>(nameof(Separator));
        public static readonly DependencyProperty LabelsPositionProperty = Dp.Reg<Axis, AxisLabelsPosition>(nameof(LabelsPosition));
        public static readonly DependencyProperty ForegroundProperty = Dp.Reg<Axis, Brush>(nameof(Foreground), Brushes.Gray);
        public static readonly DependencyProperty FontSizeProperty = Dp.Reg<Axis, double>(nameof(FontSize), 11d);
        public static readonly DependencyProperty FontWeightProperty = Dp.Reg<Axis, FontWeight>(nameof(FontWeight), FontWeights.Normal);

        public Axis() { Separator = new Separator(); }

        public string Title { get { return (string)GetValue(TitleProperty); } set { SetValue(TitleProperty, value); } }
        public IList<string> Labels { get { return (IList<string>)GetValue(LabelsProperty); } set { SetValue(LabelsProperty, value); } }
        public Func<double, string> LabelFormatter { get { return (Func<double, string>)GetValue(LabelFormatterProperty); } set { SetValue(LabelFormatterProperty, value); } }
        public double MinValue { get { return (double)GetValue(MinValueProperty); } set { SetValue(MinValueProperty, value); } }
        public double MaxValue { get { return (double)GetValue(MaxValueProperty); } set { SetValue(MaxValueProperty, value); } }
        public bool ShowLabels { get { return (bool)GetValue(ShowLabelsProperty); } set { SetValue(ShowLabelsProperty, value); } }
        public Separator Separator { get { return (Separator)GetValue(SeparatorProperty); } set { SetValue(SeparatorProperty, value); } }
        public AxisLabelsPosition LabelsPosition { get { return (AxisLabelsPosition)GetValue(LabelsPositionProperty); } set { SetValue(LabelsPositionProperty, value); } }
        public Brush Foreground { get { return (Brush)GetValue(ForegroundProperty); } set { SetValue(ForegroundProperty, value); } }
        public double FontSize { get { return (double)GetValue(FontSizeProperty); } set { SetValue(FontSizeProperty, value); } }
        public FontWeight FontWeight { get { return (FontWeight)GetValue(FontWeightProperty); } set { SetValue(FontWeightProperty, value); } }

        internal string Format(double v)
        {
            var f = LabelFormatter;
            return f != null ? f(v) : v.ToString("0.##", CultureInfo.CurrentCulture);
        }
    }

    public class AxesCollection : ObservableCollection<Axis> { }

    public class CartesianChart : Chart
    {
        public static readonly DependencyProperty AxisXProperty = Dp.Reg<CartesianChart, AxesCollection>(nameof(AxisX));
        public static readonly DependencyProperty AxisYProperty = Dp.Reg<CartesianChart, AxesCollection>(nameof(AxisY));
        public CartesianChart() { AxisX = new AxesCollection(); AxisY = new AxesCollection(); }
        public AxesCollection AxisX { get { return (AxesCollection)GetValue(AxisXProperty); } set { SetValue(AxisXProperty, value); } }
        public AxesCollection AxisY { get { return (AxesCollection)GetValue(AxisYProperty); } set { SetValue(AxisYProperty, value); } }

        protected override void DrawPlot(DrawingContext dc, Rect area)
        {
            // Only the first axis of AxisX and of AxisY is used; LiveCharts can scale series
            // against further axes.
            Axis ax = AxisX.FirstOrDefault(), ay = AxisY.FirstOrDefault();
            var all = Series.OfType<Series>().Select(s => s.Numbers()).ToList();
            var nums = all.SelectMany(a => a).Where(v => !double.IsNaN(v)).ToList();
            int count = all.Count == 0 ? 0 : all.Max(a => a.Length);
            if (count == 0) return;
            double min = ay != null && !double.IsNaN(ay.MinValue) ? ay.MinValue : Math.Min(0, nums.DefaultIfEmpty(0).Min());
            double max = ay != null && !double.IsNaN(ay.MaxValue) ? ay.MaxValue : nums.DefaultIfEmpty(1).Max();
            if (max <= min) max = min + 1;
            var labelBrush = ay?.Foreground ?? Brushes.Gray;
            var left = new Rect(area.Left + 40, area.Top, Math.Max(1, area.Width - 40), Math.Max(1, area.Height - 18));
            if (ay == null || ay.ShowLabels)
            {
                DrawText(dc, ay != null ? ay.Format(max) : max.ToString(CultureInfo.CurrentCulture), new Point(area.Left, left.Top), labelBrush);
                DrawText(dc, ay != null ? ay.Format(min) : min.ToString(CultureInfo.CurrentCulture), new Point(area.Left, left.Bottom - 12), labelBrush);
            }
            var grid = new Pen(new SolidColorBrush(Color.FromArgb(60, 128, 128, 128)), 1);
            dc.DrawLine(grid, left.BottomLeft, left.BottomRight);
            double slot = left.Width / count;
            Func<double, double> y = v => left.Bottom - (v - min) / (max - min) * left.Height;
            Func<int, double> x = i => left.Left + slot * (i + 0.5);
            if (ax == null || ax.ShowLabels)
                for (int i = 0; i < count; i++)
                {
                    string text = ax?.Labels != null && i < ax.Labels.Count ? ax.Labels[i] : (ax != null ? ax.Format(i) : i.ToString(CultureInfo.CurrentCulture));
                    DrawText(dc, text, new Point(x(i) - 10, left.Bottom + 2), ax?.Foreground ?? Brushes.Gray);
                }
            int columns = Series.OfType<ColumnSeries>().Count(), col = 0, n = 0;
            foreach (var s in Series.OfType<Series>())
            {
                var v = s.Numbers();
                var brush = s.Stroke ?? s.Fill ?? Palette(n);
                var pen = new Pen(brush, Math.Max(1, s.StrokeThickness));
                n++;
                if (s is ColumnSeries)
                {
                    double w = slot * 0.8 / Math.Max(1, columns);
                    for (int i = 0; i < v.Length; i++)
                        if (!double.IsNaN(v[i]))
                        {
                            double top = y(Math.Max(v[i], Math.Max(min, 0))), bottom = y(Math.Min(v[i], Math.Max(min, 0)));
                            dc.DrawRectangle(s.Fill ?? brush, null, new Rect(left.Left + slot * i + slot * 0.1 + w * col, top, w, Math.Max(0, bottom - top)));
                            if (s.DataLabels) DrawText(dc, v[i].ToString("0.##", CultureInfo.CurrentCulture), new Point(left.Left + slot * i + slot * 0.1 + w * col, top - 12), brush);
                        }
                    col++;
                    continue;
                }
                Point? last = null;
                for (int i = 0; i < v.Length; i++)
                {
                    if (double.IsNaN(v[i])) { last = null; continue; }
                    var p = new Point(x(i), y(v[i]));
                    if (s is ScatterSeries) dc.DrawEllipse(brush, null, p, 3, 3);
                    else if (last.HasValue)
                    {
                        if (s is StepLineSeries) { var corner = new Point(p.X, last.Value.Y); dc.DrawLine(pen, last.Value, corner); dc.DrawLine(pen, corner, p); }
                        else dc.DrawLine(pen, last.Value, p);
                    }
                    if (s is LineSeries ls && ls.PointGeometry != null) dc.DrawEllipse(Background ?? Brushes.White, pen, p, ls.PointGeometrySize / 2, ls.PointGeometrySize / 2);
                    if (s.DataLabels) DrawText(dc, v[i].ToString("0.##", CultureInfo.CurrentCulture), new Point(p.X, p.Y - 14), brush);
                    last = p;
                }
            }
        }
    }

    public class PieChart : Chart
    {
        /// <summary>
        /// InnerRadius is not read, so slices always reach the centre; LiveCharts leaves a hole of
        /// this radius, drawing a doughnut.
        /// </summary>
        public static readonly DependencyProperty InnerRadiusProperty = Dp.Reg<PieChart, double>(nameof(InnerRadius));
        public static readonly DependencyProperty AxisXProperty = Dp.Reg<PieChart, AxesCollection>(nameof(AxisX));
        public static readonly DependencyProperty AxisYProperty = Dp.Reg<PieChart, AxesCollection>(nameof(AxisY));
        public PieChart() { AxisX = new AxesCollection(); AxisY = new AxesCollection(); }
        public double InnerRadius { get { return (double)GetValue(InnerRadiusProperty); } set { SetValue(InnerRadiusProperty, value); } }
        public AxesCollection AxisX { get { return (AxesCollection)GetValue(AxisXProperty); } set { SetValue(AxisXProperty, value); } }
        public AxesCollection AxisY { get { return (AxesCollection)GetValue(AxisYProperty); } set { SetValue(AxisYProperty, value); } }

        protected override void DrawPlot(DrawingContext dc, Rect area)
        {
            var parts = Series.OfType<Series>().Select(s => new { s, v = s.Numbers().Where(d => !double.IsNaN(d) && d > 0).Sum() }).ToList();
            double total = parts.Sum(p => p.v);
            if (total <= 0) return;
            var c = new Point(area.Left + area.Width / 2, area.Top + area.Height / 2);
            double r = Math.Max(1, Math.Min(area.Width, area.Height) / 2 - 4), a = -90;
            int n = 0;
            foreach (var p in parts)
            {
                double sweep = p.v / total * 360;
                var brush = p.s.Fill ?? Palette(n++);
                if (sweep >= 359.999) dc.DrawEllipse(brush, null, c, r, r);
                else if (sweep > 0) dc.DrawGeometry(brush, new Pen(Brushes.White, p.s.StrokeThickness), Slice(c, r, a, sweep));
                if (p.s.DataLabels && sweep > 0)
                {
                    double mid = (a + sweep / 2) * Math.PI / 180;
                    DrawText(dc, p.v.ToString("0.##", CultureInfo.CurrentCulture), new Point(c.X + Math.Cos(mid) * r * 0.6 - 10, c.Y + Math.Sin(mid) * r * 0.6 - 7), Brushes.White);
                }
                a += sweep;
            }
        }

        internal static Geometry Slice(Point c, double r, double startDeg, double sweepDeg)
        {
            Func<double, Point> at = d => new Point(c.X + r * Math.Cos(d * Math.PI / 180), c.Y + r * Math.Sin(d * Math.PI / 180));
            var g = new StreamGeometry();
            using (var ctx = g.Open())
            {
                ctx.BeginFigure(c, true, true);
                ctx.LineTo(at(startDeg), true, false);
                ctx.ArcTo(at(startDeg + sweepDeg), new Size(r, r), 0, sweepDeg > 180, SweepDirection.Clockwise, true, false);
            }
            g.Freeze();
            return g;
        }
    }

    /// <summary>A gauge: an arc from From to To, filled up to Value in a colour between FromColor and ToColor.</summary>
    public class Gauge : UserControl
    {
        /// <summary>
        /// The gauge here writes no text at all; the LiveCharts Gauge shows its From and To limits
        /// and the current value as labels.
        /// </summary>
        public static readonly DependencyProperty FromProperty = Dp.Reg<Gauge, double>(nameof(From));
        public static readonly DependencyProperty ToProperty = Dp.Reg<Gauge, double>(nameof(To), 1d);
        public static readonly DependencyProperty ValueProperty = Dp.Reg<Gauge, double>(nameof(Value));
        public static readonly DependencyProperty FromColorProperty = Dp.Reg<Gauge, Color>(nameof(FromColor), Colors.LightGray);
        public static readonly DependencyProperty ToColorProperty = Dp.Reg<Gauge, Color>(nameof(ToColor), Colors.SteelBlue);
        public static readonly DependencyProperty Uses360ModeProperty = Dp.Reg<Gauge, bool>(nameof(Uses360Mode));
        public static readonly DependencyProperty InnerRadiusProperty = Dp.Reg<Gauge, double>(nameof(InnerRadius), double.NaN);
        /// <summary>
        /// The gauge redraws at once whatever DisableAnimations holds; LiveCharts animates the
        /// change of Value unless animations are disabled.
        /// </summary>
        public static readonly DependencyProperty DisableAnimationsProperty = Dp.Reg<Gauge, bool>(nameof(DisableAnimations));

        public double From { get { return (double)GetValue(FromProperty); } set { SetValue(FromProperty, value); } }
        public double To { get { return (double)GetValue(ToProperty); } set { SetValue(ToProperty, value); } }
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public Color FromColor { get { return (Color)GetValue(FromColorProperty); } set { SetValue(FromColorProperty, value); } }
        public Color ToColor { get { return (Color)GetValue(ToColorProperty); } set { SetValue(ToColorProperty, value); } }
        public bool Uses360Mode { get { return (bool)GetValue(Uses360ModeProperty); } set { SetValue(Uses360ModeProperty, value); } }
        public double InnerRadius { get { return (double)GetValue(InnerRadiusProperty); } set { SetValue(InnerRadiusProperty, value); } }
        public bool DisableAnimations { get { return (bool)GetValue(DisableAnimationsProperty); } set { SetValue(DisableAnimationsProperty, value); } }

        public Gauge() { DefaultStyleKey = GetType(); }

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            double w = ActualWidth, h = ActualHeight;
            if (w <= 0 || h <= 0) return;
            double span = To - From, share = span == 0 ? 0 : Math.Max(0, Math.Min(1, (Value - From) / span));
            double full = Uses360Mode ? 359.99 : 180, start = Uses360Mode ? -90 : 180;
            var c = Uses360Mode ? new Point(w / 2, h / 2) : new Point(w / 2, h - 4);
            double r = Math.Max(1, Uses360Mode ? Math.Min(w, h) / 2 - 2 : Math.Min(w / 2, h - 4) - 2);
            double inner = double.IsNaN(InnerRadius) ? r * 0.6 : Math.Min(InnerRadius, r);
            var mix = Color.FromArgb(255, (byte)(FromColor.R + (ToColor.R - FromColor.R) * share), (byte)(FromColor.G + (ToColor.G - FromColor.G) * share), (byte)(FromColor.B + (ToColor.B - FromColor.B) * share));
            dc.PushClip(new CombinedGeometry(GeometryCombineMode.Exclude, new RectangleGeometry(new Rect(0, 0, w, h)), new EllipseGeometry(c, inner, inner)));
            dc.DrawGeometry(new SolidColorBrush(Color.FromArgb(40, 128, 128, 128)), null, PieChart.Slice(c, r, start, full));
            if (share > 0) dc.DrawGeometry(new SolidColorBrush(mix), null, PieChart.Slice(c, r, start, full * share));
            dc.Pop();
        }
    }
}

namespace LiveCharts.Wpf.Charts.Base
{
    /// <summary>Common part of the charts: the series, legend, animation and zoom settings, and the plain drawing.</summary>
    public abstract class Chart : UserControl
    {
        public static readonly DependencyProperty SeriesProperty = DependencyProperty.Register(nameof(Series), typeof(SeriesCollection), typeof(Chart),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender, OnSeriesChanged));
        public static readonly DependencyProperty LegendLocationProperty = Reg<LegendLocation>(nameof(LegendLocation), LegendLocation.None);
        /// <summary>
        /// DisableAnimations and AnimationsSpeed are never read: the chart redraws at once, while
        /// LiveCharts animates changes over AnimationsSpeed unless DisableAnimations is set.
        /// </summary>
        public static readonly DependencyProperty DisableAnimationsProperty = Reg<bool>(nameof(DisableAnimations), false);
        public static readonly DependencyProperty AnimationsSpeedProperty = Reg<TimeSpan>(nameof(AnimationsSpeed), TimeSpan.FromMilliseconds(300));
        /// <summary>
        /// No tooltip or hover highlight is shown whatever Hoverable and DataTooltip hold;
        /// LiveCharts shows a data tooltip when the pointer is over a point.
        /// </summary>
        public static readonly DependencyProperty HoverableProperty = Reg<bool>(nameof(Hoverable), true);
        public static readonly DependencyProperty DataTooltipProperty = Reg<UserControl>(nameof(DataTooltip), null);
        /// <summary>
        /// Zoom and Pan are not read, so the mouse wheel and dragging do nothing here; LiveCharts
        /// zooms and pans along the chosen axes.
        /// </summary>
        public static readonly DependencyProperty ZoomProperty = Reg<ZoomingOptions>(nameof(Zoom), ZoomingOptions.None);
        public static readonly DependencyProperty PanProperty = Reg<PanningOptions>(nameof(Pan), PanningOptions.Unset);

        private static DependencyProperty Reg<T>(string name, T def)
        {
            return DependencyProperty.Register(name, typeof(T), typeof(Chart), new FrameworkPropertyMetadata(def, FrameworkPropertyMetadataOptions.AffectsRender));
        }

        protected Chart()
        {
            DefaultStyleKey = GetType();   // no theme template: the chart draws itself (OnRender)
            Series = new SeriesCollection();
        }

        public SeriesCollection Series { get { return (SeriesCollection)GetValue(SeriesProperty); } set { SetValue(SeriesProperty, value); } }
        public LegendLocation LegendLocation { get { return (LegendLocation)GetValue(LegendLocationProperty); } set { SetValue(LegendLocationProperty, value); } }
        public bool DisableAnimations { get { return (bool)GetValue(DisableAnimationsProperty); } set { SetValue(DisableAnimationsProperty, value); } }
        public TimeSpan AnimationsSpeed { get { return (TimeSpan)GetValue(AnimationsSpeedProperty); } set { SetValue(AnimationsSpeedProperty, value); } }
        public bool Hoverable { get { return (bool)GetValue(HoverableProperty); } set { SetValue(HoverableProperty, value); } }
        public UserControl DataTooltip { get { return (UserControl)GetValue(DataTooltipProperty); } set { SetValue(DataTooltipProperty, value); } }
        public ZoomingOptions Zoom { get { return (ZoomingOptions)GetValue(ZoomProperty); } set { SetValue(ZoomProperty, value); } }
        public PanningOptions Pan { get { return (PanningOptions)GetValue(PanProperty); } set { SetValue(PanProperty, value); } }

        private static readonly Brush[] palette = { Brushes.SteelBlue, Brushes.IndianRed, Brushes.SeaGreen, Brushes.Goldenrod, Brushes.MediumPurple, Brushes.DarkCyan, Brushes.Chocolate, Brushes.SlateGray };
        protected static Brush Palette(int i) { return palette[i % palette.Length]; }

        internal static void Redraw(DependencyObject d)
        {
            // A property of a series, axis or separator changed: the charts holding it draw again.
            if (d is Chart) return;
            foreach (var c in charts.ToArray()) if (c.TryGetTarget(out var chart) && chart.Holds(d)) chart.InvalidateVisual();
        }

        private static readonly List<WeakReference<Chart>> charts = new List<WeakReference<Chart>>();

        private bool Holds(DependencyObject d)
        {
            if (Series != null && d is ISeriesView s && Series.Contains(s)) return true;
            if (this is CartesianChart cc)
                foreach (var a in cc.AxisX.Concat(cc.AxisY)) if (a == d || a.Separator == d) return true;
            return false;
        }

        private static void OnSeriesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (Chart)d;
            if (e.OldValue is SeriesCollection o) o.CollectionChanged -= c.OnSeriesListChanged;
            if (e.NewValue is SeriesCollection n) n.CollectionChanged += c.OnSeriesListChanged;
            charts.RemoveAll(w => !w.TryGetTarget(out var x));
            if (!charts.Any(w => w.TryGetTarget(out var x) && x == c)) charts.Add(new WeakReference<Chart>(c));
        }

        private void OnSeriesListChanged(object sender, NotifyCollectionChangedEventArgs e) { InvalidateVisual(); }

        protected abstract void DrawPlot(DrawingContext dc, Rect area);

        protected void DrawText(DrawingContext dc, string text, Point at, Brush brush)
        {
            var ft = new FormattedText(text ?? "", CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface(FontFamily, FontStyle, FontWeight, FontStretch), 11, brush, 1.0);
            dc.DrawText(ft, at);
        }

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            var area = new Rect(0, 0, ActualWidth, ActualHeight);
            if (area.Width <= 0 || area.Height <= 0 || Series == null) return;
            if (Background != null) dc.DrawRectangle(Background, null, area);
            var titled = Series.OfType<Series>().ToList();
            if (LegendLocation != LegendLocation.None && titled.Count > 0)
            {
                const double line = 16;
                bool side = LegendLocation == LegendLocation.Left || LegendLocation == LegendLocation.Right;
                double lw = side ? 110 : area.Width, lh = side ? area.Height : line * Math.Min(3, titled.Count);
                var legend = LegendLocation == LegendLocation.Right ? new Rect(area.Right - lw, area.Top, lw, lh)
                    : LegendLocation == LegendLocation.Left ? new Rect(area.Left, area.Top, lw, lh)
                    : LegendLocation == LegendLocation.Top ? new Rect(area.Left, area.Top, lw, lh)
                    : new Rect(area.Left, area.Bottom - lh, lw, lh);
                double x = legend.Left + 4, y = legend.Top;
                for (int i = 0; i < titled.Count; i++)
                {
                    dc.DrawRectangle(titled[i].Fill ?? titled[i].Stroke ?? Palette(i), null, new Rect(x, y + 4, 8, 8));
                    DrawText(dc, titled[i].Title, new Point(x + 12, y), Foreground ?? Brushes.Black);
                    if (side) y += line; else { x += 120; if (x > legend.Right - 100) { x = legend.Left + 4; y += line; } }
                }
                area = side ? new Rect(LegendLocation == LegendLocation.Left ? legend.Right : area.Left, area.Top, Math.Max(1, area.Width - lw), area.Height)
                            : new Rect(area.Left, LegendLocation == LegendLocation.Top ? legend.Bottom : area.Top, area.Width, Math.Max(1, area.Height - lh));
            }
            DrawPlot(dc, area);
        }
    }
}
