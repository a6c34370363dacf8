' Stand-in for Microsoft.Office.Interop.Excel, the members 011_ValtaRel's ModExcel calls: cells
' indexed and written through ranges, values and 2-D value arrays, fonts/fills/formats held on the
' range, whole columns and the used range, and workbooks saved to / opened from .xlsx files through
' ClosedXML (cell values and formulas).
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlBorderWeight
        xlMedium = -4138
        xlThin = 2
    End Enum

    Public Enum XlAutoFilterOperator
        xlFilterCellColor = 8
    End Enum

    Public Enum Constants
        xlCenter = -4108
    End Enum

    Public Class Font
        Public Property Bold As Object
        Public Property Size As Object
        Public Property Color As Object
        Public Property Name As Object
    End Class

    Public Class Interior
        Public Property Color As Object
    End Class

    Partial Public Class Application
        ''' <summary>
        ''' Stored only and never read in this stub, whereas Excel switches its recalculation mode
        ''' when this is set.
        ''' </summary>
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public Property UseSystemSeparators As Boolean = True

        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells
            End Get
        End Property

        Public Function Columns(Optional Index As Object = Nothing) As Range
            Return ActiveWorkbook.ActiveSheet.Columns(Index)
        End Function

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property
    End Class

    Partial Public Class Workbooks
        ' Opens an .xlsx: every non-empty cell of each sheet with its value (number, date, boolean or
        ' text) and its formula.
        Public Function Open(Filename As String) As Workbook
            Dim wb = Add()
            Using xl As New XLWorkbook(Filename)
                Dim first = True
                For Each src In xl.Worksheets
                    Dim ws = If(first, wb.ActiveSheet, wb.Worksheets.Add())
                    first = False
                    ws.Name = src.Name
                    For Each c In src.CellsUsed()
                        ws.Values(Tuple.Create(c.Address.RowNumber, c.Address.ColumnNumber)) = CellValue(c)
                        If c.HasFormula Then ws.Formulas(Tuple.Create(c.Address.RowNumber, c.Address.ColumnNumber)) = c.FormulaR1C1
                    Next
                Next
            End Using
            wb.FullName = Filename
            Return wb
        End Function

        Private Shared Function CellValue(c As IXLCell) As Object
            Select Case c.Value.Type
                Case XLDataType.Number : Return c.Value.GetNumber()
                Case XLDataType.DateTime : Return c.Value.GetDateTime()
                Case XLDataType.Boolean : Return c.Value.GetBoolean()
                Case XLDataType.Text : Return c.Value.GetText()
            End Select
            Return c.GetFormattedString()
        End Function
    End Class

    Partial Public Class Workbook
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        ' Writes the cell values and formulas of every sheet (in sheet order) to an .xlsx file, which
        ' the workbook's later Save writes again.
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            ' FileFormat is ignored in this stub and an .xlsx is always written, whereas Excel
            ' saves in the given format.
            Using xl As New XLWorkbook()
                For Each ws In Worksheets.List
                    Dim target = xl.Worksheets.Add(ws.Name)
                    For Each kv In ws.Values
                        target.Cell(kv.Key.Item1, kv.Key.Item2).Value = XLCellValue.FromObject(kv.Value)
                    Next
                    For Each kv In ws.Formulas
                        target.Cell(kv.Key.Item1, kv.Key.Item2).FormulaR1C1 = kv.Value
                    Next
                Next
                xl.SaveAs(CStr(Filename))
            End Using
            FullName = CStr(Filename)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing)
            ' Without Filename nothing is saved in this stub, whereas Excel with SaveChanges True
            ' saves to the workbook's current file.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso Filename IsNot Nothing Then SaveAs(Filename)
            Worksheets.List.Clear()
        End Sub
    End Class

    Partial Public Class Sheets
        ' Sheets(1): 1-based like Excel.
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                ' An unknown name gives Nothing in this stub, whereas Excel throws.
                If TypeOf Index Is String Then Return List.Find(Function(w) w.Name = CStr(Index))
                Return List(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Partial Public Class _Worksheet
        ' From A1 to the last used row and column.
        Public ReadOnly Property UsedRange As Range
            Get
                Dim last = Cells.SpecialCells(XlCellType.xlCellTypeLastCell)
                ' Always starts at A1 in this stub, whereas Excel's UsedRange starts at the first
                ' used cell.
                Return New Range(Me, 1, 1, last.Row, last.Column)
            End Get
        End Property

        Public Sub Activate()
            Application.ActiveWorkbook.ActiveSheet = Me
        End Sub

        Friend Function SpanOf(a As Range, b As Range) As Range
            Return New Range(Me, Math.Min(a.Row, b.Row), Math.Min(a.Column, b.Column), Math.Max(a.LastRow, b.LastRow), Math.Max(a.LastColumn, b.LastColumn))
        End Function
    End Class

    Partial Public Class Range
        ''' <summary>
        ''' Each Range object gets its own Font and Interior, and they are never saved, so
        ''' formatting set here is lost, unlike Excel, which formats the cells.
        ''' </summary>
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property Interior As New Interior()
        Public Property NumberFormat As Object
        Public Property Style As Object
        Public Property Formula As Object
        Public ReadOnly Property Comment As String
        ' 1 = Rows, 2 = Columns of a range: Count and Item(i) go by rows or by columns.
        Private _axis As Integer

        ' Cells(row, column) relative to the range's first cell; setting it writes that cell.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If ColumnIndex Is Nothing Then
                    ' Columns.Item(i) / Rows.Item(i): the i-th column or row of the range.
                    If _axis = 2 Then
                        Return New Range(_sheet, Row, Column + CInt(RowIndex) - 1, LastRow, Column + CInt(RowIndex) - 1)
                    End If
                    ' Without Rows or Columns this gives the i-th row, whereas Excel's Item(i)
                    ' counts single cells across each row.
                    Return New Range(_sheet, Row + CInt(RowIndex) - 1, Column, Row + CInt(RowIndex) - 1, LastColumn)
                End If
                ' The column as a number or by its letters (Cells(row, "A")).
                Dim col As Integer, r0 As Integer
                If IsNumeric(ColumnIndex) Then col = CInt(ColumnIndex) Else _Worksheet.ParseAddress(CStr(ColumnIndex) & "1", r0, col)
                Dim r = Row + CInt(RowIndex) - 1, c = Column + col - 1
                Return New Range(_sheet, r, c, r, c)
            End Get
            Set(value As Object)
                DirectCast(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If _axis = 1 Then Return LastRow - Row + 1
                If _axis = 2 Then Return LastColumn - Column + 1
                Return (LastRow - Row + 1) * (LastColumn - Column + 1)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {._axis = 1}
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_sheet, Row, Column, LastRow, LastColumn) With {._axis = 2}
            End Get
        End Property

        ' A single cell gives its text; a 2-D array (0- or 1-based) is written from the first cell on.
        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                _sheet.Values.TryGetValue(Tuple.Create(Row, Column), v)
                ' Only the first cell's value is returned, whereas Excel gives a 2-D array for a
                ' range of several cells.
                Return v
            End Get
            Set(value As Object)
                Dim arr = TryCast(value, Array)
                ' The whole array is written whatever the range's size, whereas Excel writes only
                ' within the range and fills cells beyond the array with #N/A.
                If arr IsNot Nothing AndAlso arr.Rank = 2 Then
                    For i = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                        For j = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                            SetCell(Row + i - arr.GetLowerBound(0), Column + j - arr.GetLowerBound(1), arr.GetValue(i, j))
                        Next
                    Next
                Else
                    For r = Row To Math.Min(LastRow, Row + 10000)
                        For c = Column To Math.Min(LastColumn, Column + 1000)
                            SetCell(r, c, value)
                        Next
                    Next
                End If
            End Set
        End Property

        ' The range's values as a 1-based 2-D array, as Excel hands them out (one cell: its value),
        ' dates as serial numbers; setting it writes as Value does.
        Public Property Value2 As Object
            Get
                If Row = LastRow AndAlso Column = LastColumn Then Return If(TypeOf Value Is Date, CDate(Value).ToOADate(), Value)
                Dim arr = Array.CreateInstance(GetType(Object), New Integer() {LastRow - Row + 1, LastColumn - Column + 1}, New Integer() {1, 1})
                For r = Row To LastRow
                    For c = Column To LastColumn
                        Dim v As Object = Nothing
                        If _sheet.Values.TryGetValue(Tuple.Create(r, c), v) Then arr.SetValue(If(TypeOf v Is Date, CDate(v).ToOADate(), v), r - Row + 1, c - Column + 1)
                    Next
                Next
                Return arr
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        ' "A1" or "$A$1".
        Public Function Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True) As String
            Dim col = "", n = Column
            While n > 0
                col = ChrW(65 + (n - 1) Mod 26) & col
                n = (n - 1) \ 26
            End While
            Return If(CBool(ColumnAbsolute), "$", "") & col & If(CBool(RowAbsolute), "$", "") & Row
        End Function

        Public Function [Select]() As Object
            _sheet.Application.ActiveWorkbook.ActiveSheet = _sheet
            Return True
        End Function

        Public Sub Merge()
            MergeCells = True
        End Sub

        Public Function AddComment(Optional Text As Object = Nothing) As Object
            _Comment = CStr(Text)
            Return _Comment
        End Function

        Private Sub SetCell(r As Integer, c As Integer, v As Object)
            If v Is Nothing OrElse IsDBNull(v) Then
                _sheet.Values.Remove(Tuple.Create(r, c))
            Else
                _sheet.Values(Tuple.Create(r, c)) = If(TypeOf v Is String OrElse TypeOf v Is Date OrElse TypeOf v Is Boolean OrElse IsNumeric(v), v, CStr(v))
            End If
            _sheet.Formulas.Remove(Tuple.Create(r, c))
        End Sub
    End Class

End Namespace
