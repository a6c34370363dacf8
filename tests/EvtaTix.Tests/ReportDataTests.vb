Imports System.Data.SqlClient
Imports System.IO

' 005's reports on rows made here: each report's own SQL runs on the SQL Server stand-in when the DevExpress stand-in
' creates the document, and the PDF export writes what the report printed (read back with pdftotext).
Public Class ReportDataTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly Db As SqlServerFixture
    Private ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "EvtaTix_" & Guid.NewGuid.ToString("N"))

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        Functions.strActServer = Db.Server
        Functions.strActDatabase = SqlServerFixture.Database
        Functions.strActSQLPassword = ""
        Functions.ReportconnectionParameters = New DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters(
            "XpoProvider=MSSqlServer;" & cyneren.base.SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, Functions.strActSQLUser, "").ConnectionString)
        Functions.intPARClientID = 5
        Functions.intPARYear = 2026
        Functions.lngActUserID = 7
        Functions.strPARReport = "Bericht"
        Functions.bolDuplexdruck = False
        Meldungen.Texte.Clear()
        Directory.CreateDirectory(Ordner)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Ordner, True)
    End Sub

    ''' <summary>Runs one statement with the values as parameters @p0, @p1 …</summary>
    Private Sub Sql(text As String, ParamArray werte As Object())
        Using conn As New SqlConnection(cyneren.base.SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, Functions.strActSQLUser, "").ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand(text, conn)
                For i = 0 To werte.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, werte(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Bericht(lngID As Long, Optional strOpenArgs As String = "") As DevExpress.XtraReports.UI.XtraReport
        Functions.lngDBObjectID = lngID
        Functions.strOpenArgs = strOpenArgs
        For Each dic In {Functions.DicMainReportsID, Functions.DicMainPictureReportsID, Functions.DicMainPDFReportsID,
                         Functions.DicMainTimeReportsID, Functions.DicMainDrillDownReportsID, Functions.DicMainDuplexReportsID}
            dic.Clear()
        Next
        Functions.FillDicReport()
        Return Functions.DicMainReportsID(lngID)
    End Function

    Friend Shared Function PdfText(datei As String) As String
        Dim psi As New ProcessStartInfo("pdftotext", """" & datei & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return text
        End Using
    End Function

    ''' <summary>Whole lines of a PDF's text, one after the other.</summary>
    Private Shared Function Zeilen(ParamArray z As String()) As String
        Return vbLf & String.Join(vbLf, z) & vbLf
    End Function

    Private Sub Auftrag(lngID As Integer, intArt As Integer, strText As String, strNr As String)
        Sql("SET IDENTITY_INSERT dbo.tblAuftragserinnerung ON; INSERT INTO dbo.tblAuftragserinnerung (AuftragsErinnID, ClientID, [Year], Auftrag, FreiAuftNr, InterneAuftrArt, MWSt) VALUES (@p0, 5, 2026, @p1, @p2, @p3, 19); SET IDENTITY_INSERT dbo.tblAuftragserinnerung OFF",
            lngID, strText, strNr, intArt)
        Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, AuftrErinnID) VALUES (5, 2026, 11, @p0, @p1)", New Date(2026, 3, 2), lngID)
        Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, Euro) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P1', 4, 100)")
    End Sub

    ' 91: the accident sheet reads the accidents (InterneAuftrArt 1) of the IDs it is given.
    <Fact>
    Public Sub Unfallblatt_91_liest_nur_Unfaelle()
        Auftrag(4721, 1, "Leitplanke beschädigt", "U-9")
        Auftrag(4722, 0, "Baum fällen", "A-9")
        Dim rpt = Bericht(91, "4721,4722")

        rpt.CreateDocument()

        Dim strPdf = Path.Combine(Ordner, "Unfall.pdf")
        rpt.ExportToPdf(strPdf)
        Dim strText = PdfText(strPdf)
        Assert.Contains("Unfall Nr. 4721", strText)
        Assert.Contains("U-9", strText)
        Assert.DoesNotContain("A-9", strText)
    End Sub

    ' 143: the payroll summary prepares the user's month (getLohnAbrechnMonat, tmptblMonatLohnPersNr_A, Lohn_Abrechnung)
    ' when its data is asked for; "Einzel-PDFs exportieren" then writes one PDF per person of that table. Person P7 (user 7;
    ' the other tests book P1) in March 2026: 5 leave days and 10 h overtime carried over, 30 days' entitlement, a 9.5 h
    ' day report on Monday 2nd (7.5 h target: 2 h overtime made), leave on the 3rd, overtime taken off on the 4th, 3 h on
    ' call on Tuesday 31st (16:00-19:00), 6 h on 1 April (in the week of the 31st).
    <Fact>
    Public Sub Lohndaten_143_und_Einzel_PDFs_je_Person()
        Sql("SET IDENTITY_INSERT dbo.tblUser ON; INSERT INTO dbo.tblUser (UserID, NTUser) VALUES (7, 'mmuster'); SET IDENTITY_INSERT dbo.tblUser OFF")
        Sql("INSERT INTO dbo.[tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES ('P7', 5, 2026, 'Muster', 'Max')")
        Sql("INSERT INTO dbo.tblPersonaldetails ([Pers Nr], ClientID, [Year], NTUser, Urlaubsanspruch) VALUES ('P7', 5, 2026, 'mmuster', 30)")
        Sql("INSERT INTO dbo.[tblÜberstundenVorjahr] (Name, ClientID, [Year], UTage, ÜStd) VALUES ('P7', 5, 2026, 5, 10)")
        Sql("INSERT INTO dbo.[tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, Besonderheiten) VALUES (21, 5, 2026, 'Grünpflege', 0), (22, 5, 2026, 'Urlaub', 2), (23, 5, 2026, 'ÜStd. abfeiern', 3), (24, 5, 2026, 'Rufbereitschaft', 7)")
        Sql("INSERT INTO dbo.tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten) VALUES (2, 5, 'Urlaub'), (3, 5, 'ÜStd. abfeiern')")
        Sql("INSERT INTO dbo.[tblLohnzuschläge] (ClientID, [Year], Lohnzuschlag, ÜStdAbfeiern) VALUES (5, 2026, 'Überstunden', 'Überstunden abfeiern')")
        Sql("INSERT INTO dbo.tblArbeitszeitTyp (ClientID, Typ, NettoStd) VALUES (5, 'Tag', 7.5)")
        Sql("EXEC dbo.checkKalender 2026")
        For Each az In {(New Date(2026, 3, 2), New Date(2026, 3, 4)), (New Date(2026, 4, 1), New Date(2026, 4, 1))}     ' the working-time model
            Sql("EXEC dbo.AZ_Buchung 5, 2026, 'P7', @p0, @p1, 1", az.Item1, az.Item2)
        Next
        For Each tag In {(New Date(2026, 3, 2, 7, 0, 0), 21, 9.5), (New Date(2026, 3, 31, 16, 0, 0), 24, 3.0), (New Date(2026, 4, 1, 7, 0, 0), 21, 6.0)}   ' start, area, hours
            Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, @p0, @p1)", tag.Item2, tag.Item1.Date)
            Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P7', @p0, @p1, @p2)", tag.Item3, tag.Item1, tag.Item1.AddHours(tag.Item3))
        Next
        Sql("EXEC dbo.Lohn_TagBerechnen 'P7', @p0, 5", New Date(2026, 3, 2))
        For Each fehlzeit In {2, 3}
            Sql("EXEC dbo.Planer_PP_Buchen 'P7', 5, @p0, 'mmuster', @p1, @p1", fehlzeit, New Date(2026, 3, fehlzeit + 1))
        Next
        Functions.bolLohnBerechnung = True      ' "Details"

        Dim rpt = Bericht(143, "0;3;2026")
        rpt.CreateDocument(True)

        For Each bolUhrzeit In {False, True}
            Functions.bolUhrzeitformat = bolUhrzeit
            ReportHelpers.ExportiereEinzelPdfsProPersId(7, cyneren.base.SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, Functions.strActSQLUser, "", 5, False), Ordner)

            Dim strText = Zeilen(PdfText(Path.Combine(Ordner, "Muster_ Max_P7.pdf")).Split({vbLf, vbFormFeed}, StringSplitOptions.RemoveEmptyEntries))    ' vw_Personaldaten's "Name, Vorname", comma made "_"; the pages' lines
            Assert.Empty(Meldungen.Texte)
            Assert.Contains("P7", strText)
            Assert.Contains("Muster, Max", strText)
            ' DiffStd, SollStd, IstStd; ÜStandFolgemonat, ÜStdausbezahlt, ÜStdabgef, ÜStdgemacht, ÜStdRest (hours); URest, UVerbraucht, UVormonat (days)
            If bolUhrzeit Then
                Assert.Contains(Zeilen("5:00", "22:30", "27:30"), strText)
                Assert.Contains(Zeilen("4:30 Std.", "0:00 Std.", "ÜStd. Rest :", "7:30 Std.", "2:00 Std.", "10:00 Std.", "34 Tage", "1 Tage", "35 Tage"), strText)
            Else
                Assert.Contains(Zeilen("5", CStr(22.5), CStr(27.5)), strText)
                Assert.Contains(Zeilen(CStr(4.5) & " Std.", "0 Std.", "ÜStd. Rest :", CStr(7.5) & " Std.", "2 Std.", "10 Std.", "34 Tage", "1 Tage", "35 Tage"), strText)
                Assert.Contains(Zeilen("4:30 (Std:Min)"), strText)
            End If
            ' "Details": KW, days in the month, Soll, Ist, Diff, Soll and Ist in April, paid, on call; the on-call shift (no leave)
            Assert.Contains(Zeilen("10", "02.03.2026", "08.03.2026", CStr(22.5), CStr(24.5), "2", "0", "0", "0", "0"), strText)
            Assert.Contains(Zeilen("14", "30.03.2026", "31.03.2026", "0", "3", "3", CStr(7.5), "6", "0", "3"), strText)
            Assert.Contains(Zeilen(New Date(2026, 3, 31, 16, 0, 0).ToString("ddd, dd.MM. '('HH:mm')'"), New Date(2026, 3, 31, 19, 0, 0).ToString("ddd, dd.MM. '('HH:mm')'"),
                                   3.ToString("N2"), "Rufbereitschaft", 1.ToString("N2") & " Tage"), strText)
            Assert.DoesNotContain(New Date(2026, 3, 3).ToString("ddd, dd.MM."), strText)     ' the leave day
            Assert.Contains(Zeilen("Urlaub", 1.ToString("N2"), "ÜStd. abfeiern", 1.ToString("N2")), strText)     ' the absence summary's days
        Next
        Functions.bolUhrzeitformat = False
        Functions.bolLohnBerechnung = False
    End Sub

    ' 142: the telematics detail report has its procedure write the four tables named for report and user, reads them
    ' (the third and fourth with numbered columns) and drops them after printing.
    <Fact>
    Public Sub Telematik_142_liest_die_Tabellen_der_Prozedur()
        Sql("SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] ON; INSERT INTO dbo.[tblFahrzeugeundGeräte] (FuGID, ClientID, [Year], Kennzeichen) VALUES (31, 5, 2026, 'WE-XY 12'); SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] OFF")
        Sql("SET IDENTITY_INSERT dbo.tblTeleEinsatz ON; INSERT INTO dbo.tblTeleEinsatz (TeleEinsatzID, ClientID, FUGID, Von, Bis, Dauer, Distanz, StreetString) VALUES (901, 5, 31, @p0, @p1, 90, 12.5, 'K 101'); SET IDENTITY_INSERT dbo.tblTeleEinsatz OFF",
            New Date(2026, 1, 5, 4, 0, 0), New Date(2026, 1, 5, 5, 30, 0))
        Sql("INSERT INTO dbo.tmptblFlexiFilterIDUser (UserID, FlexiFilterPK, FlexiFilterModulID) VALUES (7, 901, 64)")

        Dim rpt = Bericht(142)
        Dim strPdf = Path.Combine(Ordner, "Tele.pdf")
        rpt.ExportToPdf(strPdf)

        Dim strText = PdfText(strPdf)
        Assert.Contains("Einsatzbericht im Detail", strText)
        Assert.Contains("WE-XY 12", strText)
        Assert.Contains("K 101", strText)
        Assert.Contains(CStr(12.5), strText)
        Using conn = cyneren.base.SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, Functions.strActSQLUser, "", 5, True)
            Assert.Equal("", cyneren.base.SQL.GetSingleStringFromSQL("SELECT name FROM sys.objects WHERE name LIKE 'tmptblTeleReportBy%'", conn))
        End Using

        ' The preview builds the document again (e.g. after a page setup change): the procedure fills the tables anew.
        rpt.CreateDocument()
        rpt.ExportToPdf(Path.Combine(Ordner, "Tele2.pdf"))
        Assert.Contains("K 101", PdfText(Path.Combine(Ordner, "Tele2.pdf")))
    End Sub

End Class
