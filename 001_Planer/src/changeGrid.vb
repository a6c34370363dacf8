''' <summary>
''' Books and deletes absence entries in the planner grid, writes them to SQL Server through stored
''' procedures, then reloads and redraws the grid. FillSelected checks the selection, paints the
''' cells and builds one record per cell as [PersNr, column header, absence ID], which it hands to
''' ToSQL. ToSQL writes a one-person range itself and routes a selection covering several people
''' through HandleColumnToSql to ColumnToSQL, which writes day by day. Fortschreiben2 repeats a
''' preview pattern across a date range and flushes runs of equal IDs through ArrayToSQL into ToSQL.
''' While boolFortschreiben is set, ToSQL uses the shared sqlCon, which Fortschreiben2 opens and
''' closes. After writing, each path adds UpdateQueue items to bcUpdateQueue and calls MakeUpdate.
''' </summary>
Module changeGrid

#Region "Globals"

    ''' <summary>
    ''' Built once when the module loads, from the global server settings, with a two-second connect
    ''' timeout. ToSQL uses it only while boolFortschreiben is True; Fortschreiben2 opens it before
    ''' its day loop and closes it afterwards.
    ''' </summary>
    Dim sqlCon As New SqlClient.SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connection Timeout=2")
    ''' <summary>
    ''' True when a selection spans more than one person, judged by comparing column 0 of the first
    ''' two selected cells' rows. FillSelected resets it at the start of each call, and ToSQL also
    ''' sets it when it reroutes a selection to the column path.
    ''' </summary>
    Dim boolIsColumn As Boolean = False
    ''' <summary>
    ''' Absence IDs that were already on the cells FillSelected is about to overwrite. ToSQL queues
    ''' an update for each of them after a single-person booking and then clears the list.
    ''' </summary>
    Dim listOverwrittenIDs As List(Of Integer)

#End Region

    ''' <summary>
    ''' intINdex is a position in the parallel lists of Steuerung.arrayFehlzeiten, and intMOde is 0
    ''' to book or 1 to delete. The checks run in order: read-only mode, difference view,
    ''' visibility, year, request mode, deputy panel and shift-plan conflict. Any one of them can
    ''' end the call before anything is written.
    ''' </summary>
    Public Sub FillSelected(intINdex As Integer, intMOde As Integer)

        Dim arraytmpFehlzeitID As New ArrayList
        Dim strFehlzeiten As String
        Dim arrayFehlzeiten As New ArrayList
        Dim arrayFarben As New ArrayList
        Dim arraytmpFarben As New ArrayList
        Dim selCellCol As DataGridViewSelectedCellCollection = grid.SelectedCells
        Dim arraySelCells As New ArrayList

        boolIsColumn = False

        Dim boolisKrankheit As Boolean = False

        ' In read-only mode nothing is booked, so the call stops before any state is touched.
        If boolReadOnly = True Then
            MsgBox("Der Planer befindet sich im Modus 'lesend', Sie können keine Fehlzeiten buchen.", 0 + 0, Nothing)
            Exit Sub
        End If

        ' Remembers the person of the first selected cell's row. The exception raised when nothing
        ' is selected is swallowed, so strSavedPersNr keeps its previous value.
        Try
            strSavedPersNr = grid(0, grid.SelectedCells(0).RowIndex).Value()
        Catch ex As Exception

        End Try

        ' In the difference view only "X" cells and cells with negative numbers may be booked. A
        ' value of "-2" passes, while "" or "3" cancels the whole booking. DBNull cells are
        ' skipped.
        If boolDiffModus = True Then
            For Each item As DataGridViewCell In grid.SelectedCells
                If IsDBNull(item.Value) = False Then
                    If item.Value = "X" Then
                        Continue For
                    Else
                        If IsDBNull(item.Value) OrElse item.Value = "" OrElse Not (CDbl(item.Value) < 0) Then
                            Personalplaner.ShowMessage("In der Differenzübersicht kann nur an Negativen Tagen gebucht werden." & vbCrLf & "Buchung wird abgebrochen.")
                            Exit Sub
                        End If
                    End If
                End If
            Next
        End If

        ' When not every entry is visible, an info box is shown instead of booking, and
        ' Timer_ResetInfo is started so the box goes away again.
        If boolAllVisible = False Then

            InfoBlocked.Tag = 1
            Handle_Infobox()
            InfoBlocked.Panel.BackColor = colorCynerenOrange
            InfoBlocked.lblText.ForeColor = colorCynerenWhite
            Personalplaner.Timer_ResetInfo.Start()
            Exit Sub
        Else

            Try
                ' The first four characters of a column header are read as a year. The first and
                ' the last selected cell must both lie in intShownYear. A header that cannot be
                ' parsed raises an exception, and the catch ends the call without a message.
                If CDbl(grid.Columns(grid.SelectedCells(0).ColumnIndex).HeaderText.Substring(0, 4)) = intShownYear And CDbl(grid.Columns(grid.SelectedCells(grid.SelectedCells.Count - 1).ColumnIndex).HeaderText.Substring(0, 4)) = intShownYear Then
                    'darf gebucht werden
                Else
                    MsgBox("Buchung abgebrochen. " & vbCrLf & "Es darf nur im angezeigten Jahr gebucht werden!", 0 + 0)
                    Exit Sub
                End If
            Catch ex As Exception
                Exit Sub
            End Try

            ' In grid mode 8 a booking is allowed only on the row whose column 0 equals
            ' strPARPersNr, and an empty selection also passes. Any other row shows the InfoFlex4
            ' message and stops.
            If intPARGridMode = 8 Then
                If grid.SelectedCells.Count > 0 Then
                    Dim item As DataGridViewCell = grid.SelectedCells(0)
                    If Not grid(0, item.RowIndex).Value = strPARPersNr Then
                    Else
                        GoTo pass
                    End If
                Else
                    GoTo pass
                End If
                InfoFlex4.Tag = 1
                InfoFlex4.btAction.Visible = False
                Handle_Infobox()
                InfoFlex4.Panel.BackColor = colorCynerenOrange
                InfoFlex4.lblText.ForeColor = colorCynerenWhite
                InfoFlex4.lblText.Text = "Anträge können nur für die eigene Person gestellt werden!"
                Personalplaner.Timer_ResetInfo.Start()
                Exit Sub

            End If
