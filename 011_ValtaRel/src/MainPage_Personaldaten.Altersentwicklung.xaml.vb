' Loads age statistics for the current client into a LiveCharts line chart and three info boxes,
' warns when a chosen Windows user already belongs to other staff records, and deactivates
' selected grid rows. Every query opens its own connection through MakeNewSQLConnection with the
' shared server and credential fields and filters on lngActClientID. The info box queries also
' filter on lngActYear. The chart path fills values and year labels from one reader, builds a
' single line series, and hands it to the chart. Deactivation collects row IDs before saving and
' trims the Merkliste only after a positive save result.
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows.Media
Imports LiveCharts
Imports LiveCharts.Wpf
Imports cyneren.base.SQL
Imports cyneren.base.Functions

Partial Public Class MainPage_Personaldaten
    Inherits Page

    ''' <summary>
    ''' Async Sub with no Await, so every query below runs on the UI thread. Series are cleared
    ''' first so that a failed load leaves an empty chart instead of the previous data. Any
    ''' exception ends the method and is shown in the status info.
    ''' </summary>
    Async Sub SetAltersentwicklung()
        Chart.Series.Clear()

        Try

            Dim strSQL = ""
            Dim strDataSeriesLabel = ""
            Dim lst As New List(Of Double)
            Dim lst2 As New List(Of String)

            Dim SeriesCollection = New SeriesCollection
            Dim chartValues = New LiveCharts.ChartValues(Of Double)
            Dim lstActAverageDoubleAge As New List(Of Decimal)

            'Altersentwicklung zu allen Jahren ermitteln
            Using sql As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' One average per year, in year order. The inner join repeats every person row of
                ' a year once per matching calendar row. Because every row of that year is
                ' repeated the same number of times, AVG is unchanged: ages 30 and 40 with 52
                ' matching rows give 104 rows and still 35. Years without a calendar row drop out.
                strSQL = "SELECT Avg([Alter]) AS MittelwertvonAlter, vw_Personaldaten.Year
                FROM vw_Personaldaten INNER JOIN tblKalenderdetails ON vw_Personaldaten.Year = tblKalenderdetails.KWYear
                WHERE ClientID=@ClientID and IsDeleted=0 and [Alter]>0 and Personengruppe<>'Außer Dienst'
                GROUP BY vw_Personaldaten.Year
                ORDER BY vw_Personaldaten.Year"

                Using cmd As New SqlCommand(strSQL, sql)
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using sdr As SqlDataReader = cmd.ExecuteReader()
                        Do While sdr.Read()
                            ' Label and value are appended in the same iteration, so label i on
                            ' the X axis always belongs to chart point i.
                            lst2.Add(sdr.Item("Year"))
                            lst.Add(Nz(sdr.Item("MittelwertvonAlter"), 0))
                            chartValues.Add(Nz(sdr.Item("MittelwertvonAlter"), 0))
                        Loop
                    End Using
                End Using
            End Using

            ' FindResource throws when the key is missing. The Catch below then reports it, and
            ' the chart is left without series.
            Dim lineSeries1 As New LineSeries With {
            .Title = strDataSeriesLabel,
            .DataLabels = True,
            .Values = chartValues,
            .Stroke = FindResource("Default_Blue_Light")
        }
            ' The fill uses the same colour as the stroke at 15% opacity.
            lineSeries1.Fill = New SolidColorBrush With {
            .Opacity = 0.15,
            .Color = FindResource("Color_Default_Blue_Light")
        }

            SeriesCollection.Add(lineSeries1)

            ' Rounds only the axis text. For example, 41.125 becomes 41.13 because midpoints round
            ' away from zero. The decimal separator follows the current culture.
            AxisY.LabelFormatter = Function(value) Math.Round(value, 2, MidpointRounding.AwayFromZero).ToString & " Jahre"
            AxisX.Labels = lst2

            ' The collection is assigned only after the series is complete. If any earlier step
            ' throws, the chart stays as cleared at the start.
            Chart.Series = SeriesCollection

            'Jüngsten MA anzeigen
            strSQL = "SELECT Min(vw_Personaldaten.[Alter]) AS MinvonAlter
            FROM vw_Personaldaten INNER JOIN tblKalenderdetails ON vw_Personaldaten.Year = tblKalenderdetails.KWYear
            WHERE (((vw_Personaldaten.[ClientID])=@ClientID) AND ((vw_Personaldaten.[IsDeleted])=0) AND ((vw_Personaldaten.[Alter])>0) AND ((vw_Personaldaten.[Personengruppe])<>'Außer Dienst') AND ((vw_Personaldaten.[Year])=@Year))"
            ' An aggregate without GROUP BY returns exactly one row, so the loop body runs once.
            ' If no row matches, MIN is NULL and is passed through Nz with Nothing as fallback.
            ' VB's & turns Nothing into an empty string, leaving only the unit suffix.
            Using sql As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlCommand(strSQL, sql)
                    cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using sdr As SqlDataReader = cmd.ExecuteReader()
                        Do While sdr.Read
                            IB_Jüngster1.UC_Title = Nz(sdr.Item("MinvonAlter"), Nothing) & " Jahre"
                        Loop
                    End Using
                End Using
            End Using

            'Ältesten MA anzeigen
            strSQL = "SELECT Max(vw_Personaldaten.[Alter]) AS MaxvonAlter
            FROM vw_Personaldaten INNER JOIN tblKalenderdetails ON vw_Personaldaten.Year = tblKalenderdetails.KWYear
            WHERE (((vw_Personaldaten.[ClientID])=@ClientID) AND ((vw_Personaldaten.[IsDeleted])=0) AND ((vw_Personaldaten.[Alter])>0) AND ((vw_Personaldaten.[Personengruppe])<>'Außer Dienst') AND ((vw_Personaldaten.[Year])=@Year))"
            ' Uses the same filter as the MIN query. Both must stay in sync with the chart query
            ' so the boxes agree with the chart's point for lngActYear.
            Using sql As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlCommand(strSQL, sql)
                    cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using sdr As SqlDataReader = cmd.ExecuteReader()
                        Do While sdr.Read
                            IB_Ältester1.UC_Title = Nz(sdr.Item("MaxvonAlter"), Nothing) & " Jahre"
                        Loop
                    End Using
                End Using
            End Using

            'Altersdurchschnitt anzeigen
            strSQL = "SELECT Avg(vw_Personaldaten.[Alter]) AS MittelwertvonAlter
            FROM vw_Personaldaten INNER JOIN tblKalenderdetails ON vw_Personaldaten.Year = tblKalenderdetails.KWYear
            WHERE (((vw_Personaldaten.[ClientID])=@ClientID) AND ((vw_Personaldaten.[IsDeleted])=0) AND ((vw_Personaldaten.[Alter])>0) AND ((vw_Personaldaten.[Personengruppe])<>'Außer Dienst') AND ((vw_Personaldaten.[Year])=@Year))"
            ' Gives the same value as the chart point for lngActYear, but without the axis
            ' rounding. The box can therefore show more decimals than the axis labels.
            Using sql As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlCommand(strSQL, sql)
                    cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using sdr As SqlDataReader = cmd.ExecuteReader()
                        Do While sdr.Read
                            IB_AlterDurchschnitt1.UC_Title = Nz(sdr.Item("MittelwertvonAlter"), Nothing) & " Jahre"
                        Loop
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ShowStatusInfo("Altersentwicklung konnte nicht geladen werden: " & ex.Message, "Red", 1, False)
        End Try
    End Sub

    Async Sub UC_NTUser_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' The duplicate check runs only while boolAllowChanges is not True.
        If MainPagePropertys.boolAllowChanges = True Then Return

        'Suchen, ob NT-Benutzer bereits einem anderen MA zugeordnet ist
        Dim cb As ComboBox = sender

        ' A cleared selection yields Nothing, and the handler stops before any query.
        If IsNothing(cb.SelectedValue) Then Return

        Dim strFound As String = ""
        Dim strSQL = "SELECT VorNam FROM dbo.vw_Personaldaten WHERE ClientID=@ClientID AND IsDeleted=0 AND NTUser=@NTUser"

        Using sql As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using cmd As New SqlCommand(strSQL, sql)
                ' AddWithValue takes the SQL type from the runtime type of SelectedValue.
                cmd.Parameters.AddWithValue("@NTUser", cb.SelectedValue)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using sdr As SqlDataReader = cmd.ExecuteReader()
                    Do While sdr.Read
                        ' No record is excluded, so a record already saved with this user appears
                        ' in the list too. Each match adds one line.
                        strFound &= sdr("VorNam").ToString & vbNewLine
                    Loop
                End Using
            End Using
        End Using

        ' The warning is informational only: the selection is kept whatever the user clicks.
        If strFound.Length > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Für den Windows-Benutzer '" & cb.SelectedValue.ToString & "' wurden folgende Personaleinträge gefunden:" & vbNewLine & vbNewLine & strFound & vbNewLine & "Bitte prüfen Sie die Personaldaten. Der NT-Benutzer darf nur einer Person zugeordnet sein.", "OK", "", "", "", 0)
        End If
    End Sub

    Async Sub DeleteFlexiRow()
        Dim blnAnswer As Boolean = Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0)

        If blnAnswer = True Then

            Dim lst As New List(Of Long)

            ' IDs are read from the selected rows before saving, because the save reloads the grid
            ' data. Each ID comes from the column named by strTableIDField.
            For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lst.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField))
            Next
            ' This child text is set before SaveWithoutLockScreen runs, so the save sees it.
            ' Moving this line after the save would change what is stored.
            UC_Löschen.Content.children(0).text = "1"

            'Speichern und Daten neu laden
            Dim lng As Long = Await SaveWithoutLockScreen()

            ' A result above zero counts as a successful save.
            If lng > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
            End If

            ' Merkliste entries are removed only when the save succeeded.
            If lng <= 0 Then Exit Sub
            ' List.Remove deletes only the first occurrence. If an ID appears twice in the
            ' Merkliste, one copy remains.
            For i = 0 To lst.Count - 1
                If MainPagePropertys.lstMerkliste.Contains(lst(i)) Then
                    MainPagePropertys.lstMerkliste.Remove(lst(i))
                    UC_Flexi.ReloadMerkliste() 'WICHTIG: SonstengehtListe nicht nach unter aufrücken
                End If
            Next

        End If
    End Sub

End Class
