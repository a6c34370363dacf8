' Personalplanung (77): an absence the planner (001) booked through Planer_PP_Buchen shows in its person's day, and the
' grid's own continuation (Fortschreiben, Planer_PP_Buchen over the marked days) books it on the next day; a date that
' is no number gets the code's format message.
Imports MahApps.Metro.Controls.Dialogs

Public Class PersonalplanungTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Fehlzeit_fortschreiben()
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_PP_Buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "125", PlanenDaten.Mandant, 2, "mmuster", #3/9/2026#)
        End Using
        Dim uc = Db.Oeffnen(77)
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "125", #3/9/2026#))

        PlanenDaten.Markieren(uc, "125", #3/9/2026#)
        PlanenDaten.Markieren(uc, "125", #3/10/2026#)
        DialogManager.Antworten.Enqueue("bis Freitag")
        DialogManager.Antworten.Enqueue("10.03.2026")
        PlanenDaten.Ausloesen(uc, "BuchungFortschreiben", Nothing)
        Assert.Equal({"Formatfehler: Falsches Zahlenformat"}, Meldungen)
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "125", #3/10/2026#))
        Using c = Db.Verbindung()
            Assert.Equal(2, PlanenDaten.Wert(c, "SELECT COUNT(*) FROM vw_Planer_Buchungen WHERE strPK = @p0 AND PlanerArt = @p1 AND TypID = @p2", "125", "Personalplaner", 2))
        End Using
    End Sub
End Class
