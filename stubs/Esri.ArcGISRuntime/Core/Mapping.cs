// Stand-in for Esri.ArcGISRuntime (environment, loadables), Esri.ArcGISRuntime.Mapping (Map, Scene, Basemap, layers,
// viewpoints, surfaces, camera), Esri.ArcGISRuntime.Symbology, Esri.ArcGISRuntime.UI (graphics overlays, graphics,
// sketch modes, runtime images), Esri.ArcGISRuntime.Ogc (WMS), Esri.ArcGISRuntime.Security and
// Esri.ArcGISRuntime.Tasks.Geocoding as 006_GalriTix and 011_ValtaRel call them. Plain stand-in of a map renderer: the
// map content is held as given; nothing is fetched from ArcGIS online or drawn. Loading remote services fails honestly.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using Esri.ArcGISRuntime.Geometry;

namespace Esri.ArcGISRuntime
{
    public enum LoadStatus { Loaded, Loading, FailedToLoad, NotLoaded }

    public interface ILoadable
    {
        LoadStatus LoadStatus { get; }
        Exception LoadError { get; }
        Task LoadAsync();
    }

    public static class ArcGISRuntimeEnvironment
    {
        public static string ApiKey { get; set; }
        public static string License { get; private set; }
        /// <summary>
        /// Only stores the key. The runtime validates the license and reports the result.
        /// </summary>
        public static void SetLicense(string licenseKey) => License = licenseKey;
    }

    /// <summary>Common base of things that load: local things load at once; remote services cannot be reached by the stand-in.</summary>
    public abstract class Loadable : ILoadable
    {
        public LoadStatus LoadStatus { get; protected set; } = LoadStatus.NotLoaded;
        public Exception LoadError { get; protected set; }
        public event EventHandler<LoadStatusEventArgs> LoadStatusChanged;
        protected virtual Exception DoLoad() => null;
        public Task LoadAsync()
        {
            // Load runs synchronously here and the returned task is already complete. Only a
            // Loaded status short-circuits, so a later call after FailedToLoad runs the load
            // again, whereas the runtime needs RetryLoadAsync to retry.
            if (LoadStatus == LoadStatus.Loaded) return Task.CompletedTask;
            SetStatus(LoadStatus.Loading);
            LoadError = DoLoad();
            SetStatus(LoadError == null ? LoadStatus.Loaded : LoadStatus.FailedToLoad);
            return LoadError == null ? Task.CompletedTask : Task.FromException(LoadError);
        }
        void SetStatus(LoadStatus s) { LoadStatus = s; LoadStatusChanged?.Invoke(this, new LoadStatusEventArgs(s)); }
        /// <summary>
        /// Every load in this stub that depends on a service fails with this error instead of
        /// contacting the service; local files and in-memory content still load.
        /// </summary>
        internal static Exception Remote(Uri uri) => new InvalidOperationException("ArcGIS Runtime stand-in: no map service is reachable (" + uri + ").");
    }

    public class LoadStatusEventArgs : EventArgs
    {
        public LoadStatusEventArgs(LoadStatus status) { Status = status; }
        public LoadStatus Status { get; }
    }
}


namespace Esri.ArcGISRuntime.Data
{
    /// <summary>Something on a map with a geometry and attributes (graphics and features).</summary>
    public interface GeoElement
    {
        Geometry.Geometry Geometry { get; set; }
        IDictionary<string, object> Attributes { get; }
    }

    public class Feature : GeoElement
    {
        internal Feature(FeatureTable table, Geometry.Geometry geometry, IDictionary<string, object> attributes)
        { FeatureTable = table; Geometry = geometry; Attributes = attributes; }
        public FeatureTable FeatureTable { get; }
        public Geometry.Geometry Geometry { get; set; }
        public IDictionary<string, object> Attributes { get; }
    }

    public class QueryParameters
    {
        public string WhereClause { get; set; }
        public Geometry.Geometry Geometry { get; set; }
    }

