// Stand-in for Microsoft SQL Server: the geography type. A value is kept in SQL Server's own serialized form (what
// SqlClient reads back into Microsoft.SqlServer.Types.SqlGeography); the geometry work is handed on to
// NetTopologySuite (longitude as X, latitude as Y) and the measures in metres on the WGS84 ellipsoid to GeographicLib.
using System.Globalization;
using Geodesic = GeographicLib.Geodesic;
using PolygonArea = GeographicLib.PolygonArea;
using GeographicLib.Projections;
using Microsoft.Data.Sqlite;
using NetTopologySuite.Geometries;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.IO;
using NetTopologySuite.Operation.Valid;

namespace SqlServerStandIn;

/// <summary>
/// Turns calls to geography constructors and geography methods into work on NetTopologySuite
/// geometries, reached through the SQLite functions geo_static and geo_call. Geometries pass
/// between calls as SQL Server's serialized bytes. Each instance call decodes its receiver with
/// TryRead, computes the answer, and encodes any geometry result with Write. Metre measures use
/// GeographicLib on the ellipsoid. Buffers, and distances that do not run between two points, are
/// worked out in an azimuthal equidistant projection about the instance's envelope centre.
/// </summary>
public static class Geo
{
    /// <summary>The CLR type SQL Server names for a geography column (TDS UDT metadata).</summary>
    public const string AssemblyQualifiedName = "Microsoft.SqlServer.Types.SqlGeography, Microsoft.SqlServer.Types, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91";

    static readonly GeometryFactory Factory = new(new PrecisionModel(), 4326);

    /// <summary>Instance methods (x.Name(...)) and properties (x.Name) of geography that the translator hands here.</summary>
    public static readonly HashSet<string> Methods = new(StringComparer.OrdinalIgnoreCase)
    { "STAsText", "ToString", "STGeometryType", "STIntersects", "STContains", "STWithin", "STArea", "STLength", "STDistance",
      "BufferWithTolerance", "STBuffer", "ReorientObject", "MakeValid", "IsValidDetailed", "STIsValid", "STNumPoints", "STPointN" };
    public static readonly HashSet<string> Properties = new(StringComparer.OrdinalIgnoreCase) { "Lat", "Long", "STSrid" };

    public static void Register(SqliteConnection c, Session s)
    {
        c.CreateFunction("geo_static", (object[] a) => Static(Conv.ToText(a[0]), a.Skip(1).ToArray()), isDeterministic: true);
        c.CreateFunction("geo_call", (object[] a) => Call(Conv.ToText(a[0]), a[1], a.Skip(2).ToArray(), s), isDeterministic: false);
    }

    static Exception Error(string msg) => new InvalidOperationException("A .NET Framework error occurred during execution of user-defined routine or aggregate \"geography\": System.FormatException: " + msg);

    // ---------- geography::Point / STGeomFromText ... ----------
    static object Static(string name, object[] a)
    {
        if (a.Any(x => x == null || x is DBNull)) return null;
        switch (name.ToLowerInvariant())
        {
            case "point":
                {
                    var g = Factory.CreatePoint(new Coordinate(Conv.ToDouble(a[1]), Conv.ToDouble(a[0])));
                    g.SRID = (int)Conv.ToLong(a[2]);
                    return Write(Check(g));
                }
            case "stgeomfromtext": return Write(FromText(a[0], a[1], null));
            case "stpointfromtext": return Write(FromText(a[0], a[1], "Point"));
            case "stlinefromtext": return Write(FromText(a[0], a[1], "LineString"));
            case "stpolyfromtext": return Write(FromText(a[0], a[1], "Polygon"));
            case "stmpointfromtext": return Write(FromText(a[0], a[1], "MultiPoint"));
            case "stmlinefromtext": return Write(FromText(a[0], a[1], "MultiLineString"));
            case "stmpolyfromtext": return Write(FromText(a[0], a[1], "MultiPolygon"));
            case "stgeomcollfromtext": return Write(FromText(a[0], a[1], "GeometryCollection"));
            case "parse": return Write(FromText(a[0], 4326L, null));
        }
        throw new InvalidOperationException($"Could not find method '{name}' for type 'Microsoft.SqlServer.Types.SqlGeography' in assembly 'Microsoft.SqlServer.Types'");
    }

