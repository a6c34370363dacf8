' Builds an operations report from three per-user temporary tables that the stored procedure
' teleGetReportData fills when the report is constructed. The constructor gathers operation IDs
' from the user's filter table and passes them to that procedure, together with the three table
' names. When data is demanded, the report's three SQL queries are pointed at those tables. The
' third query's column list is built from the third table's numeric-named columns, and the
' translation table is loaded into dtHeaders. On the first report BeforePrint, up to nine detail
' cells are bound to the first sorted columns using format strings from dtHeaders, so that handler
' depends on SortedNames and dtHeaders being filled by DataSourceDemanded beforehand.
Option Compare Text

Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports cyneren.base

Partial Public Class rptEinsatzbericht
    Inherits XtraReport

    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents txtÜberschrift As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents txtFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTable4 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTable5 As DevExpress.XtraReports.UI.XRTable

    ''' <summary>
    ''' Schema-qualified names, assigned only after the procedure call returns. _tbl1 holds
    ''' translations and mapping, _tbl2 holds format strings, and _tbl3 holds the operation rows.
    ''' </summary>
    Private _tbl1 As String
    Private _tbl2 As String
    Private _tbl3 As String

    ''' <summary>
    ''' Filled by BuildDynamicSelectEinsatz and ordered by the numeric parts of ColName, not by
    ''' SortVal. SortVal is 0 both for unmapped columns and for a Sort value of 0.
    ''' </summary>
    Private SortedNames As New List(Of (ColName As String, GrpName As String, SortVal As Integer))
    ''' <summary>
    ''' The same seven names are excluded by a literal list in the mapping SQL, so both lists have
    ''' to change together.
    ''' </summary>
    Private ReadOnly FixedCols As String() = {"TeleEinsatzID", "VonZeit", "BisZeit", "Dauer", "Strecke", "Baulast", "Straße"}
    ' Original designer heights captured once in ctor
    Private origGroupHeight As Single
    ''' <summary>
    ''' Both stay 0 when XrTable5 has fewer than two rows.
    ''' </summary>
    Private origCatHeight As Single
    ''' <summary>
    ''' Loaded from _tbl1. EnsureDetailStructure looks up its ColumnName and FormatString fields.
    ''' </summary>
    Private dtHeaders As DataTable
    Private tableBuilt As Boolean = False
    Private tableSummaryBuilt As Boolean = False

    Private headerBuilt As Boolean = False
    ''' <summary>
    ''' Holds one weight per cell of the first row of XrTable4, in cell order.
    ''' </summary>
    Private colWeights As List(Of Double)
    Private origGrpH As Single
    Private origCatH As Single
    Private heightsCaptured As Boolean = False

    Public Sub New()
        Dim strSQL As String
        Dim tmpResult As IEnumerable
        ' The names include the report object ID and the user ID, so each variant and user gets
        ' separate tables. For example, object 142 and user 7 give tmptblEinsatzbericht1_142_7.
        Dim _strTabelle1 As String = "tmptblEinsatzbericht1_" & lngDBObjectID & "_" & lngActUserID
        Dim _strTabelle2 As String = "tmptblEinsatzbericht2_" & lngDBObjectID & "_" & lngActUserID
        Dim _strTabelle3 As String = "tmptblEinsatzbericht3_" & lngDBObjectID & "_" & lngActUserID

        Dim _tbl As New DataTable()
        _tbl.Columns.Add("TeleEinsatzID", GetType(Integer))

        InitializeComponent()

        If XrTable5.Rows.Count() >= 2 Then
            origGroupHeight = XrTable5.Rows(0).HeightF ' Gruppenkopf-Zeile
            origCatHeight = XrTable5.Rows(1).HeightF ' Kategorien-Zeile
        End If

        ' Every SqlDataSource in the report gets the shared connection parameters and a 600-second
        ' command timeout before any of its queries run.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600       ' in Sekunden
            End If
        Next

        ' A single integer column, whose rows become the table-valued parameter of type
        ' dbo.tblt_teleEinsatzIds.
        _tbl = New DataTable()
        _tbl.Columns.Add("TeleEinsatzID", GetType(Integer))

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
            ' If opening fails, the error is passed on and the procedure is not called.
            conn.Open()
            ' Achtung ColumnName in tmtblFlexiFilterIDUser ist eigentlich der FlexiFilterModulID -> Die SMALLINT sind jedoch um 100ZigMillionen zu groß für Integer
            tmpResult = SQL.GetValuesFromSQL($"SELECT FlexiFilterPK" &
                                             $" FROM tmptblFlexiFilterIDUser" &
                                             $" WHERE UserID = {lngActUserID}" &
                                             $" AND FlexiFilterModulID = {64};", conn, 0)
            ' This fixed ID is always the first row, so the parameter is never empty even when the
            ' user has no filter entries.
            _tbl.Rows.Add(250100015)
            For Each r As DataRow In tmpResult
                ' Null and non-numeric values are skipped. A value beyond Integer range
                ' makes CInt throw, and the error is passed on to the caller.
                If r("FlexiFilterPK") IsNot Nothing AndAlso IsNumeric(r("FlexiFilterPK")) Then
                    _tbl.Rows.Add(CInt(r("FlexiFilterPK")))
                End If
            Next
        End Using

        ' One column and zero rows, so the procedure receives an empty group-by list.
        Dim gbTable As New DataTable()
        gbTable.Columns.Add("columnName", GetType(String))   ' Dummy

        Try
            Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
                conn.Open()
                Using cmd = New SqlClient.SqlCommand("teleGetReportData", conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' This 120-second timeout applies only to the procedure call; report queries
                    ' use the 600 seconds set above.
                    cmd.CommandTimeout = 120

                    ' Table-Valued Parameter setzen

                    Dim p1 = cmd.Parameters.AddWithValue("@teleEinsatzIds", _tbl)
                    p1.SqlDbType = SqlDbType.Structured
                    p1.TypeName = "dbo.tblt_teleEinsatzIds"
                    Dim p2 = cmd.Parameters.AddWithValue("@groupByColumns", gbTable)
                    p2.SqlDbType = SqlDbType.Structured
                    p2.TypeName = "dbo.tblt_columnNames"


                    ' The procedure gets the bare names; the dbo. prefix is added afterwards for
                    ' the report's own queries.
                    cmd.Parameters.AddWithValue("@tmpTableResultSetOne", _strTabelle1)
                    cmd.Parameters.AddWithValue("@tmpTableResultSetTwo", _strTabelle2)
                    cmd.Parameters.AddWithValue("@tmpTableResultSetThree", _strTabelle3)


                    ' The tables the procedure writes are what the later queries read; no rows are
                    ' taken from the reader here.
                    cmd.ExecuteReader()


                    ' If the call throws, these fields stay Nothing and the error is rethrown, so
                    ' construction fails.
                    _tbl1 = "dbo." & _strTabelle1
                    _tbl2 = "dbo." & _strTabelle2
                    _tbl3 = "dbo." & _strTabelle3

                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error: {ex.Message}")
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the placeholder strFuß in the footer text. For any other object ID the text is left
    ''' as designed.
    ''' </summary>
    Private Sub txtFußzeile_BeforePrint(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFußzeile.BeforePrint

        Select Case lngDBObjectID
            Case 142 'Einsatzbericht
                txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle & " | Einsatz im Detail")
            Case 173 'Einsatzbericht nach Baulastträgern
                txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle & " | Einsatz nach Baulastträgern")
            Case 174 'Einsatzbericht nach Straße
                txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle & " | Einsatz nach Straßen")
            Case 175 'Einsatzbericht nach Straße und OD
                txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle & " | nach Staßen und OD")
        End Select

    End Sub

    Private Sub txtFußzeile_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFußzeile.AfterPrint
        SetLoadingScreen(False)
    End Sub

    ''' <summary>
    ''' Sets the heading per object ID; any other ID keeps the designer text.
    ''' </summary>
    Private Sub txtÜberschrift_BeforePrint(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtÜberschrift.BeforePrint

        Select Case lngDBObjectID
            Case 142 'Einsatzbericht
                txtÜberschrift.Text = "Einsatzbericht im Detail"
            Case 173 'Einsatzbericht nach Baulastträgern
                txtÜberschrift.Text = "Einsatzbericht Zusammenfassung nach Baulastträgern"
            Case 174 'Einsatzbericht nach Straße
                txtÜberschrift.Text = "Einsatzbericht Zusammenfassung nach Straßen"
            Case 175 'Einsatzbericht nach Straße und OD
                txtÜberschrift.Text = "Einsatzbericht Zusammenfassung nach Straßen und OD"
        End Select

    End Sub

    Private Sub rptEinsatzbericht_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        Me.DataSource.ConnectionParameters = ReportconnectionParameters

        ' This connection is used for its connection string and by the data adapter below, which
        ' opens and closes it during Fill.
        Dim conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
        ' Operation rows come from _tbl3 and the group/sort mapping from _tbl1.
        Dim dynSelect = BuildDynamicSelectEinsatz(conn.ConnectionString, _tbl3, _tbl1)

        '───────────────────────────────────────────────
        ' 2 statische Queries generieren
        '───────────────────────────────────────────────

        ' 1. Übersetzungs‑Query
        Dim sqlTranslations = $"SELECT * FROM {_tbl1};"

        ' 2. Formatstring‑Query
        Dim sqlFormats = $"SELECT * FROM {_tbl2};"

        '───────────────────────────────────────────────
        ' 4. SQL‑Property in die Queries schreiben
        '───────────────────────────────────────────────
        If String.IsNullOrWhiteSpace(dynSelect) Then Throw New Exception("dynSelect ist leer.")


        ' Index order is assumed: query 0 holds translations, query 1 format strings, and query 2
        ' the operation rows.
        DataSource.Queries(0).sql = sqlTranslations
        DataSource.Queries(1).sql = sqlFormats
        DataSource.Queries(2).sql = dynSelect

        '───────────────────────────────────────────────
        ' 5. Strukturänderungen übernehmen & Daten laden
        '───────────────────────────────────────────────
        DataSource.RebuildResultSchema()
        ' The schema is rebuilt before Fill so that the column set of the dynamic query, which
        ' varies per run, is known to the report.
        DataSource.Fill()

        ' A second copy of the translation rows, kept in a plain DataTable for lookups in
        ' EnsureDetailStructure.
        Using da As New SqlClient.SqlDataAdapter(sqlTranslations, conn)
            dtHeaders = New DataTable("qryUebersetzungen")
            da.Fill(dtHeaders)
        End Using
    End Sub

    ''' <summary>
    ''' Liefert das SELECT‑Statement für die Einsatzliste inkl. aller
    ''' Kennzahlen–Spalten in der Reihenfolge ihrer Ziffern (1‑, 2‑, 3‑stellig).
    ''' Es werden ALLE Kennzahl‑Spalten verwendet – unabhängig davon, ob sie
    ''' im Mapping‑Table einen Sort‑Wert haben.
    ''' </summary>
    ''' <param name="connStr">SQL‑Connection‑String</param>
    ''' <param name="einsatzTable">Name der Einsatz‑Ergebnistabelle</param>
    ''' <param name="mappingTable">Name der Mapping‑Tabelle (Kennzahl → Gruppe und Sortierung)</param>
    ''' <returns>Fertig aufgebautes SELECT‑Statement (ohne Parameter)</returns>
    Private Function BuildDynamicSelectEinsatz(connStr As String, einsatzTable As String, mappingTable As String) As String
        '----------------------------------------------------------------
        ' 1) Kennzahl‑/Sort‑Mapping einlesen (SearchKeys und Sortierwerte)
        '----------------------------------------------------------------
        Dim nameSortPairs As New List(Of (ColumnName As String, GroupName As String, SortKey As Integer))()

        Using conn = New SqlClient.SqlConnection(connStr)
            conn.Open()
            ' Lists the columns of the operation table that are not fixed columns, contain only
            ' digits and underscores, and have exactly two underscores, such as 12_3_105. The LEFT
            ' JOIN keeps columns without a mapping row, leaving grp and srt NULL. TRY_CONVERT
            ' turns a non-numeric Sort into NULL.
            Dim sqlMap As String = $"WITH k AS (
    SELECT
        CAST(GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID AS nvarchar(128)) AS keyname,
        CAST(GerätegruppeEinsatzart AS nvarchar(256)) AS grp,
        TRY_CONVERT(int, Sort) AS srt
    FROM {mappingTable}
)
SELECT c.name, k.grp, k.srt
FROM sys.columns c
LEFT JOIN k ON k.keyname = c.name
WHERE c.object_id = OBJECT_ID(@tbl)
  AND c.name NOT IN ('TeleEinsatzID','VonZeit','BisZeit','Dauer','Strecke','Baulast','Straße')
  AND c.name NOT LIKE '%[^0-9_]%'
  AND (LEN(c.name)-LEN(REPLACE(c.name,'_','')))=2;"

            Using cmd = New SqlClient.SqlCommand(sqlMap, conn)
                ' OBJECT_ID receives the schema-qualified name, such as
                ' dbo.tmptblEinsatzbericht3_142_7.
                cmd.Parameters.AddWithValue("@tbl", einsatzTable)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        Dim colName As String = CStr(dr("name"))
                        Dim grpName As String = If(dr("grp") Is DBNull.Value, Nothing, CStr(dr("grp")))
                        ' A NULL sort becomes 0 through GetValueOrDefault below.
                        Dim sortVal As Integer? = If(dr("srt") Is DBNull.Value, CType(Nothing, Integer?), CInt(dr("srt")))
                        nameSortPairs.Add((colName, grpName, sortVal.GetValueOrDefault()))
                    End While
                End Using
            End Using
        End Using

        '----------------------------------------------------------------
        ' 2) In SortedNames speichern, sortiert nach den beiden Ziffernpaaren
        '----------------------------------------------------------------
        SortedNames = nameSortPairs _
            .OrderBy(Function(x)
                         ' Sorts by the three parts as integers, not as text. For example, 2_10_1
                         ' becomes (2,10,1) and sorts after 2_9_5, which text order would not do.
                         ' The SQL filter ensures three parts, and an empty part such as in _1_2
                         ' parses to 0.
                         Dim parts = x.ColumnName.Split("_"c)
                         Dim p1 As Integer = 0, p2 As Integer = 0, p3 As Integer = 0
                         If parts.Length = 3 Then
                             Integer.TryParse(parts(0), p1)
                             Integer.TryParse(parts(1), p2)
                             Integer.TryParse(parts(2), p3)
                         End If
                         Return (p1, p2, p3)
                     End Function) _
            .ToList()

        '----------------------------------------------------------------
        ' 3) SELECT‑Statement zusammenbauen
        '----------------------------------------------------------------
        Dim sb = New Text.StringBuilder()

        ' 3a) Fixe Spalten
        sb.Append(String.Join(",", FixedCols.Select(Function(c) $"[{c}]")))

        ' 3b) Alle Kennzahl‑Spalten aus der sortierten Liste übernehmen
        For Each p In SortedNames
            ' Brackets are needed because the names start with digits.
            sb.Append(","c).Append("["c).Append(p.ColName).Append("]"c)
        Next

        ' 3c) das fertige Statement zurückgeben
        Return $"SELECT {sb} FROM {einsatzTable};"
    End Function

    Private Sub rptEinsatzbericht_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.BeforePrint
        ' 1) Erst in der Designer-Vorlage/Unbound-Modus die ColumnHeader "XrRowGroup" und "XrRowCategory" erzeugen,
        '    die Formularhöhen berechnen und als "Gruppenbeschriftungen" und "Spaltenbeschriftungen" stehen lassen.
        If Not headerBuilt Then
            ' EnsureDetailStructure runs before BuildHeaderFromDetail, and headerBuilt stops both
            ' from running on later BeforePrint events of the report.
            EnsureDetailStructure()
            BuildHeaderFromDetail()
            headerBuilt = True
        End If
    End Sub

    Private Sub EnsureDetailStructure()
        If tableBuilt Then Exit Sub
        ' Cells are found by name, starting at 27. With nine columns, i = 0 to 8 reaches
        ' XrTableCell27 through XrTableCell35.
        Dim firstCellNumber = 27
        ' At most nine columns are bound. With an empty SortedNames this gives -1, and the loop
        ' does not run.
        Dim extraCols = Math.Min(SortedNames.Count, 9) - 1

        For i As Integer = 0 To extraCols
            Dim kz = SortedNames(i)
            ' Option Compare Text makes this name match case-insensitive.
            Dim rows = dtHeaders.AsEnumerable().Where(Function(r) r.Field(Of String)("ColumnName") = kz.ColName)
            ' When no translation row matches, formatText is Nothing and the format becomes {0:}.
            ' A value such as N2 gives {0:N2}.
            Dim formatText = rows.Select(Function(r) r.Field(Of String)("FormatString")).FirstOrDefault()
            Console.WriteLine(kz.ColName)
            Console.WriteLine(formatText)
            Dim b As New ExpressionBinding("BeforePrint", "Text", "[" & kz.ColName & "]")
            Dim cellName = "XrTableCell" & (firstCellNumber + i).ToString()
            ' The search is recursive through all bands; a cell name not found is skipped without
            ' error.
            Dim cell = CType(Me.FindControl(cellName, True), XRTableCell)
            If cell IsNot Nothing Then
                cell.ExpressionBindings.Clear()
                cell.ExpressionBindings.Add(b)
                cell.TextFormatString = "{0:" & formatText & "}"
            End If
        Next i

        Dim firstCatRow = XrTable4.Rows(0)
        ' Read only after the bindings are set, taking each cell's Weight from the first row of
        ' XrTable4.
        colWeights = firstCatRow.Cells.Cast(Of XRTableCell).Select(Function(c) c.Weight).ToList()

        tableBuilt = True
    End Sub

    ''' <summary>
    ''' Reads rows 0 and 1 of XrTable5, so it needs at least two rows. The flag limits the read to
    ''' the first call.
    ''' </summary>
    Private Sub CaptureDesignerHeightsOnce()
        If heightsCaptured Then Exit Sub
        origGrpH = XrTable5.Rows(0).HeightF ' Gruppenkopf-Zeile
        origCatH = XrTable5.Rows(1).HeightF ' Kategorien-Zeile
        heightsCaptured = True
    End Sub
End Class
