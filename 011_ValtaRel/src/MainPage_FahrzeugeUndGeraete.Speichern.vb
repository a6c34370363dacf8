' Saves the vehicle/device record or records of the page and returns the id to select afterwards,
' or 0. It first validates the input and asks for confirmations, then writes through
' SQL_SaveOrUpdate, for one year or for several. It then applies device-group prices with
' CheckAndSetGerätegruppe, resets change tracking, lock state and buttons, and rebuilds the grid.
' strDeletedFZ, strCheckBeforeSave and the MainPagePropertys flags are shared state that is read
' and reset along the way.
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports Syncfusion.Windows.Controls.Grid
Imports cyneren.base.SetValues
Imports cyneren.base.SQL

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits Page

    Private Async Function SaveWithoutLockScreen() As Task(Of Long)

        ' Cleared first so that only vehicles collected during this save appear in the
        ' open-inspection message and force the 0 result at the end.
        strDeletedFZ = ""

        ' New records get numeric defaults in empty price and percent fields, so an empty price
        ' becomes "0,00" before the validation and saving below.
        If MainPagePropertys.boolNew Then
            If UC_Preis.Content.children(0).text = "" Then UC_Preis.Content.children(0).text = "0,00"
            If UC_Extern.Content.children(0).text = "" Then UC_Extern.Content.children(0).text = "0,00"

            If UC_txtProzente.Content.children(0).text = "" Then UC_txtProzente.Content.children(0).text = "0"
        End If

        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        ' Any text from CheckBeforeSave is a validation failure: it is shown and the save stops
        ' before anything is written.
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Return 0
        End If

        ' Existing records get extra checks, and each failure sets strCheckBeforeSave to
        ' "save_abort". For example, an internal price of "-5,00" converts to -5 and aborts.
        If Not MainPagePropertys.boolNew Then

            If Len(UC_TBID.Content.children(0).text) = 0 Or UC_TBID.Content.children(0).text = "0" Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Scan-Nr darf nicht leer oder 0 sein!", "Ok", "", "", "", 0)
                strCheckBeforeSave = "save_abort"
                Return 0
            End If

            If CDec(UC_Preis.Content.children(0).text) < 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis (intern) darf nicht kleiner als 0 € sein!", "Ok", "", "", "", 0)
                strCheckBeforeSave = "save_abort"
                Return 0
            End If

            If CDec(UC_Extern.Content.children(0).text) < 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Preis (extern) darf nicht kleiner als 0 € sein!", "Ok", "", "", "", 0)
                strCheckBeforeSave = "save_abort"
                Return 0
            End If

            ' A False result aborts with no further message from this method.
            If Await CheckKalkulation() = False Then
                strCheckBeforeSave = "save_abort"
                Return 0
            End If
        End If

        If Not MainPagePropertys.boolNew Then
            If Not CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) Then
                strCheckBeforeSave = "save_abort"
                Return 0
            End If
        End If

        ' Only for existing records: if CheckChangeImportantData reports a change for the listed
        ' id, the user must answer "Ja", and any other answer aborts.
        If Not MainPagePropertys.boolNew AndAlso CheckChangeImportantData(New List(Of Long) From {1312142677}, MainPagePropertys.lstCheckChanges) Then

            If Await ShowMessageBox(CurrentWindow, "Kennzeichen ändern", "Soll das Kennzeichen wirklich geändert werden?" & vbCrLf & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein", "", "", 0) <> True Then strCheckBeforeSave = "save_abort" : Return 0

        End If

        ' The loading indicator is shown from here on, and both exits below hide it again.
        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)

        Dim lngSaveFZID As Long
        Dim lngSafeCurrentYearFZID As Long

        ' Past year with a new record: the user may create it for every year up to the current
        ' one. An acting year two years back gives three saves.
        If lngActYear < Now.Year Then

            If MainPagePropertys.boolNew Then

                If Await ShowMessageBox(CurrentWindow, "Kennzeichen nachziehen", "Soll das Kennzeichen auch für die nachfolgenden Jahre angelegt werden?", "Ja", "Nein", "", "", 0) Then
                    For i = lngActYear To Now.Year
                        lngSaveFZID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), i)

                        If i = lngActYear Then
                            lngSafeCurrentYearFZID = lngSaveFZID
                        End If
                    Next
                    ' The acting year's id replaces the id of the last loop pass, so the grid
                    ' selects the record the user is working on.
                    If lngSafeCurrentYearFZID > 0 Then lngSaveFZID = lngSafeCurrentYearFZID
                Else
                    lngSaveFZID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), lngActYear)
                End If

            Else

                ' Each selected grid row is saved separately once its dependency check passes.
                ' lngSaveFZID ends as the id of the last successful save.
                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1

                    Dim intSelRow As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)

                    If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew, 0, intSelRow), lngActYear) Then
                        lngSaveFZID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, intSelRow), lngActYear)
                    End If
                Next

            End If

        Else

            If MainPagePropertys.boolNew Then

                lngSaveFZID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), lngActYear)

            Else

                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1

                    Dim intSelRow As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField)

                    ' Rows for which FindPrueftermineBeforeDelete is True are not saved, but their
                    ' id still becomes the result so the grid can reselect them.
                    If Not FindPrueftermineBeforeDelete(intSelRow) Then
                        If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew, 0, intSelRow), lngActYear) Then
                            lngSaveFZID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, intSelRow), lngActYear)
                        End If
                    Else
                        lngSaveFZID = intSelRow
                    End If
                Next

                If Len(strDeletedFZ) > 0 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Für nachfolgende Fahrzeuge/Geräte gibt es noch offene Prüftermine." & vbCrLf &
                                         "Sie müssen diese erst löschen, um das Fahrzeug/Gerät deaktivieren zu können." & vbCrLf & vbCrLf & strDeletedFZ, "Ok", "", "", "", 0)
                End If

            End If

        End If


        ' Nothing saved and CheckIsDeleted did not match: hide the indicator and leave with the
        ' default result 0.
        If lngSaveFZID = 0 AndAlso Not CheckIsDeleted(MainPagePropertys, "löschen|") Then

            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            Exit Function

        End If

        ' The group prices are reapplied on a separate connection, after the records are written,
        ' so saved group assignments are included.
        Using sqlConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            CheckAndSetGerätegruppe(lngActClientID, lngActYear, sqlConn)
        End Using

        If Not MainPagePropertys.boolNew Then
            CheckMessageChangePreise(New List(Of Long) From {-598490967, -1760513098}, MainPagePropertys.lstCheckChanges)
        End If

        ' For save-and-next, the change list is refilled from the lock fields so the next entry
        ' tracks the same fields. Otherwise it is cleared.
        If MainPagePropertys.boolSaveAndNext Then
            Dim Fields = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For i = 0 To Fields.Count - 1
                MainPagePropertys.lstCheckChanges.Add(Fields(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        ' Captured before the reset so the price message below still knows that this save was an
        ' insert.
        Dim boolIsNew = MainPagePropertys.boolNew
        MainPagePropertys.boolNew = False

        'Locker wieder aktivieren
        SetFields_LockVisibility(Visibility.Collapsed, Me)

        'Button "Abbrechen" und "Speichern" auf "unsichtbar" setzen
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ' With a positive id the grid is rebuilt selecting that record. Otherwise it reselects the
        ' previous index, unless this save was a delete.
        If lngSaveFZID > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngSaveFZID, -1, 0, False)

            If boolIsNew And MustShowPreisMessage(lngSaveFZID) Then
                Await ShowMessageBox(CurrentWindow, "Datensatz gespeichert", "Der interne & externe Preis wurde vorerst auf " &
                                  "0,00 € festgelegt und kann unter dem Reiter 'Kalkulation' angepasst werden.", "Ok", "", "", "", 0)
            End If


        Else
            If Not MainPagePropertys.boolDelete Then
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
            End If
        End If

        ' Both flags are reset here so that they only affect this one save.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        ' Open inspections make the result 0 even if other selected rows were saved.
        If Len(strDeletedFZ) > 0 Then lngSaveFZID = 0

        Return lngSaveFZID

    End Function

    ''' <summary>
    ''' After a save: vehicles and devices of the client and year that belong to a device group
    ''' with a group price take that price, Extern adding their own txtProzente percent (as the
    ''' group page's recalculation does). Groups without a price leave their members as they are.
    ''' </summary>
    Private Sub CheckAndSetGerätegruppe(ClientID As Long, Year As Long, SQLConn As SqlConnection)
        ' Only groups with a price above 0 are joined. For example, a group price of 100 with
        ' txtProzente 20 gives Preis 100 and Extern 120, and a NULL percent gives Extern 100.
        Using cmd As New SqlCommand("UPDATE tblFahrzeugeundGeräte
            SET tblFahrzeugeundGeräte.Preis = tblGerätegruppe.GeraeteGruppenEuro, tblFahrzeugeundGeräte.Extern = (tblGerätegruppe.GeraeteGruppenEuro + (tblGerätegruppe.GeraeteGruppenEuro * ISNULL(tblFahrzeugeundGeräte.txtProzente,0)/100))
            FROM dbo.tblFahrzeugeundGeräte INNER JOIN dbo.tblGerätegruppe ON tblGerätegruppe.ClientID = tblFahrzeugeundGeräte.ClientID AND tblGerätegruppe.GeräteGrID = tblFahrzeugeundGeräte.GeräteGrID
            WHERE tblFahrzeugeundGeräte.ClientID = @ClientID AND tblFahrzeugeundGeräte.Year = @Year AND tblGerätegruppe.GeraeteGruppenEuro>0", SQLConn)
            ' AddWithValue infers the parameter types from the Long arguments.
            cmd.Parameters.AddWithValue("@ClientID", ClientID)
            cmd.Parameters.AddWithValue("@Year", Year)
            ' ExecuteNonQuery requires SQLConn to be open already.
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Class
