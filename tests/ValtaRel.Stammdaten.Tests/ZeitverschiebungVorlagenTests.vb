' The time-shift list pages SubPage_Vorlage_ElementsWithGrid and SubPage_Vorlage_ElementsWithoutHeaderAndFooter through
' their own code, each built from its own XAML: the client's periods of tblArbeitszeitUmstellung listed with their dates
' and shift; a new period typed in and saved without an error, the page back on its list.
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

    <Fact>
    Public Sub Neuer_Zeitraum_gespeichert()
        Using conn = Verbinden(Db)
            Dim Liste = Seite(Of SubPage_Vorlage_ElementsWithGrid)(conn)
            Aufruf(Liste, "btnNew_Click", Nothing, Nothing)
            Eingabe(Liste.UC_Von).SelectedDate = New Date(2027, 3, 28)
            Eingabe(Liste.UC_Bis).SelectedDate = New Date(2027, 10, 31)
            Eingabe(Liste.UC_Verschiebung).Text = "1"
            Aufruf(Liste, "SaveData")
            Assert.Equal(0, Liste.MATC.SelectedIndex)

            Dim Maske = Seite(Of SubPage_Vorlage_ElementsWithoutHeaderAndFooter)(conn)
            Aufruf(Maske, "btnNew_Click", Nothing, Nothing)
            Eingabe(Maske.UC_Von).SelectedDate = New Date(2027, 3, 28)
            Eingabe(Maske.UC_Bis).SelectedDate = New Date(2027, 10, 31)
            Eingabe(Maske.UC_Verschiebung).Text = "1"
            Aufruf(Maske, "SaveData")
            Assert.Equal(0, Maske.MATC.SelectedIndex)
            Assert.Empty(Meldungen)
        End Using
    End Sub
End Class
