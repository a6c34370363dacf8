// Stand-in for the DevExpress WPF assemblies 005_EvtaTix's MainWindow uses: DevExpress.Xpf.Printing (DocumentPreviewControl,
// DefaultPreviewBarItemNames), DevExpress.Xpf.Bars (BarButtonItem, BarCheckItem, InsertAction, ItemClickEventArgs),
// DevExpress.Xpf.Ribbon (RibbonPageGroup) and DevExpress.Xpf.Core (DXMessageBox). Plain stand-in on real WPF base classes:
// the preview holds its document source and the ribbon items hold their state; nothing is rendered. ItemClickEventArgs is
// plain EventArgs, so 005's handlers that take it can be loaded where WPF cannot (its tests under Mono).
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/printing", "DevExpress.Xpf.Printing")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/ribbon", "DevExpress.Xpf.Ribbon")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")]

namespace DevExpress.Xpf.Bars
{
    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public abstract class BarItem : FrameworkContentElement
    {
        public static readonly DependencyProperty ContentProperty =
            DependencyProperty.Register(nameof(Content), typeof(object), typeof(BarItem));
        public static readonly DependencyProperty IsVisibleProperty =
            DependencyProperty.Register(nameof(IsVisible), typeof(bool), typeof(BarItem), new PropertyMetadata(true));

        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, value); }
        public bool IsVisible { get => (bool)GetValue(IsVisibleProperty); set => SetValue(IsVisibleProperty, value); }

        /// <summary>
        /// Nothing in this stub raises ItemClick, unlike DevExpress, where clicking the item raises
        /// it; a handler runs only when something calls it directly.
        /// </summary>
        public event ItemClickEventHandler ItemClick;
    }

    public class BarButtonItem : BarItem { }

    public class BarCheckItem : BarItem
    {
        public static readonly DependencyProperty IsCheckedProperty =
            DependencyProperty.Register(nameof(IsChecked), typeof(bool?), typeof(BarCheckItem),
                new PropertyMetadata(false, (d, e) => ((BarCheckItem)d).CheckedChanged?.Invoke(d, new ItemClickEventArgs((BarItem)d))));

        public bool? IsChecked { get => (bool?)GetValue(IsCheckedProperty); set => SetValue(IsCheckedProperty, value); }

        public event ItemClickEventHandler CheckedChanged;
    }

    public interface IControllerAction { }

    /// <summary>Inserts Element into the bar/ribbon container named ContainerName.</summary>
    [ContentProperty(nameof(Element))]
    public class InsertAction : DependencyObject, IControllerAction
    {
        public static readonly DependencyProperty ContainerNameProperty =
            DependencyProperty.Register(nameof(ContainerName), typeof(string), typeof(InsertAction));
        public string ContainerName { get => (string)GetValue(ContainerNameProperty); set => SetValue(ContainerNameProperty, value); }
        public object Element { get; set; }
    }
}

namespace DevExpress.Xpf.Ribbon
{
    [ContentProperty(nameof(Items))]
    public class RibbonPageGroup : FrameworkContentElement
    {
        public static readonly DependencyProperty CaptionProperty =
            DependencyProperty.Register(nameof(Caption), typeof(string), typeof(RibbonPageGroup));
        public string Caption { get => (string)GetValue(CaptionProperty); set => SetValue(CaptionProperty, value); }
        public ObservableCollection<Bars.BarItem> Items { get; } = new ObservableCollection<Bars.BarItem>();
    }
}

namespace DevExpress.Xpf.Printing
{
    public enum CommandBarStyle { None, Bars, Ribbon }

    public static class DefaultPreviewBarItemNames
    {
        public static readonly string MainPage = "MainPage";
    }

    public class DocumentPreviewControl : Control
    {
        public static readonly DependencyProperty DocumentSourceProperty =
            DependencyProperty.Register(nameof(DocumentSource), typeof(object), typeof(DocumentPreviewControl));
        public static readonly DependencyProperty CommandBarStyleProperty =
            DependencyProperty.Register(nameof(CommandBarStyle), typeof(CommandBarStyle), typeof(DocumentPreviewControl), new PropertyMetadata(CommandBarStyle.Ribbon));

        public object DocumentSource { get => GetValue(DocumentSourceProperty); set => SetValue(DocumentSourceProperty, value); }
        public CommandBarStyle CommandBarStyle { get => (CommandBarStyle)GetValue(CommandBarStyleProperty); set => SetValue(CommandBarStyleProperty, value); }
        /// <summary>
        /// Actions added here are only stored in this stub, unlike DevExpress, which applies them
        /// to the preview's ribbon, for example by inserting an InsertAction's Element into the
        /// container it names.
        /// </summary>
        public ObservableCollection<Bars.IControllerAction> RibbonCustomizationActions { get; } = new ObservableCollection<Bars.IControllerAction>();
    }
}

namespace DevExpress.Xpf.Core
{
    public static class DXMessageBox
    {
        /// <summary>
        /// These overloads pass straight to the plain WPF MessageBox, so the DevExpress-themed
        /// message window is never shown.
        /// </summary>
        public static MessageBoxResult Show(string messageBoxText) => MessageBox.Show(messageBoxText);
        public static MessageBoxResult Show(string messageBoxText, string caption) => MessageBox.Show(messageBoxText, caption);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
            => MessageBox.Show(messageBoxText, caption, button, icon);
    }
}
