' Lohnzuschläge (23): the page's choices (SetComboboxen through 003's SetValues, their statements read from its file):
' the kinds of surcharge, the client's special surcharges and how payroll processes a surcharge.
Public Class LohnzuschlaegeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Auswahllisten_der_Lohnzuschlaege()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO tblZuschlagsarten (Zuschlagsart) VALUES (N'Nachtarbeit');
                INSERT INTO [tblLohzuschlägeBesonderheiten] (ClientID, BesonderBeschreibung) VALUES (@C, N'Rufbereitschaft'), (@C + 1, N'fremd');
                INSERT INTO tblLohnVerarbeitungen (VerarbeitBeschreibung) VALUES (N'steuerfrei');", conn, "@C", Mandant)
            Assert.Equal("Nachtarbeit", Ergebnisse(Anweisung("SetValues.vb", "FROM tblZuschlagsarten"), conn)(0).Rows(0)("Zuschlagsart"))
            Dim Besonderheiten = Ergebnisse(Anweisung("SetValues.vb", "FROM tblLohzuschlägeBesonderheiten", Mandant), conn)(0)
            Assert.Equal("Rufbereitschaft", CStr(Besonderheiten.Rows.Cast(Of DataRow).Single()("BesonderBeschreibung")))
            Assert.Equal("steuerfrei", Ergebnisse(Anweisung("SetValues.vb", "FROM tblLohnVerarbeitungen"), conn)(0).Rows(0)("VerarbeitBeschreibung"))
        End Using
    End Sub
End Class
