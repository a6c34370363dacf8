' Shape export (ModFunctions.ExportShape ExportShape, Export > Shape): the checked layers' map rows go into ShapeExport in the
' program folder, and the MakeShape.exe that 006's build put beside GalriTix.exe (002) turns them into a point
' shapefile under the backend path of its cyneren.ini (the program folder is a copy of GalriTix.exe's MakeShape files).
' Shape import (Page_ShapeImport): that shapefile is read, bulk-copied into tblShapeImport, and saved with "{Field}"
' templates through tblKartenInfosTEMP into tblGISKartenInfos.
Imports System.Reflection
Imports NetTopologySuite.IO.Esri

Public Class ShapeTests
    Implements IClassFixture(Of KartenFixture)

    Private ReadOnly D As KartenDaten

    Public Sub New(Fixture As KartenFixture)
        D = Fixture.D
        D.Aktivieren()
    End Sub

    Friend Class Fenster
        Inherits MainWindow
    End Class

    Public Class Kartenansicht
        Public Opacity As Double = 1
        Public GraphicsOverlays As New List(Of Object)
    End Class

    Public Class Ankreuzfeld
        Public IsChecked As Boolean = True
        Public Tag As Object
    End Class

    ' The shapefile MakeShape writes from the export of the Kataster row and the own POI (made once for the class).
    Private Shared strShapedatei As String

    Private Function Exportieren() As String
        If strShapedatei IsNot Nothing Then Return strShapedatei
        Dim strWurzel = Path.Combine(Path.GetTempPath(), "GalriTixShape_" & Guid.NewGuid.ToString("N"))
        Dim strApp = Path.Combine(strWurzel, "App")
        Directory.CreateDirectory(strApp)
        Dim dir As New DirectoryInfo(Path.GetDirectoryName(New Uri(GetType(ShapeTests).Assembly.CodeBase).LocalPath))
        Do Until Directory.Exists(Path.Combine(dir.FullName, "006_GalriTix"))
            dir = dir.Parent
        Loop
        Dim strGalriTix = Path.GetDirectoryName(Directory.GetFiles(Path.Combine(dir.FullName, "006_GalriTix", "src", "bin"), "GalriTix.exe", SearchOption.AllDirectories).First)
        For Each strDatei In {"MakeShape.exe", "MakeShape.exe.config", "MapWinGIS.dll", "NetTopologySuite.dll", "NetTopologySuite.Features.dll", "NetTopologySuite.IO.Esri.Shapefile.dll", "System.Buffers.dll", "System.Memory.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}
            File.Copy(Path.Combine(strGalriTix, strDatei), Path.Combine(strApp, strDatei))
        Next
        File.WriteAllText(Path.Combine(strApp, "cyneren.ini"), "Backend-Pfad = " & Path.Combine(strWurzel, "Backend"))

        strActApplicationPath = strApp & Path.DirectorySeparatorChar
        strActBackendPath = Path.Combine(strWurzel, "Backend") & Path.DirectorySeparatorChar
        strActClient = "Musterstadt" : lngActGISVersion = 2
        Member_MainWindows = New Fenster
        Dim Karte = Member_Page_Gmap
        Member_Page_Gmap = New With {.myMapView = New Kartenansicht}
        lstCheckboxes = New List(Of Object) From {New Ankreuzfeld With {.Tag = "Baum"}, New Ankreuzfeld With {.Tag = "Bänke"}, New Ankreuzfeld With {.Tag = "Aufträge", .IsChecked = False}}

        ' 006 runs in German (decimal commas). The last step, opening the folder in Explorer or the message that it
        ' was not found after 2 seconds, has no counterpart here; the Async Sub's error is caught.
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim Fang As New Fehlerfang
        Threading.SynchronizationContext.SetSynchronizationContext(Fang)
        Try
            ExportShape()
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            Threading.Thread.CurrentThread.CurrentCulture = Kultur
            Member_Page_Gmap = Karte
        End Try

        Dim strShp = Path.Combine(strWurzel, "Backend", "Shapes", "Musterstadt", CStr(D.ClientID), "GalriTix")
        For t = 1 To 600
            Try
                Shapefile.ReadAllFeatures(Directory.GetFiles(strShp, "*.shp").Single).ToList()
                strShapedatei = Directory.GetFiles(strShp, "*.shp").Single
                Exit For
            Catch ex As Exception When t < 600
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return strShapedatei
    End Function

    <Fact>
    Public Sub Kataster_und_eigene_POIs_werden_von_MakeShape_zu_Punkten()
        Dim Punkte = Shapefile.ReadAllFeatures(Exportieren()).ToList()
        Assert.Equal({"POINT (13.4 52.5)", "POINT (13.45 52.55)"}, Punkte.Select(Function(p) p.Geometry.AsText()))
        ' ObjectID: the row's KartInfoID (own POI) or, for Kataster, the object (ForeignKey, the second column as well).
        Assert.Equal({D.ObjectID & "|" & D.ObjectID & "|Baum", D.KartInfoIDPOI & "|0|Bänke"},
                     Punkte.Select(Function(p) String.Join("|", p.Attributes.GetValues().Take(3).Select(Function(v) Trim(CStr(v))))))
    End Sub

    <Fact>
    Public Sub Ohne_Zeilen_wird_MakeShape_nicht_gestartet_sondern_gemeldet()
        ' a checked layer without rows: no row is written, so the no-data message comes (not the search for MakeShape.exe)
        Dim strApp = strActApplicationPath, Karte = Member_Page_Gmap, Ebenen = lstCheckboxes
        strActApplicationPath = Path.Combine(Path.GetTempPath(), "GalriTixLeer_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strActApplicationPath)
        lngActGISVersion = 2 : Member_MainWindows = New Fenster
        Member_Page_Gmap = New With {.myMapView = New Kartenansicht}
        lstCheckboxes = New List(Of Object) From {New Ankreuzfeld With {.Tag = "Gibt es nicht"}}
        DialogManager.Meldungen.Clear()
        Try
            ExportShape()
        Finally
            strActApplicationPath = strApp : Member_Page_Gmap = Karte : lstCheckboxes = Ebenen
        End Try
        Assert.Equal({"Keine GPS-Daten"}, DialogManager.Meldungen)
    End Sub

    <Fact>
    Public Sub Einsatz_und_TelePOI_ohne_Punkte_wiederholen_keine_Zeile()
        ' after the Kataster row: a Telematik layer whose Einsatz has no GPS points, a TelePOI layer whose POI has no
        ' geometry; neither writes a row, nor is the Kataster row written again (MakeShape.exe is not in this folder)
        Dim lngEinsatz = CLng(D.Sql("INSERT INTO tblTeleEinsatz (ClientID, FUGID, TeleVersionID) VALUES (@p0, @p1, 2); SELECT SCOPE_IDENTITY()", D.ClientID, D.FuGID))
        Dim Karte = "INSERT INTO tblGISKartenInfos (ClientID, ForeignKey, [User], [State], Title, Modul) VALUES (@p0, @p1, @p2, 'private', @p3, @p4)"
        D.Sql(Karte, D.ClientID, lngEinsatz, D.Benutzer, "Einsatz leer", "Telematik")
        D.Sql(Karte, D.ClientID, 901, D.Benutzer, "POI leer", "TelePOI")
        Dim strApp = strActApplicationPath, Ansicht = Member_Page_Gmap, Ebenen = lstCheckboxes
        Dim strExport = Path.Combine(Path.GetTempPath(), "GalriTixLeer_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strExport)
        strActApplicationPath = strExport : lngActGISVersion = 2 : Member_MainWindows = New Fenster
        Member_Page_Gmap = New With {.myMapView = New Kartenansicht}
        lstCheckboxes = New List(Of Object) From {New Ankreuzfeld With {.Tag = "Baum"}, New Ankreuzfeld With {.Tag = "Einsatz leer"}, New Ankreuzfeld With {.Tag = "POI leer"}}
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ExportShape()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Kultur
            strActApplicationPath = strApp : Member_Page_Gmap = Ansicht : lstCheckboxes = Ebenen
            D.Sql("DELETE FROM tblGISKartenInfos WHERE Title IN ('Einsatz leer', 'POI leer')")
        End Try
        Dim strZeilen = File.ReadAllLines(strExport & "ShapeExport").Skip(1).Where(Function(z) z <> "[DATA]")
        Assert.Equal({D.ObjectID & "|" & D.ObjectID & "|Baum"}, strZeilen.Select(Function(z) String.Join("|", z.Split("|"c).Take(3))))
    End Sub

    Friend Class Seite
        Inherits Page_ShapeImport
    End Class

    <Fact>
    Public Sub MakeShape_Datei_kommt_ueber_tblShapeImport_in_die_Karteninfos()
        Dim Seite As New Seite With {.UC_ShapeFile = New Eingabe, .UC_Title = New Eingabe, .UC_Beschreibung = New Eingabe, .UC_TipText = New Eingabe,
            .UC_ClientID = New Eingabe, .UC_Farbe = New Eingabe, .UC_Markergröße = New Eingabe, .UC_Transparenz = New Eingabe,
            .SP_DataAssignment = New Bedienfeld, .SP_Datafields = New Bedienfeld, .brdColor = New Bedienfeld, .brdLoading = New Bedienfeld}
        Dim strDatei = Exportieren()
        Seite.UC_ShapeFile.Text = strDatei
        ' btnImport_Click takes the file's name from the open dialog.
        GetType(Page_ShapeImport).GetField("strTitle", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Seite, Path.GetFileName(strDatei))
        Member_MainWindows = New Fenster With {.brdChildForm = New Bedienfeld}
        Dim Handler = Sub(Name As String) GetType(Page_ShapeImport).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Seite, {Nothing, Nothing})

        Handler("btnImportShapeFile_Click")
        Assert.Equal({"13.4|52.5|1", "13.45|52.55|1"}, D.Tabelle("SELECT cynerenX, cynerenY, cynerenTyp FROM tblShapeImport").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Assert.Equal(Path.GetFileNameWithoutExtension(strDatei).ToLower, Seite.UC_Title.Text)
        Assert.Contains("cynerenGeoString", Seite.LV_Datafields.Items)

        Seite.UC_Title.Text = "Import {objectart}"
        Seite.UC_TipText.Text = "Nr. {objectid}"
        Handler("btnSaveShapeFile_Click")
        Dim Karte = D.Tabelle("SELECT Title, TipText, Breitengrad, Laengengrad, MarkerArt, [State] FROM tblGISKartenInfos WHERE Modul = 'ShapeImport' ORDER BY Title")
        Assert.Equal({"Import Baum|Nr. " & D.ObjectID & "|52,5|13,4|1|public", "Import Bänke|Nr. " & D.KartInfoIDPOI & "|52,55|13,45|1|public"},
                     Karte.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        Assert.Equal(Visibility.Collapsed, Seite.brdLoading.Visibility)
    End Sub

    ' Catches what the Async Sub throws, which would otherwise end the test host.
    Friend Class Fehlerfang
        Inherits Threading.SynchronizationContext
        Public Fehler As Exception
        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            Try
                d(state)
            Catch ex As Exception
                Fehler = ex
            End Try
        End Sub
    End Class
End Class