    static Geometry FromText(object wkt, object srid, string expect)
    {
        Geometry g;
        try { g = new WKTReader(Factory.GeometryServices).Read(Conv.ToText(wkt)); }
        catch (Exception ex) when (ex is ParseException or ArgumentException or FormatException)
        { throw Error("24114: The label " + Conv.ToText(wkt).Split('(')[0].Trim() + " in the input well-known text (WKT) is not valid. " + ex.Message); }
        if (expect != null && g.GeometryType != expect)
            throw Error($"24142: Expected \"{expect.ToUpperInvariant()}\" at position 1. The input has \"{g.GeometryType.ToUpperInvariant()}\".");
        g.SRID = (int)Conv.ToLong(srid);
        return Check(g);
    }

    static Geometry Check(Geometry g)
    {
        foreach (var c in g.Coordinates)
            if (c.Y < -90 || c.Y > 90) throw Error("24201: Latitude values must be between -90 and 90 degrees.");
        return g;
    }

    // ---------- instance methods ----------
    static object Call(string name, object recv, object[] a, Session s)
    {
        if (recv == null || recv is DBNull) return null;
        if (recv is not byte[] bytes || !TryRead(bytes, out var g))
            return name.Equals("ToString", StringComparison.OrdinalIgnoreCase) ? Conv.ToText(recv) : throw Error("24000: The value is no geography instance.");
        // Other ignores the SRIDs, so STIntersects, STContains, STWithin and STDistance compare
        // instances of different SRIDs in this stub. SqlGeography returns null for these methods
        // when the SRIDs do not match.
        Geometry Other(int k) => a.Length > k && a[k] is byte[] b && TryRead(b, out var o) ? o : null;
        switch (name.ToLowerInvariant())
        {
            case "stastext": case "tostring": return new WKTWriter().Write(g);
            case "stgeometrytype": return g.GeometryType;
            case "stsrid": return (long)g.SRID;
            case "lat": return g is Point p1 && !p1.IsEmpty ? p1.Y : null;
            case "long": return g is Point p2 && !p2.IsEmpty ? p2.X : null;
            case "stnumpoints": return (long)g.NumPoints;
            case "stpointn":
                {
                    int n = (int)Conv.ToLong(a[0]);
                    if (n < 1 || n > g.NumPoints) return null;
                    var pt = Factory.CreatePoint(g.Coordinates[n - 1].Copy()); pt.SRID = g.SRID;
                    return Write(pt);
                }
            case "stisvalid": return g.IsValid ? 1L : 0L;
            case "isvaliddetailed":
                {
                    var err = new IsValidOp(g).ValidationError;
                    if (err == null) return s.Language == "Deutsch" ? "24400: Gültig" : "24400: Valid";
                    return "24404: Not valid because " + err.Message + ".";
                }
            case "stintersects": { var o = Other(0); return o == null ? null : g.Intersects(o) ? 1L : 0L; }
            case "stcontains": { var o = Other(0); return o == null ? null : g.Contains(o) ? 1L : 0L; }
            case "stwithin": { var o = Other(0); return o == null ? null : g.Within(o) ? 1L : 0L; }
            case "starea": return Area(g);
            case "stlength": return Length(g);
            case "stdistance": { var o = Other(0); return o == null ? null : Distance(g, o); }
            case "reorientobject": { var r = g.Reverse(); r.SRID = g.SRID; return Write(r); }
            case "makevalid":
                {
                    if (g.IsValid) return bytes;
                    var r = CounterClockwise(GeometryFixer.Fix(g)); r.SRID = g.SRID;
                    return Write(r);
                }
            case "stbuffer": case "bufferwithtolerance":
                {
                    int n = name.Equals("STBuffer", StringComparison.OrdinalIgnoreCase) ? 1 : 3;
                    if (a.Length < n || a.Take(n).Any(x => x == null)) return null;
                    double d = Conv.ToDouble(a[0]);
                    double tol = a.Length > 1 ? Conv.ToDouble(a[1]) : 0;
                    if (a.Length > 2 && Conv.ToBool(a[2])) tol *= Extent(g); // a relative tolerance: of the instance's extent
                    return Write(Buffer(g, d, tol));
                }
        }
        // Every method name not handled above ends here, including methods that SqlGeography has,
        // such as STUnion.
        throw new InvalidOperationException($"Could not find method '{name}' for type 'Microsoft.SqlServer.Types.SqlGeography' in assembly 'Microsoft.SqlServer.Types'");
    }

