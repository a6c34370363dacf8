' Test-only stand-ins for the WPF and MahApps names that 011's field framework (Mod_Fields, Mod_Save, Mod_PageSettings)
' and the master-data pages compiled here touch: WPF does not load under Mono. Plain classes that hold what the code sets
' and raise the events WPF raises when the code or the test changes a value (TextChanged, SelectionChanged, Toggled), so
' the handlers the pages hook run as in the program. Children/Items/Content/Child set Parent as WPF does; the logical tree
' is walked through them. XamlStandIn builds the pages' element trees from their .xaml into these types.
Imports System.Collections.ObjectModel
Imports System.Reflection

Namespace Global.System.Windows
    ''' <summary>
    ''' Visible is the first member and so the default value, which means every element starts
    ''' visible, as in WPF, unless the code sets Visibility.
    ''' </summary>
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum
    Public Enum TextTrimming
        None
        CharacterEllipsis
        WordEllipsis
    End Enum
    Public Enum TextWrapping
        WrapWithOverflow
        NoWrap
        Wrap
    End Enum
    Public Enum TextAlignment
        Left
        Right
        Center
        Justify
    End Enum
    Public Enum FontWeights
        Thin
        Light
        Normal
        Medium
        DemiBold
        SemiBold
        Bold
        ExtraBold
        Black
    End Enum

    Public Enum BaselineAlignment
        Top
        Center
        Bottom
        Baseline
    End Enum
    Public Enum GridUnitType
        Auto
        Pixel
        Star
    End Enum
    ''' <summary>
    ''' Both constructors keep nothing. A GridLength built from any value and unit type equals every
    ''' other one, and a column or row width or height cannot be read back.
    ''' </summary>
    Public Structure GridLength
        Public Sub New(v As Double, Optional t As GridUnitType = GridUnitType.Pixel)
        End Sub
    End Structure
    ''' <summary>
    ''' Neither constructor keeps the values, so margins, paddings and border thicknesses are
    ''' accepted but cannot be read back or compared.
    ''' </summary>
    Public Structure Thickness
        Public Sub New(a As Double)
        End Sub
        Public Sub New(l As Double, t As Double, r As Double, b As Double)
        End Sub
    End Structure
    Public Structure CornerRadius
        Public Sub New(r As Double)
        End Sub
    End Structure
    ''' <summary>
    ''' Handled, Source and OriginalSource are plain properties. Nothing here routes the event up
    ''' the tree, so setting Handled stops nothing, and Source stays Nothing unless the raiser sets
    ''' it.
    ''' </summary>
    Public Class RoutedEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
        Public Property OriginalSource As Object
        Public Property Source As Object
    End Class
    Public Class DependencyPropertyChangedEventArgs
        Public Property NewValue As Object
    End Class
    Public Class DependencyProperty
    End Class
    Public Class Style
    End Class
    ''' <summary>A binding's path (Page_EditTables sets it so), read as its text.</summary>
    Public Class PropertyPath
        ''' <summary>
        ''' The text is kept in a read-only field and set once by the constructor, so a path cannot
        ''' change after it is built.
        ''' </summary>
        Public ReadOnly Path As String
        Public Sub New(Path As String)
            Me.Path = Path
        End Sub
        ''' <summary>
        ''' The widening conversion lets a PropertyPath go wherever a String is expected without a
        ''' cast. For example, New PropertyPath("Name") assigned to Binding.Path, which is declared
        ''' As String, stores "Name".
        ''' </summary>
        Public Shared Widening Operator CType(p As PropertyPath) As String
            Return p.Path
        End Operator
    End Class
    ''' <summary>
    ''' The indexer of the inherited Dictionary adds missing keys, and Application.FindResource
    ''' relies on that to cache values. MergedDictionaries is only a list that nothing in this file
    ''' reads, so entries put there are never found by FindResource.
    ''' </summary>
    Public Class ResourceDictionary
        Inherits Dictionary(Of Object, Object)
        Public ReadOnly Property MergedDictionaries As New List(Of ResourceDictionary)
    End Class
    Public Structure Duration
        Public Sub New(t As TimeSpan)
        End Sub
    End Structure

    ''' <summary>
    ''' None of these three methods stores anything: SetValue and ClearValue discard their arguments
    ''' and GetValue returns Nothing for every property. Attached values such as Grid.Column or
    ''' ToolTipService delays set through them are therefore lost.
    ''' </summary>
    Public Class DependencyObject
        Public Sub ClearValue(p As Object)
        End Sub
        Public Sub SetValue(p As Object, v As Object)
        End Sub
        Public Function GetValue(p As Object) As Object
            Return Nothing
        End Function
    End Class

    Public Class UIElement
        Inherits DependencyObject
        ''' <summary>
        ''' This shared object is only there so that calls naming UIElement.OpacityProperty resolve.
        ''' BeginAnimation ignores it, so Opacity keeps whatever value the code last set.
        ''' </summary>
        Public Shared OpacityProperty As New DependencyProperty
        Public Property Visibility As Visibility
        ''' <summary>
        ''' IsEnabled and IsHitTestVisible start True and Opacity starts at 1, matching the values a
        ''' new WPF element has. Code that only reads them without setting them sees an enabled,
        ''' opaque element.
        ''' </summary>
        Public Property IsEnabled As Boolean = True
        Public Property Opacity As Double = 1
        Public Property IsHitTestVisible As Boolean = True
        ''' <summary>
        ''' Focus does not move or record focus anywhere; it reports success on every call, so code
        ''' that checks its result always takes the focused branch.
        ''' </summary>
        Public Function Focus() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The animation is dropped, so a value the code animates keeps its earlier value rather
        ''' than reaching the animation's target.
        ''' </summary>
        Public Sub BeginAnimation(p As Object, a As Object)
        End Sub
        ''' <summary>
        ''' These input events are declared so pages can hook them with Handles or AddHandler.
        ''' Nothing in this file raises them, so their handlers run only when something outside
        ''' raises them.
        ''' </summary>
        Public Event MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event MouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event MouseEnter(sender As Object, e As Input.MouseEventArgs)
        Public Event MouseLeave(sender As Object, e As Input.MouseEventArgs)
        Public Event PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        Public Event KeyDown(sender As Object, e As Input.KeyEventArgs)
        Public Event LostFocus(sender As Object, e As RoutedEventArgs)
        Public Event GotFocus(sender As Object, e As RoutedEventArgs)
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        ''' <summary>
        ''' Parent is a plain settable property. The Children and Items collections,
        ''' ContentControl.Content and Border.Child assign it when an element is added, and
        ''' LogicalTreeHelper and TreeHelper walk up through it.
        ''' </summary>
        Public Property Parent As Object
        Public Property Tag As Object
        Public Property Name As String
        Public Property Margin As Thickness
        ''' <summary>
        ''' Width and Height start as NaN and MaxWidth as positive infinity, the WPF values for
        ''' unset sizes, so code that tests Double.IsNaN(Width) sees an element with no fixed size.
        ''' </summary>
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property MinWidth As Double
        Public Property MaxWidth As Double = Double.PositiveInfinity
        Public Property ToolTip As Object
        Public Property DataContext As Object
        Public Property Style As Style
        Public Property Cursor As Object
        Public Property LayoutTransform As Object
        Public Property HorizontalAlignment As HorizontalAlignment
        Public Property VerticalAlignment As VerticalAlignment
        ''' <summary>
        ''' Each element gets its own empty ResourceDictionary, but FindResource below never looks
        ''' into it, so resources set here are only visible by reading Resources directly.
        ''' </summary>
        Public Property Resources As New ResourceDictionary
        ''' <summary>
        ''' Each element gets its own Dispatcher instance. All of them carry no state and pass work
        ''' to the same shared Dispatcherfolge, so it does not matter which element's Dispatcher is
        ''' used.
        ''' </summary>
        Public Property Dispatcher As New Threading.Dispatcher
        Public Function FindResource(key As Object) As Object
            ' The lookup skips the element's own Resources and its ancestors and goes straight to
            ' the application's dictionary, so a key resolves to the same cached object from any
            ' element.
            Return Application.Current.FindResource(key)
        End Function
        Public Function TryFindResource(key As Object) As Object
            ' This behaves exactly like FindResource: a missing key is created on demand rather
            ' than reported as Nothing, so callers that test the result for Nothing never take
            ' that branch.
            Return Application.Current.FindResource(key)
        End Function
        ''' <summary>As the XAML name scope: the element of that x:Name (the page's field of that name).</summary>
        Public Function FindName(name As String) As Object
            ' Reflection looks up an instance field, public or not, of the element's runtime type
            ' with exactly the given name. If there is no such field, the ?. operator makes the
            ' result Nothing rather than an error.
            Return [GetType]().GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)?.GetValue(Me)
        End Function
        Public Sub UpdateLayout()
        End Sub
        Public Event Initialized(sender As Object, e As EventArgs)
        Public Event Loaded(sender As Object, e As RoutedEventArgs)
        Public Event Unloaded(sender As Object, e As RoutedEventArgs)
        Public Event IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Public Event SizeChanged(sender As Object, e As EventArgs)
    End Class

    Public Class Window
        Inherits Controls.ContentControl
        Public Property Title As String
    End Class

    ''' <summary>The WPF message box: its text goes to Meldungen.</summary>
    Public Class MessageBox
        ''' <summary>
        ''' Caption is ignored and the return value is Nothing rather than a button result, so code
        ''' that compares the result with a specific answer never matches.
        ''' </summary>
        Public Shared Function Show(Text As String, Optional Caption As String = "") As Object
            Global.ValtaRel.Meldungen.Add(Text)
            Return Nothing
        End Function
    End Class

    Public Class Application
        ''' <summary>
        ''' Current is one shared instance created when the type is first used, so every resource
        ''' lookup in a test run goes through the same Resources dictionary unless a test replaces
        ''' Current.
        ''' </summary>
        Public Shared Property Current As New Application
        Public Property MainWindow As Window
        Public ReadOnly Property Resources As New ResourceDictionary
        ''' <summary>A resource of the program's dictionaries (brushes, colours, styles, sizes): a plain stand-in value.</summary>
        Public Function FindResource(key As Object) As Object
            ' The key is read with CStr, so it has to be a string. The prefix decides what is
            ' created: "Sizes_" gives the Double 12.0, "Template_" a ControlTemplate, "Color_" a
            ' default Color, and any other key a new SolidColorBrush. The value is stored on first
            ' use, so FindResource("Brush_X") returns the same brush object every time and
            ' reference comparisons between lookups hold.
            If Not Resources.ContainsKey(key) Then Resources(key) = If(CStr(key).StartsWith("Sizes_"), CObj(12.0), If(CStr(key).StartsWith("Template_"), New Controls.ControlTemplate, If(CStr(key).StartsWith("Color_"), CObj(New Media.Color), New Media.SolidColorBrush)))

            Return Resources(key)
        End Function
        Public Function TryFindResource(key As Object) As Object
            ' Because it delegates to FindResource, this never returns Nothing for a string key.
            Return FindResource(key)
        End Function
    End Class

    ''' <summary>The logical tree as WPF keeps it: an element's Children, Items, Content (or Child).</summary>
    Public Class LogicalTreeHelper
        ''' <summary>
        ''' The list holds the elements of the Children and Items collections first, then Content,
        ''' Child and Header. A collection contributes every element, whatever its type: for a
        ''' DataGrid the DataRowViews of its rows are included.
        ''' </summary>
        Public Shared Function GetChildren(o As Object) As IEnumerable
            Dim lst As New List(Of Object)
            For Each name In {"Children", "Items"}
                ' Taking the first property named "Items" from the list, rather than asking for
                ' one property by name, avoids an ambiguous lookup when a derived class shadows
                ' Items, as DataGrid does.
                Dim p = o.GetType().GetProperties().FirstOrDefault(Function(x) x.Name = name) ' the grid's Items shadows ItemsControl's
                If p IsNot Nothing AndAlso TypeOf p.GetValue(o) Is IEnumerable Then lst.AddRange(CType(p.GetValue(o), IEnumerable).Cast(Of Object))
            Next
            For Each name In {"Content", "Child", "Header"}
                ' Only DependencyObject values are kept, so a Content, Child or Header that is a
                ' string or a number is not treated as a child. A type without such a property
                ' gives Nothing through ?. and is skipped.
                Dim v = o.GetType().GetProperty(name)?.GetValue(o)
                If TypeOf v Is DependencyObject Then lst.Add(v)
            Next
            Return lst
        End Function
        Public Shared Function GetParent(o As Object) As DependencyObject
            ' Only a FrameworkElement has a Parent here, and the parent counts only if it is a
            ' DependencyObject. Anything else, including an element that was never added anywhere,
            ' returns Nothing and ends a walk up the tree.
            Return TryCast(TryCast(o, FrameworkElement)?.Parent, DependencyObject)
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Threading
    Public Class Dispatcher
        ''' <summary>
        ''' The returned object's Dispose does nothing, so a Using block around DisableProcessing
        ''' compiles and runs, but processing is not actually held back.
        ''' </summary>
        Public Function DisableProcessing() As DispatcherProcessingDisabled
            Return New DispatcherProcessingDisabled
        End Function
        Public Function InvokeAsync(a As Action, Optional p As DispatcherPriority = DispatcherPriority.Normal) As Object
            ' The action is not run here; it is passed to Dispatcherfolge.Einreihen and runs only
            ' when that queue is processed. The priority is ignored, and Nothing is returned
            ' instead of an operation, so callers cannot await or cancel it.
            Global.ValtaRel.Dispatcherfolge.Einreihen(a)
            Return Nothing
        End Function
        Public Sub Invoke(a As Action, Optional p As DispatcherPriority = DispatcherPriority.Normal)
            ' The action runs at once on the calling thread and the priority is ignored, so code
            ' after Invoke sees its effects, as it would after a WPF Invoke from the UI thread.
            a()
        End Sub
        Public Function Invoke(Of T)(f As Func(Of T)) As T
            Return f()
        End Function
        Public Function BeginInvoke(a As [Delegate], ParamArray args() As Object) As Object
            ' The delegate runs immediately and synchronously through DynamicInvoke, unlike a
            ' queued WPF BeginInvoke. An exception it throws reaches the caller wrapped in a
            ' TargetInvocationException.
            a.DynamicInvoke(args)
            Return Nothing
        End Function
    End Class
    Public Class DispatcherProcessingDisabled
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
    Public Enum DispatcherPriority
        Background
        Normal
        Render
        ContextIdle
        ApplicationIdle
    End Enum
    ''' <summary>A timer that never fires by itself: the tests run what its Tick would start.</summary>
    Public Class DispatcherTimer
        ''' <summary>
        ''' Interval and Tag are only stored. Start and Stop just switch IsEnabled, and nothing in
        ''' this file raises Tick, so handlers attached to Tick run only when a test calls them
        ''' itself.
        ''' </summary>
        Public Property Tag As Object
        Public Property Interval As TimeSpan
        Public Property IsEnabled As Boolean
        Public Event Tick As EventHandler
        Public Sub Start()
            IsEnabled = True
        End Sub
        Public Sub [Stop]()
            IsEnabled = False
        End Sub
    End Class
End Namespace

Namespace Global.System.Windows.Media
    Public Structure Color
        Public Shared Function FromRgb(r As Byte, g As Byte, b As Byte) As Color
            ' The channel values are discarded and a default Color is returned. The structure has
            ' no fields, so Equals, and therefore = below, is True for any two colours:
            ' FromRgb(255, 0, 0) = FromRgb(0, 0, 255) gives True.
            Return New Color
        End Function
        Public Shared Operator =(a As Color, b As Color) As Boolean
            Return a.Equals(b)
        End Operator
        Public Shared Operator <>(a As Color, b As Color) As Boolean
            Return Not a.Equals(b)
        End Operator
    End Structure
    Public Class Brush
        Inherits DependencyObject
    End Class
    Public Class SolidColorBrush
        Inherits Brush
        Public Shared ColorProperty As New DependencyProperty
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The colour argument is not kept, so the Color property of a brush built this way is
        ''' still the default.
        ''' </summary>
        Public Sub New(c As Color)
        End Sub
        Public Property Opacity As Double = 1
        Public Property Color As Color

        Public Sub BeginAnimation(p As Object, a As Object)
        End Sub
        Public Overrides Function ToString() As String
            ' The test is by reference. Only the exact object held in clsThememanager.White prints
            ' as white; every other brush, even one built from a white colour, prints "#FF000000".
            ' Code that compares ToString results can therefore tell only that one brush apart.
            Return If(Me Is Global.ValtaRel.clsThememanager.White, "#FFFFFFFF", "#FF000000")
        End Function
    End Class
    Public Class LinearGradientBrush
        Inherits Brush
    End Class
    Public Class GradientStop
        Public Property Color As Color
        Public Property Offset As Double
    End Class

    Public Class BrushConverter
        Public Function ConvertFrom(o As Object) As Object
            ' Each call returns a new default brush, whatever the input, so two conversions of the
            ' same string are different objects.
            Return New SolidColorBrush
        End Function
        Public Function ConvertFromString(s As String) As Object
            Return New SolidColorBrush
        End Function
    End Class
    Public Class ColorConverter
        Public Function ConvertFrom(o As Object) As Object
            ' Returns the default Color for every input; combined with Color's equality, every
            ' converted colour compares equal.
            Return New Color
        End Function
    End Class
    Public Class Brushes
        ''' <summary>
        ''' Each of these is created once, when the type is first used, so Brushes.Transparent is
        ''' the same object on every read and reference comparisons with it hold.
        ''' </summary>
        Public Shared ReadOnly Property LightGray As New SolidColorBrush
        Public Shared ReadOnly Property Transparent As New SolidColorBrush
    End Class
    Public Class ScaleTransform

        Public Sub New(x As Double, y As Double)
            ' Unlike most types here, ScaleTransform keeps its factors, so code that reads back
            ' ScaleX or ScaleY sees the values it passed to the constructor.
            ScaleX = x : ScaleY = y
        End Sub
        Public Property ScaleX As Double
        Public Property ScaleY As Double
    End Class
    Public Class FontFamily
        Public Sub New(Name As String)
        End Sub
    End Class
    Public Class VisualTreeHelper
        ''' <summary>
        ''' The visual tree is mapped onto the logical tree, so walks written against
        ''' VisualTreeHelper cross the same Parent links as LogicalTreeHelper.
        ''' </summary>
        Public Shared Function GetParent(o As Object) As DependencyObject
            Return LogicalTreeHelper.GetParent(o)
        End Function
        Public Shared Function GetChildrenCount(o As DependencyObject) As Integer
            ' The count includes every entry GetChildren yields, including non-element entries
            ' such as DataRowViews of a grid.
            Return LogicalTreeHelper.GetChildren(o).Cast(Of Object).Count
        End Function
        Public Shared Function GetChild(o As DependencyObject, i As Integer) As DependencyObject
            ' The child list is rebuilt on each call. An index past the end throws from ElementAt,
            ' and an entry that is not a DependencyObject comes back as Nothing.
            Return TryCast(LogicalTreeHelper.GetChildren(o).Cast(Of Object).ElementAt(i), DependencyObject)
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Media.Effects
    Public Enum RenderingBias
        Performance
        Quality
    End Enum
    Public Class DropShadowEffect
        Public Property BlurRadius As Double
        Public Property ShadowDepth As Double
        Public Property Color As Object
        Public Property RenderingBias As RenderingBias
    End Class
End Namespace

Namespace Global.System.Windows.Media.Imaging
    Public Class BitmapImage
        Public Sub New()
        End Sub
        Public Sub New(u As Uri)
        End Sub
    End Class
End Namespace

Namespace Global.System.Windows.Media.Animation
    Public Enum EasingMode
        EaseIn
        EaseOut
        EaseInOut
    End Enum
    Public Class BackEase
        Public Property EasingMode As EasingMode
    End Class
    Public Class AnimationBase
        Public Property Duration As Duration
        Public Property AutoReverse As Boolean
        Public Property EasingFunction As Object
    End Class
    Public Class DoubleAnimation
        Inherits AnimationBase
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Neither argument is kept: From and To stay Nothing. That has no effect, because
        ''' BeginAnimation discards every animation anyway.
        ''' </summary>
        Public Sub New(Value As Double, Duration As TimeSpan)
        End Sub
        Public Property From As Double?
        Public Property [To] As Double?
    End Class
    Public Class ColorAnimation
        Inherits AnimationBase
        Public Property From As Color?
        Public Property [To] As Color?
    End Class
End Namespace

Namespace Global.System.Windows.Documents

    Public Class Run
        Public Sub New(Optional t As String = "")
            ' Text starts as the given string, which defaults to empty, so New Run() has Text ""
            ' rather than Nothing.
            Text = t
        End Sub
        Public Property Text As String
        Public Property FontSize As Double
        Public Property FontWeight As FontWeights
        Public Property BaselineAlignment As BaselineAlignment
        Public Property Foreground As Object
    End Class
    Public Class InlineCollection
        Inherits List(Of Run)
        Public ReadOnly Property FirstInline As Run
            Get
                ' Index 0 requires at least one run; on an empty collection this throws
                ' ArgumentOutOfRangeException.
                Return Me(0)
            End Get
        End Property
        Public ReadOnly Property LastInline As Run
            Get
                ' Count - 1 is -1 on an empty collection, so this also needs at least one run.
                ' With a single run, FirstInline and LastInline are the same object.
                Return Me(Count - 1)
            End Get
        End Property
    End Class
End Namespace

Namespace Global.System.Windows.Markup
    Public Interface IComponentConnector
        Sub InitializeComponent()
    End Interface
End Namespace

Namespace Global.System.Windows.Navigation

    Public Class NavigationService
        ''' <summary>
        ''' Each Page gets its own NavigationService whose Source starts as this fixed relative Uri,
        ''' so every page reports the same address unless the code sets Source.
        ''' </summary>
        Public Property Source As New Uri("/ValtaRel;component/Page.xaml", UriKind.Relative)
    End Class
End Namespace

Namespace Global.System.Windows.Data
    Public Class Binding
        Public Sub New()
        End Sub
        Public Sub New(Path As String)
            ' The constructor and the Path property both store the text as a plain string; nothing
            ' is resolved against a data context.
            Me.Path = Path
        End Sub
        Public Property Path As String
        Public Property StringFormat As String
    End Class
End Namespace

Namespace Global.System.Windows.Input

    Public Class MouseEventArgs : Inherits RoutedEventArgs : End Class
    ''' <summary>
    ''' ClickCount is a plain property. A handler that checks for a double click sees 2 only when
    ''' the test sets it so.
    ''' </summary>
    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs
        Public Property ClickCount As Integer
    End Class
    Public Enum Key
        None
        Tab
        Enter
        Escape
    End Enum
    Public Class KeyEventArgs
        Inherits RoutedEventArgs
        Public Property Key As Key
    End Class
    Public Class Cursors
        ''' <summary>
        ''' Hand is one shared object, so reference comparisons of Cursor against Cursors.Hand hold.
        ''' </summary>
        Public Shared ReadOnly Property Hand As New Object
    End Class
