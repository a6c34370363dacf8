Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' 005 on the SQL Server stand-in as its window sets it up (server, client 5, year 2026, user 7), each test on a new
''' database of its own, with a folder that stands for the Desktop (XDG_DESKTOP_DIR) and what the program showed, ended
''' or opened cleared.
''' </summary>
Public MustInherit Class Berichtstest
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Protected ReadOnly Db As SqlServerFixture
    Protected ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "EvtaTixJobs_" & Guid.NewGuid.ToString("N"))

    Protected Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        Functions.strActServer = Db.Server
        Functions.strActDatabase = SqlServerFixture.Database
        Dim strDb = "T" & Guid.NewGuid.ToString("N")
        Sql("CREATE DATABASE " & strDb)
        Functions.strActDatabase = strDb
        Functions.strActSQLPassword = ""
        Functions.ReportconnectionParameters = New DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters(
            "XpoProvider=MSSqlServer;" & Verbindung().ConnectionString)
        Functions.intPARClientID = 5
        Functions.intPARYear = 2026
        Functions.lngActUserID = 7
        Functions.strPARUser = "7"
        Functions.strPARReport = "Bericht"
        Functions.strOpenArgs = ""
        Functions.bolDuplexdruck = False
        Functions.bolShowPictures = False
        Meldungen.Texte.Clear()
        Environment.Beendet = Nothing
        Process.Geoeffnet.Clear()
        Directory.CreateDirectory(Ordner)
        System.Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Ordner)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Ordner, True)
    End Sub

    Protected Function Verbindung() As SqlConnection
        Return cyneren.base.SQL.MakeNewSQLConnection(Db.Server, Functions.strActDatabase, Functions.strActSQLUser, "", 5, False)
    End Function

    ''' <summary>Runs one statement with the values as parameters @p0, @p1 …; gives the first column of its first row.</summary>
    Protected Function Sql(text As String, ParamArray werte As Object()) As Object
        Using conn = Verbindung()
            conn.Open()
            Using cmd As New SqlCommand(text, conn)
                For i = 0 To werte.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, werte(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The report FillDicReport makes for the ObjectID, as LoadReport asks for it.</summary>
    Protected Shared Function Bericht(lngID As Long, Optional strOpenArgs As String = "") As DevExpress.XtraReports.UI.XtraReport
        Functions.lngDBObjectID = lngID
        Functions.strOpenArgs = strOpenArgs
        Functions.FillDicReport()
        Return Functions.DicMainReportsID(lngID)
    End Function

    ''' <summary>Exports the report as PDF and gives the PDF's text.</summary>
    Protected Function Drucke(rpt As DevExpress.XtraReports.UI.XtraReport) As String
        Dim strPdf = Path.Combine(Ordner, Guid.NewGuid.ToString("N") & ".pdf")
        rpt.CreateDocument()
        rpt.ExportToPdf(strPdf)
        Return PdfText(strPdf)
    End Function

    Protected Shared Function PdfText(datei As String) As String
        Dim psi As New ProcessStartInfo("pdftotext", """" & datei & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return text
        End Using
    End Function

    ''' <summary>An order (InterneAuftrArt 0) or accident (1) with a day report of 4 staff hours at 100 net.</summary>
    Protected Sub Auftrag(lngID As Integer, intArt As Integer, strText As String, strNr As String)
        Sql("SET IDENTITY_INSERT dbo.tblAuftragserinnerung ON; INSERT INTO dbo.tblAuftragserinnerung (AuftragsErinnID, ClientID, [Year], Auftrag, FreiAuftNr, InterneAuftrArt, MWSt) VALUES (@p0, 5, 2026, @p1, @p2, @p3, 19); SET IDENTITY_INSERT dbo.tblAuftragserinnerung OFF",
            lngID, strText, strNr, intArt)
        Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, AuftrErinnID) VALUES (5, 2026, 11, @p0, @p1)", New Date(2026, 3, 2), lngID)
        Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, Euro) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P1', 4, 100)")
    End Sub

End Class
