// Stand-in for the MapWinGIS ActiveX library (GeoProjection, Shapefile, Shape, Field, FieldType,
// ShpfileType) with the members 002_MakeShape calls. Shapes and attribute rows are kept in memory
// while editing; SaveAs writes real .shp/.shx/.dbf/.prj files through NetTopologySuite.IO.Esri.Shapefile.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using NetTopologySuite.IO.Esri.Shapefiles.Writers;

namespace MapWinGIS
{
    // The numbers are the shape type codes of the shapefile format; Shape.CreateFromString strings start with them.
    public enum ShpfileType { SHP_POINT = 1, SHP_POLYLINE = 3 }

    public enum FieldType { STRING_FIELD = 0, INTEGER_FIELD = 1, DOUBLE_FIELD = 2 }

    public class Field
    {
        public string Name { get; set; }
        public FieldType Type { get; set; }
        public int Width { get; set; }
        public int Precision { get; set; }
    }

    public class GeoProjection
    {
        internal string Wkt;

        public bool SetWgs84()
        {
            Wkt = "GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]]," +
                  "PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]]";
            return true;
        }
    }

    public class Shape
    {
        static readonly GeometryFactory Factory = new GeometryFactory();
        internal Geometry Geometry;

        // "type;coords" for a point, "type;partStart[;partStart…];coords" for a polyline; coords are
        // x|y|x|y…, decimals written with "." or ",". Empty pieces (a trailing "|") are skipped.
        public bool CreateFromString(string serialized)
        {
            Geometry = null;
            string[] parts = (serialized ?? "").Split(';');
            if (parts.Length < 2 || !int.TryParse(parts[0], out int type)) return false;
            var values = new List<double>();
            foreach (string s in parts[parts.Length - 1].Split('|').Where(s => s.Trim().Length > 0))
            {
                if (!double.TryParse(s.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double v)) return false;
                values.Add(v);
            }
            if (values.Count == 0 || values.Count % 2 != 0) return false;
            var coords = Enumerable.Range(0, values.Count / 2).Select(i => new Coordinate(values[2 * i], values[2 * i + 1])).ToArray();
            if (type == (int)ShpfileType.SHP_POINT && coords.Length == 1 && parts.Length == 2)
            {
                Geometry = Factory.CreatePoint(coords[0]);
                return true;
            }
            if (type != (int)ShpfileType.SHP_POLYLINE || parts.Length < 3) return false;
            var starts = new List<int>();
            for (int i = 1; i < parts.Length - 1; i++)
            {
                if (!int.TryParse(parts[i], out int start) || start < 0 || start >= coords.Length || (starts.Count > 0 && start <= starts.Last())) return false;
                starts.Add(start);
            }
            if (starts[0] != 0) return false;
            var lines = new List<LineString>();
            for (int p = 0; p < starts.Count; p++)
            {
                int end = p + 1 < starts.Count ? starts[p + 1] : coords.Length;
                if (end - starts[p] < 2) return false;
                lines.Add(Factory.CreateLineString(coords.Skip(starts[p]).Take(end - starts[p]).ToArray()));
            }
            Geometry = lines.Count == 1 ? (Geometry)lines[0] : Factory.CreateMultiLineString(lines.ToArray());
            return true;
        }
    }

    public class Shapefile
    {
        ShpfileType? _type;
        readonly List<Field> _fields = new List<Field>();
        readonly List<Geometry> _shapes = new List<Geometry>();
        readonly List<List<object>> _rows = new List<List<object>>();

        public GeoProjection GeoProjection { get; set; }

        // An empty file name keeps the shapefile in memory until SaveAs.
        public bool CreateNew(string shapefileName, ShpfileType shapefileType)
        {
            Close();
            _type = shapefileType;
            return true;
        }

        public bool EditInsertField(Field newField, int fieldIndex)
        {
            if (_type == null || newField == null || string.IsNullOrEmpty(newField.Name)) return false;
            int index = Math.Max(0, Math.Min(fieldIndex, _fields.Count));
            _fields.Insert(index, newField);
            foreach (var row in _rows) row.Insert(index, null);
            return true;
        }