End Namespace

Namespace Global.System.Windows.Controls
    ''' <summary>Children/Items: adding sets the element's Parent (its logical parent).</summary>
    Public Class UIElementCollection
        Inherits Collection(Of Object)
        ''' <summary>
        ''' Owner is what each added FrameworkElement gets as its Parent. Panel and ItemsControl
        ''' pass themselves when they create their collection.
        ''' </summary>
        Private ReadOnly Owner As Object
        Public Sub New(Owner As Object)
            Me.Owner = Owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            ' Collection(Of T) routes both Add and Insert through InsertItem, so either way of
            ' adding sets Parent. Removing an item leaves its Parent as it was, and items that are
            ' not FrameworkElements are stored without a parent.
            If TypeOf item Is FrameworkElement Then CType(item, FrameworkElement).Parent = Owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class SelectionChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class TextChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class ControlTemplate : End Class
    Public Class ToolTipService
        Public Shared InitialShowDelayProperty As New DependencyProperty
    End Class
    Public Class ColumnDefinition
        Public Property Width As GridLength
    End Class
    Public Class RowDefinition
        Public Property Height As GridLength
    End Class
    Public Class ColumnDefinitionCollection : Inherits List(Of ColumnDefinition) : End Class
    Public Class RowDefinitionCollection : Inherits List(Of RowDefinition) : End Class

    Public Class Control
        Inherits FrameworkElement
        ''' <summary>
        ''' Like the other shared DependencyProperty fields, this one only lets SetValue or
        ''' ClearValue calls on Background compile. Those calls store nothing, so the Background
        ''' property below keeps its own value.
        ''' </summary>
        Public Shared BackgroundProperty As New DependencyProperty

        Public Property Background As Object
        Public Property Foreground As Object
        Public Property BorderBrush As Object
        Public Property BorderThickness As Thickness
        Public Property FontSize As Double
        Public Property FontWeight As FontWeights
        Public Property Padding As Thickness
        Public Property Template As Object
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public Property Background As Object
        ''' <summary>
        ''' The initializer passes Me, so every panel owns its own collection and becomes the Parent
        ''' of whatever is added to it.
        ''' </summary>
        Public ReadOnly Property Children As New UIElementCollection(Me)
    End Class
    Public Enum Orientation
        Horizontal
        Vertical
    End Enum
    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation = Orientation.Vertical
        Public Sub BeginInit()
        End Sub
        Public Sub EndInit()
        End Sub
    End Class
    Public Class VirtualizingStackPanel : Inherits StackPanel : End Class
    Public Class WrapPanel : Inherits Panel : End Class
    Public Class DockPanel : Inherits Panel : End Class
    Public Class Grid
        Inherits Panel
        ''' <summary>
        ''' These exist so that calls such as SetValue(Grid.ColumnProperty, 2) compile.
        ''' DependencyObject discards the value, so a child's column, row or span cannot be read
        ''' back.
        ''' </summary>
        Public Shared ColumnProperty As New DependencyProperty, RowProperty As New DependencyProperty, ColumnSpanProperty As New DependencyProperty
        ''' <summary>
        ''' The definition lists keep what is added, but GridLength keeps no values, so only the
        ''' number of columns and rows can be checked.
        ''' </summary>
        Public ReadOnly Property ColumnDefinitions As New ColumnDefinitionCollection
        Public ReadOnly Property RowDefinitions As New RowDefinitionCollection
    End Class

    Public Class ContentControl
        Inherits Control
        Private _Content As Object
        Public Property Content As Object
            Get
                Return _Content
            End Get
            Set(value As Object)
                _Content = value
                ' Only the newly assigned content gets this control as its Parent. Content that is
                ' replaced keeps its old Parent, and a string or other non-element content has
                ' none.
                If TypeOf value Is FrameworkElement Then CType(value, FrameworkElement).Parent = Me
            End Set
        End Property
    End Class
    Public Class UserControl : Inherits ContentControl : End Class
    Public Class Page
        Inherits UserControl
        Public Property Title As String
        ''' <summary>The address the page was opened with (the lock screen closes it by it).</summary>
        Public Property NavigationService As New Navigation.NavigationService
    End Class
    Public Class ScrollViewer : Inherits ContentControl : End Class
    Public Class Label : Inherits ContentControl : End Class
    Public Class ToolTip : Inherits ContentControl : End Class
    Public Class Button
        Inherits ContentControl
        Public Event Click(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class HeaderedContentControl
        Inherits ContentControl
        Public Property Header As Object
    End Class
    Public Class TabItem : Inherits HeaderedContentControl : End Class
    ''' <summary>Setting IsExpanded raises Expanded or Collapsed when it changes, as WPF does.</summary>
    Public Class Expander
        Inherits HeaderedContentControl
        ''' <summary>
        ''' The backing field starts False, so setting IsExpanded to False on a new expander raises
        ''' nothing; the first True raises Expanded.
        ''' </summary>
        Private _IsExpanded As Boolean
        Public Property IsExpanded As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(value As Boolean)
                If value = _IsExpanded Then Exit Property
                _IsExpanded = value
                If value Then RaiseEvent Expanded(Me, New RoutedEventArgs) Else RaiseEvent Collapsed(Me, New RoutedEventArgs)
            End Set
        End Property
        Public Event Expanded(sender As Object, e As RoutedEventArgs)
        Public Event Collapsed(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class GroupBox : Inherits HeaderedContentControl : End Class
    Public Class Separator : Inherits Control : End Class
    Public Class GridSplitter
        Inherits Control
        ''' <summary>
        ''' The Shadows declarations hide UIElement's events of the same names. Handlers hooked on a
        ''' GridSplitter attach to these events, not to the ones in UIElement.
        ''' </summary>
        Public Shadows Event PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        Public Shadows Event MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
    End Class

    Public Class Border
        Inherits FrameworkElement
        Public Property Background As Object
        Public Property BorderBrush As Object
        Public Property CornerRadius As CornerRadius
        Public Property Padding As Thickness
        Public Property BorderThickness As Thickness
        Public Property Effect As Object
        Private _Child As Object
        Public Property Child As Object
            Get
                Return _Child
            End Get
            Set(value As Object)
                _Child = value
                ' As with ContentControl.Content, the new child's Parent points at the border, so
                ' tree walks from inside a card reach the border and what lies above it.
                If TypeOf value Is FrameworkElement Then CType(value, FrameworkElement).Parent = Me
            End Set
        End Property
    End Class
    Public Class Image
        Inherits FrameworkElement
        Public Property Source As Object
    End Class
    Public Class TextBlock
        Inherits FrameworkElement
        ''' <summary>
        ''' Text is a plain property that raises no event, unlike TextBox.Text.
        ''' </summary>
        Public Property Text As String
        Public Property Foreground As Object
        Public Property Background As Object
        Public Property FontSize As Double
        Public Property FontWeight As FontWeights
        Public Property TextTrimming As TextTrimming
        Public Property TextWrapping As TextWrapping
        Public Property TextAlignment As TextAlignment
        Public Property FontFamily As Object
        Public ReadOnly Property Inlines As New Documents.InlineCollection
    End Class

    ''' <summary>Setting Text raises TextChanged when it changes, as WPF does for code and typing alike.</summary>
    Public Class TextBox
        Inherits Control
        ''' <summary>
        ''' The backing field starts as "" and is never Nothing, because the setter stores If(value,
        ''' ""). Setting Nothing on an empty box therefore raises no TextChanged, while setting "a"
        ''' then Nothing raises it twice.
        ''' </summary>
        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                If If(value, "") = _Text Then Exit Property
                _Text = If(value, "")
                RaiseEvent TextChanged(Me, New TextChangedEventArgs)
            End Set
        End Property
        Public Property IsReadOnly As Boolean
        Public Property MaxLength As Integer
        Public Event TextChanged(sender As Object, e As TextChangedEventArgs)
    End Class
    Public Class PasswordBox
        Inherits Control
        ''' <summary>
        ''' Password raises no change event, so code that reacts to typing in a PasswordBox does not
        ''' run when a test sets it.
        ''' </summary>
        Public Property Password As String = ""
    End Class

    ''' <summary>SelectedDate raises SelectedDateChanged; Text shows the date as the culture writes it (and sets it).</summary>
    Public Class DatePicker
        Inherits Control
        ''' <summary>
        ''' Nullable.Equals treats two Nothing values as equal and compares dates by value, so
        ''' setting the same date again, or Nothing on an empty picker, raises no
        ''' SelectedDateChanged.
        ''' </summary>
        Private _SelectedDate As Date?
        Public Property SelectedDate As Date?
            Get
                Return _SelectedDate
            End Get
            Set(value As Date?)
                If Nullable.Equals(value, _SelectedDate) Then Exit Property
                _SelectedDate = value
                RaiseEvent SelectedDateChanged(Me, New SelectionChangedEventArgs)
            End Set
        End Property
        Public Property Text As String
            Get
                ' ToShortDateString uses the current culture, so the text depends on the culture
                ' the tests run under.
                Return If(_SelectedDate.HasValue, _SelectedDate.Value.ToShortDateString, "")
            End Get
            Set(value As String)
                ' IsDate and CDate parse with the current culture. Text that is not a date sets
                ' SelectedDate to Nothing, which raises SelectedDateChanged if a date was selected
                ' before, so typing something invalid clears the picker.
                SelectedDate = If(IsDate(value), CDate(value), New Date?)
            End Set
        End Property
        Public Event SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class

    Public Class ItemsControl
        Inherits Control
        ''' <summary>
        ''' Items is an owner-aware collection, so elements added to a menu or list get the control
        ''' as their Parent, which ContainerFromElement then relies on.
        ''' </summary>
        Public ReadOnly Property Items As New UIElementCollection(Me)
        Public Property ItemsSource As Object
        Public Property DisplayMemberPath As String
        Public Shared Function ContainerFromElement(c As ItemsControl, element As DependencyObject) As DependencyObject
            Dim e As Object = element
            ' The walk starts at the element itself and climbs through Parent until it reaches c
            ' or something that is not a FrameworkElement. The first node found directly in
            ' c.Items is returned. For example, a TextBlock inside a StackPanel that was added to
            ' c.Items returns that StackPanel; c itself, or an element outside c, gives Nothing.
            Do While TypeOf e Is FrameworkElement AndAlso e IsNot c
                If c.Items.Contains(e) Then Return e
                e = CType(e, FrameworkElement).Parent
            Loop
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Items (or ItemsSource rows as DataRowViews); SelectedIndex, SelectedItem and SelectedValue (SelectedValuePath of
    ''' the selected row) follow each other, and a change raises SelectionChanged.
    ''' </summary>
    Public Class Selector
        Inherits ItemsControl
        ''' <summary>
        ''' -1 means nothing is selected. It is the start value, so a new selector reports no
        ''' SelectedItem and raises SelectionChanged on its first real selection.
        ''' </summary>
        Private _SelectedIndex As Integer = -1
        Public Property SelectedValuePath As String
        Public ReadOnly Property SelectedItems As New List(Of Object)
        Public Function Liste() As IList
            ' The rows come from ItemsSource when it is set, and from Items otherwise. A DataTable
            ' is read through its DefaultView, so the rows are DataRowViews. Any other ItemsSource
            ' must be an IList, or the cast throws.
            If ItemsSource Is Nothing Then Return Items
            If TypeOf ItemsSource Is DataTable Then Return CType(ItemsSource, DataTable).DefaultView
            Return CType(ItemsSource, IList)
        End Function
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                ' Setting the current index again raises nothing. A new index must be -1 or within
                ' Liste(): Liste()(value) throws for an index past the end, while negative values
                ' just clear SelectedItems.
                If value = _SelectedIndex Then Exit Property
                _SelectedIndex = value
                SelectedItems.Clear()
                If value >= 0 Then SelectedItems.Add(Liste()(value))
                ' OriginalSource is set to the selector, so handlers that ignore events bubbling
                ' from inner controls by checking OriginalSource accept this one.
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs With {.OriginalSource = Me})
            End Set
        End Property
        Public Property SelectedItem As Object
            Get
                ' The index is checked against the current row count, so after rows are removed
                ' the getter returns Nothing rather than throwing, even though SelectedIndex still
                ' holds the old number.
                Return If(_SelectedIndex < 0 OrElse _SelectedIndex >= Liste().Count, Nothing, Liste()(_SelectedIndex))
            End Get
            Set(value As Object)
                ' IndexOf returns -1 for an item that is not in the list, so assigning an unknown
                ' item, or Nothing, clears the selection.
                SelectedIndex = Liste().IndexOf(value)
            End Set
        End Property
        Public Property SelectedValue As Object
            Get
                Dim r = TryCast(SelectedItem, DataRowView)
                ' The value is a column of a DataRowView only when SelectedValuePath is set;
                ' otherwise it is the selected item itself. With no selection this gives Nothing.
                Return If(r Is Nothing OrElse Len(SelectedValuePath) = 0, SelectedItem, r(SelectedValuePath))
            End Get
            Set(value As Object)
                Dim l = Liste()
                For i = 0 To l.Count - 1
                    Dim r = TryCast(l(i), DataRowView)
                    ' Rows are compared by their string forms, so the Integer 7 and the string "7"
                    ' both select a row whose ID column holds 7. Nothing becomes "", which matches
                    ' the first row whose key is DBNull, because DBNull's ToString is empty. The
                    ' first match wins.
                    If Object.Equals(If(r Is Nothing OrElse Len(SelectedValuePath) = 0, l(i), r(SelectedValuePath)).ToString, If(value, "").ToString) Then SelectedIndex = i : Exit Property
                Next
                ' When no row matches, the selection is cleared. SelectionChanged is raised only
                ' if something was selected before.
                SelectedIndex = -1
            End Set
        End Property
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
    Public Class ComboBox
        Inherits Selector
        Private _Text As String = ""
        ''' <summary>The shown text: the selected entry's (DisplayMemberPath) while one is selected, else what was typed.</summary>
        Public Property Text As String
            Get
                Dim r = TryCast(SelectedItem, DataRowView)
                ' CStr is applied to the column named by DisplayMemberPath. For example, selecting
                ' a row whose Name is "Bern", with DisplayMemberPath "Name", makes Text "Bern"
                ' whatever was set before.
                If r IsNot Nothing AndAlso Len(DisplayMemberPath) > 0 Then Return CStr(r(DisplayMemberPath))
                Return If(SelectedItem Is Nothing, _Text, SelectedItem.ToString)
            End Get
            Set(value As String)
                ' The setter only stores the typed text; it does not select a matching entry. The
                ' stored text shows again once the selection is cleared.
                _Text = If(value, "")
            End Set
        End Property
        Public Property IsEditable As Boolean
        Public Property IsDropDownOpen As Boolean
    End Class
    Public Class TabControl
        Inherits Selector
    End Class
    Public Class MenuItem
        Inherits ItemsControl
        Public Property Header As Object
        Public Property IsChecked As Boolean

        Public Property Icon As Object
        Public Event Click(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class ContextMenu
        Inherits ItemsControl
        Public Property IsOpen As Boolean
    End Class
    ''' <summary>The grid of a page (UC_Flexi's DGMain, UC_EditTableValues' list): its rows as DataRowViews of ItemsSource,
    ''' the columns its code adds.</summary>
    Public Class DataGrid
        Inherits Selector
        ''' <summary>
        ''' Shadows hides ItemsControl.Items, so grid.Items is the list of rows from ItemsSource, or
        ''' the hidden Items collection when ItemsSource is Nothing. Items.Count gives the number of
        ''' rows the grid shows.
        ''' </summary>
        Public Shadows ReadOnly Property Items As IList
            Get
                Return Liste()
            End Get
        End Property
        Public ReadOnly Property Columns As New List(Of DataGridColumn)
        Public Property HeadersVisibility As DataGridHeadersVisibility
        Public Property ColumnHeaderHeight As Double
        Public Property CanUserAddRows As Boolean
        Public Property CanUserResizeRows As Boolean
        Public Property AutoGenerateColumns As Boolean
        Public Property IsReadOnly As Boolean
        Public Property VerticalScrollBarVisibility As ScrollBarVisibility
        Public Property HorizontalScrollBarVisibility As ScrollBarVisibility
        ''' <summary>
        ''' Every grid gets its own generator, and every lookup through it returns Nothing, so code
        ''' that searches for row or cell containers finds none.
        ''' </summary>
        Public ReadOnly Property ItemContainerGenerator As New ItemContainerGenerator
        ''' <summary>
        ''' ScrollIntoView and BeginEdit do nothing; they exist so the pages' calls compile and run.
        ''' </summary>
        Public Sub ScrollIntoView(a As Object, Optional b As Object = Nothing)
        End Sub
        Public Sub UnselectAll()
            ' UnselectAll goes through the SelectedIndex setter, so it raises SelectionChanged
            ' only when a row was selected.
            SelectedIndex = -1
        End Sub
        Public Sub BeginEdit()
        End Sub
        Public Event KeyUp(sender As Object, e As Input.KeyEventArgs)
        Public Event MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
    End Class
    Public Enum DataGridHeadersVisibility
        All
        Column
        None
    End Enum
    Public Enum ScrollBarVisibility
        Disabled
        Auto
        Hidden
        Visible
    End Enum
    ''' <summary>The row and cell containers: the stand-in grid makes none.</summary>
    Public Class ItemContainerGenerator
        Public Function ContainerFromItem(item As Object) As DependencyObject
            Return Nothing
        End Function
        Public Function ContainerFromIndex(index As Integer) As DependencyObject
            Return Nothing
        End Function
    End Class
    Public Class DataGridRow : Inherits Control : End Class
    Public Class DataGridCell : Inherits Control : End Class
    Public Class DataGridCellsPresenter
        Inherits ItemsControl
        Public ReadOnly Property ItemContainerGenerator As New ItemContainerGenerator
    End Class
    Public Class DataGridColumn
        Public Property Header As Object
        Public Property Width As Double
        Public Property IsReadOnly As Boolean
        Public Property CellStyle As Object
    End Class
    Public Class DataGridTextColumn
        Inherits DataGridColumn
        Public Property Binding As Data.Binding
    End Class
    Public Class DataGridComboBoxColumn
        Inherits DataGridColumn
        Public Property EditingElementStyle As Object
        Public Property ItemsSource As Object
        Public Property SelectedValueBinding As Object
        Public Property DisplayMemberPath As String
        Public Property SelectedValuePath As String
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls
    Public Class MetroWindow : Inherits Window : End Class
    Public Class MetroTabItem : Inherits TabItem : End Class
    Public Class MetroAnimatedTabControl : Inherits TabControl : End Class
    Public Class MetroAnimatedSingleRowTabControl : Inherits TabControl : End Class
    ''' <summary>The badge a tab's header gets (MarkSearchFields' search mark).</summary>
    Public Class Badged
        Inherits FrameworkElement
        Public Property Badge As Object
        Public Property BadgeBackground As Object
        Public Property BadgeFontSize As Double
        Public Property BadgeFontWeight As FontWeights
    End Class
    ''' <summary>The first ancestor of a type in the logical tree.</summary>
    Public Class TreeHelper
        ''' <summary>
        ''' The search starts at o's parent, not at o itself, and stops at the first ancestor of
        ''' type T. If the top of the tree is reached first, it returns Nothing.
        ''' </summary>
        Public Shared Function TryFindParent(Of T As Class)(o As Object) As T
            Dim p = LogicalTreeHelper.GetParent(o)
            Do Until p Is Nothing OrElse TypeOf p Is T
                p = LogicalTreeHelper.GetParent(p)
            Loop
            Return TryCast(p, T)
        End Function
    End Class
    ''' <summary>The attached header properties of an Expander (UC_UrlaubUeberstunden's cards).</summary>
    Public Class HeaderedControlHelper
        ''' <summary>
        ''' In Visual Basic, As New on several names in one declaration creates a separate object
        ''' for each, so the three header properties are distinct objects.
        ''' </summary>
        Public Shared HeaderFontWeightProperty, HeaderForegroundProperty, HeaderBackgroundProperty As New DependencyProperty
    End Class
    Public Class MetroProgressBar
        Inherits Control
        Public Property Value As Double
        Public Property Maximum As Double
    End Class

    Public Class DropDownButton
        Inherits ItemsControl
        Public Property Content As Object
        Public Event Click(sender As Object, e As RoutedEventArgs)
    End Class
    ''' <summary>IsOn raises Toggled when it changes.</summary>
    Public Class ToggleSwitch
        Inherits Control
        ''' <summary>
        ''' Like Expander.IsExpanded, the switch starts off and raises Toggled only on an actual
        ''' change, so setting IsOn to False on a new switch runs no handler.
        ''' </summary>
        Private _IsOn As Boolean
        Public Property IsOn As Boolean
            Get
                Return _IsOn
            End Get
            Set(value As Boolean)
                If value = _IsOn Then Exit Property
                _IsOn = value
                RaiseEvent Toggled(Me, New RoutedEventArgs)
            End Set
        End Property
        Public Event Toggled(sender As Object, e As RoutedEventArgs)
    End Class
