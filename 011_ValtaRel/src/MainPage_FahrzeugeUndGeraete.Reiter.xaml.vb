' Builds the detail tabs of the vehicle-and-device page: prices, spare parts, inspection dates,
' yearly cost charts and attached devices. Each list method clears its panel and queries SQL
' Server with the shared client ID, year and license plate. It then builds UC_ElementAssigned
' rows, groups them under Expanders where needed, toggles the matching no-data placeholder and
' writes a count into the tab header. The list methods read the license plate from the text shown
' in UC_Kennzeichen, while the chart methods use MainPagePropertys.strActID, so the two must refer
' to the same vehicle for the tabs to agree.
Imports System.Data.SqlClient
Imports MahApps.Metro.IconPacks
Imports ValtaRel.DINOBMainPage
Imports MahApps.Metro.Controls
Imports ValtaRel.BaseDep
Imports ValtaRel.dinob.base.GeneratedDocumentToObject
Imports ValtaRel.Logistiksystem
Imports MahApps.Metro.Controls.Dialogs
Imports ValtaRel.dinob.base
Imports ValtaRel.Zahlungsdifferenz
Imports ValtaRel.dinob.base.Booking
Imports System.Data.OleDb
Imports System.Windows.Threading
Imports System.Linq
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Security.Authentication
Imports System.Web
Imports System.Text.RegularExpressions

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits Page

#Region "Preise"
    ''' <summary>
    ''' Shows the price hint while either the internal or the external price field displays zero,
    ''' and hides it otherwise.
    ''' </summary>
    Private Sub CheckPreise()
        ' The check is a literal text match on the first child of each field, so only the exact
        ' form "0,00" counts as zero; Or evaluates both sides, so both fields must exist.
        If UC_Preis.Content.children(0).text = "0,00" Or UC_Extern.Content.children(0).text = "0,00" Then
            UC_Preishinweis.Visibility = Visibility.Visible
        Else
            UC_Preishinweis.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

