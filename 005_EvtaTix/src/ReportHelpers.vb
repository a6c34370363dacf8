' Produces the SQL, header layout and PDF output for DevExpress reports. BuildNumberedSelect reads
' a table's schema and renames its columns to numeric aliases, so report bindings can address them
' by position. BuildHeader fills a units row and a merged heading row from a two-row result named
' "sqlColumns", then clears trailing columns through HideLastColumns_HorizontalSingle_NoVertical.
' The export lazily reads people from PersDatenFromUserID and renders one report per person.
' Option Compare Text makes every = between strings here culture-aware and case-insensitive; the
' String.Replace calls stay ordinal and case-sensitive.
Option Compare Text

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class ReportHelpers

    ''' <summary>
    ''' keyMode 1 or 2 adds a derived key column [0], keyMode 3 inserts an empty column [2], and any
    ''' other value only numbers the columns. Example: table columns A, B, C with keyMode 3 give
    ''' "[A] AS [1], '' AS [2], [B] AS [3], [C] AS [4]". The alias numbers follow the table's column
    ''' order, so reordering the table shifts every binding.
    ''' </summary>
    Public Shared Function BuildNumberedSelect(ByVal tableName As String, ByVal conn As SqlClient.SqlConnection, Optional ByVal keyMode As Integer = 0) As String
        Dim isPersNr As Boolean = (keyMode = 3)

        Dim dt As New DataTable()
        ' FillSchema only reads the column structure, so no row data is loaded; tableName is
        ' inserted verbatim into the SQL text.
        Using cmd As New SqlCommand("SELECT TOP 1 * FROM " & tableName, conn)
            Using da As New SqlDataAdapter(cmd)
                da.FillSchema(dt, SchemaType.Source)
            End Using
        End Using

        Dim shapes As New List(Of String)()

        If keyMode > 0 Then
                If dt.Columns.Count > 0 Then
                    Select Case keyMode
                        Case 1
                            '=== SQL GLOBAL ===
                            Dim src As String = dt.Columns(0).ColumnName.Replace("]", "]]")
                            ' Strips a leading "Gesamt" so 'Gesamt Nord' and 'GesamtNord' both
                            ' become 'Nord'. SQL Server's LEN ignores trailing blanks, so both
                            ' branches start after the six letters and LTRIM drops the space.
                            ' SUBSTRING with length 8000 takes the rest of the value.
                            shapes.Add("CASE " &
                                "WHEN [" & src & "] LIKE 'Gesamt %' " &
                                "     THEN LTRIM(SUBSTRING([" & src & "], LEN('Gesamt ') + 1, 8000)) " &
                                "WHEN [" & src & "] LIKE 'Gesamt%' " &
                                "     THEN LTRIM(SUBSTRING([" & src & "], LEN('Gesamt') + 1, 8000)) " &
                                "ELSE [" & src & "] END AS [0]")
                        Case 2
                            '=== KOSTENSTELLE ===
                            Dim hasBaulast As Boolean = dt.Columns.Contains("Baulast")
                            Dim hasZwischen As Boolean = dt.Columns.Contains("Zwischen")
                            ' With both columns the key reads 'Baulast Zwischen', and ISNULL keeps
                            ' a NULL part from nulling the whole key. If only Zwischen exists, the
                            ' first column is used.
                            If hasBaulast AndAlso hasZwischen Then
                                shapes.Add("ISNULL([Baulast],'') + ' ' + ISNULL([Zwischen],'') AS [0]")
                            ElseIf hasBaulast Then
                                shapes.Add("ISNULL([Baulast],'') AS [0]")
                            Else
                                Dim src As String = dt.Columns(0).ColumnName.Replace("]", "]]")
                                shapes.Add("[" & src & "] AS [0]")
                            End If
                    End Select
                End If
        End If


        Dim col As Integer = 1

        For i As Integer = 0 To dt.Columns.Count - 1
            ' This check runs only at the top of an iteration, so a one-column table never gets
            ' the empty [2] column.
            If isPersNr AndAlso col = 2 Then
                shapes.Add("'' AS [2]")
                col += 1
            End If

            Dim sourceName As String = dt.Columns(i).ColumnName.Replace("]", "]]")
            shapes.Add("[" & sourceName & "] AS [" & col.ToString() & "]")
            col += 1
        Next

        Return "SELECT " & String.Join(", ", shapes) & " FROM " & tableName
    End Function

    Public Shared Sub BuildHeader(ByVal groupTable As DevExpress.XtraReports.UI.XRTable,
                                  ByVal unitsTable As DevExpress.XtraReports.UI.XRTable,
                                  ByVal sql As DevExpress.DataAccess.Sql.SqlDataSource)
        ' Row 0 of the result holds the headings and row 1 the units, both read by column index.
        ' Each row needs at least as many values as the units row has cells.
        Dim cols = sql.Result("sqlColumns").ToList()

        Dim headRow = cols(0)
        Dim unitRow = cols(1)

        Dim baseRow As DevExpress.XtraReports.UI.XRTableRow = unitsTable.Rows(0)
        ' --- 1) Units-Header-Zeile ---
        For i As Integer = 0 To baseRow.Cells.Count - 1
            baseRow.Cells(i).Text = unitRow(i).ToString()
        Next

        ' --- 2) Kataloge-Zeile bauen (groupTable.Rows(0)) ---

        Dim catRow = groupTable.Rows(0)
        ' The first cell is kept as the appearance source before Clear removes it. Every rebuilt
        ' cell is cloned from it.
        Dim templateCell As DevExpress.XtraReports.UI.XRTableCell = catRow.Cells(0)

        catRow.Cells.Clear()

        Dim prevText As String = Nothing
        Dim groupWeight As Double = 0.0

        ' Runs of adjacent equal headings merge into one cell whose weight is the sum. Example:
        ' headings A, A, empty, B with weights 1, 1, 1, 2 give cells A(2), empty(1), B(2). Because
        ' of Option Compare Text, headings that differ only in case also merge.
        For i As Integer = 0 To baseRow.Cells.Count - 1

            Dim valText As String = headRow(i).ToString()

            ' --- Dummykennzahl unterdrücken ---
            If valText.IndexOf("Dummykennzahl", System.StringComparison.OrdinalIgnoreCase) >= 0 Then
                valText = String.Empty
            End If

            Dim w As Double = baseRow.Cells(i).Weight

            ' --- LEER oder Dummykennzahl → immer einzelne leere Zelle ---
            If String.IsNullOrEmpty(valText) Then
                ' An empty heading first closes any open group, then adds its own blank cell, so a
                ' blank column always separates groups.
                If prevText IsNot Nothing Then
                    Dim groupCell = CloneCellAppearance(templateCell)
                    groupCell.Text = prevText
                    groupCell.Weight = groupWeight
                    catRow.Cells.Add(groupCell)
                    prevText = Nothing
                    groupWeight = 0.0
                End If

                Dim emptyCell = CloneCellAppearance(templateCell)
                emptyCell.Text = String.Empty
                emptyCell.Weight = w
                catRow.Cells.Add(emptyCell)
                Continue For
            End If

            ' --- Normale gefüllte Zellen ---
            If prevText Is Nothing Then
                prevText = valText
                groupWeight = w
            ElseIf valText = prevText Then
                groupWeight += w
            Else
                ' Gruppe abschließen
                Dim groupCell = CloneCellAppearance(templateCell)
                groupCell.Text = prevText
                groupCell.Weight = groupWeight
                catRow.Cells.Add(groupCell)

                prevText = valText
                groupWeight = w
            End If

        Next

        ' Closes the group still open after the last column; without this step the final heading
        ' would be lost.
        If prevText IsNot Nothing Then
            Dim groupCell = CloneCellAppearance(templateCell)
            groupCell.Text = prevText
            groupCell.Weight = groupWeight
            catRow.Cells.Add(groupCell)
        End If

        ' --- 3) Rahmen vom Units-Header in die Kataloge-Zeile übernehmen
        For i As Integer = 0 To catRow.Cells.Count - 1
            Dim dst As XRControl = catRow.Cells(i)      ' Zelle in Kataloge-Zeile
            ' Borders are matched by cell index, and after merging the heading row can have fewer
            ' cells than the units row. Math.Min keeps the index in range by reusing the last
            ' units cell.
            Dim src = baseRow.Cells(Math.Min(i, baseRow.Cells.Count - 1))        ' korrespondierende Zelle im Units-Header

            dst.Borders = src.Borders
            dst.BorderColor = src.BorderColor
            dst.BorderWidth = src.BorderWidth
            dst.StylePriority.UseBorders = True
            dst.StylePriority.UseBorderColor = True
            dst.StylePriority.UseBorderWidth = True
        Next

        For Each c As XRControl In catRow.Cells
            ' Keeps the font family but forces 7 pt bold. Setting UseFont makes this local font
            ' win over any style.
            c.Font = New DXFont(c.Font.Name, 7, DevExpress.Drawing.DXFontStyle.Bold)
            c.StylePriority.UseFont = True
        Next

        ' Softhyphen einsetzen
        Dim unitHeadRow = unitsTable.Rows(0)
        For Each c As XRTableCell In unitHeadRow.Cells
            c.CanGrow = True
            c.CanShrink = True
            c.Multiline = True
            Dim t As String = c.Text
            ' U+00AD is a soft hyphen, which marks an optional break point so long words can wrap
            ' inside narrow cells.
            t = t.Replace("Salzmenge", "Salz" & ChrW(&HAD) & "menge")
            t = t.Replace("Solemenge", "Sole" & ChrW(&HAD) & "menge")
            c.Text = t
        Next
        For Each row As XRTableRow In groupTable.Rows
            For Each c As XRTableCell In row.Cells
                c.CanGrow = True
                c.CanShrink = True
                c.Multiline = True
                Dim t As String = c.Text
                t = t.Replace("Seitenpflug", "Seiten" & ChrW(&HAD) & "pflug")
                c.Text = t
            Next
        Next

        ' Counts cells per row. In the merged heading row the last five cells can therefore span a
        ' different number of columns than in the units row.
        HideLastColumns_HorizontalSingle_NoVertical(unitsTable, 5, True, Color.Transparent)
        HideLastColumns_HorizontalSingle_NoVertical(groupTable, 5, True, Color.Transparent)

    End Sub

    ''' <summary>
    ''' Copies only appearance. Text and Weight are left for the caller, and only the listed
    ''' StylePriority flags are carried over, so other priorities keep their defaults.
    ''' </summary>
    Public Shared Function CloneCellAppearance(template As XRTableCell) As XRTableCell
        Dim cell As New XRTableCell() With {
                    .Font = template.Font,
                    .ForeColor = template.ForeColor,
                    .BackColor = template.BackColor,
                    .Borders = template.Borders,
                    .BorderColor = template.BorderColor,
                    .BorderWidth = template.BorderWidth,
                    .TextAlignment = template.TextAlignment,
                    .Padding = template.Padding,
                    .Multiline = template.Multiline,
                    .CanGrow = template.CanGrow,
                    .StyleName = template.StyleName
                }
        cell.StylePriority.UseBackColor = template.StylePriority.UseBackColor
        cell.StylePriority.UseForeColor = template.StylePriority.UseForeColor
        cell.StylePriority.UseFont = template.StylePriority.UseFont
        cell.StylePriority.UseBorders = template.StylePriority.UseBorders
        cell.StylePriority.UseTextAlignment = template.StylePriority.UseTextAlignment
        cell.StylePriority.UsePadding = template.StylePriority.UsePadding
        Return cell
    End Function

    ''' <summary>
    ''' CreateDirectory does nothing if the folder already exists. Every pPersID value comes from
    ''' PersDatenFromUserID.
    ''' </summary>
    Public Shared Sub ExportiereEinzelPdfsProPersId(userId As Integer,
                                                    conn As SqlConnection,
                                                    zielOrdner As String)

        Directory.CreateDirectory(zielOrdner)

        ' Each person gets their own report instance. A failure for one person is caught, no file
        ' is written for them, and the loop goes on; the failures are passed on at the end.
        Dim fehler As New List(Of String)
        For Each p In PersDatenFromUserID(userId, conn)
            Try
                Using rpt As New rptLohndatenzusammenfassung()
                    rpt.RequestParameters = False
                    rpt.Parameters("pPersID").Value = p.persNr
                    rpt.CreateDocument()

                    ' Example: name "Müller, Hans" and number 0042 give "Mueller_ Hans_0042.pdf".
                    Dim fileName As String =
            MakeSafeFileName(p.NachUVorname) & "_" &
            MakeSafeFileName(p.persNr) & ".pdf"
                    Dim fullPath As String = Path.Combine(zielOrdner, fileName)
                    rpt.ExportToPdf(fullPath)
                End Using
            Catch ex As Exception
                fehler.Add(p.persNr & ": " & ex.Message)
            End Try
        Next
        ' The combined message lists every failure as "number: message", joined with "; ".
        If fehler.Count > 0 Then Throw New Exception("Kein PDF für " & String.Join("; ", fehler))
    End Sub

    ''' <summary>
    ''' Whitespace-only or Nothing input returns "". Umlauts are spelled out, commas become
    ''' underscores and invalid file-name characters become "_". A single pass turns double spaces
    ''' into one, so three spaces leave two.
    ''' </summary>
    Private Shared Function MakeSafeFileName(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return ""

        value = value.Trim()
        value = value.Replace("ä", "ae").Replace("Ä", "Ae")
        value = value.Replace("ö", "oe").Replace("Ö", "Oe")
        value = value.Replace("ü", "ue").Replace("Ü", "Ue")
        value = value.Replace("ß", "ss")
        value = value.Replace(",", "_")
        value = value.Replace("  ", " ")

        For Each ch In Path.GetInvalidFileNameChars()
            value = value.Replace(ch, "_"c)
        Next

        Return value
    End Function

    Public Shared Sub HideLastColumns_HorizontalSingle_NoVertical(table As XRTable,
                                                                  hideCount As Integer,
                                                                  Optional clearBackColor As Boolean = True,
                                                                  Optional backColor As Color = Nothing)
        If table Is Nothing OrElse table.Rows.Count = 0 OrElse hideCount <= 0 Then
            Return
        End If

        ' A Color parameter left at Nothing is Color.Empty, which this line turns into
        ' Transparent.
        If backColor = Nothing Then backColor = Color.Transparent

        For Each row As XRTableRow In table.Rows
            Dim total As Integer = row.Cells.Count
            If total = 0 Then Continue For

            ' Example: 8 cells with hideCount 5 clear cells 3 to 7; if hideCount is at least the
            ' cell count, the whole row is cleared.
            Dim firstToHide As Integer = Math.Max(0, total - hideCount)
            If firstToHide >= total Then Continue For

            For i As Integer = firstToHide To total - 1
                Dim cell As XRTableCell = row.Cells(i)
                DirectCast(cell, DevExpress.XtraReports.UI.XRFieldEmbeddableControl).Text = String.Empty
                ' Removing the style name and setting the StylePriority flags keeps a style from
                ' restoring the text, colour or borders that were just cleared.
                cell.StyleName = Nothing

                If clearBackColor Then
                    cell.BackColor = backColor
                    cell.StylePriority.UseBackColor = True
                End If

                ' Keeps only the bottom border. All becomes Bottom, while Left plus Top becomes
                ' none, which leaves a single horizontal line.
                Dim srcBorders As BorderSide = cell.Borders
                Dim newBorders As BorderSide = CType(0, BorderSide)

                If (srcBorders And BorderSide.Bottom) = BorderSide.Bottom Then
                    newBorders = newBorders Or BorderSide.Bottom
                End If

                cell.Borders = newBorders

                cell.StylePriority.UseBorders = True
                cell.StylePriority.UseBorderColor = True
                cell.StylePriority.UseBorderWidth = True

                cell.BorderColor = cell.BorderColor
                cell.BorderWidth = cell.BorderWidth
            Next
        Next

        ' Clearing the table style stops table-level styling from reaching the cleared cells.
        table.StyleName = Nothing
    End Sub

    ''' <summary>
    ''' Runs nothing until the first item is requested. Rows are ordered by name, then number, and
    ''' both values are trimmed.
    ''' </summary>
    Public Shared Iterator Function PersDatenFromUserID(userID As Integer,
                                                        conn As SqlClient.SqlConnection) As IEnumerable(Of (persNr As String, NachUVorname As String))

        Dim sql = "SELECT [Pers Nr], [Nach u Vorname] " &
              "FROM dbo.tmptblMonatLohnPersNr_A " &
              "WHERE UserID = @UserID " &
              "ORDER BY [Nach u Vorname], [Pers Nr]"

        Dim closeAfter As Boolean = False

        Try
            ' Opens the connection only if it is closed and remembers doing so, so a connection
            ' the caller opened is left open.
            If conn.State <> ConnectionState.Open Then
                conn.Open()
                closeAfter = True
            End If

            Using cmd As New SqlClient.SqlCommand(sql, conn)
                cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                Using rdr = cmd.ExecuteReader()

                    While rdr.Read()

                        Dim persNr As String = Convert.ToString(rdr(0)).Trim()
                        Dim nach As String = Convert.ToString(rdr(1)).Trim()

                        ' Rows where either value is NULL or blank are skipped, because
                        ' Convert.ToString turns DBNull into "".
                        If persNr = "" OrElse nach = "" Then
                            Continue While
                        End If

                        Yield (persNr, nach)

                    End While

                End Using
            End Using
        Finally
            ' The Finally block runs when enumeration ends or the For Each loop disposes the
            ' enumerator early. Only a connection opened here is closed.
            If closeAfter AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        End Try

    End Function


End Class
