// Stand-in for Esri.ArcGISRuntime.WPF (ArcGIS Runtime 100.x): MapView, SceneView, SketchEditor, LocationDisplay and the
// view events as 006_GalriTix and 011_ValtaRel use them. A plain stand-in of a map renderer on real WPF base classes:
// the views hold their map/scene, overlays and viewpoint, convert screen <-> map positions from that viewpoint, raise
// GeoViewTapped on a click and identify graphics near a point; nothing is drawn (no tiles, no symbols).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Esri.ArcGISRuntime.Data;
using Esri.ArcGISRuntime.Geometry;
using Esri.ArcGISRuntime.Mapping;

[assembly: XmlnsDefinition("http://schemas.esri.com/arcgis/runtime/2013", "Esri.ArcGISRuntime.UI.Controls")]
[assembly: XmlnsDefinition("http://schemas.esri.com/arcgis/runtime/2013", "Esri.ArcGISRuntime.UI")]

namespace Esri.ArcGISRuntime.UI
{
    using Geometry = Esri.ArcGISRuntime.Geometry.Geometry;

    public class SketchStyle
    {
        public Symbology.Symbol LineSymbol { get; set; } = new Symbology.SimpleLineSymbol(Symbology.SimpleLineSymbolStyle.Solid, System.Drawing.Color.Black, 2);
        public Symbology.Symbol FillSymbol { get; set; } = new Symbology.SimpleFillSymbol(Symbology.SimpleFillSymbolStyle.Solid, System.Drawing.Color.FromArgb(64, System.Drawing.Color.Black), new Symbology.SimpleLineSymbol(Symbology.SimpleLineSymbolStyle.Solid, System.Drawing.Color.Black, 2));
    }

    public class GeometryChangedEventArgs : EventArgs
    {
        public GeometryChangedEventArgs(Geometry oldGeometry, Geometry newGeometry) { OldGeometry = oldGeometry; NewGeometry = newGeometry; }
        public Geometry OldGeometry { get; }
        public Geometry NewGeometry { get; }
    }

    class DelegateCommand : ICommand
    {
        readonly Action run; readonly Func<bool> can;
        public DelegateCommand(Action run, Func<bool> can) { this.run = run; this.can = can; }
        public event EventHandler CanExecuteChanged { add { CommandManager.RequerySuggested += value; } remove { CommandManager.RequerySuggested -= value; } }
        public bool CanExecute(object parameter) => can();
        public void Execute(object parameter) { if (can()) run(); }
    }

    /// <summary>Holds the geometry being sketched (no drawing input in the stand-in). StartAsync ends when the sketch is
    /// cancelled (TaskCanceledException) or stopped (null).</summary>
    public class SketchEditor
    {
        TaskCompletionSource<Geometry> pending;
        Geometry geometry;

        public SketchEditor()
        {
            CancelCommand = new DelegateCommand(() => End(t => t.TrySetCanceled()), () => pending != null);
        }

        public Geometry Geometry
        {
            get => geometry;
            private set { var old = geometry; geometry = value; GeometryChanged?.Invoke(this, new GeometryChangedEventArgs(old, value)); }
        }
        public SketchCreationMode? CreationMode { get; private set; }
        public bool IsEnabled { get; set; } = true;
        public bool IsVisible { get; set; } = true;
        public double Opacity { get; set; } = 1;
        public SketchStyle Style { get; set; } = new SketchStyle();
        public ICommand CancelCommand { get; }
        public event EventHandler<GeometryChangedEventArgs> GeometryChanged;

        public Task<Geometry> StartAsync(SketchCreationMode creationMode) => StartAsync(creationMode, true);
        public Task<Geometry> StartAsync(SketchCreationMode creationMode, bool drawAndEdit)
        {
            End(t => t.TrySetCanceled());
            CreationMode = creationMode;
            pending = new TaskCompletionSource<Geometry>();
            return pending.Task;
        }
        public Task<Geometry> StartAsync(Geometry geometry) => StartAsync(geometry, null);
        public Task<Geometry> StartAsync(Geometry geometry, SketchCreationMode? creationMode)
        {
            var t = StartAsync(creationMode ?? SketchCreationMode.Polyline, true);
            Geometry = geometry;
            return t;
        }
        public void ClearGeometry() => Geometry = null;
        public void Stop() => End(t => t.TrySetResult(null));

