' Rahmenarbeitszeiten (130): a frame time booked through the grid's own booking (DoBuchung, RAZ_Buchung) is written for
' the person and day and deleted again with the Delete key; a day of a closed payroll month is refused.
Public Class RahmenarbeitszeitenTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Rahmenarbeitszeit_buchen_und_loeschen()
        Dim uc = Db.Oeffnen(130)
        PlanenDaten.Markieren(uc, "123", #3/3/2026#)
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 1L})
        Dim strSQL = "SELECT COUNT(*) FROM tblRahmenzeitTypPersNr WHERE PersNr = @p0 AND Datum = @p1"
        Using c = Db.Verbindung()
            Assert.Equal(1, PlanenDaten.Wert(c, strSQL, "123", #3/3/2026#))
            Assert.StartsWith(" Tag        |", PlanenDaten.Zelle(uc, "123", #3/3/2026#))

            PlanenDaten.Ausloesen(uc, "DeleteBuchung", Nothing)
            Assert.Equal(0, PlanenDaten.Wert(c, strSQL, "123", #3/3/2026#))
            Assert.Equal("", PlanenDaten.Zelle(uc, "123", #3/3/2026#))
        End Using

        uc.DGMain.GetSelectedCells.Clear()
        PlanenDaten.Markieren(uc, "123", #1/13/2026#)
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 1L})
        Assert.Equal("   X      |0|-99", PlanenDaten.Zelle(uc, "123", #1/13/2026#))
        Assert.Equal("Der Lohn für 01.2026 ist bereits abgerechnet.", uc.SP_Errors.Children.Cast(Of UC_ElementAssigned).Single().UC_SubTitle)
    End Sub
End Class
