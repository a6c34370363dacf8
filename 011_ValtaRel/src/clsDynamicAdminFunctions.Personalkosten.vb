' Asks the user, through a confirmation and four successive input dialogs, for an optional
' personnel number, a start date, an end date and a numeric identifier, then runs the stored
' procedure dbo.PersonalCostsRecalc once with those values. A cancel, an unparsable date or a
' non-numeric identifier shows an abort message and stops before any database connection is
' opened. The personnel number is sent only when it is non-empty. The identifier entered in the
' last dialog is passed as @intClientID.
Imports System.Data.SqlClient
Imports ClosedXML
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Newtonsoft.Json
Imports OsmSharp.Db.Impl

Partial Public Class clsDynamicAdminFunctions


    ''' <summary>
    ''' Being an Async Sub, it cannot be awaited by its caller, so the caller continues as soon as
    ''' the first dialog is shown.
    ''' </summary>
    Public Async Sub Recalc_Personalkosten()
        Dim answer = Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0)

        ' A False answer means the user chose "Nein", and nothing else is asked or executed.
        If answer = False Then
            Exit Sub
        End If

        Dim wert As String
        Dim invalidPersNr As String
        Dim dateSettings As New LoginDialogSettings() With {.AffirmativeButtonText = "Weiter",
                                                                          .NegativeButtonText = "Abbrechen",
                                                                          .AnimateHide = False,
                                                                          .AnimateShow = False,
                                                                          .DefaultText = "",
                                                                          .NegativeButtonVisibility = System.Windows.Visibility.Visible}

        Dim Invalid As String = Await DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "Personalnummer eintragen", "Tragen Sie die Personalnummer ein, welche Sie nachrechnen lassen möchten." & vbNewLine &
                                                                   "Sie können das Feld leer lassen, wenn alle Personen nachgerechnet werden sollen.", dateSettings)

        ' ShowInputAsync returns Nothing only when the dialog is cancelled. A blank entry comes
        ' back as an empty string and is kept, which later means every person is recalculated.
        If IsNothing(Invalid) Then
            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        Else
            invalidPersNr = Invalid
        End If

        Dim vonDatum As Date
        Dim bisDatum As Date

        ' The prompt is prefilled with 1 January of lngActYear, for example "01.01." followed by
        ' that year.
        dateSettings = New LoginDialogSettings() With {.AffirmativeButtonText = "Weiter",
                                                                          .NegativeButtonText = "Abbrechen",
                                                                          .AnimateHide = False,
                                                                          .AnimateShow = False,
                                                                          .DefaultText = "01.01." & lngActYear,
                                                                          .NegativeButtonVisibility = System.Windows.Visibility.Visible}


        wert = Await DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "Von-Datum", "Tragen Sie das Datum ein, ab dem nachgerechnet werden soll.", dateSettings)

        ' Visual Basic treats Nothing and an empty string as equal in this comparison, so a
        ' cleared date field also takes the abort branch.
        Select Case wert
            Case Nothing
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub

            Case Else
                ' IsDate and CDate both parse using the current culture, so any text IsDate
                ' accepts converts without an exception.
                If Not IsDate(wert) Then
                    Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                    Exit Sub
                Else
                    vonDatum = CDate(wert)

                End If
        End Select

        ' The end-date prompt is prefilled with 31 December of the same year.
        dateSettings = New LoginDialogSettings() With {.AffirmativeButtonText = "Weiter",
                                                                          .NegativeButtonText = "Abbrechen",
                                                                          .AnimateHide = False,
                                                                          .AnimateShow = False,
                                                                          .DefaultText = "31.12." & lngActYear,
                                                                          .NegativeButtonVisibility = System.Windows.Visibility.Visible}


        wert = Await DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "Bis-Datum", "Tragen Sie das Datum ein, bis wann nachgerechnet werden soll.", dateSettings)

        Select Case wert
            Case Nothing
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub

            Case Else
                If Not IsDate(wert) Then
                    Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                    Exit Sub
                Else
                    bisDatum = CDate(wert)

                End If
        End Select


        ' The prompt is prefilled with lngActClientID.
        dateSettings = New LoginDialogSettings() With {.AffirmativeButtonText = "Weiter",
                                                                          .NegativeButtonText = "Abbrechen",
                                                                          .AnimateHide = False,
                                                                          .AnimateShow = False,
                                                                          .DefaultText = lngActClientID,
                                                                          .NegativeButtonVisibility = System.Windows.Visibility.Visible}

        Dim kz As String = Await DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "Kennzeichen eintragen", "Tragen Sie das Kennzeichen des Fahrzeugs ein, welches Sie nachrechnen lassen möchten." & vbNewLine &
                                                                   "Sie können das Feld leer lassen, wenn alle Fahrzeuge nachgerechnet werden sollen.", dateSettings)

        ' Unlike the personnel number, an empty entry fails the IsNumeric check and aborts, so a
        ' value is always needed to go on.
        If IsNothing(kz) Then
            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        Else
            If Not IsNumeric(kz) Then
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        End If
        ' IsNumeric also accepts fractional text, which CLng rounds to a whole number.
        Dim lngClientID As Long = CLng(kz)



        ' The Using block closes the connection after the procedure has run, even if an exception
        ' is thrown.
        Using connSQLServer As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim strSQL As String = ""

            ' Single quotes in the personnel number are doubled so that the text stays one SQL
            ' string literal. For example, O'Neil becomes 'O''Neil'.
            If Len(invalidPersNr) > 0 Then
                ' The dates are inserted as quoted literals through FormatDateToSQLDate. The
                ' identifier is inserted unquoted because CLng has already made it a whole number.
                strSQL = "EXECUTE dbo.[PersonalCostsRecalc]  @strPersNr= '" & invalidPersNr.Replace("'", "''") & "', @vonDatum = '" & Functions.FormatDateToSQLDate(vonDatum) & "', @bisDatum = '" & Functions.FormatDateToSQLDate(bisDatum) & "',  @intClientID = " & lngClientID & ""
            Else
                strSQL = "EXECUTE dbo.[PersonalCostsRecalc] @vonDatum = '" & Functions.FormatDateToSQLDate(vonDatum) & "', @bisDatum = '" & Functions.FormatDateToSQLDate(bisDatum) & "',  @intClientID = " & lngClientID & ""
            End If

            Try
                ' Any exception from the procedure call is only shown in a message box, and
                ' execution continues afterwards.
                SQL.ExecuteSQLString(strSQL, connSQLServer, 0, Nothing)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End Using

        ' This message appears even when the call above failed, so the user sees both the error
        ' text and the completion notice.
        Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

    End Sub


End Class
