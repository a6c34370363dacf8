' Shows two pieces of the current person's data on the page: their assigned Rahmenarbeitszeit
' windows for the current week and their vacation balances for the active year. Both routines open
' their own connection from the page's current server, database and credentials. Both filter by
' lngActClientID and MainPagePropertys.strActID. They share no state and need no call order. Both
' are Async Sub, so callers cannot await them, and the controls are updated after each await.
Imports ValtaRel.ValtaRel.DinobLibrary
Imports ValtaRel.DinobLibrary.Logging
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Security.Cryptography
Imports System.Timers
Imports System.Windows.Interop
Imports System.IO.Compression

Partial Public Class MainPage_Personaldaten
    Inherits Page

#Region "Rahmenarbeitszeit"
    ''' <summary>
    ''' Hides both indicators first, so that at most one is visible when the routine ends and
    ''' neither is visible when the feature flag is off. It then runs an existence query over all
    ''' dates and, only if that query finds entries, a second query limited to Monday through Sunday
    ''' of the current week.
    ''' </summary>
    Private Async Sub CheckRahmenArbeitszeit()
        Info_KeineRahmenArbeitszeit.Visibility = Visibility.Collapsed
        Info_RahmenArbeitszeitVorhanden.Visibility = Visibility.Collapsed

        ' When boolUseRahmenarbeitszeit is False, the routine ends here and both indicators stay
        ' collapsed.
        If boolUseRahmenarbeitszeit Then
            Dim strSQL As String = "SELECT [ID] FROM tblRahmenzeitTypPersNr WHERE PersNr=@PersNr AND ClientID=@ClientID"

            Using SQLConAwesome As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using AwesomeCommand As New SqlCommand(strSQL, SQLConAwesome)
                    AwesomeCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    AwesomeCommand.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)

                    Using AwesomeReader As SqlDataReader = Await AwesomeCommand.ExecuteReaderAsync
                        ' This reader is used only to test whether any assignment exists for the
                        ' person, whatever its date. Its rows are never read.
                        If AwesomeReader.HasRows Then
                            strSQL = "SELECT tblRahmenZeitTyp.UhrzeitVon, tblRahmenZeitTyp.UhrzeitBis, tblRahmenZeitTyp.Typ, tblRahmenZeitTyp.HexFarbe, tblRahmenzeitTypPersNr.Datum
                        FROM tblRahmenzeitTypPersNr INNER JOIN tblRahmenZeitTyp ON tblRahmenzeitTypPersNr.TypID = tblRahmenZeitTyp.TypID
                        WHERE (((tblRahmenzeitTypPersNr.PersNr)=@PersNr) AND ((tblRahmenzeitTypPersNr.ClientID)=@ClientID) AND ((tblRahmenzeitTypPersNr.Datum) Between @Dat1 And @Dat2))
                        ORDER BY Datum"

                            Using InfoCommand As New SqlCommand(strSQL, SQLConAwesome)
                                InfoCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                                InfoCommand.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)

                                ' Maps DayOfWeek (Sunday = 0) to days since Monday. For example,
                                ' Sunday gives (0 + 6) Mod 7 = 6, Wednesday gives (3 + 6) Mod 7 =
                                ' 2 and Monday gives 0.
                                Dim daysSinceMonday As Integer = (CInt(Now.DayOfWeek) + 6) Mod 7
                                ' Both bounds keep the time of day from Now. How they bound the
                                ' Datum column depends on the string that FormatDateToSQLDate
                                ' produces.
                                Dim startDate As DateTime = Now.AddDays(-daysSinceMonday) 'Montag der akt. Woche
                                Dim endAte As DateTime = startDate.AddDays(6) 'Sonntag der akt. Woche
                                InfoCommand.Parameters.AddWithValue("@Dat1", cyneren.base.Functions.FormatDateToSQLDate(startDate))
                                InfoCommand.Parameters.AddWithValue("@Dat2", cyneren.base.Functions.FormatDateToSQLDate(endAte))

                                Using InfoReader As SqlDataReader = Await InfoCommand.ExecuteReaderAsync
                                    ' A person with assignments but none in this week gets the
                                    ' same "no Rahmenarbeitszeit" indicator as a person with no
                                    ' assignments at all.
                                    If InfoReader.HasRows Then
                                        Info_RahmenArbeitszeitVorhanden.Visibility = Visibility.Visible

                                        Dim toolTipStack As New StackPanel
                                        toolTipStack.Orientation = Orientation.Vertical

                                        Dim toolTipStack_Header As New TextBlock
                                        ' The week number treats Monday as the first day of the
                                        ' week and counts as week 1 the first week with at least
                                        ' four days in the new year.
                                        toolTipStack_Header.Text = "Rahmenarbeitszeit (KW " & DatePart(DateInterval.WeekOfYear, Now, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) & ")"
                                        toolTipStack_Header.TextAlignment = TextAlignment.Center
                                        toolTipStack_Header.FontSize = 13
                                        toolTipStack_Header.FontWeight = FontWeights.SemiBold
                                        toolTipStack_Header.Margin = New Thickness(0, 2.5, 0, 5)
                                        toolTipStack.Children.Add(toolTipStack_Header)

                                        ' LastStack tracks the row added most recently, so the
                                        ' final row can get a larger bottom margin after the loop.
                                        ' It starts as a detached panel, so that assignment still
                                        ' has a target if no row is added.
                                        Dim LastStack As New StackPanel
                                        Do While InfoReader.Read
                                            Dim ThisStack As New StackPanel
                                            ThisStack.Orientation = Orientation.Horizontal
                                            ThisStack.Margin = New Thickness(0, 2.5, 0, 2.5)

                                            ' A row whose values fail to convert is skipped
                                            ' without a message and the loop continues with the
                                            ' next row. Examples are a DBNull date or time, or a
                                            ' colour string that BrushConverter cannot parse.
                                            Try
                                                Dim thisDate As Date = InfoReader("Datum")
                                                Dim day As String = thisDate.DayOfWeek
                                                Dim startTime As Date = InfoReader("UhrzeitVon")
                                                Dim endTime As Date = InfoReader("UhrzeitBis")
                                                Dim thisColor As String = cyneren.base.Functions.Nz(InfoReader("HexFarbe"))
                                                ' Falls back to a dark grey background when Nz
                                                ' yields Nothing for a missing HexFarbe.
                                                If IsNothing(thisColor) Then thisColor = "#282828"


                                                Dim BrushConverter As New System.Windows.Media.BrushConverter
                                                ' The parsed brush is used both as the badge
                                                ' background and as the input for the text colour
                                                ' further down.
                                                Dim Hintergrundfarbe As Media.SolidColorBrush = BrushConverter.ConvertFromString(thisColor)

                                                Dim DayTextBlock As New TextBlock
                                                ' Takes the part of the long date before the first
                                                ' comma, which in cultures whose long format starts
                                                ' with the weekday is the weekday name, and appends
                                                ' the short date.
                                                DayTextBlock.Text = Split(thisDate.ToLongDateString, ",")(0) & ", " & thisDate.ToShortDateString
                                                DayTextBlock.Width = 135
                                                DayTextBlock.VerticalAlignment = VerticalAlignment.Center
                                                DayTextBlock.FontSize = 11
                                                DayTextBlock.FontWeight = FontWeights.Normal
                                                ' Comparing short date strings ignores the time of
                                                ' day, so the row for today is shown in bold.
                                                If thisDate.ToShortDateString = Now.ToShortDateString Then DayTextBlock.FontWeight = FontWeights.Bold

                                                Dim Ortdingsbums As New Border
                                                Ortdingsbums.CornerRadius = New CornerRadius(2.5)
                                                Ortdingsbums.Padding = New Thickness(1.5)
                                                Ortdingsbums.Width = 85
                                                Ortdingsbums.Background = Hintergrundfarbe
                                                Ortdingsbums.Margin = New Thickness(0, 1.5, 0, 1.5)

                                                Dim Ortzeitzeitzeitzeit As New TextBlock
                                                Ortzeitzeitzeitzeit.Text = startTime.ToShortTimeString & " - " & endTime.ToShortTimeString
                                                Ortzeitzeitzeitzeit.FontSize = 11
                                                Ortzeitzeitzeitzeit.FontWeight = FontWeights.SemiBold
                                                Ortzeitzeitzeitzeit.TextAlignment = TextAlignment.Center
                                                ' The text colour is derived from the badge's
                                                ' background brush rather than fixed, so it changes
                                                ' with each row's HexFarbe.
                                                Ortzeitzeitzeitzeit.Foreground = cyneren.base.Colors.GetReverseColor(Hintergrundfarbe)
                                                If thisDate.ToShortDateString = Now.ToShortDateString Then Ortzeitzeitzeitzeit.FontWeight = FontWeights.Bold

                                                Ortdingsbums.Child = Ortzeitzeitzeitzeit

                                                ' LastStack is set only after every conversion above
                                                ' has succeeded, so a row that throws never becomes
                                                ' the one given the final margin.
                                                LastStack = ThisStack
                                                ThisStack.Children.Add(DayTextBlock)
                                                ThisStack.Children.Add(Ortdingsbums)
                                                toolTipStack.Children.Add(ThisStack)
                                            Catch

                                            End Try
                                        Loop

                                        ' Gives the last row that succeeded a 10-unit bottom
                                        ' margin, which leaves space below the list inside the
                                        ' tooltip.
                                        LastStack.Margin = New Thickness(0, 2.5, 0, 10)
                                        Info_RahmenArbeitszeitVorhanden.ToolTip = toolTipStack
                                        ' The tooltip's initial show delay comes from the
                                        ' Main_ToolTipShowDelay resource, which FindResource looks
                                        ' up through the element tree and the application
                                        ' resources.
                                        Info_RahmenArbeitszeitVorhanden.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
                                    Else
                                        Info_KeineRahmenArbeitszeit.Visibility = Visibility.Visible
                                    End If
                                End Using
                            End Using
                        Else
                            Info_KeineRahmenArbeitszeit.Visibility = Visibility.Visible
                        End If
                    End Using
                End Using
            End Using
        End If
    End Sub
