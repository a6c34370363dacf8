// Stand-in for MahApps.Metro.IconPacks.FontAwesome: PackIconFontAwesome (Kind held, drawn blank), the
// {iconPacks:PackIconFontAwesome Kind=...} icon extension and the {iconPacks:FontAwesome Kind=...} image extension.
// The Kind enumeration lists only the kinds the parts use.
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/iconpacks", "MahApps.Metro.IconPacks")]

namespace MahApps.Metro.IconPacks
{
    public enum PackIconFontAwesomeKind { None, CalendarRegular, EllipsisSolid, ExchangeAltSolid, GlobeSolid, TimesSolid }

    public class PackIconFontAwesome : PackIconBase<PackIconFontAwesomeKind> { public static readonly DependencyProperty KindProperty = RegisterKind(typeof(PackIconFontAwesome)); }

    [MarkupExtensionReturnType(typeof(PackIconFontAwesome))]
    public class PackIconFontAwesomeExtension : PackIconExtensionBase<PackIconFontAwesome, PackIconFontAwesomeKind> { public PackIconFontAwesomeExtension() { } public PackIconFontAwesomeExtension(PackIconFontAwesomeKind kind) : base(kind) { } }

    [MarkupExtensionReturnType(typeof(ImageSource))]
    public class FontAwesomeExtension : PackIconImageExtensionBase<PackIconFontAwesomeKind> { public FontAwesomeExtension() { } public FontAwesomeExtension(PackIconFontAwesomeKind kind) : base(kind) { } }
}
