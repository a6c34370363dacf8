' Books absences or working-time entries for every selected cell of the planner grid and then
' writes the results back into the grid's backing table. The clicked control's Tag gives the type
' ID. Each cell yields a person number and a day, and one stored procedure call is made per cell,
' chosen by the active DB object ID. Successful result rows are cached in DicBuchungen and
' DicPersonal, and their cell text is rewritten. Error rows produce an "X" cell and switch the
' view to the error tab. DeletePlanerError separately clears the stored planner errors of the
' current user in the background.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports ControlzEx
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports Syncfusion.UI.Xaml.Grid

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' The booking type comes from the late-bound sender.Tag. Each selected cell is booked as a
    ''' single day, with the from date equal to the to date, so a selection of five cells causes
    ''' five procedure calls.
    ''' </summary>
    Private Async Sub DoBuchung(ByVal sender As Object, e As RoutedEventArgs)
        If DGMain.GetSelectedCells.Count = 0 Then Exit Sub

        ' In admin mode the user must confirm first. Answering "Nein" leaves the method before the
        ' loading indicator is switched on, so nothing has to be reset.
        If boolAdminMode = True Then
            If Await ShowMessageBox(CurrentWindow, "Admin-Modus aktiv", "Der Admin-Modus ist aktiviert." & vbCrLf _
                                    & "Bei dieser Buchung werden keine Plausibilisierungen berücksichtigt." & vbCrLf _
                                    & "Möchten Sie fortfahren?", "Ja", "Nein", "", "", 0) = False Then
                Exit Sub
            End If
        End If


        SetLoading(True, "Buchung wird gespeichert...")
        Dim boolError As Boolean = False

        Dim lsterror As New List(Of String)

        Dim lngtypid As Long = sender.tag

        ' Collects person numbers booked through the AZ_Buchung branch, without duplicates, so
        ' that CheckRAZ runs once per person after the loop rather than once per cell.
        Dim lstdoneuserids As New List(Of String)

        ' One connection serves all procedure calls and all name lookups in the loop, and it is
        ' disposed at End Using.
        Using l_objSQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                                     strActDatabase,
                                     strActSQLUser,
                                     strActSQLPassword, 5, True, True, Nothing, -1)

            For z = 0 To DGMain.GetSelectedCells.Count - 1
                Dim item As GridCellInfo = DGMain.GetSelectedCells.Item(z)

                ' The first column of the row's data holds the person number. The column's
                ' MappingName is the day in "ddMMyyyy" form, so ParseExact throws for any column
                ' whose name does not match that pattern.
                Dim strperid As String = CType(item.RowData, DataRowView).Row.ItemArray(0)
                Dim datdate As Date = DateTime.ParseExact(item.Column.MappingName, "ddMMyyyy", CultureInfo.InvariantCulture)


                ' The table starts out empty rather than Nothing. In the branch that assigns
                ' nothing to it, and for any other object ID, the result loop therefore runs zero
                ' times.
                Dim dtBuchung As New DataTable

                Select Case lngActDBObjectID
                    Case 77
                        ' Tag holds the absence ID, booked for this day as BuchungFortschreiben books
                        ' it. The procedure returns no rows, so the grid is reloaded after the loop.
                        Using cmd As New SqlCommand("EXECUTE [dbo].[Planer_PP_Buchen] @PARstrPersNr = @PARstrPersNr, @PARlngClientID = @PARlngClientID,
                        @PARlngFehlzeitID = @PARlngFehlzeitID, @PARstrUsername = @PARstrUsername, @PARdateVon = @PARdateVon, @PARdateBis = @PARdateBis", l_objSQLConnection)
                            cmd.Parameters.AddWithValue("@PARstrPersNr", strperid)
                            cmd.Parameters.AddWithValue("@PARlngClientID", lngActClientID)
                            cmd.Parameters.AddWithValue("@PARlngFehlzeitID", lngtypid)
                            cmd.Parameters.AddWithValue("@PARstrUsername", strActUsername)
                            cmd.Parameters.AddWithValue("@PARdateVon", datdate)
                            cmd.Parameters.AddWithValue("@PARdateBis", datdate)
                            cmd.ExecuteNonQuery()
                        End Using
                    Case 121
                        ' Text values are built into the statement with single quotes doubled. The
                        ' admin flag is passed through so the procedure can skip its checks.
                        dtBuchung = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[AZ_Buchung] @intClientID = " & lngActClientID & ",
                        @intYear=" & Me.lngYear & ",
                        @strPerNr='" & Replace(strperid, "'", "''") & "',
                        @datvonDatum = '" & Functions.FormatDateToSQLDate(datdate) & "',
                        @datbisDatum = '" & Functions.FormatDateToSQLDate(datdate) & "',
                        @intTypID = " & lngtypid & ",
                        @intUserID = " & lngActUserID & ",
                        @boolAdminMode = " & boolAdminMode, l_objSQLConnection, 0)
                        If lstdoneuserids.Contains(strperid) = False Then
                            lstdoneuserids.Add(strperid)
                        End If
                    Case 130
                        ' This is the same call shape as the branch above, without the admin flag.
                        dtBuchung = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[RAZ_Buchung] @intClientID = " & lngActClientID & ",
                        @intYear=" & Me.lngYear & ",
                        @strPerNr='" & Replace(strperid, "'", "''") & "',
                        @datvonDatum = '" & Functions.FormatDateToSQLDate(datdate) & "',
                        @datbisDatum = '" & Functions.FormatDateToSQLDate(datdate) & "',
                        @intTypID = " & lngtypid & ",
                        @intUserID = " & lngActUserID, l_objSQLConnection, 0)
                End Select

                If IsNothing(dtBuchung) = False Then
                    For i = 0 To dtBuchung.Rows.Count - 1
                        ' Column 8 of a result row decides the path: 0 means the booking
                        ' succeeded, and any other value sends the row to the error branch below.
                        If dtBuchung.Rows.Item(i).ItemArray(8) = 0 Then
                            Dim lngBuchungID As Long = dtBuchung.Rows.Item(i).ItemArray(0)
                            ' The cached list stores result columns 1, 2, 3, 4, 5 and 6 first,
                            ' with "0", empty text or "#404040" used when a value is DBNull. It
                            ' then stores the object ID, "0", and columns 9 and 10. Slot 3
                            ' therefore holds result column 4, which is the text shown in the
                            ' cell.
                            If Me.DicBuchungen.ContainsKey(lngBuchungID) = False Then
                                Dim lststr As New List(Of String)
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(1).ToString)
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(2)), dtBuchung.Rows.Item(i).ItemArray(2).ToString, "0"))
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(3).ToString)
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(4)), dtBuchung.Rows.Item(i).ItemArray(4).ToString, ""))
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(5)), dtBuchung.Rows.Item(i).ItemArray(5).ToString, ""))
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(6)), dtBuchung.Rows.Item(i).ItemArray(6).ToString, "#404040"))
                                lststr.Add(lngActDBObjectID.ToString)
                                lststr.Add(0)
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(9)), dtBuchung.Rows.Item(i).ItemArray(9).ToString, ""))
                                lststr.Add(If(Not IsDBNull(dtBuchung.Rows.Item(i).ItemArray(10)), dtBuchung.Rows.Item(i).ItemArray(10).ToString, ""))
                                Me.DicBuchungen.Add(lngBuchungID, lststr)

                                ' Person names are looked up once per key found in result column 2
                                ' and kept in DicPersonal. Later rows for the same person reuse
                                ' that entry.
                                If Me.DicPersonal.ContainsKey(dtBuchung.Rows.Item(i).ItemArray(2)) = False Then
                                    Me.DicPersonal.Add(dtBuchung.Rows.Item(i).ItemArray(2), GetValues.GetPersName(dtBuchung.Rows.Item(i).ItemArray(2), Me.lngYear, lngActClientID, l_objSQLConnection))
                                End If

                            End If

                            ' The first ten characters of the date text, with the dots removed,
                            ' turn "dd.MM.yyyy…" into "ddMMyyyy". That matches the column names
                            ' parsed above, so GetColumnIndex can find the day.
                            Dim str = Replace(Left(dtBuchung.Rows.Item(i).ItemArray(1).ToString, 10), ".", "")
                            Dim intcol As Int32 = GetColumnIndex(str)
                            Dim introw As Int32 = GetRowIndex_ByPersNr(strperid)

                            ' If either lookup fails, the user sees a message for that result row
                            ' and the row is skipped. The remaining rows and cells are still
                            ' processed.
                            If intcol = -1 Or introw = -1 Then
                                MsgBox("Fehler, ID nicht gefunden")
                                Continue For
                            End If

                            If Me.DicBuchungen.ContainsKey(lngBuchungID) = True Then
                                Dim strspace = GetSpace(Me.DicBuchungen.Item(lngBuchungID).Item(3))
                                ' The day index is shifted by DicSpalten.Count minus
                                ' lstFixColumns.Count. For example, with 40 and 3 entries, day
                                ' index 5 writes to table column 42. The cell text is padding, the
                                ' display text, eight spaces, then "|" and the booking ID.
                                Me.Planer_DT_Grid.Rows(introw)((intcol) + (DicSpalten.Count - Me.lstFixColumns.Count)) = strspace & Me.DicBuchungen.Item(lngBuchungID).Item(3) & "        " & "|" & lngBuchungID

                                ' The key combines the part of the column name before "|" with the
                                ' row's first value, which is the person number.
                                Dim strdicname = Split(Me.Planer_DT_Grid.Columns(intcol + (DicSpalten.Count - Me.lstFixColumns.Count)).ColumnName, "|")(0) & "_" & Me.Planer_DT_Grid.Rows(introw).Item(0)
                                SetBirthdayOrJubileeAfterBooking(strdicname, introw, (intcol) + (DicSpalten.Count - Me.lstFixColumns.Count), False)
                            End If

                        Else
                            ' Setting this flag makes the code after the loop open the info area
                            ' and the error tab.
                            boolError = True

                            Dim str = Replace(Left(dtBuchung.Rows(i).ItemArray(1), 10), ".", "")
                            Dim lngID As Long = dtBuchung.Rows(i).ItemArray(0)

                            Dim intcol As Int32 = GetColumnIndex(str)
                            ' Unlike the success path, the row is located by the person number
                            ' returned in result column 2, not by the selected cell's person.
                            Dim introw As Int32 = GetRowIndex_ByPersNr(dtBuchung.Rows(i).ItemArray(2))

                            If intcol = -1 Or introw = -1 Then
                                MsgBox("Fehler, ID nicht gefunden")
                                Continue For
                            End If

                            ' Error cells carry two pipes and the suffix "-99", which sets them
                            ' apart from success cells that have only one pipe.
                            Me.Planer_DT_Grid.Rows(introw)((intcol) + (DicSpalten.Count - Me.lstFixColumns.Count)) = "   X      |" & lngID & "|-99"

                            If Me.DicBuchungen.ContainsKey(lngID) = True Then
                                ' An existing cache entry keeps its other slots. Slots 3 and 4 are
                                ' overwritten with result columns 10 and 9, so the cell shows what
                                ' the error path returned.
                                Me.DicBuchungen.Item(lngID).Item(3) = dtBuchung.Rows(i).ItemArray(10)
                                Me.DicBuchungen.Item(lngID).Item(4) = dtBuchung.Rows(i).ItemArray(9)
                            Else
                                Dim lststr As New List(Of String)
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(1).ToString)
                                lststr.Add(If(dtBuchung.Rows.Item(i).ItemArray(2) IsNot Nothing, dtBuchung.Rows.Item(i).ItemArray(2).ToString, "0"))
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(3).ToString)
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(10))
                                lststr.Add(dtBuchung.Rows.Item(i).ItemArray(9))
                                lststr.Add("")
                                lststr.Add("")
                                lststr.Add(0)
                                lststr.Add("")
                                lststr.Add("")
                                Me.DicBuchungen.Add(lngID, lststr)
                            End If

                        End If

                    Next


                End If

            Next

            If lngActDBObjectID = 77 Then RefreshGrid()

            ' Only the first non-empty CheckRAZ text is shown, because the loop exits after one
            ' message.
            For i = 0 To lstdoneuserids.Count - 1
                Dim str As String = CheckRAZ(lstdoneuserids(i))
                If Len(str) > 0 Then
                    Await ShowMessageBox(CurrentWindow, "Hinweis", str, "Ok", "", "", "", 0)
                    Exit For
                End If
            Next

            ' Selection and info panels are refreshed only after all cells are booked, so they
            ' reflect every change at once.
            GetSelectedIDs()
            SetInfo()

            If boolError = True Then

                If cb_Info.IsChecked <> True Then
                    cb_Info.IsChecked = True
                End If

                Me.TabControl_More.SelectedIndex = 1

                SetErrors()
            End If

        End Using
        SetLoading(False, "")
    End Sub


    ''' <summary>
    ''' Removes the tblPlanerError rows for the current user and the current filter criterion. The
    ''' delete runs on a worker thread, and because the Await sits inside the Using block, the
    ''' connection stays open until the delete finishes. As an Async Sub, it cannot be awaited by
    ''' its callers.
    ''' </summary>
    Private Async Sub DeletePlanerError()
        Using l_objSQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                                            strActDatabase,
                                            strActSQLUser,
                                            strActSQLPassword, 5, True, True, Nothing, -1)

            Await Task.Run(Sub()
                               SQL.ExecuteSQLString("DELETE FROM tblPlanerError WHERE UserID=" & lngActUserID & " AND PlanerArt='" & Replace(Me.strVWBuchungenFilterKriterium, "'", "''") & "'", l_objSQLConnection, 0, Nothing)

                           End Sub)

        End Using
    End Sub

End Class
