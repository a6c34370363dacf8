' Stand-in for Microsoft.Office.Interop.Excel, the members 011_ValtaRel's planning grid export
' (UC_PlanerGrid) and invoice workbook (MainPage_Aufmaßübersicht) call: page setup and alignment held
' on sheet and range, whole rows, rows inserted into the held cells, a range resized or run to the end
' of its block, formulas in R1C1 or in German (local) A1 notation written to the cells, and a workbook
' saved again under the name it was opened or saved as.
Imports System.Linq
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
    End Enum

    Public Enum XlInsertShiftDirection
        xlShiftDown = -4121
    End Enum

    Public Enum XlDirection
        xlUp = -4162
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Class PageSetup
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
    End Class

    Partial Public Class Workbook
        ' The file the workbook was opened from or last saved as.
        Friend FullName As String

        Public Sub Save()
            SaveAs(FullName)
        End Sub
    End Class

    Partial Public Class _Worksheet
        ' Cell formulas (R1C1) by (row, column); a value written to a cell removes its formula.
        Public ReadOnly Formulas As New Dictionary(Of Tuple(Of Integer, Integer), String)
        Public ReadOnly Property PageSetup As New PageSetup()

        Public Sub [Select]()
            Activate()
        End Sub

        ' A number gives one row, none all rows.
        Public Function Rows(Optional Index As Object = Nothing) As Range
            If Index Is Nothing Then Return Cells.Rows
            Return New Range(Me, CInt(Index), 1, CInt(Index), 16384)
        End Function
    End Class

    Partial Public Class Range
        Public Property VerticalAlignment As Object

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(_sheet, Row, 1, LastRow, 16384)
            End Get
        End Property

        ' Moves the cells at and below the range (in its columns) down by its row count; like Excel, the
        ' sheet's formulas then point at the rows their references pointed at before.
        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object
            Dim n = LastRow - Row + 1
            Dim moved = _sheet.Values.Where(Function(kv) kv.Key.Item1 >= Row AndAlso kv.Key.Item2 >= Column AndAlso kv.Key.Item2 <= LastColumn).ToList()
            For Each kv In moved
                _sheet.Values.Remove(kv.Key)
            Next
            For Each kv In moved
                _sheet.Values(Tuple.Create(kv.Key.Item1 + n, kv.Key.Item2)) = kv.Value
            Next
            Dim formulas = _sheet.Formulas.ToList()
            _sheet.Formulas.Clear()
            For Each kv In formulas
                Dim oldRow = kv.Key.Item1, c = kv.Key.Item2
                Dim newRow = If(oldRow >= Row AndAlso c >= Column AndAlso c <= LastColumn, oldRow + n, oldRow)
                _sheet.Formulas(Tuple.Create(newRow, c)) = ShiftRowReferences(kv.Value, oldRow, newRow, n)
            Next
            Return True
        End Function

        ' Row parts of the R1C1 references (R, R[k], Rk; not in quoted texts): a target on this sheet at
        ' or below the first inserted row moves down by n; a relative one keeps its target.
        Private Function ShiftRowReferences(formula As String, oldRow As Integer, newRow As Integer, n As Integer) As String
            Dim parts = formula.Split(""""c)
            For i = 0 To parts.Length - 1 Step 2
                parts(i) = Regex.Replace(parts(i), "(?:(?<=!)|(?<![A-Za-z0-9_.'\]]))R(?:\[(-?\d+)\]|(\d+))?(?=C|:|[^A-Za-z0-9(]|$)",
                    Function(m)
                        Dim absolute = m.Groups(2).Success
                        Dim target = If(absolute, CInt(m.Groups(2).Value), oldRow + If(m.Groups(1).Success, CInt(m.Groups(1).Value), 0))
                        Dim otherSheet = m.Index > 0 AndAlso parts(i)(m.Index - 1) = "!"c
                        If target >= Row AndAlso Not otherSheet Then target += n
                        If absolute Then Return "R" & target
                        Return If(target = newRow, "R", "R[" & (target - newRow) & "]")
                    End Function)
            Next
            Return String.Join("""", parts)
        End Function

        Public Function Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Dim rows = If(RowSize Is Nothing, LastRow - Row + 1, CInt(RowSize))
            Dim cols = If(ColumnSize Is Nothing, LastColumn - Column + 1, CInt(ColumnSize))
            Return New Range(_sheet, Row, Column, Row + rows - 1, Column + cols - 1)
        End Function

        ' Like Ctrl+arrow from the first cell: to the end of its filled block, else to the next filled
        ' cell in that direction, else to the sheet's edge.
        Public Function [End](Direction As XlDirection) As Range
            Dim dr = If(Direction = XlDirection.xlUp, -1, If(Direction = XlDirection.xlDown, 1, 0))
            Dim dc = If(Direction = XlDirection.xlToLeft, -1, If(Direction = XlDirection.xlToRight, 1, 0))
            Dim r = Row, c = Column
            If IsFilled(r, c) AndAlso IsFilled(r + dr, c + dc) Then
                While IsFilled(r + dr, c + dc)
                    r += dr
                    c += dc
                End While
            Else
                Dim ahead = _sheet.Values.Keys.Concat(_sheet.Formulas.Keys).Where(Function(k) IsFilled(k.Item1, k.Item2) AndAlso
                    If(dc = 0, k.Item2 = c AndAlso (k.Item1 - r) * dr > 0, k.Item1 = r AndAlso (k.Item2 - c) * dc > 0)).ToList()
                If ahead.Count > 0 Then
                    Dim nearest = ahead.OrderBy(Function(k) Math.Abs(k.Item1 - r) + Math.Abs(k.Item2 - c)).First()
                    r = nearest.Item1
                    c = nearest.Item2
                ElseIf dc = 0 Then
                    r = If(dr < 0, 1, 1048576)
                Else
                    c = If(dc < 0, 1, 16384)
                End If
            End If
            Return New Range(_sheet, r, c, r, c)
        End Function

        Private Function IsFilled(r As Integer, c As Integer) As Boolean
            Dim v As Object = Nothing
            Return _sheet.Formulas.ContainsKey(Tuple.Create(r, c)) OrElse
                (_sheet.Values.TryGetValue(Tuple.Create(r, c), v) AndAlso v IsNot Nothing AndAlso CStr(v) <> "")
        End Function

        ' The same R1C1 formula in every cell of the range.
        Public WriteOnly Property FormulaR1C1 As Object
            Set(value As Object)
                For r = Row To LastRow
                    For c = Column To LastColumn
                        _sheet.Formulas(Tuple.Create(r, c)) = CStr(value)
                        _sheet.Values.Remove(Tuple.Create(r, c))
                    Next
                Next
            End Set
        End Property

        ' A German A1 formula written for the range's first cell; the other cells get it with its
        ' relative references moved, as Excel fills a range.
        Public WriteOnly Property FormulaLocal As Object
            Set(value As Object)
                Using xl As New XLWorkbook()
                    Dim cell = xl.AddWorksheet("Formel").Cell(Row, Column)
                    cell.FormulaA1 = FromGerman(CStr(value))
                    FormulaR1C1 = "=" & cell.FormulaR1C1
                End Using
            End Set
        End Property

        ' German function names, separators (;) and decimal commas outside of quoted texts.
        Private Shared ReadOnly GermanNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"RUNDEN", "ROUND"}, {"WENN", "IF"}, {"WENNFEHLER", "IFERROR"}, {"SVERWEIS", "VLOOKUP"},
            {"SUMME", "SUM"}, {"FALSCH", "FALSE"}, {"WAHR", "TRUE"}}

        Private Shared Function FromGerman(formula As String) As String
            Dim parts = formula.Split(""""c)
            For i = 0 To parts.Length - 1 Step 2
                Dim p = Regex.Replace(parts(i), "(\d),(\d)", "$1.$2").Replace(";", ",")
                parts(i) = Regex.Replace(p, "\b([A-ZÄÖÜ]+)\b(?=\s*\()|\b(FALSCH|WAHR)\b", Function(m) If(GermanNames.ContainsKey(m.Value), GermanNames(m.Value), m.Value), RegexOptions.IgnoreCase)
            Next
            Return String.Join("""", parts)
        End Function
    End Class

End Namespace
