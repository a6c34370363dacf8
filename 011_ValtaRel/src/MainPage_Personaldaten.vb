' Code-behind for the personnel data page: it reactivates the selected record, saves or cancels
' edits, and shows an indicator of the person's regular working hours for the current week.
' Restore and BtnSave_Click both go through SaveWithoutLockScreen and treat a positive returned ID
' as success. State is shared through MainPagePropertys: strActID is the person key for the
' transponder lookup and the working-time queries, lngActID is the key for the bookmark list, and
' lstCheckChanges holds pending edits. CheckArbeitszeit opens one connection and runs a detail
' query only after an existence query finds rows.
Imports System.Windows.Controls.Primitives
Imports ClosedXML
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports Syncfusion.XlsIO
Imports System.Data
Imports Syncfusion.Windows.PdfViewer
Imports System.Windows.Threading
Imports Syncfusion.UI.Xaml.Schedule
Imports Syncfusion.XPS
Imports Syncfusion.Windows.Controls
Imports System.Drawing
Imports System.Windows.Media.Effects
Imports Newtonsoft.Json
Imports System.Data.Common
Imports cyneren.base

Partial Public Class MainPage_Personaldaten
    Inherits Page

#Region "Init Page"

    ''' <summary>
    ''' Runs only when a row is selected in the main grid. After confirmation it writes "False" into
    ''' the first child of the deletion control before saving, so the save picks up the reset
    ''' status.
    ''' </summary>
    Public Async Sub Restore()
        If UC_Flexi.GetDGMain.SelectedIndex <> -1 Then
            'Datensatz aktivieren?
            If Await ShowMessageBox(CurrentWindow, "Datensatz aktivieren", "Soll der selektierte Datensatz aktiviert werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub

            'Status zurücksetzen
            UC_Löschen.Content.children(0).text = "False"

            ' The save returns the record ID, and only a value above zero counts as success.
            Dim lngFID As Long = Await SaveWithoutLockScreen()

            If lngFID > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green")
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red")
            End If

            'DG ersten Eintrag selektieren
            Dim dg As DataGrid = UC_Flexi.GetDGMain
            ' The first row is reselected only when the grid has items.
            If dg.Items.Count > 0 Then dg.SelectedIndex = 0

            Dim lngMerkliste As Long
            ' The ID is read from MainPagePropertys after the reselection above.
            lngMerkliste = MainPagePropertys.lngActID

            'ggf. Merkliste updaten
            If MainPagePropertys.lstMerkliste.Contains(lngMerkliste) Then
                ' Removing the ID and reloading keeps the visible bookmark list in step with
                ' lstMerkliste.
                MainPagePropertys.lstMerkliste.Remove(lngMerkliste)
                UC_Flexi.ReloadMerkliste()
            End If

            ' A non-empty transponder number for the current person prompts the user to check it.
            If Len(GetTransponder(MainPagePropertys.strActID)) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Transpondernummer", "Bitte prüfen Sie die Transpondernummer.", "Ok", "", "", "", 0)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The confirmation appears only when lstCheckChanges holds recorded edits; otherwise
    ''' cancelling is immediate.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            'Datensatz wurde verändert!
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If

        'Anzeige ändern/Buttons aktivieren
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        ' Together with the call above, this returns the page to view mode and hides the field
        ' lock indicators.
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    ''' <summary>
    ''' The outcome is judged the same way as in Restore: a returned ID above zero means saved.
    ''' </summary>
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim lngFID As Long = Await SaveWithoutLockScreen()

        If lngFID > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green")
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2)
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Purely informational, because this page has no settings.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)

    End Sub

    ''' <summary>
    ''' Both indicators are hidden first, so each normal path below makes exactly one of them
    ''' visible again.
    ''' </summary>
    Private Async Sub CheckArbeitszeit()
        Info_KeineArbeitszeit.Visibility = Visibility.Collapsed
        Info_ArbeitszeitVorhanden.Visibility = Visibility.Collapsed

        Dim strSQL As String = "SELECT [ID] FROM tblArbeitszeitTypPersNr WHERE PersNr=@PersNr AND ClientID=@ClientID"
        Using SqlConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SqlComm As New SqlCommand(strSQL, SqlConnection)
                SqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SqlComm.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)
                Using reader As SqlDataReader = Await SqlComm.ExecuteReaderAsync
                    ' The first query only checks whether any working-time assignment exists for
                    ' this person and client.
                    If reader.HasRows Then
                        'Vorhanden - Details abrufen
                        strSQL = "SELECT tblArbeitszeitTyp.UhrzeitVon, tblArbeitszeitTyp.UhrzeitBis, tblArbeitszeitTyp.Typ, tblArbeitszeitTyp.HexFarbe, tblArbeitszeitTypPersNr.Datum
                        FROM tblArbeitszeitTypPersNr INNER JOIN tblArbeitszeitTyp ON tblArbeitszeitTypPersNr.TypID = tblArbeitszeitTyp.TypID
                        WHERE (((tblArbeitszeitTypPersNr.PersNr)=@PersNr) AND ((tblArbeitszeitTypPersNr.ClientID)=@ClientID) AND ((tblArbeitszeitTypPersNr.Datum) Between @Dat1 And @Dat2))
                        ORDER BY Datum"
                        Using SqlCommDetails As New SqlCommand(strSQL, SqlConnection)
                            SqlCommDetails.Parameters.AddWithValue("@ClientID", lngActClientID)
                            SqlCommDetails.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)

                            'Aktuelle Woche (Montag bis Sonntag)
                            Dim intTage As Integer = (Now.DayOfWeek + 6) Mod 7
                            ' Shifts DayOfWeek (Sunday = 0) so Monday maps to 0. On a Wednesday
                            ' (3), (3 + 6) Mod 7 = 2, giving datVon = today − 2 (Monday) and
                            ' datBis = today + 4 (Sunday).
                            Dim datVon As Date = Now.AddDays(-intTage)
                            Dim datBis As Date = Now.AddDays(6 - intTage)
                            SqlCommDetails.Parameters.AddWithValue("@Dat1", FormatDateToSQLDate(datVon))
                            SqlCommDetails.Parameters.AddWithValue("@Dat2", FormatDateToSQLDate(datBis))

                            Using readerDetails As SqlDataReader = Await SqlCommDetails.ExecuteReaderAsync
                                ' Assignments can exist but none fall in this week, and that case
                                ' also shows the "no working time" indicator.
                                If readerDetails.HasRows Then
                                    Info_ArbeitszeitVorhanden.Visibility = Visibility.Visible

                                    Dim spToolTip As New StackPanel With {.Orientation = Orientation.Vertical}
                                    ' The week number counts Monday as the first day, and week 1
                                    ' is the first week with at least four days.
                                    Dim tbTitel As New TextBlock With {.Text = "Regelarbeitszeit (KW " & CStr(DatePart(DateInterval.WeekOfYear, Now, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)) & ")", .TextAlignment = TextAlignment.Center, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Margin = New Thickness(0, 2.5, 0, 5)}
                                    spToolTip.Children.Add(tbTitel)

                                    Dim spLetzteZeile As New StackPanel

                                    ' Each row becomes one horizontal line in the tooltip: the
                                    ' weekday and date, then a time badge coloured with the type's
                                    ' colour.
                                    While readerDetails.Read
                                        Dim spZeile As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 2.5, 0, 2.5)}
                                        ' If a row's values can't be converted, it is left out of
                                        ' the tooltip and the loop continues.
                                        Try
                                            Dim datDatum As Date = CDate(readerDetails("Datum"))
                                            Dim datUhrzeitVon As Date = CDate(readerDetails("UhrzeitVon"))
                                            Dim datUhrzeitBis As Date = CDate(readerDetails("UhrzeitBis"))

                                            ' A null colour falls back to the fixed dark default.
                                            Dim strFarbe As String = CStr(Nz(readerDetails("HexFarbe"), Nothing))
                                            If IsNothing(strFarbe) Then strFarbe = "#282828"
                                            Dim brushFarbe As SolidColorBrush = CType(New BrushConverter().ConvertFromString(strFarbe), SolidColorBrush)

                                            ' Takes the text before the first comma of the long
                                            ' date, which is the weekday name when the culture's
                                            ' long format starts with it, then appends the short
                                            ' date.
                                            Dim tbDatum As New TextBlock With {.Text = Split(datDatum.ToLongDateString, ",")(0) & ", " & datDatum.ToShortDateString, .Width = 135, .VerticalAlignment = VerticalAlignment.Center, .FontSize = 11, .FontWeight = FontWeights.Normal}
                                            ' Today's entry is shown in bold, found by comparing
                                            ' short date strings.
                                            If datDatum.ToShortDateString = Now.ToShortDateString Then tbDatum.FontWeight = FontWeights.Bold

                                            Dim brdZeit As New Border With {.CornerRadius = New CornerRadius(2.5), .Padding = New Thickness(1.5), .Width = 85, .Background = brushFarbe, .Margin = New Thickness(0, 1.5, 0, 1.5)}
                                            ' The text colour is derived from the badge background
                                            ' through GetReverseColor so it stays readable on any
                                            ' type colour.
                                            Dim tbZeit As New TextBlock With {.Text = datUhrzeitVon.ToShortTimeString & " - " & datUhrzeitBis.ToShortTimeString, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .TextAlignment = TextAlignment.Center, .Foreground = cyneren.base.Colors.GetReverseColor(brushFarbe, 0.55)}
                                            If datDatum.ToShortDateString = Now.ToShortDateString Then tbZeit.FontWeight = FontWeights.Bold
                                            brdZeit.Child = tbZeit

                                            ' Remembers the most recent line so the final row can
                                            ' get a larger bottom margin after the loop.
                                            spLetzteZeile = spZeile
                                            spZeile.Children.Add(tbDatum)
                                            spZeile.Children.Add(brdZeit)
                                            spToolTip.Children.Add(spZeile)
                                        Catch ex As Exception
                                        End Try
                                    End While

                                    ' If every row failed conversion, this changes only the
                                    ' initial panel, which was never added to the tooltip.
                                    spLetzteZeile.Margin = New Thickness(0, 2.5, 0, 10)

                                    Info_ArbeitszeitVorhanden.ToolTip = spToolTip
                                    ' The tooltip's opening delay comes from the shared
                                    ' Main_ToolTipShowDelay resource.
                                    Info_ArbeitszeitVorhanden.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
                                Else
                                    Info_KeineArbeitszeit.Visibility = Visibility.Visible
                                End If
                            End Using
                        End Using
                    Else
                        'Nicht vorhanden
                        Info_KeineArbeitszeit.Visibility = Visibility.Visible
                    End If
                End Using
            End Using
        End Using
    End Sub


End Class