pass:

            ' Two selected cells whose rows have different persons make this a multi-person
            ' booking. That decision controls painting, the shift-plan check and the route taken
            ' in ToSQL.
            If selCellCol.Count >= 2 Then
                If grid(0, selCellCol(0).RowIndex).Value <> grid(0, selCellCol(1).RowIndex).Value Then
                    boolIsColumn = True
                End If
            End If
            ' The lists of Steuerung.arrayFehlzeiten share indices: list 0 holds IDs, list 2 holds
            ' Win32 colour values, list 3 holds display texts, and list 4 holds a second colour
            ' list.
            arraytmpFehlzeitID = Steuerung.arrayFehlzeiten(0)
            arrayFehlzeiten = Steuerung.arrayFehlzeiten(3)
            arrayFarben = Steuerung.arrayFehlzeiten(2)
            arraytmpFarben = Steuerung.arrayFehlzeiten(4)


            ' A chosen ID listed in ListAntragIDs needs a deputy first. When none is set and the
            ' call is a booking, the index and mode are saved and the deputy panel opens instead.
            ' ToSQL clears these values again after a booking.
            If intINdex < arraytmpFehlzeitID.Count Then
                If Steuerung.ListAntragIDs.Contains(arraytmpFehlzeitID(intINdex)) And strStellvertreter = "" And intMOde = 0 Then
                    intStellvIndex = intINdex
                    intStellvMode = intMOde
                    Personalplaner.OpenPanelStellv()
                    Exit Sub
                End If
            End If

            ' The shift-plan conflict check runs only for single-person bookings while
            ' boolSchichtplanerChecked is off. The range is taken from the first and last selected
            ' cells.
            If Not boolSchichtplanerChecked And intMOde = 0 And Not boolIsColumn = True Then
                If grid.SelectedCells.Count > 0 Then
                    intSavedIndex = intINdex
                    intSavedMode = intMOde
                    ' The converted header strings are compared with CInt, so they must be
                    ' numeric. When the selection was made right to left they are swapped; for
                    ' example, 20240310 and 20240305 become 20240305 to 20240310.
                    Dim strFirstDate As String = ColumnHeader2SQLDateString(grid.Columns(grid.SelectedCells(0).ColumnIndex).HeaderText)
                    Dim strLastDate As String
                    If grid.SelectedCells.Count > 1 Then

                        strLastDate = ColumnHeader2SQLDateString(grid.Columns(grid.SelectedCells(grid.SelectedCells.Count - 1).ColumnIndex).HeaderText)

                    Else

                        strLastDate = strFirstDate
                    End If

                    If CInt(strFirstDate) > CInt(strLastDate) Then
                        Dim tmp As Integer = strLastDate
                        strLastDate = strFirstDate
                        strFirstDate = tmp
                    End If

                    ' A True result from CheckSchichtplanConflict stops the booking. Nothing has
                    ' been painted or written at this point.
                    If Personalplaner.CheckSchichtplanConflict(strFirstDate, strLastDate, grid(0, grid.SelectedCells(0).RowIndex).Value) = True Then
                        Exit Sub
                    End If
                End If
            End If

            ' A fresh list is made on every call, so IDs left over from an earlier booking are not
            ' queued again.
            listOverwrittenIDs = New List(Of Integer)

            For Each item As DataGridViewCell In selCellCol
                ' A cell whose background is not default, weekend, birthday or work-year colour
                ' counts as already booked. Its Win32 colour is looked up in the colour list to
                ' find the ID that will be overwritten.
                If item.Style.BackColor <> colorDefault And item.Style.BackColor <> colorSASO And item.Style.BackColor <> colorBirth And item.Style.BackColor <> colorWorkYear Then

                    Dim i As Short = arrayFarben.IndexOf(ColorTranslator.ToWin32(item.Style.BackColor))

                    If i >= 0 And i < arraytmpFehlzeitID.Count() Then

                        listOverwrittenIDs.Add(arraytmpFehlzeitID(i))

                    End If

                End If

            Next

            ' Distinct removes repeats, so a week of the same existing absence produces one ID
            ' instead of seven.
            listOverwrittenIDs = listOverwrittenIDs.Distinct().ToList()

            For Each item As DataGridViewCell In selCellCol

                ' Cells left of intFirstColumnIndex or above intFirstRowINdex are header or person
                ' columns and rows, and are never booked.
                If item.ColumnIndex >= intFirstColumnIndex And item.RowIndex >= intFirstRowINdex Then

                    Dim arraytmpData As New ArrayList

                    ' In request mode, a cell that already holds text not found in the absence
                    ' texts is left untouched and gets no record.
                    If intPARGridMode = 8 Then

                        strFehlzeiten = grid(item.ColumnIndex, item.RowIndex).Value
                        If Not arrayFehlzeiten.Contains(strFehlzeiten) And Not String.IsNullOrEmpty(strFehlzeiten) Then

                            Continue For

                        End If


                    End If

                    ' In a multi-person selection, a non-empty non-numeric value sets
                    ' boolisKrankheit. Such a cell is then sent only when deleting, and the flag
                    ' is reset after every cell.
                    If boolIsColumn = True Then

                        If item.Value IsNot Nothing Then


                            If item.Value.ToString <> "" Then

                                If Not IsNumeric(item.Value) Then

                                    boolisKrankheit = True

                                End If

                            End If

                        End If

                    End If

                    ' The record layout is [PersNr from column 0, column header, absence ID].
                    ' ToSQL and ColumnToSQL read fields 0, 1 and 2 by position.
                    arraytmpData.Add(grid(0, item.RowIndex).Value)
                    arraytmpData.Add(grid.Columns(item.ColumnIndex).HeaderText)

                    ' A valid intINdex supplies the chosen ID directly. Otherwise the ID is found
                    ' from the cell text, then from the cell's inherited background colour, and a
                    ' cell that matches neither is skipped.
                    If intINdex < arrayFehlzeiten.Count Then
                        arraytmpData.Add(arraytmpFehlzeitID(intINdex))
                    Else
                        Dim intIDcount As Integer = arrayFehlzeiten.IndexOf(item.Value)
                        If intIDcount = -1 Then
                            intIDcount = arrayFarben.IndexOf(ColorTranslator.ToWin32(item.InheritedStyle.BackColor))
                            If intIDcount = -1 Then
                                Continue For
                            End If
                        End If
                        arraytmpData.Add(arraytmpFehlzeitID(intIDcount))
                    End If


                    ' Cells are painted here only for single-person selections; multi-person
                    ' selections are redrawn when the grid reloads. Deleting restores the weekday
                    ' or weekend background.
                    If Not boolIsColumn Then
                        If intMOde = 0 Then
                            If boolisKrankheit = False Then
                                ' A weekend cell is painted only when the ID books every day or
                                ' passes CheckOhneLohnUndFeiertag. Other cells always take the
                                ' list colour, the list text and the foreground colour from
                                ' darkSwap.
                                If item.Style.BackColor = colorSASO Then
                                    If CheckBookEveryDay(arraytmpFehlzeitID(intINdex)) Or CheckOhneLohnUndFeiertag(arraytmpFehlzeitID(intINdex)) Then

                                        item.Style.BackColor = ColorTranslator.FromWin32(arrayFarben(intINdex))
                                        item.Value = arrayFehlzeiten(intINdex)
                                        item.Style.ForeColor = darkSwap(item.Style.BackColor)
                                    End If
                                Else
                                    item.Style.BackColor = ColorTranslator.FromWin32(arrayFarben(intINdex))
                                    item.Value = arrayFehlzeiten(intINdex)
                                    item.Style.ForeColor = darkSwap(item.Style.BackColor)
                                End If
                            End If
                        ElseIf intMOde = 1 Then
                            ' Grid row 2 starts with the weekday abbreviation (setNewTopDesign). Deleting
                            ' restores the weekend colour on "Sa"/"So".
                            If {"Sa", "So"}.Contains(Left(Trim(grid(item.ColumnIndex, 2).Value), 2)) Then
                                item.Style.BackColor = colorSASO
                                item.Value = ""
                            Else
                                item.Style.BackColor = colorDefault
                                item.Value = ""
                            End If
                        End If
                    End If

                    ' Cells flagged by boolisKrankheit are dropped from bookings but kept for
                    ' deletes.
                    If boolisKrankheit = False Then
                        arraySelCells.Add(arraytmpData)
                    Else
                        If intMOde = 1 Then
                            arraySelCells.Add(arraytmpData)
                        End If
                    End If

                End If
                boolisKrankheit = False
            Next

            ' Mode 0 writes a booking and mode 1 a delete, both with illness flag 0. An empty
            ' arraySelCells makes ToSQL return at once.
            If intMOde = 0 Then
                ToSQL(arraySelCells, False, 0)
            ElseIf intMOde = 1 Then
                ToSQL(arraySelCells, True, 0)
            End If
            ' Stopping and then starting Timer_DelayedRefresh restarts its interval, so the
            ' delayed refresh counts from the end of this booking.
            Personalplaner.startThreadReloadEntireSQL()

            Personalplaner.Timer_DelayedRefresh.Stop()
            Personalplaner.Timer_DelayedRefresh.Start()

            grid.ClearSelection()


            ' Free days are marked again only for the single person booked, taken from the first
            ' record's PersNr.
            If boolIsColumn = False Then
                If arraySelCells.Count > 0 Then
                    MarkFreeDaysByPerson(arraySelCells(0)(0), grid)
                End If
            End If

            ' The per-person year totals are recomputed except in the difference view.
            If Not boolDiffModus = True Then
                MakePersonYear(grid)
            End If
            showMissingPersonCount()
        End If

    End Sub

    ''' <summary>
    ''' Blanks every data cell back to its column's default colours, fetches the grid data again for
    ''' dateStart to dateEnd, marks free days and loads the bookings. Free days are marked before
    ''' LoadData, so LoadData paints last. Layout is suspended during the reload.
    ''' </summary>
    Sub DeleteandReload()

        Cursor.Current = Cursors.WaitCursor

        ' The upper bounds are exclusive here (intLastColumnIndex - 1 and intLastRowINdex - 1),
        ' the same as in the redraw loops.
        For i As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            For j As Integer = intFirstRowINdex To intLastRowINdex - 1
                grid.Item(i, j).Value = ""
                grid.Item(i, j).Style.BackColor = grid.Columns(i).DefaultCellStyle.BackColor
                grid.Item(i, j).Style.ForeColor = grid.Columns(i).DefaultCellStyle.ForeColor
            Next
        Next

        grid.ClearSelection()
        Personalplaner.SuspendLayout()
        arrayFillDATA = getGridData.getGrid_Data(dateStart, dateEnd, intPARGridMode, intPARClient)

        MarkFreeDays(getGridFreeDays.getGrid_FreeDays(0, dateStart, dateEnd, intPARClient, intPARBusYear), grid)

        LoadData(arrayFillDATA, grid)
        MakePersonYear(grid)
        grid.Refresh()
        Personalplaner.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Schreibt Buchungen mehrerer Personen (Spaltenauswahl) in die Datenbank
    ''' </summary>
    ''' <param name="arraySelectedCells">Datenarray der ausgewählten Zellen</param>
    ''' <param name="boolDelete">true bei löschen</param>
    Public Sub ColumnToSQL(arraySelectedCells As ArrayList, boolDelete As Boolean)
        Dim MeinUser As String
        Dim MeinServer As String
        Dim MeineDatenbank As String
        Dim MeinBenutzername As String
        Dim MeinPasswort As String
        Dim strDatumVon As String
        Dim strDatumBis As String
        Dim strPersNr As String
        Dim strFehlId As String
        Dim UpdateQueueItem As UpdateQueue


        ' Each call opens its own connection, read from the same global settings as sqlCon.
        MeinUser = Environment.UserName
        MeinServer = strSQLServer
        MeineDatenbank = strSQLDatabase
        MeinBenutzername = strSQLUser
        MeinPasswort = strSQLPassword
        Dim tmpConnection As New SqlClient.SqlConnection("Data Source= " & MeinServer & ";Database=" & MeineDatenbank & ";User ID=" & MeinBenutzername & ";Password= " & MeinPasswort & ";Connection Timeout=2")
        Dim cmdSQL As New SqlClient.SqlCommand

        ' When the server cannot be reached the call ends at once with a message. Nothing is
        ' written or queued.
        Cursor.Current = Cursors.WaitCursor
        Try
            tmpConnection.Open()
            cmdSQL.Connection = tmpConnection

        Catch EX As Exception
            MsgBox("SQL Server nicht erreichbar! Änderungen wurden nicht gespeichert und sollten erneut gebucht werden.")
            Exit Sub
        End Try

        ' A record whose PersNr is "0" is skipped and gets no write and no queue entry.
        For Each data As Object In arraySelectedCells
            If Not (data(0).ToString Like CStr(0)) Then
                strPersNr = data(0)
                strFehlId = data(2)

                ' The date is the header part before "|", formatted as yyyyMMdd. The start and end
                ' are the same day, so each record is written as a one-day entry.
                strDatumBis = Format(CDate(Split(data(1), "|")(0)), "yyyyMMdd")
                strDatumVon = Format(CDate(Split(data(1), "|")(0)), "yyyyMMdd")

                ' boolCurrentlyWriting stays True for the whole loop and is cleared only after the
                ' connection closes.
                boolCurrentlyWriting = True

                If boolDelete = False Then
                    Try
                        ' Only grid mode 0 sets a command here. An exception from the execute is
                        ' caught and ignored, so one failing row does not stop the rest.
                        If intPARGridMode = 0 Then
                            ' Sent as command text with named parameters, because CommandType is
                            ' left at Text.
                            cmdSQL.CommandText = "EXEC Planer_PP_Buchen @PersNr, @ClientID, @FehlId, @User, @DatumVon, @DatumBis"
                            cmdSQL.Parameters.Clear()
                            cmdSQL.Parameters.AddWithValue("@PersNr", strPersNr)
                            cmdSQL.Parameters.AddWithValue("@ClientID", CStr(intPARClient))
                            cmdSQL.Parameters.AddWithValue("@FehlId", strFehlId)
                            cmdSQL.Parameters.AddWithValue("@User", MeinUser)
                            cmdSQL.Parameters.AddWithValue("@DatumVon", strDatumVon)
                            cmdSQL.Parameters.AddWithValue("@DatumBis", strDatumBis)
                        ElseIf intPARGridMode = 1 Then

                        ElseIf intPARGridMode = 8 Then

                        End If
                        cmdSQL.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try
                Else
                    ' A delete needs only the date, the person and the client, so the absence ID
                    ' is not sent.
                    Dim aktdate As Date = CDate(Split(data(1), "|")(0))
                    Dim personnr As String = data(0)
                    Dim strDatumBis2 As String = Format(CDate(aktdate), "yyyyMMdd")

                    Try
                        If intPARGridMode = 0 Then
                            cmdSQL.CommandText = "EXEC Planer_deleteEntry @Datum, @PersNr, @ClientID"
                            cmdSQL.Parameters.Clear()
                            cmdSQL.Parameters.AddWithValue("@Datum", strDatumBis2)
                            cmdSQL.Parameters.AddWithValue("@PersNr", personnr)
                            cmdSQL.Parameters.AddWithValue("@ClientID", CStr(intPARClient))
                        ElseIf intPARGridMode = 1 Then

                        ElseIf intPARGridMode = 8 Then

                        End If
                        cmdSQL.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                End If
                ' One update item is queued per record, for deletes too, using that record's ID
                ' and the year taken from the yyyyMMdd date.
                UpdateQueueItem = New UpdateQueue
                UpdateQueueItem.strPersNr = strPersNr
                UpdateQueueItem.intFehlId = strFehlId
                UpdateQueueItem.intYear = Left(strDatumBis, 4)
                UpdateQueueItem.intClientID = intPARClient
                bcUpdateQueue.Add(UpdateQueueItem)

            End If


        Next

        ' Order after the loop: close the connection, clear the write flag, start the thread,
        ' reload the grid, set boolIgnoreChange, start the check thread, then apply the queued
        ' updates.
        tmpConnection.Close()
        boolCurrentlyWriting = False

        Personalplaner.startThread()
        DeleteandReload()

        boolIgnoreChange = True

        Personalplaner.startThreadCheck()

        ' MakeUpdate takes no argument; it is called once for each item that is in bcUpdateQueue
        ' when the loop starts.
        For Each UpdateQueueItem In bcUpdateQueue

            MakeUpdate()

        Next

    End Sub

    ''' <summary>
    ''' Sub zur Weiterleitung von spaltenweisen Buchungsbefehlen (beim Löschen über das Löschpanel)
    ''' </summary>
    ''' <param name="arraySelectedCells"></param>
    ''' <param name="boolDelete">true bei löschen</param>
    Public Sub HandleColumnToSql(arraySelectedCells As ArrayList, boolDelete As Boolean)

        ' A delete does not write at once. A centred panel lists the rows of gridFarbwahl, with
        ' the ID in a hidden column 0 and the text in column 1. For example, a 1000-wide container
        ' and a 300-wide panel give x = 350.
        If boolDelete = True Then
            PanelColDelete.Location = New Point((Personalplaner.SplitContainer.Width / 2) - (PanelColDelete.Width / 2),
                                                (Personalplaner.SplitContainer.Height / 2) - (PanelColDelete.Height / 2))
            PanelColDelete.Visible = True
            gridColDelete.Rows.Clear()
            gridColDelete.Columns.Clear()
            gridColDelete.Columns.Add("id", "")
            gridColDelete.Columns.Add("text", "")

            For i As Int16 = 0 To gridFarbwahl.Rows.Count - 1
                gridColDelete.Rows.Add()
                gridColDelete.Item(1, i).Value = gridFarbwahl.Rows(i).Cells(1).Value
                gridColDelete.Item(0, i).Value = gridFarbwahl.Rows(i).Cells(0).Value
            Next
            gridColDelete.Columns(0).Visible = False
            gridColDelete.Columns(1).Width = gridColDelete.Width - 1

            For i As Int16 = 0 To gridColDelete.Rows.Count - 1
                gridColDelete.Rows(i).Height = 30
            Next
            ' The main split container stays disabled while the panel is open. The selection and
            ' delete flag are stored in Steuerung for the panel's action to use.
            MainSplitcontainer.Enabled = False

            Steuerung.arraySelectedCells = arraySelectedCells
            Steuerung.boolDelete = boolDelete

        Else
            ' A booking goes straight to ColumnToSQL.
            ColumnToSQL(arraySelectedCells, boolDelete)
        End If

    End Sub

    ''' <summary>
    ''' Sub für normale buchungen
    ''' </summary>
    ''' <param name="arraySelectedCells">Datenarray</param>
    ''' <param name="boolDelete">Löschmodus aktivieren</param>
    ''' <param name="intFlag">Krankheits-Flag für die Buchung</param>
    Public Sub ToSQL(arraySelectedCells As ArrayList, boolDelete As Boolean, intFlag As Int16)

        Dim MeinUser As String
        Dim MeinServer As String
        Dim MeineDatenbank As String
        Dim MeinBenutzername As String
        Dim MeinPasswort As String
        Dim strDatumVon As String
        Dim strDatumBis As String
        Dim strPersNr As String
        Dim strFehlId As String

        Dim strDisplayDatumBis As String
        Dim strDisplayDatumVon As String

        Dim dateStart As Date
        Dim dateBis As Date


        MeinUser = Environment.UserName
        MeinServer = strSQLServer
        MeineDatenbank = strSQLDatabase
        MeinBenutzername = strSQLUser
        MeinPasswort = strSQLPassword

        ' A new local connection is made on every call; it is opened only when not continuing a
        ' pattern.
        Dim tmpConnection As New SqlClient.SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connection Timeout=2")
        Dim cmdSQL As New SqlClient.SqlCommand

        ' An empty list returns before any check or write.
        If arraySelectedCells.Count <= 0 Then
            Exit Sub
        End If

        ' The first and last records mark the range, so the records must be in date order. Only
        ' the header part before "|" is parsed as a date.
        dateBis = CDate(Split(arraySelectedCells(arraySelectedCells.Count - 1)(1), "|")(0))
        dateStart = CDate(Split(arraySelectedCells(0)(1), "|")(0))

        strDatumBis = Format(CDate(Split(arraySelectedCells(arraySelectedCells.Count - 1)(1), "|")(0)), "yyyyMMdd")
        strDatumVon = Format(CDate(Split(arraySelectedCells(0)(1), "|")(0)), "yyyyMMdd")

        strDisplayDatumBis = Format(CDate(Split(arraySelectedCells(arraySelectedCells.Count - 1)(1), "|")(0)), "dd.MM.yyyy")
        strDisplayDatumVon = Format(CDate(Split(arraySelectedCells(0)(1), "|")(0)), "dd.MM.yyyy")

        'Abfragen
        If Not DateAndTime.Month(dateBis) = DateAndTime.Month(dateStart) Then
            If CheckLohnAbgerechnet(dateStart) = True Then
                MsgBox("Der Monat " & DateAndTime.MonthName(Month(dateStart)) & " ist bereits lohnrelevant abgerechnet, es kann nicht gebucht werden!")
                DeleteandReload()
                boolFortschreiben = False
                Exit Sub
            End If

        End If

        If CheckLohnAbgerechnet(dateBis) = True Then
            MsgBox("Der Monat " & DateAndTime.MonthName(Month(dateBis)) & " ist bereits lohnrelevant abgerechnet, es kann nicht gebucht werden!")
            DeleteandReload()
            boolFortschreiben = False
            Exit Sub
        End If

        ' When the first two records belong to different persons, the whole list goes to
        ' HandleColumnToSql and this method writes nothing itself.
        If arraySelectedCells.Count >= 2 Then
            If Not arraySelectedCells(0)(0) = arraySelectedCells(1)(0) Then
                boolIsColumn = True

                HandleColumnToSql(arraySelectedCells, boolDelete)

                Exit Sub
            End If
        End If

        ' From here on the call books one person, using the ID of the first record.
        strPersNr = arraySelectedCells(0)(0)
        strFehlId = arraySelectedCells(0)(2)

        If boolDelete = False Then
            ' A warning only: the booking still goes ahead. A comma in the returned text means
            ' more than one day, which picks the plural message.
            Dim strTBHinweis As String = CheckTBExists(strDatumBis, strDatumVon, strPersNr)
            If Not strTBHinweis = "" Then

                If strTBHinweis.Contains(",") Then
                    strTBHinweis = "An den Tagen " & strTBHinweis & " gab es schon einen Tagesbericht." & vbCrLf & "Überprüfen Sie gegebenenfalls Ihre Buchungen."
                Else
                    strTBHinweis = "Am " & strTBHinweis & " gab es schon einen Tagesbericht." & vbCrLf & "Überprüfen Sie gegebenenfalls Ihre Buchungen."
                End If
                MsgBox(strTBHinweis)
            End If

        End If

        'Datenbank schreiben

        Try

            ' While a pattern is being continued, the shared sqlCon, already opened by
            ' Fortschreiben2, is used. Otherwise the local connection is opened here.
            If Not boolFortschreiben = True Then
                tmpConnection.Open()
                cmdSQL.Connection = tmpConnection
            Else
                cmdSQL.Connection = sqlCon
            End If


        Catch EX As Exception
            MsgBox("SQL Server nicht erreichbar! Änderungen wurden nicht gespeichert und sollten erneut gebucht werden.")
            Exit Sub
        End Try

        boolCurrentlyWriting = True
        If boolDelete = False Then
            Try

                ' Grid mode 0 without a deputy calls Planer_PP_Buchen. Mode 8, or any booking with
                ' a deputy, calls Planer_Antrag_buchen, which also gets the deputy text. Mode 1
                ' adds no parameters.
                If intPARGridMode = 0 And strStellvertreter = "" Then

                    cmdSQL.CommandText = "Planer_PP_Buchen"

                    cmdSQL.Parameters.AddWithValue("@PARstrPersNr", strPersNr)
                    cmdSQL.Parameters.AddWithValue("@PARlngClientID", intPARClient)
                    cmdSQL.Parameters.AddWithValue("@PARlngFehlzeitID", strFehlId)
                    cmdSQL.Parameters.AddWithValue("@PARstrUsername", MeinUser)
                    cmdSQL.Parameters.AddWithValue("@PARdateVon", strDatumBis)
                    cmdSQL.Parameters.AddWithValue("@PARdateBis", strDatumVon)
                    cmdSQL.Parameters.AddWithValue("@PARintFlagKrankheit", intFlag)

                ElseIf intPARGridMode = 1 Then

                ElseIf intPARGridMode = 8 Or Not strStellvertreter = "" Then

                    cmdSQL.CommandText = "Planer_Antrag_buchen"

                    cmdSQL.Parameters.AddWithValue("@PARstrPersNr", strPersNr)
                    cmdSQL.Parameters.AddWithValue("@PARlngClientID", intPARClient)
                    cmdSQL.Parameters.AddWithValue("@PARlngFehlzeitID", strFehlId)
                    cmdSQL.Parameters.AddWithValue("@PARstrUsername", MeinUser)
                    cmdSQL.Parameters.AddWithValue("@PARdateVon", strDatumBis)
                    cmdSQL.Parameters.AddWithValue("@PARdateBis", strDatumVon)
                    cmdSQL.Parameters.AddWithValue("@PARintFlagKrankheit", intFlag)
                    cmdSQL.Parameters.AddWithValue("@PARstrStellvertreter", "Stellvertreter: " & strStellvertreter)

                End If

                ' The procedure's return code is read from this ReturnValue parameter after the
                ' call. CommandType is set to StoredProcedure, so CommandText is just the
                ' procedure name.
                cmdSQL.Parameters.Add(New SqlClient.SqlParameter("@retValue", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
                cmdSQL.CommandType = CommandType.StoredProcedure
                cmdSQL.ExecuteNonQuery()

                ' Return codes 0 and 7 count as success; any other code is logged. On success, ID
                ' 2 runs CheckNegativeUrlaub and ID 3 runs CheckNegativeUeSTD, and a positive
                ' result shows the message panel.
                If Not cmdSQL.Parameters("@retValue").Value = 0 And Not cmdSQL.Parameters("@retValue").Value = 7 Then

                    WriteToLog("Fehler beim PP_Buchen. Fehlernummer " & cmdSQL.Parameters("@retValue").Value)
                Else
                    If strFehlId = 2 Or strFehlId = 3 Then

                        Dim strInfoText As String = ""
                        Dim strPersonName As String = GetNameByPersNr(strPersNr)

                        If strFehlId = 2 Then
                            If CheckNegativeUrlaub(strPersNr) = True Then
                                strInfoText = "Mitarbeiter " & strPersonName & " hat keinen Urlaubsanspruch mehr!"
                            End If
                        Else
                            If CheckNegativeUeSTD(strPersNr) = True Then
                                strInfoText = "Mitarbeiter " & strPersonName & " hat keine Überstunden mehr!"
                            End If
                        End If

                        If Not strInfoText = "" Then
                            With Personalplaner
                                .lblButtonMessageText.Text = strInfoText
                                ' The message panel is centred horizontally and placed at 30 % of
                                ' the form's height. DoEvents lets it paint before the code goes
                                ' on.
                                .Panel_ButtonMessage.Location = New Point((.Width / 2) - (.Panel_ButtonMessage.Width / 2),
                                                               (.Height * 0.3))
                                .Panel_ButtonMessage.Visible = True
                                Application.DoEvents()
                            End With
                        End If

                    End If

                End If

                ' Code 7 opens the Krankheitstage panel and disables the split container. The
                ' records are kept in arraySavedSelection for that panel.
                If cmdSQL.Parameters("@retValue").Value = 7 Then

                    Personalplaner.Panel_Krankheitstage.Visible = True
                    Personalplaner.SplitContainer.Enabled = False
                    arraySavedSelection = arraySelectedCells
                    Application.DoEvents()

                End If


                ' Code 5 means the special entry lacks its service area assignment; the grid is
                ' reloaded so the painted cells disappear.
                If cmdSQL.Parameters("@retValue").Value = 5 Then
                    MsgBox("Besonderheit muss in den Leistungsbereichen zugewiesen werden (inclusive Standardort). Buchung abgebrochen!")
                    DeleteandReload()
                End If

                ' Codes 9, 8 and 3 show their info box and reload only outside pattern
                ' continuation, so Fortschreiben2 is not interrupted per run.
                If Not boolFortschreiben = True Then
                    If cmdSQL.Parameters("@retValue").Value = 9 Then
                        InfoFlex3.Tag = 1
                        InfoFlex3.Label_Text = "Diese Fehlzeit wird über eine Schnittstelle synchronisiert und kann nicht gebucht werden!"
                        InfoFlex3.btAction.Visible = False
                        Handle_Infobox()
                        Application.DoEvents()
                        DeleteandReload()
                    End If
                End If

                If Not boolFortschreiben = True Then
                    If cmdSQL.Parameters("@retValue").Value = 8 Or cmdSQL.Parameters("@retValue").Value = 3 Then
                        InfoFlex3.Tag = 1
                        InfoFlex3.Label_Text = "An dem ausgewählten Tag ist keine Arbeitszeit hinterlegt. Buchung abgebrochen!"
                        InfoFlex3.btAction.Visible = False
                        Handle_Infobox()
                        Application.DoEvents()

                        DeleteandReload()
                    End If
                End If
                ' Code 1 always shows its info box and reloads, even during pattern continuation.
                If cmdSQL.Parameters("@retValue").Value = 1 Then
                    InfoFlex3.Tag = 1
                    InfoFlex3.Label_Text = "Beantragte Buchungen können nur mit der dazu passenden Fehlzeit überbucht werden."
                    InfoFlex3.btAction.Visible = False
                    Handle_Infobox()
                    Application.DoEvents()

                    DeleteandReload()
                End If

                ' Only the local connection is closed here. sqlCon belongs to Fortschreiben2.
                If Not boolFortschreiben = True Then
                    tmpConnection.Close()
                End If

                ' The deputy state is cleared after every booking that did not throw, so the next
                ' booking starts without a deputy.
                intStellvIndex = -1
                intStellvMode = -1
                strStellvertreter = ""

                'Abwesenheitsassistent
                If Environment.UserDomainName.ToLower = "cyneren" And strSQLDatabase.ToLower = "dinobfirma" And intPARGridMode = 0 Then
                    OpenAssistant(strDisplayDatumBis, strDisplayDatumVon, strPersNr)
                End If

            Catch ex As Exception
                MsgBox("Buchung fehlgeschlagen! " & ex.Message)
                WriteToLog(ex.Message)
                If Not boolFortschreiben = True Then
                    tmpConnection.Close()
                End If
                DeleteandReload()
            End Try
        Else

            Dim DelitemPersoneNr As String

            ' Each record is deleted on its own. Parameters are cleared every time, so the
            ' return-value parameter is added again on each pass.
            For Each item As ArrayList In arraySelectedCells
                Dim strDatumBis2 As String = ColumnHeader2SQLDateString(item(1))
                DelitemPersoneNr = item(0)

                Try

                    cmdSQL.CommandText = "Planer_deleteEntry"
                    cmdSQL.Parameters.Clear()
                    cmdSQL.Parameters.AddWithValue("@PARaktdate", strDatumBis2)
                    cmdSQL.Parameters.AddWithValue("@PARstrPersNr", DelitemPersoneNr)
                    cmdSQL.Parameters.AddWithValue("@PARlngClientID", intPARClient)
                    cmdSQL.Parameters.Add(New SqlClient.SqlParameter("@retValue", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
                    cmdSQL.CommandType = CommandType.StoredProcedure
                    cmdSQL.ExecuteNonQuery()

                    ' Code 9 and code 2 each show their message and reload. Exceptions for one
                    ' record are ignored, and the loop goes on.
                    If cmdSQL.Parameters("@retValue").Value = 9 Then
                        InfoFlex3.Tag = 1
                        InfoFlex3.Label_Text = "Diese Fehlzeit wird über eine Schnittstelle synchronisiert und kann nicht gelöscht werden!"
                        InfoFlex3.btAction.Visible = False
                        Handle_Infobox()
                        Application.DoEvents()

                        DeleteandReload()
                    End If
                    If cmdSQL.Parameters("@retValue").Value = 2 Then
                        InfoFlex3.Tag = 1
                        InfoFlex3.Label_Text = "Dieser Datensatz kann nicht gelöscht werden, weil ein Lohn-Zeit-Zuschlag gebucht wurde."
                        InfoFlex3.btAction.Visible = False
                        Handle_Infobox()
                        Application.DoEvents()

                        DeleteandReload()
                    End If

                Catch ex As Exception

                End Try
            Next

            If Not boolFortschreiben = True Then
                tmpConnection.Close()
            End If

        End If


        ' In pattern mode only boolFortschreiben is reset, because ArrayToSQL sets it again before
        ' each run and Fortschreiben2 queues its own updates.
        boolCurrentlyWriting = False
        boolIgnoreChange = True

        Personalplaner.startThreadCheck()

        If boolFortschreiben = True Then
            boolFortschreiben = False
        Else
            ' A "SKIP" ID returns before queueing; that value only appears as the delete runs of
            ' Fortschreiben2.
            If strFehlId = "SKIP" Then
                Exit Sub
            End If

            ' An update is queued for the booked ID and then for each overwritten ID, with
            ' MakeUpdate called after each add, all for the year of strDatumBis.
            Dim UpdateQueueItem As UpdateQueue
            UpdateQueueItem = New UpdateQueue
            UpdateQueueItem.strPersNr = strPersNr
            UpdateQueueItem.intFehlId = strFehlId
            UpdateQueueItem.intYear = Left(strDatumBis, 4)
            UpdateQueueItem.intClientID = intPARClient
            bcUpdateQueue.Add(UpdateQueueItem)
            MakeUpdate()

            For Each item In listOverwrittenIDs

                Dim UpdateQueueItemOLD As UpdateQueue
                UpdateQueueItemOLD = New UpdateQueue
                UpdateQueueItemOLD.strPersNr = strPersNr
                UpdateQueueItemOLD.intFehlId = item
                UpdateQueueItemOLD.intYear = Left(strDatumBis, 4)
                UpdateQueueItemOLD.intClientID = intPARClient
                bcUpdateQueue.Add(UpdateQueueItemOLD)
                MakeUpdate()

            Next

            listOverwrittenIDs.Clear()
        End If

    End Sub


    ''' <summary>
    ''' Reads the person's first name, last name and business email for intShownYear and the current
    ''' client. It then starts the assistant program with the arguments "from|to|email" and waits
    ''' for it to exit, so the caller is blocked until the assistant closes.
    ''' </summary>
    Private Sub OpenAssistant(strDateVon As String, strDateBis As String, strPersonalNrGrid As String)

        Dim strNamePerson As String = ""
        Dim strVorname As String = ""
        Dim strNachname As String = ""
        Dim strEMail As String = ""

        Dim con As New SqlClient.SqlConnection("Data Source= " & strSQLServer & ";Database=" & strSQLDatabase & ";User ID=" & strSQLUser & ";Password= " & strSQLPassword & ";Connection Timeout=5")

        Try

            con.Open()
            ' The year and client are put straight into the SQL text, while PersNr is passed as a
            ' parameter.
            Dim cmd As New SqlClient.SqlCommand("SELECT Vorname, Name FROM vw_Personaldaten WHERE Year = " & intShownYear & " AND ClientID = " & intPARClient & " AND PersNr = @PersNr", con)
            cmd.Parameters.AddWithValue("@PersNr", strPersonalNrGrid)
            Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader
            If reader.Read = True Then
                strVorname = reader(0)
                strNachname = reader(1)
            End If
            reader.Close()

            cmd = New SqlClient.SqlCommand("SELECT [EMail_geschaeftlich] FROM vw_Personaldaten WHERE Year = " & intShownYear & " AND ClientID = " & intPARClient & " AND PersNr = @PersNr AND [EMail_geschaeftlich] is not null", con)
            cmd.Parameters.AddWithValue("@PersNr", strPersonalNrGrid)
            reader = cmd.ExecuteReader
            ' A missing email shows a message, but the assistant is still started, with an empty
            ' email argument.
            If reader.HasRows Then
                If reader.Read = True Then
                    strEMail = reader(0)
                End If
            Else
                MsgBox("Bei " & strVorname & " " & strNachname & " ist keine Email Adresse hinterleget!")
            End If
            reader.Close()

        Catch ex As Exception
            MsgBox("Fehler beim Abrufen der Daten.")
        Finally
            con.Dispose()
        End Try


        Try

            Dim boolClosePlaner As Boolean = True

            Dim PrProzess As System.Diagnostics.Process
            Dim PrStartInfo As New ProcessStartInfo
            ' The program is expected in the Abwesenheitsassistent subfolder of the application's
            ' base directory.
            PrStartInfo.FileName = AppDomain.CurrentDomain.BaseDirectory & "\" & "Abwesenheitsassistent\DA-OOF.exe"
            If Len(PrStartInfo.FileName & "") > 0 Then

                PrStartInfo.Arguments = strDateVon & "|" & strDateBis & "|" & strEMail
                PrStartInfo.UseShellExecute = True
                PrStartInfo.WindowStyle = ProcessWindowStyle.Normal
                PrProzess = Process.Start(PrStartInfo)
                PrProzess.WaitForExit()

            End If
        Catch ex As Exception
            MsgBox("Fehler beim Starten des Abwesenheitsassistent.")

        End Try

    End Sub


    'Aktualisiert die Personenspalten des Grids aus arrayRows
    Public Sub UpdateLeft()

        ' arrayRows is a list of columns, with arrayRows(i)(x) the value for column i of person x.
        ' Each person is matched to a grid row by column 0, and all of that person's columns are
        ' copied. The whole loop sits in one Try, so an exception silently ends every remaining
        ' update.
        Dim introwsize As Integer = 0

        Try
            For x As Int16 = 0 To arrayRows(0).Count - 1
                For f As Int16 = intFirstRowINdex To intLastRowINdex
                    If grid(0, f).Value = arrayRows(0)(x) Then
                        For i As Int16 = 0 To arrayRows.Count - 1
                            grid.Item(i, f).Value = arrayRows(i)(x)
                        Next
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' (RE)Zeichnet die sichtbaren Buchungen auf dem Grid
    ''' </summary>
    Public Sub RedrawVisibleFehlzeiten()
        ' Redrawing here is a full clear and reload of the grid.
        DeleteandReload()
    End Sub

    ''' <summary>
    ''' After a full reload, every cell whose value equals the Button.Tag of a switched-off
    ''' PanelModes entry is blanked and set to colorDefault. Free days are then marked again from
    ''' arrayMakeExtraFree, so weekend colours return.
    ''' </summary>
    Public Sub RedrawVisibleFehlzeiten1()

        Dim arrayHideID As New ArrayList

        Cursor.Current = Cursors.WaitCursor
        DeleteandReload()

        For Each item As CustomListEntry In PanelModes.Controls
            If item.Switch.Checked = False Then
                arrayHideID.Add(item.Button.Tag)
            End If
        Next

        For i As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            For j As Integer = intFirstRowINdex To intLastRowINdex - 1
                If arrayHideID.Contains(grid.Item(i, j).Value) Then
                    grid.Item(i, j).Value = ""
                    grid.Item(i, j).Style.BackColor = colorDefault
                End If
            Next
        Next

        MarkFreeDays(arrayMakeExtraFree, grid)
    End Sub


    ''' <summary>
    ''' Keeps a one-time snapshot of the data cells and of all absence IDs, both guarded by
    ''' boolSetBackup. It restores the grid from that snapshot, then blanks the cells whose text
    ''' belongs to an absence that is not switched on in PanelModes.
    ''' </summary>
    Public Sub RedrawVisibleFehlzeiten2()
        Dim intgridFirstColumn1 As Integer

        intgridFirstColumn1 = intFirstColumnIndex
        Dim boolShowModesInDiff As Boolean = False


        For Each item As CustomListEntry In PanelModes.Controls
            If item.Switch.Checked = True Then
                boolShowModesInDiff = True
                ' The snapshot holds one ArrayList per column with three entries per row: value,
                ' background and foreground. It is taken only while boolSetBackup is False, and
                ' that flag is set later in the same pass, so it is built once.
                If boolSetBackup = False Then
                    arrayTMPGrid.Clear()

                    For columnID As Integer = intFirstColumnIndex To intLastColumnIndex - 1
                        Dim AT1 As New ArrayList
                        For Rowid As Integer = intFirstRowINdex To intLastRowINdex - 1
                            AT1.Add(grid.Item(columnID, Rowid).Value)
                            AT1.Add(grid.Item(columnID, Rowid).Style.BackColor)
                            AT1.Add(grid.Item(columnID, Rowid).Style.ForeColor)

                        Next
                        arrayTMPGrid.Add(AT1)
                    Next
                End If

                Dim arraytmpFehlzeitID As New ArrayList
                Dim arrayFehlzeiten As New ArrayList

                arraytmpFehlzeitID = Steuerung.arrayFehlzeiten(0)

                Dim arrayFehlzeitenampas As New ArrayList

                arrayFehlzeitenampas = Steuerung.arrayFehlzeiten(3)


                'Einmalig die IDs aller Fehlzeiten sichern
                If boolSetBackup = False Then
                    arrayShowID.Clear()
                    For Each FehlzeitID As String In arraytmpFehlzeitID
                        arrayShowID.Add(FehlzeitID)
                    Next
                    boolSetBackup = True
                End If

                ' The Tag of each checked entry is collected. The IDs not collected here are the
                ' ones hidden further down.
                arrayVisibleFehlzeiten.Add(item.Tag)
            End If
        Next

        ' The snapshot is restored when any mode is checked or when events are disabled.
        If boolShowModesInDiff = True Or boolEnableEvents = False Then


            Dim intColumnCounter As Integer = intgridFirstColumn1

            For Each item As ArrayList In arrayTMPGrid
                Dim intRowCounter As Integer = 0
                Dim intRowCounter2 As Integer = intFirstRowINdex
                For Each data As Object In item

                    ' The position modulo 3 picks the part: 0 is the value, 1 the background, 2
                    ' the foreground. After the foreground the row advances, so entries 0 to 2
                    ' fill row intFirstRowINdex and entries 3 to 5 fill the next row.
                    If intRowCounter Mod 3 = 0 Then
                        If data Is Nothing Then
                            grid.Item(intColumnCounter, intRowCounter2).Value = ""
                        Else
                            grid.Item(intColumnCounter, intRowCounter2).Value = data.ToString
                        End If
                    ElseIf intRowCounter Mod 3 = 1 Then

                        grid.Item(intColumnCounter, intRowCounter2).Style.BackColor = data
                    ElseIf intRowCounter Mod 3 = 2 Then
                        grid.Item(intColumnCounter, intRowCounter2).Style.ForeColor = data

                        intRowCounter2 += 1
                        ' This keeps the row index below intLastRowINdex. With rows 3 to 5 and
                        ' intLastRowINdex 6, the counter reaches 6 after the last triple and is
                        ' stepped back to 5.
                        If intRowCounter2 = intLastRowINdex Then intRowCounter2 -= 1

                    End If

                    intRowCounter += 1
                Next
                intColumnCounter += 1
            Next

            ' A copy of all IDs, minus those of the checked modes, gives the IDs to hide.
            Dim arrayVisibleShowID As New ArrayList
            For i As Integer = 0 To arrayShowID.Count - 1
                arrayVisibleShowID.Add(arrayShowID(i))
            Next

            For Each FehlzeitID As String In arrayVisibleFehlzeiten

                arrayVisibleShowID.Remove(FehlzeitID)

            Next


            Dim arrayMakeExtraFree As New ArrayList
            arrayMakeExtraFree = Steuerung.arrayMakeExtraFree
            Dim arraytmpFeiertagBesond As New ArrayList
            arraytmpFeiertagBesond = arrayMakeExtraFree(0)
            Dim arrayDisplayDaysSundSA As New ArrayList
            arrayDisplayDaysSundSA = arrayMakeExtraFree(1)
            For i As Integer = intFirstColumnIndex To intLastColumnIndex - 1
                For j As Integer = intFirstRowINdex To intLastRowINdex - 1

                    Dim strgridText As String
                    If grid.Item(i, j).Value Is Nothing Then
                        strgridText = ""
                    Else
                        strgridText = grid.Item(i, j).Value.ToString
                    End If

                    For Each item As String In arrayVisibleShowID

                        ' The hidden ID's position in arrayShowID selects the display text at the
                        ' same position in list 3 of arrayFehlzeiten. DBNull is compared as "".
                        Dim intArrayfreetmp As Integer = arrayShowID.IndexOf(item)

                        'strgridText beinhaltet jetzt den gezeigten Buchungs text


                        Dim arraytmpShowID As New ArrayList

                        Dim arraywTMPFehlzeitID As New ArrayList
                        arraywTMPFehlzeitID = arrayFehlzeiten(0)
                        Dim arrayfreewFehlzeiten As New ArrayList
                        arrayfreewFehlzeiten = arrayFehlzeiten(3)

                        Dim strFehlzeitencomp As String
                        If arrayfreewFehlzeiten(intArrayfreetmp) Is DBNull.Value Then
                            strFehlzeitencomp = ""
                        Else
                            strFehlzeitencomp = arrayfreewFehlzeiten(intArrayfreetmp).ToString
                        End If

                        ' A cell showing that text is blanked and coloured colorWeek. It gets
                        ' colorToday instead when its header date, the part before "|", is today.
                        If strgridText.Equals(strFehlzeitencomp) Then

                            grid.Item(i, j).Value = ""
                            grid.Item(i, j).Style.BackColor = colorWeek
                            Dim strcurrentRow As String = grid(0, j).Value

                            Dim currentColum As String = grid.Columns(i).HeaderText
                            currentColum = Split(currentColum, "|")(0)
                            Dim currentDateTime As Date = CDate(currentColum)
                            If Date.Today.CompareTo(currentDateTime) = 0 Then

                                grid.Item(i, j).Style.BackColor = colorToday
                            End If


                        End If

                    Next

                Next
            Next

            ' The collected Tags are cleared so the next call starts from an empty list.
            arrayVisibleFehlzeiten.Clear()

            MakePersonYear(grid)
        End If
    End Sub


    ''' <summary>
    ''' Repeats the pattern in row 0 of gridPreview for the selected person, day by day, from the
    ''' day after the rightmost selected cell up to strBis. Runs of equal entries are written
    ''' together through ArrayToSQL.
    ''' </summary>
    Public Sub Fortschreiben2(strBis As String)

        Dim arrayFehlzeiten As New List(Of String)
        Dim arraySendToSQL As New ArrayList
        Dim arrayDataToDB(2) As String
        Dim datefrom, datetemp, dateto As Date
        Dim boolcomplete As Boolean = False
        Dim intFehlzeitCounter As Short = 0

        Dim strPersNr As String = ""
        Dim strYear As String = ""

        Dim selCellCol As DataGridViewSelectedCellCollection
        selCellCol = grid.SelectedCells

        Dim intFehlzeitToAdd As Short, intTagCount As Integer
        Dim dblVergleich As Double

        Try
            ' The run starts at the column after the rightmost selected cell. Its header holds the
            ' date before "|".
            datefrom = Split(grid.Columns(SelectedCellsRightToLeft()(0).ColumnIndex + 1).HeaderText, "|")(0)
            datetemp = datefrom
            ' An unparsable start or end date, or a start after the end, cancels with the same
            ' message.
            dateto = strBis


        Catch ex As Exception
            MsgBox("Es wurde kein gültiges Datum übergeben. Fortschreiben wird abgebrochen.")
            Exit Sub
        End Try


        If datefrom > dateto Then
            MsgBox("Es wurde kein gültiges Datum übergeben. Fortschreiben wird abgebrochen.")
            Exit Sub
        End If
        ' The preview is read from its last column to its first, so the pattern runs in reverse
        ' column order.
        For i2 As Short = gridPreview.Columns.Count - 1 To 0 Step -1
            arrayFehlzeiten.Add(gridPreview.Item(i2, 0).Value)
        Next

        ' Empty preview cells become "SKIP" and are later written as deletes. Text is replaced by
        ' the ID at the matching position of list 3, and text with no match stays as it is.
        For i As Short = 0 To arrayFehlzeiten.Count - 1
            If arrayFehlzeiten(i) = "" Then

                arrayFehlzeiten(i) = "SKIP"

            Else

                For j As Short = 0 To Steuerung.arrayFehlzeiten(0).count - 1
                    If Steuerung.arrayFehlzeiten(3)(j) = arrayFehlzeiten(i) Then

                        arrayFehlzeiten(i) = Steuerung.arrayFehlzeiten(0)(j)
                        Exit For

                    End If
                Next

            End If
        Next

        intKrankheitFortschreiben = 0


        ' The entries equal to "1" are counted and spread over the range. With 30 days, a pattern
        ' of 7 and 2 such entries, 30 / 7 * 2 ≈ 8.57; added to a GetKTageJahr of 35, that gives
        ' 43.57, which is over 42 and opens the panel.
        intFehlzeitToAdd = 0
        intTagCount = (dateto - datetemp).TotalDays
        For Each item In arrayFehlzeiten
            If item = "1" Then
                intFehlzeitToAdd += 1
            End If
        Next
        dblVergleich = (intTagCount / arrayFehlzeiten.Count) * intFehlzeitToAdd
        If dblVergleich + GetKTageJahr(grid(0, selCellCol(0).RowIndex).Value) > 42 Then

            Personalplaner.Panel_Krankheitstage.Visible = True
            Personalplaner.SplitContainer.Enabled = False
            arraySavedSelection = New ArrayList

            ' The loop pumps messages until the Krankheitstage panel is hidden, so continuation
            ' waits for the user without leaving this method.
            While Personalplaner.Panel_Krankheitstage.Visible = True

                Application.DoEvents()

            End While

        End If


        ' Opened here and closed after the loop. ToSQL writes through this connection because
        ' ArrayToSQL sets boolFortschreiben before each call.
        sqlCon.Open()

        Dim arrayDataThisDAte As ArrayList

        While datetemp <= dateto

            arrayDataThisDAte = New ArrayList


            ' Each day record is [PersNr, yyyy-MM-dd date, pattern entry]. Records pile up in
            ' arraySendToSQL until it is flushed.
            arrayDataThisDAte.Add(grid(0, selCellCol(0).RowIndex).Value)
            strPersNr = grid(0, selCellCol(0).RowIndex).Value


            arrayDataThisDAte.Add(Format(datetemp, "yyyy-MM-dd"))

            strYear = Left(arrayDataThisDAte(1).ToString, 4)

            arrayDataThisDAte.Add(arrayFehlzeiten(intFehlzeitCounter))
            arraySendToSQL.Add(arrayDataThisDAte)

            ' Flushes on the last pattern entry, when the next entry differs, or on the last day.
            ' For the pattern [1, 1, SKIP], days 1 and 2 go as one booking and day 3 as a delete,
            ' so a run never wraps past the pattern's end.
            If Not intFehlzeitCounter + 1 > arrayFehlzeiten.Count - 1 Then
                If arrayDataThisDAte(2).ToString = arrayFehlzeiten(intFehlzeitCounter + 1).ToString Then
                    If datetemp = dateto Then
                        ArrayToSQL(arraySendToSQL)
                    End If
                Else
                    ArrayToSQL(arraySendToSQL)
                End If
            Else
                ArrayToSQL(arraySendToSQL)
            End If

            datetemp = DateAdd(DateInterval.Day, 1, datetemp)

            ' The counter wraps to 0 after the last entry, so the pattern repeats until the end
            ' date.
            If intFehlzeitCounter = arrayFehlzeiten.Count - 1 Then
                intFehlzeitCounter = 0
            Else
                intFehlzeitCounter += 1
            End If

        End While

        sqlCon.Close()


        ' An update is queued for every known absence ID of the person, for the year of the last
        ' date processed, because any of them may have changed.
        For i As Integer = 0 To Steuerung.arrayFehlzeiten(0).Count - 1

            Dim UpdateQueueItem As UpdateQueue
            UpdateQueueItem = New UpdateQueue
            UpdateQueueItem.strPersNr = strPersNr
            UpdateQueueItem.intFehlId = Steuerung.arrayFehlzeiten(0)(i)
            UpdateQueueItem.intYear = strYear
            UpdateQueueItem.intClientID = intPARClient
            bcUpdateQueue.Add(UpdateQueueItem)
            MakeUpdate()

        Next


        boolDontHide = True

        ' The scroll positions are saved and boolDontHide is set before ReloadAndResize rebuilds
        ' the grid.
        intSavedPositionColumn = grid.FirstDisplayedScrollingColumnIndex
        intSavedPositionRow = grid.FirstDisplayedScrollingRowIndex


        Personalplaner.ReloadAndResize()

    End Sub

    Private Sub ArrayToSQL(arraySendToSQL As ArrayList)
        ' Set on every call because ToSQL resets it at the end. A "SKIP" run is sent as a delete
        ' with flag 1; any other run is booked with intKrankheitFortschreiben.
        boolFortschreiben = True
        If arraySendToSQL(0)(2).ToString = "SKIP" Then

            ToSQL(arraySendToSQL, True, 1)

        Else

            ToSQL(arraySendToSQL, False, intKrankheitFortschreiben)

        End If

        ' The caller reuses the same list, so clearing it starts the next run empty.
        arraySendToSQL.Clear()

    End Sub

    ''' <summary>
    ''' ID 1 returns True without a query. Any other ID is True only when tblFehlzeiten has a row
    ''' with bookEveryDay = 1 and a non-empty name.
    ''' </summary>
    Private Function CheckBookEveryDay(intFehlID As Integer) As Boolean

        If intFehlID = 1 Then
            Return True
        Else

            If Not GetSingleStringFromSQL("SELECT tblFehlzeiten.Fehlzeiten FROM dbo.tblFehlzeiten WHERE tblFehlzeiten.FehlzeitenID = " & intFehlID & " AND tblFehlzeiten.bookEveryDay = 1") = "" Then

                Return True

            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' ID 14 returns True without a query. Any other ID is True only when the current client's
    ''' tblBesonderheiten has it with ohneLohnFortz = 1.
    ''' </summary>
    Private Function CheckOhneLohnUndFeiertag(intFehlID As Integer) As Boolean

        If intFehlID = 14 Then
            Return True
        Else

            Dim strbool = GetSingleStringFromSQL("SELECT Besonderheiten FROM dbo.tblBesonderheiten WHERE ohneLohnFortz = 1 AND ClientID = " & intPARClient & " AND BesonderheitenID = " & intFehlID & "")

            If Not strbool = "" Then

                Return True

            Else

                Return False
            End If
        End If

    End Function


End Module
