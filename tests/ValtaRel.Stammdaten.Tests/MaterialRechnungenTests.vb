' Material (DBObjectID 21, Flexi source 9) and Kreditorenrechnungen (DBObjectID 104, Flexi source 34) save through
' Mod_Save.SaveData as their pages call it (compiled here): a new record with the client, year and user columns its
' table has, then a change; the material's price history and its stock per store place (the page's Lager tab, its receipts on the Zu/Abgänge tab);
' the supplier invoice deleted by the page's statement; the Material page's store and stock editors (UC_EditTableValues).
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

            ' the page's "Lager verwalten": a new store under the number getNextNumber gives; "Zu/Abgänge verwalten": a receipt
            ' of 20 and an issue of 3 (listed by their date's year); SetMateriallager: the store place's stock 17
            Dim Maske = Seite(Of MainPage_Material)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Dim Lager = Editor(Maske, "MI_EditMateriallager_Click", New Dictionary(Of String, String) From {{"Lagerart", "Halle 1"}})
            Dim LagerID As Long = Wert("SELECT LagerArtID FROM tblLagerart WHERE ClientID = @C AND Lagerart = N'Halle 1'", conn, "@C", Mandant)
            Assert.Equal(Split(Lager.DicTableFields("LagerArtID"), "++")(0), CStr(LagerID))
            Wert("INSERT INTO tblLagerMaterial (ClientID, LagerID, Material, LagerMatPuffer) VALUES (@C, @L, N'Streusalz', 100);
                  IF NOT EXISTS (SELECT 1 FROM tblYear WHERE [Year] = @J) INSERT INTO tblYear ([Year]) VALUES (@J)", conn, "@C", Mandant, "@L", LagerID, "@J", Jahr)
            Dim Zugaenge = Editor(Maske, "MI_EditMaterialZugänge_Click",
                                  New Dictionary(Of String, String) From {{"Datum", "10.01." & Jahr}, {"Material", "Streusalz"}, {"Menge", "20"}, {"Bemerkung", "Lieferung"}},
                                  New Dictionary(Of String, String) From {{"Datum", "20.01." & Jahr}, {"Material", "Streusalz"}, {"Menge", "-3"}})
            Assert.Equal(2, Zugaenge.DG.Items.Count)
            Aufruf(Maske, "SetMateriallager")
            Dim Platz As UC_ElementAssigned = Maske.SP_Materiallager.Children(0)
            Assert.Equal({"Halle 1", "17 kg"}, {Platz.UC_Title, Platz.UC_SubTitleRight})
            ' the Zu/Abgänge tab (SetMaterialZugänge): the receipt listed under that store place
            Aufruf(Maske, "SetMaterialZugänge")
            Assert.Equal("Zu/Abgänge (2)", CType(Maske.mti_MaterialZugänge.Header, UC_TabItemHaeder).UC_Title)
            Dim Zugang As UC_ElementAssigned = Maske.SP_MaterialZugänge.Children(0)
            Assert.Equal({"+20 kg", "Halle 1"}, {Zugang.UC_SubTitle, Zugang.UC_SubTitleRight})

            ' the issue changed to 5 in the editor's grid, "Änderungen speichern" (SqlCommandBuilder's UPDATE): stock 15
            Zugaenge.DG.Items(1)("Menge") = -5
            Aufruf(Zugaenge, "BtnSaveChanges_Click", Nothing, Nothing)
            Aufruf(Maske, "SetMateriallager")
            Assert.Equal("15 kg", CType(Maske.SP_Materiallager.Children(0), UC_ElementAssigned).UC_SubTitleRight)

            ' a movement of 0 on the Zu/Abgänge tab: the plain amount and unit
            Wert("INSERT INTO tblLager (ClientID, LagerArtID, Material, Datum, Menge) VALUES (@C, @L, N'Streusalz', DATEFROMPARTS(@J, 1, 25), 0)", conn, "@C", Mandant, "@L", LagerID, "@J", Jahr)
            Aufruf(Maske, "SetMaterialZugänge")
            Assert.Contains("0 kg", Maske.SP_MaterialZugänge.Children.OfType(Of UC_ElementAssigned).Select(Function(z) z.UC_SubTitle))
        End Using
    End Sub

    ''' <summary>UC_EditTableValues as the page's menu entry opens it (SwitchLockScreen), new entries typed in: "Neu", the
    ''' fields, "Speichern".</summary>
    Private Shared Function Editor(Maske As Object, Menue As String, ParamArray Eintraege() As Dictionary(Of String, String)) As UC_EditTableValues
        Aufruf(Maske, Menue, Nothing, Nothing)
        Using Folge As New Dispatcherfolge
            Dim UC As New UC_EditTableValues
            Folge.Abarbeiten()
            For Each Werte In Eintraege
                Aufruf(UC, "BtnAddNew_Click", Nothing, Nothing)
                Folge.Abarbeiten()
                For Each Feld As StackPanel In UC.SP_NewFields.Children
                    If Werte.ContainsKey(CStr(Feld.Tag)) Then Eingabe(Feld.Children(1)).Text = Werte(CStr(Feld.Tag))
                Next
                Aufruf(UC, "BtnSaveNew_Click", Nothing, Nothing)
                Folge.Abarbeiten()
            Next
            Return UC
        End Using
    End Function

    <Fact>
    Public Sub Neues_Material_mit_eigenem_Jahresfeld_wird_gespeichert()
        ' the form's own Year field: its value is saved, not dropped with the whole record
        Using conn = Verbinden(Db)
            Dim ID As Long = SaveData("tblMaterial", "TBID", 0, True, False, 12, New List(Of Object) From {Textfeld(7001, "Material", "Splitt"), Textfeld(7004, "Year", CStr(Jahr - 1))},
                                      "Material", 9, 21, False, False, conn, True)
            Assert.NotEqual(0L, ID)
            Assert.Equal({"Splitt", CStr(Jahr - 1), CStr(Mandant)}, {CStr(Wert("SELECT Material FROM tblMaterial WHERE TBID = @ID", conn, "@ID", ID)),
                CStr(Wert("SELECT [Year] FROM tblMaterial WHERE TBID = @ID", conn, "@ID", ID)), CStr(Wert("SELECT ClientID FROM tblMaterial WHERE TBID = @ID", conn, "@ID", ID))})
        End Using
    End Sub

    <Fact>
    Public Sub Aenderung_mit_geleertem_Datum_speichert_nichts_halb()
        ' a changed text and an emptied date: the save is refused as a whole, not half written and reported as done
        Using conn = Verbinden(Db)
            Dim ID As Long = SaveData("tblRechnungen", "RechnID", 0, True, False, 5, New List(Of Object) From {Textfeld(8001, "Artikel", "Bretter")}, "Kreditorenrechnungen", 34, 104, False, False, conn, True)
            Dim Felder As New List(Of Object) From {Textfeld(8001, "Artikel", "Balken"), Feld(8004, "Datum", New UC_DatePicker, New DatePicker, "8")}
            Assert.Equal(0L, SaveData("tblRechnungen", "RechnID", ID, False, False, 5, Felder, "Kreditorenrechnungen", 34, 104, False, False, conn, True))
            Assert.Equal("Bretter", CStr(Wert("SELECT Artikel FROM tblRechnungen WHERE RechnID = @ID", conn, "@ID", ID)))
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
