Option Compare Text

Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Drawing
Imports System.ComponentModel

Partial Public Class rptEinsatzbericht
    Inherits DevExpress.XtraReports.UI.XtraReport

    ' Achtung: ist die Anzahl der Gerätegruppen+Einsatzarten des aktuellen Einsatzes größer als die Anzahl der vorhandenen Spalten, kann es zu Fehlern kommen!
    ' Muss dann vergrößert werden

    Friend WithEvents XrTableCell27 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents DetailReport1 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents GroupHeaderBand2 As DevExpress.XtraReports.UI.GroupHeaderBand

#Region "Einsatz-Gerätegruppen als Spaltenheader"

    Private Sub BuildHeaderFromDetail()
        ' --- Header-Tabelle passend zum Detail aufbauen -------------------------
        CaptureDesignerHeightsOnce()

        Dim rowGrp As XRTableRow = XrTable5.Rows(0)
        Dim rowGrpEa As XRTableRow = XrTable5.Rows(1)
        Dim rowDetail As XRTableRow = XrTable4.Rows(0)
        Dim baseCount As Integer = rowDetail.Cells.Count      ' Anzahl statischer Detail-Spalten
        ' Without detail columns there is nothing to align to, and the header table is left as it
        ' is.
        If baseCount = 0 Then Exit Sub

        ' -------- Geometrie für die Header-Tabelle anpassen ------------------------------
        ' exakt gleiche Lage wie Detailband
        XrTable5.Dpi = XrTable4.Dpi
        ' The header sits at Y 0 with the same X and size as the detail table, so the columns line
        ' up. SizeF sets the width again, together with the height.
        XrTable5.LocationF = New PointF(XrTable4.LocationF.X, 0)
        XrTable4.LocationF = New PointF(XrTable4.LocationF.X, 0)
        XrTable5.WidthF = XrTable4.WidthF
        XrTable5.SizeF = XrTable4.SizeF

        XrTable5.Borders = BorderSide.None
        ' Sicherstellen, dass Header- und Detail-Band die gleichen Padding-Einstellungen haben
        Me.GroupHeader1.Padding = New PaddingInfo(0, 0, 0, 0, XrTable5.Dpi) ' Padding Header-Band=0
        Me.Detail.Padding = New PaddingInfo(0, 0, 0, 0, XrTable4.Dpi) ' Padding Detail-Band=0

        ' add missing cells up to baseCount
        While rowGrp.Cells.Count < baseCount
            rowGrp.Cells.Add(New XRTableCell())
        End While
        While rowGrpEa.Cells.Count < baseCount
            rowGrpEa.Cells.Add(New XRTableCell())
        End While
        ' delete cells beyond baseCount
        While rowGrp.Cells.Count > baseCount
            rowGrp.Cells.RemoveAt(rowGrp.Cells.Count - 1)
        End While
        While rowGrpEa.Cells.Count > baseCount
            rowGrpEa.Cells.RemoveAt(rowGrpEa.Cells.Count - 1)
        End While

        ' ---------------------------------------------------------------------------------------------------------------
        '  Die Position der Referenz-Cell im Detail-Band wird ermittelt
        '  Ab dieser Position werden die dynamischen Header-Spalten belegt
        ' ---------------------------------------------------------------------------------------------------------------

        Dim splitAt As Integer = 6 ' Standardwert aus dem Design

        ' Wenn im Detail-Band die Referenz-Cell vorhanden ist, übernimm deren Spaltenindex
        Dim refCell As XRTableCell = TryCast(Me.FindControl("XrTableCell27", True), XRTableCell)
        ' The reference cell counts only if it sits in the detail row. Otherwise the design value
        ' 6 stays.
        If refCell IsNot Nothing AndAlso refCell.Parent Is rowDetail Then
            Dim refIdx = rowDetail.Cells.IndexOf(refCell)
            If refIdx >= 0 Then splitAt = refIdx
        End If

        ' Clamp (sicherheitshalber)
        splitAt = Math.Max(0, Math.Min(splitAt, baseCount))

        ' Anzahl der dynamischen Spalten ab splitAt
        Dim leadingCount As Integer = Math.Max(0, baseCount - splitAt)

        ' Header-Cells vor splitAt dienen als Vorlage für den Rahmen
        Dim grpHeaderCell As XRTableCell = rowGrp.Cells(Math.Max(0, Math.Min(rowGrp.Cells.Count - 1, splitAt - 1)))
        Dim grpEaHeaderCell As XRTableCell = rowGrpEa.Cells(Math.Max(0, Math.Min(rowGrpEa.Cells.Count - 1, splitAt - 1)))

        ' Farbe für Rahmen der Header-Cells
        Dim borderLight As Color = Color.FromArgb(166, 166, 166)
        Dim applyBorderStyle As Action(Of XRTableCell, XRTableCell) =
            Sub(srcCell As XRTableCell, dstCell As XRTableCell)
                dstCell.BorderColor = borderLight
                dstCell.BorderWidth = srcCell.BorderWidth
                dstCell.Borders = srcCell.Borders
            End Sub

        ' Breiten aller Detail-Cells in beide Header-Zeilen übernehmen
        For i As Integer = 0 To baseCount - 1
            Dim w = rowDetail.Cells(i).Weight
            rowGrp.Cells(i).Weight = w
            rowGrpEa.Cells(i).Weight = w

            applyBorderStyle(grpHeaderCell, rowGrp.Cells(i))
            applyBorderStyle(grpEaHeaderCell, rowGrpEa.Cells(i))

            ' Neither row can grow, so the heights stay as restored below. The lower row may wrap,
            ' but only within its fixed height.
            rowGrp.Cells(i).CanGrow = False
            rowGrp.Cells(i).WordWrap = False

            rowGrpEa.Cells(i).CanGrow = False
            rowGrpEa.Cells(i).WordWrap = True
        Next

        ' ---------------------------------------------------------------------------------------------------------------
        ' -------- Header-Einträge (GerätegruppeEinsatzart, Sort) erfassen ----------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------
        Dim withHeader As Boolean = dtHeaders IsNot Nothing AndAlso dtHeaders.Rows.Count > 0
        Dim grpGroupBy As ILookup(Of (String, Integer), DataRow) = Nothing
        If withHeader Then
            ' The key is (GerätegruppeEinsatzart, Sort), and rows with a null in either field are
            ' left out. A name gets a lower-row caption only if its (group, sort) pair appears
            ' here.
            grpGroupBy = dtHeaders.AsEnumerable().
                    Where(Function(r) Not r.IsNull("GerätegruppeEinsatzart") AndAlso Not r.IsNull("Sort")).
                    ToLookup(Function(r) (CStr(r("GerätegruppeEinsatzart")), Convert.ToInt32(r("Sort"))))
        End If

        ' ---------------------------------------------------------------------------------------------------------------
        ' -------- Spaltenheader ermitteln ----------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------
        ' Obere Zeile: Gerätegruppe, untere Zeile: Kategorie je Spalte
        Dim grpList2 = SortedNames.OrderBy(Function(x) x.Item2).ThenBy(Function(x) x.Item3).
                    Select(Function(x) New With {
                        .Name = x.Item1,
                        .Grp = x.Item2,
                        .Cat = If(withHeader AndAlso grpGroupBy.Contains((x.Item2, x.Item3)), x.Item1, String.Empty)
                    }).Take(leadingCount).ToList

        ' Columns with no entry get empty text. The upper-row texts are overwritten again when the
        ' groups are merged.
        For i = 0 To leadingCount - 1
            Dim column = splitAt + i
            ' Cat stays empty when there is no header data or no matching (group, sort) key.
            rowGrpEa.Cells(column).Text = If(i < grpList2.Count, grpList2(i).Cat, String.Empty)
        Next
        For i = 0 To leadingCount - 1
            Dim column = splitAt + i
            rowGrp.Cells(column).Text = If(i < grpList2.Count, grpList2(i).Grp, String.Empty)
        Next

        ' Spannweite der Gerätegruppe ermitteln und gleiche Gruppen in einer Cell zusammenführen
        Dim idx = 0
        Dim grpPos = 0
        While idx < grpList2.Count
            Dim curr = grpList2(idx).Grp
            Dim run = 1
            While idx + run < grpList2.Count AndAlso grpList2(idx + run).Grp = curr
                run += 1
            End While
            ' idx: aktueller Index, curr: aktuelle Gruppe, run: wieviele Spalten zur gleichen Gruppe gehören
            Dim totalWeight As Double = 0.0

            ' The merged width is the sum of the detail weights of the run. Weights 1.0 and 1.5
            ' give 2.5, so the group heading spans exactly those two columns.
            For k = 0 To run - 1
                Dim columnIndex = splitAt + idx + k
                totalWeight += rowDetail.Cells(columnIndex).Weight
            Next

            ' Header in die erste Cell der Gruppe schreiben
            Dim pos As XRTableCell = rowGrp.Cells(splitAt + grpPos)
            pos.Text = curr
            pos.Weight = totalWeight
            pos.CanGrow = False                     ' Die Gerätegruppen sollen nicht auf mehrere Zeilen umbrechen können, damit die Cell-Breite stimmt
            pos.WordWrap = False                     ' Die Gerätegruppen sollen nicht auf mehrere Zeilen umbrechen können, damit die Cell-Breite stimmt
            ' Rest löschen
            For j = 1 To run - 1
                ' Each RemoveAt shifts the later cells left, so the same index removes the next
                ' column of the run every time. The merged cell holds the summed weight, so the
                ' row keeps the detail width.
                rowGrp.Cells.RemoveAt(splitAt + grpPos + 1)
            Next
            idx += run
            grpPos += 1
        End While

        ' ---------------------------------------------------------------------------------------------------------------
        ' -------- Leere Gerätegruppen-Cells nach den belegten Spalten ----------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------
        Dim firstEmptyG As Integer = splitAt + grpPos
        For i = firstEmptyG To Math.Min(baseCount - 1, rowGrp.Cells.Count - 1)
            Dim grpEmptyCell As XRTableCell = rowGrp.Cells(i)
            grpEmptyCell.Text = String.Empty
            ' The row lost (grpList2.Count - grpPos) cells in the merge, so row cell i lines up
            ' with detail column i + that offset. With 5 entries in 2 groups, 3 cells were removed
            ' and row cell 8 takes the weight of detail column 11.
            grpEmptyCell.Weight = rowDetail.Cells(i + grpList2.Count - grpPos).Weight
            grpEmptyCell.Borders = BorderSide.All
            grpEmptyCell.BorderColor = borderLight
            grpEmptyCell.BorderWidth = grpHeaderCell.BorderWidth
            grpEmptyCell.CanGrow = False
            grpEmptyCell.WordWrap = False
        Next

        ' Innere horizontale Linien zwischen den Header-Zeilen deaktivieren
        For i = 0 To rowGrp.Cells.Count - 1
            rowGrp.Cells(i).Borders = rowGrp.Cells(i).Borders And Not BorderSide.Bottom
        Next
        For i = 0 To rowGrpEa.Cells.Count - 1
            rowGrpEa.Cells(i).Borders = rowGrpEa.Cells(i).Borders And Not BorderSide.Top
        Next

        ' Zeilenhöhen aus dem Design wiederherstellen
        rowGrp.HeightF = origGrpH
        rowGrpEa.HeightF = origCatH

        ' Band-Höhen setzen
        GroupHeader1.HeightF = rowGrp.HeightF + rowGrpEa.HeightF
        Detail.HeightF = XrTable4.HeightF

        ' Header-Band auf jeder Seite wiederholen
        GroupHeader1.RepeatEveryPage = True

    End Sub
