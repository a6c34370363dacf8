' Telematics pages: Einsatzmanager (64 Telematik, 73 Streckenkontrolle), Schadenmanager (169), Fahrzeugortung (65),
' Straßen- and Tourenzuweisung (79, 98) with their grids and the statements their pages send (remarks, route-check
' remarks, orders made from damage points), and the Schadkatalog (95) through the page's own code.
Imports System.Data.SQLite
Imports System.IO
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class TelematikTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>A catalogue path of groups 0..5 (short names L0..L5 with the suffix): the damage is the entry of
    ''' group 4, its child of group 5 ends a damage stretch; gives the damage entry.</summary>
    Private Function Katalog(Suffix As String) As Long
        ' The root entry gets -1 as its parent, and each later level hangs under the previous
        ' entry.
        Dim parent As Long = -1, schaden As Long
        For g = 0 To 5
            ' Groups 0 to 5 are shared by all tests and are created only when missing, while the
            ' entries are new on each call and are told apart by the suffix.
            If CInt(Wert("SELECT COUNT(*) FROM dbo.tblTeleKatalogGruppe WHERE TeleKatalogGruppeID = @g", "@g", g)) = 0 Then
                Zeile("dbo.tblTeleKatalogGruppe", "TeleKatalogGruppeID", g, "TeleKatalogGruppe", "Ebene " & g)
            End If
            ' The new entry's ID becomes the parent of the next level; the suffix "e5" gives the
            ' names L0e5 to L5e5.
            parent = Zeile("dbo.tblTeleKatalog", "TeleKatalogParentID", parent, "TeleKatalogGruppeID", g, "Name", "L" & g & Suffix, "Kurzname", "L" & g & Suffix)
            ' Only the group 4 entry is kept and returned, because that entry is the damage.
            If g = 4 Then schaden = parent
        Next
        Return schaden
    End Function

    ''' <summary>A deployment of the client with one GPS point carrying a damage (catalogue entry of group 4) and a
    ''' later one ending its stretch (the entry's child of group 5); gives (Einsatz, Punkt of the damage).</summary>
    Private Function Einsatz(c As Long, Optional Eintrag As Long = 0) As (Einsatz As Long, Punkt As Long)
        ' Deployment type 1 ("Streuen") is created only once; later checks expect it as the
        ' Einsatztyp.
        If CInt(Wert("SELECT COUNT(*) FROM dbo.tblTeleEinsatzTypStatic WHERE TeleEinsatzTyp = 1")) = 0 Then
            Zeile("dbo.tblTeleEinsatzTypStatic", "TeleEinsatzTyp", 1, "EinsatzTyp", "Streuen")
        End If
        ' The section name K12-<client> is unique per client and is later expected as Abschnitt,
        ' [NK-Abschnitt] and StraßenID.
        Dim abschnitt = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "K12-" & c)
        ' The deployment is dated 2/3/2026, 6 to 9 AM, and gets the current year and the plate
        ' "B-TE <client>", which the grids are checked against.
        Dim e = Zeile("dbo.tblTeleEinsatz", "ClientID", c, "Year", lngActYear, "TeleEinsatzTypID", 1, "Kennzeichen", "B-TE " & c, "Personal", "Muster Max", "Datum", #2/3/2026#, "Von", #2/3/2026 6:00:00 AM#, "Bis", #2/3/2026 9:00:00 AM#)
        ' This point at 7:15 with X 3000 and Y 4000 is the damage point, and its coordinates are
        ' what Auftrag_SK_Update copies into the order.
        Dim g = Zeile("dbo.tblTeleGPS", "TeleEinsatzID", e, "Zeitstempel", #2/3/2026 7:15:00 AM#, "X", 3000, "Y", 4000, "NKAbschnittID", abschnitt, "Ortsbezeichnung", "Hauptstraße 1")
        ' Without an entry, only this plain GPS point is written; the remark and tracking tests
        ' use that form.
        If Eintrag > 0 Then
            Dim geraet = Zeile("dbo.tblTeleGPSGeraet", "TeleGPSID", g)
            ' Sensor 158's value on this point is the ID of the damage catalogue entry.
            Zeile("dbo.tblTeleSensorWert", "TeleGPSGeraetID", geraet, "TeleSensorID", 158, "SensorWert", Eintrag)
            ' The end point follows one minute later on the same section.
            Dim ende = Zeile("dbo.tblTeleGPS", "TeleEinsatzID", e, "Zeitstempel", #2/3/2026 7:16:00 AM#, "X", 3010, "Y", 4010, "NKAbschnittID", abschnitt)
            geraet = Zeile("dbo.tblTeleGPSGeraet", "TeleGPSID", ende)
            ' The end point's sensor value is the group 5 child of the entry, looked up by its
            ' parent ID.
            Zeile("dbo.tblTeleSensorWert", "TeleGPSGeraetID", geraet, "TeleSensorID", 158, "SensorWert",
                  Wert("SELECT TeleKatalogID FROM dbo.tblTeleKatalog WHERE TeleKatalogParentID = @k AND TeleKatalogGruppeID = 5", "@k", Eintrag))
        End If
        ' Callers get the deployment and the damage point, not the end point.
        Return (e, g)
    End Function

    <Fact>
    Public Sub Einsatzmanager_Grid_und_Einsatzdaten_der_Auswahl()
        ' the Betrieb menu opens the page with the DBObjectID it switches on (OpenPage takes the ID's menu name)
        Using conn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), "", True)
            ' The module names for IDs 64 and 73 are read from Base.db in the test's base
            ' directory.
            Assert.Equal({"Telematik", "Streckenkontrolle"}, {SQLite.GetModulName(64, conn), SQLite.GetModulName(73, conn)})
        End Using
        Dim c = NeuerMandant()
        Dim t = Einsatz(c, Katalog("e" & c))
        ' The first row of grid 6 on page 64 must be this test's deployment.
        Assert.Equal(t.Einsatz, CLng(Abfrage(GridSource(6, 64)).Rows(0)("TeleEinsatzID")))
        ' Grid 21 on page 73 must count the one damage point of the deployment.
        Assert.Equal(1, CInt(Abfrage(GridSource(21, 73)).Rows(0)("Anz_Schadpunkte")))
        ' the deployments the user picked (MainPage_Einsatzmanager.LoadEinsatzdaten)
        Zeile("dbo.tmptblFlexiFilterIDUser", "UserID", lngActUserID, "FlexiFilterPK", t.Einsatz, "FlexiFilterModulID", 64)
        ' The join keeps only the user's picked deployments of this client, and GROUP BY reduces
        ' them to one row per deployment.
        Dim dt = Abfrage("Select vw_TeleEinsatzDaten.TeleEinsatzID, vw_TeleEinsatzDaten.Datum, vw_TeleEinsatzDaten.Kennzeichen, vw_TeleEinsatzDaten.Personal, vw_TeleEinsatzDaten.FUGID " &
                "FROM vw_TeleEinsatzDaten INNER JOIN tmptblFlexiFilterIDUser ON vw_TeleEinsatzDaten.TeleEinsatzID = tmptblFlexiFilterIDUser.FlexiFilterPK " &
                "WHERE (tmptblFlexiFilterIDUser.UserID = " & lngActUserID & ") AND vw_TeleEinsatzDaten.ClientID = " & c & " " &
                "GROUP BY vw_TeleEinsatzDaten.TeleEinsatzID, vw_TeleEinsatzDaten.Datum, vw_TeleEinsatzDaten.Kennzeichen, vw_TeleEinsatzDaten.Personal, vw_TeleEinsatzDaten.FUGID ORDER BY TeleEinsatzID")
        Assert.Equal({"B-TE " & c, "Muster Max"}, {CStr(dt.Rows(0)("Kennzeichen")), CStr(dt.Rows(0)("Personal"))})
    End Sub

    ''' <summary>The Schadenmanager's grid source (46) as GetFlexiTableSource gives it to the page's UC_Flexi: the damage
    ''' points of this and last year, and with "Jahresübergreifend" those of every year.</summary>
    <Fact>
    Public Sub Schadenmanager_dieses_und_letztes_Jahr_oder_jahresuebergreifend()
        Dim c = NeuerMandant()
        Dim k = Katalog("j" & c)
        ' Three deployments are made, for this year, last year and the year before, and the damage
        ' point of each is kept in that order.
        Dim Punkte = {0, 1, 2}.Select(Function(j)
                                          Dim t = Einsatz(c, k)
                                          ' The year is changed afterwards because Einsatz writes
                                          ' lngActYear.
                                          Abfrage("UPDATE dbo.tblTeleEinsatz SET [Year] = @y WHERE TeleEinsatzID = @e", "@y", lngActYear - j, "@e", t.Einsatz)
                                          Return t.Punkt
                                      End Function).ToArray()
        ' Page 169, its module name and a stub page are registered before GetFlexiTableSource(46,
        ' ...) is called.
        lngActDBObjectID = 169 : strActModul = "Schadenmanager"
        DicMainPages(169) = New Schadenmanager
        Dim Grid = Function(Alle As Boolean) Abfrage(GetFlexiTableSource(46, Alle)).AsEnumerable().Select(Function(r) CLng(r("TeleGPSID"))).OrderBy(Function(p) p)
        ' Without "Jahresübergreifend", only the points of this year and last year are listed.
        Assert.Equal(Punkte.Take(2), Grid(False))
        ' With it, the point from two years back is listed as well.
        Assert.Equal(Punkte, Grid(True))
        ' The stub is removed again.
        DicMainPages.Remove(169)
    End Sub

    ''' <summary>The Schadenmanager page (not compiled here) as GetFlexiTableSource reads it.</summary>
    Private Class Schadenmanager
        Public Function GetUC_Flexi() As UC_Flexi
            ' A page object that returns no UC_Flexi.
            Return Nothing
        End Function
    End Class

    ''' <summary>SubPage_Einsatzmanager_TeleBemerkung.SaveData: the batch with the value table for insert, update, and
    ''' the one with the ID table for delete.</summary>
    <Fact>
    Public Sub Einsatzbemerkung_anlegen_aendern_loeschen()
        Dim c = NeuerMandant()
        Dim e = Einsatz(c).Einsatz
        ' One value row is built for the given deployment and the column TeleEinsatzBemerkungen;
        ' the insert and the update both use it with a different @bemerkung.
        Const Werte As String = "DECLARE @values dbo.tblt_tele_ValuesEinsatzBemerkungen;
                INSERT INTO @values (teleEinsatzId, einsatzBemerkungenColumnName, einsatzBemerkungenValue)
                VALUES (@teleEinsatzId, 'TeleEinsatzBemerkungen', @bemerkung);"
        ' The remark "Glätte" is inserted with @throwError = 1.
        Abfrage(Werte & " EXEC dbo.tele_insert_EinsatzBemerkungen @bemerkValuesToInsert = @values, @userId = @userId, @throwError = 1;",
                "@teleEinsatzId", e, "@bemerkung", "Glätte", "@userId", lngActUserID)
        ' The same deployment's remark is then overwritten.
        Abfrage(Werte & " EXEC dbo.tele_update_EinsatzBemerkungen @bemerkValuesToUpdate = @values, @userId = @userId, @throwError = 1;",
                "@teleEinsatzId", e, "@bemerkung", "Glätte am Morgen", "@userId", lngActUserID)
        Assert.Equal("Glätte am Morgen", Wert("SELECT TeleEinsatzBemerkungen FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID=@EinsatzID", "@EinsatzID", e))
        ' The delete takes a table of deployment IDs instead of the value table.
        Abfrage("DECLARE @idsToDelete dbo.tblt_teleEinsatzIds; INSERT INTO @idsToDelete (TeleEinsatzID) VALUES (@teleEinsatzId);
                 EXEC dbo.tele_delete_EinsatzBemerkungen @bemerkIdsToDelete = @idsToDelete, @userId = @userId, @throwError = 1;",
                "@teleEinsatzId", e, "@userId", lngActUserID)
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID = @e", "@e", e)))
    End Sub

    <Fact>
    Public Sub Schadpunkt_mit_Katalogpfad_Bemerkung_und_Auftrag()
        Dim c = NeuerMandant()
        Dim t = Einsatz(c, Katalog("s" & c))
        ' Grid 46 of the Schadenmanager must show the damage point with the names of its level 0
        ' and level 5 entries.
        Dim grid = Abfrage(GridSource(46, 169))
        Assert.Equal({CStr(t.Punkt), "L0s" & c, "L5s" & c}, {CStr(grid.Rows(0)("TeleGPSID")), CStr(grid.Rows(0)("Gruppe0")), CStr(grid.Rows(0)("Gruppe5"))})

        ' SubPage_Einsatzmanager_ChangeErgaenzungen, opened with the damage's end point (the view's BisTeleGPSID) as the
        ' Schadenmanager opens it: two Ergänzungen, both in the remark read back as GetOldErgaenzung does
        Dim Bis = Wert("SELECT BisTeleGPSID FROM vw_TeleSchaeden WHERE TeleGPSID = @p", "@p", t.Punkt)
        ' The end point is a different GPS row from the damage point.
        Assert.NotEqual(t.Punkt, CLng(Bis))
        ' Both supplements go through the end point.
        For Each Ergaenzung In {"Schlagloch tief", "Rand abgebrochen"}
            Abfrage("EXEC [dbo].[Create_Streck_Bemerkungen] @BisTeleGPSID = @BisTeleGPSID, @Bemerkung = @Bemerkung, @intUserID = @intUserID",
                    "@BisTeleGPSID", Bis, "@Bemerkung", Ergaenzung, "@intUserID", lngActUserID)
        Next
        ' Both supplements must be read back in the order they were added, joined by a space.
        Assert.Equal("Schlagloch tief Rand abgebrochen", Wert("SELECT TeleBemerkung FROM vw_TeleSchaeden where TeleGPSID=@TeleGPSID", "@TeleGPSID", t.Punkt))

        ' the order of the damage point (CreateAuftrag's row) and Auftrag_SK_Update after it
        Zeile("dbo.tblFieldValue", "Group", "Auftragsstatus", "ClientID", c, "FieldIdentity", 6, "FieldValue", "offen")
        ' The order refers to the damage point through TeleEinsatzID and starts with X and Y at 0.
        Dim a = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Schaden", "Status", 6, "TeleEinsatzID", t.Punkt, "X", 0, "Y", 0)
        ' After the update, the order must hold the point's coordinates (3000, 4000) and its
        ' section name as StraßenID.
        Abfrage("EXECUTE Auftrag_SK_Update @intClientID = @ClientID", "@ClientID", c)
        Dim r = Abfrage("SELECT X, Y, StraßenID FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @a", "@a", a).Rows(0)
        Assert.Equal({"3000", "4000", "K12-" & c}, {CStr(r(0)), CStr(r(1)), CStr(r(2))})
        ' The view is read from last year on and for this client only.
        Dim s = Abfrage("select TeleEinsatzID, TeleGPSID, BisTeleGPSID, AuftragsErinnID, AuftrStatus,TeleBemerkung, VonSchadenZeit,BisSchadenZeit,SchadpunktFehlerhaft, Gruppe0, Gruppe1, Gruppe2, Gruppe3, Gruppe4, Gruppe5 
        FROM vw_TeleSchaeden WHERE [year]>=@Year AND ClientID = " & c & " ORDER BY TeleGPSID", "@Year", lngActYear - 1).Rows(0)
        ' The view must link the order, show its status text and report SchadpunktFehlerhaft as 0.
        Assert.Equal({CStr(a), "offen", "0"}, {CStr(s("AuftragsErinnID")), CStr(s("AuftrStatus")), CStr(s("SchadpunktFehlerhaft"))})
    End Sub

    <Fact>
    Public Sub Fahrzeugortung_Strassen_und_Touren()
        Dim c = NeuerMandant()
        Einsatz(c)
        ' Vehicle tracking grid 12 on page 65.
        Dim track = Abfrage(GridSource(12, 65))
        Assert.Equal("B-TE " & c, CStr(track.Rows(0)("Kennzeichen")))
        ' The date window runs from 2/3/2026 up to, but not including, 2/4/2026, which takes in
        ' the 7:15 point.
        Dim punkte = Abfrage("SELECT TeleTrackingID, Zeit, x, y, KMh, Höhe, Kennzeichen, FuGID, TeleEinsatzTypID, [NK-Abschnitt], Zusatzinfo, Einsatztyp
            FROM vw_TeleTracking WHERE Datum >= @Datum AND Datum < @DatumBis AND ClientID = @ClientID ORDER BY FuGID, Zeit",
            "@Datum", #2/3/2026#, "@DatumBis", #2/4/2026#, "@ClientID", c)
        Assert.Equal({"K12-" & c, "Streuen"}, {CStr(punkte.Rows(0)("NK-Abschnitt")), CStr(punkte.Rows(0)("Einsatztyp"))})

        ' Grid 23 on the Straßenzuweisung page lists the client's section.
        Assert.Equal("K12-" & c, CStr(Abfrage(GridSource(23, 79)).Rows(0)("Abschnitt")))
        Dim tour = Zeile("dbo.tblWDTouren", "ClientID", c, "TourNr", 1, "TourName", "Nord")
        ' The section is added to tour "Nord" at position 1.
        Zeile("dbo.tblWDTourenStrecken", "TourID", tour, "Abschnitt", "K12-" & c, "Sorting", 1)
        ' Tour grid 29 on page 98 must show the tour together with its section.
        Assert.Equal({"Nord", "K12-" & c}, {CStr(Abfrage(GridSource(29, 98)).Rows(0)("TourName")), CStr(Abfrage(GridSource(29, 98)).Rows(0)("Abschnitt"))})
    End Sub

    ''' <summary>MainPage_Schadkatalog's own insert, rename, copy and delete (Stramot_* with their value tables) and the
    ''' check for entries that end above level 5.</summary>
    <Fact>
    Public Sub Schadkatalog_bearbeiten()
        Dim p As New MainPage_Schadkatalog
        ' "Fahrbahn" is saved at level 0 with parent -1 as a root entry, and the returned ID must
        ' be positive.
        Dim wurzel = CLng(Rufe(p, "SQL_Save", "1200", 0L, -1L, "Fahrbahn"))
        Assert.True(wurzel > 0)
        ' "Riss" is saved as a level 1 child of the root.
        Dim kind = CLng(Rufe(p, "SQL_Save", "1200", 1L, wurzel, "Riss"))
        ' SQL_Update returns the ID of the renamed entry.
        Assert.Equal(kind, CLng(Rufe(p, "SQL_Update", kind, "Längsriss", "")))
        Assert.Equal("Längsriss", Wert("SELECT Name FROM dbo.tblTeleKatalog WHERE TeleKatalogID = @k", "@k", kind))
        ' The copy reports 1, and the root then has two children.
        Assert.Equal(1L, CLng(Rufe(p, "SQL_Copy", kind)))
        Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM dbo.tblTeleKatalog WHERE TeleKatalogParentID = @w", "@w", wurzel)))

        ' The child ends at level 1, below level 5, so it must be listed as incomplete.
        Dim offen = Abfrage("EXEC Stramot_getIncompleteKatalogEntries @maxRank = 5, @validForDate = @d", "@d", Today)
        Assert.Contains(kind, offen.Rows.Cast(Of DataRow).Select(Function(r) CLng(r("TeleKatalogID"))))

        ' Deleting the root reports 1 and must also remove its children.
        Assert.Equal(1L, CLng(Rufe(p, "SQL_Delete", wurzel)))
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.tblTeleKatalog WHERE TeleKatalogID = @w OR TeleKatalogParentID = @w", "@w", wurzel)))
    End Sub

    <Fact>
    Public Sub Schadkatalog_Hauptgruppen_gueltig_am_Tag()
        NeuerMandant()
        ' This root has been valid since yesterday.
        Dim wurzel = Zeile("dbo.tblTeleKatalog", "TeleKatalogParentID", -1, "TeleKatalogGruppeID", 0, "Name", "Bankett " & lngActClientID, "GueltigAb", Today.AddDays(-1))
        ' This root becomes valid only in 30 days.
        Zeile("dbo.tblTeleKatalog", "TeleKatalogParentID", -1, "TeleKatalogGruppeID", 0, "Name", "künftig " & lngActClientID, "GueltigAb", Today.AddDays(30))
        Dim p As New MainPage_Schadkatalog
        Dim cbo As New ComboBox
        ' The page's private cboMainGroup field is replaced with a fresh ComboBox through
        ' reflection, so its items can be read afterwards.
        GetType(MainPage_Schadkatalog).GetField("cboMainGroup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(p, cbo)
        Using conn = Verbindung()
            p.SetComboboxen(conn)
        End Using
        ' The combo's items are data rows, and their Name column is collected.
        Dim namen = cbo.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToList
        Assert.Contains("Bankett " & lngActClientID, namen)
        ' An entry that is valid only in the future must not be offered as a main group today.
        Assert.DoesNotContain("künftig " & lngActClientID, namen)
    End Sub
End Class
