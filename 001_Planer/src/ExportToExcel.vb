' Exports the planner's DataGridView `grid` to a new Excel workbook through COM interop. Each
' section of the grid is turned into an HTML table, put on the clipboard and pasted into the
' worksheet, and then borders, alignment, column widths, an AutoFilter, a merge and frozen panes
' are applied. StartExcelExport picks a date range from strExportText, sets the shared
' dateStart/dateEnd, reloads the planner form and calls exportGridToExcel, or calls
' exportSplittoExcel when one worksheet per quarter is wanted. Module fields carry the Excel
' application, the current worksheet, the corners of the pasted blocks and the split/retry/error
' flags between these calls, so boolSplitNow must be set before exportGridToExcel runs for a
' prepared sheet. The planner's dates are saved on entry, then restored and reloaded when the
' export ends.
Imports ToggleSwitch
Imports System.Data.OleDb
Imports System.Threading
Imports System.Text
Imports System.Data.SqlClient
Imports Excel = Microsoft.Office.Interop.Excel

Module ExportToExcel

    ''' <summary>
    ''' Used by GetLetter and to turn a column letter into the freeze-pane split column; it covers
    ''' only the single letters A to Z.
    ''' </summary>
    Dim stringTheLetters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    ''' <summary>
    ''' Milliseconds that Thread.Sleep pauses after a clipboard paste, before the sheet's extent is
    ''' read.
    ''' </summary>
    ReadOnly intSleeptime As Short = 650
    ''' <summary>
    ''' Name for the sheet of a single-sheet export; an empty value leaves Excel's default sheet
    ''' name.
    ''' </summary>
    Dim strSheetName As String

    ''' <summary>
    ''' Copies of the shared dateStart/dateEnd taken when the export starts, so the planner can be
    ''' put back on its previous range afterwards.
    ''' </summary>
    Dim dateStartSaved As Date
    Dim dateEndSaved As Date

    ''' <summary>
    ''' Shared by exportSplittoExcel and exportGridToExcel: created once per split export or once
    ''' per single-sheet export, and released at the end of StartExcelExport.
    ''' </summary>
    Dim Excel As Excel.Application
    Dim Worksheet As Excel._Worksheet

    ''' <summary>
    ''' Corner addresses in A1 style, such as "A4". GL is the left block pasted at A4, GM is the
    ''' main block directly to its right, and GT is the title rows pasted at row 1 above GM.
    ''' </summary>
    Dim posGLTopLeft, posGLTopRight, posGLBotLeft, posGLBotRight As String ''gridGrundlagenPosition einschränken und tatsächliche position vom gefüllten grid bekommen
    Dim posGTTopLeft, posGTTopRight, posGTBotLeft, posGTBotRight As String ''gridTitelPosition einschränken und tatsächliche position vom gefüllten grid bekommen
    Dim posGMTopLeft, posGMTopRight, posGMBotLeft, posGMBotRight As String ''gridMainPosition einschränken und tatsächliche position vom gefüllten grid bekommen

    ''' <summary>
    ''' Allows exactly one retry of exportGridToExcel after an exception; it is reset once an export
    ''' finishes showing Excel.
    ''' </summary>
    Dim tryagain As Boolean = False
    ''' <summary>
    ''' While True, exportGridToExcel reuses the workbook and the named sheet prepared by
    ''' exportSplittoExcel and leaves the final clipboard and visibility step to that method.
    ''' </summary>
    Dim boolSplitNow As Boolean = False
    ''' <summary>
    ''' Set when the retry also fails; exportSplittoExcel checks it to stop writing further
    ''' quarters.
    ''' </summary>
    Dim boolError As Boolean = False

    ''' <summary>
    ''' Maps strExportText to a range in intShownYear. For example, "2." gives 1 April to 30 June on
    ''' sheet "Quartal 2". The half years and the whole year either export one range on one sheet
    ''' or, with boolSplitExcel set, go to exportSplittoExcel with mode 1, 2 or 3.
    ''' </summary>
    Public Sub StartExcelExport()
        strSheetName = ""

        dateStartSaved = dateStart
        dateEndSaved = dateEnd
        ' Held True for the whole export and reset at the end; its effect lies outside this
        ' module.
        boolKeepFehlzeitState = True
        boolError = False

        ' There is no Case Else, so an unmatched text exports nothing but still runs the release,
        ' date restore and reload below.
        Select Case strExportText
            Case "1."
                dateStart = New Date(intShownYear, 1, 1)
                dateEnd = New Date(intShownYear, 3, 31)
                strSheetName = "Quartal 1"
                Call loandAndExport()
            Case "2."
                dateStart = New Date(intShownYear, 4, 1)
                dateEnd = New Date(intShownYear, 6, 30)
                strSheetName = "Quartal 2"
                Call loandAndExport()
            Case "3."
                dateStart = New Date(intShownYear, 7, 1)
                dateEnd = New Date(intShownYear, 9, 30)
                strSheetName = "Quartal 3"
                Call loandAndExport()
            Case "4."
                dateStart = New Date(intShownYear, 10, 1)
                dateEnd = New Date(intShownYear, 12, 31)
                strSheetName = "Quartal 4"
                Call loandAndExport()
            Case "1. Halbjahr"
                If boolSplitExcel Then
                    Call exportSplittoExcel(1)
                Else
                    dateStart = New Date(intShownYear, 1, 1)
                    dateEnd = New Date(intShownYear, 6, 30)
                    Call loandAndExport()
                End If

            Case "2. Halbjahr"
                If boolSplitExcel Then
                    Call exportSplittoExcel(2)
                Else
                    dateStart = New Date(intShownYear, 7, 1)
                    dateEnd = New Date(intShownYear, 12, 31)
                    Call loandAndExport()
                End If

            Case "Gesamtes Jahr"
                If boolSplitExcel Then
                    Call exportSplittoExcel(3)
                Else
                    ' With boolTimeframeYear set and no split, the grid is exported as it is
                    ' currently loaded, without setting dates or reloading the form.
                    If boolTimeframeYear Then
                        Call exportGridToExcel()
                    Else
                        dateStart = New Date(intShownYear, 1, 1)
                        dateEnd = New Date(intShownYear, 12, 31)
                        Call loandAndExport()
                    End If
                End If

            Case "Aktuelle Monate"
                ' For "Aktuelle Monate", dateStart is set to today and SetDates derives the range.
                ' boolTimeframeYear is cleared for that call and set back afterwards, so the
                ' whole-year flag does not shape this range.
                dateStart = Date.Now
                If boolTimeframeYear Then
                    boolTimeframeYear = False
                    SetDates()
                    Call loandAndExport()
                    boolTimeframeYear = True
                Else
                    SetDates()
                    Call loandAndExport()
                End If
        End Select

        ' Releases the COM references to the sheet and the application and forces a collection.
        ' ReleaseComObject throws on Nothing, for example when no Case ran, and the empty Catch
        ' absorbs that.
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Worksheet)
            Worksheet = Nothing
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
            Excel = Nothing
            GC.Collect()
        Catch ex As Exception
        End Try

        ' Restores the saved range and reloads the form, so the planner again shows what it showed
        ' before the export.
        dateStart = dateStartSaved
        dateEnd = dateEndSaved

        Call Personalplaner.ReloadAndResize()
        Call Personalplaner.RestoreOrder()

        boolKeepFehlzeitState = False
    End Sub

    ''' <summary>
    ''' Reloads the planner form for the current dateStart/dateEnd and restores its row order, so
    ''' that grid holds the chosen range when exportGridToExcel reads it.
    ''' </summary>
    Private Sub loandAndExport()
        Call Personalplaner.ReloadAndResize()
        Call Personalplaner.RestoreOrder()
        Call exportGridToExcel()
    End Sub

    ''' <summary>
    ''' Builds one workbook with one sheet per quarter. Worksheets.Add inserts before the active
    ''' sheet, so the quarters are written last-first and the tabs end in calendar order. For mode
    ''' 1, Quartal 2 goes into the default sheet, and then Quartal 1 is added in front of it.
    ''' </summary>
    Public Sub exportSplittoExcel(mode As Short)
        Excel = New Excel.ApplicationClass()
        Excel.Workbooks.Add()
        ' Set before any exportGridToExcel call so each call writes into the Worksheet named here
        ' instead of creating its own Excel instance.
        boolSplitNow = True

        Select Case mode

            Case 1
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 2"
                dateStart = New Date(intShownYear, 4, 1)
                dateEnd = New Date(intShownYear, 6, 30)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()
                ' After a second failure on a sheet, the remaining quarters and the final step at
                ' the end of this method are skipped.
                If boolError Then Exit Sub

                Excel.Worksheets.Add()
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 1"
                dateStart = New Date(intShownYear, 1, 1)
                dateEnd = New Date(intShownYear, 3, 31)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()


            Case 2
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 4"
                dateStart = New Date(intShownYear, 10, 1)
                dateEnd = New Date(intShownYear, 12, 31)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()
                If boolError Then Exit Sub

                Excel.Worksheets.Add()
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 3"
                dateStart = New Date(intShownYear, 7, 1)
                dateEnd = New Date(intShownYear, 9, 30)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()

            ' Mode 3 writes all four quarters, from Quartal 4 back to Quartal 1, which ends up as
            ' the leftmost, active sheet.
            Case 3
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 4"
                dateStart = New Date(intShownYear, 10, 1)
                dateEnd = New Date(intShownYear, 12, 31)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()
                If boolError Then Exit Sub

                Excel.Worksheets.Add()
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 3"
                dateStart = New Date(intShownYear, 7, 1)
                dateEnd = New Date(intShownYear, 9, 30)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()
                If boolError Then Exit Sub

                Excel.Worksheets.Add()
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 2"
                dateStart = New Date(intShownYear, 4, 1)
                dateEnd = New Date(intShownYear, 6, 30)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()
                If boolError Then Exit Sub

                Excel.Worksheets.Add()
                Worksheet = Excel.ActiveSheet
                Worksheet.Name = "Quartal 1"
                dateStart = New Date(intShownYear, 1, 1)
                dateEnd = New Date(intShownYear, 3, 31)
                Call Personalplaner.ReloadAndResize()
                Call Personalplaner.RestoreOrder()
                Call exportGridToExcel()

        End Select


        ' Final step for split exports: it clears the split flag, overwrites the clipboard with a
        ' space, resets the retry flag and shows Excel with screen updating on.
        boolSplitNow = False
        Clipboard.SetText(" ")
        tryagain = False
        Excel.ScreenUpdating = True
        Excel.Visible = True
    End Sub


    ''' <summary>
    ''' Pastes three parts of grid. GL uses rows intFirstRowINdex-2 to intLastRowINdex-1 and columns
    ''' 0 to intFirstColumnIndex-1, pasted at A4. GM uses the same rows with columns
    ''' intFirstColumnIndex to intLastColumnIndex-1, pasted next to GL. GT uses grid rows 0 to 3 of
    ''' GM's columns, pasted at row 1 above GM. Each block's corners are read back from Excel's last
    ''' used cell and then used to format the sheet.
    ''' </summary>
    Public Sub exportGridToExcel()
        Dim strCLipBoardText As String

        For Each valueString As String In New String() {posGLTopLeft, posGLTopRight, posGLBotLeft, posGLBotRight, posGTTopLeft, posGTTopRight, posGTBotLeft, posGTBotRight, posGMTopLeft, posGMTopRight, posGMBotLeft, posGMBotRight}
            valueString = ""
        Next

        ' Single-sheet exports create their own Excel instance and workbook here; split exports
        ' arrive with both already prepared.
        If boolSplitNow = False Then
            Excel = New Excel.ApplicationClass()
            Excel.Workbooks.Add()
            Worksheet = Excel.ActiveSheet
            If Not strSheetName = "" Then
                Worksheet.Name = strSheetName
            End If
        End If

        ' Excel stays hidden while the sheet is built; it is shown in Finally for single exports
        ' or by exportSplittoExcel for split ones.
        Excel.Visible = False

        Call Personalplaner.stepProgressBar()

        Try
            Excel.ScreenUpdating = False


            '''''''''' ---- Grid Grundlagen (GL) ----

            strCLipBoardText = ConvertDataGridViewToHTMLWithFormatting(grid, intFirstRowINdex - 2, intLastRowINdex - 1, 0, intFirstColumnIndex - 1)
            ' The HTML string is put on the clipboard as text, and Worksheet.Paste inserts the
            ' clipboard content starting at A4.
            Clipboard.SetText(strCLipBoardText)
            Worksheet.Paste(Worksheet.Range("A4", "A4"))
            System.Threading.Thread.Sleep(intSleeptime)

            posGLTopLeft = "A4"
            ' After the first paste, the last used cell is GL's bottom right. For example, a last
            ' cell of C20 gives GLTopRight C4, GLBotLeft A20 and GLBotRight C20. GetLetter yields
            ' a letter only for columns 1 to 26.
            posGLTopRight = GetLetter(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & "4"
            posGLBotLeft = "A" & Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Row.ToString
            posGLBotRight = GetLetter(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Row.ToString

            ' GM and GT start one column to the right of GL: with GL ending in column C, GM is
            ' pasted at D4 and GT at D1.
            posGMTopLeft = GetLetter(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column + 1) & "4" ''Main Point Start left
            posGTTopLeft = GetLetter(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column + 1) & "1" ''Titlebar Point Start left

            System.Threading.Thread.Sleep(intSleeptime)
            Call Personalplaner.stepProgressBar()

            '''''''''' ---- Grid Monate (GM) -----
            strCLipBoardText = ConvertDataGridViewToHTMLWithFormatting(grid, intFirstRowINdex - 2, intLastRowINdex - 1, intFirstColumnIndex, intLastColumnIndex - 1)
            Clipboard.SetText(strCLipBoardText)
            Worksheet.Paste(Worksheet.Range(posGMTopLeft, posGMTopLeft))

            ' After the GM paste, the last used cell is GM's bottom right, and ColumnName also
            ' names columns beyond Z (28 gives "AB"). The top corners use row 6 so that GM's
            ' formatting starts below the title area.
            posGMTopRight = ColumnName(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & "6"
            ' Substring(0, 1) keeps only the first character of GMTopLeft, so GM's left column is
            ' taken as a single letter.
            posGMBotLeft = posGMTopLeft.Substring(0, 1) & Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Row.ToString
            posGMBotRight = ColumnName(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Row.ToString
            ' GM is pasted at row 4, but from here on its corners describe the range from row 6
            ' down.
            posGMTopLeft = posGMTopLeft.Substring(0, 1) & "6"


            '''''''''' ----- Table Titlebar (GT) -----
            Call Personalplaner.stepProgressBar()

            ' Grid rows 0 to 3 become the title block. Rows and cells that are not visible are
            ' dropped by the converter.
            strCLipBoardText = ConvertDataGridViewToHTMLWithFormatting(grid, 0, 3, intFirstColumnIndex, intLastColumnIndex - 1) ''Output: "     1 2 3 4 5 6 7 8"
            Clipboard.SetText(strCLipBoardText)
            Worksheet.Paste(Worksheet.Range(posGTTopLeft))
            System.Threading.Thread.Sleep(intSleeptime)

            posGTTopRight = ColumnName(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & "1"
            ' The title block is treated as rows 1 to 5; row 5 gets the thick bottom border and
            ' the left alignment further below.
            posGTBotLeft = posGTTopLeft.Substring(0, 1) & "5"
            posGTBotRight = ColumnName(Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column) & "5"


            Dim excelRange As Excel.Range

            ''Add Excel AutoFilter
            Try
                ' If GL is a single column, the filter is set on A5:B5; otherwise it spans GL's
                ' columns in row 5. Any exception here is ignored, so a failed filter does not
                ' abort the export.
                If posGLTopLeft = posGLTopRight Then
                    Excel.Range("A5:B5").AutoFilter(1, "Test", 8, "Test1", True)
                Else
                    Excel.Range(posGLTopLeft.Substring(0, 1) & "5:" & posGLTopRight.Substring(0, 1) & "5").AutoFilter(1, "Test", 8, "Test1", True)
                End If
            Catch ex As Exception
            End Try

            ''Add Table Top Line
            excelRange = Worksheet.Range(posGTBotLeft, posGTBotRight)
            ' Weight 4 is XlBorderWeight.xlThick; this draws a line under row 5 across the title
            ' block.
            With excelRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .Weight = 4
                .Color = colorCynerenGreyD
            End With


            '''' Add Border between grundlagen and main
            excelRange = Worksheet.Range(posGLTopRight.Substring(0, 1) & "1", posGLBotRight)
            ' Draws a thick right edge from row 1 of GL's last column down to GL's bottom row,
            ' separating GL from GM.
            With excelRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                .Weight = 4
                .Color = colorCynerenGreyD
            End With

            '''''' ---- DESIGN ----

            Worksheet.Range(posGTTopLeft, posGTBotRight).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter 'Start titleHeader
            ' The order matters: all of GL is centered first, and the next line then sets its
            ' first column (from A) to left, overriding the centering there.
            Worksheet.Range(posGLTopLeft, posGLBotRight).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter 'depends on gridGL font size
            Worksheet.Range(posGLTopLeft, posGLBotLeft).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft 'Start GL Side 
            Worksheet.Range(posGMTopLeft, posGMBotRight).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter 'Start grid

            ''Titlebar Special left / right
            Worksheet.Range(posGTTopLeft.Substring(0, 1) & "5", posGTTopRight.Substring(0, 2) & "5").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

            ' Sets width 5 and height 20 from A1 to row 250 and to column 216 ("HH"), or further
            ' right if the used area is wider. The GL columns are then widened to 35.
            With Worksheet.Range("A1", ColumnName(Math.Max(216, Worksheet.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell).Column)) & "250")
                .ColumnWidth = 5
                .RowHeight = 20
            End With
            ' Covers columns A through GL's last column; for a single-column GL this is "A:A".
            Worksheet.Columns("A:" & posGLTopRight.Substring(0, 1)).columnwidth = 35

            ''Grundlagen Autofit
            If posGLTopRight.Substring(0, 1) = "A" Then

            Else
                ' A single-column GL (column A) keeps the width 35; a wider GL is autofitted to
                ' its content.
                Worksheet.Columns(posGLTopLeft.Substring(0, 1) & ":" & posGLTopRight.Substring(0, 1)).Autofit
            End If

            ''Titlebar to left hide
            Worksheet.Range(posGTTopLeft.Substring(0, 1) & "5", posGTTopRight.Substring(0, 2) & "5").WrapText = False

            ''Freeze Pane
            Worksheet.Application.ActiveWindow.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMaximized
            With Excel.ActiveWindow
                ' Freezes GL's columns and rows 1 to 5. For example, GL ending in C gives
                ' IndexOf("C") + 1 = 3 frozen columns.
                .SplitColumn = stringTheLetters.IndexOf(posGLTopRight.Substring(0, 1)) + 1
                .SplitRow = 5
                .FreezePanes = True
            End With

            ' posGLTopRight is a letter followed by "4", so Substring(1, 1) is "4" and the merged
            ' range ends in row 3, for example A1:C3.
            excelRange = Worksheet.Range("A1", posGLTopRight.Substring(0, 1) & (CDbl(posGLTopRight.Substring(1, 1)) - 1).ToString)
            excelRange.MergeCells = True

        Catch ex As Exception
            ' On the first failure, a split export replaces the current sheet with a fresh one of
            ' the same name: a sheet is added before it and the old one is deleted with alerts
            ' off, so Excel asks nothing. A single export quits Excel instead. In both cases the
            ' whole method then runs once more; a second failure shows a message and sets
            ' boolError.
            If tryagain = False Then
                Excel.DisplayAlerts = False
                If boolSplitNow Then
                    Dim strOldName As String = Worksheet.Name
                    Dim oldSheet As Excel._Worksheet = Worksheet
                    Excel.Worksheets.Add(Before:=oldSheet)
                    Worksheet = Excel.ActiveSheet
                    oldSheet.Delete()
                    Worksheet.Name = strOldName
                Else
                    Excel.Quit()
                End If
                tryagain = True
                Call exportGridToExcel()
            Else
                MsgBox("Der Export konnte nicht vollständig abgeschlossen werden. Versuchen sie es bitte noch einmal. " & ex.Message)
                boolError = True
            End If
        Finally
            ' For single exports, this runs even after an error: it overwrites the clipboard with
            ' a space, resets the retry flag and shows Excel. Split exports leave this to
            ' exportSplittoExcel.
            If boolSplitNow = False Then
                Clipboard.SetText(" ")
                tryagain = False
                Excel.ScreenUpdating = True
                Excel.Visible = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Converts a 1-based column number to Excel letters, using recursion for the leading part. For
    ''' 28: index 27, quotient 1, result ColumnName(1) &amp; letters(1) = "AB". For 702: 701 \ 26 =
    ''' 26 gives "Z", and 701 Mod 26 = 25 gives "Z", so "ZZ". The index must be at least 1.
    ''' </summary>
    Public Function ColumnName(ByVal index As Integer) As String
        Static letters() As Char = New Char() {"A"c, "B"c, "C"c, "D"c, "E"c, "F"c, "G"c, "H"c, "I"c, "J"c, "K"c, "L"c, "M"c, "N"c, "O"c, "P"c, "Q"c, "R"c, "S"c, "T"c, "U"c, "V"c, "W"c, "X"c, "Y"c, "Z"c}
        index -= 1 '- Zero-based
        Dim quotient As Integer = index \ 26   'Integer division
        If quotient > 0 Then
            Return ColumnName(quotient) & letters(index Mod 26)
        Else : Return letters(index Mod 26)
        End If
    End Function


    ''' <summary>
    ''' Builds one HTML table over rows firstRow to lastRow and columns firstCol to lastCol, both
    ''' inclusive. Visibility and values come from the module-level grid, while cell formatting
    ''' comes from dgv, and every call here passes grid as dgv.
    ''' </summary>
    Public Function ConvertDataGridViewToHTMLWithFormatting(ByVal dgv As DataGridView, ByVal firstRow As Short, ByVal lastRow As Short, ByVal firstCol As Short, ByVal lastCol As Short) As String

        Dim sbControlHTML As New StringBuilder
        sbControlHTML.AppendLine("<html><body><center><table border='1' cellpadding='0' cellspacing='0' bordercolor='#404040'>")


        For numRows As Integer = firstRow To lastRow

            ''Hide/Add Rows
            If grid.Rows(numRows).Visible Then
                sbControlHTML.AppendLine("<tr>")
            End If

            For i As Short = firstCol To lastCol
                If grid(i, numRows).Visible Then
                    ' First the info for the cell itself - background color, foreground color, alignment. etc
                    sbControlHTML.AppendLine(DGVCellToHTMLWithFormatting(dgv, numRows, i))

                    ' now add the embedded style for the cell's font and the text representing the cell's value
                    Dim cellValue As String = If(grid(i, numRows).Value Is Nothing, String.Empty, grid(i, numRows).Value.ToString())
                    ' A Nothing value becomes an empty string; the cell's own font is passed but
                    ' replaced inside DGVCellFontAndValueToHTML.
                    sbControlHTML.AppendLine(DGVCellFontAndValueToHTML(cellValue, grid(i, numRows).Style.Font))


                    ' close cell
                    sbControlHTML.AppendLine("</td>")
                End If
            Next

            ''Hide/Add Rows
            If grid.Rows(numRows).Visible Then
                sbControlHTML.AppendLine("</tr>")
            End If
        Next

        ' Close the HTML Table and body
        sbControlHTML.AppendLine("</table></center></body></html>")

        ' and return the string
        Return sbControlHTML.ToString()
    End Function

    ''' <summary>
    ''' Opens a td tag with the fore and back colors and the alignment taken from a column header's
    ''' style, in the same way as for body cells.
    ''' </summary>
    Public Function DGVHeaderCellToHTMLWithFormatting(ByVal dgv As DataGridView, ByVal col As Integer) As String
        Dim sbCellInfoHTML As New StringBuilder

        ' Begin the cell
        sbCellInfoHTML.Append("<td")

        ' Add the fore and back color info
        sbCellInfoHTML.Append(DGVCellColorToHTML(dgv.Columns(col).HeaderCell.Style.ForeColor, dgv.Columns(col).HeaderCell.Style.BackColor))

        ' Add the text alignment info
        sbCellInfoHTML.Append(DGVCellAlignmentToHTML(dgv.Columns(col).HeaderCell.Style.Alignment))

        ' Finally close the td and return
        sbCellInfoHTML.Append(">")
        Return sbCellInfoHTML.ToString()
    End Function
    ''' <summary>
    ''' Opens a td tag with the cell's own style colors and alignment;
    ''' ConvertDataGridViewToHTMLWithFormatting adds the value and closes it with /td.
    ''' </summary>
    Public Function DGVCellToHTMLWithFormatting(ByVal dgv As DataGridView, ByVal row As Integer, ByVal col As Integer) As String
        Dim sbCellInfoHTML As New StringBuilder

        ' Begin the cell
        sbCellInfoHTML.Append("<td")


        ' Add the fore and back color info
        sbCellInfoHTML.Append(DGVCellColorToHTML(dgv.Rows(row).Cells(col).Style.ForeColor, dgv.Rows(row).Cells(col).Style.BackColor))

        ' Add the text alignment info
        sbCellInfoHTML.Append(DGVCellAlignmentToHTML(dgv.Rows(row).Cells(col).Style.Alignment))

        ' Finally close the td and return
        sbCellInfoHTML.Append(">")
        Return sbCellInfoHTML.ToString()
    End Function
    Public Function DGVCellColorToHTML(ByVal foreColor As Color, ByVal backColor As Color) As String
        ' Color.Name is "0" for Color.Empty, which is a style color that was never set. If neither
        ' color is set, no style attribute is written; with only the fore color set to red, the
        ' result is style="color:#FF0000;".
        If foreColor.Name = "0" AndAlso backColor.Name = "0" Then Return String.Empty

        ' Init the string we'll be using to output the fore and back color info into
        Dim sbColorStyleHTML As New StringBuilder

        ' Specify that we'll be including color info in style
        sbColorStyleHTML.Append(" style=""")

        ' Proceed according to how FOR and BACK colors have been specified
        If foreColor.Name <> "0" AndAlso backColor.Name <> "0" Then
            ' OK, the fore and backcolors have been explicitly set
            sbColorStyleHTML.Append("color:#")
            ' Each channel is written as two hex digits; for example, R=255, G=128, B=0 gives
            ' "FF8000".
            sbColorStyleHTML.Append(foreColor.R.ToString("X2") + foreColor.G.ToString("X2") + foreColor.B.ToString("X2"))
            sbColorStyleHTML.Append("; background-color:#")
            sbColorStyleHTML.Append(backColor.R.ToString("X2") + backColor.G.ToString("X2") + backColor.B.ToString("X2"))
        ElseIf foreColor.Name <> "0" AndAlso backColor.Name = "0" Then
            ' The fore color has been explicitly set, but the back color is set to its default (unspecified)
            sbColorStyleHTML.Append("color:#")
            sbColorStyleHTML.Append(foreColor.R.ToString("X2") + foreColor.G.ToString("X2") + foreColor.B.ToString("X2"))
        Else
            ' The back color has been explicitly set, but the fore color is set to its default (unspecified)
            sbColorStyleHTML.Append("background-color:#")
            sbColorStyleHTML.Append(backColor.R.ToString("X2") + backColor.G.ToString("X2") + backColor.B.ToString("X2"))
        End If

        ' Close this style entry
        sbColorStyleHTML.Append(";""")

        ' or return the information
        Return sbColorStyleHTML.ToString()
    End Function
    ''' <summary>
    ''' The font argument is replaced by fontStandard's family at 9 pt in regular style, so every
    ''' cell gets that font and the style tags below follow that regular style.
    ''' </summary>
    Public Function DGVCellFontAndValueToHTML(ByVal value As String, ByVal font As Font) As String

        font = New Font(fontStandard.FontFamily, 9, FontStyle.Regular)

        ' Create the string we'll be using to output the font and cell value HTML
        Dim sbCellFontAndValueHTML As New StringBuilder()

        ' Append a " " to the cell's HTML, as we'll add either a <b>, <i>, or <span style="font-name: ..."> tag
        sbCellFontAndValueHTML.Append(" ")

        ' First add the <b> and/or <i> tags, if the font is either bold and/or italic
        If font.Bold Then sbCellFontAndValueHTML.Append("<b>")
        If font.Italic Then sbCellFontAndValueHTML.Append("<i>")
        If font.Strikeout Then sbCellFontAndValueHTML.Append("<strike>")
        If font.Underline Then sbCellFontAndValueHTML.Append("<u>")

        Dim strFontsize As String = String.Empty

        ' A font-size entry is built only when 9 pt differs from the form's font size, and it is
        ' written only inside the span, that is, only when the family also differs from the form's
        ' font.
        If Not font.Size = Personalplaner.Font.Size Then
            strFontsize = "font-size: " & font.Size & "pt;"
        End If

        ' Now, specify the start of the font and HTML
        If Not font.FontFamily.Name = Personalplaner.Font.Name Then
            sbCellFontAndValueHTML.Append("<span style=""font-family: ")
            sbCellFontAndValueHTML.Append(font.FontFamily.Name)
            sbCellFontAndValueHTML.Append("; ")
            sbCellFontAndValueHTML.Append(strFontsize)
            sbCellFontAndValueHTML.Append(""">")
        End If

        ' Specify the cell's value
        sbCellFontAndValueHTML.Append(value)

        ' Close off the span formatting element
        If Not font.FontFamily.Name = Personalplaner.Font.Name Then
            sbCellFontAndValueHTML.Append("</span>")
        End If

        ' Now add the </b> and/or </i> tags, if the font is either bold and/or italic
        If font.Underline Then sbCellFontAndValueHTML.Append("</u>")
        If font.Strikeout Then sbCellFontAndValueHTML.Append("</strike>")
        If font.Italic Then sbCellFontAndValueHTML.Append("</i>")
        If font.Bold Then sbCellFontAndValueHTML.Append("</b>")

        ' or return the information
        Return sbCellFontAndValueHTML.ToString()
    End Function

    ''' <summary>
    ''' Returns the align and valign attributes, or an empty string for NotSet so the cell keeps the
    ''' HTML defaults.
    ''' </summary>
    Public Function DGVCellAlignmentToHTML(ByVal align As DataGridViewContentAlignment) As String
        ' If no alignment is specified, return String.Empty
        If align = DataGridViewContentAlignment.NotSet Then Return String.Empty

        ' Init the horizontal and vertical alignment to nothing
        Dim horizontalAlignment As String = String.Empty
        Dim verticalAlignment As String = String.Empty

        ' Determine the alignment based on the passed in align value
        CellAlignment(align, horizontalAlignment, verticalAlignment)

        ' Create the String to output
        Dim sbAlignmentHTML As New StringBuilder
        sbAlignmentHTML.Append(" align='")
        sbAlignmentHTML.Append(horizontalAlignment)
        sbAlignmentHTML.Append("' valign='")
        sbAlignmentHTML.Append(verticalAlignment)
        sbAlignmentHTML.Append("'")

        ' or return the information
        Return sbAlignmentHTML.ToString()
    End Function
    ''' <summary>
    ''' Maps the nine DataGridViewContentAlignment positions to HTML values; any other value falls
    ''' back to left and middle.
    ''' </summary>
    Private Sub CellAlignment(ByVal align As DataGridViewContentAlignment, ByRef horizontalAlignment As String, ByRef verticalAlignment As String)
        Select Case align
            Case DataGridViewContentAlignment.MiddleRight
                horizontalAlignment = "right"
                verticalAlignment = "middle"
            Case DataGridViewContentAlignment.MiddleLeft
                horizontalAlignment = "left"
                verticalAlignment = "middle"
            Case DataGridViewContentAlignment.MiddleCenter
                horizontalAlignment = "center"
                verticalAlignment = "middle"
            Case DataGridViewContentAlignment.TopCenter
                horizontalAlignment = "center"
                verticalAlignment = "top"
            Case DataGridViewContentAlignment.BottomCenter
                horizontalAlignment = "center"
                verticalAlignment = "bottom"
            Case DataGridViewContentAlignment.TopLeft
                horizontalAlignment = "left"
                verticalAlignment = "top"
            Case DataGridViewContentAlignment.BottomLeft
                horizontalAlignment = "left"
                verticalAlignment = "bottom"
            Case DataGridViewContentAlignment.TopRight
                horizontalAlignment = "right"
                verticalAlignment = "top"
            Case DataGridViewContentAlignment.BottomRight
                horizontalAlignment = "right"
                verticalAlignment = "bottom"
            Case Else ' any other alignment that might be specified
                horizontalAlignment = "left"
                verticalAlignment = "middle"
        End Select
    End Sub

    ''' <summary>
    ''' Maps 1 to "A" through 26 to "Z"; any other number returns an empty string, so addresses
    ''' built with it carry no column letter beyond Z, which ColumnName does handle.
    ''' </summary>
    Private Function GetLetter(number As Integer) As String
        Dim letter As String = ""

        If number > 0 AndAlso number <= stringTheLetters.Length Then
            letter = stringTheLetters(number - 1)
        End If

        Return letter
    End Function
End Module
