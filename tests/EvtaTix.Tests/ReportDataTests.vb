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
    ' when its data is asked for; "Einzel-PDFs exportieren" then writes one PDF per person of that table.
    <Fact>
    Public Sub Lohndaten_143_und_Einzel_PDFs_je_Person()
        Sql("SET IDENTITY_INSERT dbo.tblUser ON; INSERT INTO dbo.tblUser (UserID, NTUser) VALUES (7, 'mmuster'); SET IDENTITY_INSERT dbo.tblUser OFF")
        Sql("INSERT INTO dbo.[tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES ('P1', 5, 2026, 'Muster', 'Max')")
        Sql("INSERT INTO dbo.tblPersonaldetails ([Pers Nr], ClientID, [Year], NTUser) VALUES ('P1', 5, 2026, 'mmuster')")
        For Each tag In {2, 3}
            Sql("INSERT INTO dbo.tblKalenderdetails ([Date], DayName) VALUES (@p0, @p1)", New Date(2026, 3, tag), If(tag = 2, "Mo", "Di"))
        Next
        Sql("INSERT INTO dbo.tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, NettoStd) VALUES ('P1', 5, @p0, 7.5)", New Date(2026, 3, 2))
        Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, 11, @p0)", New Date(2026, 3, 2))
        Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P1', 8.25)")

        Dim rpt = Bericht(143, "0;3;2026")
        rpt.CreateDocument(True)

        ReportHelpers.ExportiereEinzelPdfsProPersId(7, cyneren.base.SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, Functions.strActSQLUser, "", 5, False), Ordner)

        Dim strText = PdfText(Path.Combine(Ordner, "Muster_ Max_P1.pdf"))     ' vw_Personaldaten's "Name, Vorname", comma made "_"
        Assert.Empty(Meldungen.Texte)
        Assert.Contains("P1", strText)
        Assert.Contains("Muster, Max", strText)
        Assert.Contains(CStr(8.25), strText)     ' IstStd of the month
        Assert.Contains(CStr(7.5), strText)      ' SollStd
        Assert.Contains("0:00 (Std:Min)", strText)     ' no overtime carried into the next month, as ConvertHoursToHHMM shows it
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
    End Sub

End Class