    // ---------- measures on the ellipsoid ----------
    /// <summary>Area in square metres; a ring runs counter-clockwise round what it encloses (the left-hand rule),
    /// so a clockwise outer ring encloses the rest of the earth.</summary>
    static double Area(Geometry g)
    {
        double sum = 0;
        for (int i = 0; i < g.NumGeometries; i++)
        {
            if (g.GetGeometryN(i) is not Polygon p || p.IsEmpty) continue;
            sum += RingArea(p.ExteriorRing, false);
            foreach (var h in p.InteriorRings) sum -= Math.Abs(RingArea(h, true));
        }
        return sum;
    }

    static double RingArea(LineString ring, bool signed)
    {
        var pa = new PolygonArea(Geodesic.WGS84, false);
        var cs = ring.Coordinates;
        for (int i = 0; i < cs.Length - 1; i++) pa.AddPoint(cs[i].Y, cs[i].X);
        return pa.Compute(false, signed).area;
    }

    static double Length(Geometry g)
    {
        double sum = 0;
        void Line(Coordinate[] cs) { for (int i = 1; i < cs.Length; i++) { Geodesic.WGS84.Inverse(cs[i - 1].Y, cs[i - 1].X, cs[i].Y, cs[i].X, out double s12); sum += s12; } }
        for (int i = 0; i < g.NumGeometries; i++)
        {
            var part = g.GetGeometryN(i);
            if (part is LineString l) Line(l.Coordinates);
            else if (part is Polygon p) { Line(p.ExteriorRing.Coordinates); foreach (var h in p.InteriorRings) Line(h.Coordinates); }
        }
        return sum;
    }

    static double Distance(Geometry a, Geometry b)
    {
        if (a is Point p && b is Point q && !p.IsEmpty && !q.IsEmpty)
        {
            Geodesic.WGS84.Inverse(p.Y, p.X, q.Y, q.X, out double s12);
            return s12;
        }
        // For anything other than two non-empty points, this stub measures a straight planar
        // distance in a projection centred on the first instance. The result only approximates the
        // ellipsoidal distance that SqlGeography gives, and the error grows with distance from
        // that centre.
        var c = a.EnvelopeInternal.Centre;
        return Project(a, c, true).Distance(Project(b, c, true));
    }

    static double Extent(Geometry g)
    {
        var e = g.EnvelopeInternal;
        Geodesic.WGS84.Inverse(e.MinY, e.MinX, e.MaxY, e.MaxX, out double s12);
        return s12;
    }

    /// <summary>The buffer in metres, worked out in an azimuthal equidistant projection about the instance's centre;
    /// the arcs have as many segments as keep them within the tolerance.</summary>
    static Geometry Buffer(Geometry g, double d, double tol)
    {
        var c = g.EnvelopeInternal.Centre;
        int q = tol > 0 && d != 0 ? (int)Math.Clamp(Math.Ceiling(Math.PI / (4 * Math.Acos(Math.Max(-1, 1 - tol / Math.Abs(d))))), 1, 64) : 8;
        var r = CounterClockwise(Project(Project(g, c, true).Buffer(d, q), c, false));
        r.SRID = g.SRID;
        return r;
    }

    static readonly AzimuthalEquidistant Azeq = new(Geodesic.WGS84);

