' Test-only stand-ins for the WPF and MahApps names that 011's operations pages (compiled into this project)
' touch: WPF does not load under Mono. Plain classes that hold what the code sets; a field is a StackPanel
' holding its UC_TextblockTitle (the tblSQLBuColumn ID) and its input UserControl, whose Content panel holds
' the inner control, as on the pages. Nothing here is drawn.
Imports System.Collections.ObjectModel

Namespace Global.System.Windows
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum
    Public Enum FontWeights
        Normal
        SemiBold
        Bold
    End Enum
    ''' <summary>
    ''' The constructor keeps nothing it is given, so every CornerRadius equals the default value
    ''' whatever radius was passed; the same holds for Thickness, GridLength and Duration below.
    ''' </summary>
    Public Structure CornerRadius
        Public Sub New(r As Double)
        End Sub
    End Structure
    Public Enum TextWrapping
        NoWrap
        Wrap
    End Enum
    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum
    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class
    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum
    Public Class DependencyPropertyChangedEventArgs
        Public Property NewValue As Object
    End Class
    ''' <summary>
    ''' Both constructors discard their arguments: a Margin or Padding set from these compares equal
    ''' to New Thickness(), so a check on spacing cannot tell one value from another.
    ''' </summary>
    Public Structure Thickness
        Public Sub New(l As Double, t As Double, r As Double, b As Double)
        End Sub
        Public Sub New(a As Double)
        End Sub
    End Structure
    Public Enum GridUnitType
        Auto
        Pixel
        Star
    End Enum
    Public Structure GridLength
        Public Sub New(v As Double, Optional t As GridUnitType = GridUnitType.Pixel)
        End Sub
    End Structure
    ''' <summary>
    ''' SetValue and ClearValue store nothing, so a property set through a DependencyProperty key is
    ''' not read back through the matching CLR property.
    ''' </summary>
    Public Class DependencyObject
        Public Sub SetValue(p As Object, v As Object)
        End Sub
        Public Sub ClearValue(p As Object)
        End Sub
    End Class
    ''' <summary>
    ''' Opacity starts at 1 and BeginAnimation does nothing, so an opacity animation leaves Opacity
    ''' at whatever was last assigned directly.
    ''' </summary>
    Public Class UIElement
        Inherits DependencyObject
        Public Shared OpacityProperty As Object
        Public Property Opacity As Double = 1
        Public Sub BeginAnimation(p As Object, a As Object)
        End Sub
    End Class
    ''' <summary>The logical tree as WPF walks it: a panel's Children, an items control's Items, a content control's
    ''' Content, a border's Child.</summary>
    Public Class LogicalTreeHelper
        ''' <summary>
        ''' The checks run in order: Panel, then ItemsControl, then ContentControl or Border. An
        ''' object that matches none, or whose Content or Child is Nothing, yields an empty array,
        ''' never Nothing, so a recursive walk can always loop over the result. For a field, the
        ''' StackPanel gives its two children; the UserControl gives its one Content panel; that
        ''' panel gives the inner control. A ComboBox or DropDownButton counts as an ItemsControl,
        ''' so only its Items are returned.
        ''' </summary>
        Public Shared Function GetChildren(o As Object) As IEnumerable
            If TypeOf o Is Controls.Panel Then Return CType(o, Controls.Panel).Children
            If TypeOf o Is Controls.ItemsControl Then Return CType(o, Controls.ItemsControl).Items
            Dim c = If(TypeOf o Is Controls.ContentControl, CType(o, Controls.ContentControl).Content, If(TypeOf o Is Controls.Border, CType(o, Controls.Border).Child, Nothing))
            Return If(c Is Nothing, New Object() {}, {c})
        End Function
        ''' <summary>
        ''' Parent is only set when an element is added to a Panel's Children or assigned as a
        ''' ContentControl's Content; a Border's Child, an ItemsControl's Items and anything not a
        ''' FrameworkElement get Nothing here, so an upward walk stops at them.
        ''' </summary>
        Public Shared Function GetParent(o As Object) As DependencyObject
            Return TryCast(o, FrameworkElement)?.Parent
        End Function
    End Class
    ''' <summary>
    ''' The events below are declared for handlers to attach to; no code in this class raises any of
    ''' them.
    ''' </summary>
    Public Class FrameworkElement
        Inherits UIElement
        Public Property Parent As Object
        Public Property DataContext As Object
        Public Property Tag As Object
        Public Property Name As String
        Public Property Visibility As Visibility
        Public Property IsEnabled As Boolean = True
        Public Property Margin As Thickness
        Public Property Width As Double
        Public Property Height As Double
        Public Property ToolTip As Object
        Public Property Background As Object
        Public Property Foreground As Object
        Public Property IsHitTestVisible As Boolean = True
        Public Property Cursor As Object
        ''' <summary>
        ''' Each element gets its own Dispatcher instance, but InvokeAsync on any of them feeds one
        ''' shared Dispatcherfolge, so instance identity does not matter.
        ''' </summary>
        Public Property Dispatcher As New Threading.Dispatcher
        ''' <summary>
        ''' Both resource lookups return Nothing for every key; code that casts the result must cope
        ''' with Nothing.
        ''' </summary>
        Public Function FindResource(key As Object) As Object
            Return Nothing
        End Function
        Public Function TryFindResource(key As Object) As Object
            Return Nothing
        End Function
        Public Sub Focus()
        End Sub
        Public Sub UpdateLayout()
        End Sub
        Public Event MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event Initialized(sender As Object, e As EventArgs)
        Public Event Loaded(sender As Object, e As RoutedEventArgs)
        Public Event PreviewMouseDown(sender As Object, e As RoutedEventArgs)
        Public Event PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        Public Event LostFocus(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class Window
        Inherits FrameworkElement
    End Class
    Public Class Style
    End Class
    Public Enum MessageBoxButton
        OK
        OKCancel
        YesNo
    End Enum
    Public Enum MessageBoxImage
        None
        [Error]
        Information
    End Enum
    Public Enum MessageBoxResult
        None
        OK
        Yes
        No
    End Enum
    ''' <summary>The WPF message box: the text goes to the dialogs the test reads, answered OK.</summary>
    Public Class MessageBox
        ''' <summary>
        ''' The entry is built as Caption, a colon and a space, then Text: Show("Gespeichert",
        ''' "Info") adds "Info: Gespeichert", and with no caption it adds ": Gespeichert". The
        ''' result is OK for every button set, so a YesNo prompt gets OK, not Yes or No.
        ''' </summary>
        Public Shared Function Show(Text As String, Optional Caption As String = "", Optional b As MessageBoxButton = MessageBoxButton.OK, Optional i As MessageBoxImage = MessageBoxImage.None) As MessageBoxResult
            Global.ValtaRel.Betrieb.Tests.Mod_Funktionen.lstMessages.Add(Caption & ": " & Text)
            Return MessageBoxResult.OK
        End Function
    End Class
    ''' <summary>
    ''' Keys map directly to values and the merged list is only stored; TryFindResource and
    ''' FindResource below do not read either.
    ''' </summary>
    Public Class ResourceDictionary
        Inherits Dictionary(Of Object, Object)
        Public ReadOnly Property MergedDictionaries As New List(Of ResourceDictionary)
    End Class
    Public Class Application
        ''' <summary>
        ''' One shared instance for the whole run: whatever a test puts into Current.Resources stays
        ''' there for later tests unless Current is replaced.
        ''' </summary>
        Public Shared Property Current As New Application
        Public ReadOnly Property Resources As New ResourceDictionary
        Public Function TryFindResource(key As Object) As Object
            Return Nothing
        End Function
        Public Function FindResource(key As Object) As Object
            Return Nothing
        End Function
    End Class
    Public Structure Duration
        Public Sub New(t As TimeSpan)
        End Sub
    End Structure
    Public Module SystemParameters
    End Module
End Namespace

Namespace Global.System.Windows.Threading
    Public Class Dispatcher
        ''' <summary>
        ''' The action is handed to Dispatcherfolge.Einreihen and not called here, unlike Invoke,
        ''' which runs it at once on the calling thread. The returned object is Nothing rather than
        ''' an operation, so a caller cannot wait on it or read its status.
        ''' </summary>
        Public Function InvokeAsync(a As Action) As Object
            Global.ValtaRel.Betrieb.Tests.Dispatcherfolge.Einreihen(a)
            Return Nothing
        End Function
        Public Sub Invoke(a As Action)
            a()
        End Sub
    End Class
    ''' <summary>
    ''' Start and Stop only set IsEnabled; nothing in this class raises Tick, and Interval is only
    ''' stored.
    ''' </summary>
    Public Class DispatcherTimer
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
    ''' <summary>A brush: its colour as WPF writes it ("#FFFFFFFF").</summary>
    Public Class SolidColorBrush
        Public Shared ColorProperty As Object
        ''' <summary>
        ''' The colour string is kept exactly as given to the converter, with no normalisation:
        ''' ConvertFromString("#FF00FF00").ToString() gives "#FF00FF00", and a named colour stays as
        ''' its name. A brush made with New keeps "#FFFFFFFF".
        ''' </summary>
        Public Property Farbe As String = "#FFFFFFFF"
        ''' <summary>
        ''' Colour animations on a brush do nothing, so Farbe keeps the value it had before the
        ''' animation.
        ''' </summary>
        Public Sub BeginAnimation(p As Object, a As Object)
        End Sub
        Public Overrides Function ToString() As String
            Return Farbe
        End Function
    End Class
    Public Structure Color
    End Structure
    Public Class BrushConverter
        Public Function ConvertFromString(s As String) As Object
            Return New SolidColorBrush With {.Farbe = s}
        End Function
        Public Function ConvertFrom(s As Object) As Object
            Return ConvertFromString(CStr(s))
        End Function
    End Class
    Public Class ColorConverter
        ''' <summary>
        ''' Every input, whatever its text, gives the same default Color, so two colours from this
        ''' converter always compare equal.
        ''' </summary>
        Public Function ConvertFrom(s As Object) As Object
            Return New Color
        End Function
    End Class
    ''' <summary>WPF's parent lookup: the stand-ins keep one tree.</summary>
    Public Class VisualTreeHelper
        ''' <summary>
        ''' Visual and logical parents are the same Parent property, so both helpers give the same
        ''' answer for every object.
        ''' </summary>
        Public Shared Function GetParent(o As Object) As DependencyObject
            Return LogicalTreeHelper.GetParent(o)
        End Function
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
    Public Class ColorAnimation
        Public Property Duration As Duration
        Public Property AutoReverse As Boolean
        Public Property From As Color?
        Public Property [To] As Color?
        Public Property EasingFunction As Object
    End Class
    Public Class DoubleAnimation
        Public Property Duration As Duration
        Public Property AutoReverse As Boolean
        Public Property From As Double?
        Public Property [To] As Double?
        Public Property EasingFunction As Object
    End Class
End Namespace

Namespace Global.System.Windows.Media.Imaging
    Public Class BitmapImage
        Public Sub New(u As Uri)
        End Sub
    End Class
End Namespace

Namespace Global.System.Windows.Input
    Public Class MouseEventArgs : Inherits RoutedEventArgs : End Class
    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs
        Public Property ClickCount As Integer
        Public Property ChangedButton As Integer
    End Class
    Public Class Cursors
        ''' <summary>
        ''' Cursors are plain strings, so a test can compare an element's Cursor against "Wait",
        ''' "Arrow" or "Hand" with string equality.
        ''' </summary>
        Public Shared ReadOnly Property Wait As Object = "Wait"
        Public Shared ReadOnly Property Arrow As Object = "Arrow"
        Public Shared ReadOnly Property Hand As Object = "Hand"
    End Class
    Public Enum Key
        N
        S
        W
        Tab
    End Enum
    Public Enum ModifierKeys
        None
        Control
    End Enum
    Public Class KeyGesture
        Public Sub New(k As Key, m As ModifierKeys)
        End Sub
    End Class
    Public Class RoutedCommand
        Public ReadOnly Property InputGestures As New List(Of KeyGesture)
    End Class
    Public Class ExecutedRoutedEventArgs : Inherits RoutedEventArgs : End Class
    Public Delegate Sub ExecutedRoutedEventHandler(sender As Object, e As ExecutedRoutedEventArgs)
    Public Class CommandBinding
        Public Sub New(c As RoutedCommand, h As ExecutedRoutedEventHandler)
        End Sub
    End Class
    Public Class KeyEventArgs
        Inherits RoutedEventArgs
        Public Property Key As Object
    End Class
    Public Class TextCompositionEventArgs
        Inherits RoutedEventArgs
        Public Property Text As String
        Public Property Handled As Boolean
    End Class
End Namespace

Namespace Global.System.Windows.Controls
    ''' <summary>
    ''' Collection(Of T).Add and Insert both go through InsertItem, which points the item's Parent
    ''' at the owning panel. The assignment is late-bound, so an item without a Parent property
    ''' fails at run time. Replacing an item through the indexer goes through SetItem instead and
    ''' does not set Parent, and removal does not clear it.
    ''' </summary>
    Public Class UIElementCollection
        Inherits Collection(Of Object)
        Private ReadOnly Owner As FrameworkElement
        Public Sub New(Owner As FrameworkElement)
            Me.Owner = Owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            item.Parent = Owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class
    Public Class Panel
        Inherits FrameworkElement
        ''' <summary>
        ''' The collection is created with the panel itself as owner, so every child added gets this
        ''' panel as Parent, which GetParent and the radio-button grouping in CheckBox rely on.
        ''' </summary>
        Public ReadOnly Property Children As New UIElementCollection(Me)
    End Class
    Public Enum Orientation
        Horizontal
        Vertical
    End Enum
    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class
    Public Class WrapPanel : Inherits Panel : End Class
    Public Class VirtualizingStackPanel : Inherits StackPanel : End Class
    Public Class Grid
        Inherits Panel
        Public ReadOnly Property ColumnDefinitions As New List(Of ColumnDefinition)
        Public Shared ColumnProperty As Object, RowProperty As Object, ColumnSpanProperty As Object
    End Class
    Public Class ColumnDefinition
        Public Property Tag As Object
        Public Property Width As GridLength
    End Class
    Public Class Image
        Inherits FrameworkElement
        Public Property Source As Object
    End Class
    Public Class Border
        Inherits FrameworkElement
        Public Property Child As Object
        Public Property BorderBrush As Object
        Public Property BorderThickness As Thickness
        Public Property CornerRadius As CornerRadius
    End Class
    Public Class ContentControl
        Inherits FrameworkElement
        Private _Content As Object
        Public Property Content As Object
            Get
                Return _Content
            End Get
            Set(value As Object)
                _Content = value
                ' Only FrameworkElement content gets a Parent; strings or data objects are stored
                ' as they are. The previous content keeps its Parent pointing here after it is
                ' replaced.
                If TypeOf value Is FrameworkElement Then value.Parent = Me
            End Set
        End Property
    End Class
    Public Class UserControl : Inherits ContentControl : End Class
    Public Class Page
        Inherits UserControl
        Public ReadOnly Property CommandBindings As New List(Of Object)
        ''' <summary>The page's address in its frame (as the lock screen opened it).</summary>
        Public ReadOnly Property NavigationService As New Navigation.NavigationService
        ''' <summary>
        ''' The lookup reads a field of that name on the page's runtime type, public or not. It
        ''' returns Nothing when no such field exists, not an exception. It does not search the
        ''' element tree.
        ''' </summary>
        Public Function FindName(n As String) As Object
            Return [GetType]().GetField(n, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)?.GetValue(Me)
        End Function
    End Class
    Public Class TabControl
        Inherits ItemsControl
        Public Property SelectedIndex As Integer
        Public Property SelectedItem As Object
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
    Public Class TabItem
        Inherits ContentControl
        Public Shared BackgroundProperty As Object
        Public Property Header As Object
    End Class
    Public Class ToolTip
        Inherits ContentControl
        Public Property Style As Style
    End Class
    Public Class Frame : Inherits ContentControl : End Class
    Public Class Expander : Inherits ContentControl : End Class
    Public Class Button
        Inherits ContentControl
        Public Event Click(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class Label : Inherits ContentControl : End Class
    Public Class CheckBox
        Inherits ContentControl
        Public Event Checked(sender As Object, e As RoutedEventArgs)
        Private _IsChecked As Boolean?
        ''' <summary>Raises Checked when it turns True, as WPF does; a radio button checked unchecks the others of its panel.</summary>
        Public Property IsChecked As Boolean?
            Get
                Return _IsChecked
            End Get
            Set(value As Boolean?)
                ' The old state is read before anything changes, because the value is stored only
                ' after the siblings are cleared. Example: radio buttons A, B, C in one StackPanel
                ' with A checked; B.IsChecked = True sets A to False (no event, since False never
                ' raises), stores True on B and raises B.Checked. Setting B to True again raises
                ' nothing. A radio button whose Parent is not a Panel is never grouped. There is
                ' no Unchecked event.
                Dim wasChecked = _IsChecked.GetValueOrDefault
                If value.GetValueOrDefault AndAlso TypeOf Me Is RadioButton AndAlso TypeOf Parent Is Panel Then
                    For Each rb In CType(Parent, Panel).Children.OfType(Of RadioButton).Where(Function(r) r IsNot Me) : rb.IsChecked = False : Next
                End If
                _IsChecked = value
                If value.GetValueOrDefault AndAlso Not wasChecked Then RaiseEvent Checked(Me, New RoutedEventArgs)
            End Set
        End Property
    End Class
    Public Class RadioButton : Inherits CheckBox : End Class
    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String
        Public Property FontWeight As FontWeights
        Public Property FontSize As Double
        Public Property TextAlignment As TextAlignment
    End Class
    ''' <summary>A text box: a new text raises TextChanged, as typing does.</summary>
    Public Class TextBox
        Inherits FrameworkElement
        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                ' VB string equality treats Nothing and "" as equal. Setting Nothing on an empty
                ' box exits without an event, while setting Nothing on "abc" stores "" and raises
                ' TextChanged. Text is therefore never Nothing.
                If value = _Text Then Exit Property
                _Text = If(value, "")
                RaiseEvent TextChanged(Me, New TextChangedEventArgs)
            End Set
        End Property
        Public Event TextChanged(sender As Object, e As TextChangedEventArgs)
        Public Sub SelectAll()
        End Sub
        Public Property VerticalContentAlignment As VerticalAlignment
        Public Property Padding As Thickness
        Public Event PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs)
    End Class
    Public Class TextChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
        Public Property AddedItems As IList = New List(Of Object)
    End Class
    ''' <summary>A date picker: SelectedDate and its Text (a date that parses) follow each other; a new date raises
    ''' SelectedDateChanged.</summary>
    Public Class DatePicker
        Inherits FrameworkElement
        Private _SelectedDate As Date?
        Public Property SelectedDate As Date?
            Get
                Return _SelectedDate
            End Get
            Set(value As Date?)
                ' Assigning the date already held, including Nothing over Nothing, raises no
                ' event; any other change raises SelectedDateChanged exactly once.
                If Nullable.Equals(value, _SelectedDate) Then Exit Property
                _SelectedDate = value
                RaiseEvent SelectedDateChanged(Me, New SelectionChangedEventArgs)
            End Set
        End Property
        Public Property Text As String
            Get
                ' The text is the current culture's short date, so it reads back differently under
                ' other cultures and does not keep a time part.
                Return If(_SelectedDate.HasValue, _SelectedDate.Value.ToShortDateString, "")
            End Get
            Set(value As String)
                Dim d As Date
                ' Text that does not parse clears the date. With a date set, Text = "abc" makes
                ' SelectedDate Nothing and raises the event; with no date set, it changes nothing
                ' and raises nothing.
                SelectedDate = If(Date.TryParse(value, d), d, CType(Nothing, Date?))
            End Set
        End Property
        Public Event SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
    Public Class ItemsControl
        Inherits FrameworkElement
        Public ReadOnly Property Items As New ItemCollection
        Public Property ItemsSource As Object
        Public Shared Function ContainerFromElement(c As ItemsControl, e As Object) As Object
            Return Nothing
        End Function
    End Class
    ''' <summary>A combo box over its Items (DataRowViews): SelectedIndex, SelectedItem, SelectedValue (the
    ''' SelectedValuePath column) and Text (the DisplayMemberPath column) follow each other as in WPF; a new selection
    ''' raises SelectionChanged. A value set while there are no items is kept.</summary>
    Public Class ComboBox
        Inherits ItemsControl
        Private _SelectedIndex As Integer = -1
        Private _SelectedValue As Object
        Public Property DisplayMemberPath As String
        Public Property SelectedValuePath As String
        Public Property Text As String
        Public Property IsDropDownOpen As Boolean
        Public Property IsEditable As Boolean
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ''' <summary>
        ''' An empty or missing path yields the item itself; otherwise the item is indexed
        ''' late-bound by the column name. For a DataRowView item with path "ID" this returns that
        ''' row's ID value.
        ''' </summary>
        Private Function Spalte(i As Integer, Pfad As String) As Object
            Return If(String.IsNullOrEmpty(Pfad), Items(i), Items(i)(Pfad))
        End Function
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                ' Reassigning the current index raises nothing. Otherwise the value is taken from
                ' SelectedValuePath and the text from DisplayMemberPath. Going to -1 clears the
                ' value but leaves the old Text in place. AddedItems holds the new item, or is
                ' empty for -1.
                If value = _SelectedIndex Then Exit Property
                _SelectedIndex = value
                _SelectedValue = If(value < 0, Nothing, Spalte(value, SelectedValuePath))
                If value >= 0 Then Text = CStr(Spalte(value, DisplayMemberPath))
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs With {.AddedItems = If(value < 0, New List(Of Object), New List(Of Object) From {Items(value)})})
            End Set
        End Property
        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(_SelectedIndex < 0, Nothing, Items(_SelectedIndex))
            End Get
        End Property
        Public Property SelectedValue As Object
            Get
                Return _SelectedValue
            End Get
            Set(value As Object)
                ' With no items the value is only stored: SelectedIndex stays where it was and no
                ' event is raised.
                If Items.Count = 0 Then _SelectedValue = value : Exit Property
                ' Items and value are compared as strings, so 7 and "7" match. The first matching
                ' index wins, and no match gives -1. Example: rows with IDs 3 and 7; SelectedValue
                ' = 7 selects index 1, sets Text from DisplayMemberPath and raises
                ' SelectionChanged. A later SelectedValue = 8 goes to -1 and clears the value.
                SelectedIndex = Enumerable.Range(0, Items.Count).Where(Function(i) CStr(Spalte(i, SelectedValuePath)) = CStr(value)).DefaultIfEmpty(-1).First
            End Set
        End Property
    End Class
    Public Class MenuItem
        Inherits ItemsControl
        Public Property Header As Object
        Public Property Icon As Object
        Public Property Template As Object
        Public Property IsCheckable As Boolean
        Public Property IsChecked As Boolean
        Public Event Click As RoutedEventHandler
    End Class
    Public Class DataGridColumn
        Public Property Header As Object
        Public Property CellStyle As Object
    End Class
    ''' <summary>The grid of a page: its rows as DataRowViews, the selected ones first in SelectedItems.</summary>
    Public Class DataGrid
        Inherits ItemsControl
        Private _SelectedIndex As Integer = -1
        ''' <summary>Selecting a row (a click) makes it the selection and raises SelectionChanged.</summary>
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                ' Unlike the combo box there is no same-index check: each assignment, even a
                ' repeat of the current index, resets SelectedItems to just that row, or empties
                ' it for -1, and raises SelectionChanged. Setting SelectedItem directly touches
                ' neither SelectedIndex nor SelectedItems.
                _SelectedIndex = value
                SelectedItem = If(value < 0, Nothing, Items(value))
                SelectedItems.Clear()
                If value >= 0 Then SelectedItems.Add(SelectedItem)
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs)
            End Set
        End Property
        Public Property SelectedItem As Object
        Public ReadOnly Property SelectedItems As New List(Of Object)
        Public ReadOnly Property Columns As New List(Of DataGridColumn)
        ''' <summary>
        ''' Only SelectedItems is emptied: SelectedIndex and SelectedItem keep their values, and no
        ''' SelectionChanged is raised.
        ''' </summary>
        Public Sub UnselectAll()
            SelectedItems.Clear()
        End Sub
        Public Sub ScrollIntoView(a As Object, Optional b As Object = Nothing)
        End Sub
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls
    Public Class DropDownButton
        Inherits System.Windows.Controls.ItemsControl
        Public Property Content As Object
        Public Property IsExpanded As Boolean
    End Class
    Public Class MetroTabItem
        Inherits System.Windows.Controls.TabItem
    End Class
    Public Class MetroAnimatedTabControl
        Inherits System.Windows.Controls.TabControl
    End Class
    ''' <summary>An on/off switch; a change of IsOn raises Toggled.</summary>
    Public Class ToggleSwitch
        Inherits System.Windows.FrameworkElement
        Private _IsOn As Boolean
        Public Property IsOn As Boolean
            Get
                Return _IsOn
            End Get
            Set(value As Boolean)
                ' Setting the state it already has raises nothing, so Toggled fires once per real
                ' change, from either side.
                If value = _IsOn Then Exit Property
                _IsOn = value
                RaiseEvent Toggled(Me, New System.Windows.RoutedEventArgs)
            End Set
        End Property
        Public Event Toggled(sender As Object, e As System.Windows.RoutedEventArgs)
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls.Dialogs
    ''' <summary>The MahApps input dialog: answers the text the test sets (Nothing: cancelled).</summary>
    Public Class DialogManager
        ''' <summary>
        ''' The answer is shared across all calls and all tests. It stays in effect until the next
        ''' assignment, so each test must set it, or set Nothing for a cancel, before the dialog is
        ''' reached.
        ''' </summary>
        Public Shared Antwort As String
        ''' <summary>
        ''' The window, title, text and settings are ignored. The task is already complete when
        ''' returned, so code awaiting it continues at once with Antwort.
        ''' </summary>
        Public Shared Function ShowInputAsync(w As Object, Title As String, Text As String, Optional s As Object = Nothing) As Task(Of String)
            Return Task.FromResult(Antwort)
        End Function
    End Class
    Public Class MetroDialogSettings
        Public Property AffirmativeButtonText As String
        Public Property NegativeButtonText As String
        Public Property DefaultText As String
        Public Property AnimateHide As Boolean
        Public Property AnimateShow As Boolean
    End Class
    Public Class LoginDialogSettings
        Inherits MetroDialogSettings
        Public Property NegativeButtonVisibility As Boolean
    End Class
End Namespace

' The map control the street page names (Esri's WPF MapView; its geometry and data types come from the Esri stand-in's
' core, stubs/Esri.ArcGISRuntime/Core): only declared here, the map is not drawn.
Namespace Global.Esri.ArcGISRuntime.UI.Controls
    Public Class MapView
        Public Property SketchEditor As Object
    End Class
End Namespace
