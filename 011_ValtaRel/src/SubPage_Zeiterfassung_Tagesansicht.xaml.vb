' Shows a day view of the recorded working times for the booking selected in the planner grid of
' the active main page. On initialization the page pumps pending UI messages and then loads
' asynchronously. The selected date cell yields a booking ID, that booking's first entry gives the
' day, and a query returns the staff time rows of the current client for that day. Rows are folded
' into one card per person in the stack panel, each showing time spans, pauses and corrected clock
' times. Clicking a card or its Korrektur menu item stores the booking ID in shared state and
' switches to the correction page.
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.UI.Xaml.Grid.Cells
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports cyneren.base

Public Class SubPage_Zeiterfassung_Tagesansicht

    Private ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    Public boolRefreshMainObject As Boolean = False

    ''' <summary>
    ''' Sleeping briefly and calling DoEvents seven times lets the page render before loading
    ''' starts. LoadDataAsync is an Async Sub, so this call returns at its first Await.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)


        For i = 0 To 6
            System.Threading.Thread.Sleep(5)
            System.Windows.Forms.Application.DoEvents()
        Next

        LoadDataAsync()

    End Sub

    ''' <summary>
    ''' Leaves the page by calling SwitchLockScreen with the module, this page's own source URI and
    ''' False. MI_Korrektur_Click passes True when it opens the correction page.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    ''' <summary>
    ''' Passes the grid to SetMTCForecolor on every selection change, with Nothing as the event
    ''' args.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As Syncfusion.UI.Xaml.Grid.SelectionChangedEventArgs)

        SetMTCForecolor(sender, Nothing)

    End Sub

#Region "Subroutinen"

    ''' <summary>
    ''' Showing the overlay pumps the message loop four times with short sleeps, so the overlay is
    ''' drawn before the caller continues with work on the UI thread.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean)
        If Show = True Then
            brdLoading.Visibility = Visibility.Visible
            For i = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Async Sub LoadDataAsync()

        Dim dtAct As Date
        Dim lngAPID As Long
        Dim strBlattNr As String
        Dim SQLStr As String


        Dim UC_APElem As UC_ElementAssigned
        Dim UC_PlanerGrid As UC_PlanerGrid
        Dim strBezPersNr As String


        UC_PlanerGrid = DicMainPages(lngActDBObjectID).getUC_Planer

        ' Walks all selected cells. Only data cells under columns whose MappingName parses as
        ' ddMMyyyy count, and when several qualify the last one decides lngAPID.
        For i = 0 To UC_PlanerGrid.DGMain.GetSelectedCells.Count - 1

            Dim CellInfo As GridCellInfo = UC_PlanerGrid.DGMain.GetSelectedCells.Item(i)

            If CellInfo.IsDataRowCell Then
                strBezPersNr = CStr(CType(UC_PlanerGrid.DGMain.GetSelectedCells.Item(i).RowData, System.Data.DataRowView).Row.ItemArray(0))
                Dim ObjectValue = UC_PlanerGrid.DGMain.View.GetPropertyAccessProvider.GetValue(CellInfo.RowData, CType(CellInfo.Column, GridColumnBase).MappingName)
                If Not Date.TryParseExact(CType(CellInfo.Column, GridColumnBase).MappingName, "ddMMyyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dtAct) Then Continue For

                ' An empty date cell aborts the whole load with a message box, leaving the
                ' previous cards in place.
                If Len(ObjectValue.ToString) = 0 Then
                    MsgBox("Fehler")
                    Exit Sub
                End If

                ' The cell value is a pipe-separated string whose last segment is the booking ID.
                ' For example, a value ending in "|42" gives 42, and a non-numeric last segment
                ' makes CLng throw.
                lngAPID = CLng(Split(ObjectValue, "|").ElementAt(Split(ObjectValue, "|").Count - 1))

            End If


        Next

        ' This also catches the case where no date cell was selected, since lngAPID then stays 0
        ' unless DicBuchungen holds key 0.
        If Not UC_PlanerGrid.DicBuchungen.ContainsKey(lngAPID) Then
            MsgBox("Fehler")
            Exit Sub
        End If
        Dim lstAPP As List(Of String) = UC_PlanerGrid.DicBuchungen(lngAPID)

        Using SQLconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' The day shown and queried comes from the booking's first list entry, not from the
            ' column date parsed above.
            dtAct = CDate(lstAPP.ElementAt(0))

            ' Takes the text before the first comma of the long date, which is the weekday in
            ' cultures that write it first, then appends the short date.
            Me.Dat.Text = Split(dtAct.ToLongDateString, ",").ElementAt(0) & ", " & dtAct.ToShortDateString
            strBlattNr = ""

            ' Returns one row per staff time entry on the client's calculation sheets for that
            ' day, sorted by surname and first name. HHMM turns decimal hours into hours and
            ' minutes, so Std 7.75 gives 7:45. Pause_Minute is returnDeciStd(von,bis) minus Std,
            ' in minutes, so 8.25 minus 7.75 gives 30. PZE_Korrektur attaches a log when a clock
            ' correction for that person and day has the same time as von. Entries whose
            ' Besonderheiten is 7 are left out, and a missing value counts as 0.
            SQLStr = "SELECT [tbl Nachk Personal].[Blatt Nr],
            [tbl Nachk Personal].ID,
            [tbl Nachk Personal].Name,
            CONCAT([tbl Personaldaten].Name,', ', [tbl Personaldaten].Vorname) AS VorNachname,
            tblFehlzeiten.Kurzbez AS Fehlz, 
            CONVERT(NVARCHAR(5),dbo.[tbl Nachk Personal].von,108) AS Von,
            CONVERT(NVARCHAR(5),dbo.[tbl Nachk Personal].bis,108) AS Bis,
            [tbl Nachk Personal].Std,
            CONCAT(CONVERT(INT, [tbl Nachk Personal].Std), ':', RIGHT('0' + CONVERT(NVARCHAR(2), CONVERT(INT, ([tbl Nachk Personal].Std - CONVERT(INT, [tbl Nachk Personal].Std)) * 60)), 2)) AS HHMM,
            ROUND(dbo.returnDeciStd(von,bis) -[tbl Nachk Personal].Std,2)*60 AS [Pause_Minute],
            CONVERT(NVARCHAR(10),dbo.[tbl Nachk Personal].oldvon,108) AS PZEVon,
            CONVERT(NVARCHAR(10),dbo.[tbl Nachk Personal].oldbis,108) AS PZEBis,
            KorrekturLog
            FROM dbo.[tbl Nachkalkulation]
            INNER JOIN dbo.[tbl Nachk Personal] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]
            INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = [tbl Nachkalkulation].ClientID AND [tbl Personaldaten].[Pers Nr] = [tbl Nachk Personal].Name AND [tbl Personaldaten].Year = [tbl Nachkalkulation].Year
            INNER JOIN  dbo.tblPersonaldetails ON tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.Year = [tbl Personaldaten].Year
            INNER JOIN  dbo.[tbl Leistungsbereiche] ON [tbl Leistungsbereiche].Year = [tbl Nachkalkulation].Year AND [tbl Leistungsbereiche].ProbNr = [tbl Nachkalkulation].ProbNr AND [tbl Leistungsbereiche].ClientID = [tbl Nachkalkulation].ClientID
            LEFT JOIN dbo.tblFehlzeiten ON tblFehlzeiten.ClientID = [tbl Leistungsbereiche].ClientID AND dbo.tblFehlzeiten.FehlzeitenID = [tbl Leistungsbereiche].Besonderheiten
            LEFT JOIN
            (SELECT CAST(tblPZEKorrektur.NewDateTime AS DATE) AS PZEKorrekturDatum, tblPersonaldetails.[Pers Nr], tblPersonaldetails.ClientID, tblPZEKorrektur.OldKennung, tblPZEKorrektur.OldDateTime, tblPZEKorrektur.NewDateTime
            ,CONCAT('Korrigiert von ', tblPZEKorrektur.ChangeUser, ' am ', FORMAT(tblPZEKorrektur.ChangeTime,'dd.MM.yyyy HH:mm:ss'), ' von urspünglich ', FORMAT(tblPZEKorrektur.OldDateTime,'dd.MM.yyyy HH:mm:ss'), ' zu neu ', FORMAT(tblPZEKorrektur.NewDateTime,'dd.MM.yyyy HH:mm:ss'),'!') AS KorrekturLog
            FROM dbo.tblPZEKorrektur
            INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.Transponder = tblPZEKorrektur.Transponder AND tblPersonaldetails.Year = YEAR(tblPZEKorrektur.NewDateTime)) AS PZE_Korrektur 
            ON PZE_Korrektur.ClientID = [tbl Nachkalkulation].ClientID 
            AND [tbl Nachk Personal].Name = PZE_Korrektur.[Pers Nr] 
            AND CAST([tbl Nachkalkulation].Datum AS DATE) = PZE_Korrektur.PZEKorrekturDatum
            AND CAST(PZE_Korrektur.NewDateTime AS TIME) = CAST(dbo.[tbl Nachk Personal].von AS TIME)
			
            WHERE [tbl Nachkalkulation].ClientID = @ClientID AND [tbl Nachkalkulation].Datum = @Datum AND ISNULL([tbl Leistungsbereiche].Besonderheiten,0) <>7
            ORDER BY [tbl Personaldaten].Name, [tbl Personaldaten].Vorname"

            Using sqlcmd As New SqlCommand(SQLStr, SQLconn)
                ' The client ID and date go in as parameters, and the date is passed as the string
                ' produced by FormatDateToSQLDate.
                sqlcmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                sqlcmd.Parameters.AddWithValue("@Datum", Functions.FormatDateToSQLDate(dtAct))

                Using SQLSelectreader As SqlDataReader = Await sqlcmd.ExecuteReaderAsync


                    ' Cards are cleared only once the reader is open, so a failed query leaves the
                    ' old cards visible.
                    Me.SPMain.Children.Clear()


                    Do While Await SQLSelectreader.ReadAsync

                        ' strBlattNr holds the Name column of the previous row, not a sheet
                        ' number. Consecutive rows with the same value are merged into the card
                        ' built for the first of them, which relies on the ORDER BY keeping one
                        ' person's rows together.
                        If strBlattNr = SQLSelectreader.Item("Name") Then

                            UC_APElem = UC_APElem
                            UC_APElem.UC_SubTitle &= vbNewLine & SQLSelectreader.Item("Von") & " - " & SQLSelectreader.Item("Bis") & " = " & SQLSelectreader.Item("HHMM") & " Std. (" & SQLSelectreader.Item("Pause_Minute") & " Min. Pause)"

                            Dim strZeitfehlerkorrektur As String = ""
                            If Len(SQLSelectreader.Item("PZEVon").ToString) > 0 Or Len(SQLSelectreader.Item("PZEBis").ToString) > 0 Then
                                strZeitfehlerkorrektur = SQLSelectreader.Item("PZEVon") & " - " & SQLSelectreader.Item("PZEBis")
                            End If


                            ' Len returns a number, so any non-empty SubTitle2 counts as True.
                            ' Existing text gets the new correction appended on its own line,
                            ' while an empty one is replaced by this row's correction, which may
                            ' itself be empty.
                            If Len(UC_APElem.UC_SubTitle2) Then
                                If Len(strZeitfehlerkorrektur) > 0 Then
                                    UC_APElem.UC_SubTitle2 &= vbNewLine & strZeitfehlerkorrektur
                                End If
                            Else
                                UC_APElem.UC_SubTitle2 = strZeitfehlerkorrektur
                            End If


                            ' The background follows the most recent merged row. Element 5 of its
                            ' booking list is parsed by BrushConverter as a colour string, and IDs
                            ' missing from DicBuchungen fall back to light gray.
                            If UC_PlanerGrid.DicBuchungen.ContainsKey(CLng(SQLSelectreader.Item("ID"))) Then
                                UC_APElem.UC_ElementBackground = ((New System.Windows.Media.BrushConverter).ConvertFromString(UC_PlanerGrid.DicBuchungen(CLng(SQLSelectreader.Item("ID"))).ElementAt(5).ToString))
                            Else
                                UC_APElem.UC_ElementBackground = clsThememanager.BorderLine_GrayLight
                            End If


                            ' The last drop-down item is the Korrektur item added when the card
                            ' was created, so both it and the card now carry the ID of this
                            ' person's latest row.
                            CType(UC_APElem.ObjDDB.Items.Item(UC_APElem.ObjDDB.Items.Count - 1), MenuItem).Tag = SQLSelectreader.Item("ID")
                            UC_APElem.Tag = SQLSelectreader.Item("ID")



                        Else 'Neuer Mitarbeiter
                            ' First row for a person: builds the time line in the same form as
                            ' merged rows, but as the card's first subtitle line.
                            Dim strTitle As String = SQLSelectreader.Item("Von") & " - " & SQLSelectreader.Item("Bis") & " = " & SQLSelectreader.Item("HHMM") & " Std. (" & SQLSelectreader.Item("Pause_Minute") & " Min. Pause)"

                            Dim strZeitfehlerkorrektur As String = ""

                            If Len(SQLSelectreader.Item("PZEVon").ToString) > 0 Or Len(SQLSelectreader.Item("PZEBis").ToString) > 0 Then
                                strZeitfehlerkorrektur = SQLSelectreader.Item("PZEVon") & " - " & SQLSelectreader.Item("PZEBis")
                            End If

                            Dim UCBrush As System.Windows.Media.SolidColorBrush

                            If UC_PlanerGrid.DicBuchungen.ContainsKey(CLng(SQLSelectreader.Item("ID"))) Then
                                UCBrush = ((New System.Windows.Media.BrushConverter).ConvertFromString(UC_PlanerGrid.DicBuchungen(CLng(SQLSelectreader.Item("ID"))).ElementAt(5).ToString))
                            Else
                                UCBrush = clsThememanager.BorderLine_GrayLight
                            End If

                            UC_APElem = New UC_ElementAssigned With {.UC_Title = SQLSelectreader.Item("VorNachname"), .UC_SubTitle = strTitle, .UC_SubTitle2 = strZeitfehlerkorrektur, .Margin = New Thickness(2.5), .UC_ElementBackground = UCBrush, .UC_IsEditDDBVisibility = Visibility.Visible, .UC_ShowMouseOverEffect = True, .Tag = SQLSelectreader.Item("ID")}
                            With UC_APElem.ObjDDB

                                .Items.Add(New MenuItem With {.Header = "Korrektur", .Template = CType(FindResource("Template_DDBMenuItem"), ControlTemplate), .Tag = SQLSelectreader.Item("ID")})
                                ' The handler is attached to the item just added, which is found
                                ' as the last item in the list.
                                AddHandler CType(.Items.Item(.Items.Count - 1), MenuItem).Click, AddressOf MI_Korrektur_Click

                            End With
                            ' Mouse-up anywhere on the card opens the same correction, with the
                            ' card as sender so its Tag supplies the ID.
                            AddHandler UC_APElem.MouseUp, New System.Windows.Input.MouseButtonEventHandler(AddressOf MI_Korrektur_Click)

                            Me.SPMain.Children.Add(UC_APElem)

                        End If

                        ' Remembered so the next row can be compared against it.
                        strBlattNr = SQLSelectreader.Item("Name")

                    Loop

                End Using
            End Using
        End Using


    End Sub

#End Region

#Region "Controls"


    ''' <summary>
    ''' sender.tag is resolved late-bound, so the sender may be either the card or its menu item.
    ''' The ID is written to the shared strActOpenArgs before the switch to the correction page,
    ''' which passes True.
    ''' </summary>
    Private Async Sub MI_Korrektur_Click(sender As Object, e As RoutedEventArgs)

        strActOpenArgs = sender.tag

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Zeiterfassung/SubPage_Zeiterfassung_Korrektur.xaml", True)
        Exit Sub

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

End Class