#Region "Ersatzteile"

    ''' <summary>
    ''' Rebuilds the spare-parts tab as one expander per spare-part type, each holding one row per
    ''' part, with the total in the tab header.
    ''' </summary>
    Private Sub SetErsatzteile()
        SP_Ersatzteile.Children.Clear()

        Dim spContent As StackPanel
        Dim lstActExpGroups As New List(Of String)
        Dim lstOverallGroups As New List(Of String)
        Dim exp As Expander
        Dim lngCountOveralls As Long

        Try

            ' The ORDER BY on Ersatzeilart keeps each type's rows consecutive, which the grouping
            ' below depends on; a type that reappeared later would land in whatever expander is
            ' open at that point.
            Dim strSQL As String = "SELECT Ersatzeilart,ArtikelNr,Sonstiges,Ersatzteil,FzErsatzDetID " &
            " FROM vw_Fahrzeuge_Spezialitäten" & vbCrLf &
            "            WHERE Year=@Year AND ClientID=@ClientID AND Kennzeichen=@Kennzeichen order by Ersatzeilart, Ersatzteil"

            Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using Cmd As New SqlCommand(strSQL, cn)
                    With Cmd
                        .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        .Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                        ' The license plate comes from the displayed text of UC_Kennzeichen, so
                        ' that field must be filled before this runs.
                        .Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)

                        Using sqlrMain As SqlDataReader = .ExecuteReader
                            Do While sqlrMain.Read
                                ' Any failure while turning a row into UI (bad value, missing
                                ' resource) silently skips that row and gives no message.
                                Try
                                    Dim strEBene1 As String = Functions.Nz(sqlrMain("Ersatzeilart"), "")
                                    Dim strArtikelNr As String = Functions.Nz(sqlrMain("ArtikelNr"), "")
                                    Dim strSonstiges As String = Functions.Nz(sqlrMain("Sonstiges"), "")
                                    ' A missing part name becomes a placeholder text, so every row
                                    ' still gets a visible title.
                                    Dim strEBen3 As String = Functions.Nz(sqlrMain("Ersatzteil"), "Ersatzteilbeschreibung fehlt")

                                    ' Example: part "Filter" with article number "A12" is shown as
                                    ' "Filter (A12)"; without a number the name stays unchanged.
                                    If Len(strArtikelNr) > 0 Then
                                        strEBen3 &= " (" & strArtikelNr & ")"
                                    End If


                                    ' UC_IDOpen 137 together with the row's FzErsatzDetID is what
                                    ' the element carries so it can open this detail record.
                                    Dim uce As New UC_ElementAssigned With {
                                            .UC_Title = strEBen3,
                                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                                        .UC_IsBorderVisibility = Visibility.Collapsed,
                                        .UC_ShowMouseOverEffect = True,
                                        .UC_IDOpen = 137,
                                        .UC_IDOpenDataID = sqlrMain("FzErsatzDetID")
                                        }
                                    lstOverallGroups.Add(strEBene1)
                                    ' Counts the names collected so far that equal this
                                    ' category's name. The header is rewritten on every row, so
                                    ' after the last row of a category it shows the count at that
                                    ' point.
                                    Dim intCount As Integer = lstOverallGroups.FindAll(Function(s) s = strEBene1).Count
                                    ' Counts only rows that got this far, so skipped rows are left
                                    ' out of the tab total.
                                    lngCountOveralls += 1
                                    ' A type not seen before closes the current group: the
                                    ' finished expander receives its panel and is added before a
                                    ' new expander and panel are started.
                                    If Not lstActExpGroups.Contains(strEBene1) Then
                                        lstActExpGroups.Add(strEBene1)
                                        ' On the first row there is no previous expander to flush
                                        ' yet.
                                        If Not IsNothing(exp) Then
                                            exp.Content = spContent
                                            SP_Ersatzteile.Children.Add(exp)
                                        End If
                                        ' Example with rows of types A, A, B: row 1 creates "A
                                        ' (1)", row 2 rewrites it to "A (2)", and row 3 adds the A
                                        ' group to the panel and starts "B (1)".
                                        exp = New Expander With {
                                            .Header = strEBene1 & " (" & intCount & ")",
                                            .FontWeight = FontWeights.SemiBold,
                                            .VerticalAlignment = Windows.VerticalAlignment.Center,
                                            .FontSize = 13,
                                            .Padding = New Thickness(2.5, 0, 2.5, 0),
                                            .Margin = New Thickness(0, 0, 0, 15),
                                            .Foreground = clsThememanager.Default_Black,
                                            .IsExpanded = True,
                                            .Style = Me.FindResource("StatusGroupExpander")
                                            }
                                        spContent = New StackPanel With {
                                        .Margin = New Thickness(0, -2.5, 0, 0)
                                        }
                                        spContent.Children.Add(uce)
                                    Else
                                        exp.Header = strEBene1 & " (" & intCount & ")"
                                        spContent.Children.Add(uce)

                                    End If

                                Catch ex As Exception

                                End Try
                            Loop
                        End Using
                    End With
                End Using
            End Using


        Catch ex As Exception
            ' A connection or query error is shown to the user; groups already built are still
            ' flushed below, so a partial list can appear.
            MsgBox(ex.Message)
        End Try

        ' The last group is never flushed inside the loop because no following type triggers it,
        ' so it is added here.
        If Not IsNothing(spContent) Then
            exp.Content = spContent
            SP_Ersatzteile.Children.Add(exp)
        End If

        ' The placeholder depends on whether any expander was added, not on the row count.
        If SP_Ersatzteile.Children.Count > 0 Then
            UC_NoData_Ersatzteile.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Ersatzteile.Visibility = Visibility.Visible
        End If

        ' The tab title shows the number of rows counted, e.g. "Ersatzteile (3)" for the example
        ' above.
        mti_Ersatzteile.Header.UC_Title = "Ersatzteile (" & lngCountOveralls & ")"
    End Sub


