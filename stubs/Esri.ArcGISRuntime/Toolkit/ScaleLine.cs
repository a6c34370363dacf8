// Stand-in for Esri.ArcGISRuntime.Toolkit.UI.Controls.ScaleLine (ArcGIS Runtime Toolkit 100.x): shows the map scale of
// the bound MapView as text (1:n), updated when the view's viewpoint changes.
using System;
using System.Windows;
using System.Windows.Controls;
using Esri.ArcGISRuntime.UI.Controls;

namespace Esri.ArcGISRuntime.Toolkit.UI.Controls
{
    /// <summary>
    /// Shows only the scale as text "1:n", where the toolkit control draws a scale bar with
    /// distance units.
    /// </summary>
    public class ScaleLine : Control
    {
        public static readonly DependencyProperty MapViewProperty =
            DependencyProperty.Register(nameof(MapView), typeof(MapView), typeof(ScaleLine), new PropertyMetadata(null, OnMapViewChanged));
        public static readonly DependencyProperty MapScaleProperty =
            DependencyProperty.Register(nameof(MapScale), typeof(double), typeof(ScaleLine), new PropertyMetadata(0.0, (d, e) => ((ScaleLine)d).text.Text = "1:" + ((double)e.NewValue).ToString("N0")));

        readonly TextBlock text = new TextBlock();

        static ScaleLine()
        {
            TemplateProperty.OverrideMetadata(typeof(ScaleLine), new FrameworkPropertyMetadata(null));
        }
        public ScaleLine() { AddVisualChild(text); AddLogicalChild(text); }

        public MapView MapView { get => (MapView)GetValue(MapViewProperty); set => SetValue(MapViewProperty, value); }
        public double MapScale { get => (double)GetValue(MapScaleProperty); set => SetValue(MapScaleProperty, value); }

        static void OnMapViewChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var s = (ScaleLine)d;
            if (e.OldValue is MapView o) o.ViewpointChanged -= s.Update;
            if (e.NewValue is MapView n) { n.ViewpointChanged += s.Update; s.MapScale = n.MapScale; }
        }
        void Update(object sender, EventArgs e) => MapScale = ((MapView)sender).MapScale;

        protected override int VisualChildrenCount => 1;
        protected override System.Windows.Media.Visual GetVisualChild(int index) => text;
        protected override Size MeasureOverride(Size constraint) { text.Measure(constraint); return text.DesiredSize; }
        protected override Size ArrangeOverride(Size arrangeBounds) { text.Arrange(new Rect(arrangeBounds)); return arrangeBounds; }
    }
}
