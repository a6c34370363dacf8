' Handles three user actions on the rows selected in DGFlexi: billing them through a procedure in
' an external Access frontend, checking combo box input when focus leaves, and deleting rows.
' Billing and deleting both collect the selected FreieLagerID values into a comma-separated list,
' use a short-lived SqlConnection, and then call FillTempTable and UC_Flexi.ReloadTable. The page
' field boolBlocked is shared state. Billing requires every selected row's blocked state to match
' it, and deleting stops when it is True.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Partial Public Class MainPage_Ressourcenmanager
    Inherits Page

#Region "Kostenaufstellung"

    Public Async Sub MenuItem_Kostenaufstellung_Click(sender As Object, e As RoutedEventArgs)
        Dim strAZnrtemp As String = ""
        Dim strAuftragsNR As String

        ' The order number comes from column 9 of rowValues(0). DBNull becomes "", and either ""
        ' or "0" stops the billing.
        Dim objRowValue As Object = If(IsDBNull(rowValues(0).itemArray(9)), "", rowValues(0).itemArray(9))
        strAuftragsNR = CStr(objRowValue)

        If String.IsNullOrEmpty(strAuftragsNR) Or strAuftragsNR = "0" Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Eine Kostenaufstellung ist nur möglich, wenn der Datensatz einem Auftrag zugewiesen wurde.", "Ok", "", "", "", 0)
            Exit Sub
        Else
            ' When boolBlocked is True the confirmation is skipped, so blocked rows go straight to
            ' the per-row checks.
            If boolBlocked = False Then
                If Await ShowMessageBox(CurrentWindow, "Kostenaufstellung", "Soll dieser Auftrag wirklich abgerechnet werden?" & vbCrLf & "Die markierten Datensätze sind anschließend gesperrt.",
                                                  "Ja", "Nein", "", "", 0) = False Then
                    Exit Sub
                End If
            End If
        End If

        'Checks ob die Sätze ok sind
        Dim SQLstr As String = ""
        Dim tempConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        Try
            Try
                ' Each selected row is read again from tmptblFreieLagerausgabe, so the checks use
                ' database values rather than grid contents. The first mismatch ends the whole
                ' method before the frontend is contacted.
                For Each dataset In DGFlexi.SelectedItems
                    SQLstr = "SELECT FreieLagerID, DatDate, RealDate, Ressource, EPreis, Einheit, Menge, "
                    SQLstr &= " Herausgeber, Empfänger, AuftragsNR, SollZurück, geplRückgabeDatum, geplRückgabe, RückgabeAm,"
                    SQLstr &= " Kostenträger, Kostenstelle, actYear, datTimestamp, blockedFlag, strMonthName"
                    SQLstr &= " FROM tmptblFreieLagerausgabe WHERE FreieLagerID = " & dataset("FreieLagerID").ToString
                    rowValuesLocal = SQL.GetValuesFromSQL(SQLstr, tempConnection, 0)

                    ' Index 9 is AuftragsNR in the SELECT list above, so each row's order must
                    ' equal the one taken from rowValues.
                    If rowValuesLocal(0).itemArray(9).ToString <> strAuftragsNR Then
                        Await ShowMessageBox(CurrentWindow, "Hinweis",
                                             "Für die Kostenaufstellung müssen alle markierten Datensätze " &
                                             "zu einem Auftrag gehören.", "Ok", "", "", "", 0)
                        Exit Sub
                    End If

                    ' IDs build up with a trailing comma; for example, rows 12 and 15 give
                    ' "12,15,".
                    strAZnrtemp &= dataset("FreieLagerID").ToString & ","

                    SQLstr = "SELECT blockedFlag FROM tmptblFreieLagerausgabe WHERE FreieLagerID = " & dataset("freieLagerID")
                    Dim blnBlocked As Boolean
                    ' Only the exact string "frei" counts as unblocked. Any other result,
                    ' including an empty one, is treated as blocked.
                    If "frei" = SQL.GetSingleStringFromSQL(SQLstr, tempConnection, 0) Then
                        blnBlocked = False
                    Else
                        blnBlocked = True
                    End If

                    If blnBlocked <> boolBlocked Then
                        Await ShowMessageBox(CurrentWindow, "Hinweis",
                                             "Abgerechnete und nicht-abgerechnete Datensätze können nicht gemischt werden.", "Ok", "", "", "", 0)
                        Exit Sub
                    End If

                Next


            Catch ex As Exception
                MsgBox("Fehler beim Öffnen der Kostenaufstellung. " & ex.Message)
                Exit Sub

            End Try


        Finally
            ' Disposes the connection on every exit from the checks, including the early Exit Sub
            ' paths and the Catch branch.
            If tempConnection IsNot Nothing Then tempConnection.Dispose()
        End Try

        'Ok, alles geprüft, '
        SetLoadingMainWindow(True, "Daten werden geladen...", 30, False, 0, True)
        ' Drops the trailing comma, turning "12,15," into "12,15". This expects at least one
        ' selected row, so that there is a comma to remove.
        strAZnrtemp = strAZnrtemp.Substring(0, strAZnrtemp.Length - 1) 'konvertierung auftragsnummer wurde weggelassen

        ' Every exit after the loading indicator is shown switches it off again before the message
        ' appears.
        If Len(strActFrontendPath) = 0 Then
            SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Frontendpfad wurde nicht eingetragen.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' objAccess is typed as Object, so the later Run call is bound late and resolved at
        ' runtime.
        Dim objAccess As Object = GetValues.GetAccessObject(strActFrontendPath)

        If objAccess Is Nothing Then
            SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Fehler beim Weiterleiten der Daten an DINOB.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' Four 100 ms pauses, each followed by DoEvents, process pending Windows Forms messages
        ' for about 400 ms before the procedure is invoked.
        For i As Integer = 0 To 3
            Thread.Sleep(100)
            System.Windows.Forms.Application.DoEvents()
        Next

        Try
            ' Passes the comma-separated IDs to the external procedure. Errors are reported, and
            ' the Finally block reloads the table either way.
            objAccess.Run("docRechnungWarenausgabe", strAZnrtemp)
        Catch ex As Exception
            MsgBox("Fehler beim Weiterleiten der Daten an DINOB. " & ex.Message)
        Finally
            FillTempTable()
            UC_Flexi.ReloadTable()
        End Try

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
        ' Selection is cleared after the reload, so no row from the billed set stays selected.
        DGFlexi.SelectedIndex = -1
        SetFocusOnID()
    End Sub

