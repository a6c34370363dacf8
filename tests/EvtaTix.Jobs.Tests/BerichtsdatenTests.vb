' 005's reports that EvtaTix.Tests' ReportDataTests leave out, each on rows made here: the report's own SQL runs on the
' SQL Server stand-in when the DevExpress stand-in creates the document; the PDF's text shows what it printed.
Public Class BerichtsdatenTests
    Inherits Berichtstest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ' 89 object history: the picked object of the register's grid table (003's KatasterFlexi_Update) with its control,
    ' the current values and those of each control in the categories of the open arguments, and with "Bilder anzeigen"
    ' the control's photo; 160 (tasks) takes its pictures from the media of area 11 instead.
    <Fact>
    Public Sub Objektblatt_89_mit_Werten_und_Bildern_160_mit_Aufgabenbildern()
        Sql("SET IDENTITY_INSERT dbo.tblUser ON; INSERT INTO dbo.tblUser (UserID, NTUser) VALUES (7, 'mmuster'); SET IDENTITY_INSERT dbo.tblUser OFF")
        Sql("SET IDENTITY_INSERT dbo.tblClient ON; INSERT INTO dbo.tblClient (ClientID, ClientDescription) VALUES (5, 'Stadt Muster'); SET IDENTITY_INSERT dbo.tblClient OFF")
        Sql("INSERT INTO dbo.tblDinobClientActual (Backendpfad) VALUES ('/srv/be/')")
        Sql("INSERT INTO dbo.tblObjectKataster (ObjectKatasterStandardID, ClientID) VALUES (1, 5)")
        Sql("INSERT INTO dbo.tblObjectServerKontrollField (ClientID, KatasterName, ObjectKatasterStandardID, KatasterKategorie, ObjectKontrollCategoryID, LabelCaption, TabIndex) VALUES (5, 'Bruecken', 1, 'Bauwerk', 3, 'Zustand', 1)")
        Sql("INSERT INTO dbo.tblObject (ObjectKatasterID, externObjectID, Kilometer) VALUES (1, 4242, 1.5)")
        Sql("INSERT INTO dbo.tblObjectKontrolle (ObjectID, Generation, KontrollDatum, createDate, createUserID) VALUES (1, 1, @p0, @p0, 7)", New Date(2026, 4, 1))
        Sql("INSERT INTO dbo.tblObjectKontrollDetail (ObjectKontrollFieldID, [Value]) VALUES (1, 'Risse im Widerlager')")
        Sql("INSERT INTO dbo.tblObjectKontrollRelation (ObjectKontrollID, ObjectkontrollDetailID, isActual) VALUES (1, 1, 1)")
        Sql("INSERT INTO dbo.tblObjectPhoto (ObjectKontrollID, relativPath, FileType, Extension, isDeleted) VALUES (1, 'B1', 'Photo', 'jpg', 0)")
        Sql("INSERT INTO dbo.tblDragAndDrop (AreaID, ID, FullPath, FileType) VALUES (11, 1, '/srv/be/aufgabe.jpg', 'Photo')")
        Sql("EXEC dbo.KatasterFlexi_Update @p0", 1)
        Sql("INSERT INTO dbo.tmptblFlexiFilterIDUser (UserID, FlexiFilterPK, FlexiFilterModul) VALUES (7, 1, 'Kataster-Bruecken'), (8, 1, 'Kataster-Bruecken')")     ' user 8 picked it too
        Functions.strPARModule = "Kataster-Bruecken"
        Functions.strPARViewName = "Bruecken"
        Functions.strPARReport = "Objekthistorie"
        Functions.bolShowPictures = True

        Dim rpt As rptObject = Bericht(89, "3")
        Dim strText = Drucke(rpt)

        Assert.Contains("Objekthistorie | Bruecken", strText)
        Assert.Contains("4242", strText)
        Assert.Contains("Zustand", strText)
        Assert.Contains("Risse im Widerlager", strText)
        Assert.Equal(2, strText.Split({vbLf}, StringSplitOptions.None).Count(Function(z) z = "Risse im Widerlager"))    ' current value, value of its control: once each
        Dim bilder = CType(rpt.XrSubreport1.ReportSource, subrptPictures)
        Assert.Equal("/srv/be/KE\StadtMuster\Bilder\B1\000001O.jpg", bilder.XrPictureBox1.ImageUrl)

        rpt = Bericht(160, "3")
        Drucke(rpt)
        Assert.Equal("/srv/be/aufgabe.jpg", CType(rpt.XrSubreport1.ReportSource, subrptPictures).XrPictureBox1.ImageUrl)
    End Sub

    ' 96 vehicle sheet: the vehicles the user picked in the vehicle grid (module 18) with their cost centre, this year's
    ' write-off, their open inspection dates and their photos (media area 2 by plate).
    <Fact>
    Public Sub Fahrzeugblatt_96_der_gewaehlten_Fahrzeuge()
        Sql("INSERT INTO dbo.tblVerwKostenstelle (ClientID, VerwKostenstCode, VerwKostenstBeschreib) VALUES (5, '7710', 'Winterdienst')")
        Sql("SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] ON; INSERT INTO dbo.[tblFahrzeugeundGeräte] (FuGID, ClientID, [Year], Kennzeichen, Fahrzeugbeschreibung, VerwKostenstID, Anschaffungsdatum, Anschaffungspreis, NutzungsdauerJahre) VALUES (31, 5, 2026, 'WE-XY 12', 'Unimog U 400', 1, @p0, 90000, 8), (32, 5, 2026, 'WE-AB 99', 'Kehrmaschine', NULL, NULL, NULL, NULL); SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] OFF",
            New Date(2024, 5, 1))
        Sql("INSERT INTO dbo.tmptblFlexiFilterIDUser (UserID, FlexiFilterPK, FlexiFilterModulID) VALUES (7, 31, 18), (8, 32, 18)")
        Sql("INSERT INTO dbo.[tblPrüfarten] (ClientID, Prüfart) VALUES (5, 'Hauptuntersuchung')")
        Sql("INSERT INTO dbo.[tblFahrzeugPrüfTermine] (ClientID, Kennzeichen, PrüfID, PrüfTermin, PrüfStatusID) VALUES (5, 'WE-XY 12', 1, @p0, 1)", New Date(2026, 9, 30))
        Sql("INSERT INTO dbo.tblDragAndDrop (AreaID, StrID, FullPath, FileType) VALUES (2, 'WE-XY 12', '/srv/be/unimog.jpg', 'Photo')")
        Functions.bolShowPictures = True

        Dim rpt As rptFahrzeugblatt = Bericht(96)
        Dim strText = Drucke(rpt)

        Assert.Contains("WE-XY 12", strText)
        Assert.Contains("Unimog U 400", strText)
        Assert.Contains("7710 Winterdienst", strText)
        Assert.Contains(11250.ToString("N2"), strText)         ' 90000 over 8 years
        Assert.Contains(56250.ToString("N2"), strText)         ' left after 2024-2026
        Assert.Contains("Hauptuntersuchung", strText)
        Assert.DoesNotContain("WE-AB 99", strText)     ' another user's pick
        Assert.Equal("/srv/be/unimog.jpg", CType(rpt.XrSubreport1.ReportSource, subrptPictures).XrPictureBox1.ImageUrl)
    End Sub

    ' 144 time recording: the days of the month in the open arguments of the user's own person (vw_Personaldaten by
    ' user); without one the report says so and the program ends.
    <Fact>
    Public Sub Zeiterfassung_144_des_Benutzers_und_ohne_Personalnummer()
        Bericht(144, "0;3;2026")
        Assert.Equal({"NT-User wurde in den Personaldaten nicht hinterlegt."}, Meldungen.Texte)
        Assert.Equal(0, Environment.Beendet)

        Meldungen.Texte.Clear()
        Sql("SET IDENTITY_INSERT dbo.tblUser ON; INSERT INTO dbo.tblUser (UserID, NTUser) VALUES (7, 'mmuster'); SET IDENTITY_INSERT dbo.tblUser OFF")
        Sql("INSERT INTO dbo.[tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES ('P1', 5, 2026, 'Muster', 'Max')")
        Sql("INSERT INTO dbo.tblPersonaldetails ([Pers Nr], ClientID, [Year], NTUser) VALUES ('P1', 5, 2026, 'mmuster')")
        Sql("INSERT INTO dbo.tblKalenderdetails ([Date], DayName) VALUES (@p0, 'Mo')", New Date(2026, 3, 2))
        Sql("INSERT INTO dbo.tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, NettoStd) VALUES ('P1', 5, @p0, 7.5)", New Date(2026, 3, 2))
        Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, 11, @p0)", New Date(2026, 3, 2))
        Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P1', 8.25)")

        Dim strText = Drucke(Bericht(144, "0;3;2026"))

        Assert.Empty(Meldungen.Texte)
        Assert.Contains("Muster", strText)
        Assert.Contains(CStr(8.25), strText)
        Assert.Contains(CStr(7.5), strText)
    End Sub

    ' The reports outside FillDicReport's list, made as the designer makes them, on the views' added columns: the wage types
    ' (Lohnartenübersicht, month 3 in the open arguments) with the person's name (vw_Arbeitszeiten.Nam), joined by the day's
    ' Month and sorted by the surcharge's Schlüssel, shading only the holiday and the weekend; the inspection dates with the vehicle's branch (vw_Prüftermine.Betriebszweig)
    ' and the date's note (Kurznotiz) in the report's query.
    <Fact>
    Public Sub Lohnarten_und_Prueftermine_ausserhalb_der_Liste()
        Sql("INSERT INTO dbo.[tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES ('P1', 5, 2026, 'Muster', 'Max')")
        For Each tag In {"Mo", "Di", "Mi", "Do", "Fr", "Sa", "So"}.Select(Function(t, i) (t, New Date(2026, 3, 2 + i)))
            Sql("INSERT INTO dbo.tblKalenderdetails ([Date], DayName, Feiertag) VALUES (@p0, @p1, @p2)", tag.Item2, tag.Item1, If(tag.Item1 = "Mi", "Testfeiertag", CObj(DBNull.Value)))
            Sql("INSERT INTO dbo.tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, NettoStd) VALUES ('P1', 5, @p0, 0)", tag.Item2)
        Next
        Sql("INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, 11, @p0)", New Date(2026, 3, 7))
        Sql("INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES ((SELECT MAX([Blatt Nr]) FROM dbo.[tbl Nachkalkulation]), 'P1', 6)")
        Sql("INSERT INTO dbo.[tblLohnzuschläge] (ClientID, [Year], Lohnzuschlag, Schlüssel) VALUES (5, 2026, 'Samstagszuschlag', '120')")
        Sql("INSERT INTO dbo.[tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge) VALUES (1, 1, 6)")
        Sql("INSERT INTO dbo.tmptblMonatLohnPersNr_A (UserID, [Pers Nr], Mon, ClientID, [Year]) VALUES (7, 'P1', 3, 5, 2026)")
        Functions.strOpenArgs = "3"

        Dim lohnarten As New rptLohnartenübersicht
        Dim strText = Drucke(lohnarten)
        Assert.Contains("Muster Max, P1", strText)      ' the cross tab of the stand-in draws nothing
        Assert.Equal({4, 7, 8}, lohnarten.SqlDataSource2.Result("Query").Where(Function(r) CInt(r("FT")) = 1).Select(Function(r) CInt(r("Tag"))).OrderBy(Function(t) t))   ' the holiday, Saturday and Sunday

        Sql("INSERT INTO dbo.tblBetriebszweige (ClientID, NameVorname) VALUES (5, 'Straßenmeisterei Nord')")
        Sql("INSERT INTO dbo.[tblFahrzeugeundGeräte] (ClientID, [Year], Kennzeichen, Fahrzeugbeschreibung, BetriebsID) VALUES (5, @p0, 'WE-XY 12', 'Unimog U 400', 1)", Date.Today.Year)
        Sql("INSERT INTO dbo.[tblPrüfarten] (ClientID, Prüfart) VALUES (5, 'Hauptuntersuchung')")
        Sql("INSERT INTO dbo.[tblFahrzeugPrüfTermine] (ClientID, Kennzeichen, PrüfID, PrüfTermin, PrüfStatusID, Notiz) VALUES (5, 'WE-XY 12', 1, @p0, 1, 'Bremsen prüfen')", New Date(2026, 9, 30))

        Dim rpt As New rptPrüftermine       ' its data only: printing reaches System.Windows.MessageBox, which Mono lacks
        rpt.SqlDataSource1.Fill()
        Dim zeile = rpt.SqlDataSource1.Result("Query").Single()
        Assert.Equal("Straßenmeisterei Nord", zeile("Betrzweig"))
        Assert.Equal("Bremsen prüfen", zeile("Kurznotiz"))
    End Sub

    ' Two picked deployments of one vehicle on K 101 (salt spread), their first GPS points on two class-K roads with
    ' Baulast numbers 4711 and 4712 and their sections (written by 003's Telematik.WritePOI); the other's deployment
    ' is not picked.
    Private Sub Zwei_Einsaetze()
        Sql("SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] ON; INSERT INTO dbo.[tblFahrzeugeundGeräte] (FuGID, ClientID, [Year], Kennzeichen) VALUES (31, 5, 2026, 'WE-XY 12'); SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] OFF")
        Sql("SET IDENTITY_INSERT dbo.tblTeleEinsatz ON; INSERT INTO dbo.tblTeleEinsatz (TeleEinsatzID, ClientID, FUGID, Von, Bis, Dauer, Distanz, StreetString, Salz, Personal) VALUES (901, 5, 31, @p0, @p1, 90, 12.5, 'K 101', 1.2, 'Max Muster'), (902, 5, 31, @p0, @p1, 30, 2.5, 'K 101', 0.8, NULL), (903, 5, 31, @p0, @p1, 7, 1, 'K 101', 0, NULL); SET IDENTITY_INSERT dbo.tblTeleEinsatz OFF",
            New Date(2026, 1, 5, 4, 0, 0), New Date(2026, 1, 5, 5, 30, 0))
        Dim nk1 = cyneren.base.Telematik.WritePOI("Hauptstraße", 1, "3xxx|10.1|50.2|10.3|50.4|", 1010, 1030, 5020, 5040, "K", 4711, New Date(2026, 1, 1), 0, 5, Verbindung(), False)
        Dim nk2 = cyneren.base.Telematik.WritePOI("Ringweg", 1, "3xxx|10.1|50.2|10.3|50.4|", 1010, 1030, 5020, 5040, "K", 4712, New Date(2026, 1, 1), 0, 5, Verbindung(), False)
        Sql("INSERT INTO dbo.tblTeleGPS (TeleEinsatzID, NKAbschnittID, StrassenID) VALUES (901, @p0, -2), (901, @p1, NULL), (902, @p1, -3)", nk1, nk2)
        Sql("INSERT INTO dbo.tmptblFlexiFilterIDUser (UserID, FlexiFilterPK, FlexiFilterModulID) VALUES (7, 901, 64), (7, 902, 64), (8, 903, 64)")
    End Sub

    ' 179-182: each sums the picked deployments by its own group (179 by Baulast: a line for 4711 and one for 4712) through
    ' its procedure and drops the tables after.
    <Fact>
    Public Sub Telematik_Summen_179_bis_182()
        Zwei_Einsaetze()
        For Each eintrag In {(179L, "Baulast", {"4711" & vbLf & CStr(12.5) & vbLf & "90", "4712" & vbLf & CStr(2.5) & vbLf & "30"}), (180L, "Fahrzeugen", {"WE-XY 12" & vbLf & "15" & vbLf & "120"}),
                             (181L, "Straßen", {"K 101" & vbLf & "15" & vbLf & "120"}), (182L, "Produkten", {"Salz" & vbLf & "15" & vbLf & "120"})}
            Dim strText = Drucke(Bericht(eintrag.Item1))
            Assert.Contains("Summenauswertung nach " & eintrag.Item2, strText)
            For Each strZeile In eintrag.Item3
                Assert.Contains(strZeile, strText)      ' the group, its km and min
            Next
            Assert.Contains("Gesamt" & vbLf & "15" & vbLf & "120", strText)
        Next
        Using conn = Verbindung()
            Assert.Equal("", cyneren.base.SQL.GetSingleStringFromSQL("SELECT name FROM sys.objects WHERE name LIKE 'tmptblTeleReportSummationBy%'", conn))
        End Using
    End Sub

    ' 174 (detail by Baulast and Zwischenwert): a line per Baulast number and section of the deployments' first points, and each
    ' deployment's header with its staff, products and the share of its points on a road.
    <Fact>
    Public Sub Telematik_Detail_174_nach_Baulast_und_Zwischenwert()
        Zwei_Einsaetze()
        Dim strText = Drucke(Bericht(174))
        Assert.Contains("4711 / Hauptstraße", strText)
        Assert.Contains("4712 / Ringweg", strText)
        Assert.Contains("Max Muster", strText)
        Assert.Contains("Salz", strText)
        Assert.Contains("Güte:" & vbLf & "50 %" & vbLf, strText)       ' the share once with its %
    End Sub

    ' 188: the detail report's PDF variant (by Baulast, Zwischenwert and NK section), its four tables dropped after.
    <Fact>
    Public Sub Telematik_PDF_188()
        Sql("SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] ON; INSERT INTO dbo.[tblFahrzeugeundGeräte] (FuGID, ClientID, [Year], Kennzeichen) VALUES (31, 5, 2026, 'WE-XY 12'); SET IDENTITY_INSERT dbo.[tblFahrzeugeundGeräte] OFF")
        Sql("SET IDENTITY_INSERT dbo.tblTeleEinsatz ON; INSERT INTO dbo.tblTeleEinsatz (TeleEinsatzID, ClientID, FUGID, Von, Bis, Dauer, Distanz, StreetString) VALUES (901, 5, 31, @p0, @p1, 90, 12.5, 'K 101'); SET IDENTITY_INSERT dbo.tblTeleEinsatz OFF",
            New Date(2026, 1, 5, 4, 0, 0), New Date(2026, 1, 5, 5, 30, 0))
        Sql("INSERT INTO dbo.tmptblFlexiFilterIDUser (UserID, FlexiFilterPK, FlexiFilterModulID) VALUES (7, 901, 64)")

        Dim strText = Drucke(Bericht(188))

        Assert.Contains("WE-XY 12", strText)
        Assert.Contains("K 101", strText)
        Assert.Contains(CStr(12.5), strText)
        Using conn = Verbindung()
            Assert.Equal("", cyneren.base.SQL.GetSingleStringFromSQL("SELECT name FROM sys.objects WHERE name LIKE 'tmptblTeleReportPDF%'", conn))
        End Using
    End Sub

End Class