        void End(Action<TaskCompletionSource<Geometry>> how)
        {
            var p = pending;
            pending = null;
            CreationMode = null;
            if (p != null) how(p);
        }
    }

    /// <summary>The device location on the map; the stand-in has no location source, so no position ever arrives.</summary>
    public class LocationDisplay
    {
        public bool IsEnabled { get; set; }
        public bool ShowLocation { get; set; } = true;
        public LocationDisplayAutoPanMode AutoPanMode { get; set; }
    }

    public static class RuntimeImageExtensions
    {
        /// <summary>Decodes the image bytes into a WPF bitmap (a WriteableBitmap, as the callers expect).</summary>
        public static Task<ImageSource> ToImageSourceAsync(this RuntimeImage image)
        {
            using (var ms = new System.IO.MemoryStream(image.Bytes ?? new byte[0]))
            {
                var decoder = BitmapDecoder.Create(ms, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad);
                return Task.FromResult<ImageSource>(new WriteableBitmap(decoder.Frames[0]));
            }
        }
    }
}

namespace Esri.ArcGISRuntime.UI.Controls
{
    using Geometry = Esri.ArcGISRuntime.Geometry.Geometry;

    public class GeoViewInputEventArgs : EventArgs
    {
        public GeoViewInputEventArgs(Point position, MapPoint location) { Position = position; Location = location; }
        public Point Position { get; }
        public MapPoint Location { get; }
        public bool Handled { get; set; }
    }

    public enum LayerViewStatus { Active, NotVisible, OutOfScale, Loading, Error }

    public class LayerViewStateChangedEventArgs : EventArgs
    {
        public LayerViewStateChangedEventArgs(Layer layer, LayerViewStatus status, Exception error) { Layer = layer; Status = status; Error = error; }
        public Layer Layer { get; }
        public LayerViewStatus Status { get; }
        public Exception Error { get; }
    }

    public class DrawStatusChangedEventArgs : EventArgs
    {
        public DrawStatusChangedEventArgs(DrawStatus status) { Status = status; }
        public DrawStatus Status { get; }
    }

    public abstract class GeoView : Control
    {
        const double MetersPerInch = 0.0254, Dpi = 96;

        public static readonly DependencyProperty GraphicsOverlaysProperty =
            DependencyProperty.Register(nameof(GraphicsOverlays), typeof(GraphicsOverlayCollection), typeof(GeoView));
        public static readonly DependencyProperty AllowDropAttachmentsProperty =
            DependencyProperty.Register(nameof(AllowDropAttachments), typeof(bool), typeof(GeoView), new PropertyMetadata(true));

        protected GeoView()
        {
            GraphicsOverlays = new GraphicsOverlayCollection();
            Focusable = true;
            Background = Brushes.Transparent;
        }

        public GraphicsOverlayCollection GraphicsOverlays
        {
            get => (GraphicsOverlayCollection)GetValue(GraphicsOverlaysProperty);
            set => SetValue(GraphicsOverlaysProperty, value);
        }
        public bool AllowDropAttachments { get => (bool)GetValue(AllowDropAttachmentsProperty); set => SetValue(AllowDropAttachmentsProperty, value); }
        /// <summary>
        /// DrawStatus stays Completed in this stub, since nothing is drawn; the ArcGIS Runtime
        /// views switch it to InProgress while they draw and raise DrawStatusChanged on each
        /// change.
        /// </summary>
        public DrawStatus DrawStatus { get; protected set; } = DrawStatus.Completed;
        public SelectionProperties SelectionProperties { get; } = new SelectionProperties();
        public ObservableCollection<UIElement> Overlays { get; } = new ObservableCollection<UIElement>();
        public abstract SpatialReference SpatialReference { get; }

