' Arbeitszeiten (121): the page's grid loads the working-time models from its source view, and a model booked through
' the grid's own booking (DoBuchung, AZ_Buchung) is written for the person and day; a day of a closed payroll month
' is refused with the procedure's reason.
Public Class ArbeitszeitenTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Arbeitszeitmodell_buchen()
        Dim Samstag = PlanenDaten.Tag(3, 1, 5)
        Dim uc = Db.Oeffnen(121)
        Assert.Same(uc.GetPlanerDT(), uc.DGMain.ItemsSource)
        Assert.Equal({"124", "123", "125"}, uc.GetPlanerDT().Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PersNr"))))
        Assert.StartsWith("   8 ", PlanenDaten.Zelle(uc, "123", PlanenDaten.Tag(3, 1)))

        PlanenDaten.Markieren(uc, "124", Samstag)
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 2L})
        Using c = Db.Verbindung()
            Assert.Equal(2, PlanenDaten.Wert(c, "SELECT TypID FROM tblArbeitszeitTypPersNr WHERE PersNr = @p0 AND Datum = @p1", "124", Samstag))
        End Using
        Assert.StartsWith("   6        |", PlanenDaten.Zelle(uc, "124", Samstag))
        Assert.Contains("Hinweis: Es wurde noch keine Rahmenarbeitszeit angelegt.", Meldungen)

        uc.DGMain.GetSelectedCells.Clear()
        PlanenDaten.Markieren(uc, "124", PlanenDaten.Tag(1, 1, 5))
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 2L})
        Assert.EndsWith("|-99", PlanenDaten.Zelle(uc, "124", PlanenDaten.Tag(1, 1, 5)))
        Assert.Equal("Der Lohn für 01." & PlanenDaten.Jahr & " ist bereits abgerechnet.", uc.SP_Errors.Children.Cast(Of UC_ElementAssigned).Single().UC_SubTitle)
    End Sub
End Class
