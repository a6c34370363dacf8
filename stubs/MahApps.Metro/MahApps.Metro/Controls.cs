// Stand-in for the MahApps.Metro 2.x controls (MahApps.Metro.Controls): plain WPF controls on the
// WPF base classes, holding the state the parts set, bind and read. Written from the parts' callers.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

namespace MahApps.Metro.Controls
{
    internal static class Dp
    {
        private static readonly string[] TwoWay = { "IsOn", "IsOpen", "Value", "SelectedDateTime", "IsExpanded" };

        public static DependencyProperty Reg<TOwner, T>(string name, T def = default(T), PropertyChangedCallback changed = null)
        {
            var options = Array.IndexOf(TwoWay, name) >= 0 ? FrameworkPropertyMetadataOptions.BindsTwoWayByDefault : FrameworkPropertyMetadataOptions.None;
            return DependencyProperty.Register(name, typeof(T), typeof(TOwner), new FrameworkPropertyMetadata(def, options, changed));
        }

        public static DependencyProperty Att<T>(Type owner, string name, T def = default(T), bool inherits = false)
        {
            return DependencyProperty.RegisterAttached(name, typeof(T), owner,
                new FrameworkPropertyMetadata(def, inherits ? FrameworkPropertyMetadataOptions.Inherits : FrameworkPropertyMetadataOptions.None));
        }
    }

    /// <summary>Walks up the visual (else logical) tree.</summary>
    public static class TreeHelper
    {
        /// <summary>The nearest ancestor of type T of an element, or Nothing.</summary>
        public static T TryFindParent<T>(this DependencyObject child) where T : DependencyObject
        {
            for (var p = Parent(child); p != null; p = Parent(p))
                if (p is T found) return found;
            return null;
        }

        private static DependencyObject Parent(DependencyObject d)
        {
            if (d == null) return null;
            DependencyObject p = null;
            if (d is Visual || d is System.Windows.Media.Media3D.Visual3D) p = VisualTreeHelper.GetParent(d);
            if (p == null && d is FrameworkElement fe) p = fe.Parent ?? fe.TemplatedParent;
            if (p == null && d is FrameworkContentElement fce) p = fce.Parent;
            return p;
        }
    }

    /// <summary>Side of the window a flyout slides in from.</summary>
    public enum Position { Left, Right, Top, Bottom }

    /// <summary>Colour theme of a flyout.</summary>
    public enum FlyoutTheme { Adapt, Inverse, Dark, Light, Accent }

    /// <summary>Order of switch and content in a ToggleSwitch.</summary>
    public enum ContentDirection { LeftToRight, RightToLeft }

    /// <summary>A window that also hosts flyouts and carries a title template.</summary>
    public class MetroWindow : Window
    {
        public static readonly DependencyProperty FlyoutsProperty = Dp.Reg<MetroWindow, FlyoutsControl>(nameof(Flyouts));
        public static readonly DependencyProperty TitleTemplateProperty = Dp.Reg<MetroWindow, DataTemplate>(nameof(TitleTemplate));
        public static readonly DependencyProperty ShowCloseButtonProperty = Dp.Reg<MetroWindow, bool>(nameof(ShowCloseButton), true);
        public static readonly DependencyProperty WindowTransitionsEnabledProperty = Dp.Reg<MetroWindow, bool>(nameof(WindowTransitionsEnabled), true);
        public static readonly DependencyProperty NonActiveBorderBrushProperty = Dp.Reg<MetroWindow, Brush>(nameof(NonActiveBorderBrush));
        public static readonly DependencyProperty OverrideDefaultWindowCommandsBrushProperty = Dp.Reg<MetroWindow, Brush>(nameof(OverrideDefaultWindowCommandsBrush));
        public static readonly DependencyProperty TitleForegroundProperty = Dp.Reg<MetroWindow, Brush>(nameof(TitleForeground));
        public static readonly DependencyProperty WindowTitleBrushProperty = Dp.Reg<MetroWindow, Brush>(nameof(WindowTitleBrush));
        public static readonly DependencyProperty NonActiveWindowTitleBrushProperty = Dp.Reg<MetroWindow, Brush>(nameof(NonActiveWindowTitleBrush));
        public static readonly DependencyProperty TitleBarHeightProperty = Dp.Reg<MetroWindow, int>(nameof(TitleBarHeight), 30);
        public static readonly DependencyProperty TitleAlignmentProperty = Dp.Reg<MetroWindow, HorizontalAlignment>(nameof(TitleAlignment), HorizontalAlignment.Stretch);

