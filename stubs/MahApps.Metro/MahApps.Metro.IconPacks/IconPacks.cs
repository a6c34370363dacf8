// Stand-in for MahApps.Metro.IconPacks: icon controls (PackIconMaterial, PackIconModern, PackIconOcticons,
// PackIconFeatherIcons, PackIconBoxIcons, PackIconMaterialDesign) holding the Kind the XAML sets, and the
// markup extensions {iconPacks:PackIconX Kind=...} (an icon control) and {iconPacks:MaterialDesign|Modern Kind=...}
// (an image source). The glyph art is not part of the stand-in: the icons draw as blank areas of their size.
// The Kind enumerations list only the kinds the parts use.
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/iconpacks", "MahApps.Metro.IconPacks")]
[assembly: XmlnsPrefix("http://metro.mahapps.com/winfx/xaml/iconpacks", "iconPacks")]

namespace MahApps.Metro.IconPacks
{
    /// <summary>Common part of the icon controls: a blank area of the icon's size (16 x 16 unless set).</summary>
    public abstract class PackIconControlBase : Control
    {
        protected PackIconControlBase()
        {
            SetCurrentValue(WidthProperty, 16d);
            SetCurrentValue(HeightProperty, 16d);
            SetCurrentValue(FocusableProperty, false);
            // The template is only a Border filled with Background, so neither Kind nor Foreground
            // ever shows in this stub; the library's icon draws the chosen glyph path in
            // Foreground.
            var t = new ControlTemplate(GetType());
            var b = new FrameworkElementFactory(typeof(Border));
            b.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            t.VisualTree = b;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }

    /// <summary>An icon control of one pack, with the pack's Kind enumeration.</summary>
    public abstract class PackIconBase<TKind> : PackIconControlBase where TKind : struct
    {
        public TKind Kind { get { return (TKind)GetValue(KindPropertyOf(GetType())); } set { SetValue(KindPropertyOf(GetType()), value); } }
        internal static DependencyProperty KindPropertyOf(Type owner) { return (DependencyProperty)owner.GetField("KindProperty").GetValue(null); }
        protected static DependencyProperty RegisterKind(Type owner) { return DependencyProperty.Register("Kind", typeof(TKind), owner, new PropertyMetadata(default(TKind))); }
    }

    /// <summary>Base of the {iconPacks:PackIconX Kind=...} markup extensions: an icon control with Kind/Width/Height.</summary>
    public abstract class PackIconExtensionBase<TIcon, TKind> : MarkupExtension where TIcon : PackIconBase<TKind>, new() where TKind : struct
    {
        protected PackIconExtensionBase() { }
        protected PackIconExtensionBase(TKind kind) { Kind = kind; }
        public TKind Kind { get; set; }
        [TypeConverter(typeof(LengthConverter))] public double Width { get; set; } = 16;
        [TypeConverter(typeof(LengthConverter))] public double Height { get; set; } = 16;
        public Brush Brush { get; set; }

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            var icon = new TIcon { Kind = Kind, Width = Width, Height = Height };
            if (Brush != null) icon.Foreground = Brush;
            return icon;
        }
    }

    /// <summary>Base of the {iconPacks:Pack Kind=...} image extensions: an empty image of the icon's size.</summary>
    public abstract class PackIconImageExtensionBase<TKind> : MarkupExtension where TKind : struct
    {
        protected PackIconImageExtensionBase() { }
        protected PackIconImageExtensionBase(TKind kind) { Kind = kind; }
        public TKind Kind { get; set; }
        public Brush Brush { get; set; }

        /// <summary>
        /// Kind and Brush are ignored in this stub: every extension gives the same frozen,
        /// transparent 24 x 24 image, while the library draws the chosen glyph filled with Brush.
        /// </summary>
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            var area = new GeometryDrawing(Brushes.Transparent, null, new RectangleGeometry(new Rect(0, 0, 24, 24)));
            var image = new DrawingImage(area);
            image.Freeze();
            return image;
        }
    }

    public enum PackIconMaterialKind { None, ArrowExpand, Camera, ChartBox, ContentCut, Crosshair, Draw, ImageAreaClose, MapMarker, Pin, PinTopOutline, Plus, Ruler, TrashCan, VectorCurve }
    public enum PackIconModernKind { None, CirclePoint, Close, Eraser }
    public enum PackIconOcticonsKind { None, Check, PlusSmall, Versions }
    public enum PackIconFeatherIconsKind { None, Settings }
    public enum PackIconBoxIconsKind { None, RegularXCircle }
    public enum PackIconMaterialDesignKind { None, TouchApp }

    public class PackIconMaterial : PackIconBase<PackIconMaterialKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconMaterial)); }
    public class PackIconModern : PackIconBase<PackIconModernKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconModern)); }
    public class PackIconOcticons : PackIconBase<PackIconOcticonsKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconOcticons)); }
    public class PackIconFeatherIcons : PackIconBase<PackIconFeatherIconsKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconFeatherIcons)); }
    public class PackIconBoxIcons : PackIconBase<PackIconBoxIconsKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconBoxIcons)); }
    public class PackIconMaterialDesign : PackIconBase<PackIconMaterialDesignKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconMaterialDesign)); }

    [MarkupExtensionReturnType(typeof(PackIconMaterial))]
    public class PackIconMaterialExtension : PackIconExtensionBase<PackIconMaterial, PackIconMaterialKind> { public PackIconMaterialExtension() { } public PackIconMaterialExtension(PackIconMaterialKind kind) : base(kind) { } }
    [MarkupExtensionReturnType(typeof(PackIconModern))]
    public class PackIconModernExtension : PackIconExtensionBase<PackIconModern, PackIconModernKind> { public PackIconModernExtension() { } public PackIconModernExtension(PackIconModernKind kind) : base(kind) { } }
    [MarkupExtensionReturnType(typeof(PackIconOcticons))]
    public class PackIconOcticonsExtension : PackIconExtensionBase<PackIconOcticons, PackIconOcticonsKind> { public PackIconOcticonsExtension() { } public PackIconOcticonsExtension(PackIconOcticonsKind kind) : base(kind) { } }
    [MarkupExtensionReturnType(typeof(PackIconBoxIcons))]
    public class PackIconBoxIconsExtension : PackIconExtensionBase<PackIconBoxIcons, PackIconBoxIconsKind> { public PackIconBoxIconsExtension() { } public PackIconBoxIconsExtension(PackIconBoxIconsKind kind) : base(kind) { } }

    [MarkupExtensionReturnType(typeof(ImageSource))]
    public class MaterialDesignExtension : PackIconImageExtensionBase<PackIconMaterialDesignKind> { public MaterialDesignExtension() { } public MaterialDesignExtension(PackIconMaterialDesignKind kind) : base(kind) { } }
    [MarkupExtensionReturnType(typeof(ImageSource))]
    public class ModernExtension : PackIconImageExtensionBase<PackIconModernKind> { public ModernExtension() { } public ModernExtension(PackIconModernKind kind) : base(kind) { } }
}