End Namespace

Namespace Global.LiveCharts
    Public Class SeriesCollection : Inherits List(Of Object) : End Class
    Public Class ChartValues(Of T) : Inherits List(Of T) : End Class
    Public Enum LegendLocation
        None
        Top
        Bottom
        Left
        Right
    End Enum
End Namespace

Namespace Global.LiveCharts.Wpf
    Public Class LineSeries
        Public Property Title As String
        Public Property DataLabels As Boolean
        Public Property Values As Object
        Public Property Stroke As Object
        Public Property Fill As Object
    End Class
    Public Class ColumnSeries
        Inherits LineSeries
        Public Property StrokeThickness As Double
    End Class
    Public Class ScatterSeries
        Inherits LineSeries
    End Class
    Public Class StepLineSeries
        Inherits LineSeries
    End Class
    Public Class Axis
        Public Property Labels As Object
        Public Property LabelFormatter As Func(Of Double, String)
    End Class
    Public Class CartesianChart
        Inherits FrameworkElement
        ''' <summary>
        ''' Series can be replaced as a whole, while AxisX and AxisY are fixed lists filled by
        ''' adding; PieChart inherits all three from CartesianChart.
        ''' </summary>
        Public Property Series As New SeriesCollection
        Public ReadOnly Property AxisX As New List(Of Axis)
        Public ReadOnly Property AxisY As New List(Of Axis)
    End Class
    Public Class PieChart : Inherits CartesianChart : End Class
    Public Class PieSeries : Inherits LineSeries : End Class