        public event EventHandler<GeoViewInputEventArgs> GeoViewTapped;
        public event EventHandler<GeoViewInputEventArgs> GeoViewDoubleTapped;
        public event EventHandler ViewpointChanged;
        public event EventHandler NavigationCompleted;
        public event EventHandler SpatialReferenceChanged;
        public event EventHandler<DrawStatusChangedEventArgs> DrawStatusChanged;
        public event EventHandler<LayerViewStateChangedEventArgs> LayerViewStateChanged;
        public event MouseEventHandler MouseHover;

        // ---- viewpoint state (center in the view's spatial reference, scale 1:n, rotation in degrees) ----
        protected MapPoint Center { get; set; }
        public double MapScale { get; protected set; } = 1e6;
        public double MapRotation { get; protected set; }

        protected void RaiseSpatialReferenceChanged() => SpatialReferenceChanged?.Invoke(this, EventArgs.Empty);

        double UnitsPerPixel => MapScale * MetersPerInch / Dpi;

        MapPoint InView(Geometry g) => (MapPoint)(SpatialReference == null || g.SpatialReference == null || g.SpatialReference == SpatialReference
            ? g : GeometryEngine.Project(g, SpatialReference));

        protected Task<bool> Navigate(MapPoint center, double? scale, double? rotation)
        {
            if (center != null) Center = InView(center);
            if (scale.HasValue && scale.Value > 0) MapScale = scale.Value;
            if (rotation.HasValue) MapRotation = rotation.Value;
            ViewpointChanged?.Invoke(this, EventArgs.Empty);
            NavigationCompleted?.Invoke(this, EventArgs.Empty);
            return Task.FromResult(true);
        }

        public Viewpoint GetCurrentViewpoint(ViewpointType viewpointType)
        {
            if (Center == null) return null;
            if (viewpointType == ViewpointType.CenterAndScale) return new Viewpoint(Center, MapScale, MapRotation);
            double w = Math.Max(ActualWidth, 1) * UnitsPerPixel, h = Math.Max(ActualHeight, 1) * UnitsPerPixel;
            return new Viewpoint(new Envelope(Center, w, h));
        }

        public Task<bool> SetViewpointAsync(Viewpoint viewpoint)
        {
            if (viewpoint.TargetGeometry is MapPoint p) return Navigate(p, viewpoint.TargetScale, viewpoint.Rotation);
            return SetViewpointGeometryAsync(viewpoint.TargetGeometry);
        }
        public void SetViewpoint(Viewpoint viewpoint) => SetViewpointAsync(viewpoint);
        /// <summary>
        /// The duration is ignored here, so the view jumps to the viewpoint at once; ArcGIS Runtime
        /// animates the navigation over the given duration.
        /// </summary>
        public Task<bool> SetViewpointAsync(Viewpoint viewpoint, TimeSpan duration) => SetViewpointAsync(viewpoint);
        public Task<bool> SetViewpointCenterAsync(MapPoint center) => Navigate(center, null, null);
        public Task<bool> SetViewpointCenterAsync(MapPoint center, double scale) => Navigate(center, scale, null);
        public Task<bool> SetViewpointCenterAsync(double latitude, double longitude) => Navigate(new MapPoint(longitude, latitude, SpatialReferences.Wgs84), null, null);
        public Task<bool> SetViewpointScaleAsync(double scale) => Navigate(null, scale, null);
        public Task<bool> SetViewpointRotationAsync(double angleDegrees) => Navigate(null, null, angleDegrees);
        public Task<bool> SetViewpointGeometryAsync(Geometry boundingGeometry) => SetViewpointGeometryAsync(boundingGeometry, 0);

