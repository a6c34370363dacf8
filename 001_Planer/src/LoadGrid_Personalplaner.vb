' Builds and styles the DataGridView that serves as a personnel calendar, with a few leading
' filler columns, one column per date, header rows at the top and one row per person. The first
' two routines must run first and in order, because the column routine sets the module-level
' bounds intFirstColumnIndex and intLastColumnIndex, and the row routine relies on them and then
' sets intFirstRowINdex and intLastRowINdex. Every later routine loops only inside those bounds.
' Absence types in arrayFehlzeiten feed the filter switches built in PanelModes, which LoadData
' reads back to skip entries. They also feed the per-day counts written into header row 5.
Imports System.Drawing.ColorTranslator
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window

Module LoadGrid_Personalplaner


    ''' <summary>
    ''' Filler columns come first, one per arrayFiller entry, and their header text carries the
    ''' layout that LoadRows reads. Then comes one column per entry of arrayDate(0), named and
    ''' titled with that string. With 4 fillers and 30 dates, intFirstColumnIndex becomes 4 and
    ''' intLastColumnIndex becomes 34, an exclusive end.
    ''' </summary>
    Public Sub LoadColumns(arrayDate As ArrayList, grid As DataGridView)
        grid.RowTemplate.Height = intCalendarRowHeight
        intFillerCoutn = arrayFiller.Count
        intFirstColumnIndex = intFillerCoutn

        For Each col As String In arrayFiller
            grid.Columns.Add(col, col)
        Next

        Dim _locArray As New ArrayList
        _locArray = arrayDate(0)
        For Each item As String In _locArray
            grid.Columns.Add(item, item)
            ' A fill weight only takes effect when the grid sizes columns in Fill mode, and here
            ' every date column gets the same small share.
            grid.Columns(item).FillWeight = 1

        Next
        intLastColumnIndex = grid.ColumnCount
    End Sub

    ''' <summary>
    ''' Header rows come from module-level arrayDateINfo, not from a parameter. Its first list is
    ''' skipped, and each remaining list becomes one row, padded in front with one empty string per
    ''' filler column so the values sit under the date columns. The inserts modify those lists
    ''' themselves. arrayRowsTMP is column-major: it holds one list per grid column, and each list
    ''' has one value per person row.
    ''' </summary>
    Public Sub LoadRows(arrayRowsTMP As ArrayList, grid As DataGridView)
        Dim intRowsFiller As Integer = 0
        Dim boolFirst As Boolean = False

        ' These four lists are refilled below from the "O" filler columns and stay parallel, so
        ' index i in each refers to the same column.
        arrayOptVisible.Clear()
        arrayOptSavedState.Clear()
        arrayOptList.Clear()
        arrayOptColIndex.Clear()


        For Each objRows As ArrayList In arrayDateINfo
            If boolFirst = False Then
                boolFirst = True
            Else
                For intFillCount As Integer = 0 To arrayFiller.Count - 1
                    objRows.Insert(0, "")
                Next
                grid.Rows.Add(objRows.ToArray)
                intRowsFiller += 1
            End If
        Next
        ' Number of header rows added, which is also the index of the first person row.
        intFirstRowINdex = intRowsFiller

        Dim intMaxRows As Integer
        ' The row count is taken from the first column list, so every other list needs at least as
        ' many entries or the indexer below throws. Lists of 12 entries give 12 person rows
        ' appended after the header rows.
        intMaxRows = arrayRowsTMP(0).count - 1

        For intRowCount As Integer = 0 To intMaxRows
            Dim arrayRowItems As ArrayList
            arrayRowItems = New ArrayList

            For Each objRows As ArrayList In arrayRowsTMP
                arrayRowItems.Add(objRows(intRowCount))
            Next
            ' Picks entry intRowCount from every column list, turning the column-major data into
            ' one grid row.
            grid.Rows.Add(arrayRowItems.ToArray)
        Next

        ' Exclusive end of the person rows, used as the upper bound by every later routine.
        intLastRowINdex = grid.Rows.Count

        grid.DefaultCellStyle.BackColor = colorWeek
        ' Outside dev mode, headers and column 0 are hidden. Column 0 holds the person number that
        ' LoadData and MarkFreeDays match against. The header rows are frozen so they stay in view
        ' while scrolling.
        If Not boolDevmode Then
            grid.RowHeadersVisible = False
            grid.ColumnHeadersVisible = False
            grid.Columns(0).Visible = False
            For intRowCount As Integer = 0 To intFirstRowINdex - 1
                grid.Rows(intRowCount).Frozen = True
            Next
        End If

        For intColCount As Integer = 0 To intFirstColumnIndex - 1
            grid.Columns(intColCount).DefaultCellStyle.BackColor = colorDefault
            If Not boolDevmode Then
                ' Filler header text is split on "|". Field 0 is the kind: O columns go into the
                ' option lists and are hidden and frozen, V columns are frozen, and D columns are
                ' hidden. Field 1 is the width, converted implicitly from text. Field 2 is the
                ' alignment, and for O, field 3 is the option name. Fields 1 and 2 must exist or
                ' indexing throws, and any other kind only gets width and alignment.
                Dim _loc$ = grid.Columns(intColCount).HeaderText
                Dim _locArray() As String = Split(_loc, "|")

                Select Case _locArray(0)
                    Case "O"
                        Dim _locArrayso() As String
                        _locArrayso = Split(grid.Columns(intColCount).HeaderText, "|")
                        arrayOptList.Add(_locArrayso(3))
                        arrayOptVisible.Add(0)
                        arrayOptSavedState.Add(0)
                        arrayOptColIndex.Add(intColCount)

                        grid.Columns(intColCount).Visible = False
                        grid.Columns(intColCount).Frozen = True

                    Case "V"
                        grid.Columns(intColCount).Frozen = True
                    Case "D"
                        grid.Columns(intColCount).Visible = False

                End Select

                grid.Columns(intColCount).Width = _locArray(1)
                With grid.Columns(intColCount).DefaultCellStyle
                    Select Case _locArray(2)
                        Case "Center"
                            .Alignment = DataGridViewContentAlignment.MiddleCenter
                        Case "Right"
                            .Alignment = DataGridViewContentAlignment.MiddleRight
                        Case "Left"
                            .Alignment = DataGridViewContentAlignment.MiddleLeft
                    End Select
                End With
            End If
        Next

        For intColCount As Integer = intFirstColumnIndex To grid.ColumnCount - 1
            Dim _locDateString As String
            Dim _locDate As Date

            ' The part of each date column name before any "|" must convert to a Date under the
            ' current culture, or the implicit conversion on the next line throws.
            _locDateString = Split((grid.Columns(intColCount).Name), "|")(0)

            _locDate = _locDateString
            Dim Weekday As String = _locDate.DayOfWeek.ToString
            grid.Columns(intColCount).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Next

        ' The column is looked up by its full name, so today is highlighted only when a column is
        ' named exactly by today's yyyy-MM-dd string.
        Dim yyyymmddToday = Format(Date.Today, "yyyy-MM-dd")
        If grid.Columns.Contains(yyyymmddToday) Then
            grid.Columns(yyyymmddToday).DefaultCellStyle.BackColor = colorToday
        End If

        ' Cells of row 0 are colored by the month of their column, which gives month bands across
        ' the top. A column dated in March gets colorMae.
        Dim colFirstRow = grid.Rows(0).Cells()

        For intColCount As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            Dim datColDate As Date
            Dim strColDate As String = grid.Columns(intColCount).HeaderText
            strColDate = Split(strColDate, "|")(0)
            datColDate = strColDate
            Dim strMonth As String = datColDate.Month.ToString

            Select Case strMonth
                Case "1"
                    colFirstRow(intColCount).Style.BackColor = colorJan
                Case "2"
                    colFirstRow(intColCount).Style.BackColor = colorFeb
                Case "3"
                    colFirstRow(intColCount).Style.BackColor = colorMae
                Case "4"
                    colFirstRow(intColCount).Style.BackColor = colorApr
                Case "5"
                    colFirstRow(intColCount).Style.BackColor = colorMai
                Case "6"
                    colFirstRow(intColCount).Style.BackColor = colorJun
                Case "7"
                    colFirstRow(intColCount).Style.BackColor = colorJul
                Case "8"
                    colFirstRow(intColCount).Style.BackColor = colorAug
                Case "9"
                    colFirstRow(intColCount).Style.BackColor = colorSep
                Case "10"
                    colFirstRow(intColCount).Style.BackColor = colorokt
                Case "11"
                    colFirstRow(intColCount).Style.BackColor = colorNov
                Case "12"
                    colFirstRow(intColCount).Style.BackColor = colorDez
            End Select
            If Not boolDevmode Then
                grid.Columns(intColCount).Width = intCalendarColWidth
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies only when boolShowPersonCount is set. For each date column, it counts the visible
    ''' person rows whose cell either has a back color whose Win32 value is in arrayFehlzeiten(2) or
    ''' holds a code from arrayFehlzeiten(3). The inherited style is used, so colors coming from row
    ''' or column defaults count as well. It works on the module-level grid rather than a passed
    ''' one.
    ''' </summary>
    Public Sub showMissingPersonCount()
        If boolShowPersonCount = True Then

            Dim shortLocCount As Short

            For intCount As Integer = intFirstColumnIndex To intLastColumnIndex - 1
                For shortCount As Short = intFirstRowINdex To intLastRowINdex - 1
                    If arrayFehlzeiten(2).contains(ColorTranslator.ToWin32(grid(intCount, shortCount).InheritedStyle.BackColor)) Or arrayFehlzeiten(3).contains(grid(intCount, shortCount).Value) Then
                        If grid.Rows(shortCount).Visible Then
                            shortLocCount = shortLocCount + 1
                        End If
                    End If
                Next
                ' Row 5 receives the column total. The counter is then reset so the next column
                ' starts at zero.
                grid(intCount, 5).Value = shortLocCount
                shortLocCount = 0
            Next

        End If
    End Sub

    ''' <summary>
    ''' Reworks the header rows of each date column. A non-null value in row 5 becomes the cell
    ''' tooltip and gets colorHoliday, row 1 is hidden, and row 4's text is put in front of row 2's
    ''' in a taller, wrapped cell, after which row 4 is emptied. The tooltip is read before
    ''' showMissingPersonCount at the end overwrites row 5 with counts.
    ''' </summary>
    Public Sub setNewTopDesign()
        For intColCount As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            If Not IsDBNull(grid(intColCount, 5).Value) Then
                grid(intColCount, 5).ToolTipText = grid(intColCount, 5).Value
                grid(intColCount, 5).Style.BackColor = colorHoliday
            End If

            grid.Rows(1).Visible = False

            ' With row 4 holding "A" and row 2 holding "B", row 2 becomes " A  B". A dot placed in
            ' row 4 by MarkHolidays before this runs therefore ends up in row 2.
            grid(intColCount, 2).Value = " " & grid(intColCount, 4).Value & "  " & grid(intColCount, 2).Value
            grid.Rows(2).Height = 45
            grid.Rows(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            grid.Rows(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            grid(intColCount, 4).Value = ""
        Next
        showMissingPersonCount()
    End Sub

    ''' <summary>
    ''' arrayCollection holds parallel lists indexed by record: 0 is the person number, 1 the date,
    ''' 2 a Win32 color and 3 the content. Only when intPARGridMode is 0 are 4 (deviation) and 6
    ''' (PAR mode) read. Each record goes to the cell whose row has that person number in column 0
    ''' and whose column header equals the record's date formatted as yyyy-MM-dd.
    ''' </summary>
    Public Sub LoadData(arrayCollection As ArrayList, grid As DataGridView)
        Dim intColFiller As Integer = 0

        Dim arrayPersNr As ArrayList
        arrayPersNr = New ArrayList
        arrayPersNr = arrayCollection.Item(0)

        Dim arrayDates As ArrayList
        arrayDates = New ArrayList
        arrayDates = arrayCollection.Item(1)

        Dim arrayColor As ArrayList
        arrayColor = New ArrayList
        arrayColor = arrayCollection.Item(2)

        Dim arrayContent As ArrayList
        arrayContent = New ArrayList
        arrayContent = arrayCollection.Item(3)

        Dim arrayPARMode As ArrayList
        arrayPARMode = New ArrayList

        Dim arrayDeviation As ArrayList

        If intPARGridMode = 0 Then
            arrayPARMode = arrayCollection.Item(6)
            arrayDeviation = arrayCollection.Item(4)

        End If


        Dim intRowLoc As Integer
        Dim intColLoc As Integer
        Dim intCount As Integer = 0

        Dim strPersLoc$
        Dim arrayFilterChecked As New ArrayList

        ' Every control in PanelModes is cast to CustomListEntry. Each unchecked switch
        ' contributes its Button.Tag, which LoadGridModes set to the absence code, and records
        ' with that content are then not written.
        For Each Rwitem In PanelModes.Controls
            Dim switch As CustomListEntry
            switch = Rwitem
            If switch.Switch.Checked = False Then
                arrayFilterChecked.Add(switch.Button.Tag)
            End If


        Next


        For intPersCount As Long = 0 To arrayPersNr.Count - 1
            ' A DBNull person number becomes "xx", so it matches only a row whose column 0 holds
            ' that text.
            If Not IsDBNull(arrayPersNr(intPersCount)) Then
                strPersLoc = arrayPersNr(intPersCount)
            Else : strPersLoc = "xx"
            End If
            For intRowCount As Integer = intFirstRowINdex To intLastRowINdex - 1
                intRowLoc = intRowCount
                ' String.Equals(Object) is true only for a String with the same characters, so
                ' column 0 must hold strings to match.
                If strPersLoc.Equals(grid.Item(0, intRowLoc).Value) Then
                    For intColCount As Integer = intFirstColumnIndex To intLastColumnIndex - 1
                        intColLoc = intColCount

                        If grid.Columns(intColCount).HeaderText.Equals(Format(arrayDates(intCount), "yyyy-MM-dd")) Then

                            If arrayFilterChecked.Contains(arrayContent(intCount)) = False Then

                                If intPARGridMode = 0 Then
                                    ' In PAR mode 0, a negative PAR value shows the deviation
                                    ' rounded to two places instead of the content, so 1.256 shows
                                    ' as 1.26. If the deviation is DBNull, the content is shown.
                                    If arrayPARMode(intCount) < 0 Then
                                        If Not IsDBNull(arrayDeviation(intCount)) Then
                                            grid.Item(intColLoc, intRowLoc).Value = Math.Round(arrayDeviation(intCount), 2)
                                        Else : grid.Item(intColLoc, intRowLoc).Value = arrayContent(intCount)
                                        End If
                                    Else : grid.Item(intColLoc, intRowLoc).Value = arrayContent(intCount)
                                    End If
                                Else : grid.Item(intColLoc, intRowLoc).Value = arrayContent(intCount)
                                End If

                                ' Both colors come from the stored Win32 value, and the text color
                                ' is derived from it by darkSwap.
                                grid.Item(intColLoc, intRowLoc).Style.BackColor = FromWin32(arrayColor(intCount))
                                grid.Item(intColLoc, intRowLoc).Style.ForeColor = darkSwap((FromWin32(arrayColor(intCount))))
                            End If
                            ' Exit For leaves only the column loop, so the row search goes on and
                            ' a person number found in several rows is written into each of them.
                            Exit For
                        End If
                    Next
                End If

            Next
            ' The index advances once per record, which keeps all the parallel lists aligned.
            intCount = intCount + 1
        Next
    End Sub

    ''' <summary>
    ''' arrayFree(0) holds person numbers and arrayFree(1) holds day column names, in parallel. For
    ''' each person row, every entry from the first to the last occurrence of that number is
    ''' applied, so one person's entries must be adjacent. Any entries lying between them would also
    ''' land on this row. If a person sits at indices 3 to 5, three days are checked, and only empty
    ''' cells in existing columns turn colorSASO.
    ''' </summary>
    Public Sub MarkFreeDays(arrayFree As ArrayList, grid As DataGridView)

        Dim _locArraySelectedPerson As ArrayList = arrayFree(0)
        Dim _locArraySelectedDays As ArrayList = arrayFree(1)
        Dim _locIntFirstIndex As Integer
        Dim _locIntLastIndex As Integer
        Dim intOffset As Integer = 0

        For intRowCount As Integer = intFirstRowINdex To intLastRowINdex - 1
            ' Calling ToString on a Nothing value throws, so every person row needs a value in
            ' column 0.
            _locIntFirstIndex = _locArraySelectedPerson.IndexOf(grid.Item(0, intRowCount).Value.ToString)

            _locIntLastIndex = _locArraySelectedPerson.LastIndexOf(grid.Item(0, intRowCount).Value.ToString)
            If Not (_locIntLastIndex = -1) And Not (_locIntFirstIndex = -1) Then
                For intColCount As Integer = _locIntFirstIndex To _locIntLastIndex
                    If grid.Columns.Contains(_locArraySelectedDays(intColCount)) Then
                        Dim intIndex As Integer = grid.Columns().Item(_locArraySelectedDays(intColCount)).index
                        If grid.Item(intIndex, intRowCount).Value = "" Then

                            grid.Item(intIndex, intRowCount).Style.BackColor = colorSASO
                        End If
                    End If

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses the same lookup as MarkFreeDays, but every matched day is colored colorSASO and its
    ''' value cleared, even where LoadData had written content.
    ''' </summary>
    Public Sub MarkFreeDaysDIFF(arrayFree As ArrayList, grid As DataGridView)

        Dim _locArraySelectedPerson As ArrayList = arrayFree(0)
        Dim _locArraySelectedDays As ArrayList = arrayFree(1)
        Dim _locIntFirstIndex As Integer
        Dim _locIntLastIndex As Integer
        Dim intOffset As Integer = 0

        For intRowCount As Integer = intFirstRowINdex To intLastRowINdex - 1
            _locIntFirstIndex = _locArraySelectedPerson.IndexOf(grid.Item(0, intRowCount).Value.ToString)
            _locIntLastIndex = _locArraySelectedPerson.LastIndexOf(grid.Item(0, intRowCount).Value.ToString)
            If Not (_locIntLastIndex = -1) And Not (_locIntFirstIndex = -1) Then
                For intColCount As Integer = _locIntFirstIndex To _locIntLastIndex
                    If grid.Columns.Contains(_locArraySelectedDays(intColCount)) Then
                        Dim intIndex As Integer = grid.Columns().Item(_locArraySelectedDays(intColCount)).index
                        grid.Item(intIndex, intRowCount).Style.BackColor = colorSASO
                        grid.Item(intIndex, intRowCount).Value = ""


                    End If

                Next
            End If
        Next

    End Sub


    ''' <summary>
    ''' Refreshes one person's free days from module-level arrayMakeExtraFree, which holds persons
    ''' at 0 and dates at 1. First, every colorSASO cell in the row is reset to colorDefault. Then
    ''' each date listed for this person is marked colorSASO again, but only where the cell is at
    ''' colorDefault, so absence colors survive. Days removed from the list therefore lose their
    ''' mark.
    ''' </summary>
    Public Sub MarkFreeDaysByPerson(strPersNr As String, grid As DataGridView)
        Dim _locArrayPersons As ArrayList = arrayMakeExtraFree(0)
        Dim _locArrayDates As ArrayList = arrayMakeExtraFree(1)
        Dim intRow As Integer = GetPersonRow(strPersNr)
        Dim intI As Integer = -1

        For intColCount As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            If grid(intColCount, intRow).Style.BackColor = colorDefault Or grid(intColCount, intRow).Style.BackColor = colorSASO Then
                grid(intColCount, intRow).Style.BackColor = colorDefault
            End If

        Next

        For intList As Long = 0 To _locArrayPersons.Count - 1
            If _locArrayPersons(intList) = strPersNr Then

                ' The index returned by getColumnByDate is used as is, so each listed date must
                ' map to an existing column.
                intI = getColumnByDate(_locArrayDates(intList), grid)

                If grid(intI, intRow).Style.BackColor = colorDefault Then
                    grid(intI, intRow).Style.BackColor = colorSASO
                End If

            End If
        Next

    End Sub
    ''' <summary>
    ''' Each entry of arrayHolidays is a column name. Every such column that exists, other than
    ''' column 0, gets a blue dot in header row 4.
    ''' </summary>
    Public Sub MarkHolidays()
        Dim intLoC As Integer

        For intI As Integer = 0 To arrayHolidays.Count - 1
            If grid.Columns().Contains(arrayHolidays(intI)) Then
                intLoC = grid.Columns().Item(arrayHolidays(intI)).Index
                If Not intLoC = 0 Then

                    grid(intLoC, 4).Style.ForeColor = colorCynerenBlue
                    grid(intLoC, 4).Value = "●"
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Returns at once when there are no absence tables or when boolKeepFehlzeitState is set, which
    ''' keeps the current switch states. Otherwise it empties PanelModes and adds an "Alle" entry
    ''' plus one entry per absence type to panel. LoadData reads the switches only from PanelModes,
    ''' so they are found there only when panel is that same panel.
    ''' </summary>
    Public Sub LoadGridModes(panel As FlowLayoutPanel)

        Dim arrayNames As New ArrayList
        Dim arrayColors As New ArrayList
        Dim arrayNumbers As New ArrayList
        Dim arrayIndex As New ArrayList

        If arrayFehlzeiten.Count = 0 Or boolKeepFehlzeitState Then
            Exit Sub
        End If

        ' Disposing a control removes it from its parent's Controls collection, so the count
        ' shrinks on each pass and the loop ends.
        Do While PanelModes.Controls.Count > 0
            PanelModes.Controls(0).Dispose()
        Loop
        PanelModes.Controls.Clear()

        ' Parallel tables, one entry per absence type: 0 is the index, 1 the name, 2 a Win32 color
        ' and 3 the code.
        arrayIndex = arrayFehlzeiten(0)
        arrayNames = arrayFehlzeiten(1)
        arrayColors = arrayFehlzeiten(2)
        arrayNumbers = arrayFehlzeiten(3)

        Dim LoadModes As CustomListEntry
        LoadModes = New CustomListEntry

        ' The master entry has its button hidden and disabled and uses its own SwitchEventALL and
        ' LabelSwitchEventALL handlers.
        LoadModes.Label_Text = "Alle"

        LoadModes.Button.Visible = False
        LoadModes.Button.Text = ""
        LoadModes.Button.Enabled = False

        LoadModes.Label_font = fontUnscaledStandard
        LoadModes.Margin = New Padding(0, 3, 0, 3)
        LoadModes.Height = 36

        Dim renderer As New JCS.ToggleSwitchMetroRenderer
        renderer.LeftSideColor = colorCynerenBlue
        renderer.LeftSideColorHovered = Color.FromArgb(10, 173, 255)
        renderer.LeftSideColorPressed = Color.FromArgb(41, 184, 255)

        renderer.RightSideColor = colorCynerenGreyL

        renderer.RightSideColorHovered = Color.FromArgb(159, 159, 163)
        renderer.RightSideColorPressed = Color.FromArgb(172, 172, 175)
        LoadModes.Switch.SetRenderer(renderer)
        LoadModes.Switch.UseAnimation = False

        LoadModes.Switch.Checked = True
        AddHandler LoadModes.Switch.CheckedChanged, AddressOf SwitchEventALL
        AddHandler LoadModes.Label.Click, AddressOf LabelSwitchEventALL

        panel.Controls.Add(LoadModes)


        renderer = New JCS.ToggleSwitchMetroRenderer
        renderer.LeftSideColor = colorCynerenBlue
        renderer.LeftSideColorHovered = Color.FromArgb(10, 173, 255)
        renderer.LeftSideColorPressed = Color.FromArgb(41, 184, 255)

        renderer.RightSideColor = colorCynerenGreyL

        renderer.RightSideColorHovered = Color.FromArgb(159, 159, 163)
        renderer.RightSideColorPressed = Color.FromArgb(172, 172, 175)
        Switch_Period.SetRenderer(renderer)
        Switch_Period.UseAnimation = False

        ' The period switch is unchecked in year mode and checked otherwise.
        If boolTimeframeYear Then
            Switch_Period.Checked = False
        Else
            Switch_Period.Checked = True
        End If

        For intLOC As Integer = 0 To arrayNames.Count - 1
            LoadModes = New CustomListEntry
            LoadModes.Label_Text = arrayNames(intLOC)
            ' A DBNull code gives an empty button caption.
            If IsDBNull(arrayNumbers(intLOC)) Then LoadModes.Button_Text = "" Else LoadModes.Button_Text = arrayNumbers(intLOC)
            LoadModes.Button_BackColor = FromWin32(arrayColors(intLOC))
            LoadModes.Button.ForeColor = darkSwap(LoadModes.Button.BackColor)
            LoadModes.Button.Font = fontUnscaledStandard
            LoadModes.Label_font = fontUnscaledStandard
            LoadModes.Margin = New Padding(0, 3, 0, 3)
            LoadModes.Height = 36
            ' The entry Tag holds the absence index. Label.Tag holds the position minus one, so
            ' the first type gets -1. Button.Tag holds the code that the LoadData filter compares
            ' with cell content.
            LoadModes.Tag = arrayIndex(intLOC)
            LoadModes.Label.Tag = intLOC - 1
            LoadModes.Button.Tag = arrayNumbers(intLOC)
            renderer = New JCS.ToggleSwitchMetroRenderer
            renderer.LeftSideColor = colorCynerenBlue
            renderer.LeftSideColorHovered = Color.FromArgb(10, 173, 255)
            renderer.LeftSideColorPressed = Color.FromArgb(41, 184, 255)

            renderer.RightSideColor = colorCynerenGreyL
            renderer.RightSideColorHovered = Color.FromArgb(159, 159, 163)
            renderer.RightSideColorPressed = Color.FromArgb(172, 172, 175)
            LoadModes.Switch.SetRenderer(renderer)
            LoadModes.Switch.UseAnimation = False

            ' Every type starts checked, so nothing is filtered until a switch is turned off.
            LoadModes.Switch.Checked = True
            AddHandler LoadModes.Switch.CheckedChanged, AddressOf SwitchEvent
            AddHandler LoadModes.Label.Click, AddressOf LabelSwitchEvent
            AddHandler LoadModes.Button.Click, AddressOf ButtonModeEvent
            panel.Controls.Add(LoadModes)
        Next
    End Sub

    ''' <summary>
    ''' Copies the column-major arrayFehlzeiten tables into gridLocal. There is one column per
    ''' table, named by its index, and one row per entry of table 0, so cell (t, r) holds entry r of
    ''' table t. Every table needs at least as many entries as table 0; 7 tables for 10 types give 7
    ''' columns by 10 rows.
    ''' </summary>
    Public Sub LoadGridFehlzeiten(gridLocal As DataGridView)
        Dim intCount As Integer = 0
        Dim intI As Integer
        Dim arrayIndex As New ArrayList

        gridLocal.Columns.Clear()
        gridLocal.Rows.Clear()

        arrayIndex = arrayFehlzeiten(0)

        For intI = 0 To arrayFehlzeiten.Count - 1
            gridLocal.Columns.Add(intI, intI)
        Next

        For intCount = 0 To arrayIndex.Count - 1
            gridLocal.Rows.Add("")
        Next

        Dim arrayNames As New ArrayList
        arrayNames = arrayFehlzeiten(2)

        For intLoop = 0 To arrayIndex.Count - 1
            Dim arrayFzMT As New ArrayList
            For intTable As Integer = 0 To arrayFehlzeiten.Count - 1
                arrayFzMT = arrayFehlzeiten(intTable)
                gridLocal.Item(intTable, intLoop).Value = arrayFzMT(intLoop)
            Next
        Next

        ' "Changed" is appended after the data columns. Columns 0 and 2 to 6 are then hidden,
        ' which leaves the name column 1 visible. Columns(6) must exist, so at least six tables
        ' are required; with exactly six, index 6 is "Changed" itself.
        gridLocal.Columns.Add("Changed", "Changed")
        gridLocal.Columns(0).Visible = False
        gridLocal.Columns(2).Visible = False
        gridLocal.Columns(3).Visible = False
        gridLocal.Columns(4).Visible = False
        gridLocal.Columns(5).Visible = False
        gridLocal.Columns(6).Visible = False
        gridLocal.RowHeadersVisible = False
        gridLocal.ColumnHeadersVisible = False
    End Sub

End Module
