' Saves the page's currently edited inspection entry in the background, as an insert when
' MainPagePropertys.boolNew is set and otherwise as an update of the selected grid row. The input
' controls are first checked by CheckBeforeSave and then by ValidateBeforeSave. Only then does
' Prüfung_Insert or Prüfung_Update run. The page is then reset, its lists reloaded and UC_Flexi
' rebuilt. Each abort after the first check shows a message and sets strCheckBeforeSave to
' "save_abort". The boolNew and boolSaveAndNext flags choose the branches and are both cleared at
' the end.
Imports System.Windows
Imports MahApps.Metro.Controls
Imports DinoBToolsInterface
Imports System.Data.SqlClient
Imports BaseModule.ImageFunktions
Imports ValtaRel.DinoDBFunctions
Imports System.CodeDom
Imports ClosedXML.Excel
Imports BaseModule
Imports cyneren.base.Functions

Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

#Region "CommandBuilder zum Speichern im Hintergrund, keine Lock-Funtkion, keine BackColor etc. Befehle"
    ''' <summary>
    ''' Every early exit returns before any database write, so a failed check leaves the record
    ''' unchanged.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task

        ' An update needs a selected row, because its ID is read from SelectedItems(0). A new
        ' entry needs no row.
        If MainPagePropertys.DGFlexi.SelectedIndex = -1 And MainPagePropertys.boolNew = False Then

            Await ShowMessageBox(CurrentWindow, "Kein Datensatz markiert", "Markieren Sie einen Datensatz in der Liste und versuchen es dann erneut!", "Ok", "", "", "", 0)
            strCheckBeforeSave = "save_abort"
            Exit Function

        Else
            ' A non-empty result is the error text itself. The exit below leaves that text in
            ' strCheckBeforeSave instead of "save_abort".
            strCheckBeforeSave = CheckBeforeSave(Me, False, True)

            If Len(strCheckBeforeSave) > 0 Then

                ' Wenn Felder gecheckt Plausibilitätsfehler
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
                Exit Function

            Else

                Dim lstValidateChanges As List(Of String)
                ' Plausibilitätsabfrage bei Neuem Eintrag bzw Änderung
                If MainPagePropertys.boolNew = True Then
                    ' For a new entry, mode 0 and ID 0 are passed, because no stored row exists
                    ' yet.
                    lstValidateChanges = ValidateBeforeSave(0, MainPagePropertys.boolNew, DDB.Tag, 0, UC_Kennzeichen.Content.children(0).selectedvalue, FormatStringToSQLDate(UC_NextDate.Content.children(0).text), UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing), Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))
                Else
                    ' For an edit, mode 1 and the first column of the selected row are passed,
                    ' with a null ID turned into 0.
                    lstValidateChanges = ValidateBeforeSave(1, MainPagePropertys.boolNew, DDB.Tag, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0), UC_Kennzeichen.Content.children(0).selectedvalue, FormatStringToSQLDate(UC_NextDate.Content.children(0).text), UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing), Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))
                End If

                ' Die Maske nicht sperren wenn Änderungskonflikte vorliegen
                If lstValidateChanges.Count > 0 Then
                    ' On a conflict, the second list element is shown as the message.
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", lstValidateChanges(1), "Ok", "", "", "", 0)
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                Else

                    ' Satztransaktion einleiten, Nun Speichern oder Speichern und Weiter oder nur Neu??
                    '----------------------------------------------------------------------------------
                    SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

                    ' This holds the row number returned by the insert or update. It later decides
                    ' which row the rebuilt grid selects.
                    Dim lngRowNum As Long
                    ' Wenn Neuer Eintrag dann Insert

                    If MainPagePropertys.boolNew Then
                        Dim strInsertValues As List(Of String) = Prüfung_Insert(0, 0, 1, FormatStringToSQLDate(UC_NextDate.Content.children(0).text), UC_Kennzeichen.Content.children(0).selectedvalue, UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing), Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))
                        ' The first list element is the result code. A value of -1 means the
                        ' insert failed, and element 1 then carries the reason.
                        lngRowNum = strInsertValues(0)

                        ' Jetzt noch prüfen ob Ergebnisvariable <> -1, wenn doch, dann Fehler aufgetreten.
                        ' Fehlerauswertung, Anweisung jetzt upzudaten, sleep und fehler-prozedure
                        If lngRowNum = -1 Then

                            ' The loading indicator is switched off before the message, so it does
                            ' not stay visible after the abort.
                            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strInsertValues(1), "Ok", "", "", "", 0)
                            strCheckBeforeSave = "save_abort"
                            Exit Function

                        End If

                    Else ' Wenn bearbeiteter Eintrag dann Update

                        ' The update passes the same field values as the validation, together with
                        ' DDB.Tag and the selected row's ID.
                        Dim strUpdateValues As List(Of String) = Prüfung_Update(1, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0), DDB.Tag, FormatStringToSQLDate(UC_NextDate.Content.children(0).text), UC_Kennzeichen.Content.children(0).selectedvalue, UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing), Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))
                        lngRowNum = strUpdateValues(0)

                        ' Jetzt noch prüfen ob Ergebnisvariable <> -1, wenn doch, dann Fehler aufgetreten.
                        ' Fehlerauswertung, Anweisung jetzt upzudaten, sleep und fehler-prozedure
                        If lngRowNum = -1 Or lngRowNum = -99 Then

                            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strUpdateValues(1), "Ok", "", "", "", 0)
                            strCheckBeforeSave = "save_abort"
                            Exit Function

                        End If

                    End If

                    ' Anmerkung: Hier muss bedacht werden, dass neue Einträge, ebenso wie geänderte Einträge im Flexigrid, in der Regel in Veränderter Sortierung in der Liste erscheinen.
                    ' Das heißt, dass man am besten über die ID oder DB_ROW_ID anklicken sollte.


                    ' Wenn Speichern und Weiter Workflow
                    If MainPagePropertys.boolSaveAndNext Then

                        ' Variante Speichern und Weiter

                        ' Hier erstmal LockSetting aufnehmen
                        Dim lstLockFieldsSave As List(Of Object)
                        ' In save-and-next, the current lock state of the fields is recorded. The
                        ' change-check list is rebuilt from it, so the next entry is compared
                        ' against the fields as they stand after this save.
                        lstLockFieldsSave = SetFields_NoticeLockFields(Me)
                        ' Felder-Check-Liste zurücksetzen. Die Check-Liste neu aufbauen.

                        MainPagePropertys.lstCheckChanges.Clear()
                        For i As Integer = 0 To lstLockFieldsSave.Count - 1
                            MainPagePropertys.lstCheckChanges.Add(lstLockFieldsSave(i))
                        Next


                    Else

                        ' In a plain save, DDB is re-enabled and change tracking is emptied.
                        DDB.IsEnabled = True
                        MainPagePropertys.lstCheckChanges.Clear()

                    End If

                    ' Clearing the flag here means a following save is treated as an update.
                    MainPagePropertys.boolNew = False

                    ' The lock overlays are hidden and the save buttons switched off, returning
                    ' the page to its idle state.
                    SetFields_LockVisibility(Visibility.Collapsed, Me)
                    ShowPageSaveButton(False, Me, False, Me.btnAbort, Me.btnSave, Me.btnNew, Me.btnSaveAndNext, Me.UC_Flexi, 0)

                    ' The monthly and KM lists and the year choices are reloaded, so they include
                    ' the saved values.
                    LoadElements_Monthly()
                    LoadElements_KM()
                    SetDDB_Year()

                    ' For example, if the save returned 57, the grid is rebuilt with 57 in the
                    ' argument where the fallback branch passes the current grid index. Saved rows
                    ' may move after sorting, so they are found by this number rather than by
                    ' position.
                    If lngRowNum > 0 Then
                        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngRowNum, -1, 0, False)
                        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
                    Else
                        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
                    End If

                    ' The month text is cleared only when entry continues with a new record.
                    If MainPagePropertys.boolSaveAndNext Then
                        TeBloSelectedMonth.Text = ""
                    End If
                    SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                    MainPagePropertys.boolSaveAndNext = False

                End If

            End If

        End If

    End Function
#End Region

End Class