        /// <summary>Centres on the geometry's extent and picks the scale at which it fits the view (plus padding in pixels).</summary>
        public Task<bool> SetViewpointGeometryAsync(Geometry boundingGeometry, double padding)
        {
            if (boundingGeometry == null || boundingGeometry.IsEmpty) return Task.FromResult(false);
            var e = boundingGeometry.SpatialReference == null || SpatialReference == null || boundingGeometry.SpatialReference == SpatialReference
                ? boundingGeometry.Extent : GeometryEngine.Project(boundingGeometry, SpatialReference).Extent;
            double w = Math.Max(ActualWidth - 2 * padding, 1), h = Math.Max(ActualHeight - 2 * padding, 1);
            double upp = Math.Max(e.Width / w, e.Height / h);
            double scale = upp > 0 ? upp * Dpi / MetersPerInch : MapScale;
            return Navigate(e.GetCenter(), scale, null);
        }

        public MapPoint ScreenToLocation(Point screenPoint)
        {
            if (Center == null) return null;
            double dx = (screenPoint.X - ActualWidth / 2) * UnitsPerPixel, dy = (ActualHeight / 2 - screenPoint.Y) * UnitsPerPixel;
            double r = -MapRotation * Math.PI / 180;
            return new MapPoint(Center.X + dx * Math.Cos(r) - dy * Math.Sin(r), Center.Y + dx * Math.Sin(r) + dy * Math.Cos(r), SpatialReference);
        }

        public Point LocationToScreen(MapPoint location)
        {
            if (Center == null) return new Point(double.NaN, double.NaN);
            var p = InView(location);
            double dx = p.X - Center.X, dy = p.Y - Center.Y, r = MapRotation * Math.PI / 180;
            double rx = dx * Math.Cos(r) - dy * Math.Sin(r), ry = dx * Math.Sin(r) + dy * Math.Cos(r);
            return new Point(ActualWidth / 2 + rx / UnitsPerPixel, ActualHeight / 2 - ry / UnitsPerPixel);
        }

        /// <summary>Graphics of every visible overlay within tolerance (pixels) of the screen point.</summary>
        public Task<IReadOnlyList<IdentifyGraphicsOverlayResult>> IdentifyGraphicsOverlaysAsync(Point screenPoint, double tolerance, bool returnPopupsOnly, long maximumResultsPerLayer)
        {
            // returnPopupsOnly is not read and no popups are returned, only graphics; ArcGIS
            // Runtime returns popups, and graphics too unless returnPopupsOnly is true.
            var results = new List<IdentifyGraphicsOverlayResult>();
            var at = ScreenToLocation(screenPoint);
            if (at != null)
                foreach (var overlay in GraphicsOverlays.Where(o => o.IsVisible))
                {
                    var hits = overlay.Graphics.Where(g => g.IsVisible && g.Geometry != null && !g.Geometry.IsEmpty)
                        .Where(g => GeometryEngine.Distance(g.Geometry.SpatialReference == null || g.Geometry.SpatialReference == SpatialReference ? g.Geometry
                            : GeometryEngine.Project(g.Geometry, SpatialReference), at) <= tolerance * UnitsPerPixel)
                        .Take((int)Math.Max(1, maximumResultsPerLayer)).ToList();
                    if (hits.Count > 0) results.Add(new IdentifyGraphicsOverlayResult(overlay, hits));
                }
            return Task.FromResult<IReadOnlyList<IdentifyGraphicsOverlayResult>>(results);
        }

        /// <summary>An image of the view as WPF shows it (the stand-in draws no map content).</summary>
        public Task<UI.RuntimeImage> ExportImageAsync()
        {
            int w = Math.Max(1, (int)Math.Ceiling(ActualWidth)), h = Math.Max(1, (int)Math.Ceiling(ActualHeight));
            var rtb = new RenderTargetBitmap(w, h, Dpi, Dpi, PixelFormats.Pbgra32);
            rtb.Render(this);
            var enc = new PngBitmapEncoder();
            enc.Frames.Add(BitmapFrame.Create(rtb));
            using (var ms = new System.IO.MemoryStream())
            {
                enc.Save(ms);
                return Task.FromResult(new UI.RuntimeImage(ms.ToArray()));
            }
        }

