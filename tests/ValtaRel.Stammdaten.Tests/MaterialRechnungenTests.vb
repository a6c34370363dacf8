' Material (DBObjectID 21, Flexi source 9) and Kreditorenrechnungen (DBObjectID 104, Flexi source 34) save through
' Mod_Save.SaveData as their pages call it (compiled here): a new record with the client, year and user columns its
' table has, then a change; the material's price history and its stock per store place (the Lager tab's statement);
' the supplier invoice deleted by the page's statement.
Public Class MaterialRechnungenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Material_speichern_Preis_und_Lagerbestand()
        Using conn = Verbinden(Db)
            Dim txtEuro As New TextBox With {.Text = "2,75"}
            Dim Felder As New List(Of Object) From {Textfeld(7001, "Material", "Streusalz"), Textfeld(7002, "Einheit", "kg"),
                                                    Feld(7003, "Euro", New UC_TextboxCurrency, txtEuro, "4")}
            Dim ID As Long = SaveData("tblMaterial", "TBID", 0, True, False, 12, Felder, "Material", 9, 21, False, False, conn, True)
            Dim Geladen = Laden(9, "TBID", ID, conn)
            Assert.Equal({"Streusalz", "2.75", CStr(Mandant), CStr(Jahr)}, {CStr(Geladen("material")), CDbl(Geladen("euro")).ToString(Globalization.CultureInfo.InvariantCulture), CStr(Geladen("clientid")), CStr(Geladen("year"))})
            txtEuro.Text = "3"
            Assert.Equal(ID, SaveData("tblMaterial", "TBID", ID, False, False, 12, Felder.Skip(2).ToList(), "Material", 9, 21, False, False, conn, True))
            Assert.Equal(3.0, CDbl(Zeile(Tabelle(9, "TBID", conn), "TBID", ID)("Euro")))

            ' CheckEPreisHistory: a new price from a date ends the one before
            For Each d In {New Date(2026, 1, 1), New Date(2026, 7, 1)}
                SQL.GetSingleStringFromSQL("EXECUTE Set_EPreisHistory @strMaterial = 'Streusalz', @dateDatum = '" & FormatDateToSQLDate(d) & "', @intClientID = " & Mandant & ", @dblInternPreis = 3, @dblExternPreis = 4", conn, 0)
            Next
            Dim Historie = Ergebnisse("SELECT tblEPreisHistorie.GueltigVon, tblEPreisHistorie.GueltigBis
                FROM tblEPreisHistorie INNER JOIN tblMaterial ON (tblMaterial.ClientID = tblEPreisHistorie.ClientID) AND (tblEPreisHistorie.Material = tblMaterial.Material)
                WHERE (((tblMaterial.TBID)=" & ID & ") AND ((tblMaterial.ClientID)=" & Mandant & ")) ORDER BY tblEPreisHistorie.GueltigVon", conn)(0)
            Assert.Equal(New Date(2026, 6, 30), CDate(Historie.Rows(0)("GueltigBis")))
            Assert.True(IsDBNull(Historie.Rows(1)("GueltigBis")))

            ' SetMateriallager: stock of a store place = receipts less issues of the year
            Wert("INSERT INTO tblLagerart (ClientID, Lagerart, Farbe) VALUES (@C, N'Halle 1', N'#14A4F9');
                  INSERT INTO tblLagerMaterial (ClientID, LagerID, Material, LagerMatPuffer) VALUES (@C, 1, N'Streusalz', 100);
                  INSERT INTO tblLager (ClientID, [Year], LagerArtID, Material, Menge, Datum) VALUES (@C, @J, 1, N'Streusalz', 500, '20260110'), (@C, @J, 1, N'Streusalz', -120, '20260120')",
                 conn, "@C", Mandant, "@J", Jahr)
            Using cmd As New SqlClient.SqlCommand("SELECT IIf(Len([tblLagerart].[Lagerart])>19,Left([tblLagerart].[Lagerart],19)+'...',[tblLagerart].[Lagerart]) AS LAGER, tblLagerMaterial.Material, tblLagerMaterial.LagerMatPuffer AS PUFFER, tblLagerMaterial.LagerID, tblLagerart.Farbe, vw_LagerMaterialJahressummen.Restmeng, vw_LagerMaterialJahressummen.Einheit
                FROM vw_LagerMaterialJahressummen INNER JOIN (tblLagerMaterial INNER JOIN tblLagerart ON (tblLagerart.ClientID = tblLagerMaterial.ClientID) AND (tblLagerMaterial.LagerID = tblLagerart.LagerArtID)) ON (tblLagerMaterial.ClientID = vw_LagerMaterialJahressummen.ClientID) AND (vw_LagerMaterialJahressummen.LagerMatID = tblLagerMaterial.LagerMatID)
                WHERE (((tblLagerMaterial.Material)=@Material) AND ((vw_LagerMaterialJahressummen.Year)=" & Jahr & ") AND ((tblLagerart.ClientID)=" & Mandant & "))", conn)
                Wert("INSERT INTO tblYear ([Year]) VALUES (@J)", conn, "@J", Jahr)
                cmd.Parameters.AddWithValue("@Material", "Streusalz")
                Dim r = Ergebnisse(cmd)(0).Rows(0)
                Assert.Equal({"Halle 1", "380", "kg"}, {CStr(r("LAGER")), CStr(r("Restmeng")), CStr(r("Einheit"))})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Kreditorenrechnung_speichern_und_loeschen()
        Using conn = Verbinden(Db)
            Dim Lieferant As Long = Wert("INSERT INTO tblLieferanten (ClientID, NameVorname) VALUES (@C, N'Holz GmbH'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Felder As New List(Of Object) From {Textfeld(8001, "Artikel", "Bretter"), Textfeld(8002, "LieferantJD", CStr(Lieferant)),
                                                    Feld(8003, "Preis", New UC_TextboxCurrency, New TextBox With {.Text = "99,90"}, "4"),
                                                    Feld(8004, "Datum", New UC_DatePicker, New DatePicker With {.SelectedDate = New Date(2026, 3, 2)}, "8")}
            Dim ID As Long = SaveData("tblRechnungen", "RechnID", 0, True, False, 5, Felder, "Kreditorenrechnungen", 34, 104, False, False, conn, True)
            Dim r = Zeile(Tabelle(34, "RechnID", conn), "RechnID", ID)
            Assert.Equal({"Holz GmbH", "Bretter", "99.9", "2026-03-02"},
                         {CStr(r("Lieferant")), CStr(r("Artikel")), CDbl(r("Preis")).ToString(Globalization.CultureInfo.InvariantCulture), CDate(r("Datum")).ToString("yyyy-MM-dd")})
            Assert.Equal("bretter", CStr(Laden(34, "RechnID", ID, conn)("artikel")).ToLower)

            ' DeleteFlexiRow
            SQL.ExecuteSQLString("DELETE FROM tblRechnungen" & vbCrLf & "            WHERE ((tblRechnungen.RechnID) = " & ID & ")", conn)
            Assert.Null(Zeile(Tabelle(34, "RechnID", conn), "RechnID", ID))
        End Using
    End Sub
End Class
