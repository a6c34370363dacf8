' Code-behind actions for an inspection-date page: deleting the selected grid row, cancelling an
' edit, loading the detail sections for the active record, opening the settings page and
' save-and-next. Deletion first validates the current field values, then deletes, and on success
' stores the returned ID as the active one before reloading lists and grid. Shared state such as
' the active ID, the grid and the bookmark list lives in MainPagePropertys. GoSetData is driven by
' TimerSetData and stops it before loading.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports RENRIREX_Kernel
Imports Esri.ArcGISRuntime.Geometry
Imports DotSpatial.Projections
Imports cyneren.base

Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

    Public Async Sub DeleteFlexiRow()
        Dim DG As DataGrid = UC_Flexi.GetDGMain
        ' More than one selected row aborts. Later steps only ever read SelectedItems(0).
        If DG.SelectedItems.Count > 1 Then
            Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.")
            Exit Sub
        End If

        Dim boolResult As Boolean = Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein")
        If Not boolResult Then Exit Sub

        ' Captured before deleting because lngActID is overwritten with the ID returned by
        ' Prüfung_Delete. This earlier value is what gets removed from the bookmark list.
        Dim selectedID As Long = MainPagePropertys.lngActID

        ' Validation runs in mode 2 with the current field values. Any returned message blocks the
        ' deletion, and the entry at index 1 is shown.
        Dim strReturn As List(Of String) = ValidateBeforeSave(2, False, DDB.Tag, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0), UC_Kennzeichen.Content.children(0).selectedvalue, FormatStringToSQLDate(UC_NextDate.Content.children(0).text), UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing), Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))
        If strReturn.Count > 0 Then
            Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strReturn(1))
        Else
            Dim strReturnDelete As List(Of String) = Prüfung_Delete(2, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0))
            ' A first entry of -1 or -99 marks a failed delete, with the message in the second
            ' entry. Otherwise the first entry becomes the new active ID and the second is shown
            ' as green status text.
            If strReturnDelete(0) = -1 Or strReturnDelete(0) = -99 Then
                Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strReturnDelete(1))
            Else
                MainPagePropertys.lngActID = strReturnDelete(0)

                ShowStatusInfo(strReturnDelete(1), "Green")

                SetLoadingMainWindowMini(True, "Daten werden geladen...")
                LoadElements_Monthly()
                LoadElements_KM()

                ' After the rebuild, any open-args filter is reapplied, limiting rows to that
                ' DBObjectID.
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True)
                If Len(MainPagePropertys.strOpenArgs) > 0 Then
                    UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" + MainPagePropertys.strOpenArgs + "' |")
                End If

                ' Selecting the first row after the reload puts a record back into focus, if the
                ' grid has any rows.
                If DG.Items.Count > 0 Then
                    DG.SelectedIndex = 0
                End If

                If MainPagePropertys.lstMerkliste.Contains(selectedID) Then
                    MainPagePropertys.lstMerkliste.Remove(selectedID)
                    UC_Flexi.ReloadMerkliste()
                End If

                SetLoadingMainWindowMini(False)
            End If
        End If

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' The confirmation prompt appears only when tracked changes exist.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            Dim boolResult As Boolean = Await Mod_Funktionen.ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein")
            If Not boolResult Then Exit Sub
        End If

        ' Hiding the save buttons passes lngOldID, the record that was active before editing
        ' began.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)

        DDB.IsEnabled = True
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Public Async Sub GoSetData(sender As Object, e As EventArgs)
        ' Stopping the timer first keeps it from firing again while this load is in progress.
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        ' When a follow-up appointment exists, an info box is shown and the basis panel is
        ' disabled.
        If Await HasFolgeterminAsync(MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True), MainPagePropertys.lngActID) Then
            UC_InfoHasFolgeTermin.Visibility = Visibility.Visible
            WP_Basis.IsEnabled = False
        Else
            UC_InfoHasFolgeTermin.Visibility = Visibility.Collapsed
            WP_Basis.IsEnabled = True
        End If

        ' The five loaders are queued on the UI dispatcher without being awaited, so they run in
        ' this order after GoSetData returns.
        Dispatcher.InvokeAsync(Sub() LadeDaten_Kopfdaten())
        Dispatcher.InvokeAsync(Sub() LadeDaten_Kosten())
        Dispatcher.InvokeAsync(Sub() LoadData_Document())
        Dispatcher.InvokeAsync(Sub() LadeDaten_Erledigung())
        Dispatcher.InvokeAsync(Sub() LadeDaten_Plausibilitätsprüfung())
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_Prueftermine_Settings.xaml", True)
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True

        Await SaveWithoutLockScreen()

        ' A non-empty strCheckBeforeSave means the save was rejected, so the form is left as it
        ' is.
        If Len(strCheckBeforeSave) > 0 Then Exit Sub
        ' The form is cleared for a new record, and the save buttons are then shown with ID 0.
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

    End Sub

End Class
