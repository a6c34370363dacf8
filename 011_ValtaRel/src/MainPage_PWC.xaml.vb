' Code-behind for a WPF page that lists PWC records in the UC_Flexi grid and shows the selected
' record in bound fields. On initialization it reads the data through Mod_PWC, then passes its
' controls, the shared MainPagePropertys object and TimerSetData to Mod_PageSettings.
' MainPagePropertys is the state that this page and the module helpers share: the current ID, the
' selection guard flags, the watch list (Merkliste) and a back-reference to the page. Each
' selection change stores the new ID, fills the fields and re-arms the timer. Deactivate, restore
' and copy act on the stored ID after confirmation dialogs.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class MainPage_PWC


    ''' <summary>
    ''' ObjPage = Me lets module code reach back into this page, and strTableIDField names the grid
    ''' column that the selection handler reads IDs from.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(Enumeratoren.dinobTable.PWC) With {.lngSourceID = 49, .lngAreaID = 0, .strTableIDField = "ID", .ObjPage = Me}
    ''' <summary>
    ''' The timer is handed to PageLoadStartParameter and re-armed on each selection change through
    ''' SetPagePrecedureTimer; GoSetData stops it.
    ''' </summary>
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Data is read with True here, before page settings are applied; RefreshPage reads with
        ' False.
        ExecStartUpProcedures()

        Dim lngGoToID As Long = Mod_Funktionen.GetJumpToID(False)

        AddHandler btnRefresh.Click, Sub() RefreshPage()

        Mod_PageSettings.PageLoadStartParameter(MainPagePropertys, txtStartmenuUser,
                                                Grid_Page,
                                                UC_Flexi, Nothing, Nothing, Nothing,
                                                btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        Mod_Funktionen.SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub

    Private Sub ExecStartUpProcedures()

        Mod_PWC.ReadPWCData(True)

    End Sub

    Public Sub SetPageSettings()
        Mod_PageSettings.LoadPageSettings(strActModul)
    End Sub

    Public Sub SetDeletePanel(boolState As Boolean)

    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub


#Region "Page Defaults"
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' NewValue is an Object and is converted implicitly to Boolean, so only the change to
        ' visible runs the page's visible routine.
        If e.NewValue Then
            Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Public Sub CopyFlexiRow()

        ' Copying runs only when lstCheckChanges is empty; with pending changes the call does
        ' nothing and gives no message.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then

            btnNew_Click(Nothing, Nothing)

            ' Fills the fields from the record in lngActID, and boolCopy then marks the form as a
            ' copy of that record.
            Mod_Fields.SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", False)

            MainPagePropertys.boolCopy = True

            Mod_Funktionen.ShowStatusInfo("Datensatz kopiert", "Green", 1, False)

        End If

    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveWithoutLockScreen()

    End Sub

    Public Async Sub DeleteFlexiRow()

        ' With more than one selected row the user is told to mark one row, and nothing is
        ' deactivated.
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Massenlöschen",
                                          "Massenlöschen ist zurzeit nicht möglich." & vbCrLf &
                                          "Markieren Sie lediglich einen Datensatz, um diesen zu deaktivieren.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Not Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Datensatz deaktivieren",
                                "Soll dieser Datensatz wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0) Then Exit Sub

        ' The ID is captured before SelectedIndex is changed, because the selection handler
        ' overwrites lngActID with the newly selected row's ID.
        Dim lngActID As Long = MainPagePropertys.lngActID

        BtnSave_Click(Nothing, Nothing)

        Dim DGFlexi As DataGrid = UC_Flexi.GetDGMain

        If DGFlexi.Items.Count > 0 Then
            ' Moves the selection to the first row; an empty grid keeps its current selection.
            DGFlexi.SelectedIndex = 0
        End If

        ' Drops the processed ID from the watch list and reloads it, so the list no longer offers
        ' that record.
        If MainPagePropertys.lstMerkliste.Contains(lngActID) Then

            MainPagePropertys.lstMerkliste.Remove(lngActID)

            UC_Flexi.ReloadMerkliste()

        End If

        Mod_Funktionen.ShowStatusInfo("Datensatz deaktiviert", "Green", 1, False)

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Seiteneinstellungen",
                            "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)

    End Sub

    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' boolAllowChanges is True only while this handler runs and is reset at the end, even when
        ' boolDontAllowSelectionChange skips the work.
        MainPagePropertys.boolAllowChanges = True

        'Falls eine Selection Changed Aktion nicht durchgeführt werden soll wird diese Variable auf TRUE gesetzt.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then

            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

                ' The selected row is indexed by the ID column name and implicitly converted to
                ' Long; lngOldID keeps the same value.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID 'Für Aktualisierungen

                Mod_Fields.SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

            End If

            ' Re-armed whenever the change is allowed, including when nothing is selected.
            Mod_PageSettings.SetPagePrecedureTimer(TimerSetData)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub

#End Region

    Public Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        ' The page has no map, so callers receive Nothing.
        Return Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Public Sub RefreshPage()

        ' Reloads the data first so that the grid refresh shows current values.
        Mod_PWC.ReadPWCData(False)
        Me.UC_Flexi.RefreshUCFlexi()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        Mod_Funktionen.MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)

        Mod_Funktionen.SetDDB_OwnNotes(sender)

    End Sub


    Private Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

    End Sub


    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stops the timer only if it is running; otherwise the call has no effect.
        If TimerSetData.IsEnabled Then

            TimerSetData.Stop()

        End If
    End Sub


    Private Async Sub SaveWithoutLockScreen()


    End Sub

    Private Async Sub btnRestore_Click(sender As Object, e As RoutedEventArgs)

        ' A SelectedIndex of -1 means no row is selected, and nothing happens.
        If Not UC_Flexi.GetDGMain.SelectedIndex = -1 Then

            If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Objekt wiederherstellen",
                            "Soll das selektierte Objekt wiederhergestellt werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

            ' The Using block disposes the connection right after the single update.
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Dim dictFieldValue As New Dictionary(Of String, String)

                ' The Integer 0 is implicitly converted to the String "0" by the dictionary; the
                ' update then sets Löschen on the row whose FuGID equals lngActID.
                dictFieldValue.Add("Löschen", 0)

                SQL.UpdateTable("tblFahrzeugeundGeräte", "FuGID", MainPagePropertys.lngActID, "", dictFieldValue, SQLConn)

            End Using

            ' The grid refresh runs after the connection has been closed.
            Mod_Funktionen.RefreshUCFlexi(Nothing, Nothing)

        End If

    End Sub

    Public Async Sub Restore()

        If Not UC_Flexi.GetDGMain.SelectedIndex = -1 Then

            If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Datensatz aktivieren",
                            "Soll der selektierte Datensatz aktiviert werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

            ' The ID is captured before the selection moves to row 0, for the same reason as in
            ' DeleteFlexiRow.
            Dim lngActID As Long = MainPagePropertys.lngActID

            BtnSave_Click(Nothing, Nothing)

            Dim DGFlexi As DataGrid = UC_Flexi.GetDGMain

            If DGFlexi.Items.Count > 0 Then
                DGFlexi.SelectedIndex = 0
            End If

            If MainPagePropertys.lstMerkliste.Contains(lngActID) Then

                MainPagePropertys.lstMerkliste.Remove(lngActID)

                UC_Flexi.ReloadMerkliste()

            End If

            Mod_Funktionen.ShowStatusInfo("Datensatz deaktiviert", "Green", 1, False)

        End If

    End Sub

End Class
