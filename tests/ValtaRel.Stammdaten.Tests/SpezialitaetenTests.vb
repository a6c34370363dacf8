' Spezialitäten (102), tab Termine (LoadTermine, its statement read from the page's file): a person's speciality given
' on a date falls due again after its interval in years.
Public Class SpezialitaetenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Termine_der_Spezialitaeten()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES (N'S7', @C, 2026, N'Muster', N'Max')", conn, "@C", Mandant)
            Wert("INSERT INTO tblErsatzteilGruppe (ClientID, Ressource, Ersatzteilgruppe) VALUES (@C, N'Personal', N'Ersthelfer')", conn, "@C", Mandant)
            ' the interval as the subpage saves a new one: text with a decimal comma
            Wert("INSERT INTO tblErsatzteilDetails (ErsatzGrID, Langtext, Intervall) SELECT MAX(ErsatzGrID), N'Auffrischung', N'1,5' FROM tblErsatzteilGruppe", conn)
            Wert("INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail, Datum) SELECT @C, N'S7', MAX(ErsatzDetID), '20250301' FROM tblErsatzteilDetails", conn, "@C", Mandant)
            Dim r = Ergebnisse(Anweisung("MainPage_Spezialit_ten.xaml.vb", "SELECT * FROM vw_Personal_Spezialitäten"), conn, "@ClientID", Mandant, "@Year", Jahr)(0).Rows(0)
            Assert.Equal(New Date(2026, 9, 1), CDate(r("NächstTermin")))
            Assert.Equal({"Ersthelfer", "Auffrischung", "Muster, Max"}, {"Themenart", "Thema", "Name"}.Select(Function(n) CStr(r(n))))
        End Using
    End Sub
End Class
