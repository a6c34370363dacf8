' Mod_Funktionen.ExportShape (011's shape export from a Kataster grid, compiled here with ShapeExportStandIns.vb):
' the selected row goes into ShapeExport in the program folder, and the MakeShape.exe it starts there (002)
' reads it back into a point shapefile under the backend path of MakeShape's cyneren.ini. With more than one row
' selected the Kataster values come from the client's Kataster view; a row without geodata is left out of the file.
Imports System.IO
Imports NetTopologySuite.IO.Esri

Public Class ShapeExportTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Kataster_Zeile_wird_von_MakeShape_zum_Punkt()
        Dim strWurzel = Path.Combine(Path.GetTempPath(), "ValtaRelShape_" & Guid.NewGuid.ToString("N"))
        Dim strApp = Path.Combine(strWurzel, "App")
        Directory.CreateDirectory(strApp)
        For Each strDatei In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Select(Function(f) Path.GetFileName(f)).
                Where(Function(f) f.StartsWith("MakeShape.exe") OrElse f = "MapWinGIS.dll" OrElse f.StartsWith("NetTopologySuite") OrElse (f.StartsWith("System.") AndAlso f.EndsWith(".dll")))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strDatei), Path.Combine(strApp, strDatei))
        Next
        File.WriteAllText(Path.Combine(strApp, "cyneren.ini"), "Backend-Pfad = " & Path.Combine(strWurzel, "Backend"))

        strActApplicationPath = strApp & Path.DirectorySeparatorChar
        strActBackendPath = strActApplicationPath
        strActServer = Db.Server : strActDatabase = SqlServerFixture.Database : strActSQLUser = "sa" : strActSQLPassword = ""
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            SQL.ExecuteSQLString("CREATE VIEW vw_FlexiBaum_5 AS SELECT 17 AS ObjectID, N'gut' AS ID7 UNION ALL SELECT 18, N'schlecht'", conn)
        End Using
        strActModul = "Kataster-Baum" : strActClientname = "Musterstadt" : lngActClientID = 5 : lngActDBObjectID = 40
        Dim Seite As New MainPage_Kataster With {.strActKatasterShortName = "Baum", .lstKatasterValues = New List(Of String) From {"ID7|gut"}}
        Seite.DicKatasterKopfdatenFields.Add("ObjectID", "") : Seite.DicKatasterKopfdatenFields.Add("Objectart", "") : Seite.DicKatasterKopfdatenFields.Add("GPSString", "")
        Seite.DicKatasterIDFields.Add(7, "") : Seite.DicKatasterFieldTitles.Add("7", "Zustand")
        Seite.getUC_Map.DicKatasterGeoDaten.Add(17, "8.25|47.5|0|0|0|1")
        DicMainPages(40) = Seite
        Dim DG As New DataGrid
        DG.SelectedItems.Add(New Dictionary(Of String, Object) From {{"ObjectID", 17}, {"Objectart", "Linde"}, {"GPSString", "0"}})
        ' an object without geodata
        DG.SelectedItems.Add(New Dictionary(Of String, Object) From {{"ObjectID", 18}, {"Objectart", "Eiche"}, {"GPSString", "0"}})

        ' 011 runs in German: the "." of the stored coordinates is swapped for "," before CDbl.
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Using Folge As New Dispatcherfolge
            ExportShape(DG)
            Folge.Abarbeiten()
        End Using
        Threading.Thread.CurrentThread.CurrentCulture = Kultur

        Dim strShp = Path.Combine(strWurzel, "Backend", "Shapes", "Musterstadt", "5", "Kataster-Baum")
        Dim punkte As IEnumerable(Of NetTopologySuite.Features.Feature) = Nothing
        For t = 1 To 600
            Try
                punkte = Shapefile.ReadAllFeatures(Directory.GetFiles(strShp, "*.shp").Single)
                Exit For
            Catch ex As Exception When t < 600
                Threading.Thread.Sleep(100)
            End Try
        Next
        Assert.Equal("POINT (8.25 47.5)", punkte.Single.Geometry.AsText())
        ' MakeShape takes the first three letters of a column name for its type (str, lng, dbl ...).
        Assert.Equal({"17", "Linde", "gut"}, punkte.Single.Attributes.GetValues().Select(Function(v) Trim(CStr(v))))
        ' the object without geodata is not written into the export file (not even at 0/0)
        Assert.DoesNotContain("Eiche", File.ReadAllText(Path.Combine(strApp, "ShapeExport")))
    End Sub
End Class