        public bool StartEditingShapes(bool startEditTable) => _type != null;

        public bool StopEditingShapes(bool applyChanges, bool stopEditTable) => _type != null;

        public bool EditInsertShape(Shape shape, int shapeIndex)
        {
            if (_type == null || shape?.Geometry == null) return false;
            bool fits = _type == ShpfileType.SHP_POINT ? shape.Geometry is Point : shape.Geometry is ILineal;
            if (!fits) return false;
            int index = Math.Max(0, Math.Min(shapeIndex, _shapes.Count));
            _shapes.Insert(index, shape.Geometry);
            _rows.Insert(index, Enumerable.Repeat<object>(null, _fields.Count).ToList());
            return true;
        }

        public int FieldIndexByName(string fieldname) =>
            _fields.FindIndex(f => string.Equals(f.Name, fieldname, StringComparison.OrdinalIgnoreCase));

        public bool EditCellValue(int fieldIndex, int shapeIndex, object newVal)
        {
            if (fieldIndex < 0 || fieldIndex >= _fields.Count || shapeIndex < 0 || shapeIndex >= _rows.Count) return false;
            _rows[shapeIndex][fieldIndex] = newVal;
            return true;
        }

        public bool SaveAs(string shapefileName)
        {
            if (_type == null) return false;
            // dBASE field names hold at most 10 characters.
            var dbfFields = _fields.Select(f => ToDbfField(f, f.Name.Length > 10 ? f.Name.Substring(0, 10) : f.Name)).ToArray();
            var options = new ShapefileWriterOptions(_type == ShpfileType.SHP_POINT ? ShapeType.Point : ShapeType.PolyLine, dbfFields)
            {
                Projection = GeoProjection?.Wkt
            };
            using (var writer = NetTopologySuite.IO.Esri.Shapefile.OpenWrite(shapefileName, options))
            {
                for (int i = 0; i < _shapes.Count; i++)
                {
                    writer.Geometry = _shapes[i];
                    for (int f = 0; f < _fields.Count; f++) writer.Fields[f].Value = ToDbfValue(_fields[f].Type, _rows[i][f]);
                    writer.Write();
                }
            }
            return true;
        }

        public void Close()
        {
            _type = null;
            _fields.Clear();
            _shapes.Clear();
            _rows.Clear();
        }

        // MapWinGIS keeps its own index files; here the saved file is read back and its shapes are
        // put into an STR tree, so the call fails for a file that cannot be read. No file is written.
        public bool CreateSpatialIndex(string shapefileName)
        {
            if (!File.Exists(shapefileName)) return false;
            var tree = new STRtree<Geometry>();
            foreach (var geometry in NetTopologySuite.IO.Esri.Shapefile.ReadAllGeometries(shapefileName))
                tree.Insert(geometry.EnvelopeInternal, geometry);
            tree.Build();
            return true;
        }

        static DbfField ToDbfField(Field field, string name)
        {
            switch (field.Type)
            {
                case FieldType.INTEGER_FIELD: return new DbfNumericInt32Field(name, Width(field.Width, 10));
                case FieldType.DOUBLE_FIELD: return new DbfNumericDoubleField(name, Width(field.Width, 20), Math.Min(field.Precision, 15));
                default: return new DbfCharacterField(name, Width(field.Width, 254));
            }
        }

        // A width of 0 (not set) or one past what the dBASE type holds becomes that most.
        static int Width(int width, int max) => width <= 0 ? max : Math.Min(width, max);

        static object ToDbfValue(FieldType type, object value)
        {
            string text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (string.IsNullOrWhiteSpace(text)) return null;
            switch (type)
            {
                case FieldType.INTEGER_FIELD:
                    return int.TryParse(text.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int i) ? (object)i : null;
                case FieldType.DOUBLE_FIELD:
                    return double.TryParse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? (object)d : null;
                default:
                    return text;
            }
        }
    }
}
