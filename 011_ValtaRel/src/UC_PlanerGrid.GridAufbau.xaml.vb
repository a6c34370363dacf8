' Builds the planner grid for the active object. The second planner table's columns are copied
' into the first planner table, LoadData fills that table with display text, and then one grid
' column is made per visible table column. Date columns become fixed-width day columns:
' GetHeaderStyle and GetCellStyle style them, and they are grouped under two stacked header rows,
' one by holiday text and one by calendar week. Non-date columns become frozen columns, each with
' a search box in SPSearchFields. BuildGrid resets lstSearchFields, lstFixColumns,
' intActColumnIndex and intFixColumnWidths before filling them again. SetSpaltenReihenfolge
' reorders leading non-date columns by their position among the DicSpalten keys.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports ClosedXML.Excel
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Controls.Primitives

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

#Region "Definitions"

#End Region

#Region "Sub's - Functions"

    ''' <summary>
    ''' Both planner tables are looked up by lngActDBObjectID. SetLoading(False) runs after the Try
    ''' block, so it runs whether building succeeds or fails.
    ''' </summary>
    Public Sub BuildGrid(lngDBObjectID As Long)

        Dim lngCount As Long

        Try
            lstSearchFields.Clear()
            lstFixColumns.Clear()
            DeletePlanerError()
            ' Column changes are batched while suspended. Resume is called at the end of the Try
            ' and again in the Catch, so the grid is not left suspended after an error.
            DGMain.Columns.Suspend()

            Dim DT_Grid2 As DataTable = Planer_ViewModel.DicPlanerDT_2.Item(lngActDBObjectID)
            Planer_DT_Grid2 = DT_Grid2
            Planer_DT_Grid = Planer_ViewModel.DicPlanerDT_1.Item(lngActDBObjectID)
            ' The first table is emptied and rebuilt with the second table's column names. Columns
            ' added by name alone hold strings, which lets LoadData store formatted text in them.
            Planer_DT_Grid.Rows.Clear()
            Planer_DT_Grid.Columns.Clear()

            For i = 0 To DT_Grid2.Columns.Count - 1
                Planer_DT_Grid.Columns.Add(DT_Grid2.Columns(i).ColumnName)
            Next

            ReLoadCache()
            ' LoadData runs after the column copy because it fills cells by column index.
            LoadData(DT_Grid2)
            SetFlexiLabelAnzahl(Nothing, Planer_DT_Grid)


            Dim strStackedHeaderText = ""
            Dim strStackedColText = ""
            ' Starting at 1 means a first date column in week 1 just opens the week run. A first
            ' date column in any other week gets a header of its own and then also opens the next
            ' run.
            Dim lngLastKW As Long = 1
            Dim strStackedHeaderTextKW = ""
            Dim strStackedColTextKW = ""
            intActColumnIndex = 0
            intFixColumnWidths = 0

            DGMain.Columns.Clear()
            SPSearchFields.Children.Clear()

            SHR_Holidays.StackedColumns.Clear()
            SHR_KW.StackedColumns.Clear()

            For col = 0 To Planer_DT_Grid.Columns.Count - 1

                Dim c0 As String     'Columnname without date

                ' For object 120 the full column name is kept. Otherwise only the part before "|"
                ' is used, so a "dd.MM.yyyy|text" name becomes the plain date.
                If lngActDBObjectID = 120 Then
                    c0 = Planer_DT_Grid.Columns(col).ColumnName
                Else
                    c0 = Split(Planer_DT_Grid.Columns(col).ColumnName, "|")(0)     ' Datum Beschreibung Spaltenname
                End If

                ' AndAlso binds tighter than OrElse. Date columns are always shown. Other columns
                ' are shown only when their DicSpalten flag is True and either optional fields are
                ' not hidden or the column is "Name". Non-date names must therefore be DicSpalten
                ' keys.
                If IsDate(Split(c0, "|")(0)) OrElse Not (boolDontShowOptionalFields And c0 <> "Name") AndAlso DicSpalten.Item(c0) = True Then        '############### Ist eine optionale Spalte
                    Dim newColumn As New GridTextColumn
                    If IsDate(Split(c0, "|")(0)) Then
                        newColumn.AllowSorting = False
                        newColumn.AllowFiltering = False
                        newColumn.AllowResizing = False
                        newColumn.Width = Sizes_ColFlexWidth
                        ' Removing the dots turns "dd.MM.yyyy" into the numeric "ddMMyyyy" form
                        ' that the style functions parse. A name that still contains "|" is not
                        ' numeric, so it gets no style.
                        newColumn.HeaderStyle = GetHeaderStyle(Replace(c0, ".", ""))
                        newColumn.CellStyle = GetCellStyle(Replace(c0, ".", ""))
                        ' Date columns with no DicDates entry get no mapping, header text or
                        ' stacked group.
                        If DicDates.ContainsKey(CDate(Split(c0, "|")(0))) Then

                            Planer_DT_Grid.Columns(col).ColumnName = Replace(c0, ".", "")        ' elimination of "." for using rightclick menu
                            newColumn.DisplayBinding = New System.Windows.Data.Binding(Replace(c0, ".", ""))
                            newColumn.MappingName = Planer_DT_Grid.Columns(col).ColumnName

                            Dim strKW = DicDates(CDate(Split(c0, "|")(0)))(0)
                            Dim strDayWeek = DicDates(CDate(Split(c0, "|")(0)))(1)
                            Dim strJahresday = DicDates(CDate(Split(c0, "|")(0)))(3)
                            Dim strDayWeekLong = DicDates(CDate(Split(c0, "|")(0)))(6)
                            Dim strFeiertagAktuellerTag = ""
                            If DicHolidays.ContainsKey(CDate(Split(c0, "|")(0))) Then
                                strFeiertagAktuellerTag = DicHolidays(CDate(Split(c0, "|")(0)))
                            End If

                            ' Consecutive columns with the same holiday text (empty for ordinary
                            ' days) are collected as a comma list. When the text changes, the
                            ' previous run is added with its trailing comma cut off. For example,
                            ' three plain days, one holiday and two plain days give groups of 3, 1
                            ' and then an open run of 2.
                            If strStackedHeaderText <> strFeiertagAktuellerTag Then
                                If Len(strStackedColText) > 0 Then
                                    Dim C1 As New StackedColumn With {.HeaderText = strStackedHeaderText, .ChildColumns = Microsoft.VisualBasic.Left(strStackedColText, Len(strStackedColText) - 1)}
                                    SHR_Holidays.StackedColumns.Add(C1)
                                End If
                                strStackedHeaderText = strFeiertagAktuellerTag
                                strStackedColText = newColumn.MappingName & ","
                            Else
                                strStackedColText &= newColumn.MappingName & ","
                            End If

                            ' When the week value changes, the collected columns become one "KW n"
                            ' header for the previous week. Its second line comes from entry 6 of
                            ' the column that starts the new week, and that column then opens the
                            ' new run.
                            If lngLastKW <> strKW Then
                                Dim C2 As StackedColumn
                                If Len(strStackedColTextKW) = 0 Then      ' Spalte vor dem Jahr
                                    C2 = New StackedColumn With {.HeaderText = "KW " & strKW & vbCrLf & strDayWeekLong, .ChildColumns = newColumn.MappingName}
                                Else
                                    C2 = New StackedColumn With {.HeaderText = "KW " & lngLastKW & vbCrLf & strDayWeekLong, .ChildColumns = Microsoft.VisualBasic.Left(strStackedColTextKW, Len(strStackedColTextKW) - 1)}
                                End If
                                SHR_KW.StackedColumns.Add(C2)
                                lngLastKW = strKW
                                strStackedColTextKW = newColumn.MappingName & ","
                            Else
                                strStackedColTextKW &= newColumn.MappingName & ","
                            End If

                            ' The stored index is col, the position in Planer_DT_Grid.
                            If CDate(Split(c0, "|")(0)).ToShortDateString = Now.ToShortDateString Then intActColumnIndex = col

                            ' The header shows the weekday value and then the first six characters
                            ' of c0, which is "dd.MM." for a dd.MM.yyyy name.
                            newColumn.HeaderText = strDayWeek & vbCrLf & Microsoft.VisualBasic.Left(c0, 6)
                        End If
                    Else
                        newColumn.HeaderStyle = Planer_Header_Fix
                        newColumn.AllowResizing = True

                        ' Fixed Columnsdefinition
                        ' Answeren (Value meist zweiZeilen als Underscore erkannt) 
                        Dim SPSearchFleximain = New UC_TextboxSearchFlexi
                        ' The search control's content must have a TextBox as its first child.
                        Dim TXBSearchFlexi As System.Windows.Controls.TextBox = CType(SPSearchFleximain.Content.children(0), System.Windows.Controls.TextBox)

                        ' Names containing "_" are tagged "|Zahl" and default to width 60. Their
                        ' header is split over two lines, showing only the parts before and after
                        ' the first underscore. Other names are tagged "|Text" and default to 120.
                        ' A DicColumnWidths entry overrides either default.
                        If InStr(c0, "_") > 0 Then
                            TXBSearchFlexi.Tag = c0 + "|Zahl"
                            If DicColumnWidths.ContainsKey(c0) Then
                                TXBSearchFlexi.Width = DicColumnWidths(c0)
                            Else
                                TXBSearchFlexi.Width = 60        ' normale Größe eigentlich nach columnheader
                            End If
                            newColumn.HeaderText = Split(c0, "_")(0) & vbCrLf & Split(c0, "_")(1)
                        Else
                            newColumn.HeaderText = c0
                            TXBSearchFlexi.Tag = c0 + "|Text"
                            If DicColumnWidths.ContainsKey(c0) Then
                                TXBSearchFlexi.Width = DicColumnWidths(c0)
                            Else
                                TXBSearchFlexi.Width = 120        ' normale Größe eigentlich nach columnheader
                            End If
                        End If


                        ' The search box width is also used as the column width, so each box lines
                        ' up above its column.
                        intFixColumnWidths += TXBSearchFlexi.Width
                        SPSearchFields.Children.Add(SPSearchFleximain)
                        AddHandler TXBSearchFlexi.TextChanged, AddressOf TextBox_TextChanged
                        lstSearchFields.Add(TXBSearchFlexi)

                        newColumn.AllowSorting = True
                        newColumn.Width = TXBSearchFlexi.Width
                        newColumn.DisplayBinding = New System.Windows.Data.Binding(c0)       '###############     Muss immer der Spaltenname aus dem Datensatz sein, da es sonsten bei e.binding nicht funktioniert
                        newColumn.MappingName = Planer_DT_Grid.Columns(col).ColumnName
                        newColumn.CellStyle = Planer_CellStyle_Fix
                        CType(newColumn, GridTextColumn).TextTrimming = TextTrimming.WordEllipsis

                        lstFixColumns.Add(newColumn)

                        ' lngCount becomes FrozenColumnCount, which freezes the leftmost lngCount
                        ' grid columns.
                        lngCount += 1

                        ' For objects 121 and 130, strOpenargs is placed into the "Name" search
                        ' box and then cleared, so it is used for one build only. The TextChanged
                        ' handler is already attached, so setting Text triggers it.
                        If Len(strOpenargs) > 0 Then
                            If lngActDBObjectID = 121 Or lngActDBObjectID = 130 Then
                                If c0 = "Name" Then
                                    TXBSearchFlexi.Text = strOpenargs
                                    strOpenargs = ""
                                End If
                            End If
                        End If

                    End If


                    DGMain.Columns.Add(newColumn)
                    ' Each shown column's width is added to intAllColumnWidths.
                    intAllColumnWidths += newColumn.Width
                End If
            Next

            ' The last open holiday run is added here. If no run was collected, an empty
            ' placeholder is added instead.
            If Len(strStackedColText) = 0 Then
                Dim C1 As New StackedColumn With {.HeaderText = "", .ChildColumns = ""}
                SHR_Holidays.StackedColumns.Add(C1)
            Else
                Dim C1 As New StackedColumn With {.HeaderText = strStackedHeaderText, .ChildColumns = Microsoft.VisualBasic.Left(strStackedColText, Len(strStackedColText) - 1)}
                SHR_Holidays.StackedColumns.Add(C1)
            End If

            ' The final week run always gets "Dezember" as its second line. With no date columns
            ' the list is empty, Left receives length -1 and raises an error, and control passes
            ' to the Catch.
            Dim C21 As New StackedColumn With {.HeaderText = "KW " & lngLastKW & vbCrLf & "Dezember", .ChildColumns = Microsoft.VisualBasic.Left(strStackedColTextKW, Len(strStackedColTextKW) - 1)}
            SHR_KW.StackedColumns.Add(C21)

            lstSearchFields(lstSearchFields.Count - 1).width = lstSearchFields(lstSearchFields.Count - 1).width    '###############     wichtigste Zeile, für die Gesamtbreite (letzte Spalte) (Binding auf Datepicker.Allwidth_changed"
            ' Removing and re-adding SPSearchFields moves it to the end of GrMain's children, so
            ' it draws above children added earlier in the same cell.
            GrMain.Children.Remove(SPSearchFields)
            GrMain.Children.Add(SPSearchFields)
            DGMain.FrozenColumnCount = lngCount
            DGMain.Columns.Resume()

            Helpers.GridHelper.RefreshColumns(DGMain)

        Catch ex As Exception
            ' After an error, the columns counted so far are still frozen and the grid is resumed.
            MsgBox(ex.Message)
            DGMain.FrozenColumnCount = lngCount
            DGMain.Columns.Resume()
        End Try

        SetLoading(False, "")
    End Sub

    ''' <summary>
    ''' One row is appended per source row, and cells are addressed with Rows(row). Planer_DT_Grid
    ''' must start empty, as BuildGrid ensures, and have the same column count as DT.
    ''' </summary>
    Public Sub LoadData(Optional DT As DataTable = Nothing)

        If IsNothing(DT) Then DT = Planer_ViewModel.DicPlanerDT_2.Item(lngActDBObjectID)

        For row = 0 To DT.Rows.Count - 1

            Planer_DT_Grid.Rows.Add(Planer_DT_Grid.NewRow)

            For col = 0 To DT.Columns.Count - 1

                ' A numeric value outside the first column is looked up as a booking id. On a
                ' match the cell becomes GetSpace padding, entry 3, eight spaces, then "|" and the
                ' id. For example, id 57 with entry "X" becomes padding & "X" & "        |57".
                If IsNumeric(DT.Rows(row).Item(col)) And col > 0 Then  '######## wenn True handelt es sich um eine Spalte mit Buchungen
                    If DicBuchungen.ContainsKey(CLng(DT.Rows(row).Item(col))) Then
                        Dim strSpaces = GetSpace(DicBuchungen(CLng(DT.Rows(row).Item(col)))(3))
                        Planer_DT_Grid.Rows(row).Item(col) = strSpaces & DicBuchungen(CLng(DT.Rows(row).Item(col)))(3) & "        |" & DT.Rows(row).Item(col)
                    Else        ' weitere ID Spalten
                        ' A numeric value not found in DicBuchungen is copied unchanged, or set to
                        ' DBNull when the DicSpalten key at that position is Nothing.
                        If IsNothing(DicSpalten.Keys(col)) Then
                            Planer_DT_Grid.Rows(row).Item(col) = DBNull.Value
                        Else
                            If (DicSpalten.Keys(col)) <> "Year" And (DicSpalten.Keys(col)) <> "ClientID" Then
                                Planer_DT_Grid.Rows(row).Item(col) = DT.Rows(row).Item(col)
                            Else
                                Planer_DT_Grid.Rows(row).Item(col) = DT.Rows(row).Item(col)
                            End If
                        End If
                    End If
                Else
                    Planer_DT_Grid.Rows(row).Item(col) = DT.Rows(row).Item(col)
                End If

                ' The key is the column name before "|" plus "_" and the row's first cell.
                ' LoadData runs before BuildGrid removes the dots, so the key still holds the
                ' dotted form.
                Dim strName = Split(Planer_DT_Grid.Columns(col).ColumnName, "|")(0) & "_" & Planer_DT_Grid.Rows(row).Item(0)
                If DicBirthdays.ContainsKey(strName) Then
                    Dim strNeu As String = CheckAndSetBirthdayOrJubilee("-1", strName, Planer_DT_Grid.Columns(col), Planer_DT_Grid.Rows(row), Planer_DT_Grid.Rows(row).Item(col), DicBirthdays)
                    If Len(strNeu) > 0 Then Planer_DT_Grid.Rows(row).Item(col) = strNeu
                End If
                ' The jubilee check receives the cell value after any birthday replacement.
                If DicJubilees.ContainsKey(strName) Then
                    Dim strNeu As String = CheckAndSetBirthdayOrJubilee("-2", strName, Planer_DT_Grid.Columns(col), Planer_DT_Grid.Rows(row), Planer_DT_Grid.Rows(row).Item(col), DicJubilees)
                    If Len(strNeu) > 0 Then Planer_DT_Grid.Rows(row).Item(col) = strNeu
                End If
            Next
        Next

    End Sub

    Private Sub ColumnHeader_Click(sender As Object, e As Windows.Input.MouseButtonEventArgs)

    End Sub


    ''' <summary>
    ''' Non-numeric names, such as fixed columns, get Nothing, so the grid's default cell style
    ''' applies.
    ''' </summary>
    Private Function GetCellStyle(Mappingname As String) As Style
        Dim Result As Style

        If IsNumeric(Mappingname) = False Then
            Result = Nothing
        Else
            ' The dotless "ddMMyyyy" name is parsed and stored back as a date string in the
            ' current culture. Splitting on "|" afterwards leaves that string unchanged.
            Mappingname = CDate(DateTime.ParseExact(Mappingname, "ddMMyyyy", CultureInfo.InvariantCulture))   ' Umwandlung von Long in date
            ' Checks run in order: weekend ("Sa" or "So" in entry 1), then holiday (non-empty
            ' entry 3), then today. The first-of-month branch returns the same style as the
            ' default.
            If DicDates(CDate(Split(Mappingname, "|")(0)))(1) = "Sa" Or DicDates(CDate(Split(Mappingname, "|")(0)))(1) = "So" Then
                Result = Planer_CellStyle_Weekend
            ElseIf Len(DicDates(CDate(Split(Mappingname, "|")(0)))(3)) > 0 Then   '###### Feiertag:
                Result = Planer_CellStyle_Holiday
            ElseIf Split(Mappingname, "|")(0) = Now.Date.ToShortDateString Then
                Result = Planer_CellStyle_ActDay
            ElseIf Microsoft.VisualBasic.Left(Split(Mappingname, "|")(0), 3) = "01." Then
                Result = Planer_CellStyle_Flex
            Else
                Result = Planer_CellStyle_Flex
            End If
        End If
        Return (Result)
    End Function
    Private Function GetHeaderStyle(Mappingname As String) As Style
        If IsNumeric(Mappingname) = False Then
            Return Nothing
        Else
            ' The header is parsed the same way as in GetCellStyle.
            Mappingname = CDate(DateTime.ParseExact(Mappingname, "ddMMyyyy", CultureInfo.InvariantCulture))   ' Umwandlung von Long in date
            If DicDates(CDate(Split(Mappingname, "|")(0)))(1) = "Sa" Or DicDates(CDate(Split(Mappingname, "|")(0)))(1) = "So" Then
                Return Planer_Header_Weekend
            ElseIf Len(DicDates(CDate(Split(Mappingname, "|")(0)))(3)) > 0 Then   '###### Feiertag:
                Return Planer_Header_Holiday
            ElseIf Microsoft.VisualBasic.Left(Split(Mappingname, "|")(0), 3) = "01." Then
                Return Planer_Header_FirstDayInMonth
            ElseIf Split(Mappingname, "|")(0) = Now.Date.ToShortDateString Then
                Return Planer_Header_ActDay

            Else
                Return Planer_Header_Flex


            End If
        End If
    End Function

    ''' <summary>
    ''' Columns are read left to right. Each non-date column whose name matches a DicSpalten key is
    ''' given that key's position via SetOrdinal. Each move can shift columns placed earlier. For
    ''' example, columns B,A with key order A,B: B goes to 1 (giving A,B), then A goes to 0 and
    ''' nothing changes.
    ''' </summary>
    Private Sub SetSpaltenReihenfolge(Optional DT As DataTable = Nothing, Optional DT2 As DataTable = Nothing)

        '############ Reihenfolge ist durch Auswahl des Benutzers bedingt:
        Dim Rihe As Dictionary(Of Object, Long) = New Dictionary(Of Object, Long)

        If Not IsNothing(DT) Then   '1. Durchgang
            For i = 0 To 0

                For col = 0 To DT.Columns.Count - 1
                    Dim Bez As String = Split(DT.Columns(col).ColumnName, "|")(0)   'Datum extrahieren
                    ' Scanning stops at the first date column, so only the leading non-date
                    ' columns are reordered.
                    If IsDate(Bez) Then Exit For
                    For j = 0 To DicSpalten.Count - 1
                        If (DicSpalten.Keys(j)) = Bez Then
                            If Rihe.ContainsKey(DT.Columns(col)) Then Exit For
                            Rihe.Add(DT.Columns(col), j)
                            Exit For
                        End If
                    Next
                Next

            Next
        End If

        For i = 0 To Rihe.Count - 1
            Rihe.Keys(i).SetOrdinal(Rihe.Values(i))
        Next

        '####################dasselbe für DT2
        Rihe = New Dictionary(Of Object, Long)

        If Not IsNothing(DT2) Then
            For i = 0 To 0

                For col = 0 To DT2.Columns.Count - 1
                    Dim Bez As String = Split(DT2.Columns(col).ColumnName, "|")(0)   'Datum extrahieren
                    ' The second table is scanned the same way, stopping at its first date column.
                    If IsDate(Bez) Then Exit For
                    For j = 0 To DicSpalten.Count - 1
                        If (DicSpalten.Keys(j)) = Bez Then
                            If Rihe.ContainsKey(DT2.Columns(col)) Then Exit For
                            Rihe.Add(DT2.Columns(col), j)
                            Exit For
                        End If
                    Next
                Next
            Next

        End If

        For i = 0 To Rihe.Count - 1
            Rihe.Keys(i).SetOrdinal(Rihe.Values(i))
        Next

    End Sub

#End Region

End Class