    public class FeatureQueryResult : IEnumerable<Feature>
    {
        readonly List<Feature> features;
        internal FeatureQueryResult(List<Feature> features) { this.features = features; }
        public IEnumerator<Feature> GetEnumerator() => features.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class FeatureTable : Loadable
    {
        public string DisplayName { get; set; }
        public Geometry.GeometryType GeometryType { get; protected set; }
        public Geometry.SpatialReference SpatialReference { get; protected set; }
        public abstract Task<FeatureQueryResult> QueryFeaturesAsync(QueryParameters parameters);
    }

    /// <summary>A shapefile read through NetTopologySuite.IO.Esri.Shapefile. The spatial reference is taken from the
    /// .prj (WGS84 -> 4326, Web Mercator -> 3857). Queries support "all features" (empty or "1=1" where clause) and an
    /// optional intersecting geometry.</summary>
    public class ShapefileFeatureTable : FeatureTable
    {
        List<Feature> features;
        public ShapefileFeatureTable(string path) { Path = path; DisplayName = System.IO.Path.GetFileNameWithoutExtension(path); }
        public string Path { get; }

        public static async Task<ShapefileFeatureTable> OpenAsync(string path)
        {
            var t = new ShapefileFeatureTable(path);
            await t.LoadAsync();
            return t;
        }

        protected override Exception DoLoad()
        {
            try
            {
                string prj = null;
                using (var reader = NetTopologySuite.IO.Esri.Shapefile.OpenRead(Path)) prj = reader.Projection;
                SpatialReference = Wkid(prj);
                features = new List<Feature>();
                foreach (var f in NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(Path))
                {
                    var attrs = new Dictionary<string, object>();
                    if (f.Attributes != null) foreach (var n in f.Attributes.GetNames()) attrs[n] = f.Attributes[n];
                    var g = ShapeGeometry.FromNts(f.Geometry, SpatialReference);
                    features.Add(new Feature(this, g, attrs));
                    if (g != null) GeometryType = g.GeometryType;
                }
                return null;
            }
            catch (Exception ex) { return ex; }
        }

        static Geometry.SpatialReference Wkid(string prj)
        {
            if (string.IsNullOrWhiteSpace(prj)) return null;
            var u = prj.ToUpperInvariant();
            if (u.StartsWith("GEOGCS") && u.Contains("WGS") && u.Contains("84")) return Geometry.SpatialReferences.Wgs84;
            if (u.Contains("WEB_MERCATOR") || u.Contains("MERCATOR_AUXILIARY_SPHERE") || u.Contains("PSEUDO-MERCATOR")) return Geometry.SpatialReferences.WebMercator;
            // Any projection other than WGS84 or Web Mercator yields WKID 0, whereas the runtime
            // builds the spatial reference from the full .prj definition.
            return new Geometry.SpatialReference(0);
        }

        public override Task<FeatureQueryResult> QueryFeaturesAsync(QueryParameters parameters)
        {
            // Loading here is synchronous, so the table is ready (or has failed) by the next line.
            // A table that failed before is loaded again on every query.
            if (LoadStatus != LoadStatus.Loaded) LoadAsync();
            if (LoadError != null) return Task.FromException<FeatureQueryResult>(LoadError);
            var where = (parameters?.WhereClause ?? "").Replace(" ", "");
            // Only an empty or "1=1" where clause is accepted; the runtime evaluates SQL where
            // clauses.
            if (where != "" && where != "1=1")
                return Task.FromException<FeatureQueryResult>(new NotSupportedException("Shapefile stand-in: where clause '" + parameters.WhereClause + "' is not supported."));
            var result = features.Where(f => parameters?.Geometry == null || (f.Geometry != null && Geometry.GeometryEngine.Intersects(f.Geometry, parameters.Geometry))).ToList();
            return Task.FromResult(new FeatureQueryResult(result));
        }

