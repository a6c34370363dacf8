// Stand-in for Esri.ArcGISRuntime.Geometry (ArcGIS Runtime 100.x): geometry values (points, envelopes, polylines,
// polygons, multipoints, builders, spatial references) held as given, and a GeometryEngine for the calls 006_GalriTix
// and 011_ValtaRel make. Planar predicates/cuts hand on to NetTopologySuite; WGS84 <-> Web Mercator projection uses
// the spherical Mercator formulas; geodetic length/area/distance hand on to GeographicLib.NET (geodesics on the WGS84
// ellipsoid; the package's netstandard2.0 build serves net48).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Nts = NetTopologySuite.Geometries;

namespace Esri.ArcGISRuntime.Geometry
{
    public enum GeometryType { Unknown, Point, Envelope, Polyline, Polygon, Multipoint }
    public enum GeodeticCurveType { Geodesic, Loxodrome, GreatElliptic, NormalSection, ShapePreserving }

    public sealed class SpatialReference : IEquatable<SpatialReference>
    {
        /// <summary>
        /// Any WKID is accepted here, whereas ArcGIS Runtime rejects a WKID it does not know.
        /// </summary>
        public SpatialReference(int wkid) { Wkid = wkid; }
        public int Wkid { get; }
        /// <summary>
        /// True only for WKID 4326 in this stub, whereas ArcGIS Runtime reports any geographic
        /// coordinate system as geographic.
        /// </summary>
        public bool IsGeographic => Wkid == 4326;
        public static SpatialReference Create(int wkid) => new SpatialReference(wkid);
        public bool Equals(SpatialReference other) => other != null && other.Wkid == Wkid;
        public override bool Equals(object obj) => Equals(obj as SpatialReference);
        public override int GetHashCode() => Wkid;
        public static bool operator ==(SpatialReference a, SpatialReference b) => ReferenceEquals(a, b) || (a is object && a.Equals(b));
        public static bool operator !=(SpatialReference a, SpatialReference b) => !(a == b);
    }

    public static class SpatialReferences
    {
        public static SpatialReference Wgs84 { get; } = new SpatialReference(4326);
        public static SpatialReference WebMercator { get; } = new SpatialReference(3857);
    }

    public abstract class Geometry
    {
        protected Geometry(SpatialReference sr) { SpatialReference = sr; }
        public SpatialReference SpatialReference { get; }
        public abstract GeometryType GeometryType { get; }
        public abstract bool IsEmpty { get; }
        public abstract Envelope Extent { get; }
        internal abstract IEnumerable<MapPoint> AllPoints { get; }
    }

    public class MapPoint : Geometry
    {
        public MapPoint(double x, double y) : this(x, y, (SpatialReference)null) { }
        public MapPoint(double x, double y, SpatialReference spatialReference) : base(spatialReference) { X = x; Y = y; }
        public MapPoint(double x, double y, double z) : this(x, y, z, null) { }
        public MapPoint(double x, double y, double z, SpatialReference spatialReference) : base(spatialReference) { X = x; Y = y; Z = z; HasZ = true; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public bool HasZ { get; }
        public override GeometryType GeometryType => GeometryType.Point;
        public override bool IsEmpty => double.IsNaN(X) || double.IsNaN(Y);
        public override Envelope Extent => new Envelope(X, Y, X, Y, SpatialReference);
        internal override IEnumerable<MapPoint> AllPoints { get { yield return this; } }
        public override string ToString() => "MapPoint[X=" + X + ", Y=" + Y + (HasZ ? ", Z=" + Z : "") + ", Wkid=" + (SpatialReference?.Wkid ?? 0) + "]";
    }

