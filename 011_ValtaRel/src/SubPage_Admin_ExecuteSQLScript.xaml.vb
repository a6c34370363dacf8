' Runs free SQL text typed by an administrator against the currently selected server and database.
' Saving passes a plausibility check and a yes/no confirmation, then executes the editor's text on
' a new connection and reports success or the exception message in the status bar.
Imports System.Data.SqlClient
Imports cyneren.base ' Referenziert Constanten/Variablen/Funktions etc. in valtaRel

Public Class SubPage_Admin_ExecuteSQLScript

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        SetHandler()
    End Sub

    Private Sub SetHandler()

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()
    End Sub

    Private Async Sub SaveData()
        Dim strMessage As String

        ' A non-empty result means the check failed, so only that message is shown and nothing is
        ' executed.
        strMessage = CheckBeforeSave(Me, False, True)
        If Len(strMessage) > 0 Then
            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilisierungsfehler", strMessage, "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = True Then
                Using Con As SqlConnection = MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5L, True, True, Nothing, -1)
                    ' This call is late-bound: the script is taken from the first child of the
                    ' editor's content, which must expose a Text property.
                    strMessage = UC_SQLText.Content.children(0).text
                    Try
                        ExecuteSQLString(strMessage, Con, 0, Nothing)
                        ShowStatusInfo("Script ausgeführt", "Green", 1, False)
                    Catch ex As Exception
                        ShowStatusInfo(ex.Message, "Red", 1, False)
                    End Try
                End Using
            End If
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        Call SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Call SetMTCForecolor(sender, e)
    End Sub
End Class
