' Schichtplanung (120): a shift the planner (001) books shows in its person's day; a year before the first one is refused.
Public Class SchichtplanungTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Schicht_anzeigen()
        Dim uc = Db.Oeffnen(120)
        Assert.StartsWith("   F        |", PlanenDaten.Zelle(uc, "123", PlanenDaten.Tag(3, 1)))
        Assert.Equal("Frühschicht", uc.GetDicBuchungen().Values.Single()(4))

        Eingaben.Enqueue(New List(Of String) From {"3", "2020"})
        PlanenDaten.Ausloesen(uc, "btnCalendar_Click", Nothing)
        Assert.Equal({"Plausibilitätsproblem: Bitte wählen Sie ein Jahr > 2020."}, Meldungen)
    End Sub
End Class