#End Region

#Region "3. Dropdowns validieren"

    Private Async Sub Cb_LostFocus(sender As Object, e As RoutedEventArgs)
        ' Empty text is accepted. The Ressource combo is not validated while strType is "A".
        If sender.text = "" OrElse (sender.name = "cb_Ressource" And strType = "A") Then
            Exit Sub
        End If

        ' Rejected input clears both SelectedItem and Text before the message, so the typed value
        ' does not remain in the box.
        If Check_Combobox_input(sender, e) = False Then
            sender.selectedItem = Nothing
            sender.text = ""
            Await ShowMessageBox(CurrentWindow, "Hinweis",
                           "Es können nur Werte eingegeben werden, die in der Auswahl vorhanden sind.", "Ok", "", "", "", 0)
        End If
    End Sub

#End Region

#Region "Daten löschen"

    Public Async Sub DeleteFlexiRow()

        Dim strFreieLagerIDs As String = ""

        ' IDs are joined with a trailing comma, as in billing. boolBlocked is the page-level flag,
        ' so the check inside the loop tests the same value for each row.
        For Each dataset In DGFlexi.SelectedItems
            strFreieLagerIDs &= dataset("FreieLagerID") & ","

            'nochmal block prüfen. Sicherheit!
            If boolBlocked = True Then
                Await ShowMessageBox(CurrentWindow, "Hinweis",
                        "Mindestens einer der gewählten Datensätze wurde bereits abgerechnet." & vbCrLf &
                        "Abgerechnete Datensätze können nicht gelöscht werden.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        Next

        ' The selection count only picks singular or plural wording. Declining either prompt
        ' leaves the database untouched.
        If DGFlexi.SelectedItems.Count > 1 Then
            If Await ShowMessageBox(CurrentWindow, "Löschen",
                                "Sollen diese Datensätze wirklich gelöscht werden?" & vbCrLf &
                                "Gelöschte Datensätze können nicht wiederhergestellt werden!",
                                "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        Else
            If Await ShowMessageBox(CurrentWindow, "Löschen",
                               "Soll dieser Datensatz wirklich gelöscht werden?" & vbCrLf &
                               "Gelöschte Datensätze können nicht wiederhergestellt werden!",
                               "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If

        ' Removes the trailing comma so the list fits inside the IN (...) clause.
        strFreieLagerIDs = strFreieLagerIDs.Substring(0, strFreieLagerIDs.Length - 1)

        Using tempConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser,
                                                                 strActSQLPassword, 5, True, True, Nothing, -1)
            ' Deletes from dbo.tblfreieLagerausgabe, while the billing checks read
            ' tmptblFreieLagerausgabe. The same refresh pair used after billing runs afterwards.
            SQL.ExecuteSQLString("DELETE FROM dbo.tblfreieLagerausgabe WHERE FreieLagerID IN (" & strFreieLagerIDs & ")",
                         tempConnection, 0, Nothing)
        End Using

        FillTempTable()
        UC_Flexi.ReloadTable()

        ' After the refresh, the entry fields are cleared and the grid is enabled again before the
        ' green status message is shown.
        ClearFields()

        DGFlexi.IsEnabled = True

        ShowStatusInfo("Datensatz gelöscht", "Green", 2, False)

    End Sub

#End Region

End Class
