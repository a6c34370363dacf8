// Stand-in for MaterialDesignThemes.Wpf: PackIcon (Kind held, drawn as a blank area of its size; only the
// kinds the parts use), Card (a bordered content area) and PopupBox (a button opening PopupContent on click).
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://materialdesigninxaml.net/winfx/xaml/themes", "MaterialDesignThemes.Wpf")]
[assembly: XmlnsPrefix("http://materialdesigninxaml.net/winfx/xaml/themes", "materialDesign")]

namespace MaterialDesignThemes.Wpf
{
    /// <summary>
    /// Holds only five kinds, where MaterialDesign's PackIconKind lists thousands.
    /// </summary>
    public enum PackIconKind { None, ArrowLeft, Face, FileDocument, Information }

    public class PackIcon : Control
    {
        public static readonly DependencyProperty KindProperty = DependencyProperty.Register(nameof(Kind), typeof(PackIconKind), typeof(PackIcon), new PropertyMetadata(PackIconKind.None));
        public PackIconKind Kind { get { return (PackIconKind)GetValue(KindProperty); } set { SetValue(KindProperty, value); } }

        public PackIcon()
        {
            SetCurrentValue(WidthProperty, 16d);
            SetCurrentValue(HeightProperty, 16d);
            SetCurrentValue(FocusableProperty, false);
            // The template is a bare Border painted with Background, so no glyph is drawn for any
            // Kind. MaterialDesign's PackIcon draws the kind's path in Foreground.
            var t = new ControlTemplate(typeof(PackIcon));
            var b = new FrameworkElementFactory(typeof(Border));
            b.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            t.VisualTree = b;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }

    public class Card : ContentControl
    {
        public Card()
        {
            // Draws a plain one-pixel border with no elevation shadow, where MaterialDesign's Card
            // draws a shadow around its content.
            var t = new ControlTemplate(typeof(Card));
            var b = new FrameworkElementFactory(typeof(Border));
            b.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            b.SetValue(Border.PaddingProperty, new TemplateBindingExtension(PaddingProperty));
            b.SetValue(Border.CornerRadiusProperty, new CornerRadius(2));
            b.SetValue(Border.BorderBrushProperty, SystemColors.ActiveBorderBrush);
            b.SetValue(Border.BorderThicknessProperty, new Thickness(1));
            b.AppendChild(new FrameworkElementFactory(typeof(ContentPresenter)));
            t.VisualTree = b;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
            SetCurrentValue(BackgroundProperty, SystemColors.WindowBrush);
        }
    }

    public enum PopupBoxPopupMode { Click, MouseOver, MouseOverEager }

    [ContentProperty("PopupContent")]
    public class PopupBox : ContentControl
    {
        public static readonly DependencyProperty PopupContentProperty = DependencyProperty.Register(nameof(PopupContent), typeof(object), typeof(PopupBox));
        public static readonly DependencyProperty PopupModeProperty = DependencyProperty.Register(nameof(PopupMode), typeof(PopupBoxPopupMode), typeof(PopupBox), new PropertyMetadata(PopupBoxPopupMode.Click));
        public static readonly DependencyProperty IsPopupOpenProperty = DependencyProperty.Register(nameof(IsPopupOpen), typeof(bool), typeof(PopupBox), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public object PopupContent { get { return GetValue(PopupContentProperty); } set { SetValue(PopupContentProperty, value); } }
        public PopupBoxPopupMode PopupMode { get { return (PopupBoxPopupMode)GetValue(PopupModeProperty); } set { SetValue(PopupModeProperty, value); } }
        public bool IsPopupOpen { get { return (bool)GetValue(IsPopupOpenProperty); } set { SetValue(IsPopupOpenProperty, value); } }

        public PopupBox()
        {
            SetCurrentValue(ContentProperty, "\u22EE");
            var open = new Binding(nameof(IsPopupOpen)) { RelativeSource = RelativeSource.TemplatedParent, Mode = BindingMode.TwoWay };
            var t = new ControlTemplate(typeof(PopupBox));
            var grid = new FrameworkElementFactory(typeof(Grid));
            var toggle = new FrameworkElementFactory(typeof(ToggleButton));
            toggle.SetValue(ContentControl.ContentProperty, new TemplateBindingExtension(ContentProperty));
            toggle.SetBinding(ToggleButton.IsCheckedProperty, open);
            var popup = new FrameworkElementFactory(typeof(Popup));
            popup.SetValue(Popup.StaysOpenProperty, false);
            popup.SetBinding(Popup.IsOpenProperty, open);
            var border = new FrameworkElementFactory(typeof(Border));
            border.SetValue(Border.BackgroundProperty, SystemColors.WindowBrush);
            border.SetValue(Border.BorderBrushProperty, SystemColors.ActiveBorderBrush);
            border.SetValue(Border.BorderThicknessProperty, new Thickness(1));
            var content = new FrameworkElementFactory(typeof(ContentPresenter));
            content.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(PopupContentProperty));
            border.AppendChild(content);
            popup.AppendChild(border);
            grid.AppendChild(toggle);
            grid.AppendChild(popup);
            t.VisualTree = grid;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
            // The two mouse-over modes are treated alike and only open the popup on MouseEnter.
            // Nothing closes it on MouseLeave, as MaterialDesign's PopupBox does, so it stays open
            // until a click outside or on the toggle.
            MouseEnter += (s, e) => { if (PopupMode != PopupBoxPopupMode.Click) IsPopupOpen = true; };
        }
    }
}
