' Filters the grid's data rows by text typed into the search row just above intFirstRowINdex.
' cellChanges stores the current text editor in boxValue, so each KeyUp in it runs Search. Search
' copies the data rows into a typed DataTable and turns each filled search cell into a condition
' for DataTable.Select. It then shows only rows whose first-column value matches a result and
' refreshes the missing-person count.
Imports System.Data
Module Suche
    ''' <summary>
    ''' Declared WithEvents so that assigning it in cellChanges moves Search's KeyUp handler to the
    ''' current editing control.
    ''' </summary>
    Dim WithEvents boxValue As New DataGridViewTextBoxEditingControl
    Sub cellChanges(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        boxValue = CType(e.Control, DataGridViewTextBoxEditingControl)
    End Sub

    ''' <summary>
    ''' An empty filter makes Select return every row, so all data rows stay visible.
    ''' </summary>
    Public strSearchQuery As String
    Public arrayRowSearch As New ArrayList
    Sub Search(sender As Object, e As KeyEventArgs) Handles boxValue.KeyUp
        Dim df As New DataTable
        If intPARGridMode = 8 Then Return
        Personalplaner.lbl_RowHighlight.Visible = False
        For i As Integer = 0 To intFirstColumnIndex - 1
            Dim colName As String = grid.Columns(i).Name
            colName = Replace(colName, " ", "_")

            ' The fifth pipe-separated part of the column name gives the type, so a name ending in
            ' "|Int32" makes a System.Int32 column; a name with fewer than five parts throws here.
            Dim splitColtype() = Split(grid.Columns(i).Name, "|")
            colName = Replace(colName, "|", "_")
            df.Columns.Add(colName)
            df.Columns(colName).DataType = Type.GetType("System." & splitColtype(4))
        Next
        Dim dr As DataRow
        For y As Integer = intFirstRowINdex To intLastRowINdex - 1
            dr = df.NewRow

            For yz As Integer = 0 To intFirstColumnIndex - 1

                Try
                    ' A value the column type rejects is stored as an empty value.
                    dr(yz) = grid.Rows(y).Cells(yz).Value
                Catch ex As Exception
                    dr(yz) = DBNull.Value
                End Try
            Next
            df.Rows.Add(dr)
        Next

        strSearchQuery = ""
        For i As Integer = 0 To intFirstColumnIndex - 1
            Dim cellValue As String = grid(i, intFirstRowINdex - 1).EditedFormattedValue

            ' HeaderText gets the same replacements as the Name-based column names; if the two
            ' differ, Select throws and every row is hidden.
            Dim colName As String = grid.Columns(i).HeaderText
            colName = Replace(colName, " ", "_")
            colName = Replace(colName, "|", "_")
            If cellValue.Length > 0 Then

                If Not cellValue = "Suche..." Then
                    grid(i, intFirstRowINdex - 1).Style.BackColor = colorCynerenOrangeL
                    Dim strCond As String = ""
                    ' Single-character text, or text without <, > or =, becomes a substring match,
                    ' e.g. "ab" gives Convert(Col, System.String) Like '%ab%'.
                    If cellValue.Length > 1 Then
                        If cellValue.Contains("<") Or cellValue.Contains(">") Or cellValue.Contains("=") Then
                            ' "<>ab" becomes NOT LIKE '%ab%'; a bare "<>" adds no condition but
                            ' leaves the cell highlighted.
                            If cellValue.Contains("<>") Then
                                If cellValue.Length > 2 Then
                                    If IsNumeric(cellValue) Then
                                        strCond = colName & cellValue
                                    Else
                                        strCond = "Convert(" & colName & ", System.String) NOT LIKE '%" & cellValue.Replace("<>", "").Replace("'", "''") & "%'"
                                    End If
                                End If
                            Else
                                ' Other operator text is appended to the column name, so ">5" on
                                ' column Age gives Age>5.
                                strCond = colName & cellValue
                            End If
                        Else
                            strCond = "Convert(" & colName & ", System.String) Like '%" & cellValue.Replace("'", "''") & "%'"
                        End If
                    Else
                        strCond = "Convert(" & colName & ", System.String) Like '%" & cellValue.Replace("'", "''") & "%'"
                    End If
                    ' Conditions after the first are joined with " AND ".
                    If strCond <> "" Then
                        strSearchQuery = If(strSearchQuery = "", strCond, strSearchQuery & " AND " & strCond)
                    End If
                End If
            Else
                grid(i, intFirstRowINdex - 1).Style.BackColor = colorDefault
            End If

        Next

        arrayRowSearch.Clear()
        Try
            ' An expression Select cannot parse throws; the empty catch leaves arrayRowSearch
            ' empty, so the branch below hides all data rows.
            Dim filtered() As DataRow = df.Select(strSearchQuery)

            For i As Integer = 0 To filtered.Count - 1
                Dim arr As Array = filtered(i).ItemArray
                ' Each match resets visibility for every row to the end, so only the last match's
                ' rows survive this loop. The loop below re-shows all collected rows.
                For ii As Integer = intFirstRowINdex To grid.Rows.Count - 1


                    If grid.Rows(ii).Cells(0).Value.Equals(arr(0)) Then
                        arrayRowSearch.Add(ii)
                        grid.Rows(ii).Visible = True
                    Else
                        grid.Rows(ii).Visible = False
                    End If
                Next

            Next
        Catch ex As Exception
        End Try

        If arrayRowSearch.Count = 0 Then
            For i As Long = intFirstRowINdex To intLastRowINdex - 1
                grid.Rows(i).Visible = False
            Next
        Else

            For Each z As Integer In arrayRowSearch
                grid.Rows(z).Visible = True
            Next

        End If
        LoadGrid_Personalplaner.showMissingPersonCount()
    End Sub

End Module
