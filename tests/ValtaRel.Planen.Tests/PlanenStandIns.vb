' Test-only stand-ins for the WPF, Syncfusion and MahApps names that 011's planning code (UC_PlanerGrid, Planer_ViewModel,
' SubPage_Zeiterfassung_Korrektur and _Wochensummen, SubPage_UrlaubÜberstunden, compiled into this project) touches; WPF
' does not load under Mono. Plain classes that keep what is set on them; the grid keeps its columns, ItemsSource and
' selected cells.
' UC_PlanerGrid's named controls come from its own UC_PlanerGrid.xaml (XamlStandIn.vb).
Imports System.Collections.ObjectModel

Namespace Global.System.Windows
    ''' <summary>
    ''' Visible is the enum's first member, so any Visibility property left unset reads as Visible.
    ''' </summary>
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum
    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum
    Public Enum TextAlignment
        Left
        Right
        Center
    End Enum
    Public Enum TextTrimming
        None
        CharacterEllipsis
        WordEllipsis
    End Enum
    ''' <summary>
    ''' A Thickness that is never set has all four sides at 0. The one-argument constructor passes u
    ''' to the four-argument one, so New Thickness(5) gives 5 on every side.
    ''' </summary>
    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double
        Public Sub New(u As Double)
            Me.New(u, u, u, u)
        End Sub
        Public Sub New(l As Double, t As Double, r As Double, b As Double)
            Left = l : Top = t : Right = r : Bottom = b
        End Sub
    End Structure
    Public Class FontWeights
        ''' <summary>
        ''' The weight is just the string "SemiBold" held as an Object. Code that assigns it to
        ''' TextBlock.FontWeight stores that string as it is.
        ''' </summary>
        Public Shared SemiBold As Object = "SemiBold"
    End Class
    Public Class Style
    End Class
    Public Class DependencyObject
    End Class
    ''' <summary>
    ''' PlanenDaten.Ausloesen passes a bare New RoutedEventArgs, so handlers invoked that way see
    ''' Nothing for both Source and OriginalSource.
    ''' </summary>
    Public Class RoutedEventArgs
        Inherits EventArgs
        Public Property Source As Object
        Public Property OriginalSource As Object
    End Class
    Public Class DependencyPropertyChangedEventArgs
        Inherits EventArgs
        Public Property NewValue As Object
    End Class
    ''' <summary>
    ''' Opacity starts at 1 and IsEnabled and IsHitTestVisible at True, so an element counts as
    ''' shown and usable until code changes them.
    ''' </summary>
    Public Class UIElement
        Inherits DependencyObject
        Public Property Visibility As Visibility
        Public Property Opacity As Double = 1
        Public Property IsEnabled As Boolean = True
        Public Property IsHitTestVisible As Boolean = True
    End Class
    Public Class FrameworkElement
        Inherits UIElement
        Public Property Name As String
        Public Property Tag As Object
        Public Property Margin As Thickness
        Public Property Width As Double
        Public Property Height As Double
        Public Property ActualWidth As Double
        Public Property DataContext As Object
        Public Property ToolTip As Object
        Public Property Style As Style
        Public Property VerticalAlignment As VerticalAlignment
        Public Property HorizontalAlignment As HorizontalAlignment
        ''' <summary>Styles and brushes of 011's resource dictionaries: a plain object per key.</summary>
        Public Function FindResource(key As Object) As Object
            Return New Style
        End Function
        Public Function TryFindResource(key As Object) As Object
            Return New Style
        End Function
    End Class
    Public Class Application
        ''' <summary>
        ''' One Application is created on first use and shared by all callers. Its resource lookups
        ''' behave like FrameworkElement's: any key gives a new Style.
        ''' </summary>
        Public Shared ReadOnly Property Current As New Application
        Public Function FindResource(key As Object) As Object
            Return New Style
        End Function
        Public Function TryFindResource(key As Object) As Object
            Return New Style
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Input
    Public Class MouseEventArgs : Inherits RoutedEventArgs : End Class
    Public Class MouseButtonEventArgs : Inherits MouseEventArgs : End Class
    ''' <summary>
    ''' Key is typed as Object, so a key-press handler compares it with whatever value the caller
    ''' put here; it is Nothing unless set.
    ''' </summary>
    Public Class KeyEventArgs
        Inherits RoutedEventArgs
        Public Property Key As Object
    End Class
End Namespace

Namespace Global.System.Windows.Threading
    ''' <summary>
    ''' Start and Stop only switch IsEnabled. Nothing in this class raises Tick, so handlers
    ''' attached to Tick run only if something else raises it.
    ''' </summary>
    Public Class DispatcherTimer
        Public Property Interval As TimeSpan
        Public Property Tag As Object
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
    Public Class Brush : End Class
    Public Structure Color
        Public R, G, B As Byte
    End Structure
    ''' <summary>
    ''' Brushes from BrushConverter keep their source string in Text. Those created directly, such
    ''' as clsThememanager's, have Text Nothing, so ToString gives Nothing. Color is never filled in
    ''' and stays 0,0,0.
    ''' </summary>
    Public Class SolidColorBrush
        Inherits Brush
        Public Property Text As String
        Public Property Color As Color
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    Public Class BrushConverter
        ''' <summary>
        ''' The string is not parsed or checked. ConvertFromString("#FFD3D3D3") gives a brush whose
        ''' ToString() returns "#FFD3D3D3", and an invalid colour string is accepted in the same
        ''' way.
        ''' </summary>
        Public Function ConvertFromString(s As String) As Object
            Return New SolidColorBrush With {.Text = s}
        End Function
    End Class
    Public Class VisualTreeHelper
        ''' <summary>The grid's only visual child is its scroll viewer.</summary>
        Public Shared Function GetChildrenCount(o As DependencyObject) As Integer
            ' A tree walk that starts at the grid finds exactly one child, its ScrollViewer. That
            ' viewer reports 0 children, so the walk stops one level down. Every other object also
            ' reports 0.
            Return If(TypeOf o Is Global.Syncfusion.UI.Xaml.Grid.SfDataGrid, 1, 0)
        End Function
        Public Shared Function GetChild(o As DependencyObject, i As Integer) As DependencyObject
            ' The index is ignored and o is cast to SfDataGrid, so this may only be called for an
            ' object whose GetChildrenCount returned 1. Any other type throws
            ' InvalidCastException.
            Return CType(o, Global.Syncfusion.UI.Xaml.Grid.SfDataGrid).ScrollViewer
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Controls
    Public Enum Orientation
        Horizontal
        Vertical
    End Enum
    ''' <summary>
    ''' The items are typed as Object, so any value can be added. Children(0) comes back as Object,
    ''' and its members have to be reached late-bound, as the Urlaub test does with .Text.
    ''' </summary>
    Public Class UIElementCollection
        Inherits Collection(Of Object)
    End Class
    Public Class Control
        Inherits FrameworkElement
        Public Property Background As Object
        Public Property Foreground As Object
        Public Property FontSize As Double
    End Class
    Public Class ContentControl
        Inherits Control
        Public Property Content As Object
    End Class
    Public Class UserControl : Inherits ContentControl : End Class
    ''' <summary>
    ''' Each page gets its own NavigationService, whose Source starts as about:blank rather than
    ''' Nothing.
    ''' </summary>
    Public Class Page
        Inherits UserControl
        Public Property NavigationService As New NavigationService
    End Class
    Public Class NavigationService
        Public Property Source As New Uri("about:blank")
    End Class
    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New UIElementCollection
        ''' <summary>
        ''' The z-order is not recorded anywhere; the call has no effect.
        ''' </summary>
        Public Shared Sub SetZIndex(e As Object, i As Integer)
        End Sub
    End Class
    Public Class Grid : Inherits Panel : End Class
    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class
    Public Class VirtualizingStackPanel : Inherits StackPanel : End Class
    Public Class RowDefinition : Inherits FrameworkElement : End Class
    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String
        Public Property FontSize As Double
        Public Property FontWeight As Object
        Public Property Foreground As Object
        Public Property TextAlignment As TextAlignment
    End Class
    Public Class TextBox
        Inherits Control
        ''' <summary>
        ''' The backing field starts as "", so Text reads as an empty string until something assigns
        ''' it.
        ''' </summary>
        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
                ' The event is raised on every assignment, even when the value does not change.
                ' Setting Text from a test therefore runs whatever TextChanged handlers the page
                ' has attached, and they get the sender and fresh args with no Source.
                RaiseEvent TextChanged(Me, New TextChangedEventArgs)
            End Set
        End Property
        Public Event TextChanged(sender As Object, e As TextChangedEventArgs)
    End Class
    Public Class TextChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class SelectionChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class ScrollChangedEventArgs : Inherits RoutedEventArgs : End Class
    Public Class Button
        Inherits ContentControl
        Public Property VerticalContentAlignment As VerticalAlignment
    End Class
    Public Class Image
        Inherits FrameworkElement
        Public Property Source As Object
    End Class
    Public Class CheckBox
        Inherits ContentControl
        ''' <summary>
        ''' IsChecked starts as False, not Nothing, so a three-state check for Nothing does not
        ''' match until code sets it to Nothing.
        ''' </summary>
        Public Property IsChecked As Boolean? = False
    End Class
    ''' <summary>
    ''' A RadioButton is only a CheckBox here. Checking one does not uncheck the others in its
    ''' group.
    ''' </summary>
    Public Class RadioButton : Inherits CheckBox : End Class
    Public Class MenuItem
        Inherits ContentControl
        Public Property Header As Object
    End Class
    Public Class ContextMenu : Inherits FrameworkElement : End Class
    Public Class Border
        Inherits FrameworkElement
        Public Property Child As Object
        Public Property Background As Object
    End Class
    Public Class ScrollViewer
        Inherits ContentControl
        Public Property HorizontalOffset As Double
        Public Property VerticalOffset As Double
        ''' <summary>
        ''' Both ScrollTo methods only store the offset. ScrollChanged is not raised anywhere in
        ''' this class.
        ''' </summary>
        Public Sub ScrollToHorizontalOffset(d As Double)
            HorizontalOffset = d
        End Sub
        Public Sub ScrollToVerticalOffset(d As Double)
            VerticalOffset = d
        End Sub
        Public Event ScrollChanged(sender As Object, e As ScrollChangedEventArgs)
    End Class
End Namespace

Namespace Global.System.Windows.Data
    Public Class Binding
        Public Property Path As String
        Public Sub New(path As String)
            Me.Path = path
        End Sub
    End Class
End Namespace

Namespace Global.Syncfusion.UI.Xaml.ScrollAxis
    Public Structure RowColumnIndex
        Public Property RowIndex As Integer
        Public Property ColumnIndex As Integer
    End Structure
End Namespace

Namespace Global.Syncfusion.UI.Xaml.Grid
    Public Class GridColumnBase
        ''' <summary>
        ''' PlanenDaten.Markieren finds a day's column by this name, written as the date in ddMMyyyy
        ''' form.
        ''' </summary>
        Public Property MappingName As String
        Public Property HeaderText As String
    End Class
    Public Class GridColumn
        Inherits GridColumnBase
        Public Property AllowSorting As Boolean
        Public Property AllowFiltering As Boolean
        Public Property AllowResizing As Boolean
        Public Property Width As Double
        Public Property HeaderStyle As Style
        Public Property CellStyle As Style
        Public Property DisplayBinding As Object
        Public Property TextTrimming As TextTrimming
    End Class
    Public Class GridTextColumn : Inherits GridColumn : End Class
    Public Class Columns
        Inherits List(Of GridColumn)
        ''' <summary>
        ''' Suspend and Resume do nothing, so columns added between them are in the list at once.
        ''' </summary>
        Public Sub Suspend()
        End Sub
        Public Sub [Resume]()
        End Sub
    End Class
    Public Class StackedColumn
        Public Property HeaderText As String
        Public Property ChildColumns As String
    End Class
    Public Class StackedHeaderRow
        Inherits FrameworkElement
        Public ReadOnly Property StackedColumns As New List(Of StackedColumn)
    End Class
    Public Class GridCellInfo
        Public Property RowData As Object
        Public Property Column As GridColumn
        ''' <summary>
        ''' Every cell counts as a data-row cell, including one whose RowData is a header object.
        ''' </summary>
        Public ReadOnly Property IsDataRowCell As Boolean = True
    End Class
    ''' <summary>Reads a cell of a row (a DataRowView) by the column's mapping name.</summary>
    Public Class PropertyAccessProvider
        Public Function GetValue(rowData As Object, name As String) As Object
            ' The name is passed to the DataRowView's column indexer. A missing column throws, and
            ' a NULL cell comes back as DBNull.Value rather than Nothing.
            Return CType(rowData, DataRowView)(name)
        End Function
    End Class
    Public Class GridView
        ''' <summary>
        ''' A new provider is returned on each call; providers hold no state.
        ''' </summary>
        Public Function GetPropertyAccessProvider() As PropertyAccessProvider
            Return New PropertyAccessProvider
        End Function
    End Class
    ''' <summary>The grid: its columns, ItemsSource (a DataTable) and the cells the user selected, in order.</summary>
    Public Class SfDataGrid
        Inherits Control
        Public ReadOnly Property Columns As New Columns
        Public ReadOnly Property StackedHeaderRows As New List(Of StackedHeaderRow)
        Public ReadOnly Property ScrollViewer As New ScrollViewer
        Public ReadOnly Property View As New GridView
        Public ReadOnly Property SelectedItems As New List(Of Object)
        Public Property ItemsSource As Object
        Public Property SelectedItem As Object
        Public Property SelectedIndex As Integer = -1
        Public Property FrozenColumnCount As Integer
        Public Property RowGenerator As Object
        Private ReadOnly Selected As New List(Of GridCellInfo)
        ''' <summary>
        ''' The live list is returned, not a copy. Tests clear the selection with
        ''' GetSelectedCells().Clear() before they mark a new cell.
        ''' </summary>
        Public Function GetSelectedCells() As List(Of GridCellInfo)
            Return Selected
        End Function
        ''' <summary>
        ''' The add flag is ignored. Each call appends, even for a cell that is already selected, so
        ''' selecting the same cell twice gives two entries.
        ''' </summary>
        Public Sub SelectCell(rowData As Object, column As GridColumn, Optional add As Boolean = True)
            Selected.Add(New GridCellInfo With {.RowData = rowData, .Column = column})
        End Sub
        ''' <summary>
        ''' Scrolling a cell into view has no effect.
        ''' </summary>
        Public Sub ScrollInView(i As ScrollAxis.RowColumnIndex)
        End Sub
    End Class
    ''' <summary>Grid row index of a record: the record's place in the view below the header and stacked header rows.</summary>
    Public Class GridIndexResolver
        Public Shared Function ResolveToRowIndex(g As SfDataGrid, rowData As Object) As Integer
            Dim v = CType(rowData, DataRowView)
            ' The position comes from the underlying table's Rows, not from the view's order, so
            ' sorting or filtering the view does not change it. Example: the table's third row
            ' (index 2) with one stacked header row gives 2 + 1 + 1 = 4.
            Return v.DataView.Table.Rows.IndexOf(v.Row) + 1 + g.StackedHeaderRows.Count
        End Function
        Public Shared Function ResolveToGridVisibleColumnIndex(g As SfDataGrid, i As Integer) As Integer
            ' The column index is returned unchanged.
            Return i
        End Function
    End Class
    Public Class SelectionHelper
        Public Shared Function GetRecordAtRowIndex(g As SfDataGrid, i As Integer) As Object
            ' Any row index maps to no record, so code that looks up a record by grid row gets
            ' Nothing.
            Return Nothing
        End Function
    End Class
    Public Class GridStackedHeaderCellControl : Inherits ContentControl : End Class
    Public Class GridHeaderCellControl : Inherits ContentControl : End Class
    Public Class GridSelectionChangedEventArgs : Inherits EventArgs : End Class
    Public Class SelectionChangedEventArgs : Inherits EventArgs : End Class
    Public Class GridSortColumnsChangedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Each instance starts with its own empty list.
        ''' </summary>
        Public Property AddedItems As New List(Of Object)
    End Class
    Public Class GridCellDoubleTappedEventArgs : Inherits EventArgs : End Class
    Public Class ResizingColumnsEventArgs
        Inherits EventArgs
        Public Property Width As Double
        Public Property ColumnIndex As Integer
        Public Property Cancel As Boolean
    End Class
End Namespace

Namespace Global.Syncfusion.UI.Xaml.Grid.Helpers
    Public Class GridHelper
        ''' <summary>
        ''' RefreshColumns does nothing, and GetVisualContainer returns Nothing, so callers get no
        ''' container.
        ''' </summary>
        Public Shared Sub RefreshColumns(g As SfDataGrid)
        End Sub
        Public Shared Function GetVisualContainer(g As SfDataGrid) As Object
            Return Nothing
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Media.Imaging
    Public Class BitmapImage
        ''' <summary>
        ''' The URI is ignored; no image is loaded.
        ''' </summary>
        Public Sub New(u As Uri)
        End Sub
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls
    Public Class MetroWindow : End Class
    Public Class DropDownButton : Inherits ContentControl : End Class
    Public Class MetroAnimatedTabControl
        Inherits Control
        Public Property SelectedIndex As Integer
    End Class
    ''' <summary>A time picker as the UC_TimePicker's inner control.</summary>
    Public Class TimePicker
        Inherits Control
        ''' <summary>
        ''' SelectedDateTime starts as Nothing until code sets a time.
        ''' </summary>
        Public Property SelectedDateTime As Date?
    End Class
End Namespace

Namespace Global.MahApps.Metro.Controls.Dialogs
    Public Class LoginDialogSettings
        Public Property AffirmativeButtonText As String
        Public Property NegativeButtonText As String
        Public Property DefaultText As String
        Public Property AnimateHide As Boolean
        Public Property AnimateShow As Boolean
        Public Property NegativeButtonVisibility As Visibility
    End Class
    ''' <summary>
    ''' The queue is shared by every dialog in the test run. Answers that one test leaves unused are
    ''' given to the next dialog, even in another test, so a test should enqueue exactly as many as
    ''' it expects to be asked for.
    ''' </summary>
    Public Class DialogManager
        ''' <summary>What the user types into the next input dialogs, in turn; Nothing (cancel) once they are used up.</summary>
        Public Shared ReadOnly Antworten As New Queue(Of String)
        Public Shared Function ShowInputAsync(w As Object, title As String, text As String, settings As LoginDialogSettings) As Task(Of String)
            ' The owner window, title, text and settings are ignored, including DefaultText, so an
            ' empty queue yields Nothing. The task returned is already complete, so an Await on it
            ' continues at once. Example: after Enqueue("5"), the first dialog gets "5" and the
            ' second gets Nothing.
            Return Task.FromResult(If(Antworten.Count > 0, Antworten.Dequeue(), Nothing))
        End Function
    End Class
End Namespace

' 011's own controls: a UserControl whose Content is a Grid holding the inner WPF control, as 011's XAML builds them.
Public Class UC_Inner(Of T As New)
    Inherits UserControl
    Public Sub New()
        Dim g As New Grid
        g.Children.Add(New T)
        Content = g
    End Sub
End Class
''' <summary>
''' The four text controls differ only in name; each holds a single TextBox, whose Text raises
''' TextChanged.
''' </summary>
Public Class UC_TextboxSearchFlexi : Inherits UC_Inner(Of TextBox) : End Class
Public Class UC_TextboxNumbers : Inherits UC_Inner(Of TextBox) : End Class
Public Class UC_TextboxText : Inherits UC_Inner(Of TextBox) : End Class
Public Class UC_TextboxLabel : Inherits UC_Inner(Of TextBox) : End Class
Public Class UC_TimePicker
    Inherits UC_Inner(Of MahApps.Metro.Controls.TimePicker)
    Public Property UC_CheckChanges As Boolean
End Class
''' <summary>
''' UC_Value is not held between UC_ValueMinimum and UC_ValueMaximum, and UC_Interval is only
''' stored.
''' </summary>
Public Class UC_TextboxNumericUpDown
    Inherits UserControl
    Public Property UC_Value As Object
    Public Property UC_CheckChanges As Boolean
    Public Property UC_ValueMaximum As Double
    Public Property UC_ValueMinimum As Double
    Public Property UC_Interval As Double
End Class
Public Class UC_TextblockTitle
    Inherits UserControl
    Public Property UC_Text As String
End Class
Public Class UC_TabItemHaeder
    Inherits UserControl
    Public Property UC_Title As String
End Class
Public Class UC_ElementNotAssigned
    Inherits UserControl
    Public Property UC_Title As String
End Class
Public Class UC_ElementAssigned
    Inherits UserControl
    Public Property UC_Title As String
    Public Property UC_SubTitle As String
    Public Property UC_ImageSource As String
    Public Property UC_ImageHeight As Double
    Public Property UC_IsEditDDBVisibility As Visibility
    Public Property UC_IsImageVisibility As Visibility
    Public Property UC_IsBorderVisibility As Visibility
    Public Property UC_ElementBackground As Object
    Public Property UC_SubTitleRight As String
    Public Property UC_SubTitleRightForeground As Object
End Class

Public Class clsThememanager
    ''' <summary>
    ''' Each brush is created once and shared by every caller. Their Text is Nothing, so ToString
    ''' gives Nothing. Color_BorderLine_GrayLight is a string that can be passed to BrushConverter.
    ''' </summary>
    Public Shared Property Default_Black As New SolidColorBrush
    Public Shared Property Default_Red As New SolidColorBrush
    Public Shared Property Default_Green As New SolidColorBrush
    Public Shared Property Default_SlateGray As New SolidColorBrush
    Public Shared Property Default_SlateGray_Subtitle As New SolidColorBrush
    Public Shared Property Default_Yellow_Dark2 As New SolidColorBrush
    Public Shared Property White As New SolidColorBrush
    Public Shared Property BorderLine_Gray As New SolidColorBrush
    Public Shared Property BorderLine_GrayLight As New SolidColorBrush
    Public Shared Property Color_BorderLine_GrayLight As String = "#FFD3D3D3"
End Class

' Planen_Grid.vb's row generator builds WPF grid cells; the stand-in grid draws none.
Public Class Planer_CalenderRowGenerator
    ''' <summary>
    ''' The grid argument is ignored. The object can still be assigned to SfDataGrid.RowGenerator,
    ''' which is typed as Object.
    ''' </summary>
    Public Sub New(g As Object)
    End Sub
End Class
Public Class SubPage_Planer_VonBisDate : End Class
Public Class Page_MonthCalendar : End Class

''' <summary>
''' IsClosed starts as False. MainWindow_Global holds one instance whose TabControl_Main is created
''' with it.
''' </summary>
Public Class MainWindow
    Public Property IsClosed As Boolean
    Public Property TabControl_Main As New TabControl
End Class
Public Class TabControl
    Public ReadOnly Property Items As New List(Of Object)
End Class
''' <summary>
''' Close does nothing, so a subpage's window stays as it is after the call.
''' </summary>
Public Class SubWindow
    Public Sub Close()
    End Sub
End Class

''' <summary>A planning page in 011's page list (DicMainPages), as its subpages find it: its grid.</summary>
Public Class PlanerPage
    Public Property UC As UC_PlanerGrid
    ''' <summary>
    ''' GetUC_Planer returns the same grid as UC. PlanenDaten.Oeffnen stores the page before
    ''' BuildGrid runs, so a lookup of DicMainPages by the object ID during the build already finds
    ''' it.
    ''' </summary>
    Public Function GetUC_Planer() As UC_PlanerGrid
        Return UC
    End Function
End Class

''' <summary>
''' The Urlaub und Überstunden page in the page list: the selected person (MainPagePropertys.strActID) and correction
''' (GetÜID). Answered as a dynamic object: Mono's late binding finds no member whose name has a non-ASCII letter.
''' </summary>
Public Class UrlaubPage
    Inherits Dynamic.DynamicObject
    Public Property PersNr As String
    Public Property ÜID As Long
    ''' <summary>
    ''' A new object carrying the current PersNr is made on every access. A value written to
    ''' strActID is therefore lost, and a later change to PersNr is seen. Only MainPagePropertys
    ''' reports success; every other member name fails.
    ''' </summary>
    Public Overrides Function TryGetMember(binder As Dynamic.GetMemberBinder, ByRef result As Object) As Boolean
        result = New With {.strActID = PersNr}
        Return binder.Name = "MainPagePropertys"
    End Function
    Public Overrides Function TryInvokeMember(binder As Dynamic.InvokeMemberBinder, args() As Object, ByRef result As Object) As Boolean
        ' GetÜID returns ÜID whatever arguments are passed, so it returns 0 while ÜID is unset, as
        ' in the Urlaub test.
        result = ÜID
        Return binder.Name = "GetÜID"
    End Function
End Class

' 011's Mod_Funktionen, Mod_LockScreen, Mod_PageSettings and Mod_Ressourcenmanager_Funktionen: their globals and the
' members the planning code calls (the modules themselves cannot load under Mono: their fields are of WPF types).
Public Module Mod_Funktionen
    ''' <summary>
    ''' These start as Nothing or 0 and are filled by PlanenDaten.Anmelden. Anmelden does not set
    ''' strActEditControl, boolAdminMode or byteOldIndex, so these keep whatever earlier code left
    ''' in them.
    ''' </summary>
    Public strActServer, strActDatabase, strActSQLUser, strActSQLPassword As String
    Public lngActClientID, lngActYear, lngActUserID, lngActDBObjectID As Long
    Public strActUsername, strActModul, strActOpenArgs, strActEditControl, strActClientBundesland As String
    Public boolAdminMode As Boolean
    Public byteOldIndex As Byte
    Public dblActZoomValue As Double = 1
    ''' <summary>
    ''' Pages are keyed by the object ID. Values are Object so that a PlanerPage and an UrlaubPage
    ''' can share the list. Anmelden empties it, so each test has to register its page after logging
    ''' in.
    ''' </summary>
    Public DicMainPages As New Dictionary(Of Long, Object)
    Public MainWindow_Global As New MainWindow
    Public MainSubWindow_Global As New SubWindow
    Public CurrentWindow As New MahApps.Metro.Controls.MetroWindow
    ''' <summary>Every message shown: "title: text" of 011's message boxes (answered with the first button), the text of MsgBox.</summary>
    Public ReadOnly Meldungen As New List(Of String)

    ''' <summary>The Visual Basic runtime's message box (a window no test can answer): noted, answered with OK.</summary>
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        ' Buttons and Title are ignored: only the prompt is noted, and Ok is returned even for a
        ' Yes/No box.
        Meldungen.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function

    Public Function ShowMessageBox(MW As Object, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        ' The entry joins title and text, as in "Plausibilitätsproblem: Bitte wählen Sie ein Jahr
        ' > 2020.". The task is already complete and True, so the caller goes on as if the first
        ' button were pressed.
        Meldungen.Add(Title & ": " & MsgText)
        Return Task.FromResult(True)
    End Function
    Public Sub SetMTCForecolor(sender As Object, e As Object)
    End Sub
    Public Sub Thread_FlushMemory()
    End Sub
    Public Sub MakeFunction(DBObjectID As Long, Optional OpenArgs As String = "")
    End Sub
    Public Function CheckIsModulLesend() As Boolean
        ' False is returned for every module, so nothing is treated as read-only.
        Return False
    End Function
    ''' <summary>The setting's default (what 011 stores and returns while nothing else is stored).</summary>
    Public Function SetSettings(Title As String, SubTitle As String, Typ As String, Value As String, DBObjectID As Long, SQLConn As SqlClient.SqlConnection) As String
        ' The connection is not used and may be Nothing. The default passed in is returned
        ' unchanged, so the same arguments give the same result on every call.
        Return Value
    End Function
End Module

Public Module Mod_LockScreen
    Public Sub SwitchLockScreen(ModulName As String, strUri As String, Optional OpenPage As Boolean? = Nothing)
    End Sub
    ''' <summary>What the user enters in the next input windows, in turn; Nothing (closed) once they are used up.</summary>
    Public ReadOnly Eingaben As New Queue(Of List(Of String))
    Public Function LoadInputWindow(myPage As Object, Optional ShowCloseButton As Boolean = False) As List(Of String)
        ' The page and the close-button flag are ignored.
        Return If(Eingaben.Count > 0, Eingaben.Dequeue(), Nothing)
    End Function
End Module

Public Module Mod_PageSettings
    ''' <summary>The page's mandatory fields are filled.</summary>
    Public Function CheckBeforeSave(depObject As Object, Optional AllowSave As Boolean = False, Optional CheckSelectedItems As Boolean = True) As String
        ' The empty string is returned whatever object is passed, so callers treat every page as
        ' ready to save.
        Return ""
    End Function
End Module

Public Module Mod_Ressourcenmanager_Funktionen
    ''' <summary>
    ''' This one field is shared by all code that uses strSQL without declaring its own, so what one
    ''' caller assigns is what the next one reads.
    ''' </summary>
    Public strSQL As String = ""
End Module
