Imports NetTopologySuite.IO.Esri

' MakeShape.exe is run as GalriTix/ValtaRel start it: no arguments, ShapeExport in its own folder.
Public Class MakeShapeTests
    ''' <summary>
    ''' Header line that starts every ShapeExport here; each [DATA] row gives its pipe-separated
    ''' fields in this order. It is a constant so the Theory's InlineData can build its input from
    ''' it.
    ''' </summary>
    Private Const Kopf As String = "lngObjectID|lngExternObjectID|strObjectArt|dblX|dblY|GPSString|strKatastername|lngClientID|strClient"

    ' Copies the program into a new temp folder, writes ShapeExport (and cyneren.ini) there, runs it, returns the folder.
    Private Function StarteMakeShape(strShapeExport As String, Optional strIni As String = Nothing) As String
        ' A GUID-named parent folder keeps each run apart, and that parent is the root the last
        ' test searches for any shapefile written outside App.
        Dim strOrdner = Path.Combine(Path.GetTempPath(), "MakeShape_" & Guid.NewGuid.ToString("N"), "App")
        Directory.CreateDirectory(strOrdner)
        ' Only .dll files and files whose names start with MakeShape.exe are copied, so the
        ' program runs with its dependencies and nothing else from the test folder.
        For Each strDatei In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(Function(f) f.EndsWith(".dll") OrElse Path.GetFileName(f).StartsWith("MakeShape.exe"))
            File.Copy(strDatei, Path.Combine(strOrdner, Path.GetFileName(strDatei)))
        Next
        ' UTF8Encoding(True) writes a byte order mark; a Nothing argument writes no ShapeExport at
        ' all, for the Theory's second case.
        If strShapeExport IsNot Nothing Then File.WriteAllText(Path.Combine(strOrdner, "ShapeExport"), strShapeExport, New Text.UTF8Encoding(True))
        If strIni IsNot Nothing Then File.WriteAllText(Path.Combine(strOrdner, "cyneren.ini"), strIni)
        ' UseShellExecute must be False for EnvironmentVariables to take effect, and the working
        ' directory is the copy folder so relative paths resolve there.
        Dim psi As New ProcessStartInfo(Path.Combine(strOrdner, "MakeShape.exe")) With {.UseShellExecute = False, .WorkingDirectory = strOrdner}
        ' Lets Mono map Windows-style paths (case and backslashes) when the tests run under Mono.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            ' A run over 60 seconds fails the test instead of hanging it; exit code 0 is expected
            ' even when nothing is written.
            Assert.True(p.WaitForExit(60000))
            Assert.Equal(0, p.ExitCode)
        End Using
        Return strOrdner
    End Function

    Private Function Shapes(strWurzel As String) As String()
        Return Directory.GetFiles(strWurzel, "*.shp", SearchOption.AllDirectories)
    End Function

    <Fact>
    Public Sub ShapeExport_wird_zu_Punkt_und_Linien_Shapefile()
        ' The first row uses decimal commas and the second decimal points, and both are read as
        ' coordinates. The [MEDIA] lines belong to the row above them. Row 13 has X/Y 0 and a
        ' space-separated list of "x,y" pairs, which becomes a line.
        Dim strOrdner = StarteMakeShape(Kopf & vbCrLf &
            "[DATA]" & vbCrLf & "11|21|Baum|47,5|8,25||GalriTix|5|Musterstadt" & vbCrLf &
            "[MEDIA]" & vbCrLf & "bild1.jpg" & vbCrLf & "bild2.jpg" & vbCrLf &
            "[DATA]" & vbCrLf & "12|22|Bank|47.75|8.5||GalriTix|5|Musterstadt" & vbCrLf &
            "[DATA]" & vbCrLf & "13|23|Weg|0|0|8.1,47.2 8.2,47.3 8.3,47.25 |GalriTix|5|Musterstadt")

        Dim strShapes = Shapes(strOrdner)
        Assert.Equal(2, strShapes.Length)
        ' Output goes to Shapes\<strClient>\<lngClientID>\<strKatastername>, taken from the rows'
        ' own fields.
        Assert.All(strShapes, Sub(f) Assert.Equal(Path.Combine(strOrdner, "Shapes", "Musterstadt", "5", "GalriTix"), Path.GetDirectoryName(f)))
        Assert.True(File.Exists(Path.ChangeExtension(strShapes(0), ".prj")))

        ' Points go to the _P file and lines to the _L file. dblX 47,5 becomes the point's Y and
        ' dblY 8,25 its X, giving POINT (8.25 47.5).
        Dim punkte = Shapefile.ReadAllFeatures(strShapes.Single(Function(f) f.EndsWith("_P.shp")))
        Assert.Equal({"POINT (8.25 47.5)", "POINT (8.5 47.75)"}, punkte.Select(Function(f) f.Geometry.AsText()))
        ' The dBase format cuts field names to 10 characters, so lngExternObjectID, without its
        ' prefix, is stored as "externobje".
        Assert.Equal({11, 12}, punkte.Select(Function(f) CInt(f.Attributes("objectid"))))
        Assert.Equal({21, 22}, punkte.Select(Function(f) CInt(f.Attributes("externobje"))))
        Assert.Equal({"Baum", "Bank"}, punkte.Select(Function(f) CStr(f.Attributes("objectart"))))
        ' Each media line becomes a Media_n field numbered from 0; a row without media leaves the
        ' field null.
        Assert.Equal("bild1.jpg", punkte(0).Attributes("Media_0"))
        Assert.Equal("bild2.jpg", punkte(0).Attributes("Media_1"))
        Assert.Null(punkte(1).Attributes("Media_0"))

        Dim linien = Shapefile.ReadAllFeatures(strShapes.Single(Function(f) f.EndsWith("_L.shp")))
        ' The GPS string's trailing space adds no extra vertex.
        Assert.Equal("MULTILINESTRING ((8.1 47.2, 8.2 47.3, 8.3 47.25))", linien.Single.Geometry.AsText())
        Assert.Equal("Weg", linien.Single.Attributes("objectart"))
    End Sub

    ' Also ValtaRel's layout (Page_MapOwnPOI): X/Y/GPS in columns 0/1/2, found by their header names.
    <Fact>
    Public Sub Backendpfad_kommt_aus_der_ini()
        Dim strBackend = Path.Combine(Path.GetTempPath(), "MakeShape_" & Guid.NewGuid.ToString("N"), "Backend")
        Dim strOrdner = StarteMakeShape("dblX|dblY|GPSString|strKatastername|lngClientID|strClient|Beschreibung|Tipptext" & vbCrLf &
                                        "[DATA]" & vbCrLf & "47,5|8,25|0|Rohr|5|Musterstadt|Preis|Info|",
                                        "Server=127.0.0.1" & vbCrLf & "Backend-Pfad = " & strBackend)
        ' With Backend-Pfad set in cyneren.ini, nothing lands under the program folder.
        Assert.Empty(Shapes(strOrdner))
        Dim punkte = Shapefile.ReadAllFeatures(Shapes(Path.Combine(strBackend, "Shapes", "Musterstadt", "5", "Rohr")).Single)
        Assert.Equal("POINT (8.25 47.5)", punkte.Single.Geometry.AsText())
    End Sub

    ' A client name climbing out of the Shapes folder, and a missing ShapeExport, write nothing.
    <Theory>
    <InlineData(Kopf & vbCrLf & "[DATA]" & vbCrLf & "11|21|Baum|47,5|8,25||GalriTix|5|..\..\Fremd")>
    <InlineData(Nothing)>
    Public Sub Schreibt_nichts_ausserhalb_oder_ohne_ShapeExport(strShapeExport As String)
        Dim strOrdner = StarteMakeShape(strShapeExport)
        ' The search covers the GUID folder: from App\Shapes\<client>, the client ..\..\Fremd
        ' would resolve to App\Fremd, which lies under that folder.
        Assert.Empty(Shapes(Path.GetDirectoryName(strOrdner)))
        Assert.False(Directory.Exists(Path.Combine(strOrdner, "Shapes")))
    End Sub
End Class