#End Region

#Region "Prüftermine"

    ''' <summary>
    ''' Lists the open inspection dates of the current vehicle, marks overdue ones and puts their
    ''' number in the tab header; errors are not caught here and reach the caller.
    ''' </summary>
    Private Sub SetPrueftermine()
        SP_Prüftermine.Children.Clear()

        ' Only rows with status 1 are read, earliest next inspection first, and no year filter is
        ' applied.
        Dim strSQL As String = "SELECT Prüfart, AktPrüftermin, PrüfterminID, NächstPrüfdatum, KMBisTermin, BetrStdBisTermin, KMService, BetrStdService" & vbCrLf &
        "        FROM vw_Prüftermine" & vbCrLf &
        "        WHERE Kennzeichen=@Kennzeichen AND ClientID=@ClientID AND PrüfStatusID=@PrüfstatusID order by NächstPrüfdatum"
        Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using Cmd As New SqlCommand(strSQL, cn)
                With Cmd
                    .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    .Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)
                    .Parameters.AddWithValue("@PrüfstatusID", 1)

                    Using sqlr As SqlDataReader = .ExecuteReader
                        Do While sqlr.Read
                            Dim blnOverdue As Boolean = False
                            ' AktPrüftermin is expected as four-character month-and-year text; any
                            ' other length is shown as is, without an overdue check.
                            Dim strTermin As String = Functions.Nz(sqlr("AktPrüftermin"), "")

                            ' The service values stay Object with 0 as the null default, so the
                            ' late-bound comparisons with 0 below work even for empty columns.
                            Dim lngKMService As Object = Functions.Nz(sqlr("KMService"), 0)
                            Dim lngBetrStdService As Object = Functions.Nz(sqlr("BetrStdService"), 0)
                            Dim lngKMBistTermin As Object = Functions.Nz(sqlr("KMBisTermin"), 0)
                            Dim lngBetrStdBisTermin As Object = Functions.Nz(sqlr("BetrStdBisTermin"), 0)

                            If Len(strTermin) = 4 Then
                                Try
                                    Dim strM As String = Left(strTermin, 2)
                                    Dim strY As String = "20" & Right(strTermin, 2)

                                    ' A year before the current one is always overdue.
                                    If CLng(strY) < Now.Year Then
                                        blnOverdue = True
                                    End If

                                    ' Within the current or an earlier year a month before the
                                    ' current one is overdue; example: "0323" checked in May 2023
                                    ' gives 3 < 5, so it is overdue, while "0623" is not.
                                    If CLng(strY) <= Now.Year And CInt(strM) < CDbl(Now.Month.ToString("D2")) Then
                                        blnOverdue = True
                                    End If


                                    ' The date is rewritten as the localized month name plus the
                                    ' four-digit year; if parsing fails the raw text and any flag
                                    ' already set are kept.
                                    strTermin = MonthName(CInt(strM), False) & " " & strY
                                Catch

                                End Try

                            End If

                            ' Only vehicles with a kilometre service interval get the
                            ' remaining-kilometres line; it follows the date on a new line when
                            ' there is one.
                            If lngKMService > 0 Then
                                If Len(strTermin) > 0 Then strTermin &= vbCrLf & "Nächste Prüfung: "
                                strTermin &= "in " & Functions.GetThousandsPoints(CDbl(lngKMBistTermin), False) & " km"
                                ' A negative remaining distance means the service point has
                                ' already passed, e.g. -1200 km, which marks the row overdue.
                                If lngKMBistTermin < 0 Then blnOverdue = True
                            End If

                            ' The same rule applies to operating hours, appended after the date
                            ' and kilometre parts.
                            If lngBetrStdService > 0 Then
                                If Len(strTermin) <> 0 Then strTermin &= vbCrLf & "Nächste Prüfung: "
                                strTermin &= "in " & Functions.GetThousandsPoints(CDbl(lngBetrStdBisTermin), False) & " Std."
                                If lngBetrStdBisTermin < 0 Then blnOverdue = True
                            End If


                            ' A row with no date and no kilometre or hour interval has nothing to
                            ' show and is left out, so it is not counted either.
                            If Len(strTermin) > 0 Then
                                ' UC_IDOpen 132 with the row's PrüfterminID is what the element
                                ' carries to open this inspection record.
                                Dim uce As New UC_ElementAssigned With {
                                .UC_Title = sqlr("Prüfart"),
                                .UC_SubTitle = "Nächste Prüfung: " & strTermin,
                                .UC_ElementBackground = clsThememanager.Default_Yellow,
                                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                                        .UC_ShowMouseOverEffect = True,
                                        .UC_IDOpen = 132,
                                        .UC_IDOpenDataID = sqlr("PrüfterminID")
                                    }
                                ' Overdue rows get a label on the right side, on top of the yellow
                                ' background every row has.
                                If blnOverdue = True Then
                                    uce.GrObjects_Right.Children.Add(New UC_InfoLabel With {
                                        .UC_Title = "Überfälliger Termin!"
                                        })
                                End If


                                SP_Prüftermine.Children.Add(uce)
                            End If

                        Loop
                    End Using
                End With
            End Using
        End Using

        If SP_Prüftermine.Children.Count > 0 Then
            UC_NoData_Prüftermine.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Prüftermine.Visibility = Visibility.Visible
        End If

        ' The tab count is taken from the rows actually shown, so skipped rows are not counted.
        mti_Prüftermine.Header.UC_Title = "Prüftermine (" & SP_Prüftermine.Children.Count & ")"

    End Sub

