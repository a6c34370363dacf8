' Switches the planner grid between its normal view and a difference view, and handles the grid's
' selection, right-click, resize, closing and timer events. SwitchDiffModus(True) fills every data
' cell with an "X", runs one query that returns a per-person, per-day hour difference, and writes
' each value into the cell found through the person key in column 0 and a date-named column.
' setDiffDesign then lays explanatory labels over the two side panels and disables
' btFortschreiben, which the off path restores. The selection handler keeps the selection on one
' row, colours the cell in row 2 of each selected column while remembering its old colours in
' arrayMarkDefaultColor, and mirrors up to 28 selected cells into gridPreview. The flags
' boolSelecting and boolFinishedLoading decide how much of that handler runs, and the right-click
' handler sets boolSelecting while it puts back a multi-cell range.
Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On the True path any exception switches the view back off, which also calls
    ''' LockAndLoad(False), and is then rethrown so the caller still sees it.
    ''' </summary>
    Public Sub SwitchDiffModus(boolSetTo As Boolean)

        ' The off path is also what the Catch below calls, so it must work even when the diff view
        ' was only partly built.
        If boolSetTo = False Then
            boolDiffModus = False
            lblBlendeLeft.Visible = False
            lblBlendeRight.Visible = False
            btFortschreiben.BackColor = colorCynerenBlue
            btFortschreiben.Enabled = True
            btFehlmodus.Font = btFortschreiben.Font
            btBackgroundHighlight.Visible = False
            ' The diff view overwrote cell values and colours in place, and nothing here undoes
            ' them one by one, so the return to the normal view relies on ReloadAndResize.
            ReloadAndResize()
            LockAndLoad(False)
            Exit Sub
        End If

        boolDiffModus = True
        Try
        ' Paired with LockAndLoad(False) at the end of the Try; on failure the pairing comes from
        ' the off path called by the Catch.
        LockAndLoad(True)
        ' Both bounds become eight-digit year-month-day text, which is quoted into the SQL when
        ' the placeholders are replaced further down.
        Dim datstart As String = Format(dateStart, "yyyyMMdd")
        Dim datend As String = Format(dateEnd, "yyyyMMdd")

        ' The last row and column indices are exclusive. Every data cell starts as a
        ' negative-coloured "X", so a day for which the query returns no row stays marked.
        For i = intFirstRowINdex To intLastRowINdex - 1

            For n = intFirstColumnIndex To intLastColumnIndex - 1
                grid(n, i).Style.BackColor = colorFehlmodusNegative
                grid(n, i).Style.ForeColor = darkSwap(colorFehlmodusNegative)
                grid(n, i).Value = "X"
            Next

        Next

        ' Runs after the "X" fill so the fill cannot overwrite what it marks; query results
        ' written below can still replace those cells.
        MarkFreeDaysDIFF(arrayMakeExtraFree, gridPlaner)
        stepProgressBar()
        ' Diff is actual hours plus the net hours on holidays minus the positive net planned
        ' hours, rounded to 2 places. Example: 6.5 actual and 8 planned on a normal day gives 6.5
        ' + 0 − 8 = −1.5; on a holiday with 8 planned and 2 actual it gives 2 + 8 − 8 = 2. The Ist
        ' sum skips Besonderheiten 7 and, on holidays, rows of type 'Fehlzeit'. Because the last
        ' condition needs a positive Ist sum, days without booked hours return no row.
        Dim strSQL As String = "SELECT [vw_Arbeitszeiten].[Date],
       [vw_Arbeitszeiten].[PersNr],
       ROUND(
                IIF([Ist].[SummevonStd] > 0, ROUND([Ist].[SummevonStd], 4), 0)
                + IIF([vw_Arbeitszeiten].[Feiertag] <> '', ROUND([vw_Arbeitszeiten].[NettoStd], 4), 0)
                - IIF([vw_Arbeitszeiten].[NettoStd] > 0, ROUND([vw_Arbeitszeiten].[NettoStd], 4), 0),
                2
            ) AS [Diff]
