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

    ''' <summary>The month of the tab Termine counts its entries, not its date headings: three due on one day.</summary>
    <Fact>
    Public Sub Termine_eines_Tages_im_Monat_gezaehlt()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO tblErsatzteilGruppe (ClientID, Ressource, Ersatzteilgruppe) VALUES (@C, N'Personal', N'Untersuchung')", conn, "@C", Mandant)
            Dim D As Long = Wert("INSERT INTO tblErsatzteilDetails (ErsatzGrID, Langtext, Intervall) SELECT MAX(ErsatzGrID), N'Sehtest', N'1' FROM tblErsatzteilGruppe; SELECT SCOPE_IDENTITY()", conn)
            Wert("INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail, Datum) VALUES (@C, N'T1', @D, '20250512'), (@C, N'T2', @D, '20250512'), (@C, N'T3', @D, '20250512')", conn, "@C", Mandant, "@D", D)
            ' the month groups' style, from the program's resources
            Application.Current.Resources("StatusGroupExpander") = New Style
            Dim Maske = Seite(Of MainPage_Spezialitäten)(conn)
            Dim Mai = Maske.SP_Termine.Children.OfType(Of Expander)().Single(Function(x) CStr(x.Header).StartsWith(MonthName(5)))
            Assert.Equal(MonthName(5) & " (3)", CStr(Mai.Header))
        End Using
    End Sub
End Class