        /// <summary>
        /// Does nothing. Features were read fully during load and no file stays open afterwards.
        /// </summary>
        public void Close() { }
    }

    static class ShapeGeometry
    {
        public static Geometry.Geometry FromNts(NetTopologySuite.Geometries.Geometry g, Geometry.SpatialReference sr)
        {
            if (g == null || g.IsEmpty) return null;
            IEnumerable<Geometry.MapPoint> P(NetTopologySuite.Geometries.Coordinate[] cs) => cs.Select(c => new Geometry.MapPoint(c.X, c.Y, sr)).ToList();
            switch (g)
            {
                case NetTopologySuite.Geometries.Point p: return new Geometry.MapPoint(p.X, p.Y, sr);
                case NetTopologySuite.Geometries.MultiPoint mp: return new Geometry.Multipoint(P(mp.Coordinates), sr);
                case NetTopologySuite.Geometries.LineString l: return new Geometry.Polyline(new[] { P(l.Coordinates) }, sr);
                case NetTopologySuite.Geometries.MultiLineString ml: return new Geometry.Polyline(ml.Geometries.Select(x => P(x.Coordinates)), sr);
                case NetTopologySuite.Geometries.Polygon pg: return new Geometry.Polygon(new[] { P(pg.ExteriorRing.Coordinates) }.Concat(pg.InteriorRings.Select(r => P(r.Coordinates))), sr);
                case NetTopologySuite.Geometries.MultiPolygon mpg:
                    return new Geometry.Polygon(mpg.Geometries.Cast<NetTopologySuite.Geometries.Polygon>()
                        .SelectMany(x => new[] { P(x.ExteriorRing.Coordinates) }.Concat(x.InteriorRings.Select(r => P(r.Coordinates)))), sr);
            }
            return null;
        }
    }

    public class IdentifyGraphicsOverlayResult
    {
        public IdentifyGraphicsOverlayResult(UI.GraphicsOverlay overlay, IReadOnlyList<UI.Graphic> graphics) { GraphicsOverlay = overlay; Graphics = graphics; }
        public UI.GraphicsOverlay GraphicsOverlay { get; }
        public IReadOnlyList<UI.Graphic> Graphics { get; }
    }
}

namespace Esri.ArcGISRuntime.Mapping
{
    using Esri.ArcGISRuntime.Data;

    public class TileCache : Loadable
    {
        public TileCache(string path) { Path = path; }
        public string Path { get; }
        protected override Exception DoLoad() => System.IO.File.Exists(Path) ? null : new System.IO.FileNotFoundException(Path);
    }

    public class VectorTileCache : Loadable
    {
        public VectorTileCache(string path) { Path = path; }
        public string Path { get; }
        protected override Exception DoLoad() => System.IO.File.Exists(Path) ? null : new System.IO.FileNotFoundException(Path);
    }

    public enum BasemapStyle
    {
        ArcGISImagery, ArcGISImageryStandard, ArcGISImageryLabels, ArcGISLightGray, ArcGISDarkGray, ArcGISNavigation,
        ArcGISStreets, ArcGISStreetsNight, ArcGISTopographic, ArcGISTerrain, ArcGISHumanGeography, ArcGISHumanGeographyDetail,
        ArcGISChartedTerritoryBase, OSMStandard
    }

    public enum ViewpointType { CenterAndScale, BoundingGeometry }

    public abstract class Layer : Loadable
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public bool IsVisible { get; set; } = true;
        public double Opacity { get; set; } = 1;
        public double MinScale { get; set; }
        public double MaxScale { get; set; }
    }

    public class LayerCollection : ObservableCollection<Layer> { }

