' Code-behind for an admin page that shows the user object log. On initialization it hands its
' controls and a data timer to the shared page loader, draws the pie statistics and then hides the
' loading indicator. Selecting a grid row makes that row's LogID the current record, fills the
' fields and passes the timer to SetPagePrecedureTimer. The statistics count log entries per
' object: either only for the rows now in the grid or for the whole log. MainPagePropertys carries
' the state that these handlers share.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class MainPage_Admin_UserLog
    Inherits Page
    ''' <summary>
    ''' LogID is both the grid column read on selection and the key field name passed to SetFields.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(178) With {.lngSourceID = 50, .lngAreaID = 0, .strTableIDField = "LogID", .ObjPage = Me}
    Dim strSaveTablename As String = "tbl?"
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

#Region "Initialisierungsroutinen"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Routine zum Ausführen von USP, DB-Einstellungen, Tests
        ExecStartUpProcedures()

        Dim lngJumpToID As Long = CLng(GetJumpToID(False))
        ' SetStatistik follows this and returns without action while DGFlexi has no rows.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        SetStatistik(True)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub ExecStartUpProcedures()
        'Exec USP etc.
    End Sub
#End Region

#Region "Load Data"
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) Then
            'Changed to Visible
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' The flag is set only while this handler runs and is reset at its end, so it brackets the
        ' field updates.
        MainPagePropertys.boolAllowChanges = True
        ' When boolDontAllowSelectionChange is set, the selection change does not move the current
        ' record or touch the timer.
        If Not MainPagePropertys.boolDontAllowSelectionChange Then

            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                'Es gibt Zeilen im DGFlexi
                MainPagePropertys.lngActID = CLng(MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField))
                ' lngOldID is given the same value as lngActID, so after a selection both hold the
                ' selected LogID.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
            End If

            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map

    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(CType(sender, MahApps.Metro.Controls.DropDownButton))
    End Sub

    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stops the timer if it is running; if it is already stopped, nothing happens.
        If TimerSetData.IsEnabled Then
            TimerSetData.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons recompute the chart and load it, so switching the data scope refreshes it
    ''' at once.
    ''' </summary>
    Private Sub RB_Data_All_Click(sender As Object, e As RoutedEventArgs)
        SetStatistik(True)
    End Sub

    Private Sub RB_Data_Flexi_Click(sender As Object, e As RoutedEventArgs)
        SetStatistik(True)
    End Sub

    Public Sub SetStatistik(Optional LoadData As Boolean = False)
        ' With an empty grid, neither the query nor the chart title is changed.
        If MainPagePropertys.DGFlexi.Items.Count = 0 Then Exit Sub

        Dim sqlStatisticsSELECT As String = ""
        If RB_Data_Flexi.IsChecked Then
            'Für Flexible Daten 

            Dim strIDInFlexi As String = ""
            ' Non-numeric LogIDs are skipped, and CLng keeps the text built into the SQL numeric.
            ' Rows 5, "x" and 9 give "5,9," before the comma is trimmed.
            For i = 0 To MainPagePropertys.DGFlexi.Items.Count - 1
                Dim objLogID As Object = MainPagePropertys.DGFlexi.Items(i)("LogID")
                If IsNumeric(objLogID) Then
                    strIDInFlexi = strIDInFlexi & CLng(objLogID) & ","
                End If
            Next
            If Len(strIDInFlexi) > 0 Then
                strIDInFlexi = Left(strIDInFlexi, Len(strIDInFlexi) - 1)
            Else
                ' With no usable IDs the list becomes "0", which keeps the IN clause valid SQL.
                strIDInFlexi = "0"
            End If


            ' Gets the 50 objects with the most entries. Objects without a menu description get a
            ' placeholder, and the GROUP BY repeats the same ISNULL expression.
            sqlStatisticsSELECT = "SELECT TOP (50) L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>') AS ObjectMenuDescription, COUNT(*) AS Anzahl
                FROM dbo.tblCynerenUserObjectLog AS L
                LEFT JOIN dbo.tblSQLObject AS S ON S.CynerenObjectID = L.ObjectID
                WHERE L.LogID IN (" & strIDInFlexi & ") 
                GROUP BY L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>')
                ORDER BY Anzahl DESC"

            UCChart_Kuchen.UC_Statistik_Title = "TOP 50"
        Else
            'Für alle Daten

            sqlStatisticsSELECT = "SELECT TOP (50) L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>') AS ObjectMenuDescription, COUNT(*) AS Anzahl
                FROM dbo.tblCynerenUserObjectLog AS L
                LEFT JOIN dbo.tblSQLObject AS S ON S.CynerenObjectID = L.ObjectID
                GROUP BY L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>')
                ORDER BY Anzahl DESC"

            UCChart_Kuchen.UC_Statistik_Title = "TOP 50"

            ' Only in all-data mode is the content of every MetroTabItem in the page's logical
            ' tree enabled.
            For Each MTIChild As MahApps.Metro.Controls.MetroTabItem In FindLogicalChildren(Of MahApps.Metro.Controls.MetroTabItem)(Me)
                MTIChild.Content.IsEnabled = True
            Next
        End If

        ' The column names passed here match the aliases in the query. Without LoadData, the
        ' method builds the query and sets the title but loads nothing.
        If LoadData Then UCChart_Kuchen.SetStatistik(sqlStatisticsSELECT, "ObjectID", "ObjectMenuDescription", "Anzahl", 3, "", 2, True)
    End Sub
#End Region

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Only tells the user that the page has no settings.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

End Class
