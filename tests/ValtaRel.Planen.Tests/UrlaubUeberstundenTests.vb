' Urlaub und Überstunden (197): a correction saved through its page (SubPage_UrlaubÜberstunden) goes into
' tblÜberstundenVorjahr, and the page's month statement (GetSaldoMonatsstandAsync, read from its file) shows it as
' January's carry-over, the entitlement, a leave day the planner booked and a leave request (Planer_Antrag_buchen).
' The statement's December rests, the planner's columns (Planer_updateTblOptionals, 011's UTage_Max) and
' vw_TagesSalden's running balances count the carry-over and the leave and overtime-off requests alike (123's unused
' Resturlaub/ÜStdVortrag 2/16 stay out).
Imports System.IO

Public Class UrlaubUeberstundenTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Korrektur_in_den_Monatssalden()
        Db.Anmelden(197)
        DicMainPages(197) = New UrlaubPage With {.PersNr = "123"}
        Dim Seite As New SubPage_UrlaubÜberstunden
        Seite.UC_Urlaub.Content.Children(0).Text = "3"
        Seite.UC_Überstunden.Content.Children(0).Text = "6"
        PlanenDaten.Ausloesen(Seite, "BtnSave_Click", Nothing)

        Dim s = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MainPage_Urlaub_berstunden.xaml.vb"))
        Dim i = s.IndexOf("""SELECT" & vbLf & "    [Month]")
        Dim dt As New DataTable, o As New DataTable
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_PP_Buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "123", PlanenDaten.Mandant, 2, "mmuster", PlanenDaten.Tag(2, 1, 1))
            For Each intFehlID In {2, 3} ' a leave request on the next day, an overtime-off request on the day after, then the planner's columns
                PlanenDaten.Sql(c, "EXEC dbo.Planer_Antrag_buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                    @PARdateVon = @p4, @PARdateBis = @p4, @PARintFlagKrankheit = 0, @PARstrStellvertreter = @p5", "123", PlanenDaten.Mandant, intFehlID, "mmuster", PlanenDaten.Tag(2, 1, intFehlID), "Stellvertreter: ")
                PlanenDaten.Sql(c, "EXEC Planer_updateTblOptionals @p0, @p1, @p2, @p3", intFehlID, "123", PlanenDaten.Mandant, PlanenDaten.Jahr)
            Next
            Using cmd As New SqlClient.SqlCommand(s.Substring(i + 1, s.IndexOf(""""c, i + 1) - i - 1), c)
                cmd.Parameters.AddWithValue("@ClientID", PlanenDaten.Mandant)
                cmd.Parameters.AddWithValue("@Year", PlanenDaten.Jahr)
                cmd.Parameters.AddWithValue("@PersID", PlanenDaten.Wert(c, "SELECT PersID FROM [tbl Personaldaten] WHERE [Pers Nr] = @p0", "123"))
                dt.Load(cmd.ExecuteReader())
            End Using
            Using cmd As New SqlClient.SqlCommand("SELECT o.UTage_Max, o.UTageRest_Jahr, s.lfdUrlaubSumme, o.ÜStd_Vortrag, o.ÜStdRest_Jahr, s.lfdÜStdSumme
                FROM tblOptionals_1001001 o INNER JOIN vw_TagesSalden s ON s.PersNr = o.[Pers Nr] AND s.[Date] = '" & PlanenDaten.Jahr & "1231' WHERE o.[Pers Nr] = '123'", c)
                o.Load(cmd.ExecuteReader())
            End Using
        End Using
        Assert.Equal(12, dt.Rows.Count)
        Assert.Equal({3.0, 30.0, 0.0, 33.0, 6.0}, {"UrlaubVormonat", "UrlaubAnspruch", "UrlaubGenommen", "UrlaubRest", "ÜStdVormonat"}.Select(Function(n) CDbl(dt.Rows(0)(n))))
        Assert.Equal({33.0, 2.0, 31.0}, {"UrlaubVormonat", "UrlaubGenommen", "UrlaubRest"}.Select(Function(n) CDbl(dt.Rows(1)(n))))
        Assert.Equal({31.0, -2.0}, {"UrlaubRest", "ÜStdRest"}.Select(Function(n) CDbl(dt.Rows(11)(n))))
        Assert.Equal({33.0, 31.0, 31.0, 6.0, -2.0, -2.0}, o.Rows(0).ItemArray.Select(Function(v) CDbl(v)))
        Assert.Equal(33.0, CDbl(Db.Oeffnen(77).GetPlanerDT().Rows.Cast(Of DataRow).First(Function(z) CStr(z(0)) = "123")("UTage_Max")))
    End Sub
End Class
