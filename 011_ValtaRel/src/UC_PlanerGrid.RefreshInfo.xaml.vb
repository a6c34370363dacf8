' Refreshes the planner grid, filters it from the search boxes, and fills the side panel with
' details for the selected cells and a list of flagged bookings. RefreshGrid saves the search
' texts and scroll offsets, rebuilds through ResetViewModel and then puts the texts back. Putting
' the texts back raises TextChanged, and TextBox_TextChanged starts a DispatcherTimer whose Tick
' runs ChangeSource. ChangeSource builds a row filter and applies it to
' Planer_DT_Grid.DefaultView. SetInfo and SetErrors decode cell strings of the form "x|value" into
' lookups in DicBuchungen, DicBirthdays, DicJubilees and DicDates. The shared field
' TimerChangeSourceIntervall sets the timer delay that RefreshGrid and TextBox_TextChanged both
' depend on.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.Windows.Shared
Imports System.Windows.Threading
Imports Syncfusion.Data
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.ScrollAxis

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Opens the work-time-model sub page through SwitchLockScreen in the current module.
    ''' </summary>
    Private Sub EditArbeitszeiten_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Arbeitszeiten/SubPage_Arbeitszeiten_Zeitmodelle.xaml", True)
    End Sub

#Region "SubTitle, GridRefresh"

    ''' <summary>
    ''' With Show true, brings the loading border to the front, sets its message and dims the grid
    ''' and the horizontal border to half opacity. The loop then pumps pending window messages six
    ''' times with 5 ms pauses, so the overlay can appear before the caller runs its blocking work
    ''' on the same thread. With Show false, it hides the overlay and restores full opacity; the
    ''' Text argument is ignored in that case.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean, Optional Text As String = "")

        If Show = True Then
            Panel.SetZIndex(brdLoadBuchung, 1)
            TeBloStatusMessage.Text = Text
            brdLoadBuchung.Visibility = Visibility.Visible
            DGMain.Opacity = 0.5
            BrdHorizontal.Opacity = 0.5
            For i = 0 To 5
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoadBuchung.Visibility = Visibility.Collapsed
            DGMain.Opacity = 1
            BrdHorizontal.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Finds the first grid row whose first column equals strID by a linear scan; returns -1 when
    ''' no row matches. With duplicate values, the lowest index wins.
    ''' </summary>
    Private Function GetRowIndex_ByPersNr(strID As String) As Integer
        Dim lngIndex = -1

        For i = 0 To Planer_DT_Grid.Rows.Count - 1
            If Planer_DT_Grid.Rows(i).ItemArray(0) = strID Then
                lngIndex = i
                Exit For
            End If
        Next

        Return lngIndex

    End Function

    ''' <summary>
    ''' Finds the row of booking ID by comparing each row's first column with field 1 of its
    ''' DicBuchungen entry. If ID is not in DicBuchungen, the ContainsKey check fails for every row
    ''' and the result is -1.
    ''' </summary>
    Private Function GetRowIndex_ByID(ID As Long) As Integer
        Dim lngIndex = -1

        For i = 0 To Planer_DT_Grid.Rows.Count - 1
            If DicBuchungen.ContainsKey(ID) AndAlso Planer_DT_Grid.Rows(i).ItemArray(0) = DicBuchungen(ID)(1) Then
                lngIndex = i
                Exit For
            End If
        Next

        Return lngIndex

    End Function

    ''' <summary>
    ''' Returns the position of the first grid column whose MappingName equals strHeader, or -1.
    ''' Date columns are mapped by their "ddMMyyyy" name, so a date string in that format finds its
    ''' day column.
    ''' </summary>
    Private Function GetColumnIndex(strHeader As String) As Integer
        Dim lngIndex = -1

        For i = 0 To DGMain.Columns.Count - 1
            If DGMain.Columns(i).MappingName = strHeader Then
                lngIndex = i
                Exit For
            End If
        Next

        Return lngIndex

    End Function

    ''' <summary>
    ''' Does nothing until a work time has been copied. The copied person number, start value and
    ''' current grid source are joined with "|" into strActOpenArgs before the copy page is opened.
    ''' </summary>
    Private Sub ArbeitszeitenInsert_ForAll_Click(sender As Object, e As RoutedEventArgs)
        If strCopiedArbeitszeitPersNr <> "" Then
            strActOpenArgs = strCopiedArbeitszeitPersNr & "|" & datCopiedArbeitszeitStart & "|" & Planer_ViewModel.strPlanerGridSource
            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Arbeitszeiten/SubPage_Arbeitszeiten_Kopieren.xaml", True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid while keeping the user's scroll position and search inputs, with the
    ''' loading overlay shown the whole time.
    ''' </summary>
    Public Sub RefreshGrid()
        brdLegende.Opacity = 0.5
        brdCellInfo.Opacity = 0.5
        SetLoading(True, "Daten werden geladen...")
        ' The offsets are read before ResetViewModel and reapplied at the end, so the user stays
        ' on the same area of the grid after the rebuild.
        Dim dblOffsetHorizontal = DGMain_ScrollView.HorizontalOffset
        Dim dblOffsetVertical = DGMain_ScrollView.VerticalOffset
        ' Only non-empty search texts are kept, keyed by the tag of each search box's first child.
        ' Two boxes with the same tag would make Add throw.
        Dim dicSuche = New Dictionary(Of String, String)
        For i = 0 To SPSearchFields.Children.Count - 1
            Dim UC_Search As UC_TextboxSearchFlexi = SPSearchFields.Children.Item(i)
            If Len(UC_Search.Content.children(0).text) > 0 Then
                dicSuche.Add(UC_Search.Content.children(0).tag, UC_Search.Content.children(0).text)
            End If
        Next
        TeBloJahr.Text = lngYear
        ' boolRefresh is true only while ResetViewModel runs.
        boolRefresh = True
        ResetViewModel()
        boolRefresh = False
        ' A zero-interval DispatcherTimer fires on a later dispatcher pass, after this method and
        ' the rebuild have finished. The stacked headers are therefore set on the new columns.
        ' Attaching the handler after Start is fine because Tick cannot run before control returns
        ' to the dispatcher.
        Dim Timer = New DispatcherTimer() With {
            .Interval = New TimeSpan(0)
        }
        Timer.Start()
        AddHandler Timer.Tick, AddressOf Timer_SetStackedHaeder
        SetStackedHeadersHeight()
        ' The hints list is rebuilt only when the info panel is on and already lists hints; it
        ' then switches the tab back to the first page.
        If cb_Info.IsChecked AndAlso SP_Errors.Children.Count > 0 Then
            SP_Errors.Children.Clear()
            SetInfo()
            SetErrors()
            TabControl_More.SelectedIndex = 0
        End If
        ' With an interval of 0, each restored search text filters on the next dispatcher pass
        ' instead of waiting out the typing delay.
        TimerChangeSourceIntervall = 0
        For i = 0 To SPSearchFields.Children.Count - 1
            Dim UC_Search As UC_TextboxSearchFlexi = SPSearchFields.Children.Item(i)
            Dim strValue As String = Nothing
            If dicSuche.TryGetValue(UC_Search.Content.children(0).tag, strValue) Then
                UC_Search.Content.children(0).text = dicSuche(UC_Search.Content.children(0).tag)
            End If
        Next
        ' 8,000,000 ticks is 0.8 seconds, the debounce delay for normal typing.
        ' TextBox_TextChanged treats -8,000,000 as "don't start a timer".
        TimerChangeSourceIntervall = 8000000
        DGMain_ScrollView.ScrollToHorizontalOffset(dblOffsetHorizontal)
        DGMain_ScrollView.ScrollToVerticalOffset(dblOffsetVertical)
        brdLegende.Opacity = 1
        brdCellInfo.Opacity = 1
        SetLoading(False)
    End Sub

    ' Stacked Header
    Private Sub Timer_SetStackedHaeder(sender As Object, e As EventArgs)
        ' Stops the one-shot timer started in RefreshGrid so the stacked headers are set exactly
        ' once per refresh.
        sender.stop()
        SetStackedHaeder(DGMain, "")
    End Sub

    ''' <summary>
    ''' Writes "Anzahl: shown / total (percent%)". Example: 25 visible of 200 rows gives 25*100/200
    ''' = 12.5, and CLng rounds half to even, so "(12%)". Without a view, all rows count as visible,
    ''' giving 100%. Any exception, for example DT being Nothing in the view branch, falls back to
    ''' the zero text.
    ''' </summary>
    Private Sub SetFlexiLabelAnzahl(view As DataView, DT As DataTable)
        If Not IsNothing(view) Then
            Try
                If view.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & view.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CLng((view.Count * 100) / DT.Rows.Count) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        Else
            If IsNothing(DT) Then
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                Exit Sub
            End If
            Try
                If DT.Rows.Count > 0 Then
                    TeBloCounter.Text = "Anzahl: " & DT.Rows.Count.ToString("N0") & " / " & DT.Rows.Count.ToString("N0") & " (" & CLng((DT.Rows.Count * 100) / DT.Rows.Count) & "%)"
                Else
                    TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
                End If
            Catch ex As Exception
                TeBloCounter.Text = "Anzahl: 0 / 0 (0%)"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Tick handler of the debounce timer; it can also be called with sender Nothing.
    ''' </summary>
    Private Sub ChangeSource(sender As Object, e As EventArgs)
        ' strID starts as "0", so filtering also runs when no row is selected. Only a failure to
        ' read the selected item leaves it empty and skips the update.
        Dim strID As String = 0
        If Not IsNothing(DGMain.SelectedItem) Then
            Try
                strID = DGMain.SelectedItem(0)
            Catch ex As Exception
                strID = ""
            End Try
        End If
        If Len(If(strID, "")) > 0 Then
            ' Stops the timer so each text change filters once, not on every interval.
            If Not IsNothing(sender) Then sender.Stop()
            strOldSort = ""
            strOldRowFilter = ""
            Dim strRowFilter As String
            ' A separate DataView with the current sort tests the filter expression first. If
            ' building or assigning it throws, the empty filter is used and all rows are shown.
            ' Only then is the result copied to the grid's default view.
            Dim view = New DataView With {
                .Table = Planer_DT_Grid,
                .Sort = Planer_DT_Grid.DefaultView.Sort
            }
            Try
                strRowFilter = Search.CreateRowFilterV2(lstSearchFields)
                view.RowFilter = strRowFilter
            Catch ex As Exception
                view.RowFilter = ""
            End Try
            Planer_DT_Grid.DefaultView.RowFilter = view.RowFilter
            SetStackedHeadersHeight()
            ' The counter uses the test view's row count against the full table's row count.
            SetFlexiLabelAnzahl(view, Planer_DT_Grid)
            SetBorders_All()
            Dim dblOffsetHorizontal = DGMain_ScrollView.HorizontalOffset
            Dim dblOffsetVertical = DGMain_ScrollView.VerticalOffset
            DGMain_ScrollView.ScrollToHorizontalOffset(dblOffsetHorizontal)
            DGMain_ScrollView.ScrollToVerticalOffset(dblOffsetVertical)
        End If
    End Sub

    ''' <summary>
    ''' Debounces the search boxes. Each change stops the previous timer, so only the newest change
    ''' runs ChangeSource.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not IsNothing(TimerChangeSource) Then TimerChangeSource.Stop()
        If TimerChangeSourceIntervall <> -8000000 Then
            TimerChangeSource = New DispatcherTimer With {
            .Tag = sender
        }
            With TimerChangeSource
                ' Empty text or the check mark "✔" filters at once; any other text waits
                ' TimerChangeSourceIntervall ticks. The sender is kept in the timer's Tag.
                If Len(sender.text & Nothing) > 0 And sender.text <> "✔" Then
                    .Interval = New TimeSpan(TimerChangeSourceIntervall)
                Else
                    .Interval = New TimeSpan(0)
                End If
                .Start()
            End With
            AddHandler TimerChangeSource.Tick, AddressOf ChangeSource
        End If
    End Sub

    ''' <summary>
    ''' Opens the staff requests sub page through SwitchLockScreen.
    ''' </summary>
    Private Sub btnAntraege_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Planen/Personal/SubPage_Personalplanung_Anträge.xaml", True)
    End Sub

