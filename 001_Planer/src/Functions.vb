''' <summary>
''' Shared helpers for a staff-planning DataGridView form. They colour, scroll and label grid cells,
''' drive the info boxes and the switch list, read settings and permissions from SQL Server, and
''' write a yearly log file. Most routines work on module-level state shared with the form: the
''' grid, row and column bounds such as intFirstRowINdex and intFirstColumnIndex, the shown year and
''' many lists. They only give sensible results once the grid has been built. Date columns are named
''' "yyyy-MM-dd", which is how MakePersonYear, FocusGrid, Click_Antrag and the other lookups find a
''' day, and Reload is the central rebuild path that refreshes the server table, empties every
''' cached list and reloads the form.
''' </summary>
Module Functions

    ''' <summary>
    ''' Set once the user confirms the recalculation in HiddenHolidayClick; from then on the prompt
    ''' is skipped until the program restarts.
    ''' </summary>
    Private boolSaldenGerechnet As Boolean = False

    ''' <summary>
    ''' Picks a readable text colour for a background: the white constant when isItDark rates it
    ''' dark, the black one otherwise.
    ''' </summary>
    Public Function darkSwap(ByVal colorCheck As Color) As Color
        Dim returnColor As Color = If(isItDark(colorCheck), colorCynerenWhite, colorCynerenBlack)
        Return returnColor
    End Function

    ''' <summary>
    ''' Rates a colour dark when the square root of its weighted channel sum, stored as an Integer,
    ''' is below 12.
    ''' </summary>
    Public Function isItDark(ByVal colorTOCheck As Color) As Boolean
        Dim R As Double = colorTOCheck.R
        Dim B As Double = colorTOCheck.B
        Dim G As Double = colorTOCheck.G
        Dim Rg As Double = 0.241
        Dim Gg As Double = 0.691
        Dim Bg As Double = 0.068
        ' Assigning the Double to an Integer rounds it. Black gives 0 (dark), and white gives
        ' sqrt(255) = 15.97, stored as 16 (light). Pure red gives sqrt(54.2) = 7.4, stored as 7
        ' (dark), and pure green gives sqrt(182.4) = 13.5, stored as 14 (light). A weighted sum of
        ' roughly 132 or more counts as light.
        Dim lum As Integer = Math.Sqrt(0.2126 * R + 0.7152 * G + 0.0722 * B)
        If lum >= 12 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Makes every column of the given grid read-only.
    ''' </summary>
    Public Sub blockEdit(ByVal grid As DataGridView)
        For Each column As DataGridViewColumn In grid.Columns
            column.ReadOnly = True
        Next
    End Sub

    ''' <summary>
    ''' For each person row, finds that person's "|"-separated entry in arrayPersonalDays and marks
    ''' the anniversaries of the dates in its second and third fields in the shown year. The number
    ''' of years is written into the day cell.
    ''' </summary>
    Public Sub MakePersonYear(ByVal grid As DataGridView)
        Dim line As String = ""
        Dim dateBirth As Date = New Date
        Dim dateBetrZugehörigkeit As New Date
        Dim baseYearBirth As Short = 0
        Dim baseYearBetr As Short = 0
        ' Only person rows from intFirstRowINdex up to intLastRowINdex - 1 are processed; column 0
        ' holds the personnel number.
        For intRow As Integer = intFirstRowINdex To intLastRowINdex - 1
            Dim strPersNr As String = grid(0, intRow).Value
            line = ""
            ' Linear search in which the first entry whose first field equals the number wins. An
            ' entry that throws while being turned into a string is skipped by the empty Catch.
            For intpersonal As Integer = 0 To arrayPersonalDays.Count - 1
                Dim strPersonalDay() As String
                Try
                    strPersonalDay = arrayPersonalDays(intpersonal).ToString.Split("|")
                    If strPersonalDay(0) = strPersNr Then
                        line = arrayPersonalDays(intpersonal)
                        Exit For
                    End If
                Catch ex As Exception
                End Try

            Next

            ' People without an entry, or with an empty first field, are skipped; a matching entry
            ' needs at least three fields.
            If String.IsNullOrEmpty(line) Then
                Continue For
            End If
            Dim splitStrings() As String = Split(line, "|")
            If String.IsNullOrEmpty(splitStrings(0)) Then
                Continue For
            End If
            ' An empty date field means that anniversary isn't marked.
            If Not String.IsNullOrEmpty(splitStrings(1)) Then
                dateBirth = splitStrings(1)

                ' DateDiff with DateInterval.Year counts year boundaries only, so today's month
                ' and day don't change the result. On 29 February the 28th is used because the
                ' shown year may not be a leap year, and New Date would throw. Example: a date 30
                ' years before the shown year yields 30 whatever its day.
                If Date.Today.Day = 29 And Date.Today.Month = 2 Then
                    baseYearBirth = DateDiff(DateInterval.Year, dateBirth, New Date(intShownYear, Date.Today.Month, 28), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Else
                    baseYearBirth = DateDiff(DateInterval.Year, dateBirth, New Date(intShownYear, Date.Today.Month, Date.Today.Day), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                End If

                ' Moves the anniversary into the shown year; a 29 February date always becomes 28
                ' February, in leap years too, so it is valid in every year.
                If dateBirth.Day = 29 And dateBirth.Month = 2 Then
                    dateBirth = New Date(intShownYear, dateBirth.Month, 28)
                Else
                    dateBirth = New Date(intShownYear, dateBirth.Month, dateBirth.Day)
                End If
                ' The day column is found by its "yyyy-MM-dd" name; FormatDateToSearchString below
                ' builds the same key.
                ColorSpecialDay(colorBirth, Format(dateBirth, "yyyy-MM-dd"), baseYearBirth, intRow, grid)
            End If
            ' Same steps for the third field, coloured with colorWorkYear.
            If Not String.IsNullOrEmpty(splitStrings(2)) Then

                dateBetrZugehörigkeit = splitStrings(2)

                If Date.Today.Day = 29 And Date.Today.Month = 2 Then
                    baseYearBetr = DateDiff(DateInterval.Year, dateBetrZugehörigkeit, New Date(intShownYear, Date.Today.Month, 28), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Else
                    baseYearBetr = DateDiff(DateInterval.Year, dateBetrZugehörigkeit, New Date(intShownYear, Date.Today.Month, Date.Today.Day), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                End If
                If dateBetrZugehörigkeit.Day = 29 And dateBetrZugehörigkeit.Month = 2 Then
                    dateBetrZugehörigkeit = New Date(intShownYear, dateBetrZugehörigkeit.Month, 28)
                Else
                    dateBetrZugehörigkeit = New Date(intShownYear, dateBetrZugehörigkeit.Month, dateBetrZugehörigkeit.Day)
                End If
                ColorSpecialDay(colorWorkYear, FormatDateToSearchString(dateBetrZugehörigkeit), baseYearBetr, intRow, grid)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Colours the cell of row intRow in the column named dateMark. An empty cell (DBNull or
    ''' Nothing) also gets the year count and a contrasting text colour from darkSwap. A cell that
    ''' already holds an entry keeps its text and only takes the background. Days without a loaded
    ''' column are ignored.
    ''' </summary>
    Private Sub ColorSpecialDay(ByVal color As Color, ByVal dateMark As String, ByVal strValue As String, ByVal intRow As Short, ByVal grid As DataGridView)
        If grid.Columns.Contains(dateMark) Then
            Dim intColumnIndex As Short = grid.Columns(dateMark).Index
            If IsDBNull(grid(intColumnIndex, intRow).Value) OrElse grid(intColumnIndex, intRow).Value = Nothing Then

                grid(intColumnIndex, intRow).Style.BackColor = color
                grid(intColumnIndex, intRow).Value = strValue
                grid(intColumnIndex, intRow).Style.ForeColor = darkSwap(color)
            Else
                grid(intColumnIndex, intRow).Style.BackColor = color

            End If

        End If
    End Sub

    ''' <summary>
    ''' Paints the top-left block, meaning columns before the first date column and rows above the
    ''' headline, in the grid line colour so it blends in. intHeadlineINdex is set by MakeHeadline,
    ''' so that must run first.
    ''' </summary>
    Public Sub HideUnusedCells(ByVal grid As DataGridView)
        For intColumn As Integer = 0 To intFirstColumnIndex - 1
            For intRow As Integer = 0 To intHeadlineINdex - 1
                grid(intColumn, intRow).Style.BackColor = (grid.GridColor)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes the headline and the search row into the fixed columns left of the dates. Each
    ''' HeaderText is split at "|" and needs at least four fields, because field index 3 becomes the
    ''' headline. Example: intFirstRowINdex 5 puts the headline in row 3 and the editable grey
    ''' italic "Suche..." row in row 4, leaving intHeadlineINdex at 3.
    ''' </summary>
    Public Sub MakeHeadline(ByVal grid As DataGridView)
        Dim intRow As Integer = intFirstRowINdex - 2
        For intColumn As Integer = 0 To intFirstColumnIndex - 1
            Dim strHeader As String = grid.Columns(intColumn).HeaderText
            Dim strHeaderText() As String = Split(strHeader, "|")
            grid(intColumn, intRow).Value = strHeaderText(3) 'FirstRowINdex - 2
            grid(intColumn, intRow).Style.Font = fontStandard
            grid(intColumn, intRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            grid(intColumn, intRow).ReadOnly = True
            ' The module-level intIndexSearchRow always ends one row below the headline.
            intIndexSearchRow = intRow + 1
            grid(intColumn, intIndexSearchRow).ReadOnly = False
            grid(intColumn, intIndexSearchRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            grid(intColumn, intIndexSearchRow).Value = "Suche..."
            grid(intColumn, intIndexSearchRow).Style.ForeColor = colorCynerenGreyL
            grid(intColumn, intIndexSearchRow).Style.Font = New Font(fontStandard.FontFamily, fontStandard.Size, FontStyle.Italic)
        Next
        intHeadlineINdex = intRow
    End Sub

    ''' <summary>
    ''' Moves lblRowHighlight to the row's height, taken from the display rectangle of its column-1
    ''' cell plus the grid's Top and one row height; X is always 0. For a row out of view the
    ''' rectangle is empty, so the label lands at grid Top plus one row height.
    ''' </summary>
    Public Sub SetRowHighlight(ByVal intRow As Integer, ByVal ParGrid As DataGridView)
        Dim rowHeight = ParGrid.Rows(intRow).Height
        Dim rec As Rectangle
        rec = ParGrid.GetCellDisplayRectangle(1, intRow, False)
        rec.Y += ParGrid.Top + rowHeight
        lblRowHighlight.Location = New Point(0, rec.Y)
        lblRowHighlight.Visible = True
    End Sub

    ''' <summary>
    ''' Scrolls the shared grid, not a parameter, so the day's column becomes the first visible
    ''' scrolling column. A day without a column leaves the view unchanged.
    ''' </summary>
    Public Sub FocusOnDay(ByVal day As Date)
        Dim datePickedColName As String = Format(day, "yyyy-MM-dd")
        If grid.Columns.Contains(datePickedColName) Then

            Dim colIndex As Integer = grid.Columns(datePickedColName).Index
            grid.FirstDisplayedScrollingColumnIndex = colIndex
        Else
        End If
    End Sub

    ''' <summary>
    ''' Scrolls so that up to seven rows show above intRow, never starting above the first person
    ''' row. Example: with intFirstRowINdex 5 and intRow 8, offsets 7 to 4 fail and 3 shows row 5
    ''' first. With intRow 5 every offset fails and the scroll position stays.
    ''' </summary>
    Public Sub FocusOnRow(ByVal intRow As Integer, ByVal ParGrid As DataGridView)
        Dim intOffset As Short = 7
        While (intOffset > 0)
            If (intRow - intOffset < intFirstRowINdex) Then
                intOffset -= 1
            Else
                ParGrid.FirstDisplayedScrollingRowIndex = intRow - intOffset
                intOffset = 0
            End If
        End While

    End Sub

    Public Sub FocusGrid(ByVal grid As DataGridView)
        ' The picked day: the start date of the command line, else today.
        Dim dateFirstSearchDay As Date = datePicked
        ' Sorts the shift whitelist in place; nothing in this method reads it afterwards.
        arraySchichtenWhiteList.Sort()
        Dim strFirstDayToSearch As String = Format(dateFirstSearchDay, "yyyy-MM-dd")

        If Not boolMonthChosen Then
            If grid.Columns.Contains(strFirstDayToSearch) Then

                Dim intColumnIndex As Integer = grid.Columns(strFirstDayToSearch).Index
                ' The day is shown with 15 columns of lead, but never left of the first date column.
                If intColumnIndex - 15 < intFirstColumnIndex Then
                    grid.FirstDisplayedScrollingColumnIndex = intFirstColumnIndex
                Else
                    grid.FirstDisplayedScrollingColumnIndex = intColumnIndex - 15
                End If
            Else
            End If
        Else
            ' Month mode: December rolls over to 1 January of the next year, and other months go
            ' to the first of the following month. January is the exception and stays on 1 January
            ' unless dateMid already lies in February. Example: a dateStart in March gives 1
            ' April.
            If dateStart.Month = 12 Then
                dateFirstSearchDay = New Date(dateStart.Year + 1, 1, 1)
                strFirstDayToSearch = Format(dateFirstSearchDay, "yyyy-MM-dd")
            Else
                If dateStart.Month = 1 Then
                    If dateMid.Month = 2 Then
                        dateFirstSearchDay = New Date(dateStart.Year, dateMid.Month, 1)
                        strFirstDayToSearch = Format(dateFirstSearchDay, "yyyy-MM-dd")
                    Else
                        dateFirstSearchDay = New Date(dateStart.Year, dateStart.Month, 1)
                        strFirstDayToSearch = Format(dateFirstSearchDay, "yyyy-MM-dd")
                    End If

                Else
                    dateFirstSearchDay = New Date(dateStart.Year, dateStart.Month + 1, 1)
                    strFirstDayToSearch = Format(dateFirstSearchDay, "yyyy-MM-dd")
                End If
            End If
            ' If that column isn't loaded, the scroll position is left as it is.
            If grid.Columns.Contains(strFirstDayToSearch) Then
                Dim intColumnIndex As Integer = grid.Columns(strFirstDayToSearch).Index

                grid.FirstDisplayedScrollingColumnIndex = intColumnIndex
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends shift numbers 1 to intSchichtCountSize without clearing the list. Reload clears it,
    ''' and a second call without that adds each number twice; a count of 0 or less adds nothing.
    ''' </summary>
    Public Sub FillSchichtenWhiteList()
        For i As Integer = 1 To intSchichtCountSize
            arraySchichtenWhiteList.Add(i)
        Next
    End Sub

    ''' <summary>
    ''' Full rebuild. The server's optional table is refreshed first, then the grid and every cached
    ''' list are emptied before the form loads and styles the grid again, so the new load doesn't
    ''' mix with data of the previous one.
    ''' </summary>
    Public Sub Reload(ByVal grid As DataGridView, ByVal lbl As Label)
        ReloadTblOptionals()
        grid.Rows.Clear()
        grid.Columns.Clear()
        grid.DataSource = Nothing
        ' Forces a collection and waits for finalizers after the grid was emptied, so the old
        ' cells are released before the new load.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        arrayOptList.Clear()
        arrayRows.Clear()
        arrayDateINfo.Clear()
        arrayFillDATA.Clear()
        arraySchichtenWhiteList.Clear()
        arraySchichtList.Clear()
        arrayDateHeadline.Clear()
        arrayShowID.Clear()
        arrayVisibleFehlzeiten.Clear()
        arrayTMPGrid.Clear()
        boolSetBackup = False
        Personalplaner.LoadPlaner()
        Personalplaner.SetDesign()
        ' LockAndLoad is skipped in diff mode.
        If Not boolDiffModus Then
            Personalplaner.LockAndLoad(False)
        End If

        ' The selection is reset to row 0, and the finished flag is set only after all of the
        ' above has returned.
        intLastSelected = 0
        boolFinishedLoading = True
    End Sub

    ''' <summary>
    ''' Shows or hides the optional columns and lays out the separator lines, cover, logo and
    ''' collapse button around them. Unless skipSettings is set, each entry of arrayVisibleOptionals
    ''' is used as an index into arrayOptVisible and flagged 1. A bad entry ends that marking
    ''' through the empty Catch, and flags are never reset to 0 here.
    ''' </summary>
    Public Sub RedrawOptionals(Optional skipSettings As Boolean = False)
        Dim boolFehlzeiten As Boolean = False
        If Not skipSettings Then
            Try
                If arrayVisibleOptionals.Count > 0 Then
                    For i As Integer = 0 To arrayVisibleOptionals.Count - 1
                        If Not String.IsNullOrEmpty(arrayVisibleOptionals(i)) Then
                            arrayOptVisible(arrayVisibleOptionals(i)) = 1
                        End If
                    Next
                End If

            Catch ex As Exception

            End Try

        End If

        ' A column is shown only when its flag is 1 and the optionals aren't collapsed;
        ' arrayOptColIndex maps each flag position to its grid column.
        For index As Integer = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(index) = 1 Then
                If boolOptionalsCollapsed Then
                    grid.Columns.Item(arrayOptColIndex(index)).visible = False
                Else
                    grid.Columns.Item(arrayOptColIndex(index)).visible = True
                End If
            Else
                grid.Columns.Item(arrayOptColIndex(index)).visible = False
            End If
        Next

        ' The layout below reads intDistanceColumn and intDistanceRow after GetDistances has run.
        GetDistances()
        With Personalplaner
            ' lblTrenner1 is a 3-pixel vertical line at the fixed-column edge and lblTrenner2 a
            ' 3-pixel horizontal line at the headline edge. Both stop 18 pixels short of the
            ' grid's far edge.
            .lblTrenner1.Location = New Point(intDistanceColumn, 0)
            .lblTrenner1.Size = New Size(3, grid.Height - 18)
            .lblTrenner2.Location = New Point(intDistanceColumn, intDistanceRow)
            .lblTrenner2.Size = New Point(grid.Width - intDistanceColumn - 18, 3)
            ' The cover fills the top-left corner above the two calendar rows. The logo is 150
            ' pixels wide, 60 % of the cover height and centred, so a 300×100 cover gives a 150×60
            ' logo at (75, 20). The collapse button is centred on the cover's bottom-right corner,
            ' shifted by 2 pixels.
            .lblCover.Size = New Size(intDistanceColumn, intDistanceRow - (intCalendarRowHeight * 2) - 1)
            .lblCover.Location = New Point(2, 1)
            .PB_Logo.Size = New Size(150, .lblCover.Height * 0.6)
            .PB_Logo.Location = New Point(((.lblCover.Width / 2) - (.PB_Logo.Width / 2)), ((.lblCover.Height / 2) - (.PB_Logo.Height / 2)))
            .PB_CollapseOptionals.Location = New Point(.lblCover.Size.Width - (.PB_CollapseOptionals.Width / 2) + 2, .lblCover.Size.Height() - (.PB_CollapseOptionals.Height / 2) + 2)
        End With


        Dim hideOptionals As Boolean = False
        For i As Short = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(i) = 1 Then
                hideOptionals = True
            End If
        Next
        ' Tag 1 marks the collapsed state and is set before SwitchOptionalsButton runs.
        If Not boolOptionalsCollapsed Then
            Personalplaner.PB_CollapseOptionals.Tag = 0
        Else
            Personalplaner.PB_CollapseOptionals.Tag = 1
        End If
        Personalplaner.SwitchOptionalsButton()
        ' The collapse button shows only if at least one optional column is flagged in the saved
        ' state or the current one.
        Personalplaner.PB_CollapseOptionals.Visible = False
        For index As Integer = 0 To arrayOptSavedState.Count - 1
            If arrayOptSavedState(index) = 1 Then
                Personalplaner.PB_CollapseOptionals.Visible = True
            End If
        Next
        For index As Integer = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(index) = 1 Then
                Personalplaner.PB_CollapseOptionals.Visible = True
            End If
        Next
        UseSettings(True)
    End Sub

    Public Sub SwitchEventALL(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender sits two levels inside a CustomListEntry; every switch is set to that entry's
        ' switch state.
        Dim status As CustomListEntry = sender.Parent.Parent
        switchAllSwitches(status.Switch.Checked)
    End Sub
    Public Sub LabelSwitchEventALL(ByVal sender As Object, ByVal e As EventArgs)
        ' Clicking the label inverts the entry's state and applies it to all switches.
        Dim status As CustomListEntry = sender.Parent.Parent
        If status.Switch.Checked Then
            switchAllSwitches(False)
        Else
            switchAllSwitches(True)
        End If
    End Sub
    Public Sub switchAllSwitches(ByVal switchState As Boolean)
        ' With boolEnableEvents False, SwitchEvent skips its redraw for each switch changed in the
        ' loop, so only the single redraw and block check below run.
        boolEnableEvents = False
        For Each anyElement As CustomListEntry In PanelModes.Controls
            anyElement.Switch.Checked = switchState
        Next
        TimerEventReenable.Start()
        changeGrid.RedrawVisibleFehlzeiten()
        checkBlock()
    End Sub

    ''' <summary>
    ''' Calls RedrawVisibleFehlzeiten and checkBlock for a single switch change, unless
    ''' switchAllSwitches has paused events.
    ''' </summary>
    Public Sub SwitchEvent(ByVal sender As Object, ByVal e As EventArgs)
        If boolEnableEvents Then
            changeGrid.RedrawVisibleFehlzeiten()
            checkBlock()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the switch of the entry whose label was clicked.
    ''' </summary>
    Public Sub LabelSwitchEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim status As CustomListEntry = sender.Parent.Parent
        If status.Switch.Checked Then
            status.Switch.Checked = False
        Else
            status.Switch.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Passes the entry label's Tag plus one to FillSelected, then rechecks the notice.
    ''' </summary>
    Public Sub ButtonModeEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim info As CustomListEntry = sender.Parent.Parent
        changeGrid.FillSelected(info.Label.Tag + 1, 0)
        checkBlock()
    End Sub

    ''' <summary>
    ''' boolAllVisible stays True only when every switch in PanelModes is checked. Otherwise
    ''' InfoBlocked gets Tag 1, so Handle_Infobox shows it.
    ''' </summary>
    Public Sub checkBlock()
        boolAllVisible = True
        For Each anyElement As CustomListEntry In PanelModes.Controls
            If anyElement.Switch.Checked = False Then
                boolAllVisible = False
            End If
        Next
        If boolAllVisible Then
            InfoBlocked.Tag = 0
            Handle_Infobox()
        Else
            InfoBlocked.Tag = 1
            Handle_Infobox()
        End If
    End Sub

    Public Sub Info_Action(ByVal sender As Object, ByVal e As EventArgs)
        Dim info As Info = sender.parent.parent
        ' A click while boolActionsBlocked is set does nothing. The flag is set here and
        ' Timer_UnblockAction is started.
        If boolActionsBlocked Then
            Return
        Else
            boolActionsBlocked = True
        End If
        Personalplaner.Timer_UnblockAction.Start()
        ' Chosen by button text. Each case clears the Tag of the info it handles, so
        ' Handle_Infobox hides it; unknown texts only redo the layout.
        Select Case info.Button_Text
            Case "Neu laden"
                Personalplaner.ReloadAndResize()
                InfoChange.Tag = 0
                InfoBlocked.Tag = 0
            Case "Alle anzeigen"
                switchAllSwitches(True)
                InfoBlocked.Tag = 0
            Case "OK"
                InfoFlex1.Tag = 0
            Case "Schließen"
                InfoFlex4.Tag = 0
        End Select
        Handle_Infobox()
    End Sub

    ''' <summary>
    ''' Hides the info box and clears its Tag so the next layout leaves it out.
    ''' </summary>
    Public Sub Info_Slide(ByVal sender As Object, ByVal e As EventArgs)
        Dim info As Info = sender.parent.parent
        info.Visible = False
        info.Tag = 0
        Handle_Infobox()
    End Sub

    ''' <summary>
    ''' Shows each info whose Tag is 1 and stacks the visible ones in the fixed order InfoBlocked,
    ''' InfoChange, InfoFlex1 to InfoFlex4. Slots start at 15 % of the panel height and step by
    ''' InfoFlex1's height plus 15. Example: a panel height of 800 and an info height of 60 give
    ''' 120, 195, 270 and 345. Only four slots are computed.
    ''' </summary>
    Public Sub Handle_Infobox()
        Dim arrayHeights As New ArrayList
        arrayHeights.Add(CInt(Personalplaner.SplitContainer.Panel1.Height * 0.15))
        arrayHeights.Add(arrayHeights(0) + InfoFlex1.Height + 15)
        arrayHeights.Add(arrayHeights(1) + InfoFlex1.Height + 15)
        arrayHeights.Add(arrayHeights(2) + InfoFlex1.Height + 15)
        ' Every box keeps InfoBlocked's width plus 18 pixels from the panel's right edge.
        Dim dblLocX As Double = Personalplaner.SplitContainer.Panel1.Width - InfoBlocked.Width - 18
        Dim intInfoCounter As Short = 0
        Dim FirstlocY As New ArrayList
        Dim arrayTags As New ArrayList

        For Each anyInfo As Info In {InfoBlocked, InfoChange, InfoFlex1, InfoFlex2, InfoFlex3, InfoFlex4}
            FirstlocY.Add(anyInfo.Location.Y)
            arrayTags.Add(anyInfo.Tag)
            If anyInfo.Tag = 1 Then
                anyInfo.Visible = True
            Else
                anyInfo.Visible = False
            End If
        Next
        For Each anyInfo1 As Info In {InfoBlocked, InfoChange, InfoFlex1, InfoFlex2, InfoFlex3, InfoFlex4}
            If anyInfo1.Visible Then
                anyInfo1.Location = New Point(dblLocX, arrayHeights(intInfoCounter))
                intInfoCounter += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the earliest year of tblYear into intFirstYear; no rows or a failing query give 0. The
    ''' connection is already open, so GetSingleIntFromSQL leaves closing it to the Using block.
    ''' </summary>
    Public Sub getValidYears()
        Using Conn As SqlClient.SqlConnection = MakeNewConnection()
            Conn.Open()
            intFirstYear = GetSingleIntFromSQL("Select Top 1 Year from tblYear Order by Year Asc", Conn, 0)
        End Using

    End Sub

    ''' <summary>
    ''' Jumps from a request entry to its person and month; in diff mode nothing happens.
    ''' lblDate.Tag is read as "year-month…" and lblName.Tag as the personnel number. An unknown
    ''' number focuses intFirstRowINdex, which is GetPersonRow's fallback.
    ''' </summary>
    Public Sub Click_Antrag(ByVal sender As Object, ByVal e As EventArgs)
        Dim info As CustomListEntry2 = sender.parent.parent
        Dim strDate As String = info.lblDate.Tag
        If boolDiffModus Then
            Return
        End If
        Dim dateToSet As New Date(strDate.Split("-")(0), strDate.Split("-")(1), 1)
        Dim rowToFocus As Short = GetPersonRow(info.lblName.Tag)
        intLastSelected = rowToFocus

        ' A Tag holding "year-month" is cut down to its month part.
        If info.Tag.ToString.Contains("-") Then
            info.Tag = info.Tag.ToString.Split("-")(1)
        End If

        Dim strDateToGo As String

        ' Builds the month key "shown year-MM-01". A single-digit month is padded unless its text
        ' already contains "0": Tag 3 gives "-03-", Tag "03" stays "-03-" and Tag 11 gives "-11-".
        If info.Tag < 10 Then
            If info.Tag.ToString.Contains("0") Then
                strDateToGo = intShownYear & "-" & info.Tag & "-" & "01"
            Else
                strDateToGo = intShownYear & "-" & "0" & info.Tag & "-" & "01"
            End If

        Else
            strDateToGo = intShownYear & "-" & info.Tag & "-" & "01"
        End If
        ' If that month isn't loaded, the view switches to month mode starting at dateToSet and
        ' reloads, so the column exists for the search.
        If grid.Columns.Contains(strDateToGo) Then

        Else
            dateStart = dateToSet
            boolMonthChosen = True
            SetDates()
            boolDontHide = True
            Personalplaner.ReloadAndResize()
        End If
        Dim intlngDay As Short
        Try
            Dim intFoundDate As Integer = -1
            ' Scans 32 columns from the month's first day in the person's row for a cell whose
            ' text equals an entry of ListAntragShort, and the first hit ends both loops. Any
            ' exception, such as running past the last column, skips the rest of the block.
            Dim intColStart As Integer = grid.Columns.Item(strDateToGo).Index
            Dim intColLast As Integer = intColStart + 31
            For intColSearch As Short = intColStart To intColLast
                For Each vacationDay As String In ListAntragShort
                    If Not (grid.Item(intColSearch, rowToFocus).Value Is Nothing) Then
                        If grid.Item(intColSearch, rowToFocus).Value.ToString = vacationDay Then
                            intFoundDate = intColSearch
                            Exit For
                        End If
                    End If
                Next
                If Not intFoundDate = -1 Then
                    Exit For
                End If
            Next
            ' Scrolls to leave 10 columns of lead, else 5, else none, never left of the first date
            ' column. No hit leaves the scroll position unchanged.
            If intFoundDate = -1 Then
            ElseIf intFoundDate - 10 >= intFirstColumnIndex Then
                grid.FirstDisplayedScrollingColumnIndex = intFoundDate - 10
            Else
                If intFoundDate - 5 >= intFirstColumnIndex Then
                    grid.FirstDisplayedScrollingColumnIndex = intFoundDate - 5
                Else
                    grid.FirstDisplayedScrollingColumnIndex = intFoundDate
                End If
            End If
            intlngDay = intFoundDate

            ' Column 1 of every row is reset to colorDefault. Only the person's row gets
            ' colorMarkSelect and is scrolled into view and highlighted.
            For Each anyRow As DataGridViewRow In grid.Rows

                grid.Item(1, anyRow.Index).Style.BackColor = colorDefault
                If anyRow.Cells(0).Value = info.lblName.Tag Then

                    grid.Item(1, anyRow.Index).Style.BackColor = colorMarkSelect
                    intLastSelected = anyRow.Index
                    rowToFocus = anyRow.Index
                    FocusOnRow(rowToFocus, grid)
                    SetRowHighlight(rowToFocus, grid)
                End If
            Next

        Catch ex As Exception

        End Try


        ' -1 means nothing was found, so no cell is marked.
        If intlngDay = -1 Then
            Return
        End If
        ' The found cell is turned orange and recorded in arrayMarkedList, and
        ' Timer_RemoveHighlight is started.
        Dim struct As New Marked
        struct.intStart = intlngDay
        struct.intEnd = intlngDay
        struct.intRow = rowToFocus
        struct.intCounter = 0


        For intDayIndex As Short = struct.intStart To struct.intEnd
            ' colorOld is only taken when the cell isn't already orange, so orange is never
            ' recorded as the old colour.
            If Not grid.Item(intDayIndex, rowToFocus).Style.BackColor = colorCynerenOrange Then
                struct.colorOld = grid.Item(intDayIndex, rowToFocus).Style.BackColor
            End If

            grid.Item(intDayIndex, rowToFocus).Style.BackColor = colorCynerenOrange
        Next
        arrayMarkedList.Add(struct)
        Personalplaner.Timer_RemoveHighlight.Start()
    End Sub

    ''' <summary>
    ''' Enables the Fortschreiben button only for a selection of at least seven cells whose leftmost
    ''' column is a Monday and rightmost a Sunday. Otherwise the button is disabled and the hint
    ''' shown. Only the two end columns are checked, so Monday to the Sunday two weeks later passes
    ''' too.
    ''' </summary>
    Public Sub checkSelection()
        Dim monStart As Boolean
        Dim soEnd As Boolean
        Dim strHinweis As String = "Zum Fortschreiben muss wochenweise und immer Mo-So markiert werden."
        If grid.SelectedCells.Count < 7 Then
            Block_Fortschreiben()
            lblFortschreibenHinweis.Text = strHinweis
            Exit Sub
        End If
        ' Row 2 holds the weekday label; its first two characters are compared with "Mo"/"So".
        ' The rightmost selected cell must be a Sunday, the leftmost a Monday.
        Dim listSel As List(Of DataGridViewCell) = SelectedCellsRightToLeft()
        Dim anyDay As String = Trim(grid.Item(listSel(0).ColumnIndex, 2).Value).Substring(0, 2)
        ' The column comparison also requires the Sunday to lie right of the leftmost selected
        ' column.
        If anyDay = "So" And listSel(0).ColumnIndex > listSel(listSel.Count - 1).ColumnIndex Then
            soEnd = True
        End If

        anyDay = Trim(grid.Item(listSel(listSel.Count - 1).ColumnIndex, 2).Value).Substring(0, 2)
        If anyDay = "Mo" Then
            monStart = True
        End If
        If monStart And soEnd Then
            lblFortschreibenHinweis.Text = "Zeitraum angeben, in dem das Muster fortgeschrieben werden soll:"
            Enable_Fortschreiben()
        Else
            lblFortschreibenHinweis.Text = strHinweis
            Block_Fortschreiben()
        End If
    End Sub

    Public Sub Block_Fortschreiben()
        Personalplaner.btFortAccept.Enabled = False
    End Sub

    Public Sub Enable_Fortschreiben()
        Personalplaner.btFortAccept.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the "yyyy-MM-dd" key that names the date columns.
    ''' </summary>
    Public Function FormatDateToSearchString(ByVal dateD As Date) As String
        Return Format(dateD, "yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Compact "yyyyMMdd" form used in SQL literals, for example by ReloadTblOptionals.
    ''' </summary>
    Public Function FormatDateToSQLDate(ByVal dateD As Date) As String
        Return Format(dateD, "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Same compact date followed by a 24-hour time.
    ''' </summary>
    Public Function FormatDateToSQLDate2(ByVal dateD As Date) As String
        Return Format(dateD, "yyyyMMdd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Returns the column index for a "yyyy-MM-dd" key, or -1 when that day isn't loaded.
    ''' </summary>
    Public Function getColumnByDate(ByVal strDate As String, ByVal grid As DataGridView) As Integer
        If grid.Columns.Contains(strDate) Then
            Return grid.Columns.Item(strDate).Index
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Returns the first row of the shared grid whose cell in column intCol equals strValue, or -1.
    ''' Every row is scanned, header rows included.
    ''' </summary>
    Public Function SearchColumnsForValue(ByVal strValue As String, ByVal intCol As Integer) As Short
        Dim intRowIndex As Integer = -1
        For Each anyRow As DataGridViewRow In grid.Rows
            If anyRow.Cells(intCol).Value = strValue Then
                intRowIndex = anyRow.Index
                Exit For
            End If
        Next
        Return intRowIndex
    End Function

    ''' <summary>
    ''' Grants the permission when tblUserObjectAccess has any row for this user and object. UserID
    ''' -1 returns False without a query, any database error also gives False, and a null strPermID
    ''' is sent as "".
    ''' </summary>
    Public Function checkPermission(strPermID As String, intUserID As Integer) As Boolean
        Dim Conn As SqlClient.SqlConnection = MakeNewConnection()
        Dim strQuery As String
        Dim SQLCom As SqlClient.SqlCommand
        Dim SQLReader As SqlClient.SqlDataReader
        Dim boolHasPerm As Boolean = False
        If intUserID = -1 Then
            Conn.Dispose()
            Return boolHasPerm
        End If

        strQuery = "SELECT        ObjectID FROM            tblUserObjectAccess WHERE        (UserID = @UserID AND ObjectID = @ObjectID)"
        SQLCom = New SqlClient.SqlCommand(strQuery, Conn)
        SQLCom.Parameters.AddWithValue("@UserID", CStr(intUserID))
        SQLCom.Parameters.AddWithValue("@ObjectID", If(strPermID, ""))
        Try
            Conn.Open()
            SQLReader = SQLCom.ExecuteReader
            If SQLReader.HasRows Then
                boolHasPerm = True
            End If
        Catch ex As Exception
            boolHasPerm = False
        Finally
            Conn.Dispose()
        End Try
        Return boolHasPerm
    End Function

    ''' <summary>
    ''' Reads PersSpecialSchalter for intPARClient and strPARPersNr in the current calendar year,
    ''' not the shown year. It grants when the value's second character is "1"; no row, a shorter
    ''' value or any error gives False.
    ''' </summary>
    Public Function CheckAntragPermission() As Boolean
        Dim Conn As SqlClient.SqlConnection = MakeNewConnection()
        Dim strQuery As String
        Dim SQLCom As SqlClient.SqlCommand
        Dim SQLReader As SqlClient.SqlDataReader
        Dim boolHasPerm As Boolean = False
        strQuery = "select PersSpecialSchalter from tblPersonaldetails where Year = " & Date.Now.Year & " And ClientID = " & intPARClient & " And [Pers Nr] = @PersNr"
        SQLCom = New SqlClient.SqlCommand(strQuery, Conn)
        SQLCom.Parameters.AddWithValue("@PersNr", If(strPARPersNr, ""))
        Try
            Conn.Open()
            SQLReader = SQLCom.ExecuteReader
            If SQLReader.HasRows Then
                SQLReader.Read()
                If SQLReader.GetValue(0).ToString.ElementAt(1) = 1.ToString Then
                    boolHasPerm = True
                Else

                    boolHasPerm = False
                End If

            End If

        Catch ex As Exception
            boolHasPerm = False
        Finally
            Conn.Dispose()
        End Try
        Return boolHasPerm

    End Function

    ''' <summary>
    ''' Returns the first person row whose column 0 equals strPersNr, since "Not a &lt;&gt; b" is a
    ''' plain equality test. With no match it returns intFirstRowINdex, so a miss looks like a match
    ''' in the first row.
    ''' </summary>
    Public Function GetPersonRow(ByVal strPersNr As String) As Integer
        Dim intRow As Short
        For intRow = intFirstRowINdex To intLastRowINdex - 1
            If Not grid(0, intRow).Value <> strPersNr Then
                Return intRow

            End If
        Next
        Return intFirstRowINdex
    End Function

    ''' <summary>
    ''' Scans from row 0 and returns column 1 with every space replaced by ", ", so "A B" becomes
    ''' "A, B" and a name with two spaces gets two commas. No match gives "Not Found".
    ''' </summary>
    Public Function GetNameByPersNr(ByVal strPersNr As String) As String
        For index As Integer = 0 To intLastRowINdex - 1
            If Not grid(0, index).Value <> strPersNr Then
                Return Replace(grid(1, index).Value, " ", ", ")

            End If
        Next
        Return "Not Found"
    End Function

    ''' <summary>
    ''' strScreenSettings holds "state|x|y|width|height". State "1" maximises and any other number
    ''' is cast to FormWindowState, so minimised (enum value 1) is never restored. Negative X or Y
    ''' resets the location to (0, 0), and a missing or non-numeric field falls into the Catch,
    ''' which only maximises.
    ''' </summary>
    Public Sub RestoreForm()
        Try
            Dim strValues() As String = strScreenSettings.Split("|")
            With myForm
                If strValues(0) = 1 Then
                    .WindowState = FormWindowState.Maximized
                Else
                    .WindowState = CInt(strValues(0))
                End If

                .Size = New Size(CInt(strValues(3)), CInt(strValues(4)))
                If strValues(1) < 0 Or strValues(2) < 0 Then
                    .Location = New Point(0, 0)
                Else
                    .Location = New Point(CInt(strValues(1)), CInt(strValues(2)))
                End If
                globalWindowstate = .WindowState
            End With
        Catch ex As Exception
            With myForm
                .WindowState = FormWindowState.Maximized
                globalWindowstate = .WindowState
            End With

        End Try
    End Sub

    Public Sub CheckSQLPassword(strBackendpath As String)
        Dim strPW = Nothing
        ' strBackendpath must end in a separator (see AddBackslash). A missing file or one without
        ' lines leaves strSQLPassword unchanged.
        If Not System.IO.File.Exists(strBackendpath & "SQL.ini") Then
            Exit Sub
        End If
        ' Only the last line of the file is kept.
        For Each line As String In System.IO.File.ReadAllLines(strBackendpath & "SQL.ini")
            strPW = line.ToString
        Next
        If Not IsNothing(strPW) Then
            strSQLPassword = DecodeString(strPW, str3DesPW)
        End If
    End Sub

    ''' <summary>
    ''' Reverses a character shift. From character i of the input it subtracts the code of key
    ''' character ((i-1) mod key length)+1, wrapping below 0 through GetOfIndex, and appends the
    ''' result with Chr. Example: with key codes 97 and 98, input codes c1, c2, c3 become c1-97,
    ''' c2-98, c3-97.
    ''' </summary>
    Function DecodeString(ByVal strToDecode As String, ByVal strPassword As String) As String
        Dim i As Long
        Dim pass() As Integer
        Dim j As Integer
        Dim Pcode As String = Nothing

        ' pass has Len+1 slots and is used from index 1, matching VB's 1-based string positions;
        ' index 0 stays 0.
        ReDim pass(Len(strPassword))

        For i = 1 To UBound(pass)
            ' Right(s, Len - i + 1) starts at position i and Asc takes its first character, so
            ' pass(i) is the code of the i-th character.
            pass(i) = Asc(Right(strPassword, Len(strPassword) - i + 1))
        Next i

        For i = 1 To Len(strToDecode)
            j = GetOfIndex(Asc(Right(strToDecode, Len(strToDecode) - i + 1)), VirtPos(i, pass))
            Pcode = Pcode & Chr(j)
        Next i

        DecodeString = Pcode

    End Function
    ''' <summary>
    ''' Subtracts with wrap: a negative difference has 255 added, so 10 - 20 gives 245.
    ''' </summary>
    Private Function GetOfIndex(ByVal i As Integer, ByVal j As Integer) As Integer
        If i - j < 0 Then
            GetOfIndex = i - j + 255
        Else
            GetOfIndex = i - j
        End If
    End Function
    ''' <summary>
    ''' Maps position i onto 1 to UBound(a) cyclically by recursion. With three key codes, i = 7
    ''' goes to 4 and then 1, returning a(1).
    ''' </summary>
    Private Function VirtPos(ByVal i As Long, ByVal a() As Integer) As Integer
        If i > UBound(a) Then
            VirtPos = VirtPos(i - UBound(a), a)
        Else
            VirtPos = a(i)
        End If
    End Function

    ''' <summary>
    ''' Points strLogPath at "&lt;startup folder&gt;\Log\&lt;current year&gt;.txt" and creates the
    ''' folder, and the file with a first line, when missing. Errors are swallowed so logging never
    ''' stops the caller.
    ''' </summary>
    Public Sub CreateLog()
        Try
            strLogPath = Application.StartupPath & "\Log\"
            If Not IO.Directory.Exists(strLogPath) Then
                System.IO.Directory.CreateDirectory(strLogPath)
            End If
            ' One file per calendar year; WriteToLog relies on the year in this path to start a
            ' new file after a year change.
            strLogPath = strLogPath & Date.Now.Year & ".txt"
            If Not IO.File.Exists(strLogPath) Then
                Dim fs As IO.FileStream = System.IO.File.Create(strLogPath)
                fs.Close()
                System.IO.File.AppendAllText(strLogPath, Date.Now & " |  Logdatei erstellt.")
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Appends "timestamp | text" on a new line. If strLogPath lacks the current year, because it
    ''' isn't set yet or the year changed, CreateLog runs first; errors are ignored.
    ''' </summary>
    Public Sub WriteToLog(ByVal strText As String)
        Try
            If Not strLogPath.Contains(Date.Now.Year) Then
                Call CreateLog()
            End If
            IO.File.AppendAllText(strLogPath, Environment.NewLine & Date.Now() & " | " & strText)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs Planer_fillTblOptionals for the client and the shown year up to 31 December of that
    ''' year ('&lt;year&gt;1231'). A failing command is reported and logged in the inner Catch, and
    ''' a failing connection the same way in the outer one.
    ''' </summary>
    Public Sub FillWithYear()
        Dim SQL_Conn = New SqlClient.SqlConnection("Data Source= " & strSQLServer & _
                                ";Database=" & strSQLDatabase & _
                                ";User ID=" & strSQLUser & _
                                ";Password= " & strSQLPassword & _
                                ";Connect Timeout=7")
        Dim SQLcmd As New SqlClient.SqlCommand
        Try
            SQL_Conn.Open()
            SQLcmd.Connection = SQL_Conn
            Try
                SQLcmd.CommandText = "EXECUTE [dbo].[Planer_fillTblOptionals] " & intPARClient & ", " & intShownYear & ",'" & intShownYear & "1231" & "'"
                ' CommandTimeout is in seconds.
                SQLcmd.CommandTimeout = 999999
                SQLcmd.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("Fehler beim aktualisieren der Daten.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteToLog(ex.Message)
            End Try

            SQL_Conn.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler beim aktualisieren der Daten.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same procedure as FillWithYear, but for the current year it stops at today.
    ''' </summary>
    Public Sub ReloadTblOptionals()

        Dim SQL_Conn = New SqlClient.SqlConnection("Data Source= " & strSQLServer & _
                                                   ";Database=" & strSQLDatabase & _
                                                   ";User ID=" & strSQLUser & _
                                                   ";Password= " & strSQLPassword & _
                                                   ";Connect Timeout=7")

        Dim SQLcmd As New SqlClient.SqlCommand
        Try
            SQL_Conn.Open()
            SQLcmd.Connection = SQL_Conn

            Try
                Dim strDateto As String
                If intShownYear <> Date.Now.Year Then
                    strDateto = intShownYear & "1231"
                Else
                    ' Substring(4) of "yyyyMMdd" keeps "MMdd", so 5 March gives '<year>0305';
                    ' other years still end at 1231.
                    strDateto = intShownYear & FormatDateToSQLDate(Date.Now).Substring(4)
                End If
                SQLcmd.CommandText = "EXECUTE [dbo].[Planer_fillTblOptionals] " & intPARClient & ", " & intShownYear & ",'" & strDateto & "'"
                SQLcmd.CommandTimeout = 999999
                SQLcmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageBox.Show("Fehler beim aktualisieren der Daten.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteToLog(ex.Message)
            End Try
            SQL_Conn.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler beim aktualisieren der Daten.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Drops tblOptionals_&lt;client&gt; and recreates it with Planer_CreateTblOptionals. For a
    ''' year other than the current one it then refills the table via ReloadTblOptionals, which
    ''' opens its own connection. An error in any step, such as dropping a missing table, silently
    ''' skips the remaining steps.
    ''' </summary>
    Public Sub RefreshTblOptionals()
        Dim SQL_Conn = New SqlClient.SqlConnection("Data Source= " & strSQLServer & _
                                ";Database=" & strSQLDatabase & _
                                ";User ID=" & strSQLUser & _
                                ";Password= " & strSQLPassword & _
                                ";Connect Timeout=7")
        Dim SQLcmd As New SqlClient.SqlCommand
        Try
            SQL_Conn.Open()
            SQLcmd.Connection = SQL_Conn
            Try
                SQLcmd.CommandText = "DROP TABLE tblOptionals_" & intPARClient
                SQLcmd.ExecuteNonQuery()

                SQLcmd.CommandText = "EXECUTE dbo.Planer_CreateTblOptionals @lngClientID = " & intPARClient
                SQLcmd.CommandTimeout = 999999
                SQLcmd.ExecuteNonQuery()
                If intShownYear <> Year(Date.Now) Then
                    ReloadTblOptionals()
                End If
            Catch ex As Exception

            End Try
            SQL_Conn.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler beim aktualisieren der Daten.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Offers a full recalculation once per run. No leaves boolSaldenGerechnet False so the
    ''' question comes again; Yes sets it, and the prompt never shows again.
    ''' </summary>
    Public Sub HiddenHolidayClick()
        If boolSaldenGerechnet Then
            Exit Sub
        End If

        Dim dialogRes As DialogResult = MessageBox.Show("Sollen jetzt die Daten aller Mitarbeiter nachgerechnet werden?" & vbNewLine & "Der Vorgang kann ein paar Minuten dauern!", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Select Case dialogRes
            Case DialogResult.Yes
                boolSaldenGerechnet = True
            Case DialogResult.No
                Exit Sub
        End Select

        ' A wait message shows while the table is rebuilt and the form reloads, and it is hidden
        ' before the update thread starts.
        Personalplaner.ShowMessageNoTimer("Bitte warten. Daten werden aktualisiert.")
        RefreshTblOptionals()
        Personalplaner.PB_Logo.Focus()
        Personalplaner.ReloadAndResize()
        Personalplaner.Panel_Message.Visible = False
        ThreadSteuerung.StartThreadUpdateFehl()
    End Sub

    ''' <summary>
    ''' Redraws the requests, rebuilds the left-hand rows from getGrid_Left, refreshes that part of
    ''' the grid and clears boolUpdating.
    ''' </summary>
    Public Sub RefreshScreen()
        getAntrag.drawAntraege()
        arrayRows = getGridLeft.getGrid_Left(arrayFiller, intPARBusYear, intPARGridMode, intPARClient)
        changeGrid.UpdateLeft()
        boolUpdating = False
    End Sub

    ''' <summary>
    ''' Parses the first "|" field of a column header as a date and returns it as "yyyyMMdd". A
    ''' field that isn't a date throws to the caller.
    ''' </summary>
    Public Function ColumnHeader2SQLDateString(ByVal strColumnDateString) As String
        Dim tmpDate As Date = Split(strColumnDateString, "|")(0)
        Return Format(tmpDate, "yyyyMMdd")
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. No rows, a value that can't convert to
    ''' String such as DBNull, or any error give "". It opens and disposes its own connection.
    ''' </summary>
    Public Function GetSingleStringFromSQL(ByVal strSQL As String) As String
        Dim Conn As SqlClient.SqlConnection = MakeNewConnection()
        Dim SQLCom As SqlClient.SqlCommand
        Dim SQLReader As SqlClient.SqlDataReader
        Dim strReturn As String = ""
        SQLCom = New SqlClient.SqlCommand(strSQL, Conn)
        Try
            Conn.Open()
            SQLReader = SQLCom.ExecuteReader
            If SQLReader.HasRows Then
                SQLReader.Read()
                strReturn = SQLReader.Item(0)
            Else
                strReturn = ""
            End If
        Catch ex As Exception
            strReturn = ""
        Finally
            GetSingleStringFromSQL = strReturn
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Opens Conn_SQL only if it isn't open, and disposes it afterwards only in that case, so a
    ''' caller's open connection stays open. A failed open, no rows, a failing query or a value CInt
    ''' can't convert all return 0, the same as a stored 0. Timeout 0 keeps the command's default.
    ''' </summary>
    Function GetSingleIntFromSQL(ByVal strSQL As String, ByVal Conn_SQL As SqlClient.SqlConnection, Optional Timeout As Integer = 0) As Integer
        Dim f_OpenNew As Boolean
        Dim i_Int As Integer
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLrdr As SqlClient.SqlDataReader
        Dim i_Int2 As Integer = 0

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                f_OpenNew = True
            Catch ex As Exception
                Return 0
            End Try

        End If
        SQLcmd = New SqlClient.SqlCommand(strSQL, Conn_SQL)
        If Timeout > 0 Then
            SQLcmd.CommandTimeout = Timeout
        End If
        Try
            SQLrdr = SQLcmd.ExecuteReader()
            SQLcmd.Dispose()
            If SQLrdr.HasRows Then
                SQLrdr.Read()
                i_Int2 = CInt(SQLrdr.Item(0))
            Else
                i_Int2 = 0
            End If
            SQLrdr.Close()
        Catch ex As Exception
            i_Int2 = 0
        Finally
            i_Int = i_Int2
            If f_OpenNew Then Conn_SQL.Dispose()
        End Try

        Return i_Int
    End Function

    ''' <summary>
    ''' Adds a backslash if not existing
    ''' </summary>
    Public Function AddBackslash(ByVal strpath As String) As String
        ' Appending "" lets Len accept Nothing; empty or Nothing input is returned as it is.
        If Len(strpath & "") > 0 Then
            If strpath.Substring(strpath.Length() - 1, 1) = "\" Then
                Return strpath
            Else
                Return strpath & "\"
            End If
        Else
            Return strpath
        End If

    End Function

End Module
