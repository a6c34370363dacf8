' Urlaub und Überstunden (197): a correction saved through its page (SubPage_UrlaubÜberstunden) goes into
' tblÜberstundenVorjahr, and the page's month statement (GetSaldoMonatsstandAsync, read from its file) shows it as
' January's carry-over, the entitlement and a leave day the planner booked.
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
        Dim dt As New DataTable
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_PP_Buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "123", PlanenDaten.Mandant, 2, "mmuster", #2/3/2026#)
            Using cmd As New SqlClient.SqlCommand(s.Substring(i + 1, s.IndexOf(""""c, i + 1) - i - 1), c)
                cmd.Parameters.AddWithValue("@ClientID", PlanenDaten.Mandant)
                cmd.Parameters.AddWithValue("@Year", PlanenDaten.Jahr)
                cmd.Parameters.AddWithValue("@PersID", PlanenDaten.Wert(c, "SELECT PersID FROM [tbl Personaldaten] WHERE [Pers Nr] = @p0", "123"))
                dt.Load(cmd.ExecuteReader())
            End Using
        End Using
        Assert.Equal(12, dt.Rows.Count)
        Assert.Equal({3.0, 30.0, 0.0, 33.0, 6.0}, {"UrlaubVormonat", "UrlaubAnspruch", "UrlaubGenommen", "UrlaubRest", "ÜStdVormonat"}.Select(Function(n) CDbl(dt.Rows(0)(n))))
        Assert.Equal({33.0, 1.0, 32.0}, {"UrlaubVormonat", "UrlaubGenommen", "UrlaubRest"}.Select(Function(n) CDbl(dt.Rows(1)(n))))
    End Sub
End Class