    static Geometry Project(Geometry g, Coordinate centre, bool forward)
    {
        var r = g.Copy();
        r.Apply(new Transform((x, y) =>
        {
            if (forward) { var (px, py) = Azeq.Forward(centre.Y, centre.X, y, x); return (px, py); }
            var (lat, lon) = Azeq.Reverse(centre.Y, centre.X, x, y); return (lon, lat);
        }));
        r.GeometryChanged();
        return r;
    }

    sealed class Transform : ICoordinateSequenceFilter
    {
        readonly Func<double, double, (double, double)> _f;
        public Transform(Func<double, double, (double, double)> f) { _f = f; }
        public void Filter(CoordinateSequence seq, int i) { var (x, y) = _f(seq.GetX(i), seq.GetY(i)); seq.SetX(i, x); seq.SetY(i, y); }
        public bool Done => false;
        public bool GeometryChanged => true;
    }

    /// <summary>Outer rings counter-clockwise and holes clockwise, as geography reads polygons.</summary>
    static Geometry CounterClockwise(Geometry g)
    {
        Polygon Fix(Polygon p)
        {
            LinearRing Orient(LinearRing r, bool ccw) => NetTopologySuite.Algorithm.Orientation.IsCCW(r.CoordinateSequence) == ccw ? r : (LinearRing)r.Reverse();
            return Factory.CreatePolygon(Orient((LinearRing)p.ExteriorRing, true), p.InteriorRings.Select(h => Orient((LinearRing)h, false)).ToArray());
        }
        return g switch
        {
            Polygon p => Fix(p),
            MultiPolygon mp => Factory.CreateMultiPolygon(mp.Geometries.Cast<Polygon>().Select(Fix).ToArray()),
            GeometryCollection gc when gc.Geometries.Any(x => x is Polygon) => Factory.CreateGeometryCollection(gc.Geometries.Select(CounterClockwise).ToArray()),
            _ => g,
        };
    }

    // ---------- SQL Server's serialization of geography (version 1): latitude before longitude ----------
    public static byte[] Write(Geometry g)
    {
        var ms = new MemoryStream();
        var w = new BinaryWriter(ms);
        w.Write(g.SRID == 0 ? 4326 : g.SRID);
        w.Write((byte)1);
        byte props = (byte)(g.IsValid ? 0x04 : 0);
        if (g is Point p && !p.IsEmpty) { w.Write((byte)(props | 0x08)); w.Write(p.Y); w.Write(p.X); return ms.ToArray(); }
        if (g is LineString l && l.NumPoints == 2) { w.Write((byte)(props | 0x10)); foreach (var c in l.Coordinates) { w.Write(c.Y); w.Write(c.X); } return ms.ToArray(); }
        w.Write(props);
        var points = new List<Coordinate>();
        var figures = new List<(byte attr, int offset)>();
        var shapes = new List<(int parent, int figure, byte type)>();
        void Add(Geometry x, int parent)
        {
            int me = shapes.Count;
            byte type = x switch { Point => 1, LinearRing or LineString => 2, Polygon => 3, MultiPoint => 4, MultiLineString => 5, MultiPolygon => 6, _ => 7 };
            shapes.Add((parent, x.IsEmpty ? -1 : figures.Count, type));
            switch (x)
            {
                case Point pt when !pt.IsEmpty: figures.Add((1, points.Count)); points.Add(pt.Coordinate); break;
                case LineString ls when !ls.IsEmpty: figures.Add((1, points.Count)); points.AddRange(ls.Coordinates); break;
                case Polygon pg when !pg.IsEmpty:
                    figures.Add((2, points.Count)); points.AddRange(pg.ExteriorRing.Coordinates);
                    foreach (var h in pg.InteriorRings) { figures.Add((0, points.Count)); points.AddRange(h.Coordinates); }
                    break;
                case GeometryCollection gc: foreach (var child in gc.Geometries) Add(child, me); break;
            }
        }
        Add(g, -1);
        w.Write(points.Count);
        foreach (var c in points) { w.Write(c.Y); w.Write(c.X); }
        w.Write(figures.Count);
        foreach (var (attr, offset) in figures) { w.Write(attr); w.Write(offset); }
        w.Write(shapes.Count);
        foreach (var (parent, figure, type) in shapes) { w.Write(parent); w.Write(figure); w.Write(type); }
        return ms.ToArray();
    }

