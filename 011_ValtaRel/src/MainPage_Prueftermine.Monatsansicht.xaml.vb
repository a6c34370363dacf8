' Builds the monthly view of inspection appointments. It first remembers which month expanders
' were open, then clears the panel. It queries vw_Prüftermine for the selected year, and for one
' business branch if one is checked. It then builds one expander per month, with a sub-heading per
' inspection type and a clickable row per vehicle. Rows arrive sorted by PrüfMon, so a month's
' expander is only finished (count appended, header rebuilt with the warning flag) when the next
' month starts or after the last row. SetInfoText then runs without being awaited and fills the
' info banner with the client's count of open overdue appointments.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports LiveCharts.Wpf.Charts.Base
Imports Syncfusion.Data.Extensions
Imports System.Windows.Media
Imports cyneren.base
Imports cyneren.base.Functions

Partial Public Class MainPage_Prueftermine
    Inherits Page

#Region "Erstellen des UI für die Kategorie - Elements"
    ''' <summary>
    ''' Async Sub, so callers cannot await it. Every call discards and rebuilds the whole
    ''' SP_Elements content. Only lstExpanderExpMode carries state from one call to the next.
    ''' </summary>
    Public Async Sub LoadElements_Monthly()

        ' Saves each month expander's expanded state keyed by its title without the count suffix.
        ' For example, a header text "M (4)" splits at "(" into "M ", which is trimmed to "M".
        ' Only expanders whose header is a Grid are read.
        If Me.SP_Elements.Children.Count > 0 Then
            Me.lstExpanderExpMode.Clear

            For Each ex As Expander In FindLogicalChildren(Of Expander)(Me.SP_Elements)
                If ex.Header.GetType.Name = "Grid" Then
                    Dim strTemp As String = ex.Header.children(0).text

                    Me.lstExpanderExpMode.Add(Trim(Split(strTemp, "(")(0)), ex.IsExpanded)
                End If
            Next

        End If
        Me.SP_Elements.Children.Clear

        ' -1 means no branch filter. It also decides which of the two queries and parameter sets
        ' are used.
        Dim intBetriebsID As Integer = -1

        ' If several branch items are checked, the last checked one wins. The tag is expected in
        ' the form "x|id", and the second segment is converted implicitly to Integer.
        If Me.DDB_Betriebszweig.Visibility = Visibility.Visible Then
            For i As Integer = 0 To Me.DDB_Betriebszweig.Items.Count - 1
                If Me.DDB_Betriebszweig.Items(i).ischecked Then
                    intBetriebsID = Split(Me.DDB_Betriebszweig.Items(i).tag, "|")(1)
                End If
            Next
        End If

        ' Both queries differ only in the BetriebsID condition. Both order by PrüfMon, which the
        ' month-grouping loop below depends on.
        If intBetriebsID = -1 Then
            strSQL = "SELECT vw_Prüftermine.Monat, vw_Prüftermine.PrüfMon, vw_Prüftermine.Prüfart, vw_Prüftermine.Kennzeichen, vw_Prüftermine.Fahrzeugbeschreibung, vw_Prüftermine.Prüfstatus, vw_Prüftermine.Farbe, vw_Prüftermine.Warnung, vw_Prüftermine.TagebisTermin, vw_Prüftermine.PrüfJahr, vw_Prüftermine.PrüfTerminID
            FROM vw_Prüftermine 
            WHERE vw_Prüftermine.ClientID=@ClientID AND vw_Prüftermine.Prüfjahr=@Prüfjahr AND FZGelöscht=0
            GROUP BY vw_Prüftermine.Monat, vw_Prüftermine.PrüfMon, vw_Prüftermine.Prüfart, vw_Prüftermine.Kennzeichen, vw_Prüftermine.Fahrzeugbeschreibung, vw_Prüftermine.Prüfstatus, vw_Prüftermine.Farbe, vw_Prüftermine.Warnung, vw_Prüftermine.TagebisTermin, vw_Prüftermine.PrüfJahr, vw_Prüftermine.PrüfTerminID
            ORDER BY vw_Prüftermine.PrüfMon"
        Else
            strSQL = "SELECT vw_Prüftermine.Monat, vw_Prüftermine.PrüfMon, vw_Prüftermine.Prüfart, vw_Prüftermine.Kennzeichen, vw_Prüftermine.Fahrzeugbeschreibung, vw_Prüftermine.Prüfstatus, vw_Prüftermine.Farbe, vw_Prüftermine.Warnung, vw_Prüftermine.TagebisTermin, vw_Prüftermine.PrüfJahr, vw_Prüftermine.PrüfTerminID
            FROM vw_Prüftermine 
            WHERE vw_Prüftermine.ClientID=@ClientID AND vw_Prüftermine.Prüfjahr=@Prüfjahr AND vw_Prüftermine.BetriebsID=@BetriebsID AND FZGelöscht=0
            GROUP BY vw_Prüftermine.Monat, vw_Prüftermine.PrüfMon, vw_Prüftermine.Prüfart, vw_Prüftermine.Kennzeichen, vw_Prüftermine.Fahrzeugbeschreibung, vw_Prüftermine.Prüfstatus, vw_Prüftermine.Farbe, vw_Prüftermine.Warnung, vw_Prüftermine.TagebisTermin, vw_Prüftermine.PrüfJahr, vw_Prüftermine.PrüfTerminID
            ORDER BY vw_Prüftermine.PrüfMon"
        End If

        ' Total number of rows over all months, shown in the year-overview tab header at the end.
        Dim lngTerminCount As Long = 0

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmd As New SqlCommand(strSQL, conn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Prüfjahr", Me.lngActPrüfjahr)
                If intBetriebsID <> -1 Then
                    cmd.Parameters.AddWithValue("@BetriebsID", intBetriebsID)
                End If

                Dim ResultTable As SqlDataReader = Await cmd.ExecuteReaderAsync
                Using (ResultTable)
                    ' Maps each month name to the StackPanel inside its expander, so later rows of
                    ' the same month are appended to the right panel.
                    Dim expsMonths As New Dictionary(Of String, StackPanel)
                    ' Collects the month name, inspection-type titles and vehicle titles of the
                    ' current month. The collected text is written into the expander's Tag.
                    Dim strSBar As String = ""
                    ' Non-empty once the current month contains an overdue row. Together with
                    ' boolCurMonthWarnung it decides the warning flag passed to SetExpHeader when
                    ' the month is finished.
                    Dim strLastMon As String = ""
                    Dim expCurMonthExpander As Expander
                    Dim uc_CurMonthTitle As TextBlock
                    Dim intTerminzaehler As Long
                    Dim boolCurMonthWarnung As Boolean
                    Do While Await ResultTable.ReadAsync

                        'Der Monat
                        Dim strMon As String = ResultTable("Monat")
                        Dim intMon As Integer = ResultTable("PrüfMon")
                        Dim struc_Title As String = ResultTable("Prüfart")

                        Dim strFahrzeugTitle As String = ResultTable("Kennzeichen")
                        lngTerminCount = lngTerminCount + 1

                        ' Nz guards against DBNull. A description turns a title like "K1" into "K1
                        ' (D)".
                        If Len(Nz(ResultTable("Fahrzeugbeschreibung"), Nothing)) > 0 Then
                            strFahrzeugTitle = strFahrzeugTitle & " (" & ResultTable("Fahrzeugbeschreibung") & ")"
                        End If


                        ' A new month name means the previous month is complete, because rows are
                        ' sorted by month number.
                        If expsMonths.ContainsKey(strMon) = False Then
                            'Der aktuelle Monat war noch nicht dabei - Also wird es jetzt dazu gefügt

                            'Wenn der alte Monat nicht leer ist, dann wird hier noch die Ü-Termine im Expander eingetragen
                            If Not IsNothing(uc_CurMonthTitle) Then
                                strSBar = ""
                                uc_CurMonthTitle.Text = uc_CurMonthTitle.Text & " (" & intTerminzaehler & ")"
                                expCurMonthExpander.Header = SetExpHeader(uc_CurMonthTitle.Text, Len(strLastMon) > 0 OrElse boolCurMonthWarnung)
                                intTerminzaehler = 0
                                strLastMon = ""
                            End If

                            Dim exp_Mon As New Expander
                            exp_Mon.Background = clsThememanager.White
                            exp_Mon.Padding = New Thickness(5, 2.5, 5, 5)
                            exp_Mon.BorderThickness = New Thickness(1)
                            exp_Mon.BorderBrush = clsThememanager.BorderLine_GrayLight
                            exp_Mon.IsExpanded = True
                            exp_Mon.Margin = New Thickness(0, 0, 0, 10)
                            ' FindResource throws if the style key is not found in the resource
                            ' lookup chain.
                            exp_Mon.Style = Me.FindResource("StatusGroupExpander")

                            expCurMonthExpander = exp_Mon

                            Dim uc_TitleMain As New TextBlock
                            uc_TitleMain.Text = strMon
                            uc_TitleMain.FontSize = 13
                            uc_CurMonthTitle = uc_TitleMain

                            'Wenn der Monat vor dem akutellen Monat liegt, dann wird der Expander eingeklappt
                            If boolSettings_ClosedVergangene = True Then
                                If intMon < Month(Now) Then exp_Mon.IsExpanded = False
                            End If

                            'Wenn der Monat nach dem aktuellen Monat liegt, dann wird der Expander eingeklappt
                            If boolSettings_ClosedZukünftige = True Then
                                If intMon > Month(Now) Then exp_Mon.IsExpanded = False
                            End If

                            Dim boolTemp As Boolean = False

                            ' The initial warning flag is taken from the first row of the month
                            ' only. Read errors here are swallowed and leave the flag False.
                            Try
                                If Len(ResultTable("Warnung")) > 0 Then boolTemp = True
                            Catch ex As Exception

                            End Try

                            exp_Mon.Header = SetExpHeader(uc_CurMonthTitle.Text, boolTemp)
                            boolCurMonthWarnung = boolTemp

                            strSBar = strSBar & strMon
                            Dim spElements As New StackPanel With {
                            .Margin = New Thickness(10, -15, 10, 5)
                        }
                            With Me
                                .SP_Elements.Children.Add(exp_Mon)
                                expsMonths(strMon) = spElements
                                exp_Mon.Content = spElements

                                'Expander mit dem Zustand von früher anzeigen
                                If Me.lstExpanderExpMode.Count > 0 Then
                                    If Me.lstExpanderExpMode.ContainsKey(exp_Mon.Header.children(0).text) = True Then
                                        exp_Mon.IsExpanded = Me.lstExpanderExpMode(exp_Mon.Header.children(0).text)
                                    End If
                                End If


                            End With


                        End If

                        ' Valid for both new and already-seen months, because the dictionary entry
                        ' was created above when missing.
                        Dim spMain As StackPanel = expsMonths(strMon)
                        'Sub-Überschrift: Prüfart
                        If Not spMain.Children.OfType(Of TextBlock).Any(Function(t) t.Text = struc_Title) Then
                            'Strukturtitel ist noch nicht vorhanden 
                            Dim uc_Title2 As New TextBlock With {
                                .Text = struc_Title,
                                .FontWeight = FontWeights.SemiBold,
                                .Foreground = clsThememanager.Default_Black,
                                .Margin = New Thickness(10, 10, 0, 0),
                                .FontSize = 13
                            }
                            spMain.Children.Add(uc_Title2)
                            strSBar = strSBar & struc_Title
                        End If

                        ' An empty or null colour falls back to the neutral grey below.
                        Dim strSBColor As String = Nz(ResultTable("Farbe"), "")
                        Dim strSBMsg As String = Nz(ResultTable("Warnung"), "")

                        Dim strSBargbColor As SolidColorBrush

                        If Len(strSBColor) > 0 Then
                            ' ConvertFromString throws on an unparsable colour string. The result
                            ' is assigned to a SolidColorBrush variable.
                            strSBargbColor = New BrushConverter().ConvertFromString(strSBColor)
                        Else
                            strSBargbColor = New BrushConverter().ConvertFromString("#8e8e93")
                        End If


                        ' Small round status dot drawn in the appointment's colour.
                        Dim sbColor As New Border With {
                            .Height = 10,
                            .Width = 10,
                            .CornerRadius = New CornerRadius(10),
                            .Background = strSBargbColor,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .BorderThickness = New Thickness(1),
                            .BorderBrush = clsThememanager.BorderLine_Gray,
                            .Margin = New Thickness(10, 0, 0, 0)
                        }
                        Dim Leiste As New StackPanel With {
                            .Orientation = Orientation.Horizontal
                        }

                        ' Tag carries PrüfTerminID so the mouse-down handler can identify the
                        ' appointment that was clicked.
                        Dim titleText As New TextBlock With {
                            .Text = strFahrzeugTitle,
                            .Margin = New Thickness(5, 0, 0, 0),
                            .FontWeight = FontWeights.Normal,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .FontSize = 13,
                            .Tag = ResultTable("PrüfTerminID")
                        }
                        AddHandler titleText.MouseDown, AddressOf JumpToID_MouseDown
                        AddHandler titleText.MouseEnter, AddressOf TeBlo_MouseEnter
                        AddHandler titleText.MouseLeave, AddressOf TeBlo_MouseLeave
                        strSBar = strSBar & strFahrzeugTitle
                        Leiste.Children.Add(sbColor)
                        Leiste.Children.Add(titleText)
                        'Setzen der Warnung

                        If Len(strSBMsg) > 0 Then
                            If intMon < Month(Now) And lngActPrüfjahr <= lngActYear Then strLastMon = "Überfällige Termine"
                        End If

                        ' Rewritten on every row, so after the month's last row the Tag holds all
                        ' text collected for that month.
                        expCurMonthExpander.Tag = strSBar

                        spMain.Children.Add(Leiste)

                        intTerminzaehler = intTerminzaehler + 1

                    Loop

                    ' The last month is never followed by a new month name, so it is finished here
                    ' with the same steps as above.
                    If Not IsNothing(uc_CurMonthTitle) Then
                        uc_CurMonthTitle.Text = uc_CurMonthTitle.Text & " (" & intTerminzaehler & ")"
                        expCurMonthExpander.Header = SetExpHeader(uc_CurMonthTitle.Text, Len(strLastMon) > 0 OrElse boolCurMonthWarnung)
                        strLastMon = ""
                    End If

                End Using
            End Using
        End Using

        ' Not awaited, so the no-data check and tab header update run before the overdue count has
        ' arrived.
        SetInfoText()

        ' No expanders means the query returned no rows for this year and branch.
        If Me.SP_Elements.Children.Count = 0 Then
            Me.UC_NoData.Visibility = Visibility.Visible
        Else
            Me.UC_NoData.Visibility = Visibility.Hidden

        End If

        ' lngTerminCount counts every row read, across all months.
        Me.mti_Jahresübersicht.Header.uc_Title = "Jahresübersicht (" & lngTerminCount & ")"

    End Sub
    ''' <summary>
    ''' Async Sub, so it is started without waiting. The banner is set only after the count query
    ''' completes.
    ''' </summary>
    Private Async Sub SetInfoText()
        Me.TeBloHinweis.Text = String.Empty

        Dim intÜberfällig As Integer
        Dim strSQL As String

        ' Counts the client's appointments whose status is "offen" and whose warning contains
        ' "überfällig". There is no year or branch filter, unlike the monthly query.
        strSQL = "SELECT Count(vw_Prüftermine.PrüfTerminID) AS AnzahlvonPrüfTerminID
        FROM vw_Prüftermine
        WHERE (((vw_Prüftermine.ClientID)=@ClientID) AND ((vw_Prüftermine.Warnung) Like @Warnung) AND ((vw_Prüftermine.Prüfstatus)=@Status))"

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using cmd As New SqlCommand(strSQL, conn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Warnung", "%überfällig%")
                cmd.Parameters.AddWithValue("@Status", "offen")

                Dim ResultTable As SqlDataReader = Await cmd.ExecuteReaderAsync
                Using (ResultTable)

                    ' The aggregate returns a single row. If no row is read, intÜberfällig keeps
                    ' its default of 0.
                    Do While Await ResultTable.ReadAsync
                        intÜberfällig = ResultTable("AnzahlvonPrüfTerminID")
                    Loop

                End Using
            End Using
        End Using


        ' Any positive count shows the yellow warning icon with the number. Zero shows the green
        ' check.
        If intÜberfällig > 0 Then
            Me.UC_Info.UC_ImageSource = "/Medien/Icons/warning_yellow_24px.png"
            Me.UC_Info.UC_Title = "Es gibt " & intÜberfällig.ToString & " offene Termine, die bereits überfällig sind!"
        Else
            Me.UC_Info.UC_ImageSource = "/Medien/Icons/check_green_24px.png"
            Me.UC_Info.UC_Title = "Keine überfälligen Termine in diesem Jahr"

        End If

    End Sub

#End Region

End Class
