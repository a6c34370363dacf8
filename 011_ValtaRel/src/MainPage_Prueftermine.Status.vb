' Changes the Prüfstatus of the records selected in the grid, and checks whether an inspection
' date already has a later follow-up date. ChangeStatus works as a chain of guards (a selection
' exists, no unsaved edits, the status actually differs, bulk changes are allowed, the user
' confirms). Only then does it call the update routine for the chosen status, using values from
' the detail controls. After a successful change it reloads the monthly view, the year selector
' and the grid, then puts focus back on the active record.
Imports System.Data.SqlClient
Imports cyneren.base.Functions

Partial Public Class MainPage_Prueftermine
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' StatusID is compared as a string, so only "1" and "2" reach an update branch. Any other
    ''' value skips the update but still passes through the refresh at the end.
    ''' </summary>
    Public Async Sub ChangeStatus(ByVal StatusID As String)
        If MainPagePropertys.DGFlexi.SelectedIndex = -1 Then
            Await ShowMessageBox(CurrentWindow, "Kein Datensatz markiert", "Markieren Sie einen Datensatz in der Liste und versuchen es dann erneut!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        'Check if there are unsaved changes before change object status
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            Await ShowMessageBox(CurrentWindow, "Änderungen speichern", "Sie müssen Ihre Änderungen erst speichern, bevor der Status verändert werden kann.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        'check if change of status is possible selected items
        If MainPagePropertys.DGFlexi.SelectedItems.Count = 1 Then
            ' With a single selection, nothing happens when DDB.Tag already equals the requested
            ' StatusID.
            If DDB.Tag = StatusID Then Exit Sub
        Else
            Dim found As Boolean = True

            ' Found stays True only if every selected row's current Prüfstatus equals StatusID. In
            ' that case nothing changes and the method leaves.
            For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1 Step 1
                If StatusID <> GetPrüfstatus(CLng(MainPagePropertys.DGFlexi.SelectedItems(i).row.itemarray(0))) Then found = False
            Next

            If found Then Exit Sub
        End If

        'Check if change is possible
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            ' CheckMassenänderung signals that a bulk change is allowed by returning an empty
            ' string. Any text it returns is shown to the user as the reason for refusing.
            Dim strReturn As String = CheckMassenänderung()

            If Len(strReturn) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", strReturn, "Ok", "", "", "", 0)
                Exit Sub
            End If
        End If

        Dim Quest As Boolean = Await ShowMessageBox(CurrentWindow, "Prüfstatus ändern", "Soll der Prüfstatus wirklich geändert werden?", "Ja", "Nein", "", "", 0)

        ' Anything other than a True answer from the dialog, including "Nein", cancels without
        ' changing data.
        If Not Quest = True Then Exit Sub

        'Set New Status
        Select Case StatusID
            Case "1"
                'Check if there are missing attributes
                Dim lstCheckValue As List(Of String) = ValidateBeforeSave(1, False, StatusID,
                                                    Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0),
                                                    UC_Kennzeichen.Content.children(0).selectedvalue,
                                                    FormatStringToSQLDate(UC_NextDate.Content.children(0).text),
                                                    UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing),
                                                    Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))

                If lstCheckValue.Count > 0 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", lstCheckValue.Item(1), "Ok", "", "", "", 0)
                    Exit Sub
                End If

                ' Only the ID in column 0 of the first selected row is passed, even when several
                ' rows are selected.
                Dim lstReturn As List(Of String) =
                    Prüfung_Update(1, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0), StatusID,
                                                    FormatStringToSQLDate(UC_NextDate.Content.children(0).text),
                                                    UC_Kennzeichen.Content.children(0).selectedvalue,
                                                    UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing),
                                                    Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))

                ' The values -1 and -99 in the first element mark failure, and the second element
                ' holds the message. Otherwise the second element is shown as a green success
                ' notice.
                If lstReturn(0) = -1 Or lstReturn(0) = -99 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", lstReturn.Item(1), "Ok", "", "", "", 0)
                    Exit Sub
                Else
                    ShowStatusInfo(lstReturn.Item(1), "Green", 2, False)
                End If
            Case "2"
                'Status "abgelehnt" successing Mainpage is shown
                Dim lstReturn As List(Of String) =
                    Prüfung_Fortschreiben(3, Nz(MainPagePropertys.DGFlexi.SelectedItems(0).row.itemarray(0), 0),
                                                    StatusID,
                                                    FormatStringToSQLDate(UC_NextDate.Content.children(0).text),
                                                    UC_Kennzeichen.Content.children(0).selectedvalue,
                                                    UC_Prüfart.Content.children(0).selectedvalue, Nz(UC_NextKM.Content.children(0).text, Nothing),
                                                    Nz(UC_NextStd.Content.children(0).text, Nothing), Nz(UC_Kurznotiz.Content.children(0).text, Nothing))

                If lstReturn(0) = -1 Or lstReturn(0) = -99 Then
                    ' On failure, a message is shown only if the routine returned text alongside
                    ' the error code.
                    If lstReturn.Count > 1 Then
                        Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", lstReturn.Item(1), "Ok", "", "", "", 0)
                    End If
                    Exit Sub
                Else
                    ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
                End If
        End Select

        LoadElements_Monthly()
        SetDDB_Year()

        ' The active ID is read before BuildGrid runs, so that SetFocusonID can select the same
        ' record after the rebuild.
        Dim newId As Long = MainPagePropertys.lngActID

        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, -1, -1, 0, False)

        ' When the page was opened with arguments, the rebuilt grid is filtered back to that
        ' DBObjectID.
        If Len(MainPagePropertys.strOpenArgs) > 0 Then UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")

        UC_Flexi.SetFocusonID(newId, 0, "", True)
    End Sub

    Private Async Function HasFolgeterminAsync(ByVal SQLConn As SqlConnection, ByVal pruefTerminID As Long) As Task(Of Boolean)
        ' A non-positive ID returns False without touching the database.
        If pruefTerminID <= 0 Then Return False

        ' The self-join looks for another row with the same Kennzeichen and PrüfID and a higher
        ' PrüfTerminID. For example, ID 10 with a row 14 for the same plate and inspection type
        ' yields 1, so the function returns True. The CASE expression always returns exactly one
        ' row.
        Using cmd As New SqlCommand("SELECT CASE WHEN EXISTS (" &
                                    "   SELECT 1 " &
                                    "   FROM dbo.tblFahrzeugPrüfTermine AS T " &
                                    "   INNER JOIN dbo.tblFahrzeugPrüfTermine AS Prep " &
                                    "       ON Prep.Kennzeichen = T.Kennzeichen " &
                                    "       AND Prep.PrüfID = T.PrüfID " &
                                    "       AND Prep.PrüfTerminID > T.PrüfTerminID " &
                                    "   WHERE T.PrüfTerminID = @PruefTerminID" &
                                    ") THEN 1 ELSE 0 END", SQLConn)
            cmd.Parameters.Add("@PruefTerminID", SqlDbType.BigInt).Value = pruefTerminID
            ' ConfigureAwait(False) lets the rest of this function continue on a pool thread
            ' instead of the UI context. The connection passed in must already be open.
            Dim result As Object = Await cmd.ExecuteScalarAsync().ConfigureAwait(False)
            Return result IsNot Nothing AndAlso Convert.ToInt32(result) = 1
        End Using
    End Function

End Class
