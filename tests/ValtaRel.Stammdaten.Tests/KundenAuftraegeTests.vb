' Kunden (70), tab Aufträge: the orders of a customer as UC_Auftr_ge lists them (its "Kunden" branch), with the
' status and the status colour (tblFieldValue Auftragsstatus) of each.
Public Class KundenAuftraegeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Auftraege_eines_Kunden_mit_Status_und_Farbe()
        Using conn = Verbinden(Db)
            ' The new Kundennummer from SCOPE_IDENTITY links the order below to this customer.
            Dim Kunde = CLng(Wert("INSERT INTO tblKunden (ClientID, Name) VALUES (@C, N'Muster'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant))
            ' Status 1 of the order matches FieldIdentity 1 in the Auftragsstatus group, which
            ' supplies the status text 'offen' and, as secondFieldValue, the colour.
            Wert("INSERT INTO tblFieldValue ([Group], ClientID, FieldIdentity, FieldValue, secondFieldValue) VALUES (N'Auftragsstatus', @C, 1, N'offen', N'#FFFF0000');
                  INSERT INTO tblAuftragserinnerung (ClientID, [Year], Auftrag, Status, Kundennummer, MerkDatum) VALUES (@C, @J, N'Hecke schneiden', 1, @K, '20260304')",
                 conn, "@C", Mandant, "@J", Jahr, "@K", Kunde)
            ' Left empty, so nothing is appended to the customer filter.
            Dim strAnd As String = ""
            ' The inner join on Kundennummer keeps only this customer's orders, newest MerkDatum
            ' first, at most 100.
            Dim Auftraege = Ergebnisse("SELECT TOP 100 vw_Aufträge_ohne_Prüftermine.MerkDatum, vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag, vw_Aufträge_ohne_Prüftermine.Auftragsart, vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.Farbe, vw_Aufträge_ohne_Prüftermine.ErledigtAm, vw_Aufträge_ohne_Prüftermine.ErstelltName
                            FROM tblKunden INNER JOIN vw_Aufträge_ohne_Prüftermine ON tblKunden.Kundennummer = vw_Aufträge_ohne_Prüftermine.Kundennummer
                            WHERE (((tblKunden.Kundennummer)=@Kundennummer)) " & strAnd & "
                            ORDER BY MerkDatum DESC", conn, "@Kundennummer", Kunde)(0)
            ' The single order's text, status and colour are joined with '|' and checked in one
            ' assertion.
            Assert.Equal("Hecke schneiden|offen|#FFFF0000", Auftraege.Rows(0)("Auftrag") & "|" & Auftraege.Rows(0)("Auftragsstatus") & "|" & Auftraege.Rows(0)("Farbe"))
        End Using
    End Sub
End Class
