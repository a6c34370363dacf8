' Handles the planner form's grid interactions and its overlay panels. Double-clicks on the grid
' open a report, rank rows by absence on a chosen day, reload the grid sorted by a column's key,
' or open a daily report for a cell. The custom SortCompare keeps rows tagged "Fixed" apart from
' the sort and reads the shared flags boolNumeric and boolAscend, so each grid.Sort call sets
' those flags first. The panels for column deletion, substitute choice, sick-day continuation and
' shift-plan conflicts disable the split container while they are shown, and their buttons
' re-enable it. Timers hide messages, blink highlighted rows, retry reloads and lift the action
' block.
Imports System.ComponentModel

Partial Public Class Personalplaner
    Inherits Form

    ''' <summary>
    ''' Fills the right panel with a top-to-bottom gradient (angle 90): plain white over the top
    ''' 20%, then fading to grey at the bottom. The red and yellow passed to the constructor are
    ''' replaced by InterpolationColors, so they never appear. Painting is skipped while sliding or
    ''' while events are disabled.
    ''' </summary>
    Private Sub SplitContainer_Panel2_Paint(sender As Object, e As PaintEventArgs)


        Dim brush As Drawing2D.LinearGradientBrush
        Dim blend As Drawing2D.ColorBlend
        If boolIsSliding Then
            Exit Sub
        ElseIf boolEnableEvents = False Then
            Exit Sub
        Else
            brush = New Drawing2D.LinearGradientBrush(SplitContainer.Panel2.ClientRectangle, Color.Red, Color.Yellow, 90)
            blend = New Drawing2D.ColorBlend(3)
            blend.Colors = {colorCynerenWhite, colorCynerenWhite, Color.FromArgb(191, 193, 202)}
            blend.Positions = {0.0F, 0.2F, 1.0F}
            brush.InterpolationColors = blend
            e.Graphics.FillRectangle(brush, SplitContainer.Panel2.ClientRectangle)
            brush.Dispose()
        End If


    End Sub

    ''' <summary>
    ''' Releases a COM reference and then forces a garbage collection. Any exception from the
    ''' release, such as passing a non-COM object, is swallowed, and GC.Collect still runs from
    ''' Finally.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Closes the column-delete panel without saving and gives control back to the main split
    ''' container.
    ''' </summary>
    Private Sub btColCancel_Click(sender As Object, e As EventArgs) Handles btColCancel.Click

        PanelColDelete.Hide()
        grid.ClearSelection()
        MainSplitcontainer.Enabled = True
    End Sub

    Private Sub btColDelete_Click(sender As Object, e As EventArgs) Handles btColDelete.Click

        ' Holds the column-0 value (person number) of every row that has a selected cell in the
        ' delete grid. A row with several selected cells is added several times, which does not
        ' affect Contains.
        Dim ALIPersNr As New ArrayList

        Cursor.Current = Cursors.WaitCursor
        For Each cell As DataGridViewCell In gridColDelete.SelectedCells
            ALIPersNr.Add(gridColDelete.Item(0, cell.RowIndex).Value)
        Next

        ' Any entry of arraySelectedCells whose slot 2 does not match a chosen person gets 0 in
        ' slot 0 before the whole array goes to ColumnToSQL.
        For iSelected As Int16 = 0 To arraySelectedCells.Count - 1
            If Not ALIPersNr.Contains(arraySelectedCells(iSelected)(2)) Then arraySelectedCells(iSelected)(0) = 0
        Next
        changeGrid.ColumnToSQL(arraySelectedCells, boolDelete)
        MainSplitcontainer.Enabled = True
        PanelColDelete.Hide()
        grid.ClearSelection()

    End Sub

    Private Sub gridPlaner_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridPlaner.CellDoubleClick
        'Antragsplaner
        If e.ColumnIndex < intFirstColumnIndex And e.RowIndex >= intFirstRowINdex Then
            ' In grid mode 8 only the row stored in intRowIndexAntragsPerson may open the report.
            ' Double-clicks on other rows are ignored.
            If intPARGridMode = 8 Then
                If e.RowIndex <> intRowIndexAntragsPerson Then
                    Exit Sub
                End If
            End If
            ' An empty column-0 value means there is no person to open a report for.
            If grid.Item(0, e.RowIndex).Value.ToString <> "" Then
                OpenCynerenUrlaubRpt(grid.Item(0, e.RowIndex).Value.ToString)
            End If
        End If
        'Row Headers - sort by Column Entries
        If e.RowIndex + 1 = intFirstRowINdex And e.ColumnIndex >= intFirstColumnIndex Then
            ' Ranks rows for the clicked day in a hidden helper column, in three bands. Absences,
            ' matched by Win32 background colour in arrayFehlzeiten(2) or by cell value in
            ' arrayFehlzeiten(3), come first. Gainsboro cells come next, then all other rows. For
            ' example, rows A absent, B plain, C Gainsboro, D absent get the ranks A=1, D=2, C=3,
            ' B=4.
            Dim itmp As Integer = 1
            Dim iPresent As Integer = 0
            boolNumeric = False
            boolAscend = True
            ' Rows are first sorted as strings by column 1, so rows inside each band keep that
            ' order when they are ranked below.
            grid.Sort(grid.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
            grid.Columns.Add("sort", "sort")
            ' The helper column is the last one added. It is removed again after the final sort.
            Dim iSortIndex As Int16 = grid.Columns.Count - 1
            grid.Columns.Item(iSortIndex).Visible = False
            For iRow As Int16 = intFirstRowINdex To intLastRowINdex - 1
                If arrayFehlzeiten.Item(2).contains(ColorTranslator.ToWin32(grid.Item(e.ColumnIndex, iRow).InheritedStyle.BackColor)) _
                        Or arrayFehlzeiten.Item(3).contains(grid.Item(e.ColumnIndex, iRow).Value) Then

                        grid.Item(iSortIndex, iRow).Value = itmp
                        itmp += 1
                        ' Only visible absent rows count toward the number reported in the
                        ' message.
                        If grid.Rows(iRow).Visible Then iPresent += 1


                    End If

            Next iRow
            For iRow As Int16 = intFirstRowINdex To intLastRowINdex - 1
                If grid.Item(e.ColumnIndex, iRow).InheritedStyle.BackColor = Color.Gainsboro Then
                    ' A cell of the new column that was never filled holds Nothing, and the
                    ' late-bound comparison treats it as equal to 0. This test therefore picks
                    ' rows that have no rank yet.
                    If grid.Item(iSortIndex, iRow).Value = 0 Then
                        grid.Item(iSortIndex, iRow).Value = itmp
                        itmp = itmp + 1
                    End If

                End If

            Next

            For iRow As Int16 = IntFirstRowIndex To intLastRowIndex - 1
                If grid.Item(iSortIndex, iRow).Value = 0 Then
                    grid.Item(iSortIndex, iRow).Value = itmp
                    itmp = itmp + 1
                End If
            Next iRow
            ' The ranks are integers, so SortCompare must compare them numerically.
            boolNumeric = True
            boolAscend = True
            grid.Sort(grid.Columns(iSortIndex), System.ComponentModel.ListSortDirection.Ascending)
            grid.Columns.RemoveAt(iSortIndex)

            'nachricht anzeigen
            Timer_HideMessage.Stop()
            ' The pending hide timer has just been stopped and the old panel is hidden, so
            ' ShowMessage starts the timer again for the full interval.
            Panel_Message.Visible = False
            If iPresent = 1 Then
                ShowMessage("An diesem Tag ist  " & iPresent & "  Person abwesend.")
            Else
                ShowMessage("An diesem Tag sind  " & iPresent & "  Personen abwesend.")
            End If
        End If
        'Column Headers - sort by row entries
        If e.RowIndex + 2 = intFirstRowINdex And e.ColumnIndex < intFirstColumnIndex Then
            ' Clicking a header two rows above the first data row turns off numeric comparison if
            ' any cell in that column is neither numeric nor DBNull.
            For i As Int16 = IntFirstRowIndex To IntLastRowIndex - 1
                If Not IsNumeric(grid.Item(e.ColumnIndex, i).Value) Then

                    If Not IsDBNull(grid.Item(e.ColumnIndex, i).Value) Then
                        boolNumeric = False
                    End If
                End If
            Next i
            lbl_RowHighlight.Visible = False
            intSortCol = e.ColumnIndex
            ' The sort key is the fourth "|"-separated part of the column name, so "a|b|c|d" gives
            ' "d". Clicking the same key again switches between ASC and DESC, and a different key
            ' always starts with ASC.
            If strSortColumn = grid.Columns(e.ColumnIndex).Name.Split("|")(3) Then
                If strSortDirection = "ASC" Then
                    strSortDirection = "DESC"
                Else
                    strSortDirection = "ASC"
                End If
            Else
                strSortDirection = "ASC"
            End If
            strSortColumn = grid.Columns(e.ColumnIndex).Name.Split("|")(3)
            boolSkipOptionalsUpdate = True
            Call ReloadAndResize()

            ' The reload can move the applicant's row, so in mode 8 its index is looked up again
            ' from strPARPersNr before the row is focused and highlighted.
            If intPARGridMode = 8 Then
                intRowIndexAntragsPerson = Functions.GetPersonRow(strPARPersNr)
                Call Functions.FocusOnRow(intRowIndexAntragsPerson, grid)
                Call Functions.SetRowHighlight(intRowIndexAntragsPerson, grid)
            End If
        End If
        ' Puts numeric comparison back as the default after any of the branches above.
        boolNumeric = True
        ' Mode 8 and read-only mode stop here, so only cells that can be edited open a daily
        ' report.
        If intPARGridMode = 8 Then Exit Sub
        If boolReadOnly Then Exit Sub
        If e.RowIndex >= intFirstRowINdex And e.ColumnIndex >= intFirstColumnIndex Then
            Try
                ' Day columns are named "yyyy-MM-dd", and the dashes are removed to give
                ' "yyyyMMdd" for the lookup together with the person number in column 0.
                Dim strTBNr As String = DiverseAbfragen.GetBlattNrAtDate(grid.Item(0, e.RowIndex).Value, Replace(grid.Columns.Item(e.ColumnIndex).Name, "-", "", , , CompareMethod.Binary))
                ShowMessage("Tagesbericht wird geöffnet.")
                ' A lookup result of "-1" means no report exists. The open call then gets -1, the
                ' date rebuilt from the column name as "dd.MM.yyyy", and the column-1 value.
                If strTBNr <> "-1" Then
                    OpenCynerenTB(CInt(strTBNr), "", "")
                Else
                    Dim arrColName As String() = grid.Columns.Item(e.ColumnIndex).Name.Split("-")
                    Dim dateTB As New Date(CInt(arrColName(0)), CInt(arrColName(1)), CInt(arrColName(2)))
                    OpenCynerenTB(CInt(strTBNr), Format(dateTB, "dd.MM.yyyy"), grid.Item(1, e.RowIndex).Value)
                End If

            Catch ex As Exception
                ' Any failure in the lookup, in parsing the column name or in opening the report
                ' ends here.
                MsgBox("Fehler beim Öffnen des Tagesberichts.")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Replaces the grid's default comparison because e.Handled is set. A row tagged "Fixed" never
    ''' takes part in the value comparison. When boolAscend is set and SortOrder is None (0), it
    ''' compares as greater; in the other combinations the sign is reversed. If both rows are fixed,
    ''' the row passed first decides the result.
    ''' </summary>
    Private Sub gridPlaner_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles gridPlaner.SortCompare
        If gridPlaner.Rows(e.RowIndex1).Tag = "Fixed" Then
            If boolAscend Then
                If gridPlaner.SortOrder = 0 Then
                    e.SortResult = 1
                Else
                    e.SortResult = -1
                End If
            Else
                If gridPlaner.SortOrder = 0 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 1
                End If
            End If
        ElseIf gridPlaner.Rows(e.RowIndex2).Tag = "Fixed" Then
            If boolAscend Then
                If gridPlaner.SortOrder = 0 Then
                    e.SortResult = 1
                Else
                    e.SortResult = -1
                End If
            Else
                If gridPlaner.SortOrder = 0 Then
                    e.SortResult = -1
                Else
                    e.SortResult = 1
                End If
            End If
        Else
            ' Numeric mode uses late-bound ">", so both values must be comparable, such as the
            ' integer ranks from the day sort. Text mode uses String.Compare on the ToString
            ' forms.
            If boolNumeric Then
                If e.CellValue1 > e.CellValue2 Then
                    e.SortResult = 1
                Else
                    e.SortResult = -1
                End If
            Else
                e.SortResult = String.Compare(e.CellValue1.ToString(), e.CellValue2.ToString())

            End If
        End If
        e.Handled = True
    End Sub

    Private Sub PB_Logo_DoubleClick(sender As Object, e As EventArgs) Handles PB_Logo.DoubleClick
        Functions.RefreshScreen()
    End Sub

    Private Sub Timer_RetryReload_Tick(sender As Object, e As EventArgs) Handles Timer_RetryReload.Tick
        ' Stops itself first, so one tick starts exactly one reload thread.
        Timer_RetryReload.Stop()
        startThreadReloadEntireSQL()
    End Sub

    Public Sub stepProgressBar()
        ' Widens the front label by 45 px per call until the next step would pass the back label.
        ' With a back width of 200 the widths go 0, 45, 90, 135, 180 and then stop. DoEvents
        ' repaints the bar while the caller still holds the UI thread.
        If Not lblProgressFront.Width + 45 > lblProgressBack.Width Then
            lblProgressFront.Width = lblProgressFront.Width + 45
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Blinks the first queued Marked row. Each tick switches its cells from intStart to intEnd
    ''' between orange and colorOld, and the timer stops and drops the entry once intCounter reaches
    ''' 5.
    ''' </summary>
    Private Sub Timer_RemoveHighlight_Tick(sender As Object, e As EventArgs) Handles Timer_RemoveHighlight.Tick
        Try
            If arrayMarkedList.Count > 0 Then
                Dim Row As Marked = arrayMarkedList.Item(0)

                ' If a second entry is waiting, the first one's cells get their old colour back,
                ' it is removed, and the blinking moves on to the new entry.
                If arrayMarkedList.Count = 2 Then
                    For i As Int16 = Row.intStart To Row.intEnd
                        grid.Item(i, Row.intRow).Style.BackColor = Row.colorOld
                    Next
                    Row = arrayMarkedList.Item(1)
                    arrayMarkedList.RemoveAt(0)
                End If
                For i As Int16 = Row.intStart To Row.intEnd
                    If grid.Item(i, Row.intRow).Style.BackColor = CType(colorCynerenOrange, Color) Then
                        grid.Item(i, Row.intRow).Style.BackColor = Row.colorOld
                    Else
                        grid.Item(i, Row.intRow).Style.BackColor = colorCynerenOrange
                    End If
                Next i

                Row.intCounter += 1
                ' The raised counter is written back into the list. After the switch above,
                ' Item(0) is the new entry.
                arrayMarkedList.Item(0) = Row
                If Row.intCounter = 5 Then
                    Timer_RemoveHighlight.Stop()
                    arrayMarkedList.RemoveAt(0)

                End If
                System.Windows.Forms.Application.DoEvents()
            Else
                'stop: no more entries

            End If
        Catch ex As Exception
            ' Any error stops the blinking and empties the whole queue.
            Timer_RemoveHighlight.Stop()
            arrayMarkedList.Clear()
        End Try

    End Sub

    Private Sub bt_Krankheitstage_Ja_Click(sender As Object, e As EventArgs) Handles bt_Krankheitstage_Ja.Click
        ' "Yes" stores 1 and passes the same value to ToSQL for the saved selection, then deletes,
        ' reloads, and starts a full reload thread. "No" below does the same with 2.
        intKrankheitFortschreiben = 1
        Panel_Krankheitstage.Visible = False
        SplitContainer.Enabled = True
        changeGrid.ToSQL(arraySavedSelection, False, 1)
        changeGrid.DeleteandReload()
        startThreadReloadEntireSQL()
    End Sub

    Private Sub bt_Krankheitstage_Nein_Click(sender As Object, e As EventArgs) Handles bt_Krankheitstage_Nein.Click
        intKrankheitFortschreiben = 2
        Panel_Krankheitstage.Visible = False
        SplitContainer.Enabled = True
        changeGrid.ToSQL(arraySavedSelection, False, 2)
        changeGrid.DeleteandReload()
        startThreadReloadEntireSQL()
    End Sub
    'select timeframe 
    Private Sub Switch_TimeFrame_CheckedChanged(sender As Object, e As EventArgs) Handles Switch_TimeFrame.CheckedChanged
        ' Switches between year and month view. Going from year to month also sets
        ' boolMonthChosen. SetDates has to run before dateStart.Year is read for the shown year.
        If boolEnableEvents Then
            If boolTimeframeYear Then
                boolTimeframeYear = False
                boolMonthChosen = True
            Else
                boolTimeframeYear = True
            End If
            SetDates()
            intShownYear = dateStart.Year
            ReloadAndResize()
        End If
    End Sub

    'today button focuses today
    Private Sub focusToday()

        boolMonthChosen = False
        datePicked = Date.Today
        Dim strDate As String = Format(Date.Today, "yyyy-MM-dd")
        ' A column named with today's date in "yyyy-MM-dd" means today is already loaded, so only
        ' focusing is needed. Otherwise the range is moved to start today and reloaded.
        If grid.Columns.Contains(strDate) Then
        Else
            dateStart = Date.Today
            Call SetDates()
            boolDontHide = True
            ReloadAndResize()
        End If
        Functions.FocusGrid(grid)
    End Sub

    Private Sub btOptions_Click(sender As Object, e As EventArgs) Handles btOptions.Click
        ' Switches the right panel between the options and the functions view, and refreshes it so
        ' it is painted again.
        BorderCenter.Visible = False
        BorderOptions.Visible = True
        Caption2.Text_text = "Optionen"
        SplitContainer.Panel2.Refresh()
    End Sub

    Private Sub btFunctions_Click(sender As Object, e As EventArgs) Handles btFunctions.Click
        BorderCenter.Visible = True
        BorderOptions.Visible = False
        Caption2.Text_text = "Funktionen"
        SplitContainer.Panel2.Refresh()

    End Sub

    Private Sub setTitle()
        ' The title depends on the grid mode (0 or 8) and, in mode 0, on read-only mode. Other
        ' modes leave the title unchanged.
        If intPARGridMode = 0 Then
            If boolReadOnly Then
                Me.Text = "CYNEREN | Personalplaner (" & intShownYear.ToString & ") - lesend | V1.26.06"
            Else
                Me.Text = "CYNEREN | Personalplaner (" & intShownYear.ToString & ") | V1.26.06"

            End If
        ElseIf intPARGridMode = 8 Then
            Me.Text = "CYNEREN | Antragsplaner (" & intShownYear.ToString & ") | V1.26.06"
        End If
    End Sub

    Private Sub Fill_ListStellvertreter()
    End Sub

    Private Sub btStellvCancel_Click(sender As Object, e As EventArgs) Handles btStellvCancel.Click
        ' Puts back the controls that OpenPanelStellv hid or disabled.
        btShowHide.Visible = True
        PanelStellvertreter.Visible = False
        PanelTransScreen.Visible = False
        SplitContainer.Enabled = True

    End Sub

    ''' <summary>
    ''' Lists possible substitutes for the selected days of the selected person. At least one grid
    ''' cell must be selected, and only the row of the first selected cell is used. The column range
    ''' runs from the first to the last selected cell and is swapped if it was selected right to
    ''' left.
    ''' </summary>
    Public Sub OpenPanelStellv()
        Dim ListPersonal As New List(Of String)

        Dim intCurRow As Integer = grid.SelectedCells.Item(0).RowIndex
        Dim intFirstColumnIndexInner As Integer = grid.SelectedCells.Item(0).ColumnIndex
        Dim intLastColumnIndexInner As Integer = grid.SelectedCells.Item(grid.SelectedCells.Count - 1).ColumnIndex
        If intFirstColumnIndexInner > intLastColumnIndexInner Then
            Dim intTmp As Integer = intFirstColumnIndexInner
            intFirstColumnIndexInner = intLastColumnIndexInner
            intLastColumnIndexInner = intTmp
        End If
        If DataGridViewStellv.Columns.Count > 0 Then DataGridViewStellv.Columns.RemoveAt(0)
        DataGridViewStellv.Columns.Add("Name", "")
        DataGridViewStellv.RowTemplate.Height = 30
        For iRow = intFirstRowINdex To intLastRowINdex - 1
            Dim boolNotExist As Boolean = False
            For iColumns = intFirstColumnIndexInner To intLastColumnIndexInner


                ' Days that are colorSASO for the selected person are not checked. On the other
                ' days, a row is excluded if it has any value there or is itself colorSASO.
                If Not grid.Item(iColumns, intCurRow).Style.BackColor = colorSASO Then
                    If grid.Item(iColumns, iRow).Value Is Nothing Then
                        If grid.Item(iColumns, iRow).Style.BackColor = colorSASO Then boolNotExist = True
                    Else
                        If grid.Item(iColumns, iRow).Value.ToString <> "" Or grid.Item(iColumns, iRow).Style.BackColor = colorSASO Then boolNotExist = True
                    End If
                End If
            Next
            If boolNotExist = False Then
                ' The selected person never shows up as their own substitute, because rows are
                ' compared by their column-1 value.
                If grid.Item(1, iRow).Value <> grid.Item(1, intCurRow).Value Then
                    DataGridViewStellv.Rows.Add(grid.Item(1, iRow).Value)
                End If
            End If

        Next
        DataGridViewStellv.Sort(DataGridViewStellv.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        With DataGridViewStellv
            .Columns(0).Width = .Width - 22
            .DefaultCellStyle.Font = fontUnscaledStandard
        End With
        ' Centres the panel horizontally with its top at 60% of the container height, then moves
        ' it up in 15 px steps until its bottom fits the form. For example, with a container 500
        ' high, a panel 250 high and a form 520 high, it starts at 300 and stops at 270.
        PanelStellvertreter.Location = New Point((SplitContainer.Width / 2) - ((PanelStellvertreter.Width / 2)), (SplitContainer.Height / 2) + ((SplitContainer.Height * 0.1)))
        While PanelStellvertreter.Location.Y + PanelStellvertreter.Height > Me.Height
            PanelStellvertreter.Location = New Point((SplitContainer.Width / 2) - ((PanelStellvertreter.Width / 2)), PanelStellvertreter.Location.Y - 15)
        End While
        btShowHide.Visible = False
        PanelStellvertreter.Visible = True
        PanelStellvertreter.BringToFront()
        PanelTScreen.Visible = True
        SplitContainer.Enabled = False

    End Sub

    Private Sub btStellvOK_Click(sender As Object, e As EventArgs) Handles btStellvOK.Click
        btShowHide.Visible = True
        PanelStellvertreter.Visible = False
        PanelTransScreen.Visible = False
        SplitContainer.Enabled = True
        ' Takes the name from the first selected cell of the substitute list, so one cell must be
        ' selected. FillSelected uses the index and mode stored in the form fields.
        strStellvertreter = DataGridViewStellv.SelectedCells.Item(0).Value
        changeGrid.FillSelected(intStellvIndex, intStellvMode)

    End Sub

    Private Sub Timer_UnblockAction_Tick(sender As Object, e As EventArgs) Handles Timer_UnblockAction.Tick
        ' Single-shot timer that lifts the action block set elsewhere.
        boolActionsBlocked = False
        Timer_UnblockAction.Stop()
    End Sub

    Private Sub Timer_HideMessage_Tick(sender As Object, e As EventArgs) Handles Timer_HideMessage.Tick
        Timer_HideMessage.Stop()
        Panel_Message.Visible = False
    End Sub

    ''' <summary>
    ''' Centres the message horizontally at 30% of the form height. DoEvents makes it appear at once
    ''' even if the caller keeps working on the UI thread. The timer hides it later.
    ''' </summary>
    Public Sub ShowMessage(strText As String)
        lblMessageText.Text = strText
        Panel_Message.Location = New Point((Me.Width / 2) - (Panel_Message.Width / 2), Me.Height * 0.3)
        Panel_Message.Visible = True
        Application.DoEvents()
        Timer_HideMessage.Start()
    End Sub
    ''' <summary>
    ''' Same as ShowMessage but without the hide timer, so the message stays until it is hidden
    ''' explicitly or by a later timer tick.
    ''' </summary>
    Public Sub ShowMessageNoTimer(strText As String)
        lblMessageText.Text = strText
        Panel_Message.Location = New Point((Me.Width / 2) - (Panel_Message.Width / 2), Me.Height * 0.3)
        Panel_Message.Visible = True
        Application.DoEvents()
    End Sub

    Private Sub HideMessage()
        Panel_Message.Visible = False
    End Sub

    Private Sub PB_CollapseOptionals_Click(sender As Object, e As EventArgs) Handles PB_CollapseOptionals.Click
        SwitchOptionalsButton()
        OptionalContext_ShowHide()
    End Sub

    Public Sub SwitchOptionalsButton()
        ' The Tag holds the collapsed state as 1 or 0 and is compared late-bound. Each call swaps
        ' both the state and the blue arrow image.
        If PB_CollapseOptionals.Tag = 1 Then
            PB_CollapseOptionals.Image = My.Resources.rightBlue
            PB_CollapseOptionals.Tag = 0
        Else
            PB_CollapseOptionals.Image = My.Resources.leftBlue
            PB_CollapseOptionals.Tag = 1
        End If

    End Sub

    Private Sub PB_CollapseOptionals_MouseMove(sender As Object, e As MouseEventArgs) Handles PB_CollapseOptionals.MouseMove
        ' Shows the light version of the current arrow on hover. MouseLeave below brings back the
        ' blue one.
        If PB_CollapseOptionals.Tag = 1 Then
            PB_CollapseOptionals.Image = My.Resources.leftLight
        Else
            PB_CollapseOptionals.Image = My.Resources.rightLight
        End If
    End Sub

    Private Sub PB_CollapseOptionals_MouseLeave(sender As Object, e As EventArgs) Handles PB_CollapseOptionals.MouseLeave
        If PB_CollapseOptionals.Tag = 1 Then
            PB_CollapseOptionals.Image = My.Resources.leftBlue
        Else
            PB_CollapseOptionals.Image = My.Resources.rightBlue
        End If
    End Sub

    Private Sub CustomButton1_Click(sender As Object, e As EventArgs) Handles CustomButton1.Click
        Panel_ButtonMessage.Hide()
    End Sub

    Private Sub Timer_refreshLeft_Tick(sender As Object, e As EventArgs) Handles Timer_refreshLeft.Tick

        ' Refreshes the screen on every tick. Starting from a counter of 0, ticks 1 to 5 raise it
        ' and tick 6 stops the timer, which gives six refreshes. The counter is not reset here.
        If intRefreshCounter < 5 Then
            intRefreshCounter += 1
        Else
            Timer_refreshLeft.Stop()
        End If
        Console.WriteLine(intRefreshCounter.ToString)
        Call Functions.RefreshScreen()

    End Sub

    ''' <summary>
    ''' Returns True when the person has shift-plan entries between the dates or when the query
    ''' fails, and False when there are none. The arguments are kept in the strSaved fields for
    ''' later use.
    ''' </summary>
    Public Function CheckSchichtplanConflict(ByVal strFirstDate As String, strLastDate As String, strPersNr As String) As Boolean
        Dim myConnection As SqlClient.SqlConnection = DiverseAbfragen.MakeNewConnection()
        Dim strSQLSelect As String
        Dim myCommand As SqlClient.SqlCommand
        Dim rs As SqlClient.SqlDataReader
        Dim boolret As Boolean = True
        Dim boolFailedSQL As Boolean = False
        Dim iRowToFill As Integer = 0
        strSavedFirstDate = strFirstDate
        strSavedLastDate = strLastDate
        strSavedPersNr = strPersNr
        ' Only entries with PlanArt 0 or NULL count. The grouping removes duplicate rows, and
        ' CONVERT style 4 formats the day as dd.mm.yy.
        strSQLSelect = "SELECT tblSchichtBeschreib.Schichtbeschreibung,
                            CONVERT(NVARCHAR(12),tblSchichtTermine.Tag,4)
                    FROM tblSchichtBeschreib
                        INNER JOIN tblSchichtTermine
                            ON tblSchichtBeschreib.SchichtID = tblSchichtTermine.Schichtbeschreibung
                    GROUP BY tblSchichtBeschreib.Schichtbeschreibung,
                                tblSchichtTermine.Tag,
                                tblSchichtTermine.Name,
                                tblSchichtTermine.PlanArt
                    HAVING (
                                ((tblSchichtTermine.Tag)
                            BETWEEN @FirstDate AND @LastDate
                                )
                                AND ((tblSchichtTermine.Name) = @PersNr)
                            )
                            AND
                            (
                                (tblSchichtTermine.PlanArt) = 0
                                OR (tblSchichtTermine.PlanArt) IS NULL
                            );"

        myCommand = New SqlClient.SqlCommand(strSQLSelect, myConnection)
        ' The dates are passed as strings, so SQL Server converts them when comparing with Tag.
        myCommand.Parameters.AddWithValue("@FirstDate", strFirstDate)
        myCommand.Parameters.AddWithValue("@LastDate", strLastDate)
        myCommand.Parameters.AddWithValue("@PersNr", strPersNr)
        Try
            myConnection.Open()

            rs = myCommand.ExecuteReader
            If rs.HasRows Then
                DataGridViewSPW.Rows.Clear()
                DataGridViewSPW.Columns.Clear()
                DataGridViewSPW.Columns.Add("text", "")
                While rs.Read
                    DataGridViewSPW.Rows.Add()
                    ' Each conflict is shown as "date - description" in a single column.
                    DataGridViewSPW.Item(0, iRowToFill).Value = rs.GetValue(1) & " - " & rs.GetValue(0)
                    iRowToFill += 1
                End While
                DataGridViewSPW.Columns(0).Width = DataGridViewSPW.Width - 27
                For i As Int16 = 0 To DataGridViewSPW.Rows.Count - 1
                    DataGridViewSPW.Rows(i).Height = 30
                Next
                boolret = True
            Else
                boolret = False
                'weiter machen
            End If
        Catch
            MsgBox("Fehler beim Prüfen der Schichtplaner Einträge.")
            boolret = True
            boolFailedSQL = True
        Finally
            ' The return value is set in Finally, so it holds on the error path as well.
            CheckSchichtplanConflict = boolret
            myConnection.Dispose()
        End Try
        ' The conflict panel is shown only when rows were actually found. A failed query returns
        ' True without opening it. In mode 8 the panel's delete button is disabled.
        If boolFailedSQL = False And boolret Then
            SplitContainer.Enabled = False
            Panel_SchichtplanerCheck.Location = New Point((SplitContainer.Width / 2) - (Panel_SchichtplanerCheck.Width / 2), (SplitContainer.Height / 2) - (Panel_SchichtplanerCheck.Height / 2))
            Panel_SchichtplanerCheck.Visible = True
            boolSchichtplanerChecked = True
            If intPARGridMode = 8 Then
                bt_SchichtplanerCheck_Delete.Enabled = False
            End If


        End If

    End Function


End Class
