' Exports the planner grid to a new, visible Excel workbook through Office interop, and handles
' the calendar button that moves the grid to a chosen month. SetExcelReport lets PlanerToExcel
' fill the sheet from Planer_DT_Grid. It then walks the returned cell texts to color bookings,
' weekends, holidays and marked entries, and writes the header row from DicSpalten and DicDates.
' It freezes the header row and the leading Spaltenanzahl columns, then releases its COM
' references. The calendar handler reloads data only when the chosen year differs from lngYear,
' then scrolls to the first day of the chosen month.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports Syncfusion.Data
Imports Syncfusion.UI.Xaml.Grid

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Spaltenanzahl is the number of leading columns before the date columns. Grid column intSp at
    ''' or beyond it maps to DicDates entry intSp - Spaltenanzahl.
    ''' </summary>
    Private Async Function SetExcelReport(ByVal Spaltenanzahl As Byte) As Task(Of Boolean)

        ' Theme brushes are converted once into Excel's RGB integers, so every cell below reuses
        ' the same values.
        Dim col_BorderLightGray As Integer = RGB(clsThememanager.BorderLine_GrayLight.Color.R, clsThememanager.BorderLine_GrayLight.Color.G, clsThememanager.BorderLine_GrayLight.Color.B)
        Dim col_Red As Integer = RGB(clsThememanager.Default_Red.Color.R, clsThememanager.Default_Red.Color.G, clsThememanager.Default_Red.Color.B)
        Dim col_SonntageGrau As Integer = RGB(clsThememanager.Default_SlateGray.Color.R, clsThememanager.Default_SlateGray.Color.G, clsThememanager.Default_SlateGray.Color.B)
        Dim col_Gelb As Integer = RGB(clsThememanager.Default_Yellow_Dark2.Color.R, clsThememanager.Default_Yellow_Dark2.Color.G, clsThememanager.Default_Yellow_Dark2.Color.B)

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = New Microsoft.Office.Interop.Excel.Application
        Dim xlWorkBooks As Microsoft.Office.Interop.Excel.Workbooks

        Try
            xlWorkBooks = xlApp.Workbooks
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = xlWorkBooks.Add()
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = xlApp.ActiveSheet

        Dim dtGrid As DataTable = Me.Planer_DT_Grid

        ' tmpResult is indexed (row, column) over all DataTable rows and every column except the
        ' last. A cell text may hold "text|bookingkey".
        Dim tmpResult = PlanerToExcel(dtGrid, xlWorkSheet, 2, 1, dtGrid.Rows.Count + 1, dtGrid.Columns.Count - 1, 1)
        '_________________________________________________________________________________________________________________
        'Formatierungen vornehmen...
        xlApp.ScreenUpdating = False

        'Seite muss im Querformat eingedruckt werden
        xlWorkSheet.PageSetup.Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape

        'Zuerst die Farben in den Zellen _____________________________________________________________________________
        Dim tmpProjectColor As System.Windows.Media.SolidColorBrush
        Dim tmpProjectFontColor As System.Windows.Media.SolidColorBrush

        ' Grid row intZeile goes to sheet row intZeile + 2 because row 1 is the header. Column
        ' intSp goes to intSp + 1 because Excel counts from 1.
        For intZeile As Integer = 0 To dtGrid.Rows.Count - 1
            For intSp As Integer = 0 To dtGrid.Columns.Count - 2
                Dim strArray() As String = Split(tmpResult(intZeile, intSp), "|")

                'Wochenenden und Feiertage anpassen
                If Spaltenanzahl <= intSp Then
                    ' This guard leaves date columns beyond DicDates uncolored. For example, with
                    ' Spaltenanzahl 3, grid column 5 reads DicDates entry 2, the third date.
                    If DicDates.Count > intSp - Spaltenanzahl Then
                        Dim tmpDate As Date = DicDates.Keys(intSp - Spaltenanzahl)
                        ' A day counts as free when its weekday text is Sa or So, or when element
                        ' 3 of its entry is non-empty.
                        If DicDates(tmpDate)(1) = "Sa" Or DicDates(tmpDate)(1) = "So" Or Len(DicDates(tmpDate)(3)) > 0 Then
                            xlApp.Cells(intZeile + 2, intSp + 1).Interior.Color = col_BorderLightGray
                        End If
                    End If
                End If
                ' Booking cells overwrite the gray fill, since they are colored afterwards. The
                ' fill comes from element 5 of the DicBuchungen entry, and the font uses the
                ' GetReverseColor2 result with 0.55. Only the text before "|" is written, so the
                ' key never shows. An unknown key still gets its text written, just without color.
                If strArray.Length > 1 Then
                    If DicBuchungen.ContainsKey(CLng(strArray(1))) Then
                        tmpProjectColor = New System.Windows.Media.BrushConverter().ConvertFromString(DicBuchungen(CLng(strArray(1)))(5))
                        tmpProjectFontColor = GetReverseColor2(tmpProjectColor, 0.55)
                        xlApp.Cells(intZeile + 2, intSp + 1).Interior.Color = RGB(tmpProjectColor.Color.R, tmpProjectColor.Color.G, tmpProjectColor.Color.B)
                        xlApp.Cells(intZeile + 2, intSp + 1).Font.Color = RGB(tmpProjectFontColor.Color.R, tmpProjectFontColor.Color.G, tmpProjectFontColor.Color.B)
                    End If
                    xlApp.Cells(intZeile + 2, intSp + 1) = strArray(0)
                Else
                    ' This branch handles cells without a key. "Geb." gives a red font and "Jub."
                    ' a dark yellow one. If both appear, yellow wins because it is set last.
                    If InStr(strArray(0), "Geb.") > 0 Then
                        xlApp.Cells(intZeile + 2, intSp + 1).Font.Color = col_Red
                    End If
                    If InStr(strArray(0), "Jub.") > 0 Then
                        xlApp.Cells(intZeile + 2, intSp + 1).Font.Color = col_Gelb
                    End If
                End If
            Next
        Next

        '___________________________________________________________________________________________________________
        '    Excel-Tabelle selbst formatieren
        Dim tmpAnzahlSpaltenAusgeblendet As Integer = DicSpalten.Count - Spaltenanzahl

        ' The right edge is the DataTable column count minus the DicSpalten entries beyond
        ' Spaltenanzahl. For example, 8 entries, Spaltenanzahl 5 and 400 columns give column 397.
        xlApp.Range(xlApp.Cells(1, Spaltenanzahl + 1), xlApp.Cells(dtGrid.Rows.Count + 1, dtGrid.Columns.Count - tmpAnzahlSpaltenAusgeblendet)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
        xlApp.Range(xlApp.Cells(1, Spaltenanzahl + 1), xlApp.Cells(dtGrid.Rows.Count + 1, dtGrid.Columns.Count - tmpAnzahlSpaltenAusgeblendet)).ColumnWidth = 5

        'Kopfzeile bold machen
        With xlApp.Range(xlApp.Cells(1, 1), xlApp.Cells(1, dtGrid.Columns.Count - tmpAnzahlSpaltenAusgeblendet))
            .Font.Bold = True
            .Interior.Color = col_BorderLightGray
        End With

        'Die Objektinformationen und Projektinformationen zentriert ausrichten
        xlApp.Range(xlApp.Cells(1, 1), xlApp.Cells(1, Spaltenanzahl)).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter

        'Rahmeninformationen einfügen ____________________________________________________________________________________
        With xlApp.Range(xlApp.Cells(1, 1), xlApp.Cells(dtGrid.Rows.Count + 1, dtGrid.Columns.Count - tmpAnzahlSpaltenAusgeblendet))
            .Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            .Borders.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
            .Borders.Color = col_SonntageGrau
        End With


        'In wenigen Schritten müssen wir natürlich noch die Spaltenüberschriften einfügen.
        Dim intTmpColumn As Integer = 1
        ' Only entries whose value is True get a header. They are packed from column 1 without
        ' gaps, so the n-th True entry lands in column n.
        For intSp As Integer = 0 To DicSpalten.Count - 1
            If DicSpalten(DicSpalten.Keys(intSp)) = True Then
                xlApp.Cells(1, intTmpColumn) = DicSpalten.Keys(intSp)
                intTmpColumn += 1
            End If
        Next

        'Verfahren zu eng?
        xlApp.Range(xlApp.Cells(1, 1), xlApp.Cells(dtGrid.Rows.Count + 1, Spaltenanzahl)).Columns.AutoFit()

        For intSp As Integer = 0 To DicDates.Count - 1
            Dim tmpDate As Date = DicDates.Keys(intSp)

            ' The header shows the weekday, a line break and the first five characters of the
            ' date's text. In a day.month.year culture, those characters are day and month. The
            ' same free-day test as above turns the header red.
            xlApp.Cells(1, Spaltenanzahl + 1 + intSp) = DicDates(tmpDate)(1) & vbNewLine & Left(DicDates.Keys(intSp).ToString, 5)
            If DicDates(tmpDate)(1) = "Sa" Or DicDates(tmpDate)(1) = "So" Or Len(DicDates(tmpDate)(3)) > 0 Then xlApp.Cells(1, Spaltenanzahl + 1 + intSp).Font.Color = col_Red
        Next

        ' Splitting at column Spaltenanzahl and freezing keeps the leading columns visible while
        ' scrolling through the dates.
        xlWorkSheet.Columns(Spaltenanzahl).Select()
        xlWorkSheet.Activate()
        xlApp.ActiveWindow.SplitColumn = Spaltenanzahl
        xlApp.ActiveWindow.FreezePanes = True

        'Erste Zeile 'Fixen' (zumindest auf der Seite und oben im Bild immer sichtbar)
        xlWorkSheet.Rows(1).Select()
        xlWorkSheet.Activate()
        xlApp.ActiveWindow.SplitRow = 1
        xlApp.ActiveWindow.FreezePanes = True

        xlWorkSheet.Name = strActModul

        ' The instance is only shown after all formatting is done, and screen updating is switched
        ' back on for the user.
        xlApp.Visible = True
        xlApp.ScreenUpdating = True

        'Need all following code to clean up and remove all references!!!
        Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
        ' These calls drop this code's COM references, so they do not keep the Excel instance the
        ' user now works in alive.
        Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet)
        Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBooks)
        Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)

        xlApp = Nothing
        xlWorkSheet = Nothing
        xlWorkBooks = Nothing
        xlWorkBook = Nothing

    End Function

    ''' <summary>
    ''' Hides the warnings button.
    ''' </summary>
    Public Async Sub CheckRAZAfterOpen()
        btnShowWarnings.Visibility = Visibility.Collapsed
    End Sub

    Private Async Sub btnCalendar_Click(sender As Object, e As RoutedEventArgs)
        ' Stores the current year, with a leading space, in strActOpenArgs before the month
        ' calendar page opens.
        strActOpenArgs = " " & lngYear
        Dim tmpSelectedDate As List(Of String) = LoadInputWindow(New Page_MonthCalendar, False)
        ' Nothing means no month was chosen, so the grid stays as it is.
        If IsNothing(tmpSelectedDate) Then Exit Sub

        ' The returned list holds the month at index 0 and the year at index 1.
        Dim tmpMonth As Long = CLng(tmpSelectedDate(0))
        Dim tmpYear As Long = CLng(tmpSelectedDate(1))

        If tmpYear <> lngYear Then
            ' Accepted years run from GetMinYear up to one past GetMaxYear.
            If tmpYear < GetMinYear() Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Bitte wählen Sie ein Jahr > " & tmpYear & ".", "Ok", "", "", "", 0)
                Exit Sub
            ElseIf tmpYear > GetMaxYear() + 1 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätsproblem", "Bitte wählen Sie ein Jahr < " & tmpYear & ".", "Ok", "", "", "", 0)
                Exit Sub
            Else
                ' DicHeaders is cleared and boolLoadAll set before RefreshGrid, so the grid
                ' rebuilds for the new year.
                SetLoading(True, "Daten werden geladen...")
                lngYear = tmpYear
                DicHeaders.Clear()
                Thread_FlushMemory()
                boolLoadAll = True
                RefreshGrid()
            End If
        End If
        SetReadOnly()
        SetLoading(True, "Daten werden geladen...")
        ' These four short sleeps with DoEvents let queued UI messages run before scrolling.
        For intZ As Integer = 0 To 3
            Thread.Sleep(5)
            Forms.Application.DoEvents()
        Next
        ' The column keys join day, month and year. For year 2024 the first key is 31122024.
        ' Scrolling to the last day first means the scroll to the month's first day comes from the
        ' right.
        ScrollInView(0, GetColumnIndex("3112" & lngYear))
        ScrollInView(0, GetColumnIndex("01" & AddLeadingZero(tmpMonth) & lngYear))
        SetLoading(False, "")
    End Sub

End Class
