' Code-behind for a planning page that hosts a planner grid control. On initialization it hands
' its property object, buttons and help dropdown to a shared page-setup routine, builds the grid
' for the active database object, runs the grid's post-open check, and finally hides the loading
' overlay. Refresh repeats the same refresh-then-check order.
Imports MahApps.Metro.Controls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Syncfusion.UI.Xaml.Grid

Public Class MainPage_Arbeitszeiten
    ''' <summary>
    ''' Passed to the shared page routines; the page type is set and the source, area and table
    ''' field are left at zero or empty.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(Page_TypeEnum.PT_Arbeitszeiten) With {.lngSourceID = 0,
                                                                                                .lngAreaID = 0,
                                                                                                .strTableIDField = "",
                                                                                                .ObjPage = Me}

    Public DT_1 As DataTable
    Public DT_2 As DataTable

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, CheckIsModulLesend, True, Nothing, 0, DDB_Help, False)
        ' The grid is built only after the shared page setup has run.
        UC_Planer.BuildGrid(lngActDBObjectID)
        UC_Planer.CheckRAZAfterOpen()

        ' Runs last, so the overlay stays visible while the grid loads.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Private Sub ExecStartUpProcedures()

    End Sub

    Public Sub SetComboboxen(ByVal SQLConn As SqlClient.SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible is handled; hiding the page does nothing.
        If CBool(e.NewValue) Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Arbeitszeiten/SubPage_Arbeitszeiten_Settings.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' The note is keyed by the page's database object ID, converted to text.
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(DirectCast(sender, DropDownButton))
    End Sub

    ''' <summary>
    ''' Gives other code access to the hosted planner grid.
    ''' </summary>
    Public Function GetUC_Planer() As UC_PlanerGrid
        Return UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' The post-open check is run again after reloading, just as during initialization.
        UC_Planer.RefreshGrid()
        UC_Planer.CheckRAZAfterOpen()
    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