#End Region

#Region "InfoPanel"

    ''' <summary>
    ''' Builds one card per selected date cell when the info checkbox is on, then updates the
    ''' counter and placeholders either way.
    ''' </summary>
    Public Sub SetInfo()
        If cb_Info.IsChecked Then
            SP_Info.Children.Clear()
            ' One SQL connection is opened for the whole loop and reused by every GetPersName
            ' call.
            Using Conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                For i = 0 To DGMain.GetSelectedCells.Count - 1
                    ' The limit is checked before each card is added, so the panel holds at most
                    ' 51 cards.
                    If SP_Info.Children.Count > 50 Then Exit For
                    Dim SelectedCellInfo As GridCellInfo = DGMain.GetSelectedCells.Item(i)
                    ' Only data-row cells in numeric-named columns count, which are the "ddMMyyyy"
                    ' day columns. Fixed columns and non-data rows are skipped.
                    If IsNumeric(SelectedCellInfo.Column.MappingName) AndAlso SelectedCellInfo.IsDataRowCell = True Then
                        Dim Column As GridColumn = SelectedCellInfo.Column
                        Dim dataRow = CType(SelectedCellInfo.RowData, DataRowView)
                        Dim strID As String = dataRow.Row.ItemArray(0)
                        Dim intRowIndex = GridIndexResolver.ResolveToRowIndex(DGMain, SelectedCellInfo.RowData)
                        Dim cellValue As Object = DGMain.View.GetPropertyAccessProvider().GetValue(SelectedCellInfo.RowData, SelectedCellInfo.Column.MappingName)
                        ' Grid Formatierung in UC_PlanerGrid_Feiertage
                        If Len(cellValue.ToString) > 0 AndAlso InStr(cellValue, "|") > 0 Then
                            Dim lngValue As Long = Split(cellValue, "|")(1)
                            If lngValue < 0 Then
                                ' The column name is parsed as a date and turned into a
                                ' culture-dependent short-date string. That string keys DicDates
                                ' and forms the date part of the "date_ID" keys in DicBirthdays
                                ' and DicJubilees.
                                Dim strDateEN As String = CDate(Date.ParseExact(DGMain.GetSelectedCells.Item(i).Column.MappingName, "ddMMyyyy", Nothing).ToShortDateString)
                                Dim strKey = strDateEN & "_" & dataRow.Row.ItemArray(0)
                                Dim strBracket = ""
                                Dim strInfo = ""
                                Dim lststrDicDates As List(Of String) = Nothing ' Feiertag Infos
                                ' Field 3 of a DicDates entry holds the holiday text, appended to
                                ' the title after " › ".
                                If DicDates.TryGetValue(strDateEN, lststrDicDates) AndAlso Len(DicDates.Item(strDateEN)(3)) > 0 Then strBracket = " › " & DicDates.Item(strDateEN)(3)
                                Dim lststrBirthday As String = Nothing ' Geburtstag
                                ' DicBirthdays and DicJubilees values are "ID|years"; part 1 is
                                ' the age shown.
                                If DicBirthdays.TryGetValue(strKey, lststrBirthday) Then strInfo = "*Geburtstag (" & Split(DicBirthdays(strKey), "|")(1) & " Jahre)"
                                Dim lststrJubilee As String = Nothing ' Jubiläum
                                If DicJubilees.TryGetValue(strKey, lststrJubilee) Then
                                    If Len(strInfo) > 0 Then
                                        strInfo = strInfo & vbNewLine & "*Jubiläum (" & Split(DicJubilees(strKey), "|")(1) & " Jahre)"
                                    Else
                                        strInfo = "*Jubiläum (" & Split(DicJubilees(strKey), "|")(1) & " Jahre)"
                                    End If
                                End If
                                If lngValue = -1 Then ' Geburtstag
                                    ' A card is added only if the entry's first part matches this
                                    ' row's ID, so another person's birthday on the same date is
                                    ' not shown for this row.
                                    If DicBirthdays.TryGetValue(strKey, lststrBirthday) AndAlso Split(DicBirthdays.Item(strKey), "|")(0) = strID Then
                                        Dim BrushColor As SolidColorBrush = New BrushConverter().ConvertFromString(clsThememanager.Color_BorderLine_GrayLight.ToString())
                                        Dim UC_Element = New UC_ElementAssigned With {
                                            .UC_Title = strDateEN & strBracket & vbNewLine & GetValues.GetPersName(strID, lngYear, lngActClientID, Conn),
                                            .UC_SubTitle = strInfo,
                                            .Margin = New Thickness(5),
                                            .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                            .UC_ElementBackground = BrushColor
                                        }
                                        SP_Info.Children.Add(UC_Element)
                                    End If
                                ElseIf lngValue = -2 Then ' Jubiläum
                                    If DicJubilees.TryGetValue(strKey, lststrJubilee) AndAlso Split(DicJubilees.Item(strKey), "|")(0) = strID Then
                                        Dim BrushColor As SolidColorBrush = New BrushConverter().ConvertFromString(clsThememanager.Color_BorderLine_GrayLight.ToString())
                                        Dim UC_Element = New UC_ElementAssigned With {
                                            .UC_Title = strDateEN & strBracket & vbNewLine & GetValues.GetPersName(strID, lngYear, lngActClientID, Conn),
                                            .UC_SubTitle = strInfo,
                                            .Margin = New Thickness(5),
                                            .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                            .UC_ElementBackground = BrushColor
                                        }
                                        SP_Info.Children.Add(UC_Element)
                                    End If
                                End If
                            Else
                                ' Non-negative value: a booking looked up in DicBuchungen, where
                                ' field 1 is the person key, 4 the comment, 5 the color, 8 the
                                ' group and 9 a time shift.
                                Dim strDateEN As String = CDate(Date.ParseExact(DGMain.GetSelectedCells.Item(i).Column.MappingName, "ddMMyyyy", Nothing).ToShortDateString)
                                Dim lststrDicBuchungen As List(Of String) = Nothing ' Buchungs Infos
                                If DicBuchungen.TryGetValue(lngValue, lststrDicBuchungen) Then
                                    ' Bookings marked "error" in field 3 get a warning-icon card
                                    ' with the message from field 4 and no colored background.
                                    If DicBuchungen.Item(lngValue)(3) = "error" Then
                                        Dim UC_Element = New UC_ElementAssigned With {
                                            .UC_Title = strDateEN & vbNewLine & DicPersonal(DicBuchungen.Item(lngValue)(1)),
                                            .UC_SubTitle = DicBuchungen.Item(lngValue)(4),
                                            .Margin = New Thickness(5),
                                            .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                            .UC_ImageSource = "/Medien/Icons/warning_yellow_24px.png",
                                            .UC_ImageHeight = 16,
                                            .UC_IsImageVisibility = Visibility.Visible,
                                            .UC_IsBorderVisibility = Visibility.Collapsed
                                        }
                                        SP_Info.Children.Add(UC_Element)
                                    Else
                                        Dim strKey = strDateEN & "_" & DicBuchungen.Item(lngValue)(1)
                                        Dim strBracket = ""
                                        Dim strInfo = ""
                                        Dim strType = "?"
                                        ' The type text comes from DicPersonal by the booking's
                                        ' person key; it stays "?" while DicPersonal is empty.
                                        If DicPersonal.Count > 0 Then strType = DicPersonal.Item(DicBuchungen.Item(lngValue)(1))
                                        Dim strGroup = DicBuchungen.Item(lngValue)(8)
                                        Dim strComment = DicBuchungen.Item(lngValue)(4)
                                        ' For object ID 101, "|" in the comment becomes a line
                                        ' break.
                                        If lngActDBObjectID = 101 Then strComment = Replace(strComment, "|", vbNewLine)
                                        Dim lststrDicDates As List(Of String) = Nothing ' Feiertag Infos
                                        If DicDates.TryGetValue(strDateEN, lststrDicDates) AndAlso Len(DicDates.Item(strDateEN)(3)) > 0 Then strBracket = " › " & DicDates.Item(strDateEN)(3)
                                        Dim lststrBirthday As String = Nothing ' Geburtstag
                                        ' Here strInfo starts with a line break because it is
                                        ' appended to the comment in the subtitle.
                                        If DicBirthdays.TryGetValue(strKey, lststrBirthday) Then strInfo = vbNewLine & "*Geburtstag (" & Split(DicBirthdays(strKey), "|")(1) & " Jahre)"
                                        Dim lststrJubilee As String = Nothing ' Jubiläum
                                        If DicJubilees.TryGetValue(strKey, lststrJubilee) Then
                                            If Len(strInfo) > 0 Then
                                                strInfo = strInfo & vbNewLine & "*Jubiläum (" & Split(DicJubilees(strKey), "|")(1) & " Jahre)"
                                            Else
                                                strInfo = vbNewLine & "*Jubiläum (" & Split(DicJubilees(strKey), "|")(1) & " Jahre)"
                                            End If
                                        End If
                                        ' A numeric field 9 adds a line with the time shift in
                                        ' hours.
                                        If Len(DicBuchungen.Item(lngValue)(9)) > 0 AndAlso IsNumeric(DicBuchungen.Item(lngValue)(9)) Then strInfo = strInfo & vbNewLine & "Zeitverschiebung (" & DicBuchungen.Item(lngValue)(9) & " Std.)"
                                        If Len(strGroup) > 0 Then strGroup = vbNewLine & strGroup
                                        Dim strColor = DicBuchungen.Item(lngValue)(5)
                                        ' The card background is the booking's own color string,
                                        ' converted by BrushConverter.
                                        Dim BrushColor As SolidColorBrush = New BrushConverter().ConvertFromString(strColor)
                                        Dim UC_Element = New UC_ElementAssigned With {
                                            .UC_Title = strDateEN & strBracket & vbNewLine & strType & strGroup,
                                            .UC_SubTitle = strComment & strInfo,
                                            .Margin = New Thickness(5),
                                            .UC_ElementBackground = BrushColor,
                                            .UC_IsEditDDBVisibility = Visibility.Collapsed
                                        }
                                        SP_Info.Children.Add(UC_Element)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End Using
        End If
        ' The header count and both "no data" placeholders are refreshed even when the info
        ' checkbox is off.
        TeBloZelleninfo.UC_Title = "Selektiert (" & SP_Info.Children.Count & ")"
        If SP_Info.Children.Count = 0 Then
            UC_Info_NoData.Visibility = Visibility.Visible
        Else
            UC_Info_NoData.Visibility = Visibility.Collapsed
        End If
        If SP_Errors.Children.Count = 0 Then
            UC_Errors_NoData.Visibility = Visibility.Visible
        Else
            UC_Errors_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the hints list only when the info panel is on and the hints tab (index 1) is
    ''' selected.
    ''' </summary>
    Private Sub SetErrors()
        If cb_Info.IsChecked AndAlso TabControl_More.SelectedIndex = 1 Then
            SP_Errors.Children.Clear()
            For i = 0 To Planer_DT_Grid.Rows.Count - 1
                ' The upper bound adds DicSpalten.Count - lstFixColumns.Count, but the check below
                ' leaves the loop at the table's real column count. Only existing columns are
                ' read.
                For t = 0 To Planer_DT_Grid.Columns.Count - 1 + (DicSpalten.Count - lstFixColumns.Count)
                    Try
                        If t >= Planer_DT_Grid.Columns.Count Then Exit For
                        ' Every cell whose text contains "-99" is a candidate. Part 1 after "|" is
                        ' used as the DicBuchungen key, and field 0 of that entry becomes the card
                        ' title.
                        If Len(Planer_DT_Grid.Rows(i).Item(t).ToString) > 0 AndAlso InStr(Planer_DT_Grid.Rows(i).Item(t), "-99") > 0 Then
                            Dim strID = Split(Planer_DT_Grid.Rows(i).Item(t), "|")(1)
                            Dim lststrDicBuchungen As List(Of String) = Nothing ' Buchungs Infos
                            If DicBuchungen.TryGetValue(strID, lststrDicBuchungen) Then
                                Dim UC_Element = New UC_ElementAssigned With {
                                    .UC_Title = DicBuchungen.Item(strID)(0) & vbNewLine & DicPersonal(DicBuchungen.Item(strID)(1)),
                                    .UC_SubTitle = DicBuchungen.Item(strID)(4),
                                    .Margin = New Thickness(5),
                                    .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                    .UC_ImageSource = "/Medien/Icons/warning_yellow_24px.png",
                                    .UC_ImageHeight = 16,
                                    .UC_IsImageVisibility = Visibility.Visible,
                                    .UC_IsBorderVisibility = Visibility.Collapsed
                                }
                                SP_Errors.Children.Add(UC_Element)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next
            ' The header shows the hint count; the delete-all button is enabled only while at
            ' least one hint is listed.
            TeBloErrors.UC_Title = "Hinweise (" & SP_Errors.Children.Count & ")"
            If SP_Errors.Children.Count = 0 Then
                UC_Errors_NoData.Visibility = Visibility.Visible
                btnDeleteAllCellInfo.IsEnabled = False
            Else
                UC_Errors_NoData.Visibility = Visibility.Collapsed
                btnDeleteAllCellInfo.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the info border. It fills the panel only while boolAllowSetInfo is set, so checking
    ''' the box at other times shows the panel without running the SQL lookups.
    ''' </summary>
    Private Sub cb_Info_Checked(sender As Object, e As RoutedEventArgs)
        brdCellInfo.Visibility = Visibility.Visible
        If boolAllowSetInfo Then
            SetInfo()
        End If
    End Sub

#End Region

End Class