    public class Envelope : Geometry
    {
        public Envelope(double xMin, double yMin, double xMax, double yMax, SpatialReference spatialReference) : base(spatialReference)
        {
            XMin = Math.Min(xMin, xMax); XMax = Math.Max(xMin, xMax); YMin = Math.Min(yMin, yMax); YMax = Math.Max(yMin, yMax);
        }
        public Envelope(MapPoint corner1, MapPoint corner2) : this(corner1.X, corner1.Y, corner2.X, corner2.Y, corner1.SpatialReference) { }
        public Envelope(MapPoint center, double width, double height)
            : this(center.X - width / 2, center.Y - height / 2, center.X + width / 2, center.Y + height / 2, center.SpatialReference) { }
        public double XMin { get; }
        public double YMin { get; }
        public double XMax { get; }
        public double YMax { get; }
        public double Width => XMax - XMin;
        public double Height => YMax - YMin;
        public MapPoint GetCenter() => new MapPoint((XMin + XMax) / 2, (YMin + YMax) / 2, SpatialReference);
        public override GeometryType GeometryType => GeometryType.Envelope;
        public override bool IsEmpty => double.IsNaN(XMin);
        public override Envelope Extent => this;
        internal override IEnumerable<MapPoint> AllPoints
        {
            get
            {
                yield return new MapPoint(XMin, YMin, SpatialReference); yield return new MapPoint(XMax, YMin, SpatialReference);
                yield return new MapPoint(XMax, YMax, SpatialReference); yield return new MapPoint(XMin, YMax, SpatialReference);
            }
        }
        internal static Envelope Of(IEnumerable<MapPoint> pts, SpatialReference sr)
        {
            var l = pts.ToList();
            if (l.Count == 0) return new Envelope(double.NaN, double.NaN, double.NaN, double.NaN, sr);
            return new Envelope(l.Min(p => p.X), l.Min(p => p.Y), l.Max(p => p.X), l.Max(p => p.Y), sr);
        }
    }

    public abstract class Segment
    {
        protected Segment(MapPoint start, MapPoint end) { StartPoint = start; EndPoint = end; }
        public MapPoint StartPoint { get; }
        public MapPoint EndPoint { get; }
        public SpatialReference SpatialReference => StartPoint?.SpatialReference;
    }

    public class LineSegment : Segment
    {
        public LineSegment(MapPoint start, MapPoint end) : base(start, end) { }
        public LineSegment(double xStart, double yStart, double xEnd, double yEnd, SpatialReference sr)
            : base(new MapPoint(xStart, yStart, sr), new MapPoint(xEnd, yEnd, sr)) { }
    }

