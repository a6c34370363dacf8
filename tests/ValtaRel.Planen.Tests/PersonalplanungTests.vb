' Personalplanung (77): an absence the planner (001) booked through Planer_PP_Buchen shows in its person's day, and the
' grid's own continuation (Fortschreiben, Planer_PP_Buchen over the marked days) books it on the next day; a date that
' is no number gets the code's format message; Fortschreiben goes on up to the entered date. An absence picked in the
' context menu (DoBuchung, its ID in Tag) is booked as absence, leaving the day's working-time model as it was.
Imports MahApps.Metro.Controls.Dialogs

Public Class PersonalplanungTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Fehlzeit_fortschreiben()
        Dim Montag = PlanenDaten.Tag(3, 2), Dienstag = Montag.AddDays(1)
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_PP_Buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "125", PlanenDaten.Mandant, 2, "mmuster", Montag)
        End Using
        Dim uc = Db.Oeffnen(77)
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "125", Montag))

        PlanenDaten.Markieren(uc, "125", Montag)
        PlanenDaten.Markieren(uc, "125", Dienstag)
        DialogManager.Antworten.Enqueue("bis Freitag")
        DialogManager.Antworten.Enqueue(Dienstag.ToString("dd.MM.yyyy"))
        PlanenDaten.Ausloesen(uc, "BuchungFortschreiben", Nothing)
        Assert.Equal({"Formatfehler: Falsches Zahlenformat"}, Meldungen)
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "125", Dienstag))
        Using c = Db.Verbindung()
            Assert.Equal(2, PlanenDaten.Wert(c, "SELECT COUNT(*) FROM vw_Planer_Buchungen WHERE strPK = @p0 AND PlanerArt = @p1 AND TypID = @p2", "125", "Personalplaner", 2))
        End Using
    End Sub

    <Fact>
    Public Sub Fehlzeit_bis_Datum_fortschreiben()
        Dim Montag = PlanenDaten.Tag(7, 2), Donnerstag = Montag.AddDays(3)
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_PP_Buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "124", PlanenDaten.Mandant, 2, "mmuster", Montag)
        End Using
        Dim uc = Db.Oeffnen(77)

        PlanenDaten.Markieren(uc, "124", Montag)
        DialogManager.Antworten.Enqueue(Donnerstag.ToString("dd.MM.yyyy"))
        PlanenDaten.Ausloesen(uc, "BuchungFortschreiben", Nothing)
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "124", Donnerstag))
        Using c = Db.Verbindung()
            Assert.Equal(4, PlanenDaten.Wert(c, "SELECT COUNT(*) FROM vw_Planer_Buchungen WHERE strPK = @p0 AND PlanerArt = @p1 AND TypID = @p2 AND Datum BETWEEN @p3 AND @p4",
                "124", "Personalplaner", 2, Montag, Donnerstag.AddDays(1)))
        End Using
    End Sub

    <Fact>
    Public Sub Fehlzeit_im_Menue_buchen()
        Dim Freitag = PlanenDaten.Tag(7, 3, 4)
        Dim uc = Db.Oeffnen(77)
        PlanenDaten.Markieren(uc, "124", Freitag)
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 2L})
        Assert.StartsWith("   U ", PlanenDaten.Zelle(uc, "124", Freitag))
        Using c = Db.Verbindung()
            Assert.Equal(1, PlanenDaten.Wert(c, "SELECT TypID FROM tblArbeitszeitTypPersNr WHERE PersNr = @p0 AND Datum = @p1", "124", Freitag))
        End Using
    End Sub
End Class
