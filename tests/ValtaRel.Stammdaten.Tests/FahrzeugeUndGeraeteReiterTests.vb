' Fahrzeuge und Geräte (18): the tabs beside the page's fields, with the statements MainPage_FahrzeugeUndGeraete
' builds: the JAP choices, the vehicle's spare parts (vw_Fahrzeuge_Spezialitäten), its refuellings with their store
' (tblTanken, tblTanklagerOrt) and its repairs by the own workshop and by suppliers (vw_FahrzeugreparaturenDetail,
' which 005's vehicle sheet sums by Art).
Public Class FahrzeugeUndGeraeteReiterTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Set by the constructor and read by every Verbinden call in this class, so the test runs
    ''' against the database that xUnit's class fixture holds.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Ersatzteile_Tankungen_und_Reparaturen_eines_Fahrzeugs()
        Using conn = Verbinden(Db)
            ' The same Kennzeichen goes into the vehicle, its spare-part link, the refuelling, the
            ' workshop row and the invoice, and each query filters by it.
            Const K As String = "M-R 1"
            Wert("INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen) VALUES (@C, @J, @K);
                  INSERT INTO tblJAP (ClientID, JAP, JAPBeschreibung) VALUES (@C, N'Std', N'Stunden')", conn, "@C", Mandant, "@J", Jahr, "@K", K)
            ' The JAP label is the code followed by its description in parentheses, so 'Std' and
            ' 'Stunden' give "Std (Stunden)".
            Assert.Equal("Std (Stunden)", Ergebnisse("SELECT JAP, JAP + ' (' + JAPBeschreibung + ')' AS Beschr FROM tblJAP WHERE ClientID=" & lngActClientID & "", conn)(0).Rows(0)("Beschr"))

            ' SetErsatzteile: a part of a vehicle group given to the Kennzeichen
            Wert("INSERT INTO tblErsatzteilGruppe (ClientID, Ressource, Ersatzteilgruppe) VALUES (@C, N'Fahrzeuge', N'Bremsen');
                  INSERT INTO tblErsatzteilDetails (ErsatzGrID, Langtext, ArtNr) VALUES (SCOPE_IDENTITY(), N'Bremsscheibe', N'BS-1');
                  INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail) VALUES (@C, @K, SCOPE_IDENTITY())", conn, "@C", Mandant, "@K", K)
            ' SCOPE_IDENTITY chains the inserts above: the group's ID goes into the part detail,
            ' and the detail's ID into the vehicle's link, which is how this view finds the part
            ' for the Kennzeichen.
            Dim Teil = Ergebnisse("SELECT Ersatzeilart,ArtikelNr,Sonstiges,Ersatzteil,FzErsatzDetID " &
            " FROM vw_Fahrzeuge_Spezialitäten" & vbCrLf &
            "            WHERE Year=@Year AND ClientID=@ClientID AND Kennzeichen=@Kennzeichen order by Ersatzeilart, Ersatzteil", conn, "@ClientID", Mandant, "@Year", Jahr, "@Kennzeichen", K)(0).Rows(0)
            ' Joining the columns with '|' lets one assertion check three of them.
            Assert.Equal("Bremsen|Bremsscheibe|BS-1", Teil("Ersatzeilart") & "|" & Teil("Ersatzteil") & "|" & Teil("ArtikelNr"))

            ' SetTankungen: the refuellings of the year with their store and fuel
            Wert("INSERT INTO tblTanklagerOrt (ClientID, Tanklager) VALUES (@C, N'Bauhof');
                  INSERT INTO tblKraftstoffe (ClientID, [Year], Kraftstoff, MatVerbindID) VALUES (@C, @J, N'Diesel', 3);
                  INSERT INTO tblKalenderdetails ([Date], MonthName) VALUES ('20260302', N'März');
                  INSERT INTO tblTanken (ClientID, [Year], Kennzeichen, Datum, KraftstoffID, TankLagerID, Liter, Kosten)
                  SELECT @C, @J, @K, '20260302', 3, MAX(TankLagerID), 50, 80.5 FROM tblTanklagerOrt", conn, "@C", Mandant, "@J", Jahr, "@K", K)
            ' The calendar and store joins are inner joins, so the refuelling shows only because
            ' its date 2026-03-02 exists in tblKalenderdetails and MAX(TankLagerID) picked the
            ' store inserted just before; KraftstoffID 3 meets MatVerbindID 3 to give Diesel, and
            ' with no Name the staff join stays null, which the PersNr IS NULL branch keeps.
            Dim Tankung = Ergebnisse("SELECT tblTanken.Datum, tblKalenderdetails.MonthName, tblKraftstoffe.KraftstoffID, tblKraftstoffe.Kraftstoff, tblTanken.Liter, tblTanken.Kosten, tblTanken.BetrStd, tblTanken.km, tblTanklagerOrt.Tanklager, vw_Personaldaten.NameVorname
        FROM tblKalenderdetails INNER JOIN tblTanken ON tblKalenderdetails.Date = tblTanken.Datum INNER JOIN tblTanklagerOrt ON tblTanken.TankLagerID = tblTanklagerOrt.TankLagerID LEFT OUTER JOIN tblKraftstoffe ON tblTanken.ClientID = tblKraftstoffe.ClientID AND tblTanken.Year = tblKraftstoffe.Year AND tblTanken.KraftstoffID = tblKraftstoffe.MatVerbindID LEFT OUTER JOIN vw_Personaldaten ON tblTanken.Name = vw_Personaldaten.PersNr AND tblTanken.Year = vw_Personaldaten.Year AND tblTanken.ClientID = vw_Personaldaten.ClientID
        WHERE tblTanken.Kennzeichen = @Kennzeichen AND tblTanken.ClientID = @ClientID AND tblTanken.Year = @Year AND tblTanken.Liter > 0 AND (vw_Personaldaten.IsDeleted = 0 OR vw_Personaldaten.PersNr IS NULL)
        ORDER BY tblTanken.Datum", conn, "@ClientID", Mandant, "@Year", Jahr, "@Kennzeichen", K)(0).Rows(0)
            ' The invariant culture formats the cost as "80.5" whatever culture the machine runs
            ' under.
            Assert.Equal("März|Diesel|Bauhof|80.5", Tankung("MonthName") & "|" & Tankung("Kraftstoff") & "|" & Tankung("Tanklager") & "|" & CDbl(Tankung("Kosten")).ToString(Globalization.CultureInfo.InvariantCulture))

            ' SetReparaturen: a day report's repaired device row with its staff and spare parts; a supplier invoice
            Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], Datum) VALUES (@C, @J, '20260305');
                  INSERT INTO [tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Repariert, Ersatzteile, Ersatzteilkosten, Reparaturbeschreibung) VALUES (SCOPE_IDENTITY(), @K, 1, N'Belag', 40, N'Bremsen erneuert');
                  INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std, Euro) SELECT MAX([Blatt Nr]), N'1', 3, 120 FROM [tbl Nachkalkulation];
                  INSERT INTO tblRechnungen (ClientID, [Year], Datum, Kennzeichen, Artikel, Preis, MWST) VALUES (@C, @J, '20260310', @K, N'Reifen', 100, 19)",
                 conn, "@C", Mandant, "@J", Jahr, "@K", K)
            ' Only rows whose Art is the own-workshop type pass; the sort puts them by date
            ' descending, then Sort ascending within one sheet.
            Dim Werkstatt = Ergebnisse("SELECT vw_FahrzeugreparaturenDetail.[Blatt Nr] AS BlattNr,
        vw_FahrzeugreparaturenDetail.Datum,
        vw_FahrzeugreparaturenDetail.Reparaturbeschreibung,
        vw_FahrzeugreparaturenDetail.Menge,
        vw_FahrzeugreparaturenDetail.Einheit,
        vw_FahrzeugreparaturenDetail.Beschreib,
        vw_FahrzeugreparaturenDetail.BruttoKosten,
        vw_FahrzeugreparaturenDetail.Kategorie
        ,vw_FahrzeugreparaturenDetail.Art AS Üschrift
        FROM dbo.vw_FahrzeugreparaturenDetail
        WHERE vw_FahrzeugreparaturenDetail.Kennzeichen = @Kennzeichen
        AND vw_FahrzeugreparaturenDetail.Year = @Year
        AND vw_FahrzeugreparaturenDetail.ClientID = @ClientID
        AND Art = 'Brutto-Kosten durch eigene Werkstatt'
        ORDER BY vw_FahrzeugreparaturenDetail.Art DESC, vw_FahrzeugreparaturenDetail.Datum DESC, vw_FahrzeugreparaturenDetail.Sort ASC", conn, "@ClientID", Mandant, "@Year", Jahr, "@Kennzeichen", K)(0)
            ' One sheet gives two rows: the staff line (3 Std, 120) before the spare-part line (1
            ' Stk, 40). CDbl drops trailing decimals, so the values read "3" and "120".
            Assert.Equal({"3 Std 120", "1 Stk 40"}, Werkstatt.Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("Menge")) & " " & r("Einheit") & " " & CDbl(r("BruttoKosten"))))
            ' The repair description from the device row is carried on the first detail row.
            Assert.Equal("Bremsen erneuert", Werkstatt.Rows(0)("Reparaturbeschreibung"))
            ' This query has no filter and groups the whole view by vehicle and Art, as the
            ' vehicle sheet's totals do.
            Dim Summen = Ergebnisse("SELECT FUGID, Art, SUM([Personal Std]) AS PersonalStd, SUM(BruttoKosten) AS BruttoKosten" & vbCrLf &
            "FROM dbo.vw_FahrzeugreparaturenDetail" & vbCrLf & "GROUP BY FUGID, Art" & vbCrLf & "ORDER BY Art", conn)(0)
            ' Expected totals: the workshop gives 120 + 40 = 160, the supplier invoice gives 100
            ' plus 19 percent = 119, and the refuelling gives 80.5. OrderBy sorts the strings, so
            ' the SQL order does not matter.
            Assert.Equal({"Brutto-Kosten durch eigene Werkstatt 160", "Brutto-Kosten durch Fremdwerkstätten/Lieferanten 119", "Tankungen 80.5"},
                         Summen.Rows.Cast(Of DataRow)().Select(Function(r) r("Art") & " " & CDbl(r("BruttoKosten")).ToString(Globalization.CultureInfo.InvariantCulture)).OrderBy(Function(x) x))
        End Using
    End Sub
End Class
