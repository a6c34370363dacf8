' Deletes the bookings under the planner grid's selected cells once the user confirms. For some
' database objects it calls a stored procedure for each selected data cell, then updates the
' in-memory table and the booking dictionary to match. The clicked menu item's header decides
' whether a call covers only the cell's own day or everything from that day onward. The current
' database object ID picks which procedure is called, if any. The view's sort, row filter and
' scroll position are saved before the loop and restored in Finally, so the grid returns to where
' the user was even when the method exits early or throws.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Forms
Imports KeyEventArgs = System.Windows.Input.KeyEventArgs
Imports Clipboard = System.Windows.Clipboard
Imports System.Windows
Imports Syncfusion.Data
Imports LiveCharts.Wpf.Charts.Base
Imports MahApps.Metro.Controls

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Serves as the delete menu handler and can also be called with a Nothing sender, which is
    ''' treated like the "Markierte Buchungen löschen" item. In read-only mode it returns before any
    ''' prompt is shown.
    ''' </summary>
    Private Async Sub DeleteBuchung(sender As Object, e As RoutedEventArgs)
        If Me.boolReadOnly = True Then Exit Sub
        Dim lngErrCount As Long

        If IsNothing(sender) = False Then
            ' A non-Nothing sender must be a MenuItem. Any other header has the form "Modell ab X
            ' löschen", and the two Replace calls strip it down to X for the prompt text.
            Dim strMenuHeader As String = CStr(CType(sender, System.Windows.Controls.MenuItem).Header)
            If strMenuHeader = "Markierte Buchungen löschen" Then
                If Await ShowMessageBox(CurrentWindow, "Buchungen löschen", "Möchten Sie die markierten Buchungen wirklich löschen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
            Else
                If Await ShowMessageBox(CurrentWindow, "Buchungen löschen", "Möchten Sie das Modell ab dem " & Replace(Replace(strMenuHeader, "Modell ab ", ""), " löschen", "") & " wirklich löschen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
            End If
        Else
            If Await ShowMessageBox(CurrentWindow, "Buchungen löschen", "Möchten Sie die markierten Buchungen wirklich löschen?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If

        ' A second confirmation in admin mode. The same flag is passed to AZ_Buchung.
        If boolAdminMode = True Then
            If Await ShowMessageBox(CurrentWindow, "Admin-Modus aktiv", "Der Admin-Modus ist aktiviert." & vbNewLine & "Bei dieser Buchung werden keine Plausibilisierungen berücksichtigt." & vbNewLine & "Möchten Sie fortfahren?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        End If

        Dim boolRefreshGrid As Boolean = False
        Dim boolSetInfo As Boolean = False
        Dim strErrorMsg As String = ""
        ' Sort and filter are cleared so the row index resolved from the grid lines up with
        ' Planer_DT_Grid.Rows, which is indexed directly further down. Both are put back in
        ' Finally.
        Dim strActSort As String = Me.Planer_DT_Grid.DefaultView.Sort
        Me.Planer_DT_Grid.DefaultView.Sort = ""
        Dim strActFilter As String = Me.Planer_DT_Grid.DefaultView.RowFilter
        Me.Planer_DT_Grid.DefaultView.RowFilter = ""

        ' The loading overlay appears only for more than five selected cells, but Finally always
        ' hides it again.
        If Me.DGMain.GetSelectedCells.Count > 5 Then
            Me.SetLoading(True, "Buchungen werden gelöscht...")
        End If

        ' Scroll offsets are captured here so Finally can return the user to the same spot after
        ' the view is re-sorted or the grid is refreshed.
        Dim mydgMain_HorizontalOffset As Double = Me.DGMain_ScrollView.HorizontalOffset
        Dim mydgMain_VerticalOffset As Double = Me.DGMain_ScrollView.VerticalOffset

        Try
        ' One connection is shared by every procedure call in the loop and is disposed when the
        ' Using block ends.
        Using actCon As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser,
                                                         strActSQLPassword, 5, True, True, Nothing, -1)

            ' Header and other non-data cells in the selection are skipped by the IsDataRowCell
            ' check.
            For m As Integer = 0 To Me.DGMain.GetSelectedCells.Count - 1
                Dim myCell As GridCellInfo = Me.DGMain.GetSelectedCells(m)
                If myCell.IsDataRowCell = True Then
                    ' The row's first column holds the personnel number that is sent as @strPerNr.
                    Dim strPercnr As String =
                            CType(CType(Me.DGMain.GetSelectedCells(m).RowData, DataRowView).Row.ItemArray(0), String)
                    Dim myRowIndex As Integer = GridIndexResolver.ResolveToRowIndex(Me.DGMain, myCell.RowData)
                    Dim myColIndex As Integer = Me.DGMain.Columns.IndexOf(myCell.Column)
                    Dim intVisibleColumnIndex As Integer =
                            GridIndexResolver.ResolveToGridVisibleColumnIndex(Me.DGMain, myColIndex)
                    Dim myValue As Object =
                            Me.DGMain.View.GetPropertyAccessProvider().GetValue(myCell.RowData,
                                                                                CType(myCell.Column, GridColumnBase).
                                                                                    MappingName)
                    ' Each selected data cell is expected to sit in a day column whose MappingName
                    ' is an eight-digit ddMMyyyy date. Any other name throws a FormatException,
                    ' which ends the loop and runs Finally.
                    Dim myDate As Date = Date.ParseExact(CType(myCell.Column, GridColumnBase).
                                MappingName, "ddMMyyyy", CultureInfo.InvariantCulture)

                    Dim myTable As New DataTable

                    ' These three are filled only from the first result row. A refresh value of 0
                    ' means the booking is removed locally; any other value keeps it and marks the
                    ' cell.
                    Dim mybytRefreshDBNotification As Byte = 0
                    Dim mystrownerID As String = ""
                    Dim mystredittype As String = ""

                    ' Objects 77, 120, 122 and any unlisted ID make no database call. With the
                    ' refresh value left at 0, the cell and its dictionary entry are still cleared
                    ' below.
                    Select Case lngActDBObjectID
                        Case 77 'Sozialstationen
                        Case 101 'Planung
                            ' Object 101 blocks deletion and leaves the method at the first data
                            ' cell; Finally restores the view.
                            Await ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Das Löschen ist hier nicht möglich", "Ok", "", "", "", 0)
                            Exit Sub
                        Case 120
                        Case 121

                            Dim strMenuHeader As String = ""
                            If IsNothing(sender) Then
                                strMenuHeader = "Markierte Buchungen löschen"
                            Else
                                ' Late-bound access to the header, so sender must expose a Header
                                ' property.
                                strMenuHeader = CType(sender.header, String)
                            End If
                            ' For the marked-bookings item, von and bis are the same day, so only
                            ' that day is deleted. The other branch passes bis as NULL and sets
                            ' boolSetInfo, which switches the end of the method to a full grid
                            ' refresh.
                            If strMenuHeader = "Markierte Buchungen löschen" Then

                                ' Apostrophes in the personnel number are doubled before it is
                                ' placed inside the quoted SQL literal.
                                myTable = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[AZ_Buchung] @intClientID = " & lngActClientID & ",
                                @intYear=" & Me.lngYear & ",
                                @strPerNr='" & Replace(strPercnr, "'", "''") & "',
                                @intboolDelete=" & 1 & ",
                                @datvonDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @datbisDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @intUserID = " & lngActUserID & ",
                                @boolAdminMode = " & boolAdminMode,
                                                                 actCon, 0)
                            Else
                                boolSetInfo = True
                                myTable = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[AZ_Buchung] @intClientID = " & lngActClientID & ",
                                @intYear=" & Me.lngYear & ",
                                @strPerNr='" & Replace(strPercnr, "'", "''") & "',
                                @intboolDelete=" & 1 & ",
                                @datvonDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @datbisDatum = NULL,
                                @intUserID = " & lngActUserID & ",
                                @boolAdminMode = " & boolAdminMode,
                                                                 actCon, 0)

                                ' Only the open-ended delete checks for errors. A first row whose
                                ' column 10 reads "error" adds the number of returned rows to
                                ' lngErrCount and builds the message. For example, three rows
                                ' returned gives a count of 3.
                                If IsNothing(myTable) = False Then
                                    For i As Integer = 0 To myTable.Rows.Count - 1
                                        If myTable.Rows(i).ItemArray(10) = "error" Then
                                            lngErrCount += myTable.Rows.Count
                                            strErrorMsg = "Es konnten nicht alle Buchungen gelöscht werden." & vbNewLine &
                                                          "Bei " & lngErrCount & " Buchungen konnte der Löschvorgang nicht durchgeführt werden."
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            ' Columns 8, 9 and 10 of the first result row hold the refresh flag,
                            ' the owner ID and the edit type.
                            If IsNothing(myTable) = False Then
                                If myTable.Rows.Count > 0 Then
                                    mybytRefreshDBNotification = myTable.Rows(0).ItemArray(8)
                                    mystrownerID = myTable.Rows(0).ItemArray(9)
                                    mystredittype = myTable.Rows(0).ItemArray(10)
                                End If
                            End If
                        Case 122

                        Case 130 'Rufbereitschaft
                            Dim strMenuHeader As String = ""
                            If IsNothing(sender) Then
                                strMenuHeader = "Markierte Buchungen löschen"
                            Else
                                strMenuHeader = CType(sender.header, String)
                            End If
                            If strMenuHeader = "Markierte Buchungen löschen" Then

                                ' RAZ_Buchung takes the same arguments as AZ_Buchung except for
                                ' the admin-mode flag.
                                myTable = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[RAZ_Buchung] @intClientID = " & lngActClientID & ",
                                @intYear=" & Me.lngYear & ",
                                @strPerNr='" & Replace(strPercnr, "'", "''") & "',
                                @intboolDelete=" & 1 & ",
                                @datvonDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @datbisDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @intUserID = " & lngActUserID,
                                                                 actCon, 0)
                            Else
                                boolSetInfo = True
                                myTable = SQL.GetValuesFromSQLDT("EXECUTE [dbo].[RAZ_Buchung] @intClientID = " & lngActClientID & ",
                                @intYear=" & Me.lngYear & ",
                                @strPerNr='" & Replace(strPercnr, "'", "''") & "',
                                @intboolDelete=" & 1 & ",
                                @datvonDatum = '" & FormatDateToSQLDate(myDate) & "',
                                @datbisDatum = NULL,
                                @intUserID = " & lngActUserID,
                                                                 actCon, 0)
                                ' Same error tally as for object 121, again only for the
                                ' open-ended delete.
                                If IsNothing(myTable) = False Then
                                    For i As Integer = 0 To myTable.Rows.Count - 1
                                        If myTable.Rows(i).ItemArray(10) = "error" Then
                                            lngErrCount += myTable.Rows.Count
                                            strErrorMsg = "Es konnten nicht alle Buchungen gelöscht werden." & vbNewLine &
                                                          "Bei " & lngErrCount & " Buchungen konnte der Löschvorgang nicht durchgeführt werden."
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            If IsNothing(myTable) = False Then
                                If myTable.Rows.Count > 0 Then
                                    mybytRefreshDBNotification = myTable.Rows(0).ItemArray(8)
                                    mystrownerID = myTable.Rows(0).ItemArray(9)
                                    mystredittype = myTable.Rows(0).ItemArray(10)
                                End If
                            End If

                        Case Else
                    End Select

                    ' Empty cells need no local update. A booked cell's value is pipe-separated,
                    ' with the DicBuchungen key in segment 1.
                    If Len(myValue.ToString) <> 0 Then
                        If mybytRefreshDBNotification = 0 Then
                            If Len(myValue.ToString) > 0 Then
                                Dim lstbookinginformation As List(Of String) = Nothing
                                ' The cell is cleared only when its key is still present in
                                ' DicBuchungen.
                                If Me.DicBuchungen.TryGetValue(Split(myValue, "|")(1), lstbookinginformation) Then
                                    Me.DicBuchungen.Remove(Split(myValue, "|")(1))

                                    ' The table row is the grid row minus 3. The table column is
                                    ' the grid column plus the difference between DicSpalten and
                                    ' lstFixColumns. For example, with 10 and 3 entries, grid
                                    ' column 5 becomes table column 12.
                                    Me.Planer_DT_Grid.Rows(myRowIndex - 3).Item(myColIndex + (DicSpalten.Count - Me.lstFixColumns.Count)) = ""
                                    Try
                                        ' The combobox key joins the column name's first pipe
                                        ' segment with the row's first item. Any exception thrown
                                        ' while restoring the birthday or jubilee marker is
                                        ' swallowed, so the delete continues.
                                        Dim mystrComboboxContent As String =
                                        Split(Me.Planer_DT_Grid.Columns(myColIndex + (DicSpalten.Count - Me.lstFixColumns.Count)).ColumnName, "|")(0) & "_" & Me.Planer_DT_Grid.Rows(myRowIndex - 3).Item(0)
                                        Me.SetBirthdayOrJubileeAfterBooking(mystrComboboxContent, myRowIndex - 3, myColIndex + (DicSpalten.Count - Me.lstFixColumns.Count), False)

                                    Catch
                                    End Try
                                End If
                            End If
                        Else
                            ' When the procedure asks for a refresh, the booking stays in the
                            ' dictionary. The cell is rewritten with an X marker, the key and -99,
                            ' and entry slots 3 and 4 receive the edit type and owner ID.
                            Dim myDictionaryKey As Long = Split(myValue, "|")(1)

                            boolRefreshGrid = True
                            Me.Planer_DT_Grid.Rows(myRowIndex - 3).Item(myColIndex + (DicSpalten.Count - Me.lstFixColumns.Count)) = "   X      |" & myDictionaryKey & "|-99"
                            Me.DicBuchungen.Item(myDictionaryKey)(3) = mystredittype
                            Me.DicBuchungen.Item(myDictionaryKey)(4) = mystrownerID
                        End If
                    End If
                End If
            Next

            ' After an open-ended delete, the whole grid is reloaded and strErrorMsg is shown.
            If boolSetInfo = True Then
                Me.RefreshGrid()
                Await ShowMessageBox(CurrentWindow, "Hinweis", strErrorMsg, "Ok", "", "", "", 0)
            Else
                ' Otherwise the selection and info panel are re-read. If any cell was marked, the
                ' info checkbox is switched on and the second tab opens with SetErrors.
                GetSelectedIDs()
                SetInfo()
                If boolRefreshGrid = True Then
                    If Me.cb_Info.IsChecked = False Then
                        Me.cb_Info.IsChecked = True
                    End If

                    Me.TabControl_More.SelectedIndex = 1
                    Me.SetErrors()
                End If
            End If
        End Using

        Finally
        ' Finally runs on success, on an exception and on the early Exit Sub for object 101.
        Me.Planer_DT_Grid.DefaultView.Sort = strActSort
        Me.Planer_DT_Grid.DefaultView.RowFilter = strActFilter

        ' The scroll position is restored after sort and filter, so it is applied to the final row
        ' order.
        Me.DGMain_ScrollView.ScrollToHorizontalOffset(mydgMain_HorizontalOffset)
        Me.DGMain_ScrollView.ScrollToVerticalOffset(mydgMain_VerticalOffset)

        Me.SetLoading(False, "")
        End Try
    End Sub

End Class