    /// <summary>A part of a polyline or polygon: its points in order, and the segments between them.</summary>
    public class ReadOnlyPart : IReadOnlyList<Segment>
    {
        readonly List<MapPoint> points;
        public ReadOnlyPart(IEnumerable<MapPoint> points, SpatialReference sr) { this.points = points.ToList(); SpatialReference = sr; }
        public SpatialReference SpatialReference { get; }
        public IReadOnlyList<MapPoint> Points => points;
        public int PointCount => points.Count;
        public int SegmentCount => Math.Max(0, points.Count - 1);
        public MapPoint StartPoint => points.FirstOrDefault();
        public MapPoint EndPoint => points.LastOrDefault();
        public Segment this[int index] => new LineSegment(points[index], points[index + 1]);
        public int Count => SegmentCount;
        public IEnumerator<Segment> GetEnumerator() { for (int i = 0; i < SegmentCount; i++) yield return this[i]; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ReadOnlyPartCollection : ReadOnlyCollection<ReadOnlyPart>
    {
        public ReadOnlyPartCollection(IList<ReadOnlyPart> parts) : base(parts) { }
    }

    public abstract class Multipart : Geometry
    {
        protected Multipart(IEnumerable<IEnumerable<MapPoint>> parts, SpatialReference sr) : base(sr)
        {
            Parts = new ReadOnlyPartCollection(parts.Select(p => new ReadOnlyPart(p, sr)).ToList());
        }
        public ReadOnlyPartCollection Parts { get; }
        public override bool IsEmpty => Parts.All(p => p.PointCount == 0);
        public override Envelope Extent => Envelope.Of(AllPoints, SpatialReference);
        internal override IEnumerable<MapPoint> AllPoints => Parts.SelectMany(p => p.Points);
    }

    public class Polyline : Multipart
    {
        public Polyline(IEnumerable<MapPoint> points) : this(points, points.FirstOrDefault()?.SpatialReference) { }
        public Polyline(IEnumerable<MapPoint> points, SpatialReference sr) : base(new[] { points }, sr) { }
        public Polyline(IEnumerable<IEnumerable<MapPoint>> parts, SpatialReference sr) : base(parts, sr) { }
        public override GeometryType GeometryType => GeometryType.Polyline;
    }

    public class Polygon : Multipart
    {
        public Polygon(IEnumerable<MapPoint> points) : this(points, points.FirstOrDefault()?.SpatialReference) { }
        public Polygon(IEnumerable<MapPoint> points, SpatialReference sr) : base(new[] { points }, sr) { }
        public Polygon(IEnumerable<IEnumerable<MapPoint>> parts, SpatialReference sr) : base(parts, sr) { }
        public override GeometryType GeometryType => GeometryType.Polygon;
    }

    public class Multipoint : Geometry
    {
        readonly List<MapPoint> points;
        public Multipoint(IEnumerable<MapPoint> points) : this(points, points.FirstOrDefault()?.SpatialReference) { }
        public Multipoint(IEnumerable<MapPoint> points, SpatialReference sr) : base(sr) { this.points = points.ToList(); }
        public IReadOnlyList<MapPoint> Points => points;
        public override GeometryType GeometryType => GeometryType.Multipoint;
        public override bool IsEmpty => points.Count == 0;
        public override Envelope Extent => Envelope.Of(points, SpatialReference);
        internal override IEnumerable<MapPoint> AllPoints => points;
    }

    /// <summary>A part under construction in a builder.</summary>
    public class Part : List<Segment>
    {
        /// <summary>
        /// Points are kept in this list, apart from the inherited segment list. Segments added with
        /// List methods therefore never reach the geometry a builder makes, unlike ArcGIS Runtime,
        /// where a part's segments are its shape.
        /// </summary>
        internal readonly List<MapPoint> points = new List<MapPoint>();
        public Part(SpatialReference sr) { SpatialReference = sr; }
        public Part(IEnumerable<MapPoint> points) { this.points.AddRange(points); SpatialReference = this.points.FirstOrDefault()?.SpatialReference; }
        public SpatialReference SpatialReference { get; }
        public IReadOnlyList<MapPoint> Points => points;
        public int PointCount => points.Count;
        public void AddPoint(MapPoint p) => points.Add(p);
        public void AddPoint(double x, double y) => points.Add(new MapPoint(x, y, SpatialReference));
    }

    public abstract class MultipartBuilder
    {
        protected MultipartBuilder(SpatialReference sr) { SpatialReference = sr; }
        protected MultipartBuilder(Multipart geometry) : this(geometry.SpatialReference)
        {
            foreach (var p in geometry.Parts) Parts.Add(new Part(p.Points));
        }
        public SpatialReference SpatialReference { get; }
        public List<Part> Parts { get; } = new List<Part>();
        public bool IsEmpty => Parts.All(p => p.PointCount == 0);
        public Envelope Extent => Envelope.Of(Parts.SelectMany(p => p.Points), SpatialReference);
        Part Current { get { if (Parts.Count == 0) Parts.Add(new Part(SpatialReference)); return Parts[Parts.Count - 1]; } }
        public void AddPoint(MapPoint point) => Current.AddPoint(point);
        public void AddPoint(double x, double y) => Current.AddPoint(new MapPoint(x, y, SpatialReference));
        public void AddPoints(IEnumerable<MapPoint> points) { foreach (var p in points) AddPoint(p); }
        internal IEnumerable<IEnumerable<MapPoint>> PartPoints => Parts.Select(p => (IEnumerable<MapPoint>)p.Points.ToList());
    }

    public class PolylineBuilder : MultipartBuilder
    {
        public PolylineBuilder(SpatialReference sr) : base(sr) { }
        public PolylineBuilder(Polyline polyline) : base(polyline) { }
        public PolylineBuilder(IEnumerable<MapPoint> points, SpatialReference sr) : base(sr) { AddPoints(points); }
        public Polyline ToGeometry() => new Polyline(PartPoints, SpatialReference);
    }

    public class PolygonBuilder : MultipartBuilder
    {
        public PolygonBuilder(SpatialReference sr) : base(sr) { }
        public PolygonBuilder(Polygon polygon) : base(polygon) { }
        public PolygonBuilder(IEnumerable<MapPoint> points, SpatialReference sr) : base(sr) { AddPoints(points); }
        public Polygon ToGeometry() => new Polygon(PartPoints, SpatialReference);
    }

    /// <summary>An ordered list of points sharing one spatial reference.</summary>
    public class PointCollection : List<MapPoint>
    {
        public PointCollection(SpatialReference spatialReference) { SpatialReference = spatialReference; }
        public PointCollection(IEnumerable<MapPoint> points) : base(points) { SpatialReference = this.FirstOrDefault()?.SpatialReference; }
        public PointCollection(IEnumerable<MapPoint> points, SpatialReference spatialReference) : base(points) { SpatialReference = spatialReference; }
        public SpatialReference SpatialReference { get; }
    }

    public class EnvelopeBuilder
    {
        double xmin, ymin, xmax, ymax;
        public EnvelopeBuilder(Envelope envelope) { SpatialReference = envelope.SpatialReference; xmin = envelope.XMin; ymin = envelope.YMin; xmax = envelope.XMax; ymax = envelope.YMax; }
        public EnvelopeBuilder(SpatialReference spatialReference) { SpatialReference = spatialReference; xmin = ymin = double.PositiveInfinity; xmax = ymax = double.NegativeInfinity; }
        public SpatialReference SpatialReference { get; }
        public void UnionOf(Envelope envelope)
        {
            var e = envelope.SpatialReference == null || SpatialReference == null || envelope.SpatialReference == SpatialReference
                ? envelope : GeometryEngine.Project(envelope, SpatialReference).Extent;
            xmin = Math.Min(xmin, e.XMin); ymin = Math.Min(ymin, e.YMin); xmax = Math.Max(xmax, e.XMax); ymax = Math.Max(ymax, e.YMax);
        }
        public Envelope ToGeometry() => new Envelope(xmin, ymin, xmax, ymax, SpatialReference);
    }

    public class LinearUnit
    {
        internal LinearUnit(string name, double metersPerUnit) { Name = name; MetersPerUnit = metersPerUnit; }
        public string Name { get; }
        public double MetersPerUnit { get; }
    }
    public class AreaUnit
    {
        internal AreaUnit(string name, double squareMetersPerUnit) { Name = name; SquareMetersPerUnit = squareMetersPerUnit; }
        public string Name { get; }
        public double SquareMetersPerUnit { get; }
    }
    public static class LinearUnits
    {
        /// <summary>
        /// Only meters is defined here, and only square meters and degrees in the unit classes
        /// below, whereas ArcGIS Runtime offers many linear, area and angular units.
        /// </summary>
        public static LinearUnit Meters { get; } = new LinearUnit("Meters", 1);
    }
    public static class AreaUnits
    {
        public static AreaUnit SquareMeters { get; } = new AreaUnit("SquareMeters", 1);
    }

    public class GeodeticDistanceResult
    {
        internal GeodeticDistanceResult(double distance, double az1) { Distance = distance; Azimuth1 = az1; }
        public double Distance { get; }
        public double Azimuth1 { get; }
    }

    public static class GeometryEngine
    {
        const double A = 6378137.0;          // Web Mercator sphere radius (m)

        // ---- projection (4326 <-> 3857) ----
        public static Geometry Project(Geometry geometry, SpatialReference outputSpatialReference)
        {
            if (geometry == null) return null;
            var from = geometry.SpatialReference?.Wkid ?? 0;
            var to = outputSpatialReference?.Wkid ?? 0;
            Func<MapPoint, MapPoint> f;
            // Only WGS84 (4326) and Web Mercator (3857 or 102100) convert into each other here,
            // and any other pair throws NotSupportedException. ArcGIS Runtime projects between any
            // supported spatial references.
            if (from == to || from == 0) f = p => Make(p.X, p.Y, p, outputSpatialReference);
            else if (from == 4326 && (to == 3857 || to == 102100))
                f = p => Make(A * p.X * Math.PI / 180, A * Math.Log(Math.Tan(Math.PI / 4 + p.Y * Math.PI / 360)), p, outputSpatialReference);
            else if ((from == 3857 || from == 102100) && to == 4326)
                f = p => Make(p.X / A * 180 / Math.PI, (2 * Math.Atan(Math.Exp(p.Y / A)) - Math.PI / 2) * 180 / Math.PI, p, outputSpatialReference);
            else throw new NotSupportedException("Esri stand-in projects only between WKID 4326 and 3857 (asked " + from + " -> " + to + ").");
            return Map(geometry, f, outputSpatialReference);
        }

        static MapPoint Make(double x, double y, MapPoint src, SpatialReference sr) => src.HasZ ? new MapPoint(x, y, src.Z, sr) : new MapPoint(x, y, sr);

        static Geometry Map(Geometry g, Func<MapPoint, MapPoint> f, SpatialReference sr)
        {
            switch (g)
            {
                case MapPoint p: return f(p);
                case Envelope e: { var a = f(new MapPoint(e.XMin, e.YMin, e.SpatialReference)); var b = f(new MapPoint(e.XMax, e.YMax, e.SpatialReference)); return new Envelope(a.X, a.Y, b.X, b.Y, sr); }
                case Polyline l: return new Polyline(l.Parts.Select(p => p.Points.Select(f).ToList()), sr);
                case Polygon pg: return new Polygon(pg.Parts.Select(p => p.Points.Select(f).ToList()), sr);
                case Multipoint m: return new Multipoint(m.Points.Select(f).ToList(), sr);
            }
            throw new NotSupportedException(g.GetType().Name);
        }

        // ---- planar operations through NetTopologySuite ----
        static readonly Nts.GeometryFactory Factory = new Nts.GeometryFactory();

        internal static Nts.Geometry ToNts(Geometry g)
        {
            Nts.Coordinate C(MapPoint p) => new Nts.Coordinate(p.X, p.Y);
            switch (g)
            {
                case MapPoint p: return Factory.CreatePoint(C(p));
                case Envelope e: return Factory.ToGeometry(new Nts.Envelope(e.XMin, e.XMax, e.YMin, e.YMax));
                case Polyline l:
                    return Factory.CreateMultiLineString(l.Parts.Where(p => p.PointCount > 1).Select(p => Factory.CreateLineString(p.Points.Select(C).ToArray())).ToArray());
                case Polygon pg:
                    var rings = pg.Parts.Where(p => p.PointCount > 2).Select(p =>
                    {
                        var cs = p.Points.Select(C).ToList();
                        if (!cs[0].Equals2D(cs[cs.Count - 1])) cs.Add(cs[0].Copy());
                        return Factory.CreatePolygon(cs.ToArray());
                    }).ToArray();
                    return rings.Length == 1 ? (Nts.Geometry)rings[0] : Factory.CreateMultiPolygon(rings).Buffer(0);
                case Multipoint m: return Factory.CreateMultiPointFromCoords(m.Points.Select(C).ToArray());
            }
            throw new NotSupportedException(g?.GetType().Name);
        }

        static Geometry FromNts(Nts.Geometry g, SpatialReference sr)
        {
            IEnumerable<MapPoint> P(Nts.Coordinate[] cs) => cs.Select(c => new MapPoint(c.X, c.Y, sr)).ToList();
            switch (g)
            {
                case Nts.Point p: return new MapPoint(p.X, p.Y, sr);
                case Nts.LineString l: return new Polyline(new[] { P(l.Coordinates) }, sr);
                case Nts.MultiLineString ml: return new Polyline(ml.Geometries.Select(x => P(x.Coordinates)), sr);
                case Nts.Polygon pg: return new Polygon(new[] { P(pg.ExteriorRing.Coordinates) }.Concat(pg.InteriorRings.Select(r => P(r.Coordinates))), sr);
                case Nts.MultiPolygon mp: return new Polygon(mp.Geometries.Cast<Nts.Polygon>().SelectMany(x => new[] { P(x.ExteriorRing.Coordinates) }.Concat(x.InteriorRings.Select(r => P(r.Coordinates)))), sr);
                case Nts.MultiPoint mpt: return new Multipoint(P(mpt.Coordinates), sr);
            }
            return null;
        }

        public static bool Intersects(Geometry geometry1, Geometry geometry2) => ToNts(geometry1).Intersects(ToNts(geometry2));

        public static double Distance(Geometry geometry1, Geometry geometry2) => ToNts(geometry1).Distance(ToNts(geometry2));

        /// <summary>Cuts a polyline or polygon with a polyline; the pieces left and right of the cutter.</summary>
        public static Geometry[] Cut(Geometry geometry, Polyline cutter)
        {
            var g = ToNts(geometry);
            var c = ToNts(cutter);
            Nts.Geometry pieces;
            if (g is Nts.IPolygonal)
            {
                var polygonizer = new NetTopologySuite.Operation.Polygonize.Polygonizer();
                polygonizer.Add(g.Boundary.Union(c));
                pieces = Factory.BuildGeometry(polygonizer.GetPolygons().Where(p => g.Contains(p.InteriorPoint)).ToList());
            }
            else pieces = g.Difference(c.Buffer(1e-9));
            var result = new List<Geometry>();
            // Each polygon or line piece comes back as its own geometry in NetTopologySuite's
            // order. ArcGIS Runtime instead returns the result grouped as left of the cutter,
            // right of the cutter and uncategorized.
            if (pieces.NumGeometries < 2) return result.ToArray();
            for (int i = 0; i < pieces.NumGeometries; i++) result.Add(FromNts(pieces.GetGeometryN(i), geometry.SpatialReference));
            return result.ToArray();
        }

        // ---- geodetic measures on the WGS84 ellipsoid (GeographicLib) ----
        static MapPoint Geo(MapPoint p) => p.SpatialReference?.Wkid == 4326 || p.SpatialReference == null ? p : (MapPoint)Project(p, SpatialReferences.Wgs84);

        static double Inverse(MapPoint a, MapPoint b, out double azimuth1)
        {
            a = Geo(a); b = Geo(b);
            GeographicLib.Geodesic.WGS84.Inverse(a.Y, a.X, b.Y, b.X, out double s12, out azimuth1, out double azimuth2);
            return s12;
        }

        public static double LengthGeodetic(Geometry geometry, LinearUnit lengthUnit = null, GeodeticCurveType curveType = GeodeticCurveType.Geodesic)
        {
            // curveType is ignored and every edge is measured as a geodesic, whereas ArcGIS
            // Runtime measures along the requested curve type.
            double m = 0;
            if (geometry is Multipart mp)
                foreach (var part in mp.Parts)
                {
                    var pts = part.Points.ToList();
                    if (geometry is Polygon && pts.Count > 2) pts.Add(pts[0]);
                    for (int i = 1; i < pts.Count; i++) m += Inverse(pts[i - 1], pts[i], out _);
                }
            return m / (lengthUnit ?? LinearUnits.Meters).MetersPerUnit;
        }

        public static double AreaGeodetic(Geometry geometry, AreaUnit areaUnit = null, GeodeticCurveType curveType = GeodeticCurveType.Geodesic)
        {
            // curveType is ignored here as well, and each edge's area term is taken along the
            // geodesic whatever curve type is asked for, unlike ArcGIS Runtime.
            double total = 0;
            if (geometry is Envelope e) geometry = new Polygon(e.AllPoints, e.SpatialReference);
            if (geometry is Polygon pg)
                foreach (var part in pg.Parts)
                {
                    // the signed area between each edge (a geodesic) and the equator, summed over the ring (for rings that
                    // do not go round a pole; PolygonArea.Compute's tuple result does not bind under Mono)
                    var pts = part.Points.Select(Geo).ToList();
                    for (int i = 0; i < pts.Count; i++)
                    {
                        var p1 = pts[i]; var p2 = pts[(i + 1) % pts.Count];
                        GeographicLib.Geodesic.WGS84.GenInverse(p1.Y, p1.X, p2.Y, p2.X, GeographicLib.GeodesicFlags.Area,
                            out _, out _, out _, out _, out _, out _, out double s12Area);
                        total += s12Area;
                    }
                }
            return Math.Abs(total) / (areaUnit ?? AreaUnits.SquareMeters).SquareMetersPerUnit;
        }

        public static GeodeticDistanceResult DistanceGeodetic(MapPoint point1, MapPoint point2, LinearUnit distanceUnit, AngularUnit azimuthUnit, GeodeticCurveType curveType)
        {
            // azimuthUnit and curveType are ignored: the distance runs along the geodesic and
            // Azimuth1 is GeographicLib's value in degrees. ArcGIS Runtime's result also carries
            // Azimuth2 and the units, which this result lacks.
            double m = Inverse(point1, point2, out double az);
            return new GeodeticDistanceResult(m / (distanceUnit ?? LinearUnits.Meters).MetersPerUnit, az);
        }
    }

    public class AngularUnit
    {
        internal AngularUnit(string name) { Name = name; }
        public string Name { get; }
    }
    public static class AngularUnits
    {
        public static AngularUnit Degrees { get; } = new AngularUnit("Degrees");
    }
}
