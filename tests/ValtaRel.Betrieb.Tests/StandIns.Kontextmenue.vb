' What the grid's context menu (UC_Flexi.Kontextmenue/.KontextmenueAlt.xaml.vb: CreateContextMenu, CtmMain_OpenContext) and the functions it
' calls (ClsDynamicContextMenu.vb) use beyond the other stand-ins: the menu as plain items, the grid's state of the
' other UC_Flexi files, the map and GIS members (held, nothing drawn), what ModExcel (the Kataster template import) names.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class UC_Flexi
    Public FlexiContextMenu As ContextMenu
    ''' <summary>
    ''' Held only: no code in these lines reads or changes it.
    ''' </summary>
    Public FlexiStatus As Byte
    Public lstClsColSettings As New List(Of FlexiColumnDetails)
    Private _ownFilterRowsCache As List(Of Tuple(Of String, String))
    Private TimerChangeSource As New System.Windows.Threading.DispatcherTimer
    Private TimerChangeSourceIntervall As Long
    Private TimerChangeSourceSender As Object
    Private lstSearchFields, lstSPSearchMain As New List(Of Object)
    Private strOwnRowFilter As String
    ''' <summary>
    ''' Built in the field initializer, so each UC_Flexi gets its own drop-down button, already
    ''' captioned, before any constructor code runs.
    ''' </summary>
    Public DDB_Flexi As New MahApps.Metro.Controls.DropDownButton With {.Content = "Aktuelle Ansicht: Flexi"}
    ''' <summary>
    ''' This method and the handlers below have empty bodies, so a call from the context menu
    ''' returns at once and changes no state of the grid.
    ''' </summary>
    Public Sub CreateLabel_Merkliste(Caption As String)
    End Sub
    Public Sub DDB_Flexi_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub RunContextMenuFilter(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub ResetContextMenuFilter(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub ApplyOwnFilter(sender As Object, e As RoutedEventArgs)
    End Sub
    Public Sub ChangeSource(sender As Object, e As EventArgs)
    End Sub
End Class

Partial Public Class UC_Map
    Public myMapView As Object
    Public brdMapSettings, brdMap, brd_SketchSave, btnSketchSave_Save As Object
    Public boolUseSketchEditor As Boolean
    Public boolShowAllObjects As Boolean
    Public MySceneView As Object
    Public DicKatasterGeoDaten, DicKatasterObjektArten As New Dictionary(Of Long, String)
    Public Sub SetUCMap_Loading(b As Boolean)
    End Sub
    Public Sub FillList_XY(ParamArray a() As Object)
    End Sub
    Public Sub FillList_Geostring(ParamArray a() As Object)
    End Sub
    Public Sub FillList_GeoType(ParamArray a() As Object)
    End Sub
End Class

Partial Public Module Mod_Funktionen
    Public strActFlexiModul, strActTelematikPath, strActFlexiFilter As String
    Public lngActGISVersion As Long
    Public boolAllowUC_Map As Boolean
    Public ObjActOpenArgsObject As Object
    ''' <summary>
    ''' Answers with an already completed task holding False for every version pair, so an Await on
    ''' it resumes at once without any GIS check.
    ''' </summary>
    Public Function CheckGIS(Version As Long, Needed As Long) As Task(Of Boolean)
        Return Task.FromResult(False)
    End Function
    ''' <summary>
    ''' True for every ID, so every module counts as accessible.
    ''' </summary>
    Public Function CheckIsModulAccess(DBObjectID As Long) As Boolean
        Return True
    End Function
    Public Sub ExportShape(DG As Object, Optional Modul As String = "")
    End Sub
    ' only for the compiler: ModExcel's exports, which no test here runs
    Public strActKunde As String
    Public Sub NAR(o As Object)
    End Sub
    ''' <summary>
    ''' Always the empty string, whatever control is passed.
    ''' </summary>
    Public Function GetUCFlexiFilter_GetFilter(UC As UC_Flexi) As String
        Return ""
    End Function
End Module
Partial Public Class UC_Flexi
    Public strFlexiName, ViewRowFilter As String
    ''' <summary>
    ''' Returns Nothing, so a caller gets no table to read rows from.
    ''' </summary>
    Public Function GetFilteredDT() As DataTable
        Return Nothing
    End Function