    public class ArcGISTiledLayer : Layer
    {
        public ArcGISTiledLayer(Uri uri) { Source = uri; }
        public ArcGISTiledLayer(TileCache tileCache) { TileCache = tileCache; }
        public Uri Source { get; }
        public TileCache TileCache { get; }
        protected override Exception DoLoad() => TileCache != null ? (TileCache.LoadAsync().Exception?.InnerException) : Remote(Source);
    }

    public class ArcGISVectorTiledLayer : Layer
    {
        public ArcGISVectorTiledLayer(Uri uri) { Source = uri; }
        public ArcGISVectorTiledLayer(VectorTileCache vectorTileCache) { VectorTileCache = vectorTileCache; }
        public Uri Source { get; }
        public VectorTileCache VectorTileCache { get; }
        protected override Exception DoLoad() => VectorTileCache != null ? (VectorTileCache.LoadAsync().Exception?.InnerException) : Remote(Source);
    }

    public class OpenStreetMapLayer : Layer
    {
        protected override Exception DoLoad() => Remote(new Uri("https://tile.openstreetmap.org/"));
    }

    public class FeatureLayer : Layer
    {
        public FeatureLayer(FeatureTable featureTable) { FeatureTable = featureTable; Name = featureTable?.DisplayName; }
        public FeatureTable FeatureTable { get; }
        protected override Exception DoLoad() => FeatureTable?.LoadAsync().Exception?.InnerException;
    }

    public class WmsLayer : Layer
    {
        public WmsLayer(Uri url, IEnumerable<string> layerNames) { Source = url; LayerNames = layerNames.ToList(); }
        public WmsLayer(IEnumerable<Ogc.WmsLayerInfo> layerInfos) { LayerInfos = layerInfos.ToList(); LayerNames = LayerInfos.Select(l => l.Name).ToList(); }
        public Uri Source { get; }
        public IReadOnlyList<string> LayerNames { get; }
        public IReadOnlyList<Ogc.WmsLayerInfo> LayerInfos { get; }
        protected override Exception DoLoad() => Source != null ? Remote(Source) : null;
    }

    public class Basemap : Loadable
    {
        public Basemap() { }
        public Basemap(Layer baseLayer) { BaseLayers.Add(baseLayer); }
        public Basemap(IEnumerable<Layer> baseLayers) { foreach (var l in baseLayers) BaseLayers.Add(l); }
        /// <summary>
        /// Holds only the style and name with no layers and loads without contacting a service. The
        /// runtime fetches the style's layers, so the map shows nothing here.
        /// </summary>
        public Basemap(BasemapStyle style) { Style = style; Name = style.ToString(); }
        public Basemap(Uri webMapUri) { Uri = webMapUri; }
        public string Name { get; set; }
        public BasemapStyle? Style { get; }
        public Uri Uri { get; }
        public LayerCollection BaseLayers { get; } = new LayerCollection();

        public static Basemap CreateDarkGrayCanvasVector() => Named("DarkGrayCanvasVector");
        public static Basemap CreateImageryWithLabelsVector() => Named("ImageryWithLabelsVector");
        public static Basemap CreateLightGrayCanvasVector() => Named("LightGrayCanvasVector");
        public static Basemap CreateNationalGeographic() => Named("NationalGeographic");
        public static Basemap CreateNavigationVector() => Named("NavigationVector");
        public static Basemap CreateOpenStreetMap() => new Basemap(new OpenStreetMapLayer()) { Name = "OpenStreetMap" };
        public static Basemap CreateStreets() => Named("Streets");
        public static Basemap CreateStreetsNightVector() => Named("StreetsNightVector");
        public static Basemap CreateTerrainWithLabels() => Named("TerrainWithLabels");
        public static Basemap CreateTopographicVector() => Named("TopographicVector");
        /// <summary>
        /// The factory basemaps carry only a name and no layers, and load successfully, unlike the
        /// runtime, which fills them from online services.
        /// </summary>
        static Basemap Named(string n) => new Basemap { Name = n };
    }

