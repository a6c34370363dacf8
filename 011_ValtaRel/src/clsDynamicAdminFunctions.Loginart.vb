' Three administrator actions share the global connection settings and current client ID. One lets
' the user choose the login mode (0, 1 or 2) and stores it as the client's "Loginart_TB2" field
' value. Another runs SQL Server's statistics update on the current database. The last takes a
' folder and a reduction percentage and passes the remaining percentage to DurchlaufeOrdner. Each
' action ends with a message box.
Imports System.Drawing.Imaging
Imports System.Windows
Imports MahApps.Metro.Controls.Dialogs
Imports nettopologysuite

Partial Public Class clsDynamicAdminFunctions



    Public Async Sub SetLoginart_TB2()


        Dim mySettings As New LoginDialogSettings With {
            .AffirmativeButtonText = "Bestätigen",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = 0,
            .NegativeButtonVisibility = Visibility.Visible
        }

        Dim strNewValue As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Login-Art wählen", "Tragen Sie die Zahl der gewünschten Login-Art ein:" & vbCrLf &
"0 = Liste" & vbCrLf &
"1 = PIN" & vbCrLf &
"2 = Benutzer/Passwort",
 mySettings)


        ' Comparing a String with Nothing in VB is also true for an empty string, so both a
        ' cancelled dialog and blank input end here.
        If strNewValue = Nothing Then

            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)

        ElseIf Not IsNumeric(strNewValue) Then

            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)

        Else

            ' IsNumeric accepts input such as "1.0" or " 2", but these exact string cases do not,
            ' so such input reaches Case Else.
            Select Case strNewValue

                Case "0", "1", "2"


                    Using myConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                        ' The result is only checked for being empty: with no rows the value is
                        ' inserted, otherwise the first returned string is used as the row ID for
                        ' the update.
                        Dim lsta As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, "", "", "Loginart_TB2", "", "", myConn)

                        If lsta.Count = 0 Then

                            Functions.SetFieldValue("", strNewValue, lngActClientID, "", "", "Loginart_TB2", "", "", myConn)

                        Else

                            Dim strID As String = lsta.Item(0)

                            Functions.UpdateFieldValue(0, "", strID, lngActClientID, "", "", "Loginart_TB2", "", "", "FieldValue", strNewValue, False, myConn)

                        End If

                    End Using


                    Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

                Case Else

                    Await ShowMessageBox(CurrentWindow, "Kompatibilitätskonflikt", "Diese Art steht leider nicht zur Verfügung.", "Ok", "", "", "", 0)

            End Select

        End If

    End Sub

    Public Async Sub UpdateStatsSQL()


        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = True Then

            Using cmdConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Try
                    ' sp_updatestats refreshes optimizer statistics for the tables of the
                    ' connected database; the timeout argument here is 0.
                    SQL.ExecuteSQLString("exec sp_updatestats", cmdConnection, 0, Nothing)
                Catch ex As Exception
                    ' An error is only shown, so the "Fertig" message below still appears after a
                    ' failure.
                    MsgBox(ex.Message)
                End Try

            End Using

            Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

        End If

    End Sub

    Public Async Sub ShrinkPicsInFolders()
        Dim strFolder As String = strActBackendPath & "\KE\" & Replace(strActClientname, " ", "")
        Dim fbd_filesValue As New System.Windows.Forms.FolderBrowserDialog


        If fbd_filesValue.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            If Len(fbd_filesValue.SelectedPath) = 0 Then
                Exit Sub
            End If

            Dim mySettings As New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = "10",
            .NegativeButtonVisibility = Visibility.Visible
        }

            Dim strNewValue As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Bilder verkleinern", "Tragen Sie die Prozentzahl ein, um wieviel die Bilder verkleinert werden sollen.",
     mySettings)

            ' Only values above 0 and up to 100 are accepted; any other input ends the method
            ' silently, with no message.
            If IsNothing(strNewValue) OrElse Not IsNumeric(strNewValue) OrElse CDbl(strNewValue) <= 0 OrElse CDbl(strNewValue) > 100 Then
                Exit Sub
            End If

            Mod_Funktionen.SetLoadingMainWindowMini(True, "Bilder werden verkleinert...", 30, True)


            ' The remaining size percentage is passed: 10 gives 90, and 12.5 gives 87.5, which
            ' CLng rounds to even, giving 88.
            DurchlaufeOrdner(fbd_filesValue.SelectedPath, CLng(100 - CDbl(strNewValue)))

            ' The indicator is cleared only after DurchlaufeOrdner returns, because the call is
            ' not awaited.
            Mod_Funktionen.SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)


            Await ShowMessageBox(CurrentWindow, "Fertig", " Vorgang abgeschlossen.", "Ok", "", "", "", 0)

        End If

    End Sub



End Class
