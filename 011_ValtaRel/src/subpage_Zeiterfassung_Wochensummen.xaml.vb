' Shows, for the calendar week of the booking last selected in the planner grid, one coloured tile
' per employee comparing booked hours with target hours. LoadDataAsync reads the selected cells to
' pick a booking ID, derives that booking's Monday–Sunday week and its week number, and then
' queries the summed hours per person. For each person it calls GetSollAZ on the same open
' connection for the target hours, and ConvertHoursToTime to format both values. Page_Initialized
' starts this load once the page has pumped a few UI messages.
Imports System.Globalization
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid

Public Class SubPage_Zeiterfassung_Wochensummen

    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    Public boolRefreshMainObject As Boolean = False

    ''' <summary>
    ''' Sleeps briefly and processes pending window messages seven times, so the page can render
    ''' before the load starts without being awaited.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        For i As Integer = 0 To 6
            System.Threading.Thread.Sleep(5)
            System.Windows.Forms.Application.DoEvents()
        Next


        LoadDataAsync()
    End Sub

    ''' <summary>
    ''' Returns the sum of NettoStd of all work-time types assigned to the person on dates of the
    ''' given week and week year for the active client, or 0 when no assignment matches.
    ''' </summary>
    Private Function GetSollAZ(KW As Integer, KWYear As Integer, PersNr As String, SQLConn As SqlClient.SqlConnection) As Double

        Dim sql As String
        Dim dbl As Double = 0

        sql = "SELECT Sum(tblArbeitszeitTyp.NettoStd) AS SummevonNettoStd
        FROM (tblArbeitszeitTyp INNER JOIN tblArbeitszeitTypPersNr ON tblArbeitszeitTyp.TypID = tblArbeitszeitTypPersNr.TypID) INNER JOIN tblKalenderdetails ON tblArbeitszeitTypPersNr.Datum = tblKalenderdetails.Date
        GROUP BY tblKalenderdetails.KW, tblKalenderdetails.KWYear, tblArbeitszeitTypPersNr.PersNr, tblArbeitszeitTypPersNr.ClientID
        HAVING (((tblKalenderdetails.KW)=@KW) AND ((tblKalenderdetails.KWYear)=@KWYear) AND ((tblArbeitszeitTypPersNr.PersNr)=@PersNr) AND ((tblArbeitszeitTypPersNr.ClientID)=@ClientID))"
        Using sqlcomm As New SqlClient.SqlCommand(sql, SQLConn)
            sqlcomm.Parameters.AddWithValue("@KW", KW)
            ' Both queries filter on the week's year (KWYear) together with its week number.
            sqlcomm.Parameters.AddWithValue("@KWYear", KWYear)
            ' A Nothing personnel number is sent as an empty string.
            sqlcomm.Parameters.AddWithValue("@PersNr", If(PersNr, ""))
            sqlcomm.Parameters.AddWithValue("@ClientID", lngActClientID)
            Using rsSQL As SqlClient.SqlDataReader = sqlcomm.ExecuteReader()

                ' The grouping keys equal the filtered values, so at most one row comes back.
                While rsSQL.Read()

                    dbl = rsSQL.Item("SummevonNettoStd")

                End While
            End Using
        End Using

        Return dbl

    End Function

    ''' <summary>
    ''' Truncates, not rounds, to whole minutes: 7.75 gives 465 minutes, "07:45"; 100.5 gives
    ''' "100:30", since the hour part is not limited to two digits.
    ''' </summary>
    Function ConvertHoursToTime(hours As Decimal) As String
        ' Zuerst konvertieren wir die Dezimalstunden in Minuten (als Ganzzahl)
        Dim totalMinutes As Integer = Math.Truncate(hours * 60)

        ' Berechnung für Stunden und Minuten
        Dim compHours As Integer = totalMinutes \ 60 ' Ganzzahliger Teil der Division für Stunden
        Dim compMinutes As Integer = totalMinutes Mod 60 ' Restmodulo für Minuten

        ' Generieren Sie das Ergebnis im Format hh:mm
        Dim result As String = String.Format("{0:00}:{1:00}", compHours, compMinutes)
        ' A negative minute part yields ":-", for example -0.5 gives "00:-30" and becomes "?".
        ' Whole negative hours such as -2 give "-02:00" and are kept.
        If InStr(result, ":-") <> 0 Then
            result = "?"
        End If

        ' In der resultierenden Zeichenfolge sollten beide Teile, Stunden und Minuten, positiv sein.
        Return result
    End Function

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        ' Passes the active module, the page's current navigation source and False to
        ' SwitchLockScreen.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub



    Private Sub MTC_SelectionChanged(sender As Object, e As Syncfusion.UI.Xaml.Grid.SelectionChangedEventArgs)
        ' Forwards the grid that raised the event to SetMTCForecolor.
        SetMTCForecolor(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Showing the overlay pumps messages four times so it is drawn at once. Hiding does not pump.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean)

        If Show Then
            brdLoading.Visibility = Visibility.Visible
            For i As Integer = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Async Sub LoadDataAsync()

        'Get Selected Items
        Dim lngBuchungID As Long
        ' Reads the selection and booking dictionary of the planner grid belonging to the active
        ' main page.
        With CType(DicMainPages(lngActDBObjectID).getUC_Planer, UC_PlanerGrid)
            ' Each data cell of a day column overwrites lngBuchungID (cells of other columns, such as
            ' the name, are skipped), so the last selected cell wins. With none
            ' selected it stays 0 and the lookup below uses key 0.
            For i As Integer = 0 To .DGMain.GetSelectedCells.Count - 1
                If .DGMain.GetSelectedCells.Item(i).IsDataRowCell Then

                    Dim strPersnr As String = CType(.DGMain.GetSelectedCells.Item(i).RowData, DataRowView).Row.ItemArray.GetValue(0)
                    Dim objValue As Object = .DGMain.View.GetPropertyAccessProvider().GetValue(.DGMain.GetSelectedCells.Item(i).RowData, CType(.DGMain.GetSelectedCells.Item(i).Column, GridColumnBase).MappingName)
                    Dim strDateForm As Date
                    ' Only columns whose mapping name parses as ddMMyyyy count as day columns.
                    If Not Date.TryParseExact(CType(.DGMain.GetSelectedCells.Item(i).Column, GridColumnBase).MappingName, "ddMMyyyy", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, strDateForm) Then Continue For

                    ' An empty day cell shows a message and ends the load before any query runs.
                    If Len(objValue.ToString) = 0 Then
                        MsgBox("Fehler")
                        Exit Sub
                    End If

                    'Der letzte Eintrag der in dem Feld vorhanden ist, wird als aktuelle RowID genommen.
                    lngBuchungID = CLng(Split(objValue, "|")(Split(objValue, "|").Count - 1))

                End If

            Next

            ' The first entry of the booking's list is converted to the date that fixes the week.
            Dim arr As List(Of String) = .DicBuchungen(lngBuchungID)

            'Set Connection
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Dim time As Date = arr(0)
                Dim actDayOfWeek As DayOfWeek = time.DayOfWeek

                ' Tage zurückgehen bis zum Beginn der Woche (Montag)
                Dim daysToSubtract As Integer = (CInt(actDayOfWeek) - 1 + 7) Mod 7
                Dim daysToAdd As Integer = (7 - CInt(actDayOfWeek)) Mod 7

                ' Berechnete Daten ermitteln
                Dim startOfWeek As DateTime = time.AddDays(-daysToSubtract)
                Dim endOfWeek As DateTime = time.AddDays(daysToAdd)

                Dim culture As CultureInfo = CultureInfo.CurrentCulture
                Dim calendar As System.Globalization.Calendar = culture.Calendar

                ' Weeks start on Monday, and week 1 is the first week with at least four days in the
                ' new year, as Infocenter and the calendar's KW count them. Week and week year are those
                ' of the week's Thursday (the calendar's KWYear), which at the turn of the year may lie
                ' in the year before or after the booking's.
                Dim datDonnerstag As Date = startOfWeek.AddDays(3)
                Dim lngKw As Integer = calendar.GetWeekOfYear(datDonnerstag, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
                ' Fills the header with the week number and the Monday–Sunday range.
                KW.Text = "KW " & lngKw
                Dat.Text = startOfWeek.ToString("dd.MM.yyyy") & " - " & endOfWeek.ToString("dd.MM.yyyy")

                ' Sums hours per non-deleted person for the week, restricted to the active year
                ' and client, ordered by name. A person with no rows in that week gets no tile.
                Dim strSQL As String = "SELECT vw_Personaldaten.PersNr, vw_Personaldaten.NameVorname, Sum([tbl Nachk Personal].Std) AS SummevonStd
            FROM vw_Personaldaten INNER JOIN (tblKalenderdetails INNER JOIN ([tbl Nachk Personal] INNER JOIN [tbl Nachkalkulation] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]) ON tblKalenderdetails.Date = [tbl Nachkalkulation].Datum) ON vw_Personaldaten.PersNr = [tbl Nachk Personal].Name
            GROUP BY tblKalenderdetails.KWYear, tblKalenderdetails.KW, vw_Personaldaten.IsDeleted, vw_Personaldaten.Year, vw_Personaldaten.ClientID, vw_Personaldaten.PersNr, vw_Personaldaten.NameVorname
            HAVING (((tblKalenderdetails.KWYear)=@KWYear) AND ((tblKalenderdetails.KW)=@KW) AND ((vw_Personaldaten.IsDeleted)=0) AND ((vw_Personaldaten.Year)=@Year) AND ((vw_Personaldaten.ClientID)=@ClientID))
            ORDER BY vw_Personaldaten.NameVorname"

                Using sqlcomm = New SqlClient.SqlCommand(strSQL, SQLConn)
                    sqlcomm.Parameters.AddWithValue("@KWYear", datDonnerstag.Year)
                    sqlcomm.Parameters.AddWithValue("@KW", lngKw)
                    ' @Year is the active year, independent of the week year passed as @KWYear.
                    sqlcomm.Parameters.AddWithValue("@Year", lngActYear)
                    sqlcomm.Parameters.AddWithValue("@ClientID", lngActClientID)
                    Using rsSQL As SqlClient.SqlDataReader = Await sqlcomm.ExecuteReaderAsync
                        ' Old tiles are removed only after the query has returned, so a reload
                        ' replaces them.
                        SPMain.Children.Clear()
                        Do While Await rsSQL.ReadAsync
                            Dim dblNettoArbeitsstunden As Double = rsSQL.Item("SummevonStd")
                            Dim strArbeitsstunden As String = ConvertHoursToTime(dblNettoArbeitsstunden)

                            ' Runs synchronously once per person while the outer reader is still
                            ' open on the same connection.
                            Dim dblSollAZ As Double = GetSollAZ(lngKw, datDonnerstag.Year, rsSQL.Item("PersNr"), SQLConn)

                            Dim strSubTitle As String = "Arbeitsstunden: " & strArbeitsstunden
                            Dim strSubTitleRight As String = ""
                            Dim objBackground As Object

                            ' The doubles are compared exactly. With a target of 40 and 37.5
                            ' booked, the deficit of 2.5 shows as "-02:30 Std." on yellow. Only an
                            ' exact match shows "OK".
                            If dblSollAZ > dblNettoArbeitsstunden Then ' zu wenige Stunden -> GELB
                                strSubTitleRight = "-" & ConvertHoursToTime(dblSollAZ - dblNettoArbeitsstunden) & " Std."
                                objBackground = clsThememanager.Default_Yellow_Dark2
                            ElseIf dblSollAZ = dblNettoArbeitsstunden Then
                                strSubTitleRight = "OK"
                                objBackground = clsThememanager.Default_Green
                            Else ' mehr Stunden
                                ' A surplus is shown with a plus sign on the dark green resource
                                ' looked up from the page.
                                strSubTitleRight = "+" & ConvertHoursToTime(dblNettoArbeitsstunden - dblSollAZ) & " Std."
                                objBackground = FindResource("Default_Green_Dark")
                            End If

                            ' The same brush is used for the tile background and the right
                            ' subtitle text.
                            Dim ElementAssigned As New UC_ElementAssigned With {
                                .UC_Title = rsSQL.Item("NameVorname"),
                                .UC_SubTitle = strSubTitle,
                                .UC_SubTitleRight = strSubTitleRight,
                                .UC_ElementBackground = objBackground,
                                .UC_SubTitleRightForeground = objBackground,
                                .Margin = New Thickness(2.5)
                            }
                            SPMain.Children.Add(ElementAssigned)
                        Loop
                    End Using
                End Using
            End Using


        End With

    End Sub

End Class
