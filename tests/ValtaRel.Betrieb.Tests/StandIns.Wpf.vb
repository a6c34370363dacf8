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
    Public Class DependencyPropertyChangedEventArgs
        Public Property NewValue As Object
    End Class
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
    Public Class FrameworkElement
        Public Property Parent As Object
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
        Public Property Dispatcher As New Threading.Dispatcher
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
        Public Sub SetValue(p As Object, v As Object)
        End Sub
        Public Event MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        Public Event Initialized(sender As Object, e As EventArgs)
        Public Event Loaded(sender As Object, e As RoutedEventArgs)
        Public Event PreviewMouseDown(sender As Object, e As RoutedEventArgs)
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
        Public Shared Function Show(Text As String, Optional Caption As String = "", Optional b As MessageBoxButton = MessageBoxButton.OK, Optional i As MessageBoxImage = MessageBoxImage.None) As MessageBoxResult
            Global.ValtaRel.Betrieb.Tests.Mod_Funktionen.lstMessages.Add(Caption & ": " & Text)
            Return MessageBoxResult.OK
        End Function
    End Class
    Public Class Application
        Public Shared Property Current As New Application
        Public ReadOnly Property Resources As New Dictionary(Of Object, Object)
        Public Function TryFindResource(key As Object) As Object
            Return Nothing
        End Function
    End Class
    Public Module SystemParameters
    End Module
End Namespace

Namespace Global.System.Windows.Threading
    Public Class Dispatcher
        Public Function InvokeAsync(a As Action) As Object
            a()
            Return Nothing
        End Function
        Public Sub Invoke(a As Action)
            a()
        End Sub
    End Class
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
    Public Class SolidColorBrush
        Public Shared ColorProperty As Object
        Public Sub BeginAnimation(p As Object, a As Object)
        End Sub
    End Class
    Public Structure Color
    End Structure
    Public Class BrushConverter
        Public Function ConvertFromString(s As String) As Object
            Return New SolidColorBrush
        End Function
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
        Public Shared ReadOnly Property Wait As Object = "Wait"
        Public Shared ReadOnly Property Arrow As Object = "Arrow"
        Public Shared ReadOnly Property Hand As Object = "Hand"
    End Class
    Public Class TextCompositionEventArgs
        Inherits RoutedEventArgs
        Public Property Text As String
        Public Property Handled As Boolean
    End Class
End Namespace

Namespace Global.System.Windows.Controls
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
                If TypeOf value Is FrameworkElement Then value.Parent = Me
            End Set
        End Property
    End Class
    Public Class UserControl : Inherits ContentControl : End Class
    Public Class Page
        Inherits UserControl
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
        ''' <summary>Raises Checked when it turns True, as WPF does.</summary>
        Public Property IsChecked As Boolean?
            Get
                Return _IsChecked
            End Get
            Set(value As Boolean?)
                Dim wasChecked = _IsChecked.GetValueOrDefault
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
    Public Class TextBox
        Inherits FrameworkElement
        Public Property Text As String
        Public Event TextChanged(sender As Object, e As TextChangedEventArgs)
        Public Event PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs)
    End Class
    Public Class TextChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class SelectionChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class DatePicker
        Inherits FrameworkElement
        Public Property SelectedDate As Date?
        Public Property Text As String
        Public Event SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
    Public Class ItemsControl
        Inherits FrameworkElement
        Public ReadOnly Property Items As New List(Of Object)
        Public Property ItemsSource As Object
    End Class
    Public Class ComboBox
        Inherits ItemsControl
        Public Property SelectedIndex As Integer = -1
        Public Property SelectedValue As Object
        Public Property SelectedItem As Object
        Public Property Text As String
        Public Property IsDropDownOpen As Boolean
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Class
    Public Class MenuItem
        Inherits ItemsControl
        Public Property Header As Object
        Public Property Icon As Object
        Public Property Template As Object
        Public Event Click(sender As Object, e As RoutedEventArgs)
    End Class
    Public Class DataGridColumn
        Public Property Header As Object
        Public Property CellStyle As Object
    End Class
    ''' <summary>The grid of a page: its rows as DataRowViews, the selected ones first in SelectedItems.</summary>
    Public Class DataGrid
        Inherits ItemsControl
        Public Property SelectedIndex As Integer = -1
        Public Property SelectedItem As Object
        Public ReadOnly Property SelectedItems As New List(Of Object)
        Public ReadOnly Property Columns As New List(Of DataGridColumn)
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
        Inherits System.Windows.Controls.ContentControl
        Public Property Header As Object
    End Class
    Public Class MetroAnimatedTabControl
        Inherits System.Windows.Controls.ItemsControl
    End Class
    Public Class ToggleSwitch
        Inherits System.Windows.FrameworkElement
        Public Property IsOn As Boolean
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls.Dialogs
    ''' <summary>The MahApps input dialog: answers the text the test sets (Nothing: cancelled).</summary>
    Public Class DialogManager
        Public Shared Antwort As String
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
