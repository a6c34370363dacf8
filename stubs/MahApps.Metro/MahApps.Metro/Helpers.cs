// Stand-in for the MahApps.Metro 2.x attached-property helpers (ControlsHelper, HeaderedControlHelper,
// TextBoxHelper, TabControlHelper, ItemHelper): the values the parts set are held on the elements.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace MahApps.Metro.Controls
{
    public static class ControlsHelper
    {
        public static readonly DependencyProperty ContentCharacterCasingProperty = Dp.Att<CharacterCasing>(typeof(ControlsHelper), "ContentCharacterCasing", CharacterCasing.Normal, true);
        public static readonly DependencyProperty CornerRadiusProperty = Dp.Att<CornerRadius>(typeof(ControlsHelper), "CornerRadius");
        public static readonly DependencyProperty FocusBorderBrushProperty = Dp.Att<Brush>(typeof(ControlsHelper), "FocusBorderBrush");

        public static CharacterCasing GetContentCharacterCasing(DependencyObject o) { return (CharacterCasing)o.GetValue(ContentCharacterCasingProperty); }
        public static void SetContentCharacterCasing(DependencyObject o, CharacterCasing v) { o.SetValue(ContentCharacterCasingProperty, v); }
        public static CornerRadius GetCornerRadius(DependencyObject o) { return (CornerRadius)o.GetValue(CornerRadiusProperty); }
        public static void SetCornerRadius(DependencyObject o, CornerRadius v) { o.SetValue(CornerRadiusProperty, v); }
        public static Brush GetFocusBorderBrush(DependencyObject o) { return (Brush)o.GetValue(FocusBorderBrushProperty); }
        public static void SetFocusBorderBrush(DependencyObject o, Brush v) { o.SetValue(FocusBorderBrushProperty, v); }
    }

    public static class HeaderedControlHelper
    {
        public static readonly DependencyProperty HeaderFontSizeProperty = Dp.Att<double>(typeof(HeaderedControlHelper), "HeaderFontSize", SystemFonts.MessageFontSize);
        public static readonly DependencyProperty HeaderFontWeightProperty = Dp.Att<FontWeight>(typeof(HeaderedControlHelper), "HeaderFontWeight", FontWeights.Normal);
        public static readonly DependencyProperty HeaderBackgroundProperty = Dp.Att<Brush>(typeof(HeaderedControlHelper), "HeaderBackground");
        public static readonly DependencyProperty HeaderForegroundProperty = Dp.Att<Brush>(typeof(HeaderedControlHelper), "HeaderForeground");

        public static double GetHeaderFontSize(DependencyObject o) { return (double)o.GetValue(HeaderFontSizeProperty); }
        public static void SetHeaderFontSize(DependencyObject o, double v) { o.SetValue(HeaderFontSizeProperty, v); }
        public static FontWeight GetHeaderFontWeight(DependencyObject o) { return (FontWeight)o.GetValue(HeaderFontWeightProperty); }
        public static void SetHeaderFontWeight(DependencyObject o, FontWeight v) { o.SetValue(HeaderFontWeightProperty, v); }
        public static Brush GetHeaderBackground(DependencyObject o) { return (Brush)o.GetValue(HeaderBackgroundProperty); }
        public static void SetHeaderBackground(DependencyObject o, Brush v) { o.SetValue(HeaderBackgroundProperty, v); }
        public static Brush GetHeaderForeground(DependencyObject o) { return (Brush)o.GetValue(HeaderForegroundProperty); }
        public static void SetHeaderForeground(DependencyObject o, Brush v) { o.SetValue(HeaderForegroundProperty, v); }
    }

    public static class TextBoxHelper
    {
        public static readonly DependencyProperty WatermarkProperty = Dp.Att<string>(typeof(TextBoxHelper), "Watermark");
        public static readonly DependencyProperty ClearTextButtonProperty = Dp.Att<bool>(typeof(TextBoxHelper), "ClearTextButton");

        public static string GetWatermark(DependencyObject o) { return (string)o.GetValue(WatermarkProperty); }
        public static void SetWatermark(DependencyObject o, string v) { o.SetValue(WatermarkProperty, v); }
        public static bool GetClearTextButton(DependencyObject o) { return (bool)o.GetValue(ClearTextButtonProperty); }
        public static void SetClearTextButton(DependencyObject o, bool v) { o.SetValue(ClearTextButtonProperty, v); }
    }

    /// <summary>Which part of a tab control is drawn underlined.</summary>
    public enum UnderlinedType { None, TabItems, SelectedTabItem, TabPanel }

    public static class TabControlHelper
    {
        public static readonly DependencyProperty UnderlinedProperty = Dp.Att<UnderlinedType>(typeof(TabControlHelper), "Underlined");
        public static UnderlinedType GetUnderlined(DependencyObject o) { return (UnderlinedType)o.GetValue(UnderlinedProperty); }
        public static void SetUnderlined(DependencyObject o, UnderlinedType v) { o.SetValue(UnderlinedProperty, v); }
    }

    public static class ItemHelper
    {
        public static readonly DependencyProperty ActiveSelectionBackgroundBrushProperty = Dp.Att<Brush>(typeof(ItemHelper), "ActiveSelectionBackgroundBrush");
        public static Brush GetActiveSelectionBackgroundBrush(DependencyObject o) { return (Brush)o.GetValue(ActiveSelectionBackgroundBrushProperty); }
        public static void SetActiveSelectionBackgroundBrush(DependencyObject o, Brush v) { o.SetValue(ActiveSelectionBackgroundBrushProperty, v); }
    }
}