    public class Viewpoint
    {
        public Viewpoint(MapPoint center, double scale) { TargetGeometry = center; TargetScale = scale; }
        public Viewpoint(MapPoint center, double scale, double rotation) : this(center, scale) { Rotation = rotation; }
        public Viewpoint(double latitude, double longitude, double scale) : this(new MapPoint(longitude, latitude, SpatialReferences.Wgs84), scale) { }
        public Viewpoint(Geometry.Geometry targetExtent) { TargetGeometry = targetExtent; }
        public Viewpoint(Geometry.Geometry targetExtent, Camera camera) : this(targetExtent) { Camera = camera; }
        public Geometry.Geometry TargetGeometry { get; }
        public double TargetScale { get; }
        public double Rotation { get; }
        public Camera Camera { get; }
    }

    public class Camera
    {
        public Camera(MapPoint locationPoint, double heading, double pitch, double roll)
        { Location = locationPoint; Heading = heading; Pitch = pitch; Roll = roll; }
        public Camera(double latitude, double longitude, double altitude, double heading, double pitch, double roll)
            : this(new MapPoint(longitude, latitude, altitude, SpatialReferences.Wgs84), heading, pitch, roll) { }
        /// <summary>
        /// Location is set to the look-at point itself and Distance is only stored. The runtime
        /// places the camera at that distance from the point along heading and pitch.
        /// </summary>
        public Camera(MapPoint lookAtPoint, double distance, double heading, double pitch, double roll)
            : this(lookAtPoint, heading, pitch, roll) { Distance = distance; }
        public MapPoint Location { get; }
        public double Heading { get; }
        public double Pitch { get; }
        public double Roll { get; }
        public double Distance { get; }

        /// <summary>A camera moved by the given distance (m) along its heading on the ground plane.</summary>
        public Camera MoveForward(double distance)
        {
            var geo = Location.SpatialReference?.Wkid == 3857 ? (MapPoint)GeometryEngine.Project(Location, SpatialReferences.Wgs84) : Location;
            double h = Heading * Math.PI / 180, R = 6371008.8;
            double lat = geo.Y + distance * Math.Cos(h) / R * 180 / Math.PI;
            double lon = geo.X + distance * Math.Sin(h) / (R * Math.Cos(geo.Y * Math.PI / 180)) * 180 / Math.PI;
            return new Camera(new MapPoint(lon, lat, geo.Z, SpatialReferences.Wgs84), Heading, Pitch, Roll);
        }
    }

    public abstract class ElevationSource : Loadable { }

    public class ArcGISTiledElevationSource : ElevationSource
    {
        public ArcGISTiledElevationSource(Uri uri) { Source = uri; }
        public Uri Source { get; }
        protected override Exception DoLoad() => Remote(Source);
    }

    public class Surface : Loadable
    {
        public ObservableCollection<ElevationSource> ElevationSources { get; } = new ObservableCollection<ElevationSource>();
    }

    public abstract class GeoModel : Loadable
    {
        public Basemap Basemap { get; set; }
        public LayerCollection OperationalLayers { get; } = new LayerCollection();
        /// <summary>
        /// Stays Web Mercator unless a constructor sets it, whereas the runtime takes a map's
        /// spatial reference from its basemap when loading.
        /// </summary>
        public SpatialReference SpatialReference { get; protected set; } = SpatialReferences.WebMercator;
        public double MinScale { get; set; }
        public double MaxScale { get; set; }
        /// <summary>
        /// Only the basemap is loaded, and its base layers are not loaded with it.
        /// </summary>
        protected override Exception DoLoad() => Basemap?.LoadAsync().Exception?.InnerException;
    }

    public class Map : GeoModel
    {
        public Map() { }
        public Map(Basemap basemap) { Basemap = basemap; }
        public Map(BasemapStyle basemapStyle) { Basemap = new Basemap(basemapStyle); }
        public Map(SpatialReference spatialReference) { SpatialReference = spatialReference; }
    }