    /// <summary>Reads a serialized geography; false when the bytes are none (a plain varbinary value).</summary>
    public static bool TryRead(byte[] b, out Geometry g)
    {
        g = null;
        try
        {
            if (b == null || b.Length < 6) return false;
            var r = new BinaryReader(new MemoryStream(b));
            int srid = r.ReadInt32();
            byte ver = r.ReadByte(), props = r.ReadByte();
            if (srid < 4120 || srid > 104001 || ver is not (1 or 2) || (props & 0xC0) != 0) return false;
            bool z = (props & 1) != 0, m = (props & 2) != 0;
            Coordinate[] Pts(int n)
            {
                var cs = new Coordinate[n];
                for (int i = 0; i < n; i++) { double lat = r.ReadDouble(), lon = r.ReadDouble(); cs[i] = new Coordinate(lon, lat); }
                // Z and M values are read past and dropped in this stub, whereas SqlGeography
                // keeps them on the instance.
                if (z) for (int i = 0; i < n; i++) r.ReadDouble();
                if (m) for (int i = 0; i < n; i++) r.ReadDouble();
                return cs;
            }
            if ((props & 0x08) != 0) g = Factory.CreatePoint(Pts(1)[0]);
            else if ((props & 0x10) != 0) g = Factory.CreateLineString(Pts(2));
            else
            {
                var pts = Pts(r.ReadInt32());
                var figs = new (byte attr, int offset)[r.ReadInt32()];
                for (int i = 0; i < figs.Length; i++) figs[i] = (r.ReadByte(), r.ReadInt32());
                var shapes = new (int parent, int figure, byte type)[r.ReadInt32()];
                for (int i = 0; i < shapes.Length; i++) shapes[i] = (r.ReadInt32(), r.ReadInt32(), r.ReadByte());
                // Segment data of version 2 is skipped. Shape types above 7, which SqlGeography
                // reads as arcs, curve polygons or the full globe, make Build throw, so TryRead
                // gives false for them in this stub.
                if (ver == 2) { int segs = r.ReadInt32(); r.ReadBytes(segs); }
                Coordinate[] Fig(int f) => pts[figs[f].offset..(f + 1 < figs.Length ? figs[f + 1].offset : pts.Length)];
                Geometry Build(int s)
                {
                    var (_, fig, type) = shapes[s];
                    int figEnd = figs.Length;
                    for (int k = s + 1; k < shapes.Length; k++) if (shapes[k].figure >= 0) { figEnd = shapes[k].figure; break; }
                    Geometry[] Kids() => Enumerable.Range(0, shapes.Length).Where(k => shapes[k].parent == s).Select(Build).ToArray();
                    return type switch
                    {
                        1 => fig < 0 ? Factory.CreatePoint() : Factory.CreatePoint(Fig(fig)[0]),
                        2 => fig < 0 ? Factory.CreateLineString() : Factory.CreateLineString(Fig(fig)),
                        3 => fig < 0 ? Factory.CreatePolygon() : Factory.CreatePolygon(Factory.CreateLinearRing(Fig(fig)),
                                 Enumerable.Range(fig + 1, figEnd - fig - 1).Select(f => Factory.CreateLinearRing(Fig(f))).ToArray()),
                        4 => Factory.CreateMultiPoint(Kids().Cast<Point>().ToArray()),
                        5 => Factory.CreateMultiLineString(Kids().Cast<LineString>().ToArray()),
                        6 => Factory.CreateMultiPolygon(Kids().Cast<Polygon>().ToArray()),
                        7 => Factory.CreateGeometryCollection(Kids()),
                        _ => throw new NotSupportedException("geography shape type " + type),
                    };
                }
                g = shapes.Length == 0 ? Factory.CreateGeometryCollection() : Build(0);
            }
            if (r.BaseStream.Position != b.Length) { g = null; return false; }
            g.SRID = srid;
            return true;
        }
        catch (Exception) { g = null; return false; }
    }
}
