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
        Dim Dienstag = PlanenDaten.Tag(3, 1, 1)
        Dim uc = Db.Oeffnen(130)
        PlanenDaten.Markieren(uc, "123", Dienstag)
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 1L})
        Dim strSQL = "SELECT COUNT(*) FROM tblRahmenzeitTypPersNr WHERE PersNr = @p0 AND Datum = @p1"
        Using c = Db.Verbindung()
            Assert.Equal(1, PlanenDaten.Wert(c, strSQL, "123", Dienstag))
            Assert.StartsWith(" Tag        |", PlanenDaten.Zelle(uc, "123", Dienstag))

            PlanenDaten.Ausloesen(uc, "DeleteBuchung", Nothing)
            Assert.Equal(0, PlanenDaten.Wert(c, strSQL, "123", Dienstag))
            Assert.Equal("", PlanenDaten.Zelle(uc, "123", Dienstag))
        End Using

        uc.DGMain.GetSelectedCells.Clear()
        PlanenDaten.Markieren(uc, "123", PlanenDaten.Tag(1, 2, 1))
        PlanenDaten.Ausloesen(uc, "DoBuchung", New MenuItem With {.Tag = 1L})
        Assert.Equal("   X      |0|-99", PlanenDaten.Zelle(uc, "123", PlanenDaten.Tag(1, 2, 1)))
        Assert.Equal("Der Lohn für 01." & PlanenDaten.Jahr & " ist bereits abgerechnet.", uc.SP_Errors.Children.Cast(Of UC_ElementAssigned).Single().UC_SubTitle)
    End Sub
End Class