#End Region

#Region "Sections"
#Region "Urlaub"
    ''' <summary>
    ''' Fills four text blocks from the yearly balance view for lngActYear and colours the values
    ''' red when they are negative. It then passes a per-month query to the statistics control.
    ''' </summary>
    Private Async Sub SetUrlaub()
        Dim SQL As String = "SELECT Vorjahr,Anspruch,Genommen,RestUrlaub
        FROM vw_Salden_Jahresstand
        WHERE PersNr=@PersNr AND [Year]=@Year AND ClientID=@ClientID"

        ' Opens a new connection, separate from the one in CheckRahmenArbeitszeit.
        Using SQLConCSEewwee As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using Cmd As New SqlClient.SqlCommand(SQL, SQLConCSEewwee)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Cmd.Parameters.AddWithValue("@PersNr", MainPagePropertys.strActID)

                Using Reader As SqlClient.SqlDataReader = Await Cmd.ExecuteReaderAsync
                    If Reader.HasRows Then
                        ' Each row overwrites the same four text blocks, so if the view returns
                        ' several rows for the filter, the last row read is what stays on screen.
                        Do While Await Reader.ReadAsync()
                            Dim tempStack As New StackPanel
                            tempStack.Margin = New Thickness(5, 0, 0, 5)

                            ' Nz with a default of 0 turns a NULL balance into 0, which then
                            ' counts as non-negative and is shown in slate gray.
                            Dim vorjahr As Double = cyneren.base.Functions.Nz(Reader.Item("Vorjahr"), 0)
                            If vorjahr < 0 Then
                                TeBlo_UrlaubVorjahr.Foreground = clsThememanager.Default_Red
                            Else
                                TeBlo_UrlaubVorjahr.Foreground = clsThememanager.Default_SlateGray
                            End If

                            Dim anspruch As Double = cyneren.base.Functions.Nz(Reader.Item("Anspruch"), 0)
                            If anspruch < 0 Then
                                TeBlo_Anspruch.Foreground = clsThememanager.Default_Red
                            Else
                                TeBlo_Anspruch.Foreground = clsThememanager.Default_SlateGray
                            End If

                            ' The days already taken get no colour rule, unlike the other three
                            ' values.
                            Dim genommen As Double = cyneren.base.Functions.Nz(Reader.Item("Genommen"), 0)

                            ' Concatenation formats the Double with the current culture, so 12.5
                            ' appears as "12,5 Tage" under a German culture.
                            TeBlo_UrlaubVorjahr.Text = vorjahr & " Tage"
                            TeBlo_Anspruch.Text = anspruch & " Tage"
                            TeBlo_Genommen.Text = genommen & " Tage"

                            ' Rounds to two decimals with midpoints away from zero: 2.125 becomes
                            ' 2.13 and -2.125 becomes -2.13.
                            Dim RestUrlaub As Double = Math.Round(cyneren.base.Functions.Nz(Reader.Item("RestUrlaub"), 0), 2, MidpointRounding.AwayFromZero)
                            TeBlo_Rest.Text = RestUrlaub & " Tage"
                            If RestUrlaub < 0 Then
                                TeBlo_Rest.Foreground = clsThememanager.Default_Red
                            Else
                                TeBlo_Rest.Foreground = clsThememanager.Default_SlateGray
                            End If
                        Loop
                    Else
                        ' When no row matches, all four values show "?". Their foreground colours
                        ' keep whatever the last run set.
                        TeBlo_UrlaubVorjahr.Text = "?"
                        TeBlo_Anspruch.Text = "?"
                        TeBlo_Genommen.Text = "?"
                        TeBlo_Rest.Text = "?"
                    End If
                End Using
            End Using
        End Using

        ' The query is built as text because SetStatistik takes an SQL string. Single quotes in
        ' the person id are doubled so they stay inside the string literal. DATEFROMPARTS builds
        ' the first day of each month and DATENAME turns it into a month name in the session's
        ' language, for example month 3 gives the name of March.
        SQL = "SELECT DATENAME(MONTH, DATEFROMPARTS(" & lngActYear & ", vw_Salden_Monatsstand.Month, 1)) AS MonthName, vw_Salden_Monatsstand.UrlaubGenommen
        FROM vw_Salden_Monatsstand
        WHERE vw_Salden_Monatsstand.PersNr = '" & Replace(MainPagePropertys.strActID, "'", "''") & "' AND vw_Salden_Monatsstand.ClientID = " & lngActClientID & " AND vw_Salden_Monatsstand.Year = " & lngActYear & ""

        ' MonthName is passed both as the label column and as the key column, UrlaubGenommen as
        ' the value column, " Tage" as the unit text and Color_Default_Blue_Dark as the colour
        ' resource.
        UC_Statistik_Urlaub.SetStatistik(SQL, "MonthName", "MonthName", "UrlaubGenommen", 1, " Tage", 2, False, FindResource("Color_Default_Blue_Dark"))
    End Sub
#End Region
#End Region

End Class
