' Imports a shapefile into a map layer stored in SQL Server, in two user steps. Choosing a file
' runs ReadShapefile, which reprojects the shapes to geographic WGS84 and appends four columns (X,
' Y, a reformatted coordinate string and a type code) to the attribute table. ExportTOSQL then
' bulk-copies that table into tblShapeImport and prefills the form. Saving turns each row into a
' tblGISKartenInfos record through a temporary table, expanding {field} placeholders with
' BuildInfoString. dtShapeData, dtImportColumns and intCount carry state between the two steps, so
' saving relies on a completed import.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports Microsoft.Win32
Imports DotSpatial.Topology
Imports System.Windows.Threading
Imports System.Threading

Public Class Page_ShapeImport
    ''' <summary>
    ''' Set on each import and read again by ExportTOSQL for its row-count check.
    ''' </summary>
    Private sf As Shapefile
    ''' <summary>
    ''' Holds the shapefile attributes plus the four appended columns after ReadShapefile; saving
    ''' reads those four columns by their offset from the end.
    ''' </summary>
    Dim dtShapeData As New DataTable
    ''' <summary>
    ''' One row per column name, in the same order as dtShapeData's columns; the list view is filled
    ''' from it, so a list index doubles as a column index in BuildInfoString.
    ''' </summary>
    Dim dtImportColumns As New DataTable
    ''' <summary>
    ''' Counts shapes with no vertices, which the export check subtracts from the expected total.
    ''' </summary>
    Dim intCount As Integer
    Dim strSQLCreation As String = ""
    Dim strTitle As String = ""
    Dim boolerror As Boolean = False
    ''' <summary>
    ''' The last focused of the title, description and tip text boxes; a double-click in the field
    ''' list appends a placeholder to it.
    ''' </summary>
    Private txtFocusOn As TextBox

