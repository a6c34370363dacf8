' Antragsplanung (122): a request booked through the request planner (001, Planer_Antrag_buchen) shows in its person's
' day; with a working-time model hidden the reloaded grid is read-only with the code's reason.
Public Class AntragsplanungTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Antrag_anzeigen()
        Using c = Db.Verbindung()
            PlanenDaten.Sql(c, "EXEC dbo.Planer_Antrag_buchen @PARstrPersNr = @p0, @PARlngClientID = @p1, @PARlngFehlzeitID = @p2, @PARstrUsername = @p3,
                @PARdateVon = @p4, @PARdateBis = @p4", "124", PlanenDaten.Mandant, 2, "ebeispiel", PlanenDaten.Tag(3, 3))
        End Using
        Dim uc = Db.Oeffnen(122)
        Assert.StartsWith("   U        |", PlanenDaten.Zelle(uc, "124", PlanenDaten.Tag(3, 3)))

        uc.lstInvisibleTypIDs.Add(1)
        uc.RefreshGrid()
        Assert.StartsWith("   U        |", PlanenDaten.Zelle(uc, "124", PlanenDaten.Tag(3, 3)))
        Assert.Equal("Buchungen sind nicht möglich, da nicht alle Arbeitszeitmodelle eingeblendet sind!", uc.TeBloReadOnly.Text)
    End Sub
End Class