        public FlyoutsControl Flyouts { get { return (FlyoutsControl)GetValue(FlyoutsProperty); } set { SetValue(FlyoutsProperty, value); } }
        public DataTemplate TitleTemplate { get { return (DataTemplate)GetValue(TitleTemplateProperty); } set { SetValue(TitleTemplateProperty, value); } }
        public bool ShowCloseButton { get { return (bool)GetValue(ShowCloseButtonProperty); } set { SetValue(ShowCloseButtonProperty, value); } }
        public bool WindowTransitionsEnabled { get { return (bool)GetValue(WindowTransitionsEnabledProperty); } set { SetValue(WindowTransitionsEnabledProperty, value); } }
        public Brush NonActiveBorderBrush { get { return (Brush)GetValue(NonActiveBorderBrushProperty); } set { SetValue(NonActiveBorderBrushProperty, value); } }
        public Brush OverrideDefaultWindowCommandsBrush { get { return (Brush)GetValue(OverrideDefaultWindowCommandsBrushProperty); } set { SetValue(OverrideDefaultWindowCommandsBrushProperty, value); } }
        public Brush TitleForeground { get { return (Brush)GetValue(TitleForegroundProperty); } set { SetValue(TitleForegroundProperty, value); } }
        public Brush WindowTitleBrush { get { return (Brush)GetValue(WindowTitleBrushProperty); } set { SetValue(WindowTitleBrushProperty, value); } }
        public Brush NonActiveWindowTitleBrush { get { return (Brush)GetValue(NonActiveWindowTitleBrushProperty); } set { SetValue(NonActiveWindowTitleBrushProperty, value); } }
        public int TitleBarHeight { get { return (int)GetValue(TitleBarHeightProperty); } set { SetValue(TitleBarHeightProperty, value); } }
        public HorizontalAlignment TitleAlignment { get { return (HorizontalAlignment)GetValue(TitleAlignmentProperty); } set { SetValue(TitleAlignmentProperty, value); } }

        /// <summary>
        /// Only the window's content and the flyouts are drawn in this stub, so TitleTemplate,
        /// TitleBarHeight, TitleAlignment, ShowCloseButton and the title and border brushes above
        /// are held but never shown; the library's window draws its own title bar from them.
        /// </summary>
        public MetroWindow()
        {
            // The window's content, with the flyouts laid over it.
            var t = new ControlTemplate(typeof(MetroWindow));
            var border = new FrameworkElementFactory(typeof(Border));
            border.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            border.SetValue(Border.BorderBrushProperty, new TemplateBindingExtension(BorderBrushProperty));
            border.SetValue(Border.BorderThicknessProperty, new TemplateBindingExtension(BorderThicknessProperty));
            var decorator = new FrameworkElementFactory(typeof(AdornerDecorator));
            var grid = new FrameworkElementFactory(typeof(Grid));
            var content = new FrameworkElementFactory(typeof(ContentPresenter));
            var flyouts = new FrameworkElementFactory(typeof(ContentPresenter));
            flyouts.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(FlyoutsProperty));
            grid.AppendChild(content);
            grid.AppendChild(flyouts);
            decorator.AppendChild(grid);
            border.AppendChild(decorator);
            t.VisualTree = border;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }

    /// <summary>A tab item (close button flag held).</summary>
    public class MetroTabItem : TabItem
    {
        /// <summary>
        /// In this stub CloseButtonEnabled and CloseButtonMargin are only held: the item keeps the
        /// plain TabItem look, so no close button appears, unlike the library's tab item.
        /// </summary>
        public static readonly DependencyProperty CloseButtonEnabledProperty = Dp.Reg<MetroTabItem, bool>(nameof(CloseButtonEnabled));
        public bool CloseButtonEnabled { get { return (bool)GetValue(CloseButtonEnabledProperty); } set { SetValue(CloseButtonEnabledProperty, value); } }
        public static readonly DependencyProperty CloseButtonMarginProperty = Dp.Reg<MetroTabItem, Thickness>(nameof(CloseButtonMargin));
        public Thickness CloseButtonMargin { get { return (Thickness)GetValue(CloseButtonMarginProperty); } set { SetValue(CloseButtonMarginProperty, value); } }
    }

    /// <summary>A tab control with extra content right of the tab strip.</summary>
    public class MetroTabControl : TabControl
    {
        public static readonly DependencyProperty RightContentProperty = Dp.Reg<MetroTabControl, object>(nameof(RightContent));
        public object RightContent { get { return GetValue(RightContentProperty); } set { SetValue(RightContentProperty, value); } }
        protected override DependencyObject GetContainerForItemOverride() { return new MetroTabItem(); }
        protected override bool IsItemItsOwnContainerOverride(object item) { return item is TabItem; }
    }

    /// <summary>A tab control whose content changes are animated in the real library; here a plain tab control.</summary>
    public class MetroAnimatedTabControl : MetroTabControl
    {
    }

    /// <summary>A tab control with one row of tabs (a plain tab control here).</summary>
    public class MetroAnimatedSingleRowTabControl : MetroTabControl
    {
    }

    /// <summary>A button that opens a list of items (or a given drop-down element) below it.</summary>
    public class DropDownButton : ItemsControl
    {
        public static readonly DependencyProperty ContentProperty = Dp.Reg<DropDownButton, object>(nameof(Content));
        public static readonly DependencyProperty IconProperty = Dp.Reg<DropDownButton, object>(nameof(Icon));
        public static readonly DependencyProperty DropDownProperty = Dp.Reg<DropDownButton, object>(nameof(DropDown));
        public static readonly DependencyProperty DropDownContentProperty = Dp.Reg<DropDownButton, object>(nameof(DropDownContent));
        public static readonly DependencyProperty IsExpandedProperty = Dp.Reg<DropDownButton, bool>(nameof(IsExpanded), false);
        public static readonly DependencyProperty IsPressedProperty = Dp.Reg<DropDownButton, bool>(nameof(IsPressed));
        public static readonly DependencyProperty ArrowVisibilityProperty = Dp.Reg<DropDownButton, Visibility>(nameof(ArrowVisibility), Visibility.Visible);
        public static readonly DependencyProperty ContentVisibilityProperty = Dp.Reg<DropDownButton, Visibility>(nameof(ContentVisibility), Visibility.Visible);
        /// <summary>
        /// In this stub the three arrow brushes are held but never used: the arrow is a TextBlock
        /// that takes the inherited Foreground, while the library paints its arrow with these
        /// brushes.
        /// </summary>
        public static readonly DependencyProperty ArrowBrushProperty = Dp.Reg<DropDownButton, Brush>(nameof(ArrowBrush));
        public static readonly DependencyProperty ArrowMouseOverBrushProperty = Dp.Reg<DropDownButton, Brush>(nameof(ArrowMouseOverBrush));
        public static readonly DependencyProperty ArrowPressedBrushProperty = Dp.Reg<DropDownButton, Brush>(nameof(ArrowPressedBrush));
        public Brush ArrowBrush { get { return (Brush)GetValue(ArrowBrushProperty); } set { SetValue(ArrowBrushProperty, value); } }
        public Brush ArrowMouseOverBrush { get { return (Brush)GetValue(ArrowMouseOverBrushProperty); } set { SetValue(ArrowMouseOverBrushProperty, value); } }
        public Brush ArrowPressedBrush { get { return (Brush)GetValue(ArrowPressedBrushProperty); } set { SetValue(ArrowPressedBrushProperty, value); } }
        public static readonly RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent(nameof(Click), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(DropDownButton));