    public class Scene : GeoModel
    {
        public Scene() { }
        public Scene(Basemap basemap) { Basemap = basemap; }
        public Scene(BasemapStyle basemapStyle) { Basemap = new Basemap(basemapStyle); }
        public Surface BaseSurface { get; set; } = new Surface();
    }
}

namespace Esri.ArcGISRuntime.Symbology
{
    public enum HorizontalAlignment { Left, Center, Right, Justify }
    public enum VerticalAlignment { Top, Middle, Baseline, Bottom }
    public enum FontWeight { Normal, Bold }
    public enum FontStyle { Normal, Italic, Oblique }
    public enum SimpleMarkerSymbolStyle { Circle, Cross, Diamond, Square, Triangle, X }
    public enum SimpleLineSymbolStyle { Dash, DashDot, DashDotDot, Dot, Null, Solid, ShortDash, ShortDashDot, ShortDot, LongDash, LongDashDot }
    public enum SimpleFillSymbolStyle { BackwardDiagonal, Cross, DiagonalCross, ForwardDiagonal, Horizontal, Null, Solid, Vertical }

    public abstract class Symbol { }

    public abstract class MarkerSymbol : Symbol
    {
        public double Angle { get; set; }
        public double OffsetX { get; set; }
        public double OffsetY { get; set; }
    }

    public class SimpleMarkerSymbol : MarkerSymbol
    {
        public SimpleMarkerSymbol() { }
        public SimpleMarkerSymbol(SimpleMarkerSymbolStyle style, Color color, double size) { Style = style; Color = color; Size = size; }
        public SimpleMarkerSymbolStyle Style { get; set; }
        public Color Color { get; set; }
        public double Size { get; set; }
        public SimpleLineSymbol Outline { get; set; }
    }

    public class PictureMarkerSymbol : MarkerSymbol
    {
        public PictureMarkerSymbol(Uri uri) { Uri = uri; }
        public PictureMarkerSymbol(UI.RuntimeImage image) { Image = image; }
        public Uri Uri { get; }
        public UI.RuntimeImage Image { get; }
        public double Width { get; set; }
        public double Height { get; set; }
        public double Opacity { get; set; } = 1;
    }

    public abstract class LineSymbol : Symbol
    {
        public Color Color { get; set; }
        public double Width { get; set; }
    }

    public class SimpleLineSymbol : LineSymbol
    {
        public SimpleLineSymbol() { }
        public SimpleLineSymbol(SimpleLineSymbolStyle style, Color color, double width) { Style = style; Color = color; Width = width; }
        public SimpleLineSymbolStyle Style { get; set; }
    }

    public abstract class FillSymbol : Symbol
    {
        public Color Color { get; set; }
        public LineSymbol Outline { get; set; }
    }

    public class SimpleFillSymbol : FillSymbol
    {
        public SimpleFillSymbol() { }
        public SimpleFillSymbol(SimpleFillSymbolStyle style, Color color, LineSymbol outline) { Style = style; Color = color; Outline = outline; }
        public SimpleFillSymbolStyle Style { get; set; }
    }

    public class TextSymbol : MarkerSymbol
    {
        public TextSymbol() { }
        public TextSymbol(string text, Color color, double size, HorizontalAlignment horizontalAlignment, VerticalAlignment verticalAlignment)
        { Text = text; Color = color; Size = size; HorizontalAlignment = horizontalAlignment; VerticalAlignment = verticalAlignment; }
        public string Text { get; set; }
        public Color Color { get; set; }
        public double Size { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
        public FontWeight FontWeight { get; set; }
        public FontStyle FontStyle { get; set; }
        public string FontFamily { get; set; }
        public Color BackgroundColor { get; set; }
        public Color OutlineColor { get; set; }
        public double OutlineWidth { get; set; }
    }

    public class CompositeSymbol : Symbol
    {
        public IList<Symbol> Symbols { get; } = new List<Symbol>();
    }