        // ---- input: a click without drag is a tap ----
        Point? down;
        /// <summary>
        /// Dragging does not pan and the mouse wheel does not zoom in this stub, unlike the ArcGIS
        /// Runtime views; the viewpoint moves only through the SetViewpoint methods.
        /// </summary>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            down = e.GetPosition(this);
            // No navigation follows a double click here and Handled is never read; the ArcGIS
            // Runtime MapView zooms in on a double tap unless a handler sets Handled.
            if (e.ClickCount == 2) GeoViewDoubleTapped?.Invoke(this, new GeoViewInputEventArgs(down.Value, ScreenToLocation(down.Value)));
        }
        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            var p = e.GetPosition(this);
            if (down.HasValue && (p - down.Value).Length < 4)
                GeoViewTapped?.Invoke(this, new GeoViewInputEventArgs(p, ScreenToLocation(p)));
            down = null;
        }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            MouseHover?.Invoke(this, e);
        }

        protected void RaiseLayerStates(GeoModel model)
        {
            if (model == null) return;
            foreach (var layer in (model.Basemap?.BaseLayers ?? new LayerCollection()).Concat(model.OperationalLayers))
            {
                var t = layer.LoadAsync();
                LayerViewStateChanged?.Invoke(this, new LayerViewStateChangedEventArgs(layer,
                    layer.LoadStatus == LoadStatus.Loaded ? (layer.IsVisible ? LayerViewStatus.Active : LayerViewStatus.NotVisible) : LayerViewStatus.Error, layer.LoadError));
            }
            DrawStatusChanged?.Invoke(this, new DrawStatusChangedEventArgs(DrawStatus));
        }
    }

    public class MapView : GeoView
    {
        public static readonly DependencyProperty MapProperty =
            DependencyProperty.Register(nameof(Map), typeof(Map), typeof(MapView), new PropertyMetadata(null, (d, e) => ((MapView)d).OnMapChanged((Map)e.NewValue)));
        public static readonly DependencyProperty SketchEditorProperty =
            DependencyProperty.Register(nameof(SketchEditor), typeof(UI.SketchEditor), typeof(MapView));

        public MapView() { SketchEditor = new UI.SketchEditor(); }

        public Map Map { get => (Map)GetValue(MapProperty); set => SetValue(MapProperty, value); }
        public UI.SketchEditor SketchEditor { get => (UI.SketchEditor)GetValue(SketchEditorProperty); set => SetValue(SketchEditorProperty, value); }
        public UI.LocationDisplay LocationDisplay { get; } = new UI.LocationDisplay();
        public override SpatialReference SpatialReference => Map?.SpatialReference;

        void OnMapChanged(Map map)
        {
            RaiseSpatialReferenceChanged();
            RaiseLayerStates(map);
        }
    }

    public class SceneView : GeoView
    {
        public static readonly DependencyProperty SceneProperty =
            DependencyProperty.Register(nameof(Scene), typeof(Scene), typeof(SceneView), new PropertyMetadata(null, (d, e) => ((SceneView)d).OnSceneChanged((Scene)e.NewValue)));

        public Scene Scene { get => (Scene)GetValue(SceneProperty); set => SetValue(SceneProperty, value); }
        public Camera Camera { get; private set; }
        public override SpatialReference SpatialReference => Scene?.SpatialReference;

        public void SetViewpointCamera(Camera camera) => SetViewpointCameraAsync(camera);
        public Task<bool> SetViewpointCameraAsync(Camera camera, TimeSpan duration) => SetViewpointCameraAsync(camera);
        /// <summary>
        /// Only the camera's location and heading reach the viewpoint; its pitch and roll, which
        /// the ArcGIS Runtime SceneView applies, are ignored here.
        /// </summary>
        public Task<bool> SetViewpointCameraAsync(Camera camera)
        {
            Camera = camera;
            return Navigate(camera?.Location, null, camera?.Heading);
        }

        void OnSceneChanged(Scene scene)
        {
            RaiseSpatialReferenceChanged();
            RaiseLayerStates(scene);
        }
    }
}
