' Two admin routines that recalculate data in the SQL database, each run only after the user
' confirms. Both open a connection from the session's current server, database and SQL
' credentials, run their statements, show any error text in a MsgBox and then show a completion
' message. Recalc_Fahrzeugkosten gathers a plate, a from-date, a to-date and a client ID through
' input dialogs, one after another, and then executes the stored procedure FahrzeugCostsRecalc.
' KatasterSetIsActual runs two UPDATEs on tblObjectKontrollRelation in a fixed order: it first
' flags the newest control generation as actual and then clears the flag on older generations.
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports ClosedXML.Excel
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports cyneren.base

Partial Public Class clsDynamicAdminFunctions

#Region "Admin Functions"

    ''' <summary>
    ''' Any cancelled or unparsable answer ends the routine with the abort message before a
    ''' connection is opened, so the procedure never runs with partial input.
    ''' </summary>
    Async Sub Recalc_Fahrzeugkosten()

        Dim strKennzeichen, strVonDatum, strBisDatum As String
        Dim datVonDatum As DateTime
        Dim datBisDatum As DateTime
        Dim lngClientID As Long


        ' A False result from the confirmation box ends the routine before any prompt is shown.
        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

        Dim settings As New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = "",
            .NegativeButtonVisibility = True
        }

        ' ShowInputAsync returns Nothing when the negative button is pressed, and possibly an
        ' empty string when the field is confirmed empty; only Nothing is treated as a cancel
        ' here.
        strKennzeichen = Await DialogManager.ShowInputAsync(MainWindow_Global, "Kennzeichen eintragen", "Tragen Sie das Kennzeichen des Fahrzeugs ein, welches Sie nachrechnen lassen möchten." & vbCrLf &
                                                "Sie können das Feld leer lassen, wenn alle Fahrzeuge nachgerechnet werden sollen.", settings)

        If IsNothing(strKennzeichen) = True Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        End If


        Dim settings1 As New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = "01.01." & lngActYear,
            .NegativeButtonVisibility = True
        }


        strVonDatum = Await DialogManager.ShowInputAsync(MainWindow_Global, "Von-Datum", "Tragen Sie das Datum ein, ab dem nachgerechnet werden soll.", settings1)

        ' Case Nothing uses VB string equality, where Nothing equals the empty string, so an empty
        ' date entry aborts here as well as a cancelled one.
        Select Case strVonDatum
            Case Nothing
                Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub
            Case Else
                ' IsDate and CDate parse with the current culture, so whether the prefilled dotted
                ' day.month.year text is accepted depends on the regional settings.
                If Not IsDate(strVonDatum) Then
                    Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                    Exit Sub
                Else
                    datVonDatum = CDate(strVonDatum)
                End If
        End Select

        Dim settings2 As New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = "31.12." & lngActYear,
            .NegativeButtonVisibility = True
        }


        strBisDatum = Await DialogManager.ShowInputAsync(MainWindow_Global, "Bis-Datum", "Tragen Sie das Datum ein, bis wann nachgerechnet werden soll.", settings2)

        Select Case strBisDatum
            Case Nothing
                Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                Exit Sub
            Case Else
                If Not IsDate(strBisDatum) Then
                    Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
                    Exit Sub
                Else
                    datBisDatum = CDate(strBisDatum)
                End If
        End Select

        ' Prefills the active client ID so that pressing Weiter keeps the current client.
        Dim settings3 As New LoginDialogSettings With {
            .AffirmativeButtonText = "Weiter",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = CStr(lngActClientID),
            .NegativeButtonVisibility = True
        }

        Dim strActClientID As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Kennzeichen eintragen", "Tragen Sie das Kennzeichen des Fahrzeugs ein, welches Sie nachrechnen lassen möchten." & vbCrLf &
                                                        "Sie können das Feld leer lassen, wenn alle Fahrzeuge nachgerechnet werden sollen.", settings3)

        ' IsNumeric also admits fractional text; CLng then rounds it to a whole number, so an
        ' entry such as 7.6 becomes client 8 (assuming a culture with "." as the decimal
        ' separator).
        If IsNothing(strActClientID) = True Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        ElseIf Not IsNumeric(strActClientID) Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Exit Sub
        Else
            lngClientID = CLng(strActClientID)
        End If


        ' The Using block disposes the connection even when the execution throws.
        Using PZsqlConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim SQLString As String = ""

            ' An empty plate leaves out the @strKennzeichen argument, so the procedure uses its
            ' own default for it, which the prompt describes as recalculating all vehicles.
            If Len(strKennzeichen) > 0 Then
                ' Single quotes in the plate are doubled so it stays inside its string literal,
                ' for example O'B becomes 'O''B'. The dates go through FormatDateToSQLDate and are
                ' quoted, and the client ID is appended as an unquoted number.
                SQLString = "EXECUTE dbo.[FahrzeugCostsRecalc]  @strKennzeichen= '" & Replace(strKennzeichen, "'", "''") & "', @vonDatum = '" & FormatDateToSQLDate(datVonDatum) & "', @bisDatum = '" & FormatDateToSQLDate(datBisDatum) & "',  @intClientID = " & lngClientID & ""
            Else
                SQLString = "EXECUTE dbo.[FahrzeugCostsRecalc] @vonDatum = '" & FormatDateToSQLDate(datVonDatum) & "', @bisDatum = '" & FormatDateToSQLDate(datBisDatum) & "',  @intClientID = " & lngClientID & ""
            End If

            ' A failure is only shown in a MsgBox; the completion message at the end still appears
            ' afterwards.
            Try
                Call SQL.ExecuteSQLString(SQLString, PZsqlConnection, 0, Nothing)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Using


        Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

    End Sub



    ''' <summary>
    ''' Recomputes the isActual flag so that, for each object and control field, only the relations
    ''' of the highest Generation are marked actual. It confirms first and then runs a set step and
    ''' a clear step on one connection.
    ''' </summary>
    Async Sub KatasterSetIsActual()

        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

        Using PZsqlConnection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim SQLString As String = ""

            ' Prep groups by ObjectID and ObjectKontrollFieldID and takes the maximum Generation;
            ' its inner join limits this to fields found in tblObjectServerKontrollField.
            ' Relations at that maximum with isActual = 0 are set to 1. For example, with
            ' generations 1, 2 and 3 for one pair, the generation 3 row is set.
            SQLString = "UPDATE tblObjectKontrollRelation SET tblObjectKontrollRelation.isActual = 1 FROM (tblObjectKontrollDetail INNER JOIN (tblObjectKontrolle INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID) ON tblObjectKontrollDetail.ObjectKontrollDetailID = tblObjectKontrollRelation.ObjectkontrollDetailID) INNER JOIN (SELECT tblObjectKontrolle.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID, Max(tblObjectKontrolle.Generation) AS MaxvonGeneration FROM tblObjectServerKontrollField INNER JOIN ((tblObjectKontrolle INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID) INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID) ON tblObjectServerKontrollField.ObjectKontrollFieldID = tblObjectKontrollDetail.ObjectKontrollFieldID GROUP BY tblObjectKontrolle.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID )
            AS Prep ON (tblObjectKontrolle.ObjectID = Prep.ObjectID) AND (tblObjectKontrollDetail.ObjectKontrollFieldID = Prep.ObjectKontrollFieldID) AND (tblObjectKontrolle.Generation = Prep.MaxvonGeneration) WHERE (((tblObjectKontrollRelation.isActual)=0))"
            Try
                Call SQL.ExecuteSQLString(SQLString, PZsqlConnection, 0, Nothing)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            ' Sets isActual to 0 on flagged rows whose generation differs from Prep's maximum. In
            ' the example, generations 1 and 2 are cleared if they were 1. Each step has its own
            ' Try, so this step still runs when the first one fails.
            SQLString = "UPDATE tblObjectKontrollRelation SET tblObjectKontrollRelation.isActual = 0 FROM (tblObjectKontrollDetail INNER JOIN (tblObjectKontrolle INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID) ON tblObjectKontrollDetail.ObjectKontrollDetailID = tblObjectKontrollRelation.ObjectkontrollDetailID) INNER JOIN (SELECT tblObjectKontrolle.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID, Max(tblObjectKontrolle.Generation) AS MaxvonGeneration FROM tblObjectServerKontrollField INNER JOIN ((tblObjectKontrolle INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID) INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID) ON tblObjectServerKontrollField.ObjectKontrollFieldID = tblObjectKontrollDetail.ObjectKontrollFieldID GROUP BY tblObjectKontrolle.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID )
            AS Prep ON (tblObjectKontrolle.ObjectID = Prep.ObjectID) AND (tblObjectKontrollDetail.ObjectKontrollFieldID = Prep.ObjectKontrollFieldID) WHERE (((tblObjectKontrollRelation.isActual)=1) AND ((tblObjectKontrolle.Generation)<>[Prep].[MaxvonGeneration]))"
            Try
                Call SQL.ExecuteSQLString(SQLString, PZsqlConnection, 0, Nothing)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Using

        ' Shown whether or not either update raised an error.
        Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

    End Sub

#End Region


End Class