        public object Content { get { return GetValue(ContentProperty); } set { SetValue(ContentProperty, value); } }
        public object Icon { get { return GetValue(IconProperty); } set { SetValue(IconProperty, value); } }
        public object DropDown { get { return GetValue(DropDownProperty); } set { SetValue(DropDownProperty, value); } }
        public object DropDownContent { get { return GetValue(DropDownContentProperty); } set { SetValue(DropDownContentProperty, value); } }
        public bool IsExpanded { get { return (bool)GetValue(IsExpandedProperty); } set { SetValue(IsExpandedProperty, value); } }
        public bool IsPressed { get { return (bool)GetValue(IsPressedProperty); } set { SetValue(IsPressedProperty, value); } }
        public Visibility ArrowVisibility { get { return (Visibility)GetValue(ArrowVisibilityProperty); } set { SetValue(ArrowVisibilityProperty, value); } }
        public Visibility ContentVisibility { get { return (Visibility)GetValue(ContentVisibilityProperty); } set { SetValue(ContentVisibilityProperty, value); } }

        public event RoutedEventHandler Click { add { AddHandler(ClickEvent, value); } remove { RemoveHandler(ClickEvent, value); } }

        public DropDownButton()
        {
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, DropDownTemplates.Build(typeof(DropDownButton), false));
            AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(OnInnerClick));
            AddHandler(MenuItem.ClickEvent, new RoutedEventHandler((s, e) => IsExpanded = false));
        }

        private void OnInnerClick(object sender, RoutedEventArgs e)
        {
            if (!(e.OriginalSource is FrameworkElement fe) || fe.Name != DropDownTemplates.ToggleName || fe.TemplatedParent != this) return;
            e.Handled = true;
            RaiseEvent(new RoutedEventArgs(ClickEvent, this));
        }
    }

    /// <summary>A button with a main action and a list of further items in a drop-down.</summary>
    public class SplitButton : Selector
    {
        public static readonly DependencyProperty IconProperty = Dp.Reg<SplitButton, object>(nameof(Icon));
        public static readonly DependencyProperty ContentProperty = Dp.Reg<SplitButton, object>(nameof(Content));
        public static readonly DependencyProperty IsExpandedProperty = Dp.Reg<SplitButton, bool>(nameof(IsExpanded));
        public static readonly RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent(nameof(Click), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(SplitButton));

        public object Icon { get { return GetValue(IconProperty); } set { SetValue(IconProperty, value); } }
        public object Content { get { return GetValue(ContentProperty); } set { SetValue(ContentProperty, value); } }
        public bool IsExpanded { get { return (bool)GetValue(IsExpandedProperty); } set { SetValue(IsExpandedProperty, value); } }
        public event RoutedEventHandler Click { add { AddHandler(ClickEvent, value); } remove { RemoveHandler(ClickEvent, value); } }

        public SplitButton()
        {
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, DropDownTemplates.Build(typeof(SplitButton), true));
            AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(OnInnerClick));
            SelectionChanged += (s, e) => IsExpanded = false;
        }

        private void OnInnerClick(object sender, RoutedEventArgs e)
        {
            if (!(e.OriginalSource is FrameworkElement fe) || fe.Name != DropDownTemplates.MainName || fe.TemplatedParent != this) return;
            e.Handled = true;
            RaiseEvent(new RoutedEventArgs(ClickEvent, this));
        }
    }

    /// <summary>Builds the plain look of DropDownButton and SplitButton: a button, and a popup holding the items.</summary>
    internal static class DropDownTemplates
    {
        public const string ToggleName = "PART_Toggle";
        public const string MainName = "PART_Button";

        public static ControlTemplate Build(Type owner, bool split)
        {
            var t = new ControlTemplate(owner);
            var grid = new FrameworkElementFactory(typeof(Grid));
            var selfExpanded = new System.Windows.Data.Binding("IsExpanded") { RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent, Mode = System.Windows.Data.BindingMode.TwoWay };
            var toggle = new FrameworkElementFactory(typeof(ToggleButton), ToggleName);
            toggle.SetBinding(ToggleButton.IsCheckedProperty, selfExpanded);
            if (split)
            {
                var main = new FrameworkElementFactory(typeof(Button), MainName);
                var face = new FrameworkElementFactory(typeof(StackPanel));
                face.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
                var icon = new FrameworkElementFactory(typeof(ContentPresenter));
                icon.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(SplitButton.IconProperty));
                var content = new FrameworkElementFactory(typeof(ContentPresenter));
                content.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(SplitButton.ContentProperty));
                face.AppendChild(icon);
                face.AppendChild(content);
                main.AppendChild(face);
                toggle.SetValue(ContentControl.ContentProperty, "\u25BE");
                toggle.SetValue(DockPanel.DockProperty, Dock.Right);
                var dock = new FrameworkElementFactory(typeof(DockPanel));
                dock.AppendChild(toggle);
                dock.AppendChild(main);
                grid.AppendChild(dock);
            }
            else
            {
                foreach (var dp in new[] { Control.BackgroundProperty, Control.ForegroundProperty, Control.BorderBrushProperty, Control.BorderThicknessProperty, Control.PaddingProperty })
                    toggle.SetValue(dp, new TemplateBindingExtension(dp));
                var face = new FrameworkElementFactory(typeof(StackPanel));
                face.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
                var icon = new FrameworkElementFactory(typeof(ContentPresenter));
                icon.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(DropDownButton.IconProperty));
                var content = new FrameworkElementFactory(typeof(ContentPresenter));
                content.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(DropDownButton.ContentProperty));
                content.SetValue(UIElement.VisibilityProperty, new TemplateBindingExtension(DropDownButton.ContentVisibilityProperty));
                var arrow = new FrameworkElementFactory(typeof(TextBlock));
                arrow.SetValue(TextBlock.TextProperty, " \u25BE");
                arrow.SetValue(UIElement.VisibilityProperty, new TemplateBindingExtension(DropDownButton.ArrowVisibilityProperty));
                face.AppendChild(icon);
                face.AppendChild(content);
                face.AppendChild(arrow);
                toggle.AppendChild(face);
                grid.AppendChild(toggle);
            }
            var popup = new FrameworkElementFactory(typeof(Popup));
            popup.SetValue(Popup.StaysOpenProperty, false);
            popup.SetValue(Popup.PlacementProperty, PlacementMode.Bottom);
            popup.SetBinding(Popup.IsOpenProperty, selfExpanded);
            var border = new FrameworkElementFactory(typeof(Border));
            border.SetValue(Border.BackgroundProperty, SystemColors.WindowBrush);
            border.SetValue(Border.BorderBrushProperty, SystemColors.ActiveBorderBrush);
            border.SetValue(Border.BorderThicknessProperty, new Thickness(1));
            var stack = new FrameworkElementFactory(typeof(StackPanel));
            if (!split)
            {
                var extra1 = new FrameworkElementFactory(typeof(ContentPresenter));
                extra1.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(DropDownButton.DropDownProperty));
                var extra2 = new FrameworkElementFactory(typeof(ContentPresenter));
                extra2.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(DropDownButton.DropDownContentProperty));
                stack.AppendChild(extra1);
                stack.AppendChild(extra2);
            }
            stack.AppendChild(new FrameworkElementFactory(typeof(ItemsPresenter)));
            border.AppendChild(stack);
            popup.AppendChild(border);
            grid.AppendChild(popup);
            t.VisualTree = grid;
            return t;
        }
    }
}