    public abstract class Renderer { }

    public class SimpleRenderer : Renderer
    {
        public SimpleRenderer() { }
        public SimpleRenderer(Symbol symbol) { Symbol = symbol; }
        public Symbol Symbol { get; set; }
    }
}

namespace Esri.ArcGISRuntime.UI
{
    using Esri.ArcGISRuntime.Symbology;

    public enum GraphicsRenderingMode { Dynamic, Static }
    public enum LocationDisplayAutoPanMode { Off, Recenter, Navigation, CompassNavigation }
    public enum DrawStatus { InProgress, Completed }
    public enum SketchCreationMode { Point, Multipoint, Polyline, FreehandLine, Polygon, FreehandPolygon, Circle, Ellipse, Rectangle, Arrow, Triangle }

    public class Graphic : Data.GeoElement
    {
        public Graphic() { }
        public Graphic(Geometry.Geometry geometry) { Geometry = geometry; }
        public Graphic(Geometry.Geometry geometry, Symbol symbol) { Geometry = geometry; Symbol = symbol; }
        public Graphic(Geometry.Geometry geometry, IEnumerable<KeyValuePair<string, object>> attributes)
        { Geometry = geometry; foreach (var a in attributes) Attributes[a.Key] = a.Value; }
        public Graphic(Geometry.Geometry geometry, IEnumerable<KeyValuePair<string, object>> attributes, Symbol symbol) : this(geometry, attributes) { Symbol = symbol; }
        public Geometry.Geometry Geometry { get; set; }
        public Symbol Symbol { get; set; }
        public IDictionary<string, object> Attributes { get; } = new Dictionary<string, object>();
        public bool IsSelected { get; set; }
        public bool IsVisible { get; set; } = true;
        public int ZIndex { get; set; }
        public GraphicsOverlay GraphicsOverlay { get; internal set; }
        public Geometry.Envelope Extent => Geometry?.Extent;
    }

    public class GraphicCollection : ObservableCollection<Graphic>
    {
        readonly GraphicsOverlay owner;
        internal GraphicCollection(GraphicsOverlay owner) { this.owner = owner; }
        public void AddRange(IEnumerable<Graphic> graphics) { foreach (var g in graphics) Add(g); }
        /// <summary>
        /// Reassigns the owning overlay without the runtime's check that the graphic is not already
        /// held by another overlay.
        /// </summary>
        protected override void InsertItem(int index, Graphic item) { item.GraphicsOverlay = owner; base.InsertItem(index, item); }
        protected override void SetItem(int index, Graphic item) { item.GraphicsOverlay = owner; base.SetItem(index, item); }
    }

    public class GraphicsOverlay
    {
        public GraphicsOverlay() { Graphics = new GraphicCollection(this); }
        public string Id { get; set; }
        public GraphicCollection Graphics { get; }
        public GraphicsRenderingMode RenderingMode { get; set; }
        public Renderer Renderer { get; set; }
        public bool IsVisible { get; set; } = true;
        public double Opacity { get; set; } = 1;
        public double MinScale { get; set; }
        public double MaxScale { get; set; }
        public bool ScaleSymbols { get; set; }
        public Color SelectionColor { get; set; } = Color.Cyan;
        public Geometry.Envelope Extent
        {
            get
            {
                var pts = Graphics.Where(g => g.Geometry != null && !g.Geometry.IsEmpty).SelectMany(g => g.Geometry.AllPoints).ToList();
                return pts.Count == 0 ? null : Geometry.Envelope.Of(pts, pts[0].SpatialReference);
            }
        }
        public IEnumerable<Graphic> SelectedGraphics => Graphics.Where(g => g.IsSelected).ToList();
        public void SelectGraphics(IEnumerable<Graphic> graphics) { foreach (var g in graphics) g.IsSelected = true; }
        public void ClearSelection() { foreach (var g in Graphics) g.IsSelected = false; }
    }

