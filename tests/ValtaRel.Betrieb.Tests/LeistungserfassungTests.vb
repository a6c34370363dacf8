' Leistungserfassung (10): the page laid out from its own MainPage_Leistungserfassung.xaml with its own code
' (MainPage_Leistungserfassung.xaml.vb), its Async loaders run one at a time as under WPF (Dispatcherfolge): a day report
' written by TB_Save fills the titled fields, its person's times give the day overview (target against booked hours,
' vw_PersTagSollIst), staff, vehicle and material with their costs and the total, again after a price change and the
' recalculation; typed changes and a new day report are saved into [tbl Nachkalkulation]. An absence the planner (001)
' books shows with its hours, and neither its booking nor its clearing takes another report of the day.
<Collection("Betrieb")>
Public Class LeistungserfassungTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>A person (Pers Nr P[client]), a vehicle (BRB-[client]) and the performance area 1200 of the client.</summary>
    Private Function Stammdaten(c As Long) As (Pers As Long, FuG As Long)
        Dim Pers = Zeile("dbo.[tbl Personaldaten]", "Pers Nr", "P" & c, "ClientID", c, "Year", lngActYear, "Name", "Muster", "Vorname", "Erika")
        Zeile("dbo.tblPersonaldetails", "Pers Nr", "P" & c, "ClientID", c, "Year", lngActYear, "PersID", Pers)
        Zeile("dbo.[tbl Leistungsbereiche]", "ProbNr", 1200, "ClientID", c, "Year", lngActYear, "LBID", c)
        Return (Pers, Zeile("dbo.tblFahrzeugeundGeräte", "ClientID", c, "Year", lngActYear, "Kennzeichen", "BRB-" & c))
    End Function

    ''' <summary>A day report of 2 March in area 1200 as 012's import and 011's PWC import write it (tblKalkulation,
    ''' TB_Insert_Pers 7:00-15:30 when a PersID is given, TB_Insert_FuG, TB_Insert_Mat 1.5 when a LagerMatID is given,
    ''' TB_Save), the person its responsible one (VerantwID); gives back its Blatt Nr.</summary>
    Private Function TBSave(c As Long, Pers As Long, FuG As Long, Std As Double, LagerMat As Long) As Long
        Dim k = Zeile("dbo.tblKalkulation", "ClientID", c, "Year", lngActYear, "Datum", #3/2/2026#, "LBID", c, "KalkArtID", 99, "VerantwID", Pers)
        If Pers <> 0 Then Wert("EXEC dbo.TB_Insert_Pers @KalkID = @k, @PersID = @p, @dtVon = '20260302 07:00:00', @dtBis = '20260302 15:30:00'", "@k", k, "@p", Pers)
        Wert("EXEC dbo.TB_Insert_FuG @FUGID = @f, @Std = @s, @KalkID = @k", "@f", FuG, "@s", Std, "@k", k)
        If LagerMat <> 0 Then Wert("EXEC dbo.TB_Insert_Mat @LagerMatID = @m, @KalkID = @k, @amount = 1.5", "@m", LagerMat, "@k", k)
        Return CLng(Wert("EXEC dbo.TB_Save @KalkID = @k", "@k", k))
    End Function

    ''' <summary>An internal price from a day on, as the price history (UC_Preishistorie) sets it.</summary>
    Private Sub Preis(c As Long, Art As String, Name As String, Ab As Date, Euro As Double)
        Wert("EXEC dbo.Set_EPreisHistory " & Art & " = @n, @dateDatum = @d, @intClientID = @c, @dblInternPreis = @e, @dblExternPreis = 0", "@n", Name, "@d", Ab, "@c", c, "@e", Euro)
    End Sub

    ''' <summary>The cost (right-hand text) of the staff, vehicle and material line, and the sheet's total.</summary>
    Private Shared Function Kosten(p As MainPage_Leistungserfassung) As String()
        Return {p.SP_DetPersonal.Children(0).UC_SubTitleRight, p.SP_DetFahrzeuge.Children(0).UC_SubTitleRight, p.SP_DetMaterial.Children(0).UC_SubTitleRight, p.TebloGesamtSumme.Text}
    End Function

    <Fact>
    Public Sub Tagesbericht_mit_Soll_Ist_Personal_und_Kosten_aendern_und_neu()
        Dim c = NeuerMandant()
        Dim nr = "P" & c
        Dim s = Stammdaten(c)
        Zeile("dbo.tblArbeitszeitTypPersNr", "PersNr", nr, "ClientID", c, "Datum", #3/2/2026#, "NettoStd", 8.0)
        Zeile("dbo.tblFieldValue", "Group", "Wetter", "ClientID", c, "FieldIdentity", 1, "FieldValue", "Regen")
        Zeile("dbo.tblMaterial", "ClientID", c, "Material", "Splitt", "Euro", 12D)
        ' the store numbered apart from other clients' (the page joins a report's material to its store by LagerArtID alone)
        Zeile("dbo.tblLagerart", "LagerArtID", c, "ClientID", c, "Lagerart", "Bauhof")
        Dim mat = Zeile("dbo.tblLagerMaterial", "ClientID", c, "LagerID", c, "Material", "Splitt")
        Preis(c, "@strPersNr", nr, #1/1/2026#, 40)
        Preis(c, "@strKennzeichen", "BRB-" & c, #1/1/2026#, 30)
        Dim blatt = TBSave(c, s.Pers, s.FuG, 2.5, mat)
        ' the weather, as the page's field sets it (the responsible person is the import's VerantwID)
        Abfrage("UPDATE dbo.[tbl Nachkalkulation] SET Wetter = N'sonnig' WHERE [Blatt Nr] = @b", "@b", blatt)

        ' the page opens on the day report: the titled fields, the person's day, the lines with their costs
        ' (8.5 h at 40, 2.5 h at 30, 1.5 at the material's 12) and the total
        Dim p = Seite(Of MainPage_Leistungserfassung)()
        Assert.Equal({"02.03.2026", nr, "sonnig"}, {Innen(p.UC_Datum).Text, Innen(p.UC_Verantwortlicher).SelectedValue, Innen(p.UC_Wetter).Text})
        Assert.Equal(1, p.SP_TÜ_04.Children.Count)
        Assert.Equal("1200", p.SP_TÜ_04.Children(0).Text)
        Assert.Equal({"Personal (1)", "Fahrzeuge (1)", "Material (1)"}, {p.TeBlo_Personal.Text, p.TeBlo_Fahrzeuge.Text, p.TeBlo_Material.Text})
        Assert.Equal({"340,00 €", "75,00 €", "18,00 €", "433,00 €"}, Kosten(p))
        Rufe(p, "SetTagesGauge")
        Assert.Equal("Tagesübersicht | Muster Erika", p.TebloTÜTitle.Text)
        Assert.Equal((0.5).ToString, CStr(Wert("SELECT Diff FROM dbo.vw_PersTagSollIst WHERE PersNr = @p AND ClientID = @c", "@p", nr, "@c", c)))

        ' new prices from 1 March and the costs recalculated (the admin's Personal-/Fahrzeugkosten neu berechnen)
        Preis(c, "@strPersNr", nr, #3/1/2026#, 44)
        Preis(c, "@strKennzeichen", "BRB-" & c, #3/1/2026#, 32)
        Wert("EXECUTE dbo.PersonalCostsRecalc @vonDatum = '20260301', @bisDatum = '20260331', @intClientID = @c", "@c", c)
        Wert("EXECUTE dbo.FahrzeugCostsRecalc @vonDatum = '20260301', @bisDatum = '20260331', @intClientID = @c", "@c", c)
        Rufe(p, "GoSetData", Nothing, Nothing)
        Assert.Equal({"374,00 €", "80,00 €", "18,00 €", "472,00 €"}, Kosten(p))

        ' two fields changed and saved by the page
        Innen(p.UC_Datum).SelectedDate = #3/3/2026#
        Innen(p.UC_Wetter).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Dim r = Abfrage("SELECT Datum, Wetter, ProbNr FROM dbo.[tbl Nachkalkulation] WHERE [Blatt Nr] = @b", "@b", blatt).Rows(0)
        Assert.Equal({"03.03.2026", "Regen", "1200"}, {CDate(r(0)).ToShortDateString, CStr(r(1)), CStr(r(2))})

        ' a new day report
        p.btnNew_Click(Nothing, Nothing)
        Innen(p.UC_Datum).SelectedDate = #3/4/2026#
        Innen(p.UC_Wetter).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal("Regen", Wert("SELECT Wetter FROM dbo.[tbl Nachkalkulation] WHERE ClientID = @c AND Datum = @d", "@c", c, "@d", #3/4/2026#))
        Assert.Empty(lstMessages)
    End Sub

    ''' <summary>A save that stores nothing (the date cleared: SaveData reads no date and gives no ID) keeps the report in
    ''' editing with its changes pending, and save-and-next then keeps the input.</summary>
    <Fact>
    Public Sub Nicht_gespeicherter_Tagesbericht_bleibt_in_Bearbeitung()
        Dim c = NeuerMandant()
        Dim s = Stammdaten(c)
        Zeile("dbo.tblFieldValue", "Group", "Wetter", "ClientID", c, "FieldIdentity", 1, "FieldValue", "Nebel")
        TBSave(c, s.Pers, s.FuG, 2, 0)
        Dim p = Seite(Of MainPage_Leistungserfassung)()
        Innen(p.UC_Datum).SelectedDate = Nothing
        Innen(p.UC_Wetter).SelectedIndex = 0
        Rufe(p, "SaveWithoutLockScreen")
        Assert.Equal({"Datensatz nicht gespeichert!", "2", "Visible"}, {lstStatusInfos.Last(), CStr(p.MainPagePropertys.lstCheckChanges.Count), p.btnSave.Visibility.ToString})
        Rufe(p, "btnSaveAndNext_Click", Nothing, Nothing)
        Assert.Equal({"", "Nebel"}, {Innen(p.UC_Datum).Text, Innen(p.UC_Wetter).Text})
    End Sub

    <Fact>
    Public Sub Fehlzeit_des_Planers_mit_Stunden_und_der_Fahrzeugbericht_des_Tages_bleibt()
        Dim c = NeuerMandant()
        Dim nr = "P" & c
        Dim s = Stammdaten(c)
        Zeile("dbo.tblFehlzeiten", "FehlzeitenID", 2, "ClientID", c, "Fehlzeiten", "Urlaub", "Kurzbez", "U")
        Zeile("dbo.[tbl Leistungsbereiche]", "ProbNr", 950, "ClientID", c, "Year", lngActYear, "Leistungsbereich", "Urlaub", "Besonderheiten", 2)
        Zeile("dbo.tblArbeitszeitTypPersNr", "PersNr", nr, "ClientID", c, "Datum", #3/2/2026#, "TypID", 1, "NettoStd", 8.0)
        Dim Fahrzeugbericht = TBSave(c, 0, s.FuG, 4, 0)
        Dim Berichte = Function() Abfrage("SELECT n.[Blatt Nr], n.ProbNr, (SELECT SUM(g.Stunden) FROM dbo.[tbl Nachk Geräte] g WHERE g.[Blatt Nr] = n.[Blatt Nr]) FROM dbo.[tbl Nachkalkulation] n WHERE n.ClientID = @c AND n.Datum = '20260302' ORDER BY n.[Blatt Nr]", "@c", c).
            AsEnumerable().Select(Function(z) z(1) & "|" & z(2)).ToArray()

        ' the leave booked in the planner's cell (changeGrid.ToSQL), shown on its sheet with its hours
        Dim Planer = Sub(Befehl As String) Wert(Befehl, "@PersNr", nr, "@ClientID", CStr(c), "@FehlId", "2", "@User", "mmuster", "@DatumVon", "20260302", "@DatumBis", "20260302", "@Datum", "20260302")
        Planer("EXEC Planer_PP_Buchen @PersNr, @ClientID, @FehlId, @User, @DatumVon, @DatumBis")
        Assert.Equal({"1200|4", "950|"}, Berichte())
        Dim p = Seite(Of MainPage_Leistungserfassung)()
        p.UC_Flexi.SetFocusonID(CLng(Wert("SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation] WHERE ClientID = @c", "@c", c)))
        Rufe(p, "GoSetData", Nothing, Nothing)
        Assert.Equal("Muster, Erika", p.SP_DetPersonal.Children(0).UC_Title)
        Assert.Equal(#3/2/2026#.ToShortTimeString & " - " & #3/2/2026 8:00:00 AM#.ToShortTimeString & " = 8 Std.", p.SP_DetPersonal.Children(0).UC_SubTitle)

        ' the leave cleared in the planner: the vehicle report stays with its vehicle
        Planer("EXEC Planer_deleteEntry @Datum, @PersNr, @ClientID")
        Assert.Equal({"1200|4"}, Berichte())
    End Sub
End Class