#Region "Daten einlesen und in SQL exportieren"

    Private Sub txtTitle_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        txtFocusOn = sender
    End Sub

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Registers the same focus handler on all three text boxes so txtFocusOn always names
        ' whichever of them was focused most recently.
        DirectCast(UC_Title.Content.children(0), TextBox).AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf txtTitle_GotFocus))
        DirectCast(UC_Beschreibung.Content.children(0), TextBox).AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf txtTitle_GotFocus))
        DirectCast(UC_TipText.Content.children(0), TextBox).AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf txtTitle_GotFocus))
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Clears the form every time the page becomes visible, so a previous import's values and
        ' field list are not reused.
        If e.NewValue Then
            UC_Beschreibung.Content.children(0).text = ""
            UC_ClientID.Content.children(0).text = ""
            UC_Farbe.Content.children(0).text = ""
            UC_Markergröße.Content.children(0).text = ""
            UC_Transparenz.Content.children(0).text = ""
            UC_ShapeFile.Content.children(0).text = ""
            UC_TipText.Content.children(0).text = ""
            UC_Title.Content.children(0).text = ""
            SP_DataAssignment.IsEnabled = False
            LV_Datafields.Items.Clear()

        End If
    End Sub

    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
        Dim ofd As New OpenFileDialog
        ofd.Multiselect = True 'check this box to allow multiple selection
        ofd.Filter = "Shape Datei (*.shp)|*.shp"
        ofd.CheckFileExists = False
        ofd.CheckPathExists = False
        ofd.Title = "Ordner auswählen"
        If ofd.ShowDialog = True Then
            ' Only the first selected file is imported, even though several can be selected.
            Dim fi As FileInfo = New FileInfo(ofd.FileNames(0))
            UC_ShapeFile.Content.children(0).text = fi.FullName
            ' The file name becomes the default layer title after export, e.g. "Roads.SHP" becomes
            ' "roads".
            strTitle = fi.Name
            btnImportShapeFile_Click(sender, Nothing)
        End If
    End Sub

    Private Sub btnImportShapeFile_Click(sender As Object, e As RoutedEventArgs)
        ' Appending Nothing turns a missing text into "", so the length check also covers an unset
        ' text box.
        If Len(UC_ShapeFile.Content.children(0).text & Nothing) <> 0 Then
            Cursor = Cursors.Wait
            brdLoading.Visibility = Visibility.Visible
            ' Pumps pending messages a few times so the loading border and wait cursor appear
            ' before the blocking work starts.
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Next
            Try
                ' A file the library cannot open is reported as a wrong format and the import
                ' stops before any database work.
                sf = FeatureSet.Open(UC_ShapeFile.Content.children(0).text)
            Catch ex As Exception
                Cursor = Cursors.Arrow
                MsgBox("Falsches Shape-Format!")
                brdLoading.Visibility = Visibility.Collapsed
                Exit Sub
            End Try
            ReadShapefile()
            ExportTOSQL()
            LV_Datafields.Items.Clear()
            For i As Integer = 0 To dtImportColumns.Rows.Count() - 1
                LV_Datafields.Items.Add(dtImportColumns.Rows(i).ItemArray(0))
            Next
            Cursor = Cursors.Arrow
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Converts each shape into coordinates and a coordinate string written into the row with the
    ''' shape's own index, so attribute rows and shapes must stay aligned.
    ''' </summary>
    Private Sub ReadShapefile()
        intCount = 0
        ' A shapefile without a projection is taken to be UTM zone 32N; the reprojection below
        ' then yields longitude and latitude in degrees.
        If sf.ProjectionString = "" Then
            sf.Projection = DotSpatial.Projections.KnownCoordinateSystems.Projected.UtmWgs1984.WGS1984UTMZone32N
        End If
        sf.Reproject(DotSpatial.Projections.KnownCoordinateSystems.Geographic.World.WGS1984)
        For c = 0 To sf.Attributes.Columns.Count - 1 + 3
            dtShapeData.Columns.Add()
        Next
        dtImportColumns.Clear()
        dtImportColumns.Columns.Add
        ' The import table is dropped and recreated on every import, with every source column
        ' typed NVARCHAR(MAX) and closing brackets in names doubled for T-SQL quoting.
        strSQLCreation = "IF OBJECT_ID ('tblShapeImport') IS NOT NULL
        DROP TABLE tblShapeImport CREATE TABLE tblShapeImport ( "
        Dim dt As DataTable = sf.DataTable

        For c = 0 To CShort(dt.Columns.Count - 1)
            strSQLCreation = strSQLCreation & "[" & dt.Columns(c).ColumnName.Replace("]", "]]") & "] NVARCHAR(MAX), "
            dtImportColumns.Rows.Add(dt.Columns(c).ColumnName)
        Next
        ' The four extra columns must come last and in this order, because the bulk copy maps
        ' columns by position and the four columns appended to dtShapeData hold X, Y, string and
        ' type in that order.
        strSQLCreation &= "cynerenX NVARCHAR(MAX), cynerenY NVARCHAR(MAX), cynerenGeoString NVARCHAR(MAX), cynerenTyp NVARCHAR(MAX)) "

        dtShapeData = sf.DataTable
        Dim i As Integer
        For i = 1 To 4
            dtShapeData.Columns.Add()
        Next
        dtImportColumns.Rows.Add("cynerenX")
        dtImportColumns.Rows.Add("cynerenY")
        dtImportColumns.Rows.Add("cynerenGeoString")
        dtImportColumns.Rows.Add("cynerenTyp")
        For index As Long = 0 To sf.NumRows() - 1
            Dim sh As Shape = sf.GetShape(index, True)

            ' Shapes without vertices are counted in intCount; the empty-multipolygon and
            ' NaN-centroid cases below are skipped without being counted.
            If sh.Vertices.Length = 0 Then
                intCount += 1
                Continue For
            End If

            Dim strWKT As String = sh.ToGeometry().ToString()
            If strWKT = "MULTIPOLYGON EMPTY" Then
                Continue For
            End If
            If sf.FeatureType <> FeatureType.Point Then
                If Replace(sh.ToGeometry.Centroid.Y.ToString(), ",", ".") = "NaN" Or Replace(sh.ToGeometry.Centroid.X.ToString(), ",", ".") = "NaN" Then
                    Continue For
                End If
            End If
            ' Strips the geometry keyword and outer brackets and swaps separators: for a WKT such
            ' as POLYGON ((7.1 50.2, 7.3 50.4)) the result is (7.1,50.2 7.3,50.4), and POINT (7.1
            ' 50.2) becomes 7.1,50.2.
            strWKT = strWKT.Substring(strWKT.IndexOf("(") + 1)
            strWKT = strWKT.Substring(0, strWKT.Length - 1)
            ' The temporary "&&" marker keeps point separators apart while spaces inside each
            ' coordinate pair become commas.
            strWKT = strWKT.Replace(", ", "&&")
            strWKT = strWKT.Replace(" ", ",")
            strWKT = strWKT.Replace("&&", " ")

            ' Type codes are 1 for points, 2 for lines and 3 for polygons; points use their own
            ' coordinate, lines and polygons their centroid. Commas are turned into dots so the
            ' numbers do not depend on the current culture.
            Select Case sf.FeatureType
                Case FeatureType.Point
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 4)) = Replace(sh.ToGeometry().Coordinate.X.ToString(), ",", ".")
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 3)) = Replace(sh.ToGeometry().Coordinate.Y.ToString(), ",", ".")
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 2)) = strWKT
                    dtShapeData.Rows(index)(dtShapeData.Columns.Count - 1) = 1
                Case FeatureType.Line
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 4)) = Replace(sh.ToGeometry().Centroid.X.ToString(), ",", ".")
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 3)) = Replace(sh.ToGeometry().Centroid.Y.ToString(), ",", ".")
                    dtShapeData.Rows(index)((dtShapeData.Columns.Count - 2)) = strWKT
                    dtShapeData.Rows(index)(dtShapeData.Columns.Count - 1) = 2
                Case FeatureType.Polygon
                    ' A polygon whose centroid cannot be computed keeps empty extra columns and is
                    ' therefore not counted by the check in ExportTOSQL.
                    Try
                        If Not IsNothing(sh.ToGeometry().Centroid) Then
                            dtShapeData.Rows(index)((dtShapeData.Columns.Count - 4)) = Replace(sh.ToGeometry().Centroid.X.ToString(), ",", ".")
                            dtShapeData.Rows(index)((dtShapeData.Columns.Count - 3)) = Replace(sh.ToGeometry().Centroid.Y.ToString(), ",", ".")
                            dtShapeData.Rows(index)((dtShapeData.Columns.Count - 2)) = strWKT
                            dtShapeData.Rows(index)(dtShapeData.Columns.Count - 1) = 3
                        End If
                    Catch ex As Exception

                    End Try

            End Select
        Next
    End Sub

    Private Sub ExportTOSQL()

        ' Uses its own connection built from the shared server settings, with a long timeout for
        ' large files.
        Dim conn_SQLTEMP As New SqlConnection("Data Source= " & strServer & ";Database=" & strDatabase & ";User ID=" & strUser & ";Password= " & strPassword & ";Connect Timeout=9999")
        Dim strSql As String = ""
        Dim sdr As SqlDataReader

        conn_SQLTEMP.Open()

        Using cmdWrite As New SqlClient.SqlCommand(strSQLCreation, conn_SQLTEMP)
            cmdWrite.ExecuteNonQuery()
        End Using
        'Datatable importieren
        Using copy As SqlBulkCopy = New SqlBulkCopy(conn_SQLTEMP)

            copy.DestinationTableName = "tblShapeImport"
            copy.BulkCopyTimeout = 9999
            Try
                ' A bulk copy error is only shown; the row count below then reports the import as
                ' incomplete.
                copy.WriteToServer(dtShapeData)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Using

        strSql = "SELECT COUNT(cynerenY) FROM dbo.tblShapeImport"
        Dim cmd As New SqlCommand(strSql, conn_SQLTEMP)

        Try
            sdr = cmd.ExecuteReader
            If sdr.HasRows Then
                sdr.Read()
                ' COUNT(cynerenY) counts only rows that received a coordinate. It is compared
                ' with all rows minus the empty shapes.
                If sdr(0) >= (sf.NumRows() - intCount) Then
                    If intCount > 0 Then
                        MsgBox("Import abgeschlossen. (" & intCount & " Objekt(e) ignoriert)")
                    End If
                Else
                    MsgBox("Import nicht vollständig!")
                End If
                ' After a successful count the data-assignment panels are enabled and prefilled
                ' with defaults: title and tip text from the file name, the current client, 100
                ' for transparency, 3 for marker size and the current colour.
                SP_Datafields.IsEnabled = True
                SP_DataAssignment.IsEnabled = True
                UC_Title.Content.children(0).Text = Replace(strTitle.ToLower(), ".shp", "")
                UC_TipText.Content.children(0).Text = UC_Title.Content.children(0).Text
                UC_ClientID.Content.children(0).Text = lngActClientID
                UC_Transparenz.Content.children(0).Text = 100
                UC_Markergröße.Content.children(0).Text = 3
                UC_Farbe.Content.children(0).Text = brdColor.Background.ToString
            End If
        Finally
            If Not cmd Is Nothing Then
                CType(cmd, IDisposable).Dispose()
            End If
        End Try

        conn_SQLTEMP.Close()
    End Sub

    Private Sub btnSaveShapeFile_Click(sender As Object, e As RoutedEventArgs)
        Dim SqlQueryTitle As String

        ' The client ID is concatenated into the query and the title is passed as a parameter; an
        ' existing title for this client and module stops the save.
        SqlQueryTitle = "SELECT Title
        FROM tblGISKartenInfos
        WHERE (ClientID = " & lngActClientID & ") AND (Modul = N'ShapeImport') AND (Title = @Title)"
        Dim sqlCMD As New SqlCommand(SqlQueryTitle, conn_SQL)
        sqlCMD.Parameters.AddWithValue("@Title", UC_Title.Content.children(0).Text & "")
        Dim sdr As SqlDataReader = sqlCMD.ExecuteReader()
        If sdr.HasRows Then
            MsgBox("Der gewählte Titel ist bereits vorhanden." & vbNewLine & "Bitte wählen Sie einen anderen Titel aus.", MsgBoxStyle.OkOnly, "Titel bereits vorhanden")
            sdr.Close()
            Exit Sub
        Else
            sdr.Close()
        End If

        Cursor = Cursors.Wait
        brdLoading.Visibility = Visibility.Visible
        For i = 0 To 3
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(10)
        Next
        Dim dt As New DataTable
        Dim strTitle = UC_Title.Content.children(0).Text
        ' Sixteen positional columns matching the column order of tblKartenInfosTEMP, because the
        ' bulk copy maps by position and not by name.
        For j As Short = 0 To 15
            dt.Columns.Add()
        Next
        Dim intCount As Long = 0
        For Each row As DataRow In dtShapeData.Rows

            Dim r As DataRow = dt.NewRow
            Try

                r(0) = BuildInfoString(row, UC_Beschreibung.Content.children(0).Text, LV_Datafields)
                r(1) = brdColor.Background.ToString
                ' Offsets from the end address the appended columns: -4 X, -3 Y, -2 coordinate
                ' string, -1 type code.
                r(2) = row(dtShapeData.Columns.Count - 2)
                r(3) = 0
                r(4) = lngActClientID
                ' Stored coordinates switch the dot back to a comma; Breitengrad takes Y and
                ' Laengengrad takes X.
                r(5) = Replace(row(dtShapeData.Columns.Count - 3), ".", ",")
                If String.IsNullOrEmpty(UC_Markergröße.Content.children(0).Text) Then
                    ' With no marker size entered, points (type 1) get 30 and lines and polygons
                    ' get 3.
                    If row(dtShapeData.Columns.Count - 1) = 1 Then
                        r(6) = 30
                    Else
                        r(6) = 3
                    End If
                Else
                    r(6) = UC_Markergröße.Content.children(0).Text
                End If
                r(7) = BuildInfoString(row, UC_TipText.Content.children(0).Text, LV_Datafields)
                ' The tip text is cut to 99 characters.
                If Len(r(7) & Nothing) > 99 Then
                    r(7) = Left(CStr(r(7)), 99)
                End If
                r(8) = Replace(row(dtShapeData.Columns.Count - 4), ".", ",")
                r(9) = row(dtShapeData.Columns.Count - 1)
                r(10) = BuildInfoString(row, strTitle, LV_Datafields)

                r(11) = "ShapeImport"
                r(12) = "public"
                r(13) = Now
                r(14) = Environment.UserName
                If String.IsNullOrEmpty(UC_Transparenz.Content.children(0).Text) Then
                    r(15) = 100
                Else
                    r(15) = UC_Transparenz.Content.children(0).Text
                End If
                dt.Rows.Add(r)
            Catch ex As Exception

            End Try

            intCount = intCount + 1
        Next

        BulkloadIntoKartenInfos(dt)
        ' LoadKarteninfos runs only when the transfer reported no error.
        If boolerror Then
            Cursor = Cursors.Arrow
            MsgBox("Fehler")
        Else
            LoadKarteninfos()
        End If

        Thread_FillStartParameter()

        Cursor = Cursors.Arrow
        Member_MainWindows.brdChildForm.Visibility = Visibility.Collapsed
        brdLoading.Visibility = Visibility.Collapsed
        SwitchLockScreen("ShapeImport", "", True)

    End Sub

    ''' <summary>
    ''' Replaces each {name} in the user text with the value of the matching column; the list index
    ''' is used as the column index, so the list must be in the same order as the row's columns.
    ''' Example: "Haus {NAME}" with NAME at index 2 and row(2) = "A1" gives "Haus A1".
    ''' </summary>
    Public Function BuildInfoString(ByVal row As DataRow, ByVal strUserInput As String, ByVal dgvPara As ListView) As String
        Dim strInfo As String = strUserInput
        ' The lazy pattern matches each brace pair separately, so "{A} {B}" gives two matches
        ' instead of one spanning both.
        Dim ex As New Regex("\{.*?\}")
        Dim belegungen As MatchCollection = ex.Matches(strUserInput)
        For Each match As Match In belegungen
            For i = 0 To dgvPara.Items.Count - 1
                If dgvPara.Items(i) = Replace(Replace(match.Value, "{", ""), "}", "") Then
                    ' A null value removes the placeholder; a name that is not in the list leaves
                    ' the placeholder in the text unchanged.
                    If IsDBNull(row(i)) Then
                        strInfo = Replace(strInfo, match.Value, "")
                        Exit For
                    End If
                    strInfo = Replace(strInfo, match.Value, row(i))
                    Exit For
                End If
            Next
        Next
        Return strInfo
    End Function

    ''' <summary>
    ''' Loads the rows into a freshly recreated staging table, then copies them into
    ''' tblGISKartenInfos by explicit column names and drops the staging table within the same
    ''' batch.
    ''' </summary>
    Private Sub BulkloadIntoKartenInfos(ByVal dt As DataTable)

        Dim conn_SQLTEMP As New SqlConnection("Data Source= " & strServer & ";Database=" & strDatabase & ";User ID=" & strUser & ";Password= " & strPassword & ";Connect Timeout=9999")
        Dim strSql As String = ""
        Dim sdr As SqlDataReader

        ' Reset on each call so the caller only sees an error from this transfer.
        boolerror = False
        strSql = "IF OBJECT_ID ('tblKartenInfosTEMP') IS NOT NULL
                    DROP TABLE tblKartenInfosTEMP CREATE TABLE [dbo].[tblKartenInfosTEMP](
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
            conn_SQLTEMP.Open()

            Using cmdWrite As New SqlClient.SqlCommand(strSql, conn_SQLTEMP)
                cmdWrite.ExecuteNonQuery()
            End Using

            Using copy As SqlBulkCopy = New SqlBulkCopy(conn_SQLTEMP)

                copy.DestinationTableName = "tblKartenInfosTEMP"
                copy.BulkCopyTimeout = 9999

                copy.WriteToServer(dt)
            End Using
            strSql = "INSERT INTO dbo.tblGISKartenInfos(State, Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, [User], Laengengrad, MarkerArt, Timestamp, Title, Modul, opacity)
                        SELECT State, Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, [User], Laengengrad, MarkerArt, Timestamp, Title, Modul, opacity FROM tblKartenInfosTEMP
                        DROP TABLE tblKartenInfosTEMP"
            Using cmdWrite As New SqlClient.SqlCommand(strSql, conn_SQLTEMP)
                cmdWrite.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
            ' Any failure while creating, loading or copying sets the flag the save handler
            ' checks.
            boolerror = True
        End Try

        conn_SQLTEMP.Close()
    End Sub

#End Region

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("ShapeImport", "", True)
    End Sub

    Private Sub brdColor_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim cdColor As New System.Windows.Forms.ColorDialog
        Dim v As Boolean?
        v = cdColor.ShowDialog()
        ' A colour whose name is "Black" is ignored and the previous brush is kept.
        If v Then
            If cdColor.Color.Name <> "Black" Then
                sender.background = New SolidColorBrush(Color.FromRgb(cdColor.Color.R, cdColor.Color.G, cdColor.Color.B))
                ' The brush text is written to the colour field and is also what saving stores as
                ' the marker colour.
                UC_Farbe.Content.children(0).Text = sender.background.ToString
            End If

        End If
    End Sub

    Private Sub LV_Datafields_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            ' Only a double-click on the text of a list item yields a TextBlock; clicks elsewhere
            ' fail the cast and are ignored.
            Dim tbk As TextBlock = CType(e.OriginalSource, TextBlock)
            If Not IsNothing(txtFocusOn) Then
                ' Appends the field name in braces, the placeholder form that BuildInfoString
                ' expands when saving.
                txtFocusOn.Text = txtFocusOn.Text & "{" & tbk.Text & "}"
            End If
        Catch
        End Try

    End Sub
End Class
