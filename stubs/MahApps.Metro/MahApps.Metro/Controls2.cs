// Stand-in for the MahApps.Metro 2.x controls ToggleSwitch, Flyout, FlyoutsControl, Badged, NumericUpDown,
// TimePicker, MetroProgressBar, ProgressRing and FontIcon: plain WPF controls that keep the state the parts
// set and read (IsOn raises Toggled, IsOpen shows/hides, Value is kept within Minimum/Maximum).
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

namespace MahApps.Metro.Controls
{
    /// <summary>An on/off switch; changing IsOn raises Toggled.</summary>
    public class ToggleSwitch : HeaderedContentControl
    {
        public static readonly DependencyProperty IsOnProperty = Dp.Reg<ToggleSwitch, bool>(nameof(IsOn), false, OnIsOnChanged);
        public static readonly DependencyProperty OnContentProperty = Dp.Reg<ToggleSwitch, object>(nameof(OnContent), "On", OnIsOnChanged);
        public static readonly DependencyProperty OffContentProperty = Dp.Reg<ToggleSwitch, object>(nameof(OffContent), "Off", OnIsOnChanged);
        public static readonly DependencyProperty ContentDirectionProperty = Dp.Reg<ToggleSwitch, ContentDirection>(nameof(ContentDirection));
        private static readonly DependencyProperty StateContentProperty = Dp.Reg<ToggleSwitch, object>("StateContent", "Off");
        public static readonly RoutedEvent ToggledEvent = EventManager.RegisterRoutedEvent(nameof(Toggled), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(ToggleSwitch));

        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public object OnContent { get { return GetValue(OnContentProperty); } set { SetValue(OnContentProperty, value); } }
        public object OffContent { get { return GetValue(OffContentProperty); } set { SetValue(OffContentProperty, value); } }
        public ContentDirection ContentDirection { get { return (ContentDirection)GetValue(ContentDirectionProperty); } set { SetValue(ContentDirectionProperty, value); } }
        public event RoutedEventHandler Toggled { add { AddHandler(ToggledEvent, value); } remove { RemoveHandler(ToggledEvent, value); } }

