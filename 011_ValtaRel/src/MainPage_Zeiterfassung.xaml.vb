' Sets up a time-tracking page by passing its property object and controls to a shared
' page-loading routine, then building the embedded planner grid and updating the main window's
' loading display. The MainPagePropertys instance is the shared state: the load, visibility and
' note helpers all receive it. Most handlers do no work of their own. They pass the click on to
' the planner control or to shared helpers for notes, help and the settings subpage.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Public Class MainPage_Zeiterfassung
    ''' <summary>
    ''' One instance per page, carrying the value 101 and the page itself as ObjPage; the later
    ''' helper calls rely on receiving this same object.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(101) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    Private UC

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage,, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)
        ' Runs after PageLoadStartParameter and builds the grid from lngActDBObjectID, not from
        ' MainPagePropertys.lngDBObjectID.
        UC_Planer.BuildGrid(lngActDBObjectID)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)

    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub


    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is a boxed Boolean, so only the change to visible is handled; hiding the page
        ' does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)

    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Function GetUC_Planer() As UC_PlanerGrid
        Return UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        UC_Planer.RefreshGrid()
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Zeiterfassung/SubPage_Zeiterfassung_Settings.xaml", True)

    End Sub
End Class
