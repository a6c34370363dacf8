// Stand-in for Syncfusion's SfSkinManager (namespace Syncfusion.SfSkinManager): the attached Theme an element
// carries ({skin:SkinManagerExtension ThemeName=...}) and the SkinManager resource object. Themes are held by
// name; the Syncfusion theme dictionaries themselves are not part of the stand-in.
using System;
using System.Windows;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.SfSkinManager")]

namespace Syncfusion.SfSkinManager
{
    /// <summary>A theme, named as the skin manager knows it (e.g. Windows11Dark).</summary>
    [System.ComponentModel.TypeConverter(typeof(ThemeConverter))]
    public class Theme
    {
        public Theme() { }
        public Theme(string themeName) { ThemeName = themeName; }
        public string ThemeName { get; set; }
        public override string ToString() { return ThemeName ?? ""; }
    }

    /// <summary>Reads a theme from text: its name, or text holding "ThemeName=name".</summary>
    public class ThemeConverter : System.ComponentModel.TypeConverter
    {
        public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, Type sourceType) { return sourceType == typeof(string); }

        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            string text = ((string)value).Trim();
            int i = text.IndexOf("ThemeName=", StringComparison.OrdinalIgnoreCase);
            if (i >= 0) text = text.Substring(i + 10).TrimEnd('}', ' ').Split(',')[0].Trim();
            return new Theme(text);
        }
    }

    public static class SfSkinManager
    {
        public static readonly DependencyProperty ThemeProperty = DependencyProperty.RegisterAttached("Theme", typeof(Theme), typeof(SfSkinManager),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        public static Theme GetTheme(DependencyObject o) { return (Theme)o.GetValue(ThemeProperty); }
        public static void SetTheme(DependencyObject o, Theme value) { o.SetValue(ThemeProperty, value); }
    }

    /// <summary>{SkinManagerExtension ThemeName=...}: a Theme of that name.</summary>
    [MarkupExtensionReturnType(typeof(Theme))]
    public class SkinManagerExtension : MarkupExtension
    {
        public SkinManagerExtension() { }
        public SkinManagerExtension(string themeName) { ThemeName = themeName; }
        public string ThemeName { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider) { return new Theme(ThemeName); }
    }

    /// <summary>The skin manager as a resource: whether themes follow the system setting.</summary>
    public class SkinManager
    {
        public bool AutoUpdateTheme { get; set; }
    }
}
