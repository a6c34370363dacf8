' Stand-in for Microsoft.Office.Interop.Excel (Excel, a host program reached over COM). A plain
' workbook model in memory: an application with workbooks and sheets, sheets holding cell texts,
' Paste taking the HTML table that the caller put on the clipboard, SpecialCells giving the last
' used cell, and ranges holding the formats set on them. Only the members 001_Planer calls.
' A host made visible shows its workbook: when Visible becomes True the active workbook is saved
' as .xlsx into the temp folder and that file's path is written to the console.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCellType
        xlCellTypeLastCell
    End Enum

    Public Enum XlHAlign
        xlHAlignLeft
        xlHAlignCenter
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom
        xlEdgeRight
    End Enum

    Public Enum XlLineStyle
        xlContinuous
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlWindowState
        xlMaximized
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property ActiveWorkbook As Workbook
        Public ReadOnly Property ActiveWindow As New Window()
        Public Property ScreenUpdating As Boolean = True
        Private _visible As Boolean
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value AndAlso Not _visible AndAlso ActiveWorkbook IsNot Nothing Then
                    Dim strFullName = ActiveWorkbook.FullName
                    Dim strPath = IO.Path.Combine(IO.Path.GetTempPath(), "Excel_" & Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".xlsx")
                    Try
                        ActiveWorkbook.SaveAs(strPath)
                        Console.WriteLine(strPath)
                    Catch ex As Exception ' showing never fails in the host
                        Console.WriteLine("Excel stand-in: " & strPath & " not saved: " & ex.Message)
                    End Try
                    ActiveWorkbook.FullName = strFullName ' the shown copy is not where a later Save writes
                End If
                _visible = value
            End Set
        End Property
        Public Property DisplayAlerts As Boolean = True

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return ActiveWorkbook.ActiveSheet.Range(Cell1, Cell2)
        End Function

        Public Sub Quit()
            Workbooks.List.Clear()
            ActiveWorkbook = Nothing
        End Sub
    End Class

    <ProgId("Excel.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application
        Friend ReadOnly List As New List(Of Workbook)
        Friend Sub New(app As Application)
            _app = app
        End Sub
        Public Function Add() As Workbook
            Dim wb As New Workbook(_app)
            List.Add(wb)
            _app.ActiveWorkbook = wb
            Return wb
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As Sheets
        Public Property ActiveSheet As _Worksheet
        Friend Sub New(app As Application)
            Worksheets = New Sheets(Me, app)
            Worksheets.Add()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly _book As Workbook
        Private ReadOnly _app As Application
        Public ReadOnly List As New List(Of _Worksheet)
        Friend Sub New(book As Workbook, app As Application)
            _book = book
            _app = app
        End Sub
        ' Like Excel, a new sheet goes before the given one (else the active one) and becomes active.
        Public Function Add(Optional Before As Object = Nothing) As _Worksheet
            Dim ws As New Worksheet(_app)
            ws.Name = "Tabelle" & (List.Count + 1).ToString
            Dim pos = If(Before IsNot Nothing, List.IndexOf(DirectCast(Before, _Worksheet)), If(_book.ActiveSheet Is Nothing, List.Count, List.IndexOf(_book.ActiveSheet)))
            List.Insert(pos, ws)
            _book.ActiveSheet = ws
            Return ws
        End Function
    End Class

    Public Class Window
        Public Property SplitColumn As Integer
        Public Property SplitRow As Integer
        Public Property FreezePanes As Boolean
        Public Property WindowState As XlWindowState
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Weight As Object
        Public Property Color As Object
    End Class

    ' Worksheet is the sheet type 011's ModExcel names; every sheet Sheets.Add makes is one.
    Public Class Worksheet
        Inherits _Worksheet
        Friend Sub New(app As Application)
            MyBase.New(app)
        End Sub
    End Class

    Public Class _Worksheet
        Public Property Name As String
        Public ReadOnly Property Application As Application
        ' Cell values (texts, or numbers/dates as written) by (row, column), both 1-based.
        Public ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Friend Sub New(app As Application)
            Application = app
        End Sub

        ' Removes the sheet from its workbook; a deleted active sheet hands over to the first one left.
        Public Sub Delete()
            For Each wb In Application.Workbooks.List
                If wb.Worksheets.List.Remove(Me) Then
                    If wb.ActiveSheet Is Me Then wb.ActiveSheet = If(wb.Worksheets.List.Count > 0, wb.Worksheets.List(0), Nothing)
                    Exit For
                End If
            Next
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            ' Two cells (Range objects) span the range between them (011 ModExcel).
            If TypeOf Cell1 Is Range Then Return SpanOf(DirectCast(Cell1, Range), If(TryCast(Cell2, Range), DirectCast(Cell1, Range)))
            Dim a As String = CStr(Cell1)
            If Cell2 Is Nothing AndAlso a.Contains(":") Then
                Cell2 = a.Split(":"c)(1)
                a = a.Split(":"c)(0)
            End If
            Dim r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer
            ParseAddress(a, r1, c1)
            If Cell2 Is Nothing Then
                r2 = r1 : c2 = c1
            Else
                ParseAddress(CStr(Cell2), r2, c2)
            End If
            Return New Range(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        ' "A:C" gives whole columns; a number one column, none all (011 ModExcel).
        Public Function Columns(Optional Index As Object = Nothing) As Range
            If Index Is Nothing Then Return New Range(Me, 1, 1, 1048576, 16384)
            If IsNumeric(Index) Then Return New Range(Me, 1, CInt(Index), 1048576, CInt(Index))
            Dim parts = CStr(Index).Split(":"c)
            Dim r As Integer, c1 As Integer, c2 As Integer
            ParseAddress(parts(0) & "1", r, c1)
            ParseAddress(parts(parts.Length - 1) & "1", r, c2)
            Return New Range(Me, 1, c1, 1048576, c2)
        End Function

        ' Pastes the HTML table (or tab-separated text) on the clipboard from the destination's top-left cell.
        Public Sub Paste(Optional Destination As Object = Nothing)
            Dim dest As Range = If(TryCast(Destination, Range), Range("A1"))
            Dim text As String = System.Windows.Forms.Clipboard.GetText()
            Dim rowIndex = 0
            If text.IndexOf("<tr", StringComparison.OrdinalIgnoreCase) >= 0 Then
                For Each tr As Match In Regex.Matches(text, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                    Dim colIndex = 0
                    For Each td As Match In Regex.Matches(tr.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                        Dim value = System.Net.WebUtility.HtmlDecode(Regex.Replace(td.Groups(1).Value, "<[^>]+>", ""))
                        Values(Tuple.Create(dest.Row + rowIndex, dest.Column + colIndex)) = value
                        colIndex += 1
                    Next
                    rowIndex += 1
                Next
            Else
                For Each line In text.Replace(vbCr, "").Split(ChrW(10))
                    Dim colIndex = 0
                    For Each value In line.Split(ChrW(9))
                        Values(Tuple.Create(dest.Row + rowIndex, dest.Column + colIndex)) = value
                        colIndex += 1
                    Next
                    rowIndex += 1
                Next
            End If
        End Sub

        Friend Shared Sub ParseAddress(address As String, ByRef row As Integer, ByRef col As Integer)
            Dim m = Regex.Match(address.Replace("$", "").ToUpperInvariant(), "^([A-Z]+)(\d+)$")
            If Not m.Success Then Throw New COMException("Ungültiger Bezug: " & address)
            col = 0
            For Each ch In m.Groups(1).Value
                col = col * 26 + (AscW(ch) - 64)
            Next
            row = CInt(m.Groups(2).Value)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly _sheet As _Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly LastRow As Integer
        Public ReadOnly LastColumn As Integer
        Private ReadOnly _borders As New Dictionary(Of XlBordersIndex, Border)

        Friend Sub New(sheet As _Worksheet, row As Integer, col As Integer, lastRow As Integer, lastCol As Integer)
            _sheet = sheet
            Me.Row = row
            Column = col
            Me.LastRow = lastRow
            LastColumn = lastCol
        End Sub

        Public Property HorizontalAlignment As Object
        Public Property ColumnWidth As Object
        Public Property RowHeight As Object
        Public Property WrapText As Object
        Public Property MergeCells As Object
        Public Property Filtered As Boolean

        ' Only xlCellTypeLastCell: the cell at the last used row and the last used column.
        Public Function SpecialCells(Type As XlCellType) As Range
            Dim r = 1, c = 1
            For Each k In _sheet.Values.Keys
                r = Math.Max(r, k.Item1)
                c = Math.Max(c, k.Item2)
            Next
            Return New Range(_sheet, r, c, r, c)
        End Function

        ' With no index: the border of all edges of the range (011 UC_PlanerGrid).
        Public ReadOnly Property Borders(Optional Index As Object = Nothing) As Border
            Get
                Dim key = If(Index Is Nothing, CType(-1, XlBordersIndex), CType(Index, XlBordersIndex))
                If Not _borders.ContainsKey(key) Then _borders(key) = New Border()
                Return _borders(key)
            End Get
        End Property

        Public Function AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Criteria2 As Object = Nothing, Optional VisibleDropDown As Object = Nothing) As Object
            Filtered = True
            Return True
        End Function

        Public Function Autofit() As Object
            Return True
        End Function
    End Class

End Namespace
