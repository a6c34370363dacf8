' Saves the personnel record shown on the page, guarding the save with validation and confirmation
' prompts, then writing one or several rows through SQL_SaveOrUpdate. Shared MainPagePropertys
' state drives the flow: boolNew selects insert or update, lstCheckChanges holds the changes that
' trigger prompts, and the DGFlexi selection lists the rows to update. Any abort leaves early with
' the default return of 0 and sets strCheckBeforeSave. A successful save resets the page's edit
' state and rebuilds the grid on the saved row.
Imports System.Windows
Imports Syncfusion.Windows.Controls.Grid

Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns the ID from the last SQL_SaveOrUpdate call that ran, or 0 when nothing was saved or
    ''' a check stopped the save.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of Long)

        If MainPagePropertys.boolNew = True Then
            ' For a new record, these two fields get the literal 0,0001 when blank, so they are
            ' not empty when CheckBeforeSave runs.
            If Me.UC_Euro.Content.children(0).text = "" Then Me.UC_Euro.Content.children(0).text = "0,0001"
            If Me.UC_PersExtern.Content.children(0).text = "" Then Me.UC_PersExtern.Content.children(0).text = "0,0001"
        End If

        ' A non-empty result is the validation message; it stays in strCheckBeforeSave and no save
        ' happens.
        strCheckBeforeSave = Mod_PageSettings.CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Exit Function
        End If

        ' For an existing record, a false answer from CheckAndShowMassenänderung stops the save
        ' and marks strCheckBeforeSave with "save_abort", so callers can tell a cancel from a
        ' validation error.
        If MainPagePropertys.boolNew = False AndAlso CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) = False Then
            strCheckBeforeSave = "save_abort"
            Exit Function
        End If

        If MainPagePropertys.boolNew = False Then
            ' CheckChangeImportantData gets the listed ID and the change list; when it reports
            ' true, the user must answer Ja, otherwise the save ends as "save_abort".
            If CheckChangeImportantData(New List(Of Long) From {-87930420}, MainPagePropertys.lstCheckChanges) = True Then
                If Await ShowMessageBox(CurrentWindow, "Personalnummer ändern", "Soll die Personalnummer wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein", "", "", 0) = False Then
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                End If
            End If
            If CheckChangeImportantData(New List(Of Long) From {1932831262}, MainPagePropertys.lstCheckChanges) = True Then
                If Await ShowMessageBox(CurrentWindow, "Transponder ändern", "Soll der Transponder wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein", "", "", 0) = False Then
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                End If
                ' An emptied transponder box is filled with deaktiviert_, the old value and today
                ' as year_month_day, with month and day padded to two digits (month 3 becomes 03).
                ' An old value already containing deaktiviert cannot be deactivated again, so the
                ' save aborts.
                If Len(UC_Transponder.Content.children(0).text) = 0 Then
                    If InStr(GetTransponder(MainPagePropertys.strActID), "deaktiviert") = 0 Then
                        UC_Transponder.Content.children(0).text = "deaktiviert_" & GetTransponder(MainPagePropertys.strActID) & "_" & Now.Year & "_" & Now.Month.ToString("00") & "_" & Now.Day.ToString("00")
                    Else
                        Await ShowMessageBox(CurrentWindow, "Transpondernummer", "Transpondernummer ist bereits deaktiviert und kann nicht nochmal deaktiviert werden.", "Ok", "", "", "", 0)
                        strCheckBeforeSave = "save_abort"
                        Exit Function
                    End If
                End If
            End If
        End If

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)
        Dim lngResult As Long = 0
        ' A new record in a past year can be carried forward: answering Ja saves it once for each
        ' year from lngActYear to the current year inclusive. A record two years back is saved
        ' three times, and the ID from the first year's save becomes the result.
        If lngActYear < Now.Year Then
            If MainPagePropertys.boolNew = True Then
                If Await ShowMessageBox(CurrentWindow, "Person nachziehen", "Soll die Person auch für die nachfolgenden Jahre angelegt werden?", "Ja", "Nein", "", "", 0) = True Then
                    Dim lngYear As Long = lngActYear
                    Dim lngActIDNew As Long = 0
                    For lngYear = lngActYear To Now.Year
                        lngResult = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngYear)
                        If lngYear = lngActYear Then lngActIDNew = lngResult
                    Next
                    If lngActIDNew > 0 Then lngResult = lngActIDNew
                Else
                    lngResult = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngActYear)
                End If
            Else
                ' Updates go to every selected grid row, reading each ID from the strTableIDField
                ' column. Rows failing SQL_CheckAbhaengigkeiten are skipped, so lngResult holds
                ' the ID of the last row actually saved.
                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    Dim lngPersPreissicherID As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)
                    If Await Me.SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew = True, 0, lngPersPreissicherID), lngActYear) = True Then
                        lngResult = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, lngPersPreissicherID), lngActYear)
                    End If
                Next
            End If
        Else
            If MainPagePropertys.boolNew = True Then
                lngResult = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngActYear)
            Else
                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    Dim lngPersPreissicherID As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)
                    If Await Me.SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew = True, 0, lngPersPreissicherID), lngActYear) = True Then
                        lngResult = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, lngPersPreissicherID), lngActYear)
                    End If
                Next
            End If
        End If

        'lngResult=0 => Nothing to save
        'lngResult>0 => Save or Update      
        If lngResult = 0 AndAlso CheckIsDeleted(MainPagePropertys, "löschen|") = False Then
            ' With nothing saved and no deletion flagged, only the loading indicator is hidden,
            ' and the function returns 0 without resetting the edit state.
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        Else
            If MainPagePropertys.boolNew = False Then
                CheckMessageChangePreise(New List(Of Long) From {-1234354979, -601734950}, MainPagePropertys.lstCheckChanges)
            End If
            If MainPagePropertys.boolSaveAndNext = True Then
                ' Save-and-next keeps the fields returned by SetFields_NoticeLockFields as the new
                ' change list instead of leaving it empty.
                Dim lstChanges As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For n = 0 To lstChanges.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstChanges(n))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If
            ' The record now exists, so later saves update it; the lock fields are hidden and the
            ' buttons return to their non-editing state.
            MainPagePropertys.boolNew = False
            SetFields_LockVisibility(Visibility.Collapsed, Me)
            ShowPageSaveButton(False, Me, False, Me.btnAbort, Me.btnSave, Me.btnNew, Me.btnSaveAndNext, Me.UC_Flexi, 0)

            ' The grid is rebuilt selecting the saved ID. After a save that returned 0 it keeps
            ' the previous selected index, and after a delete it is not rebuilt here.
            If lngResult > 0 Then
                Me.UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngResult, -1, 0, False)
            ElseIf MainPagePropertys.boolDelete = False Then
                Me.UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
            End If

            ' Both one-shot flags are cleared so the next save starts from the defaults.
            MainPagePropertys.boolSaveAndNext = False
            MainPagePropertys.boolDelete = False
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            Return lngResult
        End If


    End Function


End Class