FROM(([vw_Arbeitszeiten]
    LEFT JOIN
    (
        SELECT [tbl Nachkalkulation].[Datum],
               [tbl Nachk Personal].[Name],
               SUM(IIF([Besonderheiten] = 7, [InklUmgZuschläge], 0)) AS [RB],
               SUM(IIF([Besonderheiten] <> 7 OR [Besonderheiten] = 0 OR [Besonderheiten] IS NULL, [InklUmgZuschläge], 0)) AS [Zuschl],
               [tbl Nachkalkulation].[ClientID]
        FROM([tbl Leistungsbereiche]
            INNER JOIN([tbl Nachk Personal]
            INNER JOIN [tbl Nachkalkulation]
                ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr])
                ON ([tbl Leistungsbereiche].[Year] = [tbl Nachkalkulation].[Year])
                   AND ([tbl Leistungsbereiche].[ClientID] = [tbl Nachkalkulation].[ClientID])
                   AND ([tbl Leistungsbereiche].[ProbNr] = [tbl Nachkalkulation].[ProbNr]))
            INNER JOIN [tblNachkLohnzuschläge]
                ON [tbl Nachk Personal].[ID] = [tblNachkLohnzuschläge].[ID]
        WHERE ((([tblNachkLohnzuschläge].[InklUmgZuschläge]) <> 0))
              AND [tbl Nachkalkulation].[Datum] >= @von
              AND [Datum] <= @bis
              AND [tbl Nachkalkulation].[ClientID] = @clientID
        GROUP BY [tbl Nachkalkulation].[Datum],
                 [tbl Nachk Personal].[Name],
                 [tbl Nachkalkulation].[ClientID]
    ) AS [Zuschl]
        ON ([vw_Arbeitszeiten].[Date] = [Zuschl].[Datum])
           AND ([vw_Arbeitszeiten].[PersNr] = [Zuschl].[Name])
           AND ([vw_Arbeitszeiten].[ClientID] = [Zuschl].[ClientID]))
    LEFT JOIN
    (
        SELECT [tbl Nachkalkulation].[Datum],
               [tbl Nachk Personal].[Name],
               ROUND(SUM(IIF([Feiertag] <> '', IIF([Typ] = 'Fehlzeit', 0, ([Std])), [Std])), 2) AS [SummevonStd],
               [tbl Nachkalkulation].[ClientID]
        FROM([tblKalenderdetails]
            INNER JOIN([tbl Leistungsbereiche]
            INNER JOIN([tbl Nachk Personal]
            INNER JOIN [tbl Nachkalkulation]
                ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr])
                ON ([tbl Leistungsbereiche].[Year] = [tbl Nachkalkulation].[Year])
                   AND ([tbl Leistungsbereiche].[ClientID] = [tbl Nachkalkulation].[ClientID])
                   AND ([tbl Leistungsbereiche].[ProbNr] = [tbl Nachkalkulation].[ProbNr]))
                ON [tblKalenderdetails].[Date] = [tbl Nachkalkulation].[Datum])
            LEFT JOIN [tblBesonderheiten]
                ON ([tbl Leistungsbereiche].[Besonderheiten] = [tblBesonderheiten].[BesonderheitenID])
                   AND ([tbl Leistungsbereiche].[ClientID] = [tblBesonderheiten].[ClientID])
        WHERE (
            (
                ([tbl Leistungsbereiche].[Besonderheiten]) NOT IN ( 7 )
                OR ([tbl Leistungsbereiche].[Besonderheiten]) IS NULL
            )
              )
              AND [tbl Nachkalkulation].[Datum] >= @von
              AND [Datum] <= @bis
              AND [tbl Nachkalkulation].[ClientID] = @clientID
        GROUP BY [tbl Nachkalkulation].[Datum],
                 [tbl Nachk Personal].[Name],
                 [tbl Nachkalkulation].[ClientID]
    ) AS [Ist]
        ON ([vw_Arbeitszeiten].[Date] = [Ist].[Datum])
           AND ([vw_Arbeitszeiten].[PersNr] = [Ist].[Name])
           AND ([vw_Arbeitszeiten].[ClientID] = [Ist].[ClientID]))
    LEFT JOIN
    (
        SELECT [tbl Nachkalkulation].[Datum],
               [tbl Nachk Personal].[Name],
               ROUND(SUM([tblNachkLohnzuschläge].[InklUmgZuschläge]), 2) AS [ÜStunden],
               [tbl Nachkalkulation].[ClientID]
        FROM(([tbl Nachkalkulation]
            INNER JOIN [tbl Nachk Personal]
                ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr])
            INNER JOIN [tblNachkLohnzuschläge]
                ON [tbl Nachk Personal].[ID] = [tblNachkLohnzuschläge].[ID])
            INNER JOIN [tblLohnzuschläge]
                ON ([tblNachkLohnzuschläge].[Lohnzuschlag] = [tblLohnzuschläge].[LohnzuschlagID])
                   AND ([tbl Nachkalkulation].[Year] = [tblLohnzuschläge].[Year])
                   AND ([tbl Nachkalkulation].[ClientID] = [tblLohnzuschläge].[ClientID])
        WHERE ((([tblLohnzuschläge].[ÜStdAbfeiern]) = 'Überstunden abfeiern'))
              AND [tbl Nachkalkulation].[Datum] >= @von
              AND [Datum] <= @bis
              AND [tbl Nachkalkulation].[ClientID] = @clientID
        GROUP BY [tbl Nachkalkulation].[Datum],
                 [tbl Nachk Personal].[Name],
                 [tbl Nachkalkulation].[ClientID]
    ) AS [ÜStd]
        ON ([vw_Arbeitszeiten].[Date] = [ÜStd].[Datum])
           AND ([vw_Arbeitszeiten].[PersNr] = [ÜStd].[Name])
           AND ([vw_Arbeitszeiten].[ClientID] = [ÜStd].[ClientID])
