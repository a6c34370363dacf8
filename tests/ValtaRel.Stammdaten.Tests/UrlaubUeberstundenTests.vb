' The leave and overtime cards (UC_UrlaubUeberstunden, the start page's widget): for a person with a carry-over, an
' entitlement, a leave day, overtime added (the overtime surcharge) and taken off, the card shows each value and both
' rests, read through the control's own statement from vw_TagesSalden.
Public Class UrlaubUeberstundenTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The database of the fixture that xUnit shares among this class's tests.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Karte_zeigt_Urlaub_und_Ueberstunden()
        Using conn = Verbinden(Db)
            ' The expected card values follow from these rows. Leave rest: 2 carried over + 30
            ' entitlement − 1 day on area 902 (Besonderheiten 2, the Fehlzeit Urlaub) = 31.
            ' Overtime rest: 5.5 carried over + 2.5 surcharge hours on the 10.5-hour day − 4 hours
            ' on area 903 (Besonderheiten 3) = 4. The 10.5 hours on area 901 (Besonderheiten 0)
            ' count toward neither account.
            Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES (N'U2', @C, @J, N'Muster', N'Max');
                INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], Urlaubsanspruch) VALUES (N'U2', @C, @J, 30);
                INSERT INTO [tblÜberstundenVorjahr] (Name, ClientID, [Year], UTage, ÜStd) VALUES (N'U2', @C, @J, 2, 5.5);
                INSERT INTO tblKalenderdetails ([Date]) VALUES ('20260105'), ('20260210'), ('20260302');
                INSERT INTO tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten) VALUES (2, @C, N'Urlaub');
                INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, Besonderheiten) VALUES
                    (901, @C, @J, N'Pflege', 0), (902, @C, @J, N'Urlaub', 2), (903, @C, @J, N'Überstunden', 3);
                INSERT INTO [tblLohnzuschläge] (ClientID, [Year], Lohnzuschlag, ÜStdAbfeiern) VALUES (@C, @J, N'Überstunden', N'Überstunden abfeiern');
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 901, '20260105');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'U2', 10.5 FROM [tbl Nachkalkulation];
                INSERT INTO [tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge) SELECT MAX(np.ID), MAX(l.LohnzuschlagID), 2.5 FROM [tbl Nachk Personal] np, [tblLohnzuschläge] l;
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 902, '20260210');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'U2', 8 FROM [tbl Nachkalkulation];
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 903, '20260302');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'U2', 4 FROM [tbl Nachkalkulation];", conn, "@C", Mandant, "@J", Jahr)
        End Using
        ' Set before the control is built and loaded. The connection above is already closed,
        ' because the card reads its data through its own statement.
        strActModul = "Startmenu"
        Dim Karten As New UC_UrlaubUeberstunden
        Aufruf(Karten, "Load_UrlaubsUeberstundenDetails")

        ' Single() requires exactly one card, for the one person seeded.
        Dim Karte As Panel = CType(Karten.SP_Main_Urlaub.Children.Single(), Border).Child
        Dim Konten As Panel = CType(Karte.Children(0), Expander).Content
        Assert.Equal("Muster, Max", CType(Karte.Children(0), Expander).Header)
        ' Decimals appear with a decimal comma. The order checked is the order of the text blocks
        ' across the two account panels, leave first.
        Assert.Equal({"Urlaubskonto", "Vorjahr: 2 Tage", "Anspruch: 30 Tage", "Genommen: 1 Tage", "Rest: 31 Tage",
                      "Überstundenkonto", "Vorjahr: 5,5 Stunden", "Gemacht: 2,5 Stunden", "Abgefeiert/Bezahlt: 4/0 Stunden", "Rest: 4 Stunden"},
                     Konten.Children.Cast(Of Panel).SelectMany(Function(p) p.Children.OfType(Of TextBlock)).Select(Function(t) t.Text))
    End Sub
End Class
