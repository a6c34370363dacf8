// Stand-in for Icons.Core's PackIconEntypo (Icons.Core.Controls): Kind held, drawn as a blank area of its size;
// only the kinds the parts use.
using System.Windows;
using System.Windows.Controls;

namespace Icons.Core.Controls
{
    /// <summary>
    /// Holds only two kinds, where the real Entypo icon pack lists many.
    /// </summary>
    public enum PackIconEntypoKind { None, Cross }

    public class PackIconEntypo : Control
    {
        public static readonly DependencyProperty KindProperty = DependencyProperty.Register(nameof(Kind), typeof(PackIconEntypoKind), typeof(PackIconEntypo), new PropertyMetadata(PackIconEntypoKind.None));
        public PackIconEntypoKind Kind { get { return (PackIconEntypoKind)GetValue(KindProperty); } set { SetValue(KindProperty, value); } }

        public PackIconEntypo()
        {
            SetCurrentValue(WidthProperty, 16d);
            SetCurrentValue(HeightProperty, 16d);
            SetCurrentValue(FocusableProperty, false);
            var t = new ControlTemplate(typeof(PackIconEntypo));
            var b = new FrameworkElementFactory(typeof(Border));
            b.SetValue(Border.BackgroundProperty, new TemplateBindingExtension(BackgroundProperty));
            t.VisualTree = b;
            DefaultStyleKey = GetType();
            SetCurrentValue(TemplateProperty, t);
        }
    }
}
