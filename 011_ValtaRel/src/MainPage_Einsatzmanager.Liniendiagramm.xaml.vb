' Handles three page actions: changing an order's status from a menu item, opening the module
' settings page, and drawing a line chart of one measured value over time for the deployments
' selected in the grid. The status change looks up the status ID on the server, writes it, and
' then reloads the damage info, the grid and the current deployment in that order. The chart reads
' one column from vw_TeleEinsatzPunktDaten for all selected deployment IDs. It keeps every n-th
' row so the series stays near a thousand points.
Imports Dinob
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports nts = NetTopologySuite
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Tasks
Imports Esri.ArcGISRuntime
Imports Syncfusion.XlsIO
Imports System.Data.OleDb
Imports ClosedXML.Excel
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports System.Windows.Interop
Imports System.Drawing.Imaging
Imports System.Threading.Tasks
Imports System.Drawing.Drawing2D
Imports Newtonsoft.Json
Imports System.Windows.Xps.Packaging
Imports System.Drawing.Printing
Imports cyneren.base
Imports LiveCharts
Imports LiveCharts.Wpf
Imports Esri.ArcGISRuntime.Mapping.Popups

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

    Private Async Sub MIEditStatus_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Auftragsstatus ändern", "Soll der Auftragsstatus wirklich geändert werden?", "Ja", "Nein") Then

            ' The menu item's Tag is read as "deployment ID|status name". Field 0 becomes the
            ' deployment ID and field 1 is matched against the status list below.
            Dim lngTeleEinsatzID As Long = Split(sender.tag, "|")(0)
            Dim lngStatusID As Long = 0

            Dim lstStatus As New List(Of String)

            Using MyConnection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                lstStatus = cyneren.base.Auftraege.GetListAuftragsstatus(lngActClientID, MyConnection)
            End Using

            ' Each status entry is split on "|". Its first field is compared with the tag's status
            ' name, and on the first match its second field becomes the status ID.
            For iInt As Integer = 0 To lstStatus.Count - 1
                If Split(lstStatus.Item(iInt), "|")(0) = Split(sender.tag, "|")(1) Then
                    lngStatusID = Split(lstStatus.Item(iInt), "|")(1)
                    Exit For
                End If
            Next

            ' lngStatusID stays 0 when no entry matched, so nothing is written and the red message
            ' is shown instead.
            If lngStatusID > 0 Then
                ' The status is written first so that the damage info, grid and deployment reloads
                ' that follow show the new status.
                UpdateAuftragsstatus(lngTeleEinsatzID, lngStatusID)
                FillSchadenInfo()
                RefreshFlexi()
                LoadEinsatz()

                ShowStatusInfo("Auftragsstatus aktualisiert", "Green", 1, False)
            Else
                ShowStatusInfo("Auftragsstatus konnte nicht aktualisiert werden!", "Red", 2, False)
            End If
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/Einsatzmanager/SubPage_Einsatzmanager_Settings.xaml")
    End Sub

    Public Async Function SetLineChart(TeleEinsatzID As Long) As Task
        If strActGISVersion <> "GalriTix|Lite" Then
            If Me.MainPagePropertys.DGFlexi.SelectedItems.Count <> 0 Then
                ' With no profile chosen yet, the height profile is used and stored as the current
                ' profile for later calls.
                If String.IsNullOrWhiteSpace(strActChartProfil) Then
                    strActChartProfil = "MI_Höhenprofil"
                End If

                ' The button caption is the profile name without its "MI_" prefix. For example,
                ' "MI_Sole" shows as "Sole".
                Me.DDB_Profile.Content = Replace(strActChartProfil, "MI_", "")

                Dim strChartTitle As String = ""
                Dim strSpaltennameSQL As String = ""

                ' Each profile selects both the chart title and the view column that is queried. A
                ' profile not listed here leaves both empty.
                Select Case strActChartProfil
                    Case "MI_Höhenprofil"
                        strChartTitle = "Höhe in m"
                        strSpaltennameSQL = "HöheNN"
                    Case "MI_Geschwindigkeitsprofil"
                        strChartTitle = "Geschwindigkeit in km/h"
                        strSpaltennameSQL = "KMh"
                    Case "MI_Satelliten"
                        strChartTitle = "Satelliten"
                        strSpaltennameSQL = "Sat"
                    Case "MI_Streusalz"
                        strChartTitle = "Streusalz in g/m²"
                        strSpaltennameSQL = "Salz"
                    Case "MI_Sole"
                        strChartTitle = "Sole in g/m²"
                        strSpaltennameSQL = "Sole"
                    Case "MI_Lufttemperatur"
                        strChartTitle = "Lufttemperatur in C°"
                        strSpaltennameSQL = "Lufttemperatur"
                    Case "MI_Fahrbahntemperatur"
                        strChartTitle = "Fahrbahntemperatur in C°"
                        strSpaltennameSQL = "Fahrbahntemperatur"
                End Select

                Dim lstTeleEinsatzIDIDs As New List(Of Long)

                For Each ItemChecked In Me.MainPagePropertys.DGFlexi.SelectedItems
                    Dim lngTeleEinsatzID As Long = Nothing

                    ' Only the first cell of each selected row is used. Rows whose value is not a
                    ' whole number are skipped.
                    If Long.TryParse(ItemChecked(0).ToString, lngTeleEinsatzID) Then

                        lstTeleEinsatzIDIDs.Add(lngTeleEinsatzID)

                    End If
                Next

                ' If no selected row held a parseable ID, no query runs and the chart keeps its
                ' previous series.
                If lstTeleEinsatzIDIDs.Count <> 0 Then

                    Dim iStep As Integer = 1

                    ' The thinning step comes from the count of lstMappoints_Drive, not from the
                    ' rows the query returns. For example, 2,500 map points give Ceiling(2.5) = 3,
                    ' so rows 0, 3, 6 and so on are kept.
                    If Me.lstMappoints_Drive.Count > 1000 Then

                        iStep = Math.Ceiling(Me.lstMappoints_Drive.Count / 1000)

                    End If

                    ' The IDs are joined into the IN list, for example "12,15". Ordering by
                    ' Zeitstempel interleaves the selected deployments into one time-ordered
                    ' series.
                    Dim strSQL As String = "
        SELECT
            " & strSpaltennameSQL & "
        FROM vw_TeleEinsatzPunktDaten
        WHERE TeleEinsatzID IN (" & String.Join(",", lstTeleEinsatzIDIDs) & ")
        ORDER BY Zeitstempel
        "


                    Dim lstValues As New ChartValues(Of Double)


                    Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 30, True)
                        Using SQLComm As New SqlCommand(strSQL, SQLConn)

                            ' A timeout of 0 lets the query run without a time limit, regardless
                            ' of the connection's own timeout.
                            SQLComm.CommandTimeout = 0

                            Using SQLReader As SqlDataReader = Await SQLComm.ExecuteReaderAsync

                                Dim iInt As Integer = 0
                                While Await SQLReader.ReadAsync
                                    ' The row counter also counts NULL rows. A NULL at a kept
                                    ' position is dropped rather than replaced by the next row.
                                    If iInt Mod iStep = 0 Then
                                        If Not SQLReader.IsDBNull(0) Then
                                            lstValues.Add(Convert.ToDouble(SQLReader.Item(0)))
                                        End If
                                    End If
                                    iInt = iInt + 1
                                End While

                            End Using
                        End Using
                    End Using

                    Me.Cht_Hoehenprofil.DisableAnimations = True
                    Me.Cht_Hoehenprofil.Hoverable = False
                    Me.Cht_Hoehenprofil.DataTooltip = Nothing

                    Dim LnSeries As New LineSeries() With {
                    .Title = strChartTitle,
                    .Values = lstValues,
                    .PointGeometry = Nothing,
                    .DataLabels = False,
                    .StrokeThickness = 1,
                    .Stroke = clsThememanager.Default_Blue,
                    .LineSmoothness = 0
                    }

                    ' A new SeriesCollection replaces whatever series the chart showed before, so
                    ' only one profile is ever displayed.
                    Me.Cht_Hoehenprofil.Series = New SeriesCollection From {LnSeries}

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs strSQL on the caller's connection and returns the reader synchronously. The connection
    ''' must already be open, and the caller is responsible for closing the reader.
    ''' </summary>
    Private Async Function GetSQLString_Statistik(strSQL As String, SQLConn As SqlClient.SqlConnection) As Task(Of SqlClient.SqlDataReader)
        Using Myconnect As New SqlClient.SqlCommand(strSQL, SQLConn)
            Return Myconnect.ExecuteReader
        End Using

    End Function

End Class