#End Region

#Region "Analyse"

#Region "Stunden"
    ''' <summary>
    ''' Loads the yearly write-off values of the current vehicle into the hours chart through a
    ''' stored procedure.
    ''' </summary>
    Private Sub SetAnalyse_Stunden()

        Try

            ' The command is created without a connection; running it and reading the "Year" and
            ' "writeOff" columns is left to SetStatistik.
            Using cmd As New SqlCommand("FahrzeugUndGeraete_getYearlyWriteOff", Nothing)
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    .Parameters.AddWithValue("@kennzeichen", MainPagePropertys.strActID)
                    ' Any error, whether in building the command or inside SetStatistik, is
                    ' swallowed and leaves the chart as it was.
                    Chart_Analyse_Stunden.SetStatistik(cmd, "Year", "writeOff")

                End With


            End Using

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Reparaturkosten"
    ''' <summary>
    ''' Loads the yearly repair costs of the current vehicle into the repair chart, built the same
    ''' way as the hours chart, with the "repairCosts" column as values.
    ''' </summary>
    Private Sub SetAnalyse_Reparaturen()

        Try

            Using cmd As New SqlCommand("FahrzeugUndGeraete_getYearlyRepairCosts", Nothing)
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    .Parameters.AddWithValue("@kennzeichen", MainPagePropertys.strActID)
                    Chart_Analyse_Reparaturen.SetStatistik(cmd, "Year", "repairCosts")

                End With


            End Using

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Tanken"
    ''' <summary>
    ''' Loads the fuel costs of the current vehicle, summed per year, into the refuelling chart.
    ''' </summary>
    Private Sub SetAnalyse_Tankungen()

        Try

            ' The query groups over all years of the vehicle, and COALESCE turns a year whose
            ' costs are all null into 0.
            Dim strSQL As String = "SELECT Year, COALESCE (SUM(Kosten), 0) AS SummevonKosten" & vbCrLf &
            "            FROM tblTanken" & vbCrLf &
            "            WHERE Kennzeichen=@Kennzeichen AND ClientID=@ClientID" & vbCrLf &
            "            GROUP BY Year"

            ' Unlike the other queries, this connection is opened without the two extra arguments.
            Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                Using Cmd As New SqlCommand(strSQL, cn)
                    With Cmd
                        .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        .Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                        .Parameters.AddWithValue("@Kennzeichen", MainPagePropertys.strActID)
                        ' The connection is disposed once SetStatistik returns, so anything it
                        ' reads through Cmd has to happen within that call.
                        Chart_Analyse_Tankungen.SetStatistik(Cmd, "Year", "SummevonKosten")
                    End With
                End Using

            End Using

        Catch ex As Exception

        End Try

    End Sub
#End Region

#End Region

#Region "Anbaugeräte"
    ''' <summary>
    ''' Rebuilds the attached-devices tab as one expander per ProbNr service area, each holding one
    ''' deletable row per device assigned to the current vehicle.
    ''' </summary>
    Private Sub SetAnbaugeraete()

        Dim spContent As StackPanel
        Dim lstActExpGroups As New List(Of String)
        Dim lstOverallGroups As New List(Of String)

        Dim exp As Expander

        Dim lngCountOveralls As Long


        ' Dispatcher processing is suspended and the panel is put into init mode while its
        ' children are replaced; both end with this Using block and EndInit below.
        Using dsp As DispatcherProcessingDisabled = Dispatcher.DisableProcessing()
                SP_Anbaugeräte.BeginInit()
                SP_Anbaugeräte.Children.Clear()

                ' Sorting by ProbNr keeps each service area's rows consecutive, which the grouping
                ' below relies on; Year filters both the service areas and the device rows.
                Dim strSQL As String = "SELECT tblWDFzZuordnung.WDZuordID, [tbl Leistungsbereiche].ProbNr, [tbl Leistungsbereiche].Tätigkeit, tblWDFzZuordnung.Geräte, tblFahrzeugeundGeräte.Fahrzeugbeschreibung" & vbCrLf &
            "            FROM tblWDFzZuordnung INNER JOIN [tbl Leistungsbereiche] ON [tbl Leistungsbereiche].ClientID = tblWDFzZuordnung.ClientID AND tblWDFzZuordnung.ProbNr = [tbl Leistungsbereiche].ProbNr INNER JOIN tblFahrzeugeundGeräte ON tblWDFzZuordnung.ClientID = tblFahrzeugeundGeräte.ClientID AND tblWDFzZuordnung.Geräte = tblFahrzeugeundGeräte.Kennzeichen" & vbCrLf &
            "            WHERE ([tbl Leistungsbereiche].Year = @Year) AND (tblWDFzZuordnung.Fahrzeug = @Kennzeichen)" & vbCrLf &
            "            GROUP BY [tbl Leistungsbereiche].ProbNr, [tbl Leistungsbereiche].Tätigkeit, tblWDFzZuordnung.Geräte, tblWDFzZuordnung.WDZuordID, tblWDFzZuordnung.ClientID, tblFahrzeugeundGeräte.Year, tblFahrzeugeundGeräte.Fahrzeugbeschreibung" & vbCrLf &
            "            HAVING (tblWDFzZuordnung.ClientID = @ClientID) AND (tblFahrzeugeundGeräte.Year = @Year)" & vbCrLf &
            "            ORDER BY [tbl Leistungsbereiche].ProbNr"

                Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using Cmd As New SqlCommand(strSQL, cn)
                        With Cmd
                            .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                            .Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                            .Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)


                            Using sqlrMain As SqlDataReader = .ExecuteReader
                                Do While sqlrMain.Read
                                    ' Rows without a device plate are skipped before any counting,
                                    ' so they appear in neither the groups nor the tab total.
                                    Dim strGeräte As String = Functions.Nz(sqlrMain("Geräte"), Nothing)
                                    Dim strFahrzeugbeschreibung As String = Functions.Nz(sqlrMain("Fahrzeugbeschreibung"), Nothing)

                                    If Len(strGeräte) = 0 Then Continue Do
                                    If Len(strFahrzeugbeschreibung) > 0 Then strGeräte &= " (" & strFahrzeugbeschreibung & ")"

                                    Dim uce As New UC_ElementAssigned With {
                                        .UC_Title = strGeräte,
                                        .UC_IsBorderVisibility = Visibility.Collapsed,
                                        .Margin = New Thickness(0, 2.5, 0, 2.5),
                                        .UC_BorderThickness = New Thickness(1),
                                        .UC_IsEditDDBVisibility = Visibility.Visible
                                    }
                                    ' Each row gets a "Löschen" menu item whose Tag holds the
                                    ' row's WDZuordID, which is what the shared delete handler
                                    ' receives.
                                    Dim mi As New MenuItem With {
                                        .Header = "Löschen",
                                        .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                                        }
                                    uce.ObjDDB.Items.Add(mi)
                                    Dim liste As New List(Of String) From {
                                        sqlrMain("WDZuordID")
                                    }
                                    mi.Tag = liste
                                    AddHandler mi.Click, AddressOf MI_DeleteAnbaugeräte_Click

                                    ' The header count is the number of ProbNr entries collected
                                    ' so far whose text contains the current ProbNr, rewritten on
                                    ' every row of the group.
                                    lstOverallGroups.Add(sqlrMain("ProbNr"))
                                    Dim intCount As Integer = lstOverallGroups.FindAll(Function(s) s.Contains(sqlrMain("ProbNr"))).Count
                                    lngCountOveralls += 1
                                    ' A new ProbNr flushes the previous expander and starts a new
                                    ' one titled with number, activity and count, as in the
                                    ' spare-parts tab.
                                    If Not lstActExpGroups.Contains(sqlrMain("ProbNr")) Then
                                        If Not IsNothing(exp) Then
                                            exp.Content = spContent
                                            SP_Anbaugeräte.Children.Add(exp)
                                        End If
                                        exp = New Expander With {
                                        .Header = sqlrMain("ProbNr") & " " & sqlrMain("Tätigkeit") & " (" & intCount & ")",
                                            .FontWeight = FontWeights.SemiBold,
                                        .VerticalAlignment = Windows.VerticalAlignment.Center,
                                        .FontSize = 13,
                                            .Padding = New Thickness(2.5, 0, 2.5, 0),
                                            .Margin = New Thickness(0, 0, 0, 15),
                                        .Foreground = clsThememanager.Default_Black,
                                        .IsExpanded = True,
                                        .Style = Me.FindResource("StatusGroupExpander")
                                    }
                                        spContent = New StackPanel With {
                                            .Margin = New Thickness(0, -2.5, 0, 0)
                                        }
                                        spContent.Children.Add(uce)
                                        lstActExpGroups.Add(sqlrMain("ProbNr"))
                                    Else
                                        exp.Header = sqlrMain("ProbNr") & " " & sqlrMain("Tätigkeit") & " (" & intCount & ")"
                                        spContent.Children.Add(uce)

                                    End If

                                Loop
                            End Using
                        End With
                    End Using
                End Using

                ' The last group is not flushed inside the loop, so it is added here.
                If Not IsNothing(spContent) Then
                    exp.Content = spContent
                    SP_Anbaugeräte.Children.Add(exp)
                End If

                ' The placeholder depends on the number of rows kept, which here always matches
                ' whether any expander exists.
                If lngCountOveralls > 0 Then
                    UC_NoData_Anbaugeräte.Visibility = Visibility.Collapsed
                Else
                    UC_NoData_Anbaugeräte.Visibility = Visibility.Visible
                End If

                mti_Anbaugeräte.Header.UC_Title = "Anbaugeräte (" & lngCountOveralls & ")"

                ' Ends the init phase started above so the rebuilt panel can lay itself out before
                ' dispatcher processing resumes.
                SP_Anbaugeräte.EndInit()
            End Using
    End Sub
#End Region


End Class
