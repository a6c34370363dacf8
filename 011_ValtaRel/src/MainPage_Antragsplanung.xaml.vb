' Hosts a planning grid inside a page whose shared setup, visibility handling, settings screen and
' note functions are handed to module-level helpers. MainPagePropertys carries the page's
' identifiers and a reference back to the page, and is passed to those helpers. Page_Initialized
' must register the page's controls before the grid is built. The refresh button afterwards only
' refreshes the grid and never rebuilds it.
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Public Class MainPage_Antragsplanung

    ''' <summary>
    ''' Created during field initialisation, so it already exists when Page_Initialized hands it to
    ''' PageLoadStartParameter; ObjPage = Me lets the shared helpers reach back to this page, and
    ''' "FUGID" names the table's ID field.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(122) With {.lngSourceID = 5, .lngAreaID = 0, .strTableIDField = "FUGID", .ObjPage = Me}
    Private TimerSetData As New Threading.DispatcherTimer With {.Tag = "Start"}
    '---------------------------------------------------------------------------------------------------------------------------
    ' Page_Initialized
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Arguments are positional, so their order must stay as it is; Nothing fills the slots for
        ' controls this page does not have, and the buttons and DDB_Help passed here are the ones
        ' the shared loader wires up.
        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)
        ' The planning grid is built once here, as on the other planning pages.
        UC_Planer.BuildGrid(lngActDBObjectID)
        ' Placed after BuildGrid so the loading-window call is made only once the grid exists; its
        ' message and numbers are passed through unchanged.
        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' PageSettings setzen
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub SetPageSettings()
        ' Settings are looked up by strActModul, a module-level value, not by anything in
        ' MainPagePropertys.
        Call LoadPageSettings(strActModul)
    End Sub

    '---------------------------------------------------------------------------------------------------------------------------
    ' sucht nach Comboboxen die gesetzt werden sollen z.B ITB, etc.
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub SetComboboxen(ByVal SQLConn As SqlConnection)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' IsVisible der Page wenn sie sichtbar geschaltet wurde
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue arrives as a boxed Boolean; only the change to visible triggers the shared
        ' handler, and hiding the page does nothing.
        If e.NewValue Then Call PageVisibleChange_ToVisible(MainPagePropertys)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' btnPageSettings_Click ' Füllt die Page mit Daten
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' The pack URI names a XAML resource in the ValtaRel assembly; moving or renaming
        ' SubPage_Personalplanung_Settings.xaml means updating this string, as nothing checks it at compile
        ' time.
        Call SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Personal/SubPage_Personalplanung_Settings.xaml", True)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' GetUC_Flexi
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function GetUC_Flexi() As UC_Flexi
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    ' GetUC_Map
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function GetUC_Map() As UC_Map
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    ' GetDGFlexi
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function GetDGFlexi() As DataGrid
        ' Returns the grid held in MainPagePropertys, not a control declared on this page, so
        ' callers get whatever the shared helpers stored there.
        Return MainPagePropertys.DGFlexi
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    ' RefreshPage
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub RefreshPage()
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' MI_Help_Notes_Click
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' The note is tied to this page through lngDBObjectID from MainPagePropertys.
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------
    ' DDB_Help_Click
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        ' The clicked drop-down button itself is passed, so the helper works on the control that
        ' raised the click.
        Call SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Lets code outside the page reach the planner control built during initialisation.
    ''' </summary>
    Public Function GetUC_Planer() As UC_PlanerGrid
        Return UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' Refreshes the existing grid only; BuildGrid is not repeated, so the structure set up
        ' during initialisation stays in place.
        UC_Planer.RefreshGrid()
    End Sub
End Class