End Namespace

Namespace Global.MahApps.Metro.Controls.Dialogs
    Public Enum MessageDialogResult
        ''' <summary>
        ''' The numeric values follow MahApps' MessageDialogResult, so code that casts the result to
        ''' an Integer sees the same numbers.
        ''' </summary>
        Canceled = -1
        Negative = 0
        Affirmative = 1
        FirstAuxiliary = 2
        SecondAuxiliary = 3
    End Enum
    Public Enum MessageDialogStyle
        Affirmative
        AffirmativeAndNegative
        AffirmativeAndNegativeAndSingleAuxiliary
        AffirmativeAndNegativeAndDoubleAuxiliary
    End Enum
    Public Class MetroDialogSettings
        Public Property AffirmativeButtonText As String
        Public Property NegativeButtonText As String
        Public Property FirstAuxiliaryButtonText As String
        Public Property SecondAuxiliaryButtonText As String
        Public Property DefaultButtonFocus As MessageDialogResult
        Public Property AnimateShow As Boolean
        Public Property AnimateHide As Boolean
    End Class
    ''' <summary>The message dialogs: the text goes to Meldungen, the answer comes from Antworten (empty: the first button).</summary>
    Public Class DialogManager
        Public Shared Function ShowMessageAsync(w As Object, Title As String, Text As String, Optional s As MessageDialogStyle = MessageDialogStyle.Affirmative, Optional d As MetroDialogSettings = Nothing) As Task(Of MessageDialogResult)
            ' Every dialog's text is added to Meldungen first, so a test can check the messages in
            ' order. The title, window, style and settings are ignored.
            Global.ValtaRel.Meldungen.Add(Text)
            ' The next Boolean is dequeued from Antworten, so a test queues one answer per dialog
            ' in the order the dialogs appear. True gives Affirmative and False gives Negative;
            ' Canceled and the auxiliary results never occur.
            Dim Ja = If(Global.ValtaRel.Antworten.Count > 0, Global.ValtaRel.Antworten.Dequeue(), True)
            ' Task.FromResult returns a task that has already completed, so code after an Await on
            ' the dialog continues at once, in the same call.
            Return Task.FromResult(If(Ja, MessageDialogResult.Affirmative, MessageDialogResult.Negative))
        End Function
    End Class
End Namespace

Namespace Global.cyneren.base
    ''' <summary>003's colour helper takes WPF brushes (PresentationCore there); the pages' calls get the brush back.</summary>
    Public Class Colors

        Public Shared Function GetReverseColor(backBrush As Object, Optional dblBrightness As Double = 0.55) As Object
            ' The brightness argument is ignored and the same brush object comes back, so a text
            ' colour chosen this way equals the background passed in.
            Return backBrush
        End Function
        Public Shared Function GetAuftragsColors(Status As String, Optional ClientID As Long = 0, Optional Conn_SQL As Object = Nothing) As Object
            ' Each call returns a new default brush whatever the status, client or connection, so
            ' no database is touched.
            Return New System.Windows.Media.SolidColorBrush
        End Function
        ''' <summary>As 003's: an Access colour number (0x00BBGGRR) as "#RRGGBB" (003's class can't load here: its brushes).</summary>
        Public Shared Function GetHexFromAccess(accessColor As Integer) As String
            ' FromOle reads the number with red in the lowest byte. For example, 255 (0x0000FF)
            ' gives red and "#FF0000", while 0xFF0000 gives blue and "#0000FF". The "X2" format
            ' always writes two upper-case hex digits per channel.
            Dim c = System.Drawing.ColorTranslator.FromOle(accessColor)
            Return "#" & c.R.ToString("X2") & c.G.ToString("X2") & c.B.ToString("X2")
        End Function
    End Class
End Namespace
