' Code-behind for a page that hosts a planner grid control: on initialization it passes its
' controls to the shared page-loading routine, builds the grid for the active database object and
' updates the main window's loading indicator, while event handlers forward visibility, settings,
' note and refresh actions to shared routines or the grid.
Imports System.Windows

Public Class MainPage_Schichtplanung
    ''' <summary>
    ''' ObjPage points back to this page, so the shared routines that receive this object can reach
    ''' the page itself.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(120) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}

    Private Sub Page_Initialized(ByVal sender As Object, ByVal e As EventArgs)
        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)
        ' Runs only after PageLoadStartParameter has set up the page.
        UC_Planer.BuildGrid(lngActDBObjectID)
        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        Call LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is an Object converted to Boolean here, so only becoming visible triggers the
        ' call.
        If e.NewValue Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Personal/SubPage_Personalplanung_Settings.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        Call SetDDB_OwnNotes(sender)
    End Sub

    Public Function GetUC_Planer() As UC_PlanerGrid
        Return UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' Refreshes only the planner grid.
        UC_Planer.RefreshGrid()
    End Sub
End Class
