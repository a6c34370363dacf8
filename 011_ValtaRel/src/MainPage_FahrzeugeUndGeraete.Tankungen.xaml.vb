' Code-behind for the vehicle page. It removes an attachment assignment, handles the page's Abort
' and Save buttons, and builds the list of refuelings for the plate shown in UC_Kennzeichen and
' the year held in the Tag of DDB_Jahre_Tankungen. SetTankungen reads the refuelings in date order
' and groups them into one expander per month in SP_Tankungen. It then sums the costs for the
' selected year and the year before on background tasks, and shows the change between them with a
' coloured arrow. All database work opens its own connection from the shared strAct settings and
' filters by lngActClientID.
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports cyneren.base
Imports cyneren.base.SQL

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits Page
#Region "Delete Anbaugeräte (Zuweisung)"
    ''' <summary>
    ''' Deletes nothing unless the user confirms. The assignment key comes from the Tag of the
    ''' clicked menu item.
    ''' </summary>
    Private Async Sub MI_DeleteAnbaugeräte_Click(sender As Object, e As RoutedEventArgs)

        Dim messageBoxResult As Boolean = Await ShowMessageBox(CurrentWindow,
                                                        "Zuweisung Anbaugerät löschen",
                                                        "Möchten Sie wirklich die Zuweisung des Anbaugeräts löschen?",
                                                        "Ja", "Nein", "", "", 0)
        If (messageBoxResult) Then

            Using SQL_Connection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                Dim lngZuordID As Long
                ' Only a value that parses as a Long is appended to the statement. A Tag that does
                ' not parse skips the delete, but the list is still refreshed below.
                If Long.TryParse(Convert.ToString(sender.tag), lngZuordID) Then
                    ExecuteSQLString("DELETE FROM tblWDFzZuordnung WHERE WDZuordID=" & lngZuordID & "", SQL_Connection, 0, Nothing)
                End If
            End Using

            ' Not awaited. InvokeAsync queues the reload of the attachment list on the dispatcher,
            ' so it runs after this handler returns and after the connection above has been
            ' disposed.
            Dispatcher.InvokeAsync(AddressOf Me.SetAnbaugeraete)
        End If
    End Sub
#End Region
#Region "Save Elements (Not part of the normal Save because of geolocations saving)"
    Private Async Sub BtnAbort_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The confirmation only appears when lstCheckChanges holds pending edits. With no edits,
        ' Abort resets the page at once.
        If (MainPagePropertys.lstCheckChanges.Count > 0) Then
            Dim messageBoxResult As Boolean = Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)
            If (messageBoxResult = False) Then
                Exit Sub
            End If
        End If
        ' Leaves edit mode: the save buttons are switched off, with MainPagePropertys.lngOldID
        ' passed in, and the lock overlays are hidden.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub
    Private Async Sub BtnSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim lngReturn As Long = Await SaveWithoutLockScreen()
        ' A return value above zero counts as a successful save. Zero or a negative value shows
        ' the red status text.
        If (lngReturn > 0) Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2, False)
        End If
    End Sub