WHERE [vw_Arbeitszeiten].[Date] >= @von
      AND [vw_Arbeitszeiten].[Date] <= @bis
      AND [vw_Arbeitszeiten].[ClientID] = @clientID
      AND [Ist].[SummevonStd] > 0"

        ' In Personal mode the query is limited to one person and every other data row is hidden.
        If intPARGridMode = enumPlanerModi.Personal Then
            ' Single quotes in the person number are doubled so the value stays inside the SQL
            ' string literal.
            strSQL = strSQL & " AND [vw_Arbeitszeiten].[PersNr] ='" & Replace(strPARPersNr, "'", "''") & "'"
            For i = intFirstRowINdex To intLastRowINdex - 1
                If Not grid(0, i).Value = strPARPersNr Then
                    grid.Rows(i).Visible = False
                End If
            Next

            lbl_RowHighlight.Visible = False
        End If

        ' The terminator is added after the optional person filter and before the placeholders are
        ' replaced.
        strSQL = strSQL & ";"
        ' Each occurrence is replaced, including those inside the three subqueries. The dates are
        ' quoted, while the client ID is inserted without quotes.
        strSQL = Replace(strSQL, "@von", Chr(39) & datstart & Chr(39))
        strSQL = Replace(strSQL, "@bis", Chr(39) & datend & Chr(39))
        strSQL = Replace(strSQL, "@clientID", intPARClient)
        Dim strCurrentRow As String

        Dim newX As Integer
        Dim newY As Integer

        Dim listFirst2 As New List(Of String)
        Dim dictRows As New Dictionary(Of String, Integer)
        Dim datelookup As String
        Dim intCurrent As Integer

        Using conSQL = MakeNewConnection()
            conSQL.Open()

            Using dr = GetSQLDataReader(strSQL, conSQL, 9999)
                stepProgressBar()


                ' Each row is flattened into one string that starts with "|", such as
                ' "|date|persnr|diff", so after Split index 0 is empty, 1 is the date, 2 the
                ' person and 3 the Diff.
                While dr.Read

                    strCurrentRow = ""

                    For i = 0 To dr.FieldCount - 1

                        strCurrentRow = strCurrentRow & "|" & dr(i)

                    Next

                    listFirst2.Add(strCurrentRow)

                End While

            End Using

        End Using

        ' Removes identical flattened rows, so a row that the joins repeat is written only once.
        listFirst2 = listFirst2.Distinct.ToList


        ' Maps the column-0 value of each data row to its row index. A repeated value makes Add
        ' throw, which lands in the Catch and switches the view back off.
        For i = intFirstRowINdex To intLastRowINdex - 1
            dictRows.Add(grid(0, i).Value, i)
        Next

        For Each element In listFirst2


            Dim parts = element.Split("|").ToList
            ' For an unknown person TryGetValue sets newY to 0, so that row is written only if 0
            ' lies inside the data-row range checked below.
            dictRows.TryGetValue(parts(2), newY)
            ' The date is turned into the column-name form that grid uses; dates without a
            ' matching column are skipped.
            datelookup = FormatDateToSearchString(CDate(parts(1)))

            If Not grid.Columns.Contains(datelookup) Then Continue For
            intCurrent = grid.Columns(datelookup).Index

            newX = intCurrent
            ' Uses the same exclusive upper bounds as the "X" fill.
            If newX >= intFirstColumnIndex And newX <= (intLastColumnIndex - 1) And newY >= intFirstRowINdex And newY <= (intLastRowINdex - 1) Then


                ' parts(3) is text that is compared with 0 as a number. "-1.5" is shown in the
                ' negative colour, a positive value in the positive colour, and exactly 0 clears
                ' the "X" and takes colorWeek.
                If parts(3) < 0 Then
                    grid(newX, newY).Value = parts(3)
                    grid(newX, newY).Style.BackColor = colorFehlmodusNegative
                    grid(newX, newY).Style.ForeColor = darkSwap(colorFehlmodusNegative)
                ElseIf parts(3) > 0 Then
                    grid(newX, newY).Value = parts(3)
                    grid(newX, newY).Style.BackColor = colorFehlmodusPositive
                    grid(newX, newY).Style.ForeColor = darkSwap(colorFehlmodusPositive)
                ElseIf parts(3) = 0 Then
                    grid(newX, newY).Style.BackColor = colorWeek

                    grid(newX, newY).Value = ""

                End If

            End If
        Next
        stepProgressBar()
        setDiffDesign()
        LockAndLoad(False)
        Catch ex As Exception
            SwitchDiffModus(False)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each label copies the location and size of the panel it covers, and AnchorStyles.None keeps
    ''' it at that copied place instead of stretching it with the form. The left text depends on
    ''' boolDiffBuchen, i.e. whether negative days can be booked by right-click. The right text is
    ''' empty unless CheckMinusZeitkonto returns True.
    ''' </summary>
    Private Sub setDiffDesign()
        With lblBlendeLeft
            .Location = FlowLayoutPanel_Modes.Location
            .Size = FlowLayoutPanel_Modes.Size
            .Anchor = AnchorStyles.None
            .Font = fontUnscaledStandard
            If boolDiffBuchen = True Then
                .Text = "In diesem Modus werden Differenzen zwischen dem Arbeitszeitmodell und der tatsächlichen Arbeitszeit farblich dargestellt." & vbCrLf & vbCrLf & "An Negativen Tagen kann mit Rechtsklick gebucht werden."

            Else

                .Text = "In diesem Modus werden Differenzen zwischen dem Arbeitszeitmodell und der tatsächlichen Arbeitszeit farblich dargestellt." & vbCrLf & vbCrLf & "Es kann nicht gebucht werden."
            End If
            .TextAlign = ContentAlignment.MiddleCenter
            .Visible = True
            .BringToFront()
        End With
        With lblBlendeRight
            .Location = FlowLayoutPanel_Antrag.Location
            .Size = FlowLayoutPanel_Antrag.Size
            .Anchor = AnchorStyles.None
            If CheckMinusZeitkonto() = True Then
                .Text = "Negative Zahlen sind bei Ihnen automatisch durch das Zeitkonto ausgeglichen worden!" & vbCrLf & vbCrLf & "Der Wert entspricht dem Abzug vom Zeitkonto."
            Else
                .Text = ""
            End If

            .Visible = True
            .BringToFront()
        End With
        ' Grey and disabled only while the diff view is active; the off path puts back the blue
        ' colour and enables the button again.
        btFortschreiben.BackColor = Color.FromArgb(142, 142, 147)
        btFortschreiben.Enabled = False
        With btBackgroundHighlight
            .Visible = True
            ' Frames btFehlmodus by 2 pixels on every side: a 100×30 button gives a 104×34
            ' rectangle placed at X−2, Y−2.
            .Width = btFehlmodus.Width + 4
            .Height = btFehlmodus.Height + 4
            .Location = New Point(btFehlmodus.Location.X - 2, btFehlmodus.Location.Y - 2)
        End With
    End Sub
    ''' <summary>
    ''' The caption is changed only after the switch returns, so if switching on throws, the caption
    ''' keeps its old text.
    ''' </summary>
    Private Sub BtFehlmodus_Click(sender As Object, e As EventArgs) Handles btFehlmodus.Click
        If boolDiffModus = True Then
            SwitchDiffModus(False)
            btFehlmodus.Text = "Differenzübersicht"
        Else
            SwitchDiffModus(True)
            btFehlmodus.Text = "Zurück zum Planer"
        End If


    End Sub
    Private Sub gridPlaner_SelectionChanged() Handles gridPlaner.SelectionChanged
        Dim st As DataGridViewSelectedCellCollection
        Dim intPlacementRowSync As Integer
        Dim intCount As Integer = 0
        Try
            st = gridPlaner.SelectedCells
        Catch ex As Exception

        End Try
        ' Set while the right-click handler puts back a range, so that putting it back does not
        ' re-run the logic below.
        If boolSelecting Then
            Exit Sub
        End If
        grid.SuspendLayout()
        ' In Personal mode every selected data cell outside intRowIndexAntragsPerson is moved to
        ' the same column in that row. The row highlight is refreshed only if the cell in the last
        ' moved column is on screen.
        If intPARGridMode = enumPlanerModi.Personal Then
            For Each cell As DataGridViewCell In st
                If cell.RowIndex = intRowIndexAntragsPerson Then
                    Continue For
                End If

                If cell.RowIndex < intFirstRowINdex Then
                    Continue For
                End If
                cell.Selected = False
                grid(cell.ColumnIndex, intRowIndexAntragsPerson).Selected = True
                intPlacementRowSync = cell.ColumnIndex
            Next

            Try
                If grid(intPlacementRowSync, intRowIndexAntragsPerson).Displayed = True Then
                    SetRowHighlight(intRowIndexAntragsPerson, gridPlaner)
                End If
            Catch ex As Exception

            End Try

        End If

        For Each cell As DataGridViewCell In st
            intCount = intCount + 1
        Next
        ' With exactly one data cell selected, the column-1 marker on the previous row is cleared.
        ' Only when boolAllSelect is set does the new row become intLastSelected, and outside
        ' Personal mode it is then marked and highlighted.
        If intCount = 1 Then
            If Not gridPlaner.SelectedCells(0).RowIndex < intFirstRowINdex Then
                If Not intLastSelected = gridPlaner.SelectedCells(0).RowIndex Then
                    gridPlaner.Item(1, intLastSelected).Style.BackColor = colorDefault
                    gridPlaner.Item(1, intLastSelected).Style.ForeColor = Color.Black
                End If

                If boolAllSelect = True Then
                    intLastSelected = st(0).RowIndex
                    If Not intPARGridMode = enumPlanerModi.Personal Then
                        gridPlaner.Item(1, intLastSelected).Style.BackColor = colorMarkSelect

                        gridPlaner.Item(1, intLastSelected).Style.ForeColor = colorCynerenWhite
                        SetRowHighlight(intLastSelected, grid)
                    End If
                End If
            End If
        End If

        ' Keeps the selection on the intLastSelected row, dropping any selected cell on another
        ' row.
        For Each cell As DataGridViewCell In st
            If Not cell.RowIndex = intLastSelected Then
                cell.Selected = False
            End If
        Next
        ' Read again because the loop above changed the selection.
        st = gridPlaner.SelectedCells
        ' Puts back the row-2 colours saved on the previous call. Each entry holds a column index,
        ' a back colour and a fore colour, and the guard skips columns or a row 2 that no longer
        ' exist.
        For Each listAlt As ArrayList In arrayMarkDefaultColor
            If gridPlaner.Rows.Count - 1 >= 2 And gridPlaner.ColumnCount - 1 >= listAlt(0) Then

                gridPlaner.Item(listAlt(0), 2).style.backcolor = listAlt(1)
                gridPlaner.Item(listAlt(0), 2).style.forecolor = listAlt(2)
            End If

        Next

        arrayMarkDefaultColor.Clear()

        ' For each selected column at or beyond intFirstColumnIndex, its row-2 colours are saved
        ' for the next call before the cell is marked.
        For Each cell As DataGridViewCell In st
            Dim list As New ArrayList
            If cell.ColumnIndex < intFirstColumnIndex Then

            Else
                list.Add(cell.ColumnIndex)

                list.Add(gridPlaner.Item(cell.ColumnIndex, 2).Style.BackColor)
                list.Add(gridPlaner.Item(cell.ColumnIndex, 2).Style.ForeColor)
                arrayMarkDefaultColor.Add(list)
                gridPlaner.Item(cell.ColumnIndex, 2).Style.BackColor = colorMarkSelect
                gridPlaner.Item(cell.ColumnIndex, 2).Style.ForeColor = colorCynerenWhite
            End If

        Next


        If boolFinishedLoading = True Then
            Try
                gridPreview.Rows.Clear()
                gridPreview.Columns.Clear()

                ' Above 28 cells the preview stays empty, since it was cleared just before.
                If grid.SelectedCells.Count <= 28 Then
                    ' The first cell returned by SelectedCellsRightToLeft gets the highest
                    ' DisplayIndex set below and is shown rightmost; with three columns the
                    ' display indices are 2, 1 and 0.
                    For Each singlecell As DataGridViewCell In SelectedCellsRightToLeft()
                        gridPreview.Columns.Add(grid.Columns(singlecell.ColumnIndex).HeaderText, "")
                    Next
                    ' Row 0 must be a real row: a new-row placeholder keeps no values (Mono).
                    If gridPreview.Rows.Count = 0 OrElse gridPreview.Rows(0).IsNewRow Then gridPreview.Rows.Insert(0, 1)
                    Dim i As Int16 = 0
                    For Each singlecell As DataGridViewCell In SelectedCellsRightToLeft()
                        gridPreview.Item(i, 0).Value = singlecell.Value
                        gridPreview.Item(i, 0).Style.BackColor = singlecell.Style.BackColor
                        gridPreview.Item(i, 0).Style.ForeColor = singlecell.Style.ForeColor
                        gridPreview.Item(i, 0).Style.Font = fontSmall
                        i = i + 1
                    Next
                    Dim index As Int16 = gridPreview.Columns.Count - 1

                    ' Each column first gets intCalendarColWidth − 2. If their total is wider than
                    ' gridPreview, all columns share the width equally: 300 pixels over 4 columns
                    ' gives 74.5, which rounds to even as 74.
                    Dim intWidthNeeded As Double = 0
                    For Each column As DataGridViewColumn In gridPreview.Columns
                        column.Width = intCalendarColWidth - 2
                        column.DisplayIndex = index
                        intWidthNeeded = intWidthNeeded + column.Width
                        index = index - 1
                    Next
                    gridPreview.Rows(0).Height = gridPreview.Height
                    If gridPreview.Width < intWidthNeeded Then
                        For Each column As DataGridViewColumn In gridPreview.Columns
                            column.Width = (gridPreview.Width / gridPreview.Columns.Count) - 0.5
                        Next
                    End If
                End If

            Catch ex As Exception

            End Try
            ' Runs even when building the preview failed, because those errors are swallowed.
            checkSelection()
        End If
        grid.ResumeLayout()

    End Sub
    ''' <summary>
    ''' One-shot: stops itself and resets the colours of all six info blocks.
    ''' </summary>
    Private Sub Timer_ResetInfo_Tick(sender As Object, e As EventArgs) Handles Timer_ResetInfo.Tick
        Timer_ResetInfo.Stop()
        For Each item In {InfoBlock, InfoChange, InfoFlex1, InfoFlex2, InfoFlex3, InfoFlex4}
            item.Panel.BackColor = colorCynerenWhite
            item.lblText.ForeColor = colorCynerenBlack
        Next
    End Sub

    Private Sub gridPlaner_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles gridPlaner.CellMouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then

            ' With several cells selected a right-click keeps that selection (Mono selects the
            ' clicked cell after this event, so the range is put back once it has). Otherwise the
            ' clicked cell becomes the only selection so the menu acts on it.
            If grid.SelectedCells.Count > 1 Then
                ' The range is copied before the click changes the selection. BeginInvoke puts it
                ' back once the current event processing is done, and boolSelecting stops the
                ' SelectionChanged handler from reducing it to one row.
                Dim listRange As List(Of DataGridViewCell) = grid.SelectedCells.Cast(Of DataGridViewCell).ToList()
                BeginInvoke(New MethodInvoker(Sub()
                                                  boolSelecting = True
                                                  grid.ClearSelection()
                                                  listRange.ForEach(Sub(c) c.Selected = True)
                                                  boolSelecting = False
                                              End Sub))
            Else
                grid.ClearSelection()
                grid(e.ColumnIndex, e.RowIndex).Selected = True
            End If

            ' Columns left of the data area get the optional menu, but only on data rows; above
            ' them the grid's menu is removed. boolLeft records which menu was opened.
            If e.ColumnIndex < intFirstColumnIndex Then
                If Not e.RowIndex < intFirstRowINdex Then
                    boolLeft = True
                    ShowOptionalContext()
                Else
                    grid.ContextMenuStrip = Nothing
                End If
            Else
                boolLeft = False
                showModeContext()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Ignored until loading has finished, so building the columns does not trigger redraws.
    ''' </summary>
    Private Sub gridPlaner_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles gridPlaner.ColumnWidthChanged
        If boolFinishedLoading = True Then
            RedrawOptionals(True)
        End If
    End Sub

    Private Sub Personalplaner_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        UseSettings(True)
    End Sub

    ''' <summary>
    ''' One-shot: events are enabled again once this interval has passed.
    ''' </summary>
    Private Sub Timer_Events_Tick(sender As Object, e As EventArgs) Handles Timer_Events.Tick
        boolEnableEvents = True
        Timer_Events.Stop()
    End Sub

    ''' <summary>
    ''' While a write is running the check is skipped, and because the timer keeps running it is
    ''' tried again on the next tick.
    ''' </summary>
    Private Sub Timer_CheckForChange_Tick(sender As Object, e As EventArgs) Handles Timer_CheckForChange.Tick
        If Not boolCurrentlyWriting Then startThreadCheck()
    End Sub


End Class