        public ToggleSwitch()
        {
            // The look is a plain CheckBox bound two-way to IsOn, with the header before it and
            // the current On/Off content after it; MahApps.Metro draws a sliding switch from its
            // own style instead.
            var t = new ControlTemplate(typeof(ToggleSwitch));
            var panel = new FrameworkElementFactory(typeof(StackPanel));
            panel.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            var box = new FrameworkElementFactory(typeof(CheckBox));
            box.SetBinding(ToggleButton.IsCheckedProperty, new Binding(nameof(IsOn)) { RelativeSource = RelativeSource.TemplatedParent, Mode = BindingMode.TwoWay });
            box.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            var text = new FrameworkElementFactory(typeof(ContentPresenter));
            text.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(StateContentProperty));
            text.SetValue(FrameworkElement.MarginProperty, new Thickness(6, 0, 6, 0));
            text.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            var header = new FrameworkElementFactory(typeof(ContentPresenter));
            header.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(HeaderProperty));
            header.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 0, 6, 0));
            header.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            panel.AppendChild(header);
            panel.AppendChild(box);
            panel.AppendChild(text);
            t.VisualTree = panel;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
            SetValue(StateContentProperty, OffContent);
        }

        private static void OnIsOnChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var s = (ToggleSwitch)d;
            s.SetValue(StateContentProperty, s.IsOn ? s.OnContent : s.OffContent);
            if (e.Property == IsOnProperty) s.RaiseEvent(new RoutedEventArgs(ToggledEvent, s));
        }
    }

    /// <summary>A panel that is shown while IsOpen is True (optionally closing itself after AutoCloseInterval ms).</summary>
    public class Flyout : HeaderedContentControl
    {
        public static readonly DependencyProperty IsOpenProperty = Dp.Reg<Flyout, bool>(nameof(IsOpen), false, OnIsOpenChanged);
        public static readonly DependencyProperty PositionProperty = Dp.Reg<Flyout, Position>(nameof(Position), Position.Left, OnPositionChanged);
        /// <summary>
        /// IsModal, IsPinned, Theme and ClickMode are only stored by this stub and change nothing,
        /// whereas in MahApps.Metro a modal flyout lays an overlay over the window and an unpinned
        /// one closes when the user clicks outside it.
        /// </summary>
        public static readonly DependencyProperty IsModalProperty = Dp.Reg<Flyout, bool>(nameof(IsModal));
        public static readonly DependencyProperty IsPinnedProperty = Dp.Reg<Flyout, bool>(nameof(IsPinned), true);
        public static readonly DependencyProperty IsAutoCloseEnabledProperty = Dp.Reg<Flyout, bool>(nameof(IsAutoCloseEnabled));
        public static readonly DependencyProperty AutoCloseIntervalProperty = Dp.Reg<Flyout, long>(nameof(AutoCloseInterval), 5000L);
        public static readonly DependencyProperty ThemeProperty = Dp.Reg<Flyout, FlyoutTheme>(nameof(Theme));
        public static readonly DependencyProperty TitleVisibilityProperty = Dp.Reg<Flyout, Visibility>(nameof(TitleVisibility), Visibility.Visible);
        public static readonly DependencyProperty CloseButtonVisibilityProperty = Dp.Reg<Flyout, Visibility>(nameof(CloseButtonVisibility), Visibility.Visible);
        public static readonly DependencyProperty CloseCommandProperty = Dp.Reg<Flyout, ICommand>(nameof(CloseCommand));
        public static readonly DependencyProperty ClickModeProperty = Dp.Reg<Flyout, ClickMode>(nameof(ClickMode));
        public static readonly RoutedEvent IsOpenChangedEvent = EventManager.RegisterRoutedEvent(nameof(IsOpenChanged), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(Flyout));
        public static readonly RoutedEvent ClosingFinishedEvent = EventManager.RegisterRoutedEvent(nameof(ClosingFinished), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(Flyout));

        public bool IsOpen { get { return (bool)GetValue(IsOpenProperty); } set { SetValue(IsOpenProperty, value); } }
        public Position Position { get { return (Position)GetValue(PositionProperty); } set { SetValue(PositionProperty, value); } }
        public bool IsModal { get { return (bool)GetValue(IsModalProperty); } set { SetValue(IsModalProperty, value); } }
        public bool IsPinned { get { return (bool)GetValue(IsPinnedProperty); } set { SetValue(IsPinnedProperty, value); } }
        public bool IsAutoCloseEnabled { get { return (bool)GetValue(IsAutoCloseEnabledProperty); } set { SetValue(IsAutoCloseEnabledProperty, value); } }
        public long AutoCloseInterval { get { return (long)GetValue(AutoCloseIntervalProperty); } set { SetValue(AutoCloseIntervalProperty, value); } }
        public FlyoutTheme Theme { get { return (FlyoutTheme)GetValue(ThemeProperty); } set { SetValue(ThemeProperty, value); } }
        public Visibility TitleVisibility { get { return (Visibility)GetValue(TitleVisibilityProperty); } set { SetValue(TitleVisibilityProperty, value); } }
        public Visibility CloseButtonVisibility { get { return (Visibility)GetValue(CloseButtonVisibilityProperty); } set { SetValue(CloseButtonVisibilityProperty, value); } }
        public ICommand CloseCommand { get { return (ICommand)GetValue(CloseCommandProperty); } set { SetValue(CloseCommandProperty, value); } }
        public ClickMode ClickMode { get { return (ClickMode)GetValue(ClickModeProperty); } set { SetValue(ClickModeProperty, value); } }
        public event RoutedEventHandler IsOpenChanged { add { AddHandler(IsOpenChangedEvent, value); } remove { RemoveHandler(IsOpenChangedEvent, value); } }
        public event RoutedEventHandler ClosingFinished { add { AddHandler(ClosingFinishedEvent, value); } remove { RemoveHandler(ClosingFinishedEvent, value); } }

        private DispatcherTimer autoClose;

        public Flyout()
        {
            Visibility = Visibility.Collapsed;
            SetCurrentValue(HorizontalAlignmentProperty, HorizontalAlignment.Left);
            var t = new ControlTemplate(typeof(Flyout));
            var border = new FrameworkElementFactory(typeof(Border));
            border.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            border.SetValue(Border.PaddingProperty, new TemplateBindingExtension(PaddingProperty));
            var dock = new FrameworkElementFactory(typeof(DockPanel));
            var title = new FrameworkElementFactory(typeof(DockPanel));
            title.SetValue(DockPanel.DockProperty, Dock.Top);
            title.SetValue(VisibilityProperty, new TemplateBindingExtension(TitleVisibilityProperty));
            var close = new FrameworkElementFactory(typeof(Button), "PART_Close");
            close.SetValue(ContentControl.ContentProperty, "\u2715");
            close.SetValue(DockPanel.DockProperty, Dock.Right);
            close.SetValue(VisibilityProperty, new TemplateBindingExtension(CloseButtonVisibilityProperty));
            var header = new FrameworkElementFactory(typeof(ContentPresenter));
            header.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(HeaderProperty));
            title.AppendChild(close);
            title.AppendChild(header);
            var content = new FrameworkElementFactory(typeof(ContentPresenter));
            content.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(ContentProperty));
            dock.AppendChild(title);
            dock.AppendChild(content);
            border.AppendChild(dock);
            t.VisualTree = border;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
            AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler(OnCloseClick));
        }

        private static void OnPositionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The flyout keeps to its side of the window unless the XAML aligns it itself.
            var f = (Flyout)d;
            var p = (Position)e.NewValue;
            if (p == Position.Left || p == Position.Right)
                f.SetCurrentValue(HorizontalAlignmentProperty, p == Position.Left ? HorizontalAlignment.Left : HorizontalAlignment.Right);
            else
                f.SetCurrentValue(VerticalAlignmentProperty, p == Position.Top ? VerticalAlignment.Top : VerticalAlignment.Bottom);
        }

        private void OnCloseClick(object sender, RoutedEventArgs e)
        {
            if (!(e.OriginalSource is FrameworkElement fe) || fe.Name != "PART_Close" || fe.TemplatedParent != this) return;
            e.Handled = true;
            var cmd = CloseCommand;
            if (cmd != null) { if (cmd.CanExecute(null)) cmd.Execute(null); }
            else IsOpen = false;
        }

        private static void OnIsOpenChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var f = (Flyout)d;
            bool open = (bool)e.NewValue;
            f.Visibility = open ? Visibility.Visible : Visibility.Collapsed;
            if (f.autoClose != null) { f.autoClose.Stop(); f.autoClose = null; }
            if (open && f.IsAutoCloseEnabled)
            {
                f.autoClose = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(Math.Max(1, f.AutoCloseInterval)) };
                f.autoClose.Tick += (s, a) => { f.autoClose?.Stop(); f.autoClose = null; f.IsOpen = false; };
                f.autoClose.Start();
            }
            f.RaiseEvent(new RoutedEventArgs(IsOpenChangedEvent, f));
            // Opening and closing only flip Visibility at once, with none of the slide animation
            // of MahApps.Metro, so ClosingFinished is raised inside the same property change that
            // sets IsOpen to false rather than after an animation ends.
            if (!open) f.RaiseEvent(new RoutedEventArgs(ClosingFinishedEvent, f));
        }
    }

    /// <summary>Holds the flyouts of a MetroWindow, laid over each other.</summary>
    public class FlyoutsControl : ItemsControl
    {
        public FlyoutsControl()
        {
            ItemsPanel = new ItemsPanelTemplate(new FrameworkElementFactory(typeof(Grid)));
        }
        protected override bool IsItemItsOwnContainerOverride(object item) { return item is Flyout; }
        protected override DependencyObject GetContainerForItemOverride() { return new Flyout(); }
    }

    /// <summary>Content with a small badge (shown while Badge holds a value).</summary>
    public class Badged : ContentControl
    {
        public static readonly DependencyProperty BadgeProperty = Dp.Reg<Badged, object>(nameof(Badge), null, OnBadgeChanged);
        public static readonly DependencyProperty BadgeBackgroundProperty = Dp.Reg<Badged, Brush>(nameof(BadgeBackground), Brushes.Red);
        public static readonly DependencyProperty BadgeForegroundProperty = Dp.Reg<Badged, Brush>(nameof(BadgeForeground), Brushes.White);
        public static readonly DependencyProperty BadgeFontSizeProperty = Dp.Reg<Badged, double>(nameof(BadgeFontSize), SystemFonts.MessageFontSize);
        public static readonly DependencyProperty BadgeFontWeightProperty = Dp.Reg<Badged, FontWeight>(nameof(BadgeFontWeight), FontWeights.Normal);
        public static readonly DependencyProperty BadgeFontFamilyProperty = Dp.Reg<Badged, FontFamily>(nameof(BadgeFontFamily), SystemFonts.MessageFontFamily);
        public double BadgeFontSize { get { return (double)GetValue(BadgeFontSizeProperty); } set { SetValue(BadgeFontSizeProperty, value); } }
        public FontWeight BadgeFontWeight { get { return (FontWeight)GetValue(BadgeFontWeightProperty); } set { SetValue(BadgeFontWeightProperty, value); } }
        public FontFamily BadgeFontFamily { get { return (FontFamily)GetValue(BadgeFontFamilyProperty); } set { SetValue(BadgeFontFamilyProperty, value); } }
        private static readonly DependencyProperty BadgeVisibilityProperty = Dp.Reg<Badged, Visibility>("BadgeVisibility", Visibility.Collapsed);

        public object Badge { get { return GetValue(BadgeProperty); } set { SetValue(BadgeProperty, value); } }
        public Brush BadgeBackground { get { return (Brush)GetValue(BadgeBackgroundProperty); } set { SetValue(BadgeBackgroundProperty, value); } }
        public Brush BadgeForeground { get { return (Brush)GetValue(BadgeForegroundProperty); } set { SetValue(BadgeForegroundProperty, value); } }

        public Badged()
        {
            var t = new ControlTemplate(typeof(Badged));
            var grid = new FrameworkElementFactory(typeof(Grid));
            var content = new FrameworkElementFactory(typeof(ContentPresenter));
            content.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(ContentProperty));
            var badge = new FrameworkElementFactory(typeof(Border));
            badge.SetValue(HorizontalAlignmentProperty, HorizontalAlignment.Right);
            badge.SetValue(VerticalAlignmentProperty, VerticalAlignment.Top);
            badge.SetValue(Border.CornerRadiusProperty, new CornerRadius(8));
            badge.SetValue(Border.PaddingProperty, new Thickness(4, 0, 4, 0));
            badge.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BadgeBackgroundProperty));
            badge.SetValue(VisibilityProperty, new TemplateBindingExtension(BadgeVisibilityProperty));
            var text = new FrameworkElementFactory(typeof(ContentPresenter));
            text.SetValue(ContentPresenter.ContentProperty, new TemplateBindingExtension(BadgeProperty));
            text.SetValue(TextElement.ForegroundProperty, new TemplateBindingExtension(BadgeForegroundProperty));
            text.SetValue(TextElement.FontSizeProperty, new TemplateBindingExtension(BadgeFontSizeProperty));
            text.SetValue(TextElement.FontWeightProperty, new TemplateBindingExtension(BadgeFontWeightProperty));
            text.SetValue(TextElement.FontFamilyProperty, new TemplateBindingExtension(BadgeFontFamilyProperty));
            badge.AppendChild(text);
            grid.AppendChild(content);
            grid.AppendChild(badge);
            t.VisualTree = grid;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }

        private static void OnBadgeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            bool show = e.NewValue != null && !(e.NewValue is string s && s.Length == 0);
            d.SetValue(BadgeVisibilityProperty, show ? Visibility.Visible : Visibility.Collapsed);
        }
    }

    /// <summary>A number box with up/down buttons; Value (Double?) stays within Minimum..Maximum and raises ValueChanged.</summary>
    public class NumericUpDown : Control
    {
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(double?), typeof(NumericUpDown),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnValueChanged, (d, v) => ((NumericUpDown)d).Clamp((double?)v)));
        public static readonly DependencyProperty MinimumProperty = Dp.Reg<NumericUpDown, double>(nameof(Minimum), double.MinValue, (d, e) => d.CoerceValue(ValueProperty));
        public static readonly DependencyProperty MaximumProperty = Dp.Reg<NumericUpDown, double>(nameof(Maximum), double.MaxValue, (d, e) => d.CoerceValue(ValueProperty));
        public static readonly DependencyProperty IntervalProperty = Dp.Reg<NumericUpDown, double>(nameof(Interval), 1d);
        public static readonly DependencyProperty StringFormatProperty = Dp.Reg<NumericUpDown, string>(nameof(StringFormat), "", OnValueChanged);
        public static readonly DependencyProperty HideUpDownButtonsProperty = Dp.Reg<NumericUpDown, bool>(nameof(HideUpDownButtons), false, OnValueChanged);
        public static readonly DependencyProperty UpDownButtonsWidthProperty = Dp.Reg<NumericUpDown, double>(nameof(UpDownButtonsWidth), 20d);
        public static readonly DependencyProperty TextAlignmentProperty = Dp.Reg<NumericUpDown, TextAlignment>(nameof(TextAlignment), TextAlignment.Right);
        public static readonly DependencyProperty SelectionBrushProperty = Dp.Reg<NumericUpDown, Brush>(nameof(SelectionBrush), SystemColors.HighlightBrush);
        public static readonly RoutedEvent ValueChangedEvent = EventManager.RegisterRoutedEvent(nameof(ValueChanged), RoutingStrategy.Bubble, typeof(RoutedPropertyChangedEventHandler<double?>), typeof(NumericUpDown));

        public double? Value { get { return (double?)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double Minimum { get { return (double)GetValue(MinimumProperty); } set { SetValue(MinimumProperty, value); } }
        public double Maximum { get { return (double)GetValue(MaximumProperty); } set { SetValue(MaximumProperty, value); } }
        public double Interval { get { return (double)GetValue(IntervalProperty); } set { SetValue(IntervalProperty, value); } }
        public string StringFormat { get { return (string)GetValue(StringFormatProperty); } set { SetValue(StringFormatProperty, value); } }
        public bool HideUpDownButtons { get { return (bool)GetValue(HideUpDownButtonsProperty); } set { SetValue(HideUpDownButtonsProperty, value); } }
        public double UpDownButtonsWidth { get { return (double)GetValue(UpDownButtonsWidthProperty); } set { SetValue(UpDownButtonsWidthProperty, value); } }
        public TextAlignment TextAlignment { get { return (TextAlignment)GetValue(TextAlignmentProperty); } set { SetValue(TextAlignmentProperty, value); } }
        public Brush SelectionBrush { get { return (Brush)GetValue(SelectionBrushProperty); } set { SetValue(SelectionBrushProperty, value); } }
        public event RoutedPropertyChangedEventHandler<double?> ValueChanged { add { AddHandler(ValueChangedEvent, value); } remove { RemoveHandler(ValueChangedEvent, value); } }

        private readonly TextBox box = new TextBox { BorderThickness = new Thickness(0) };
        private readonly RepeatButton up = new RepeatButton { Content = "+" };
        private readonly RepeatButton down = new RepeatButton { Content = "\u2212" };
        private readonly Grid root = new Grid();
        private readonly UIElement host;

        protected override int VisualChildrenCount { get { return 1; } }
        protected override Visual GetVisualChild(int index) { return host; }
        protected override Size MeasureOverride(Size constraint) { host.Measure(constraint); return host.DesiredSize; }
        protected override Size ArrangeOverride(Size arrangeBounds) { host.Arrange(new Rect(arrangeBounds)); return arrangeBounds; }

        /// <summary>
        /// The text box and buttons are built in code and returned as the only visual child, so a
        /// Template set on this stub is never shown, unlike MahApps.Metro, whose parts come from
        /// its control template.
        /// </summary>
        public NumericUpDown()
        {
            root.ColumnDefinitions.Add(new ColumnDefinition());
            root.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
            root.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
            Grid.SetColumn(up, 1);
            Grid.SetColumn(down, 2);
            root.Children.Add(box);
            root.Children.Add(up);
            root.Children.Add(down);
            box.SetBinding(TextBox.TextAlignmentProperty, new Binding(nameof(TextAlignment)) { Source = this });
            box.SetBinding(TextBox.SelectionBrushProperty, new Binding(nameof(SelectionBrush)) { Source = this });
            up.SetBinding(WidthProperty, new Binding(nameof(UpDownButtonsWidth)) { Source = this });
            down.SetBinding(WidthProperty, new Binding(nameof(UpDownButtonsWidth)) { Source = this });
            up.Click += (s, e) => Value = (Value ?? 0) + Interval;
            down.Click += (s, e) => Value = (Value ?? 0) - Interval;
            box.LostKeyboardFocus += (s, e) => TakeText();
            box.KeyDown += (s, e) => { if (e.Key == Key.Enter) TakeText(); };
            var border = new Border { Child = root };
            border.SetBinding(Border.BackgroundProperty, new Binding(nameof(Background)) { Source = this });
            border.SetBinding(Border.BorderBrushProperty, new Binding(nameof(BorderBrush)) { Source = this });
            border.SetBinding(Border.BorderThicknessProperty, new Binding(nameof(BorderThickness)) { Source = this });
            border.SetBinding(Border.PaddingProperty, new Binding(nameof(Padding)) { Source = this });
            host = border;
            DefaultStyleKey = GetType();
            AddVisualChild(host);
            ShowValue();
        }

        private object Clamp(double? v)
        {
            if (!v.HasValue) return null;
            return Math.Min(Maximum, Math.Max(Minimum, v.Value));
        }

        private void TakeText()
        {
            string s = box.Text.Trim();
            if (s.Length == 0) { Value = null; return; }
            string digits = new string(Array.FindAll(s.ToCharArray(), c => char.IsDigit(c) || c == '-' || c == ',' || c == '.' || c == 'E' || c == 'e' || c == '+'));
            if (double.TryParse(digits, NumberStyles.Any, CultureInfo.CurrentCulture, out double d)) Value = d;
            else ShowValue();
        }

        private void ShowValue()
        {
            double? v = Value;
            string f = StringFormat;
            if (!v.HasValue) box.Text = "";
            else if (string.IsNullOrEmpty(f)) box.Text = v.Value.ToString(CultureInfo.CurrentCulture);
            else if (f.Contains("{")) box.Text = string.Format(CultureInfo.CurrentCulture, f, v.Value);
            else box.Text = v.Value.ToString(f, CultureInfo.CurrentCulture);
            var vis = HideUpDownButtons ? Visibility.Collapsed : Visibility.Visible;
            up.Visibility = vis;
            down.Visibility = vis;
        }

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var n = (NumericUpDown)d;
            n.ShowValue();
            if (e.Property == ValueProperty)
                n.RaiseEvent(new RoutedPropertyChangedEventArgs<double?>((double?)e.OldValue, (double?)e.NewValue, ValueChangedEvent));
        }
    }

    /// <summary>A time entry box; SelectedDateTime (Date?) holds the time typed (HH:mm or HH:mm:ss).</summary>
    public class TimePicker : Control
    {
        public static readonly DependencyProperty SelectedDateTimeProperty = Dp.Reg<TimePicker, DateTime?>(nameof(SelectedDateTime), null, OnSelectedChanged);
        public static readonly RoutedEvent SelectedDateTimeChangedEvent = EventManager.RegisterRoutedEvent(nameof(SelectedDateTimeChanged), RoutingStrategy.Bubble, typeof(RoutedPropertyChangedEventHandler<DateTime?>), typeof(TimePicker));

        public DateTime? SelectedDateTime { get { return (DateTime?)GetValue(SelectedDateTimeProperty); } set { SetValue(SelectedDateTimeProperty, value); } }
        public event RoutedPropertyChangedEventHandler<DateTime?> SelectedDateTimeChanged { add { AddHandler(SelectedDateTimeChangedEvent, value); } remove { RemoveHandler(SelectedDateTimeChangedEvent, value); } }

        private readonly TextBox box = new TextBox();

        protected override int VisualChildrenCount { get { return 1; } }
        protected override Visual GetVisualChild(int index) { return box; }
        protected override Size MeasureOverride(Size constraint) { box.Measure(constraint); return box.DesiredSize; }
        protected override Size ArrangeOverride(Size arrangeBounds) { box.Arrange(new Rect(arrangeBounds)); return arrangeBounds; }

        /// <summary>
        /// Only a TextBox is shown and a time can only be typed; there is no drop-down clock as in
        /// MahApps.Metro.
        /// </summary>
        public TimePicker()
        {
            box.LostKeyboardFocus += (s, e) => TakeText();
            box.KeyDown += (s, e) => { if (e.Key == Key.Enter) TakeText(); };
            DefaultStyleKey = GetType();
            AddVisualChild(box);
        }

        private void TakeText()
        {
            string s = box.Text.Trim();
            if (s.Length == 0) { SelectedDateTime = null; return; }
            string[] formats = { "H:mm", "HH:mm", "H:mm:ss", "HH:mm:ss", "Hmm", "HHmm" };
            if (DateTime.TryParseExact(s, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime t))
            {
                DateTime day = SelectedDateTime?.Date ?? DateTime.Today;
                SelectedDateTime = day.Add(t.TimeOfDay);
            }
            else Show();
        }

        private void Show()
        {
            var v = SelectedDateTime;
            box.Text = v.HasValue ? v.Value.ToString("HH:mm", CultureInfo.InvariantCulture) : "";
        }

        private static void OnSelectedChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var p = (TimePicker)d;
            p.Show();
            p.RaiseEvent(new RoutedPropertyChangedEventArgs<DateTime?>((DateTime?)e.OldValue, (DateTime?)e.NewValue, SelectedDateTimeChangedEvent));
        }
    }

    /// <summary>A progress bar.</summary>
    public class MetroProgressBar : ProgressBar
    {
    }

    /// <summary>A busy indicator, shown while IsActive is True.</summary>
    public class ProgressRing : Control
    {
        public static readonly DependencyProperty IsActiveProperty = Dp.Reg<ProgressRing, bool>(nameof(IsActive), true);
        public static readonly DependencyProperty IsLargeProperty = Dp.Reg<ProgressRing, bool>(nameof(IsLarge), true);
        public bool IsActive { get { return (bool)GetValue(IsActiveProperty); } set { SetValue(IsActiveProperty, value); } }
        public bool IsLarge { get { return (bool)GetValue(IsLargeProperty); } set { SetValue(IsLargeProperty, value); } }

        public ProgressRing()
        {
            // The busy indicator is drawn as a thin indeterminate ProgressBar that is collapsed
            // while IsActive is false, not the circle of animated dots MahApps.Metro draws;
            // IsLarge is stored but changes nothing here.
            var t = new ControlTemplate(typeof(ProgressRing));
            var bar = new FrameworkElementFactory(typeof(ProgressBar));
            bar.SetBinding(ProgressBar.IsIndeterminateProperty, new Binding(nameof(IsActive)) { RelativeSource = RelativeSource.TemplatedParent });
            bar.SetBinding(VisibilityProperty, new Binding(nameof(IsActive)) { RelativeSource = RelativeSource.TemplatedParent, Converter = new BooleanToVisibilityConverter() });
            bar.SetValue(ForegroundProperty, new TemplateBindingExtension(ForegroundProperty));
            bar.SetValue(MinHeightProperty, 4d);
            t.VisualTree = bar;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }

    /// <summary>Shows one glyph (Glyph) of the control's FontFamily.</summary>
    public class FontIcon : Control
    {
        public static readonly DependencyProperty GlyphProperty = Dp.Reg<FontIcon, string>(nameof(Glyph), "");
        public string Glyph { get { return (string)GetValue(GlyphProperty); } set { SetValue(GlyphProperty, value); } }

        public FontIcon()
        {
            var t = new ControlTemplate(typeof(FontIcon));
            var text = new FrameworkElementFactory(typeof(TextBlock));
            text.SetValue(TextBlock.TextProperty, new TemplateBindingExtension(GlyphProperty));
            text.SetValue(HorizontalAlignmentProperty, HorizontalAlignment.Center);
            text.SetValue(VerticalAlignmentProperty, VerticalAlignment.Center);
            t.VisualTree = text;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }
}
