' Lets the user pick a shapefile, reprojects it to geographic WGS84 coordinates, and stages its
' attribute rows plus four derived columns (X, Y, coordinate string, feature type) in the SQL
' table tblShapeImport by bulk copy. The staged field names fill LV_Datafields, and
' double-clicking one inserts a {field} placeholder into the title, description or tip text box
' that last had focus. Saving turns every staged row into a 16-column marker row, with
' placeholders replaced by that row's values, and loads those rows through a temp table into
' tblGISKartenInfos before refreshing the map control. The fields sf, dtShapeData,
' dtImportColumns, intCount and strSQLCreation carry state between calls, so
' btnImportShapeFile_Click must have run before btnSaveShapeFile_Click reads them.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports cyneren.base.SQL
Imports System.Data.SqlClient
Imports System.Threading
Imports cyneren.base.Classes
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports System.Windows.Controls.Primitives
Public Class Page_ShapeImport
    ''' <summary>
    ''' Opened feature set, assigned in btnImportShapeFile_Click and read by ReadShapefile and by
    ''' the count check in ExportTOSQL.
    ''' </summary>
    Dim sf As Shapefile
    ''' <summary>
    ''' Attribute rows plus four trailing columns. Both import and save address those four as
    ''' Columns.Count - 4 to - 1, so a column added after them would shift every index.
    ''' </summary>
    Dim dtShapeData As New DataTable
    ''' <summary>
    ''' Single-column list of field names in the same order as dtShapeData's columns. LV_Datafields
    ''' is filled from it, and BuildInfoString uses a list index as a column index.
    ''' </summary>
    Dim dtImportColumns As New DataTable
    ''' <summary>
    ''' Number of features skipped during the last read. ExportTOSQL subtracts it from sf.NumRows to
    ''' get the expected row count.
    ''' </summary>
    Dim intCount As Integer
    ''' <summary>
    ''' CREATE TABLE script built by the reader and run by ExportTOSQL before the bulk copy.
    ''' </summary>
    Dim strSQLCreation As String = ""
    ''' <summary>
    ''' File name with extension of the chosen shapefile, used to prefill the title.
    ''' </summary>
    Dim strTitle As String = ""
    ''' <summary>
    ''' Set by BulkloadIntoKartenInfos when any step fails, then checked by the save handler.
    ''' </summary>
    Dim boolerror As Boolean = False
    ''' <summary>
    ''' Nothing until one of the three text boxes has had focus.
    ''' </summary>
    Dim txtFocusOn As TextBox

    ''' <summary>
    ''' Remembers which box had focus last, so a double-click in the field list can still append to
    ''' that box after focus has moved to the list.
    ''' </summary>
    Private Sub txtTitle_GotFocus(sender As Object, e As RoutedEventArgs)
        txtFocusOn = CType(sender, TextBox)
    End Sub
    ''' <summary>
    ''' Each UC_ wrapper hosts its TextBox as the first child of Content. Only these three boxes are
    ''' wired up as placeholder targets.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim txtTitle As TextBox = CType(UC_Title.Content.children(0), TextBox)
        Dim txtBeschreibung As TextBox = CType(UC_Beschreibung.Content.children(0), TextBox)
        Dim txtTipText As TextBox = CType(UC_TipText.Content.children(0), TextBox)
        AddHandler txtTitle.GotFocus, AddressOf txtTitle_GotFocus
        AddHandler txtBeschreibung.GotFocus, AddressOf txtTitle_GotFocus
        AddHandler txtTipText.GotFocus, AddressOf txtTitle_GotFocus
    End Sub
    ''' <summary>
    ''' Runs only when the page becomes visible (NewValue True). It clears all inputs and the field
    ''' list so a new import starts empty; the staging tables are overwritten by the next read.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) Then
            UC_Beschreibung.Content.children(0).text = ""
            UC_ClientID.Content.children(0).text = ""
            UC_Farbe.Content.children(0).text = ""
            UC_Markergröße.Content.children(0).text = ""
            UC_Transparenz.Content.children(0).text = ""
            UC_ShapeFile.Content.children(0).text = ""
            UC_TipText.Content.children(0).text = ""
            UC_Title.Content.children(0).text = ""
            Me.SP_DataAssignment.IsEnabled = False
            Me.LV_Datafields.Items.Clear()
        End If
    End Sub
    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
        ' Multiselect is on, but only FileNames(0) is used below.
        Dim ofd As New OpenFileDialog() With {.Multiselect = True}
        ofd.Filter = "Shape Datei (*.shp)|*.shp"
        ' With both checks off the dialog accepts a typed path. An unusable path then fails in
        ' FeatureSet.Open and is reported there as a wrong format.
        ofd.CheckFileExists = False
        ofd.CheckPathExists = False
        ofd.Title = "Ordner auswählen"
        If (ofd.ShowDialog) Then
            Dim info As New FileInfo(ofd.FileNames(0))
            UC_ShapeFile.Content.children(0).text = info.FullName
            ' For example, "Roads.SHP" is stored here and becomes the title "roads" in
            ' ExportTOSQL.
            strTitle = info.Name
            ' e is passed as Nothing; the handler does not read it.
            btnImportShapeFile_Click(sender, Nothing)
        End If
    End Sub

    Private Sub btnImportShapeFile_Click(sender As Object, e As RoutedEventArgs)
        ' Appending Nothing turns a null text into "", so Len returns 0 and the import stops
        ' before anything is opened.
        If Len(UC_ShapeFile.Content.children(0).text & Nothing) = 0 Then Exit Sub
        Cursor = Cursors.Wait
        brdLoading.Visibility = Windows.Visibility.Visible
        ' The loop runs four times (c = 0 to 3), pumping messages and sleeping 10 ms each time, so
        ' the wait cursor and loading border are drawn before the blocking work on the UI thread.
        Dim c As Int16 = 0
        While (c <= 3)
            Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            c = c + 1
        End While
        Try
            ' Any exception while opening is treated as a wrong format. The overlay and cursor are
            ' reset before leaving.
            sf = FeatureSet.Open(UC_ShapeFile.Content.children(0).text)
        Catch ex As Exception
            Cursor = Cursors.Arrow
            MsgBox("Falsches Shape-Format!")
            brdLoading.Visibility = Windows.Visibility.Collapsed
            Exit Sub
        End Try


        ' ReadShapefile must come first because it fills dtShapeData, strSQLCreation and intCount
        ' for ExportTOSQL. An error from either call stops the handler before the list is
        ' refilled.
        Try
            ReadShapefile()
            ExportTOSQL()
        Catch ex As Exception
            Cursor = Cursors.Arrow
            MsgBox(ex.Message)
            brdLoading.Visibility = Windows.Visibility.Collapsed
            Exit Sub
        End Try
        ' List position i matches column i of dtShapeData, which BuildInfoString relies on.
        LV_Datafields.Items.Clear()
        For lngcount As Integer = 0 To dtImportColumns.Rows.Count - 1
            LV_Datafields.Items.Add(dtImportColumns.Rows(lngcount).ItemArray(0))
        Next
        Cursor = Cursors.Arrow
        brdLoading.Visibility = Windows.Visibility.Collapsed

    End Sub
    ''' <summary>
    ''' Alternative reader that derives the extra columns from the geometry's WKT text and centroid
    ''' instead of from the raw vertex array.
    ''' </summary>
    Private Sub ReadShapefile2()
        intCount = 0
        If sf.ProjectionString = "" Then
            'führt zu fehlern beim georeferenzieren
            sf.Projection = KnownCoordinateSystems.Projected.UtmWgs1984.WGS1984UTMZone32N
            'Set the projection
            'georeferenzieren
            'backgroundworker bei dem reprojecten hat zu Fehlern geführt
        End If
        sf.Reproject(DotSpatial.Projections.KnownCoordinateSystems.Geographic.World.WGS1984)

        'add Columns to Shape datatable
        For C1 As Integer = 0 To sf.Attributes.Columns.Count - 1 + 3
            dtShapeData.Columns.Add()
        Next
        'add importcolumn to generate select-statement for import
        dtImportColumns.Columns.Add()

        'build sql-creation command
        strSQLCreation = "IF OBJECT_ID ('tblShapeImport') IS NOT NULL
        DROP TABLE tblShapeImport CREATE TABLE tblShapeImport ( "
        Dim dt As DataTable = sf.DataTable
        'add fields in sql-creation command
        For lngcount As Int16 = 0 To dt.Columns.Count - 1
            ' Each name is bracket-quoted with "]" doubled. Every column is NVARCHAR(MAX), so
            ' values are stored as text without type conversion.
            strSQLCreation &= "[" & dt.Columns(lngcount).ColumnName.Replace("]", "]]") & "] NVARCHAR(MAX), "
            dtImportColumns.Rows.Add(dt.Columns(lngcount).ColumnName)
        Next
        strSQLCreation &= "dinobX NVARCHAR(MAX), dinobY NVARCHAR(MAX), dinobGeoString NVARCHAR(MAX), dinobTyp NVARCHAR(MAX)) "
        'fill datatable with shapedata
        dtShapeData = sf.DataTable
        'add fields to Shape datatable for GPS-Coordinates and Geromtry
        For c1 As Integer = 1 To 4
            dtShapeData.Columns.Add()
        Next
        ''add fields to importcolumng datatable with new fields
        dtImportColumns.Rows.Add("dinobX")
        dtImportColumns.Rows.Add("dinobY")
        dtImportColumns.Rows.Add("dinobGeoString")
        dtImportColumns.Rows.Add("dinobTyp")

        ' The same index selects the shape and its attribute row, which assumes one row per shape
        ' in the same order.
        For lngcount As Long = 0 To sf.NumRows - 1
            Dim shape As DotSpatial.Data.Shape
            shape = sf.GetShape(lngcount, True)
            ' Empty shapes are counted as skipped, and their extra columns are left empty.
            If shape.Vertices.Length = 0 Then
                intCount += 1
                Continue For
            End If
            ' A "MULTIPOLYGON EMPTY" geometry leaves the row unfilled without counting it.
            Dim strgeo As String = shape.ToGeometry.ToString

            If Not strgeo = "MULTIPOLYGON EMPTY" Then
                If sf.FeatureType = FeatureType.Polygon Then
                    ' A polygon with a NaN centroid is skipped here without being counted in
                    ' intCount.
                    If Replace(shape.ToGeometry.Centroid.Y.ToString, ",", ".") = "NaN" Or Replace(shape.ToGeometry.Centroid.X.ToString, ",", ".") = "NaN" Then Continue For
                End If

                ' Strips the type prefix and the last character, then swaps the separators through
                ' a temporary "&&". For example, "LINESTRING (1 2, 3 4)" becomes "1 2, 3 4", then
                ' "1 2&&3 4", then "1,2&&3,4", and finally "1,2 3,4". Inner parentheses of nested
                ' types remain.
                strgeo = strgeo.Substring(strgeo.IndexOf("(") + 1)
                strgeo = strgeo.Substring(0, strgeo.Length - 1)
                strgeo = strgeo.Replace(", ", "&&")
                strgeo = strgeo.Replace(" ", ",")
                strgeo = strgeo.Replace("&&", " ")
                Select Case sf.FeatureType
                    Case FeatureType.Point
                        ' ToString uses the current culture, so Replace changes a decimal comma
                        ' into a point.
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 4) = Replace(shape.ToGeometry.Coordinate.X.ToString, ",", ".")
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 3) = Replace(shape.ToGeometry.Coordinate.Y.ToString, ",", ".")
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 2) = strgeo
                        ' The last column takes 1, 2 or 3 by type. The save handler treats 1 as a
                        ' point when choosing the default marker size.
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 1) = 1 'Point
                    Case FeatureType.Line
                        ' A line with a NaN centroid falls back to its first coordinate.
                        If Replace(shape.ToGeometry.Centroid.Y.ToString, ",", ".") = "NaN" Or Replace(shape.ToGeometry.Centroid.X.ToString, ",", ".") = "NaN" Then
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 4) = Replace(shape.ToGeometry.Coordinate.X.ToString, ",", ".")
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 3) = Replace(shape.ToGeometry.Coordinate.Y.ToString, ",", ".")
                        Else
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 4) = Replace(shape.ToGeometry.Centroid.X.ToString, ",", ".")
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 3) = Replace(shape.ToGeometry.Centroid.Y.ToString, ",", ".")
                        End If
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 2) = strgeo
                        dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 1) = 2 'Line
                    Case FeatureType.Polygon
                        ' Exceptions are swallowed, so the polygon row keeps empty extra columns.
                        Try
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 4) = Replace(shape.ToGeometry.Centroid.X.ToString, ",", ".")
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 3) = Replace(shape.ToGeometry.Centroid.Y.ToString, ",", ".")
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 2) = strgeo
                            dtShapeData.Rows(lngcount).Item(dtShapeData.Columns.Count - 1) = 3 'Polygon
                        Catch ex As Exception

                        End Try


                End Select

            End If

        Next

    End Sub
    ''' <summary>
    ''' Builds the staging data from the flat vertex array after reprojection: it copies the
    ''' attributes, builds the CREATE script and the field list, then fills four extra columns per
    ''' feature.
    ''' </summary>
    Private Sub ReadShapefile()
        intCount = 0
        ' The projection has to be set before Reproject, which needs a source system to convert
        ' from.
        If sf.ProjectionString = "" Then
            'Projektion fehlt: Auf UTM32N (Projected.UtmWgs1984.WGS1984UTMZone32N) setzen,
            ' da hier Koordinaten im Rechtswert/Hochwert-Format vorliegen.
            sf.Projection = KnownCoordinateSystems.Projected.UtmWgs1984.WGS1984UTMZone32N
        End If
        ' After this call the vertices are longitude and latitude in degrees, and everything below
        ' reads them.
        sf.Reproject(DotSpatial.Projections.KnownCoordinateSystems.Geographic.World.WGS1984)

        ' Copy gives a separate table, so the four columns added next do not appear in
        ' sf.DataTable, whose columns below must be only the attribute fields.
        dtShapeData = sf.DataTable.Copy()

        ' 4 Spalten für Koordinaten, Geometrie und Typ anhängen.
        dtShapeData.Columns.Add()
        dtShapeData.Columns.Add()
        dtShapeData.Columns.Add()
        dtShapeData.Columns.Add()

        If dtImportColumns Is Nothing Then
            dtImportColumns = New DataTable()
        End If
        ' Rows are cleared so repeated imports do not pile up names. Each row holds one value, so
        ' only column 0 is needed.
        dtImportColumns.Rows.Clear()

        ' Bestehende Spalten nicht doppelt anlegen; dtImportColumns darf später auch erweitert werden.
        ' Vorheriges dtImportColumns-Schema erhalten, anlegen der Spalte ist nur nötig,
        ' wenn noch gar keine vorhanden ist!
        If dtImportColumns.Columns.Count = 0 Then
            ' The first run creates the single column. Later runs keep column 0 and remove the
            ' others from the end, so removals do not shift indices still to be visited.
            dtImportColumns.Columns.Add("ColName", GetType(String))
        ElseIf dtImportColumns.Columns.Count > 1 Then
            For idx As Integer = dtImportColumns.Columns.Count - 1 To 1 Step -1
                dtImportColumns.Columns.RemoveAt(idx)
            Next
        End If

        Dim dt As DataTable = sf.DataTable
        ' SQL-Create-Statement bauen und Einträge in dtImportColumns ergänzen.
        Dim sqlBuilder As New Text.StringBuilder()
        sqlBuilder.AppendLine("IF OBJECT_ID('tblShapeImport') IS NOT NULL DROP TABLE tblShapeImport;")
        sqlBuilder.Append("CREATE TABLE tblShapeImport (")
        ' The counter is Int16, so a table with more than 32767 columns would overflow it.
        For lngcount As Int16 = 0 To dt.Columns.Count - 1
            Dim colName As String = dt.Columns(lngcount).ColumnName
            ' A name such as "a]b" becomes [a]]b], so brackets or spaces inside names still form a
            ' valid identifier.
            sqlBuilder.Append("["c).Append(colName.Replace("]", "]]")).Append("] NVARCHAR(MAX), ")
            dtImportColumns.Rows.Add(colName)
        Next
        ' SqlBulkCopy without mappings matches columns by position, so these four must stay last
        ' and in the same order as dtShapeData's added columns.
        sqlBuilder.Append("dinobX NVARCHAR(MAX), dinobY NVARCHAR(MAX), dinobGeoString NVARCHAR(MAX), dinobTyp NVARCHAR(MAX))")
        strSQLCreation = sqlBuilder.ToString()

        ' These names are added after the attribute names, so list index and dtShapeData column
        ' index stay aligned.
        dtImportColumns.Rows.Add("dinobX")
        dtImportColumns.Rows.Add("dinobY")
        dtImportColumns.Rows.Add("dinobGeoString")
        dtImportColumns.Rows.Add("dinobTyp")

        For lngcount As Integer = 0 To sf.NumRows - 1
            Dim shape As DotSpatial.Data.Shape = sf.GetShape(lngcount, True)
            ' Skipped shapes keep their row with empty extra columns, so it is still bulk copied.
            ' COUNT(dinobY) in ExportTOSQL ignores those rows, which is why intCount is subtracted
            ' there.
            If shape Is Nothing OrElse shape.Vertices Is Nothing OrElse shape.Vertices.Length = 0 Then
                intCount += 1
                Continue For
            End If

            Dim verts = shape.Vertices
            ' Vertices is laid out as x0,y0,x1,y1,…, so integer division gives the number of
            ' points; a length of 6 gives 3 points.
            Dim totalPoints As Integer = verts.Length \ 2
            Dim geoBuilder As New Text.StringBuilder()
            ' Invariant culture always writes "." as the decimal sign. For example, {8.5, 49.1,
            ' 8.6, 49.2} gives "8.5,49.1 8.6,49.2". All parts and rings are joined into one list
            ' with no marker between them.
            For v As Integer = 0 To totalPoints - 1
                If v > 0 Then geoBuilder.Append(" ")
                geoBuilder.Append(verts(v * 2).ToString(System.Globalization.CultureInfo.InvariantCulture))
                geoBuilder.Append(",")
                geoBuilder.Append(verts(v * 2 + 1).ToString(System.Globalization.CultureInfo.InvariantCulture))
            Next
            Dim strgeo As String = geoBuilder.ToString()

            Dim representativeX As Double
            Dim representativeY As Double

            ' A point, or any shape with one vertex, uses its first vertex, so a multipoint also
            ' uses only its first point.
            If totalPoints = 1 OrElse sf.FeatureType = FeatureType.Point Then
                representativeX = verts(0)
                representativeY = verts(1)
            Else
                ' Otherwise the centre of the bounding box is used. For example, x from 8.0 to 9.0
                ' and y from 49.0 to 50.0 give (8.5, 49.5).
                Dim minX As Double = Double.PositiveInfinity
                Dim maxX As Double = Double.NegativeInfinity
                Dim minY As Double = Double.PositiveInfinity
                Dim maxY As Double = Double.NegativeInfinity
                For v As Integer = 0 To totalPoints - 1
                    Dim x As Double = verts(v * 2)
                    Dim y As Double = verts(v * 2 + 1)
                    If x < minX Then minX = x
                    If x > maxX Then maxX = x
                    If y < minY Then minY = y
                    If y > maxY Then maxY = y
                Next
                representativeX = (minX + maxX) / 2.0
                representativeY = (minY + maxY) / 2.0
            End If

            ' NaN arrives either straight from the first vertex of a point, or when every vertex
            ' is NaN: the comparisons never fire, and +∞ plus −∞ gives NaN. Such rows are counted
            ' and keep empty extra columns.
            If Double.IsNaN(representativeX) OrElse Double.IsNaN(representativeY) Then
                intCount += 1
                Continue For
            End If

            Dim colBase As Integer = dtShapeData.Columns.Count
            dtShapeData.Rows(lngcount).Item(colBase - 4) = representativeX.ToString(System.Globalization.CultureInfo.InvariantCulture)
            dtShapeData.Rows(lngcount).Item(colBase - 3) = representativeY.ToString(System.Globalization.CultureInfo.InvariantCulture)
            dtShapeData.Rows(lngcount).Item(colBase - 2) = strgeo
            ' Stores the numeric FeatureType value. The save handler compares it with 1 and passes
            ' it on as MarkerArt (TINYINT).
            dtShapeData.Rows(lngcount).Item(colBase - 1) = CInt(sf.FeatureType)

        Next
    End Sub
    ''' <summary>
    ''' Recreates tblShapeImport, bulk copies dtShapeData into it, checks how many rows received
    ''' coordinates, and prefills the form.
    ''' </summary>
    Private Sub ExportTOSQL()
        Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQLCommand As String = ""

            ' Tabelle tblShapeImport anlegen
            Using command As New SqlCommand(strSQLCreation, cn)
                ' This must run before the bulk copy because it creates the destination. Dropping
                ' the table first means each import replaces the previous staging data.
                command.ExecuteNonQuery()
            End Using

            ' SQL-Statement Massenimport nach SQL Server
            Using bulkCopy = New SqlBulkCopy(cn)
                bulkCopy.DestinationTableName = "tblShapeImport"
                bulkCopy.BulkCopyTimeout = 9999
                ' Copy errors are shown but not rethrown, so the count check below still runs and
                ' reports the import as incomplete.
                Try
                    bulkCopy.WriteToServer(dtShapeData)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using

            Dim rdr As SqlDataReader
            ' COUNT on a column counts only non-null values. With 100 features and 3 skipped, at
            ' least 97 are expected.
            strSQLCommand = "SELECT COUNT(dinobY) FROM dbo.tblShapeImport"
            Using cmd As SqlCommand = New SqlCommand(strSQLCommand, cn)

                rdr = cmd.ExecuteReader()
                If rdr.HasRows Then
                    rdr.Read()
                    If rdr.Item(0) >= (sf.NumRows - intCount) Then
                        If intCount > 0 Then MsgBox("Import abgeschlossen. (" & intCount & " Objekt(e) ignoriert)")
                    Else
                        MsgBox("Import nicht vollständig!")
                    End If
                    ' The form is enabled and prefilled only when the reader returns a row.
                    Me.SP_Datafields.IsEnabled = True

                    Me.SP_DataAssignment.IsEnabled = True
                    ' Lower-cases the name and removes ".shp", so "Roads.SHP" becomes "roads". The
                    ' tip text starts as the same value.
                    UC_Title.Content.children(0).Text = Replace(strTitle.ToLower, ".shp", "")
                    UC_TipText.Content.children(0).Text = UC_Title.Content.children(0).Text
                    UC_ClientID.Content.children(0).Text = lngActClientID
                    UC_Transparenz.Content.children(0).Text = 100
                    UC_Markergröße.Content.children(0).Text = 3
                    UC_Farbe.Content.children(0).Text = Me.brdColor.Background.ToString
                End If
            End Using
        End Using

    End Sub
    ''' <summary>
    ''' Rejects a title already used for this client in the ShapeImport module. It then builds one
    ''' marker row per staged row, loads them, and refreshes the map.
    ''' </summary>
    Private Sub btnSaveShapeFile_Click(sender As Object, e As RoutedEventArgs)

        Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQLCommand As String = "SELECT Title
            FROM tblGISKartenInfos
            WHERE (ClientID = @ClientID) AND (Modul = N'ShapeImport') AND (Title = @Title)"
            ' The lookup is parameterized, and & "" turns a null title into "". A match leaves the
            ' handler before any work is done.
            Using command As New SqlCommand(strSQLCommand, cn)
                command.Parameters.AddWithValue("@ClientID", lngActClientID)
                command.Parameters.AddWithValue("@Title", UC_Title.Content.children(0).Text & "")
                Using dr As SqlDataReader = command.ExecuteReader()
                    If dr.HasRows Then
                        MsgBox("Der gewählte Titel ist bereits vorhanden." & vbNewLine & "Bitte wählen Sie einen anderen Titel aus.", vbOKOnly, "Titel bereits vorhanden")
                        dr.Close()
                        Exit Sub
                    End If

                End Using

            End Using
        End Using

        Cursor = Cursors.Wait
        brdLoading.Visibility = Windows.Visibility.Visible
        ' The same four-pass message pump as on import, so the loading overlay appears.
        Dim c As Int16 = 0
        While (c <= 3)
            Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
            c = c + 1
        End While

        ' The 16 unnamed columns follow the temp table's column order in BulkloadIntoKartenInfos,
        ' because bulk copy maps by position.
        Dim dt As New DataTable
        ' This local hides the field. It holds the raw title with placeholders and later serves as
        ' the Tag of the map checkbox.
        Dim strTitle As Object = UC_Title.Content.children(0).Text
        For t As Int16 = 0 To 15
            dt.Columns.Add()
        Next

        Dim lngrow As Long = 0
        ' Any exception while building a row skips that row silently.
        For Each r As DataRow In dtShapeData.Rows
            Dim row As DataRow = dt.NewRow
            Try

                row(0) = BuildInfoString(r, UC_Beschreibung.Content.children(0).Text, LV_Datafields) 'Markerinfos
                row(1) = Me.brdColor.Background.ToString 'MarkerColor
                ' Below, rows 5 and 8 take Y and X with "." replaced by ",", so "49.25" is stored
                ' as "49,25".
                row(2) = r.Item(dtShapeData.Columns.Count - 2) 'GPSString
                row(3) = 0 'ForeignKey
                row(4) = lngActClientID 'ClientID
                'Shapefile arbeiten grundsätzlich mit den "." als Dezimalzeichen, sodass davon ausgegangen werden kann, dass keine "," vorhanden sind.
                row(5) = Replace(r.Item(dtShapeData.Columns.Count - 3), ".", ",") 'Breitengrad

                ' With no size entered, a staged type of 1 gets size 30 and every other type gets
                ' 3.
                If String.IsNullOrEmpty(UC_Markergröße.Content.children(0).Text) Then
                    If r.Item(dtShapeData.Columns.Count - 1) = 1 Then
                        row(6) = 30 'MarkerSize
                    Else
                        row(6) = 3
                    End If
                Else
                    row(6) = UC_Markergröße.Content.children(0).Text
                End If

                row(7) = BuildInfoString(r, UC_TipText.Content.children(0).Text, LV_Datafields) 'TipText

                ' The tip text is cut to 99 characters; & Nothing treats a null as empty.
                If Len(row(7) & Nothing) > 99 Then row(7) = Left(row(7), 99)
                'Shapefile arbeiten grundsätzlich mit den "." als Dezimalzeichen, sodass davon ausgegangen werden kann, dass keine "," vorhanden sind.
                row(8) = Replace(r.Item(dtShapeData.Columns.Count - 4), ".", ",") 'Laengengrad
                row(9) = r.Item(dtShapeData.Columns.Count - 1) 'MarkerArt
                ' The title is resolved for each row, so {field} in the title gives one title per
                ' feature. The duplicate check above only tested the raw text.
                row(10) = BuildInfoString(r, strTitle, LV_Datafields) 'Title
                row(11) = "ShapeImport" 'Modul
                row(12) = "public" 'State
                row(13) = Now 'Timestamp
                row(14) = strActUsername 'User
                ' With no value entered, opacity defaults to 100.
                If String.IsNullOrEmpty(UC_Transparenz.Content.children(0).Text) Then
                    row(15) = 100 'opacity
                Else
                    row(15) = UC_Transparenz.Content.children(0).Text
                End If

                dt.Rows.Add(row)

            Catch ex As Exception
            End Try
            lngrow += 1

        Next
        ' Runs only after every row is built, and sets boolerror on failure.
        BulkloadIntoKartenInfos(dt)
        ' The error is only shown; the map refresh below still runs.
        If boolerror Then
            Cursor = Cursors.Arrow
            MsgBox("Fehler")
        End If

        ''Karten-UC anstoßen und anzeigen
        Dim KARTEN_UC = DicMainPages.Item(lngActDBObjectID).getUC_Map
        KARTEN_UC.chkOwnPOI_Click(New CheckBox With {.Tag = strTitle, .IsChecked = True}, Nothing)
        Try
            KARTEN_UC.LoadOwnPois()
        Catch ex As Exception

        End Try
        Cursor = Cursors.Arrow
        brdLoading.Visibility = Windows.Visibility.Collapsed

        'lockscreen
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)


    End Sub
    ''' <summary>
    ''' The lazy pattern matches each shortest {…}, so "Name: {NAME} ({TYPE})" yields {NAME} and
    ''' {TYPE}. Each match is looked up by name in the list, and the list index picks the column of
    ''' row. DBNull removes the placeholder, and names not in the list stay unchanged.
    ''' </summary>
    Public Function BuildInfoString(row As DataRow, strUserInput As String, ByVal dgvPara As ListView) As String
        BuildInfoString = strUserInput
        'Platzhalter {Feldname} durch die Werte der Zeile ersetzen
        Dim r As Regex = New Regex("\{.*?\}")
        ' Matches come from the original text. Replace then changes every occurrence of the same
        ' placeholder.
        Dim mc As MatchCollection = r.Matches(strUserInput)
        For Each mat As Match In mc
            For lngcolcount As Int16 = 0 To dgvPara.Items.Count - 1
                ' The index is valid as a column index only because the list was filled in
                ' dtShapeData's column order.
                If dgvPara.Items(lngcolcount) = Replace(Replace(mat.Value, "{", ""), "}", "") Then
                    If IsDBNull(row(lngcolcount)) Then
                        strUserInput = Replace(strUserInput, mat.Value, "")
                        Exit For
                    Else
                        'Bugfix for # char
                        Dim bytUnicodevalid() As Byte
                        Dim strUNicodeValid As String
                        ' The value is encoded with the system default code page and those bytes
                        ' are decoded as UTF-8, so plain ASCII text passes through unchanged.
                        bytUnicodevalid = System.Text.Encoding.Default.GetBytes(row(lngcolcount).ToString())
                        strUNicodeValid = System.Text.Encoding.UTF8.GetString(bytUnicodevalid)
                        strUserInput = Replace(strUserInput, mat.Value, strUNicodeValid)
                        Exit For
                    End If
                End If
            Next
        Next
        BuildInfoString = strUserInput
    End Function
    ''' <summary>
    ''' The # table is local to the session, so creating it, bulk copying into it and inserting from
    ''' it must all use this one connection.
    ''' </summary>
    Private Sub BulkloadIntoKartenInfos(ByVal dt As DataTable)
        Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Initiate non bulkcopy and bulkcopy sql-command
            boolerror = False
            ' This local hides the field. Its column order must match the 16 positional columns of
            ' dt.
            Dim strSQLCreation As String = "IF OBJECT_ID ('tempdb..#tblKartenInfosTEMP') IS NOT NULL
            DROP TABLE #tblKartenInfosTEMP CREATE TABLE [#tblKartenInfosTEMP](
	        [Markerinfos] [NVARCHAR](3000) NULL,
	        [MarkerColor] [NVARCHAR](20) NOT NULL,
	        [GPSString] [NVARCHAR](MAX) NULL,
	        [ForeignKey] [INT] NULL,
	        [ClientID] [INT] NOT NULL,
	        [Breitengrad] [NVARCHAR](30) NULL,
	        [MarkerSize] [TINYINT] NOT NULL,
	        [TipText] [NVARCHAR](1000) NULL,
	        [Laengengrad] [NVARCHAR](30) NULL,
	        [MarkerArt] [TINYINT] NOT NULL,
	        [Title] [NVARCHAR](100) NULL,
	        [Modul] [NVARCHAR](40) NOT NULL,
            [State] [NVARCHAR](100) NULL,
            [Timestamp] [Datetime] NULL,
            [User] [NVARCHAR](100) NULL,
            [opacity] [tinyint] NULL
            )"
            Try
                Using command As New SqlCommand(strSQLCreation, cn)
                    command.ExecuteNonQuery()
                End Using

                'Insert dt with bulkcopy
                Using bulkCopy = New SqlBulkCopy(cn)
                    ' The server converts the text values to the INT, TINYINT and Datetime
                    ' columns. A value it cannot convert, such as a marker size above 255, raises
                    ' an exception that is caught below.
                    bulkCopy.DestinationTableName = "#tblKartenInfosTEMP"
                    bulkCopy.BulkCopyTimeout = 9999
                    bulkCopy.WriteToServer(dt)
                End Using
                ' Named column lists make the insert independent of column order. The temp table
                ' is dropped in the same batch.
                strSQLCreation = "INSERT INTO dbo.tblGISKartenInfos(State, Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, [User], Laengengrad, MarkerArt, Timestamp, Title, Modul, opacity)
                SELECT State, Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, [User], Laengengrad, MarkerArt, Timestamp, Title, Modul, opacity FROM #tblKartenInfosTEMP
                DROP TABLE #tblKartenInfosTEMP"

                Using command As New SqlCommand(strSQLCreation, cn)

                    command.ExecuteNonQuery()

                End Using
            Catch ex As Exception
                ' Any failure in creating, copying or inserting is shown and flagged for the
                ' caller.
                MsgBox(ex.Message)
                boolerror = True
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Calls SwitchLockScreen with False, the same call that ends a save.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' A colour whose Name is "Black" is ignored and leaves the brush unchanged. Otherwise the box
    ''' shows the brush text in #AARRGGBB form. The save handler reads brdColor.Background, not this
    ''' text.
    ''' </summary>
    Private Sub brdColor_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim colorPalette As New Forms.ColorDialog
        If CType(colorPalette.ShowDialog, Boolean) = True Then
            If Not colorPalette.Color.Name = "Black" Then

                sender.background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(colorPalette.Color.R, colorPalette.Color.G, colorPalette.Color.B))
                UC_Farbe.Content.children(0).Text = sender.background.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' OriginalSource is a TextBlock only when the double-click lands on an item's text; anything
    ''' else throws a cast exception that is ignored. For example, clicking NAME appends "{NAME}" to
    ''' the last-focused box.
    ''' </summary>
    Private Sub LV_Datafields_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim item As TextBlock = CType(e.OriginalSource, TextBlock)
            If Not IsNothing(txtFocusOn) Then
                txtFocusOn.Text = txtFocusOn.Text & "{" & item.Text & "}"
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Double-clicking the path box opens the same file dialog.
    ''' </summary>
    Private Sub UC_ShapeFile_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        btnImport_Click(Nothing, Nothing)
    End Sub

End Class