#End Region

#Region "Summentabellen Einsatzergebnis"
    Private Sub GroupHeaderBand2_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderBand2.BeforePrint
        ' Source table with the header layout
        Dim grpHeader0 = TryCast(Me.GroupHeader1.FindControl("XrTable5", False), XRTable)

        If grpHeader0 Is Nothing Then Exit Sub
        ' Clone the table so the original design stays untouched
        Dim tblSums As XRTable = CloneTableSafe(grpHeader0, "XrTableSummen")

        ' --- formatting for Table Summen
        If tblSums.Rows.Count > 0 Then
            For Each cell As XRTableCell In tblSums.Rows(0).Cells
                cell.WordWrap = False ' Kein Zeilenumbruch in der Tabelle Summen-Überschriften
                cell.Multiline = False             ' verhindert Zeilen-Umbruch/Zeilenvergrößerung

                cell.CanShrink = False               ' Inhalt nicht schrumpfen
                cell.TextAlignment = TextAlignment.MiddleCenter
                cell.Padding = New PaddingInfo(2, 2, 2, 2, 96)
            Next
        End If
        ' Headers are matched by whole text, ignoring case. A heading missing from the first row
        ' leaves the table unchanged.
        HideColumnByHeaderText(tblSums, "Beginn")   ' hide column
        HideColumnByHeaderText(tblSums, "Ende")   ' hide column
        ReplaceUnderHeader(tblSums, "hh:mm:ss", "Std") ' replace "hh:mm:ss" with "Std"
        RenameHeader(tblSums, "Straße", "Standzeit") ' rename head

        ' ---------- Einfügen in Band über Bands -----------------------------
        Dim bandG2 = TryCast(DetailReport1.Bands("GroupHeaderBand2"), GroupHeaderBand)
        If bandG2 IsNot Nothing Then
            Dim oldSums As XRControl = bandG2.FindControl("XrTableSummen", False)
            If oldSums IsNot Nothing Then bandG2.Controls.Remove(oldSums)
            bandG2.Controls.Add(tblSums)
            ' The band grows to the bottom edge of the inserted table.
            bandG2.HeightF = tblSums.LocationF.Y + tblSums.HeightF
        End If

    End Sub

    ' Capture ColumnSpan (if any)
    Private Function GetColumnSpan(cell As XRTableCell) As Integer
        ' ColumnSpan is read by reflection. When XRTableCell has no such property, every cell
        ' counts as spanning 1.
        Dim propColSpan = GetType(XRTableCell).GetProperty("ColumnSpan")
        If propColSpan Is Nothing Then Return 1 ' No ColumnSpan property

        Dim spanVal = propColSpan.GetValue(cell)
        If spanVal Is Nothing Then Return 1
        Return CInt(spanVal)
    End Function

    ' Apply ColumnSpan to cloned cell
    Private Sub SetColumnSpan(cell As XRTableCell, span As Integer)
        Dim propColSpan = GetType(XRTableCell).GetProperty("ColumnSpan")
        If propColSpan IsNot Nothing Then
            propColSpan.SetValue(cell, span)
        End If
    End Sub

    ''' <summary>
    ''' Formatting, weights, spans, texts and expression bindings are copied; other cell properties
    ''' are not. BeginInit/EndInit bracket the row building.
    ''' </summary>
    Private Function CloneTableSafe(src As XRTable, newName As String) As XRTable

        Dim newTable As New XRTable With {
            .Name = newName,
            .LocationF = src.LocationF, '   position (LocationF)
            .SizeF = src.SizeF,   '   dimensions     (SizeF)
            .Dpi = src.Dpi,
            .Borders = src.Borders,
            .BorderWidth = src.BorderWidth,
            .BorderColor = src.BorderColor,
            .TextAlignment = src.TextAlignment,     ' alignment (TextAlignment)
            .BackColor = src.BackColor,
            .ForeColor = src.ForeColor
        }

        If src.Font IsNot Nothing Then newTable.Font = src.Font
        ' Copy Padding
        newTable.Padding = src.Padding

        newTable.BeginInit()
        For Each srcRowObj As XRTableRow In src.Rows
            If srcRowObj Is Nothing Then Continue For
            Dim newRow As New XRTableRow With {
                .HeightF = srcRowObj.HeightF,
                .Weight = srcRowObj.Weight
            }

            For Each srcCellObj As XRTableCell In srcRowObj.Cells
                If srcCellObj Is Nothing Then Continue For
                Dim NewCell As New XRTableCell
                ' jetzt erst Weight zuweisen
                NewCell.Weight = srcCellObj.Weight

                If srcCellObj.Font IsNot Nothing Then
                    NewCell.Font = srcCellObj.Font
                End If
                NewCell.Padding = srcCellObj.Padding

                ' Borders/Rahmen Setzen
                NewCell.Borders = srcCellObj.Borders
                NewCell.BorderWidth = srcCellObj.BorderWidth
                NewCell.BorderColor = srcCellObj.BorderColor
                NewCell.TextAlignment = srcCellObj.TextAlignment
                ' Farben kopieren
                NewCell.BackColor = srcCellObj.BackColor              ' background color (BackColor)
                NewCell.ForeColor = srcCellObj.ForeColor              ' foreground color (ForeColor)

                NewCell.Multiline = srcCellObj.Multiline         ' Mehrzeiligkeit übernehmen

                ' An empty format string is not copied, so the new cell keeps its own default.
                If Not String.IsNullOrEmpty(srcCellObj.TextFormatString) Then NewCell.TextFormatString = srcCellObj.TextFormatString  ' StringFormat (XRLabel)

                ' RowSpan kopieren, falls genutzt
                NewCell.RowSpan = srcCellObj.RowSpan
                ' ColumnSpan kopieren, falls genutzt / vorhanden 
                Dim colSpan As Integer = GetColumnSpan(srcCellObj)
                If colSpan > 1 Then
                    SetColumnSpan(NewCell, colSpan)
                End If

                ' jetzt erst Text zuweisen
                NewCell.Text = If(srcCellObj.Text, String.Empty)

                If srcCellObj.ExpressionBindings IsNot Nothing AndAlso srcCellObj.ExpressionBindings.Count > 0 Then
                    For Each binding In srcCellObj.ExpressionBindings
                        If binding Is Nothing Then Continue For
                        ' New ExpressionBinding objects are made, so the clone shares no binding
                        ' instances with the source cells.
                        NewCell.ExpressionBindings.Add(New ExpressionBinding(binding.EventName, binding.PropertyName, binding.Expression))
                    Next
                End If

                newRow.Cells.Add(NewCell)
            Next
            ' append row to table
            newTable.Rows.Add(newRow)
        Next
        newTable.EndInit()
        Return newTable
    End Function

    ' Helper: hides column in table by header text (searches first header row)
    Private Sub HideColumnByHeaderText(ByVal tbl As XRTable, ByVal headerText As String)
        ' The table needs at least one row. Matching is on the whole cell text, ignoring case.
        Dim hdr As XRTableRow = tbl.Rows(0)

        Dim target As XRTableCell = CellByText(hdr, headerText)
        If target Is Nothing Then Return

        Dim colIdx As Integer = hdr.Cells.IndexOf(target)
        ' clear matching index cell in all rows
        For Each row As XRTableRow In tbl.Rows
            ' Rows with fewer cells than colIdx + 1 are skipped. Only text, bindings and borders
            ' are cleared, so the column keeps its width.
            If colIdx < row.Cells.Count Then
                Dim cell As XRTableCell = row.Cells(colIdx)
                cell.Text = ""
                cell.ExpressionBindings.Clear()
                cell.Borders = BorderSide.None
            End If
        Next
    End Sub

    ' Helper: replaces text in the second header row
    Private Sub ReplaceUnderHeader(ByVal tbl As XRTable, ByVal underText As String, ByVal newText As String)
        If tbl.Rows.Count < 2 Then Return

        Dim subRow As XRTableRow = tbl.Rows(1)
        For Each cell As XRTableCell In subRow.Cells
            ' Only the second row is searched. Every cell whose whole text matches is replaced,
            ' not just the first.
            If String.Equals(If(cell.Text, ""), underText, StringComparison.OrdinalIgnoreCase) Then
                cell.Text = newText
            End If
        Next
    End Sub

    ' Helper neuer Text für Spalte
    Private Sub RenameHeader(ByVal tbl As XRTable, ByVal oldText As String, ByVal newText As String)
        Dim hdr As XRTableRow = tbl.Rows(0)
        Dim target As XRTableCell = CellByText(hdr, oldText)
        If target IsNot Nothing Then
            target.Text = newText
        End If
    End Sub

    ' Helper: finds XRTableCell in row that exactly matches text (case-insensitive)
    Private Function CellByText(ByVal row As XRTableRow, ByVal txt As String) As XRTableCell
        For Each cell As XRTableCell In row.Cells
            If String.Equals(If(cell.Text, ""), txt, StringComparison.OrdinalIgnoreCase) Then
                Return cell
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Summentabellen pro Gerätegruppe"
    ' Summen-Formeln für die Spalten der Summen-Tabelle setzen (nur einmal)
    Private Sub GroupHeaderBand3_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderBand3.BeforePrint
        ' Skip if already built
        If tableSummaryBuilt Then Return

        Const startIdx As Integer = 87          ' Nummer der ersten Summen-Cell

        ' number of columns for sums table
        Dim anz = Math.Min(SortedNames.Count, 9)

        For col As Integer = 0 To anz - 1
            Dim geraet As (String, String, Integer) = SortedNames.Item(col)

            ' Formatstring auswählen
            Dim rowsFormat = dtHeaders.AsEnumerable().Where(Function(r) r.Field(Of String)("GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID") = geraet.Item1)
            Dim formatText As String = rowsFormat.Select(Function(r) r.Field(Of String)("FormatString")).FirstOrDefault()

            Dim textExpression = "[" & geraet.Item1 & "]"            ' Feldname aus dem Tuple

            ' Binding für die Summen-Cell "XrTableCell<n>"
            Dim binding As New ExpressionBinding("BeforePrint", "Text", textExpression)
            ' The sum cells are found by name, one per column from startIdx on. Column 2 binds
            ' XrTableCell89, and cells that are not found are skipped.
            Dim num As Integer = startIdx + col
            Dim nameCell = "XrTableCell" & num.ToString
            Dim xrt5 As XRTableCell = DirectCast(Me.FindControl(nameCell, True), XRTableCell)
            If xrt5 IsNot Nothing Then
                xrt5.ExpressionBindings.Clear()
                xrt5.ExpressionBindings.Add(binding)
                ' Formatstring
                xrt5.TextFormatString = "{0:" & formatText & "}"

                ' Summen-Formel an die Cell anhängen
                Dim sum As New DevExpress.XtraReports.UI.XRSummary() With {
                    .Func = SummaryFunc.Sum,
                    .Running = SummaryRunning.Group,
                    .IgnoreNullValues = True
                }
                xrt5.Summary = sum
            End If

        Next

        ' Sum Table has been filled with Summary-Formulas
        tableSummaryBuilt = True

    End Sub

#End Region
End Class
