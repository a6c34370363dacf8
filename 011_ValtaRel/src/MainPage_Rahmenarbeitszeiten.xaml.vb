' Code-behind for a page that hosts a planner grid and hands its setup and events to shared helper
' routines. On initialization it passes its own controls and property object to
' PageLoadStartParameter, then builds the planner grid for lngActDBObjectID. After that it calls
' SetLoadingMainWindow with False.
Imports System.Windows

Public Class MainPage_Rahmenarbeitszeiten
    ''' <summary>
    ''' One property object describes this page and points back to it through ObjPage. The load and
    ''' visibility helpers both receive this same instance, so they share its state.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(130) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    Public DT_1 As DataTable
    Public DT_2 As DataTable

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, CheckIsModulLesend, True, Nothing, 0, DDB_Help, False)

        ' The grid is built only after the page's start parameters have been applied.
        UC_Planer.BuildGrid(lngActDBObjectID)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
        Exit Sub
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Private Sub ExecStartUpProcedures()

    End Sub

    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only a change to visible is handled. Hiding the page triggers nothing.
        If CBool(e.NewValue) Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' The pack URI must match the settings page's path inside the ValtaRel assembly; moving or
        ' renaming that XAML breaks this button.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Rahmenarbeitszeiten/SubPage_Rahmenarbeitszeiten_Settings.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' The note is tied to this page's lngDBObjectID, passed as a string.
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(CType(sender, MahApps.Metro.Controls.DropDownButton))
    End Sub

    ''' <summary>
    ''' Gives other code access to the embedded planner grid.
    ''' </summary>
    Public Function GetUC_Planer() As UC_PlanerGrid
        GetUC_Planer = UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' Refreshing is handled entirely by the grid.
        UC_Planer.RefreshGrid()
    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