End Class
Namespace Global.System.Windows.Media
    Partial Public Class SolidColorBrush
        ''' <summary>
        ''' Has no setter and no initializer, so it always reads the default Color, with R, G and B
        ''' all zero.
        ''' </summary>
        Public ReadOnly Property Color As Color
    End Class
    Partial Public Structure Color
        Public R, G, B As Byte
    End Structure
End Namespace
Namespace Global.Microsoft.Win32
    ''' <summary>WPF's file dialog (ModExcel's template import): answered with Dateien, cancelled when there are none.</summary>
    Public Class OpenFileDialog
        ''' <summary>
        ''' Shared by every dialog: a test sets it before the code under test shows the dialog, and
        ''' Nothing makes ShowDialog answer as cancelled.
        ''' </summary>
        Public Shared Dateien As String()
        Public Property Multiselect As Boolean
        ''' <summary>
        ''' Read from Dateien when the dialog object is created, so a dialog made before a test sets
        ''' Dateien keeps the old array (for example Nothing) in FileNames.
        ''' </summary>
        Public ReadOnly Property FileNames As String() = Dateien
        Public Function ShowDialog() As Boolean?
            ' True whenever Dateien is set, even to an empty array, and False otherwise; it never
            ' returns Nothing.
            Return Dateien IsNot Nothing
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Controls
    ''' <summary>
    ''' A List(Of Object), so Add, AddRange, Clear and FindIndex work directly on the items a grid
    ''' or menu holds.
    ''' </summary>
    Public Class ItemCollection
        Inherits List(Of Object)
    End Class
    Public Class ControlTemplate : End Class
    Public Class Separator
        Inherits FrameworkElement
        Public Property Template As Object
    End Class
    Public Class ContextMenu
        Inherits ItemsControl
        Public Property Template As Object
        Public Property LayoutTransform As Object
    End Class
    Partial Public Class DataGrid
        Public Property ContextMenu As ContextMenu
        ''' <summary>
        ''' Clearing first keeps a repeated call from listing the items twice; afterwards the
        ''' selection holds every item in the order of Items.
        ''' </summary>
        Public Sub SelectAll()
            SelectedItems.Clear()
            SelectedItems.AddRange(Items)
        End Sub
    End Class
End Namespace
Namespace Global.System.Windows.Media
    Public Class ScaleTransform
        Public Property ScaleX As Double
        Public Property ScaleY As Double
        ''' <summary>
        ''' Stores both factors as given, with no range check.
        ''' </summary>
        Public Sub New(x As Double, y As Double)
            ScaleX = x : ScaleY = y
        End Sub
    End Class
End Namespace
Namespace Global.System.Windows.Input
    Partial Public Class Cursors
        Public Shared ReadOnly Property SizeNWSE As Object = "SizeNWSE"
    End Class
    Partial Public Class MouseButtonEventArgs
        Public Property OriginalSource As Object
    End Class
End Namespace
Namespace Global.System.Windows.Forms
    ''' <summary>The file dialog the Aufmaß workbook asks its folder with: answers with the folder a test sets (Nothing:
    ''' cancelled), the proposed file name in it.</summary>
    Public Class OpenFileDialog
        Implements IDisposable
        ''' <summary>
        ''' Shared by every dialog: Nothing makes ShowDialog cancel, and any other value is the
        ''' folder the chosen file lies in.
        ''' </summary>
        Public Shared Ordner As String
        Public Property Title As String
        Public Property InitialDirectory As String
        Public Property FileName As String
        Public Property CheckFileExists As Boolean
        Public Property CheckPathExists As Boolean
        Public Function ShowDialog() As DialogResult
            ' On cancel, FileName keeps the name the caller proposed.
            If Ordner Is Nothing Then Return DialogResult.Cancel
            ' Path.Combine puts the proposed name into the folder: folder Ablage and name
            ' Liste.xlsx give Ablage\Liste.xlsx. A rooted name wins over the folder, and a name
            ' still Nothing makes Path.Combine throw.
            FileName = IO.Path.Combine(Ordner, FileName)
            Return DialogResult.OK
        End Function
        ''' <summary>
        ''' Does nothing, so the caller's Using block ends the dialog without side effects.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
