// Stand-in for DotSpatial.Data (FeatureSet, Shapefile, Shape, FeatureType), DotSpatial.Projections (ProjectionInfo,
// KnownCoordinateSystems) and DotSpatial.Topology (geometry access), with the members 006_GalriTix's and 011_ValtaRel's
// shapefile import pages call. Reading hands on to NetTopologySuite.IO.Esri.Shapefile (geometries, attributes, .prj);
// reprojection hands on to ProjNET; Shape.ToGeometry gives the NetTopologySuite geometry (WKT via ToString, Centroid, Coordinate).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using NetTopologySuite.Geometries;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;
using EsriShp = NetTopologySuite.IO.Esri.Shapefile;

namespace DotSpatial.Projections
{
    /// <summary>A coordinate system (held as a ProjNET coordinate system).</summary>
    public class ProjectionInfo
    {
        internal ProjectionInfo(CoordinateSystem cs) { CoordinateSystem = cs; }
        internal CoordinateSystem CoordinateSystem { get; }
        public string Name => CoordinateSystem.Name;
        public string ToEsriString() => CoordinateSystem.WKT;
        public static ProjectionInfo FromEsriString(string wkt) => new ProjectionInfo(new CoordinateSystemFactory().CreateFromWkt(wkt));
        public override string ToString() => CoordinateSystem.WKT;
    }

    /// <summary>
    /// Holds only WGS 1984 UTM zone 32N and geographic WGS 1984, whereas DotSpatial's
    /// KnownCoordinateSystems offers a large catalogue of projected and geographic systems.
    /// </summary>
    public static class KnownCoordinateSystems
    {
        public static ProjectedSystems Projected { get; } = new ProjectedSystems();
        public static GeographicSystems Geographic { get; } = new GeographicSystems();

        public class ProjectedSystems { public UtmWgs1984Systems UtmWgs1984 { get; } = new UtmWgs1984Systems(); }
        public class UtmWgs1984Systems { public ProjectionInfo WGS1984UTMZone32N { get; } = new ProjectionInfo(ProjectedCoordinateSystem.WGS84_UTM(32, true)); }
        public class GeographicSystems { public WorldSystems World { get; } = new WorldSystems(); }
        public class WorldSystems { public ProjectionInfo WGS1984 { get; } = new ProjectionInfo(GeographicCoordinateSystem.WGS84); }
    }
}

namespace DotSpatial.Data
{
    using DotSpatial.Projections;

    public enum FeatureType { Unspecified, Point, Line, Polygon, MultiPoint }

    /// <summary>One record of a feature set: its geometry and attribute row.</summary>
    public class Shape
    {
        readonly Geometry geometry;
        internal Shape(Geometry geometry, object[] attributes) { this.geometry = geometry; Attributes = attributes; }

        /// <summary>All coordinates as interleaved x,y values.</summary>
        public double[] Vertices => geometry == null ? new double[0] : geometry.Coordinates.SelectMany(c => new[] { c.X, c.Y }).ToArray();
        public object[] Attributes { get; }
        public Geometry ToGeometry() => geometry;
    }

    public class FeatureSet
    {
        protected readonly List<Geometry> geometries = new List<Geometry>();
        public DataTable DataTable { get; protected set; } = new DataTable();
        public DataTable Attributes => DataTable;
        public FeatureType FeatureType { get; protected set; }
        public string Filename { get; protected set; }
        public ProjectionInfo Projection { get; set; }
        public string ProjectionString => Projection?.ToEsriString() ?? "";

        public int NumRows() => geometries.Count;

        public Shape GetShape(int index, bool getAttributes)
            => new Shape(geometries[index], getAttributes && index < DataTable.Rows.Count ? DataTable.Rows[index].ItemArray : null);

        /// <summary>Opens a shapefile (.shp with its .dbf/.shx/.prj).</summary>
        public static FeatureSet Open(string filename) => Shapefile.OpenFile(filename);

        /// <summary>Transforms every geometry from the current projection to the given one.</summary>
        public void Reproject(ProjectionInfo targetProjection)
        {
            if (Projection == null) throw new InvalidOperationException("The feature set has no projection to reproject from.");
            var mt = new CoordinateTransformationFactory().CreateFromCoordinateSystems(Projection.CoordinateSystem, targetProjection.CoordinateSystem).MathTransform;
            for (int i = 0; i < geometries.Count; i++)
            {
                var g = geometries[i]?.Copy();
                if (g == null) continue;
                g.Apply(new TransformFilter(mt));
                geometries[i] = g;
            }
            Projection = targetProjection;
        }

        sealed class TransformFilter : ICoordinateSequenceFilter
        {
            readonly MathTransform mt;
            public TransformFilter(MathTransform mt) { this.mt = mt; }
            public bool Done => false;
            public bool GeometryChanged => true;
            public void Filter(CoordinateSequence seq, int i)
            {
                double x = seq.GetX(i), y = seq.GetY(i);
                mt.Transform(ref x, ref y);
                seq.SetX(i, x); seq.SetY(i, y);
            }
        }
    }

    public class Shapefile : FeatureSet
    {
        public static Shapefile OpenFile(string filename)
        {
            var sf = new Shapefile { Filename = filename };
            using (var reader = EsriShp.OpenRead(filename))
            {
                if (!string.IsNullOrWhiteSpace(reader.Projection))
                    sf.Projection = ProjectionInfo.FromEsriString(reader.Projection);
                sf.FeatureType = ToFeatureType(reader.ShapeType.ToString());
            }
            var features = EsriShp.ReadAllFeatures(filename);
            var names = features.SelectMany(f => f.Attributes?.GetNames() ?? new string[0]).Distinct().ToList();
            foreach (var n in names)
            {
                var sample = features.Select(f => f.Attributes?.Exists(n) == true ? f.Attributes[n] : null).FirstOrDefault(v => v != null && !(v is DBNull));
                sf.DataTable.Columns.Add(n, sample?.GetType() ?? typeof(string));
            }
            foreach (var f in features)
            {
                sf.geometries.Add(f.Geometry);
                sf.DataTable.Rows.Add(names.Select(n => f.Attributes?.Exists(n) == true ? f.Attributes[n] ?? DBNull.Value : DBNull.Value).ToArray());
            }
            return sf;
        }

        static FeatureType ToFeatureType(string shapeType)
        {
            if (shapeType.StartsWith("MultiPoint")) return FeatureType.MultiPoint;
            if (shapeType.StartsWith("Point")) return FeatureType.Point;
            if (shapeType.StartsWith("PolyLine") || shapeType.StartsWith("Polyline")) return FeatureType.Line;
            if (shapeType.StartsWith("Polygon")) return FeatureType.Polygon;
            return FeatureType.Unspecified;
        }
    }
}