#End Region
#Region "SetTankungen"
    ''' <summary>
    ''' Called to rebuild the refueling panel. It clears SP_Tankungen first, so repeated calls never
    ''' stack old groups. It reads the plate and year from the page controls, so those must be set
    ''' before it runs.
    ''' </summary>
    Private Async Sub SetTankungen()

        SP_Tankungen.Children.Clear()
        ' Despite its name, this is the running cost of the current month group. It is reset at
        ' each month change, and the yearly figure comes from the separate sum query further down.
        Dim dbl_GesamtkostenThisYear As Double = 0
        Dim dbl_GesamtkostenLastYear As Double = 0
        Dim lstThisYear As New List(Of String)
        Dim lstLastYear As New List(Of String)
        Dim intSelectedYear As Long = DDB_Jahre_Tankungen.Tag
        Dim lngEntriesCounter As Long = 0
        ' Rows with zero or negative liters are excluded. A row whose person is marked deleted is
        ' hidden, but a row with no matching person is kept (PersNr IS NULL), and its name column
        ' then falls back to "-". The date ordering is what lets the loop group months by a simple
        ' change of MonthName.
        Dim Sql = "SELECT tblTanken.Datum, tblKalenderdetails.MonthName, tblKraftstoffe.KraftstoffID, tblKraftstoffe.Kraftstoff, tblTanken.Liter, tblTanken.Kosten, tblTanken.BetrStd, tblTanken.km, tblTanklagerOrt.Tanklager, vw_Personaldaten.NameVorname
        FROM tblKalenderdetails INNER JOIN tblTanken ON tblKalenderdetails.Date = tblTanken.Datum INNER JOIN tblTanklagerOrt ON tblTanken.TankLagerID = tblTanklagerOrt.TankLagerID LEFT OUTER JOIN tblKraftstoffe ON tblTanken.ClientID = tblKraftstoffe.ClientID AND tblTanken.Year = tblKraftstoffe.Year AND tblTanken.KraftstoffID = tblKraftstoffe.MatVerbindID LEFT OUTER JOIN vw_Personaldaten ON tblTanken.Name = vw_Personaldaten.PersNr AND tblTanken.Year = vw_Personaldaten.Year AND tblTanken.ClientID = vw_Personaldaten.ClientID
        WHERE tblTanken.Kennzeichen = @Kennzeichen AND tblTanken.ClientID = @ClientID AND tblTanken.Year = @Year AND tblTanken.Liter > 0 AND (vw_Personaldaten.IsDeleted = 0 OR vw_Personaldaten.PersNr IS NULL)
        ORDER BY tblTanken.Datum"

        Using SQL_Connection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)

            Using cmd As New SqlCommand(Sql, SQL_Connection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Year", intSelectedYear)
                ' The plate text is taken, by late binding, from the first child of the control's
                ' content.
                cmd.Parameters.AddWithValue("@Kennzeichen", Me.UC_Kennzeichen.Content.children(0).text)

                Using myReader As SqlDataReader = cmd.ExecuteReader()
                    Dim expMonth As Expander
                    Dim spMonth As StackPanel
                    Dim PeriodName As String = String.Empty
                    Dim blnFirst As Boolean = True
                    Dim lngList As Long
                    Dim strPeriodName As String
                    Dim dblValue As Double
                    Dim UCTank As UC_ElementTable

                    ' Builds one row control per refueling. Each row goes into the StackPanel of
                    ' the month currently open.
                    While myReader.Read()

                        strPeriodName = myReader("MonthName").ToString
                        dblValue = Functions.Nz(myReader("Liter"), Nothing)

                        UCTank = New UC_ElementTable With {
                                .Margin = New Thickness(0, -2.5, 0, 2.5)
                            }

                        UCTank.UC_Title_Col1 = Functions.Nz(myReader("Datum"), Nothing)
                        UCTank.TeBlo_Col1.Width = 55

                        ' For example, 45.5 liters of diesel becomes "45.50 Liter (Diesel)", with
                        ' the decimal separator of the current culture.
                        UCTank.UC_Title_Col2 = dblValue.ToString("F2") & " Liter (" & Functions.Nz(myReader("Kraftstoff"), Nothing) & ")"
                        UCTank.TeBlo_Col2.Width = 130

                        UCTank.UC_Title_Col3 = Functions.Nz(myReader("NameVorname"), "-")
                        UCTank.TeBlo_Col3.Width = 130

                        UCTank.UC_Title_Col4 = Functions.Nz(myReader("Tanklager"), Nothing)

                        ' A numeric cost of 1234.5 renders as "1.234,50 €" under German culture.
                        ' The string fallback "0" is not affected by the N format and shows as "0
                        ' €".
                        UCTank.UC_Title_Col5 = String.Format("{0:N}", Functions.Nz(myReader("Kosten"), "0")) & " €"

                        ' A new month begins whenever MonthName differs from the previous row.
                        ' Since the rows are sorted by date within one year, each month forms one
                        ' contiguous run.
                        If (strPeriodName <> PeriodName) Then
                            ' Closes the previous month: its panel becomes the expander's content
                            ' and the expander is added to the page. The first row has no previous
                            ' month to close.
                            If (blnFirst = False AndAlso expMonth IsNot Nothing) Then
                                expMonth.Content = spMonth
                                SP_Tankungen.Children.Add(expMonth)
                            End If

                            expMonth = New Expander() With {
                                    .FontWeight = FontWeights.SemiBold,
                                    .VerticalAlignment = VerticalAlignment.Center,
                                    .FontSize = 13,
                                    .Padding = New Thickness(2.5, 0, 2.5, 0),
                                    .Margin = New Thickness(0, 0, 0, 15),
                                    .Foreground = clsThememanager.Default_Black,
                                    .IsExpanded = True,
                                    .Style = Me.FindResource("StatusGroupExpander")
                                }

                            spMonth = New StackPanel With {
                                    .Margin = New Thickness(0, -2.5, 0, 0)
                                }

                            ' This first header uses the total before it is reset. The header is
                            ' rewritten after the row is counted a few lines below, so the shown
                            ' value is always the new month's own.
                            expMonth.Header = SetExpHeader(strPeriodName & " (1)", dbl_GesamtkostenThisYear)
                            PeriodName = strPeriodName
                            dbl_GesamtkostenThisYear = 0
                            lngList = 0
                            blnFirst = False
                        End If

                        spMonth.Children.Add(UCTank)

                        dbl_GesamtkostenThisYear += Functions.Nz(myReader("Kosten"), 0)
                        lngList += 1

                        dbl_GesamtkostenLastYear += Functions.Nz(myReader("Kosten"), 0)

                        lngEntriesCounter += 1

                        ' The header is refreshed after every row, so "März (3)" shows the count
                        ' and running cost after the third row of that month.
                        expMonth.Header = SetExpHeader(PeriodName & " (" & lngList & ")", dbl_GesamtkostenThisYear)
                    End While

                    ' The loop only closes a month when the next one starts, so the last month is
                    ' finished here. With no rows, no expander exists and nothing is added.
                    If (expMonth IsNot Nothing) Then
                        expMonth.Content = spMonth
                        expMonth.Header = SetExpHeader(PeriodName & " (" & lngList & ")", dbl_GesamtkostenThisYear)
                        SP_Tankungen.Children.Add(expMonth)
                    End If

                End Using
            End Using

            ' Read on the UI thread before Task.Run, because the background lambdas must not touch
            ' WPF controls. They only capture this string and intSelectedYear.
            Dim strKennzeichen As String = Me.UC_Kennzeichen.Content.children(0).text

            Dim dblGesamtkosten_ThisYear As Double

            ' An empty panel means the list query returned no rows, so the sum query is skipped
            ' and the total shows zero. dblGesamtkosten_ThisYear then stays 0 for the comparison
            ' below.
            If (SP_Tankungen.Children.Count = 0) Then
                Me.Gesamtkosten_Tankungen.Text = "0,00 €"
            Else
                'Hole die dbl_GesamtkostenThisYear 
                dblGesamtkosten_ThisYear = Await Task(Of Double).Run(
                 Async Function()
                     Dim result As Double
                     ' The sum uses only the plate, client, year and liter filters, without the
                     ' person join of the list query. Its total can therefore include rows the
                     ' list does not show. SUM over no rows returns NULL, and the Nz call maps
                     ' that to 0.
                     Dim strSql As String = "SELECT Sum(Kosten) AS KostenSumme
                        FROM tblTanken 
                        WHERE Kennzeichen = @Kennzeichen AND ClientID = @ClientID AND Year = @Year AND Liter > 0"

                     Using SQL_Connection_Kosten As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                         Dim cmd_Kosten As New SqlCommand(strSql, SQL_Connection_Kosten)
                         cmd_Kosten.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                         cmd_Kosten.Parameters.AddWithValue("@Year", intSelectedYear)
                         cmd_Kosten.Parameters.AddWithValue("@Kennzeichen", strKennzeichen)

                         Using myReader As SqlDataReader = cmd_Kosten.ExecuteReader()
                             While myReader.Read()
                                 result = Functions.Nz(myReader("KostenSumme"), 0)
                             End While
                         End Using
                     End Using
                     Return result
                 End Function)

                Me.Gesamtkosten_Tankungen.Text = String.Format("{0:N}", dblGesamtkosten_ThisYear) & " €"
            End If

            'Hole die dbl_GesamtkostenLastYear 
            Dim dblGesamtkosten_LastYear As Double

            ' Any failure in the previous-year query or in the arrow update is swallowed.
            ' dblGesamtkosten_LastYear then stays 0, and the text and arrow keep whatever the last
            ' successful call set.
            Try
                dblGesamtkosten_LastYear = Await Task(Of Double).Run(
                 Async Function()
                     Dim result As Double
                     Dim strSql As String = "SELECT Sum(Kosten) AS KostenSumme
                        FROM tblTanken 
                        WHERE Kennzeichen = @Kennzeichen AND ClientID = @ClientID AND Year = @Year AND Liter > 0"

                     Using SQL_Connection_Kosten_LastYear As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                         Dim cmd_Kosten_LastYear As New SqlCommand(strSql, SQL_Connection_Kosten_LastYear)
                         cmd_Kosten_LastYear.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                         ' Same query one year earlier. A Tag of 2024 compares against 2023.
                         cmd_Kosten_LastYear.Parameters.AddWithValue("@Year", intSelectedYear - 1)
                         cmd_Kosten_LastYear.Parameters.AddWithValue("@Kennzeichen", strKennzeichen)

                         Using myReader As SqlDataReader = cmd_Kosten_LastYear.ExecuteReader()
                             While myReader.Read()
                                 result = Functions.Nz(myReader("KostenSumme"), 0)
                             End While
                         End Using
                     End Using

                     Return result
                 End Function)

                ' Lower costs than last year count as an improvement: green text and a down arrow.
                ' Example: last 200, this 150 gives (150-200)/200*100 = -25, shown as "-25% zum
                ' Vorjahr". With no entries this year, it shows -100%. CLng rounds halves to even,
                ' so -12.5 shows as -12.
                If (dblGesamtkosten_LastYear > dblGesamtkosten_ThisYear) Then
                    Me.TeBloChaningPercent_Tankungen.Text = CLng((dblGesamtkosten_ThisYear - dblGesamtkosten_LastYear) / Math.Abs(dblGesamtkosten_LastYear) * 100) & "% zum Vorjahr"
                    Me.TeBloChaningPercent_Tankungen.Foreground = clsThememanager.Default_Green
                    Me.ImgChangingArrow_Tankungen.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_down_green_24px.png"))
                ElseIf (dblGesamtkosten_LastYear < dblGesamtkosten_ThisYear) Then
                    ' The base here is last year's total: last 100 and this 150 gives +50%. A zero
                    ' last year with costs this year gives +100%.
                    Me.TeBloChaningPercent_Tankungen.Text = "+" & CLng((dblGesamtkosten_LastYear - dblGesamtkosten_ThisYear) / Math.Abs(If(dblGesamtkosten_LastYear = 0, dblGesamtkosten_ThisYear, dblGesamtkosten_LastYear)) * -100) & "% zum Vorjahr"
                    ' Higher costs than last year are shown in red with an up arrow.
                    Me.TeBloChaningPercent_Tankungen.Foreground = clsThememanager.Default_Red
                    Me.ImgChangingArrow_Tankungen.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_up_red_24px.png"))
                Else
                    Me.TeBloChaningPercent_Tankungen.Text = "keine Veränderung zum Vorjahr"
                    Me.TeBloChaningPercent_Tankungen.Foreground = clsThememanager.Default_SlateGray_Subtitle
                    Me.ImgChangingArrow_Tankungen.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/minus_gray_24px.png"))
                    ' This empty tooltip is always replaced by the previous-year tooltip set after
                    ' the Try block.
                    Me.SP_Changing_Tankungen.ToolTip = ""
                End If
            Catch ex As Exception

            End Try

            ' Runs even after a swallowed failure. In that case it shows the previous-year total
            ' as zero.
            Me.SP_Changing_Tankungen.ToolTip = "Gesamtkosten " & intSelectedYear - 1 & ": " & String.Format("{0:N}", dblGesamtkosten_LastYear) & " €"
            Me.SP_Changing_Tankungen.Visibility = Visibility.Visible

        End Using

        ' Driven by the rows read in the list query, not by the cost sums, so a year with costs
        ' but no listed rows still shows the no-data panel.
        If (lngEntriesCounter > 0) Then
            Me.UC_NoData_Tankungen.Visibility = Visibility.Collapsed
        Else
            Me.UC_NoData_Tankungen.Visibility = Visibility.Visible
        End If

        ' The tab title carries the number of listed refuelings, for example "Tankungen (7)".
        mti_Tankungen.Header.UC_Title = "Tankungen (" & lngEntriesCounter & ")"

    End Sub
#End Region

End Class
