' A WPF personnel-planning page that passes start-up, visibility and notes handling to shared
' helper routines, and sends grid building and refreshing to its embedded UC_Planer control.
Imports System.Data.SqlClient
Imports System.Windows
Public Class MainPage_Personalplanung
    ''' <summary>
    ''' Setting ObjPage to Me lets the shared helpers that receive this object reach back to this
    ''' page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(77) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    Dim UC As Object


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
        ' The grid is built only after the page start-up call, keyed by lngActDBObjectID, which is
        ' not set in this class.
        Me.UC_Planer.BuildGrid(lngActDBObjectID)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only a change to visible runs the helper; hiding the page does nothing.
        If CBool(e.NewValue) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' The pack path must match the sub page's resource location, or the switch cannot find the
        ' page.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Personal/SubPage_Personalplanung_Settings.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        Call MakeFunction(enuCustomFunctions.OwnNotes, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        Call SetDDB_OwnNotes(sender)
    End Sub

    ''' <summary>
    ''' Gives outside code access to the planner grid.
    ''' </summary>
    Public Function GetUC_Planer() As UC_PlanerGrid
        Return Me.UC_Planer
    End Function

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        Me.UC_Planer.RefreshGrid()
    End Sub

    Private Sub btnAntraege_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Personal/SubPage_Personalplanung_Anträge.xaml", True)
    End Sub
End Class
