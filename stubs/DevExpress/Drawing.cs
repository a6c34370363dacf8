// Stand-in for DevExpress.Drawing / DevExpress.Drawing.Printing / DevExpress.Utils (fonts, margins, paper kinds, PointFloat)
// as the report designers of 005_EvtaTix call them. Values are held as given.
using System;
using System.Collections.Generic;

namespace DevExpress.Utils
{
    public struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public float X { get; set; }
        public float Y { get; set; }
    }
}

namespace DevExpress.Drawing
{
    [Flags]
    public enum DXFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }

    public enum DXGraphicsUnit { World, Display, Pixel, Point, Inch, Document, Millimeter }

    public class DXFontAdditionalProperty
    {
        public DXFontAdditionalProperty(string name, object value) { Name = name; Value = value; }
        public string Name { get; }
        public object Value { get; }
    }

    public class DXFont
    {
        public DXFont(string familyName, float size) : this(familyName, size, DXFontStyle.Regular) { }
        public DXFont(string familyName, float size, DXFontStyle style) : this(familyName, size, style, DXGraphicsUnit.Point) { }
        public DXFont(string familyName, float size, DXFontStyle style, DXGraphicsUnit unit) : this(familyName, size, style, unit, null) { }
        public DXFont(string familyName, float size, DXFontStyle style, DXGraphicsUnit unit, DXFontAdditionalProperty[] additionalProperties)
        {
            Name = familyName; Size = size; Style = style; Unit = unit;
            AdditionalProperties = additionalProperties ?? new DXFontAdditionalProperty[0];
        }

        public string Name { get; }
        public float Size { get; }
        public DXFontStyle Style { get; }
        public DXGraphicsUnit Unit { get; }
        public DXFontAdditionalProperty[] AdditionalProperties { get; }

        // 005 builds System.Drawing fonts from report fonts and assigns them back (New Font(cell.Font, FontStyle.Bold)).
        public static explicit operator System.Drawing.Font(DXFont f)
            => f == null ? null : new System.Drawing.Font(f.Name, f.Size, (System.Drawing.FontStyle)(int)f.Style, ToGdi(f.Unit));
        public static explicit operator DXFont(System.Drawing.Font f)
            => f == null ? null : new DXFont(f.FontFamily.Name, f.Size, (DXFontStyle)(int)f.Style, FromGdi(f.Unit));

        static System.Drawing.GraphicsUnit ToGdi(DXGraphicsUnit u)
        {
            switch (u)
            {
                case DXGraphicsUnit.World: return System.Drawing.GraphicsUnit.World;
                case DXGraphicsUnit.Display: return System.Drawing.GraphicsUnit.Display;
                case DXGraphicsUnit.Pixel: return System.Drawing.GraphicsUnit.Pixel;
                case DXGraphicsUnit.Inch: return System.Drawing.GraphicsUnit.Inch;
                case DXGraphicsUnit.Document: return System.Drawing.GraphicsUnit.Document;
                case DXGraphicsUnit.Millimeter: return System.Drawing.GraphicsUnit.Millimeter;
                default: return System.Drawing.GraphicsUnit.Point;
            }
        }
        static DXGraphicsUnit FromGdi(System.Drawing.GraphicsUnit u)
        {
            switch (u)
            {
                case System.Drawing.GraphicsUnit.World: return DXGraphicsUnit.World;
                case System.Drawing.GraphicsUnit.Display: return DXGraphicsUnit.Display;
                case System.Drawing.GraphicsUnit.Pixel: return DXGraphicsUnit.Pixel;
                case System.Drawing.GraphicsUnit.Inch: return DXGraphicsUnit.Inch;
                case System.Drawing.GraphicsUnit.Document: return DXGraphicsUnit.Document;
                case System.Drawing.GraphicsUnit.Millimeter: return DXGraphicsUnit.Millimeter;
                default: return DXGraphicsUnit.Point;
            }
        }
    }

    public class DXMargins
    {
        public DXMargins() { }
        public DXMargins(float left, float right, float top, float bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public float Left { get; set; }
        public float Right { get; set; }
        public float Top { get; set; }
        public float Bottom { get; set; }
    }
}

namespace DevExpress.Drawing.Printing
{
    /// <summary>
    /// Only five kinds exist here, numbered 0 to 4 in the order written. A number or a
    /// System.Drawing.Printing.PaperKind cast to this enum therefore lands on another kind than in
    /// System.Drawing, where Letter is 1 and A4 is 9.
    /// </summary>
    public enum DXPaperKind { Custom, Letter, A3, A4, A5 }
}
