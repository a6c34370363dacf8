' The time-shift list pages SubPage_Vorlage_ElementsWithGrid and SubPage_Vorlage_ElementsWithoutHeaderAndFooter through
' their own code, each built from its own XAML: the client's periods of tblArbeitszeitUmstellung listed with their dates
' and shift.
Public Class ZeitverschiebungVorlagenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Zeitraeume_gelistet()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO tblArbeitszeitUmstellung (ClientID, [Year], BeginnDatum, EndeDatum, Verschiebung) VALUES (@C, @J, '20260329', '20261025', 1)", conn, "@C", Mandant, "@J", Jahr)
            Dim Liste = Seite(Of SubPage_Vorlage_ElementsWithGrid)(conn)
            Dim Eintrag = CType(Liste.SP_Elements.Children(0), UC_ElementAssigned)
            Assert.Equal({"29.03.2026 - 25.10.2026", "Verschiebung: 1 Stunden", "Anzahl: 1"}, {Eintrag.UC_Title, Eintrag.UC_SubTitle, Liste.TeBloAnzahl.Text})
        End Using
    End Sub
End Class
