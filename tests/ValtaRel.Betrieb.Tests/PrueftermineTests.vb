' Prüftermine (132) through the page's own booking functions (MainPage_Prueftermine.Pruefungen/.Validierung compiled here):
' Prueftermine_Buchung for new, change, delete and done-with-next-date, the findings of
' Prueftermine_Buchung_Parameter_Validation, the grid (source 40), and the statements of the history and
' maintenance windows.
<Collection("Betrieb")>
Public Class PrueftermineTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
        ' No canned answers for the input window unless a test sets them, as the Fortschreiben
        ' test does.
        lstInputWindow = Nothing
    End Sub

    Private Function Seite() As MainPage_Prueftermine
        Dim p As New MainPage_Prueftermine
        ' Each page gets its own empty DataGrid as DGFlexi.
        p.MainPagePropertys.DGFlexi = New System.Windows.Controls.DataGrid
        Return p
    End Function

    ''' <summary>
    ''' Defaults: a two-year interval and no KMService (DBNull).
    ''' </summary>
    Private Function Pruefart(c As Long, Optional alle As Integer = 2, Optional KM As Object = Nothing) As Long
        Return Zeile("dbo.[tblPrüfarten]", "ClientID", c, "Prüfart", "HU", "alle", alle, "KMService", If(KM, DBNull.Value))
    End Function

    Private Shared Function Neu(p As MainPage_Prueftermine, Termin As Date, Kfz As String, PruefID As Long) As List(Of String)
        ' Passes the date as an SQL date string and the vehicle, Prüfart and note by position. The
        ' result holds the new ID at index 0 and the message at index 1.
        Return Rufe(p, "Prüfung_Insert", 0, 0, 1, Functions.FormatDateToSQLDate(Termin), Kfz, CInt(PruefID), "", "", "Notiz")
    End Function

    <Fact>
    Public Sub Neuer_Termin_erscheint_offen_mit_Warnung()
        Dim c = NeuerMandant()
        Dim pid = Pruefart(c)
        Dim r = Neu(Seite(), Today.AddDays(10), "B-PT 1", pid)
        Assert.Equal("Prüftermin angelegt", r(1))
        Dim dt = Abfrage(GridSource(40, 132))
        Assert.Equal(1, dt.Rows.Count)
        ' Ten days ahead, the new appointment shows as open with the warning "fällig in 10 Tagen".
        Assert.Equal({r(0), "offen", "fällig in 10 Tagen"}, {CStr(dt.Rows(0)("PrüfTerminID")), CStr(dt.Rows(0)("Prüfstatus")), CStr(dt.Rows(0)("Warnung"))})
    End Sub

    <Fact>
    Public Sub Pruefung_vor_dem_Speichern_meldet_Fehlendes_und_Doppeltes()
        Dim c = NeuerMandant()
        Dim pid = Pruefart(c)
        Dim p = Seite()
        ' An empty vehicle gives finding "1" with its message.
        Dim f As List(Of String) = p.ValidateBeforeSave(0, True, 1, 0, "", "20260301", CInt(pid), "", "", "")
        Assert.Equal({"1", "Bitte wählen Sie ein Fahrzeug/Gerät."}, f)
        Neu(p, #3/1/2026#, "B-PT 2", pid)
        ' The same vehicle and Prüfart again, even at another date, gives finding "4".
        f = p.ValidateBeforeSave(0, True, 1, 0, "B-PT 2", "20260601", CInt(pid), "", "", "")
        Assert.Equal("4", f(0))
        ' A different vehicle passes with no findings.
        Assert.Empty(p.ValidateBeforeSave(0, True, 1, 0, "B-PT 3", "20260601", CInt(pid), "", "", ""))
    End Sub

    <Fact>
    Public Sub Aendern_und_Loeschen()
        Dim c = NeuerMandant()
        Dim pid = Pruefart(c)
        Dim p = Seite()
        Dim id = CInt(Neu(p, #3/1/2026#, "B-PT 4", pid)(0))
        Dim r As List(Of String) = p.Prüfung_Update(1, id, 1, "20260401", "B-PT 4", CInt(pid), "", "", "geändert")
        Assert.Equal(CStr(id), r(0))
        ' The new date 20260401 is stored in nächsterPrüftermin as MMyy, "0426".
        Assert.Equal("0426", Wert("SELECT nächsterPrüftermin FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", id))
        ' An unknown appointment ID returns "-99" at index 0.
        Assert.Equal("-99", p.Prüfung_Update(1, 999999, 1, "20260401", "B-PT 4", CInt(pid), "", "", "")(0))

        ' Deleting returns "0" and the message, and the row is gone.
        r = Rufe(p, "Prüfung_Delete", 2, id)
        Assert.Equal({"0", "Prüftermin gelöscht"}, r)
        Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", id)))
    End Sub

    <Fact>
    Public Sub Fortschreiben_erledigt_und_legt_den_naechsten_Termin_an()
        Dim c = NeuerMandant()
        Dim pid = Pruefart(c, 2, 15000)
        Dim p = Seite()
        Dim id = CInt(Neu(p, #3/1/2026#, "B-PT 5", pid)(0))
        ' For this appointment the procedure returns 0 in its first column and the Prüfart's 15000
        ' KMService in its second.
        Dim info = Abfrage("EXEC dbo.Prueftermine_Buchung_getNeededFortschreibenInfo @intPrüfTerminID = @PruefTerminID", "@PruefTerminID", id)
        Assert.Equal({0, 15000}, {CInt(info.Rows(0)(0)), CInt(info.Rows(0)(1))})

        ' The input window's answers in order: who did it, the done date, an empty entry and the
        ' km reading.
        lstInputWindow = New List(Of String) From {"4711", "2026-03-15", "", "120000"}
        Dim r As List(Of String) = p.Prüfung_Fortschreiben(3, id, 2, "20260301", "B-PT 5", CInt(pid), "", "", "")
        Assert.Equal("Prüftermin fortgeschrieben", r(1))
        Dim alt = Abfrage("SELECT PrüfStatusID, ErledigtVon, KM FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", id).Rows(0)
        ' The old appointment becomes status 2 with the done-by person and the km reading.
        Assert.Equal({"2", "4711", "120000"}, {CStr(alt(0)), CStr(alt(1)), CStr(alt(2))})
        ' The next appointment is the done date plus the two-year interval, not the old
        ' appointment's date plus two years.
        Assert.Equal(#3/15/2028#, CDate(Wert("SELECT PrüfTermin FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @id", "@id", CInt(r(0)))))
    End Sub

    <Fact>
    Public Sub Wartungen_nach_Kilometern_ohne_Kilometerstand()
        Dim c = NeuerMandant()
        ' B-PT 6 has a km reading; B-PT 7 has none.
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", Today.Year, "Kennzeichen", "B-PT 6", "aktKMStand", 100000)
        Zeile("dbo.[tblFahrzeugeundGeräte]", "ClientID", c, "Year", Today.Year, "Kennzeichen", "B-PT 7")
        Dim pid = Pruefart(c, 1, 15000)
        Zeile("dbo.[tblFahrzeugPrüfTermine]", "ClientID", c, "Kennzeichen", "B-PT 6", "PrüfID", pid, "KM", 110000)
        Zeile("dbo.[tblFahrzeugPrüfTermine]", "ClientID", c, "Kennzeichen", "B-PT 7", "PrüfID", pid, "KM", 50000)
        ' The procedure writes into a temp table shaped by the table type, which is read back with
        ' missing data sorted first.
        Dim dt = Abfrage("DECLARE @equipWithoutMaintDataResultType AS dbo.tblt_Prueftermine_getUnresolvedMaintenenceEntriesResult;
                IF OBJECT_ID('tempdb..#Prueftermine_getUnresolvedMaintenenceEntriesResults') IS NOT NULL DROP TABLE #Prueftermine_getUnresolvedMaintenenceEntriesResults;
                SELECT 	* INTO #Prueftermine_getUnresolvedMaintenenceEntriesResults FROM @equipWithoutMaintDataResultType;
                EXEC Prueftermine_getUnresolvedMaintenenceEntries @intClientID = @ClientID, @intBetriebsID = @BetriebsID;
                SELECT * FROM #Prueftermine_getUnresolvedMaintenenceEntriesResults ORDER BY	dataMissing desc, KMBisTermin,BetrStdBisTermin, Kennzeichen",
                "@ClientID", c, "@BetriebsID", DBNull.Value)
        Assert.Equal({"B-PT 7", "B-PT 6"}, dt.Rows.Cast(Of DataRow).Select(Function(x) CStr(x("Kennzeichen"))))
        Assert.Equal({True, False}, dt.Rows.Cast(Of DataRow).Select(Function(x) CBool(x("dataMissing"))))
        ' B-PT 6 is due at 110000 km with 100000 km on the clock, leaving 10000 km.
        Assert.Equal(10000, CInt(dt.Rows(1)("KMBisTermin")))
    End Sub
End Class