    public class GraphicsOverlayCollection : ObservableCollection<GraphicsOverlay> { }

    /// <summary>An image held as bytes or a URI.</summary>
    public class RuntimeImage : Loadable
    {
        public RuntimeImage(byte[] bytes) { Bytes = bytes; }
        public RuntimeImage(Uri uri) { Uri = uri; }
        public byte[] Bytes { get; }
        public Uri Uri { get; }
        /// <summary>
        /// Width and Height stay 0 because loading reads no image, unlike the runtime, which sets
        /// them once the image loads.
        /// </summary>
        public int Width { get; internal set; }
        public int Height { get; internal set; }
    }

    public class SelectionProperties
    {
        public Color Color { get; set; } = Color.Cyan;
    }
}

namespace Esri.ArcGISRuntime.Ogc
{
    public class WmsLayerInfo
    {
        public string Name { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public IReadOnlyList<WmsLayerInfo> LayerInfos { get; set; } = new List<WmsLayerInfo>();
    }

    public class WmsServiceInfo
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public IReadOnlyList<WmsLayerInfo> LayerInfos { get; set; } = new List<WmsLayerInfo>();
    }

    /// <summary>A WMS service; the stand-in reaches no service, so loading fails and ServiceInfo stays empty.</summary>
    public class WmsService : Loadable
    {
        public WmsService(Uri uri) { Source = uri; }
        public Uri Source { get; }
        public Security.Credential Credential { get; set; }
        /// <summary>
        /// Stays null because loading always fails; the runtime fills it from the service's
        /// capabilities.
        /// </summary>
        public WmsServiceInfo ServiceInfo { get; private set; }
        protected override Exception DoLoad() => Remote(Source);
    }
}

namespace Esri.ArcGISRuntime.Security
{
    public abstract class Credential
    {
        public Uri ServiceUri { get; set; }
    }

    public class ArcGISNetworkCredential : Credential
    {
        public ArcGISNetworkCredential() { }
        public ArcGISNetworkCredential(Uri serviceUri, System.Net.ICredentials credentials) { ServiceUri = serviceUri; Credentials = credentials; }
        public System.Net.ICredentials Credentials { get; set; }
    }

    public class AuthenticationManager
    {
        public static AuthenticationManager Current { get; } = new AuthenticationManager();
        readonly List<Credential> credentials = new List<Credential>();
        public IEnumerable<Credential> Credentials => credentials;
        public void AddCredential(Credential credential) => credentials.Add(credential);
    }
}

namespace Esri.ArcGISRuntime.Tasks.Geocoding
{
    public class GeocodeParameters
    {
        public int MaxResults { get; set; }
        public Geometry.SpatialReference OutputSpatialReference { get; set; }
    }

    public class GeocodeResult
    {
        public string Label { get; set; }
        public Geometry.MapPoint DisplayLocation { get; set; }
        public Geometry.MapPoint RouteLocation { get; set; }
        public Geometry.Envelope Extent { get; set; }
    }

    /// <summary>A geocoding service; the stand-in reaches none, so every search fails honestly.</summary>
    public class LocatorTask : Loadable
    {
        public LocatorTask(Uri uri) { Uri = uri; }
        public Uri Uri { get; }
        public string ApiKey { get; set; }
        protected override Exception DoLoad() => Remote(Uri);
        Task<IReadOnlyList<T>> Fail<T>() => Task.FromException<IReadOnlyList<T>>(Remote(Uri));
        /// <summary>
        /// Fails at once without loading, for any search text.
        /// </summary>
        public Task<IReadOnlyList<GeocodeResult>> GeocodeAsync(string searchText) => Fail<GeocodeResult>();
        public Task<IReadOnlyList<GeocodeResult>> GeocodeAsync(string searchText, GeocodeParameters parameters) => Fail<GeocodeResult>();
    }
}
