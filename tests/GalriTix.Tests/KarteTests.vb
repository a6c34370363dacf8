' The map's handlers against the SQL Server stand-in, on the rows of KartenDaten after 006's start. Where the handler
' is WPF code (the layer tree, the POI info flyout, the drive replay, the tracking flyout, Page_GMap's drawing and
' editing, Page_Media), the statements it sends are run as it builds them; ModThreads' overlay loads run as they are.
Public Class KarteTests
    Implements IClassFixture(Of KartenFixture)

    ''' <summary>
    ''' Taken from the class fixture, so every test of this class works on the same object, and rows
    ''' one test leaves behind are seen by the next.
    ''' </summary>
    Private ReadOnly D As KartenDaten

    Public Sub New(Fixture As KartenFixture)
        D = Fixture.D
        ' xUnit builds a new instance of the class for each test, so this call repeats before
        ' every test while the fixture itself is built once.
        D.Aktivieren()
    End Sub

    <Fact>
    Public Sub Ebenenbaum_listet_zeichnet_und_loescht_Ebenen()
        ' LoadKarteninfos: the layers checked by ValtaRel's open request, then the layers of the client (own or public).
        D.Sql("INSERT INTO tblGISShellParameter (Parameter, [Values], [User], ClientID, Timestamp) VALUES ('GalriTix_Open', @p0, @p1, @p2, GETDATE())", "Baum|Bänke", D.Benutzer, D.ClientID)
        ' The client filter is concatenated from lngActClientID, not passed as a parameter, so it
        ' follows whatever client is current when the string is built. The Values column holds the
        ' checked layer titles separated by "|".
        Dim Offen = D.Tabelle("SELECT Parameter, [Values], [User], ClientID
            FROM tblGISShellParameter
            WHERE ([User] = @p0) AND (ClientID = " & lngActClientID & ") AND (Parameter = 'GalriTix_Open')", D.Benutzer)
        Assert.Equal("Baum|Bänke", Offen.Rows(0)(1))
        ' AND binds tighter than OR in the HAVING clause. A row passes if its title contains the
        ' search text for this client and it is either the user's own row or a public one.
        ' Grouping on all listed columns collapses duplicate map rows into one per layer, and MAX
        ' picks a single colour among them.
        Dim Ebenen = D.Tabelle("SELECT Modul, Title, ClientID, MarkerArt, MAX(DISTINCT MarkerColor) AS Expr2, Modul AS Expr1
        FROM tblGISKartenInfos
        GROUP BY Modul, Title, ClientID, MarkerArt, [User], State
        HAVING (Title  Like '%' + @p0 + '%') AND (ClientID = " & lngActClientID & ") AND ([User] = @p1) OR (Title  Like '%' + @p0 + '%') AND (ClientID = " & lngActClientID & ") AND (State = 'public')
        ORDER BY Modul, Title", "ba", D.Benutzer)
        ' Each row is compared as "Modul|Title", so both the module and the title of the single
        ' match are checked at once.
        Assert.Equal({"Kataster|Baum"}, Ebenen.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "|" & CStr(r(1))))

        ' Checking a layer builds its overlay (Thread_LoadPOIs): the Kataster object, the own POI, the TelePOI's line.
        ' 006 runs in German: the "." of the stored coordinates is swapped for "," before CDbl.
        lstActOverlay.Clear()
        ' The thread's culture is swapped only around the overlay loads. The Finally block
        ' restores it even when a load throws, so later tests on this thread keep their own number
        ' formatting.
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            For Each Titel In {"Baum", "Bänke", "TelePOI"}
                Thread_LoadPOIs(Titel)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Kultur
        End Try
        ' The overlays sit in the order of the Thread_LoadPOIs calls, and each Id is "Karteninfo_"
        ' followed by the layer title.
        Dim Overlays = lstActOverlay.Cast(Of Esri.ArcGISRuntime.UI.GraphicsOverlay).ToList()
        Assert.Equal({"Karteninfo_Baum", "Karteninfo_Bänke", "Karteninfo_TelePOI"}, Overlays.Select(Function(o) o.Id))
        Assert.All(Overlays, Sub(o) Assert.NotEmpty(o.Graphics))
        ' Index 1 is the Bänke overlay. Its first graphic's point must carry the stored
        ' coordinates as X 13.45 and Y 52.55, which fails if the decimal point was parsed under
        ' the wrong culture.
        Dim Bank = DirectCast(Overlays(1).Graphics(0).Geometry, Esri.ArcGISRuntime.Geometry.MapPoint)
        Assert.Equal({13.45, 52.55}, {Bank.X, Bank.Y})

        ' The layer's context menu "löschen" (ModFunctions.ProxyContextMenu ActionContextMenu, its statement read from
        ' the file) deletes the rows the entry lists: not another user's private row or another client's row of that title.
        Dim Karte = "INSERT INTO tblGISKartenInfos (ClientID, [User], [State], Title, Modul) VALUES (@p0, @p1, @p2, 'Baum', 'Kataster')"
        ' Two rows that the delete must spare: another user's private row of the same client, and
        ' this user's public row under the next client ID.
        D.Sql(Karte, D.ClientID, "Kollege", "private")
        D.Sql(Karte, D.ClientID + 1, D.Benutzer, "public")
        ' The delete statement is read from ModFunctions.ProxyContextMenu.vb beside the test
        ' assembly. CodeBase is a file URI, and LocalPath turns it into a directory path. The
        ' statement runs on the shared conn_SQL with the three parameters it expects.
        Using cmd As New SqlClient.SqlCommand(Anweisung(Path.Combine(Path.GetDirectoryName(New Uri(GetType(KarteTests).Assembly.CodeBase).LocalPath), "ModFunctions.ProxyContextMenu.vb"), "WHERE Title=@Title"), conn_SQL)
            cmd.Parameters.AddWithValue("@Title", "Baum")
            cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
            cmd.Parameters.AddWithValue("@User", Environment.UserName)
            ' Exactly one row may go: the current user's own Baum row of this client.
            Assert.Equal(1, cmd.ExecuteNonQuery())
        End Using
        ' Both inserted rows must remain, so the count of Baum rows is 2.
        Assert.Equal(2, CInt(D.Sql("SELECT COUNT(*) FROM tblGISKartenInfos WHERE Title = 'Baum'")))
        ' Removes every Baum row so that later tests of the shared fixture start without this
        ' layer.
        D.Sql("DELETE FROM tblGISKartenInfos WHERE Title = 'Baum'")
    End Sub

    ''' <summary>
    ''' Each query here is run as the POI info builds it, against the fixture's object, TelePOI and
    ''' first deployment.
    ''' </summary>
    <Fact>
    Public Sub PoiInfo_liest_Kataster_TelePOI_Sensoren_und_Statistik()
        ' LoadPoiInfo, Kataster: photo count, then the field values of the object's standard (tblFieldSettings of the start).
        Assert.Equal(1, CInt(D.Sql("SELECT COUNT(tblObjectPhoto.ObjectPhotoID) AS Expr1
                FROM tblObject INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID INNER JOIN tblObjectPhoto ON tblObjectKontrolle.ObjectKontrollID = tblObjectPhoto.ObjectKontrollID
                WHERE (tblObject.ObjectID = @p0)", D.ObjectID)))
        ' The nested Replace turns @ObjectID into @p0 and @StandardID into @p1 so that D.Tabelle's
        ' positional arguments fill them. @ObjectID occurs several times and gets the same value
        ' each time.
        Dim Felder = D.Tabelle(Replace(Replace("SELECT tblFieldSettings.ObjectKontrollFieldID, tblFieldSettings.Type, tblFieldSettings.LabelCaption, tblFieldSettings.FieldName, Schaden.Generation, Schaden.Value, Schaden.isActual, tblFieldSettings.KatasterKategorie, tblFieldSettings.DefaultValue, Schaden.ActualGeneration, tblFieldSettings.ObjectGroup     FROM tblFieldSettings LEFT JOIN (SELECT tblObjectKontrolle.Generation, tblObject.ActualGeneration, SchadFields.Value, SchadFields.isActual, SchadFields.ObjectKontrollFieldID     
            FROM tblObject INNER JOIN (tblObjectKontrolle LEFT JOIN (SELECT tblObjectKontrollRelation.isActual, tblObjectKontrollDetail.Value, tblObjectKontrollDetail.ObjectKontrollFieldID, tblObjectKontrolle.ObjectKontrollID
            FROM (tblObjectKontrollRelation INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID) INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID 
            WHERE (((tblObjectKontrolle.ObjectID)=@ObjectID AND ((tblObjectKontrollRelation.isActual)=1)))) AS SchadFields ON tblObjectKontrolle.ObjectKontrollID = SchadFields.ObjectKontrollID) ON tblObject.ObjectID = tblObjectKontrolle.ObjectID
            WHERE (((tblObjectKontrolle.ObjectID)=@ObjectID) AND ((tblObject.ObjectID)=@ObjectID)))  AS Schaden ON tblFieldSettings.ObjectKontrollFieldID = Schaden.ObjectKontrollFieldID   
            WHERE (((tblFieldSettings.ObjectKatasterStandardID)=@StandardID) AND ((tblFieldSettings.ClientID)=" & CStr(lngActClientID) & "))
            ORDER BY tblFieldSettings.TabIndex, tblFieldSettings.ObjectKontrollFieldID, Schaden.Generation DESC , tblFieldSettings.KatasterKategorie", "@ObjectID", "@p0"), "@StandardID", "@p1"), D.ObjectID, 3)
        ' Row 0 comes first in TabIndex order. Column 2 is LabelCaption and column 5 is the
        ' current value from the damage subquery.
        Assert.Equal({"Zustand", "gut"}, {Felder.Rows(0)(2), Felder.Rows(0)(5)})

        ' TelePOI: its assigned place through 003.
        Assert.Equal("Markt", cyneren.base.SQL.GetSingleStringFromSQL("SELECT Abschnitt
                FROM vw_TeleAbschnitt
                WHERE (Schnitt = " & D.TelePOIID & ") AND (Zugewiesen = 1)", conn_SQL, 0))

        ' Telematik point (LoadTelePoiInfo): sensor rows of the point; a damage point's catalogue row.
        Dim Sensor = D.Tabelle("SELECT Kennzeichen,Gerätegruppe, Beschreibung, SensorWert, Einheit, Umrechnung
            FROM vw_TeleEinsatzPunktSensorDaten
            WHERE TeleEinsatzID=" & D.Einsatz1 & " and TeleGPSID In (@p0)", "1")
        ' Numeric columns are turned into strings with CStr, so the check does not depend on their
        ' SQL types.
        Assert.Equal({"B-GT 1", "Streumenge", "20", "g/m²", "1"}, {Sensor.Rows(0)(0), Sensor.Rows(0)(2), CStr(Sensor.Rows(0)(3)), Sensor.Rows(0)(4), CStr(Sensor.Rows(0)(5))})
        ' The fixture's first deployment has no damage point with a catalogue entry, so the query
        ' must return no rows at all.
        Assert.Empty(D.Tabelle("SELECT TOP 1 tblTeleGPSGeraet.TeleGPSID, tblTeleKatalog.Kurzname, Bemerk.TeleBemerkung
            FROM ((tblTeleGPSGeraet LEFT JOIN (SELECT tblTeleGPSGeraet.TeleGPSID, tblTeleBemerkungen.TeleBemerkung 
            FROM ((tblTeleGPSGeraet INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleGPS ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID) INNER JOIN tblTeleBemerkungen ON tblTeleSensorWert.SensorWert = tblTeleBemerkungen.TeleBemerkID 
            WHERE (((tblTeleSensorWert.TeleSensorID)=159) AND ((tblTeleGPS.TeleEinsatzID)= @p0)))  AS Bemerk ON tblTeleGPSGeraet.TeleGPSID = Bemerk.TeleGPSID) INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID) INNER JOIN tblTeleKatalog ON tblTeleSensorWert.SensorWert = tblTeleKatalog.TeleKatalogID
            WHERE (((tblTeleGPSGeraet.TeleGPSID)>0) AND ((tblTeleSensorWert.TeleSensorID)=158) AND ((tblTeleKatalog.TeleKatalogGruppeID)=5))
            ORDER BY tblTeleGPSGeraet.TeleGPSID", D.Einsatz1).Rows)

        ' Pie charts (ModFunctions.Statistik): the Einsatz's version, its hours and kilometres per type.
        Assert.Equal(2, CInt(D.Sql("SELECT TeleVersionID
                FROM tblTeleEinsatz
                WHERE (TeleEinsatzID = @p0)", D.Einsatz1)))
        ' The filter on the deployment sits in HAVING, after the grouping by deployment and type,
        ' so only that deployment's per-type sums remain.
        Dim Stunden = D.Tabelle("SELECT vw_TeleStatistik.EinsatzTyp, Sum(vw_TeleStatistik.Std) AS SummevonStd
                FROM vw_TeleStatistik
                GROUP BY vw_TeleStatistik.TeleEinsatzID, vw_TeleStatistik.EinsatzTyp
                HAVING (((vw_TeleStatistik.TeleEinsatzID) = (@p0)))", D.Einsatz1)
        ' One type, Streuen, with a total of 1 hour.
        Assert.Equal({"Streuen", "1"}, {Stunden.Rows(0)(0), CStr(Stunden.Rows(0)(1))})
        Dim Kilometer = D.Tabelle("SELECT vw_TeleStatistik.EinsatzTyp, Sum(vw_TeleStatistik.km) AS Summevonkm
                FROM vw_TeleStatistik
                GROUP BY vw_TeleStatistik.TeleEinsatzID, vw_TeleStatistik.EinsatzTyp
                HAVING (((vw_TeleStatistik.TeleEinsatzID) = (@p0)))", D.Einsatz1)
        ' The sum is formatted with the invariant culture, so "12.5" does not turn into "12,5"
        ' when a thread runs under German settings.
        Assert.Equal("12.5", CDbl(Kilometer.Rows(0)(1)).ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub Wiedergabe_liest_die_Punkte_des_Einsatzes_in_Zeitfolge()
        ' Points are sorted by time stamp; the replay walks them in this order.
        Dim Punkte = D.Tabelle("SELECT tblTeleGPS.TeleGPSID, tblTeleGPS.X, tblTeleGPS.Y, tblTeleGPS.Zeitstempel
        FROM tblTeleGPS
        WHERE (((tblTeleGPS.TeleEinsatzID)=" & CStr(D.Einsatz1) & "))
        ORDER BY tblTeleGPS.Zeitstempel")
        ' Two points, at 08:00 and 09:00 today, in ascending order.
        Assert.Equal({Date.Today.AddHours(8), Date.Today.AddHours(9)}, Punkte.Rows.Cast(Of DataRow).Select(Function(r) CDate(r(3))))
        ' Column 2 is the stored Y value, read back as a Long.
        Assert.Equal(80400000L, CLng(Punkte.Rows(0)(2)))
    End Sub

    ''' <summary>
    ''' Tracking is checked for yesterday, which is when the fixture's tracking rows lie.
    ''' </summary>
    <Fact>
    Public Sub Fahrzeugortung_liest_Fahrzeuge_Tagesgrenzen_und_Positionen()
        ' The tracking flyout's date (dd.mm.yyyy, compared with CONVERT style 104), then per vehicle.
        Dim Datum = Date.Today.AddDays(-1).ToString("dd.MM.yyyy")
        ' CONVERT style 104 writes a date as dd.mm.yyyy, the same text as Datum. In the .NET
        ' format string "." is a literal, so the match does not depend on the culture's date
        ' separator.
        Dim Fahrzeuge = D.Tabelle("SELECT tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID
        FROM tblFahrzeugeundGeräte INNER JOIN tblTeleTracking ON tblFahrzeugeundGeräte.FuGID = tblTeleTracking.FuGID
        WHERE (tblTeleTracking.ClientID = " & lngActClientID & ") AND (CONVERT(varchar, tblTeleTracking.Zeitstempel, 104) = @p0)
        GROUP BY tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID
        ORDER BY tblFahrzeugeundGeräte.Kennzeichen", Datum)
        ' Single() fails if more than one vehicle tracked that day.
        Assert.Equal("B-GT 1", Fahrzeuge.Rows.Cast(Of DataRow).Single()(0))
        Dim lngFuGID = CLng(Fahrzeuge.Rows(0)(1))
        ' The query runs ascending for the day's first time and descending for its last. Both must
        ' be 07:00 yesterday, so the vehicle's first and last time of that day coincide.
        For Each Richtung In {"", " DESC"}
            Assert.Equal(Date.Today.AddDays(-1).AddHours(7), CDate(D.Sql("SELECT TOP 1(tblTeleTracking.Zeitstempel) AS ErsterWertvonZeitstempel
            FROM tblTeleTracking
            GROUP BY [zeitstempel], tblTeleTracking.FuGID
            HAVING(((Convert(varchar, [zeitstempel], 104)) = @p0) AND ((tblTeleTracking.FuGID)=" & lngFuGID & "))
            ORDER BY tblTeleTracking.Zeitstempel" & Richtung, Datum)))
        Next
        ' Grouping on every selected column removes duplicate rows the joins could produce, and
        ' HAVING keeps only the chosen vehicle.
        Dim Positionen = D.Tabelle("SELECT tblTeleTracking.TeleTrackingID, tblTeleTracking.Zeitstempel, tblTeleTracking.X, tblTeleTracking.Y, tblTeleTracking.Geschwindigkeit, tblTeleTracking.Hoehe, tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID,
            tblTeleTracking.TeleEinsatzTypID, tblTeleTracking.StrassenID, tblTeleTrackingGeraet.Zusatzinfo, tblTeleEinsatzTypStatic.EinsatzTyp
            FROM tblFahrzeugeundGeräte INNER JOIN tblTeleTracking ON tblFahrzeugeundGeräte.FuGID = tblTeleTracking.FuGID INNER JOIN tblTeleTrackingGeraet ON tblTeleTracking.TeleTrackingID = tblTeleTrackingGeraet.TeleTrackingID INNER JOIN tblTeleEinsatzTypStatic ON tblTeleTracking.TeleEinsatzTypID = tblTeleEinsatzTypStatic.TeleEinsatzTyp
            WHERE (tblTeleTracking.ClientID = " & lngActClientID & ") AND (CONVERT(varchar, tblTeleTracking.Zeitstempel, 104) = @p0)
            GROUP BY tblTeleTracking.TeleTrackingID, tblFahrzeugeundGeräte.Kennzeichen, tblTeleTracking.FuGID, tblTeleTracking.Zeitstempel, tblTeleTracking.X, tblTeleTracking.Y, tblTeleTracking.Geschwindigkeit, tblTeleTracking.Hoehe, tblTeleTracking.TeleEinsatzTypID, tblTeleTracking.StrassenID, tblTeleTrackingGeraet.Zusatzinfo, tblTeleEinsatzTypStatic.EinsatzTyp
            HAVING (tblTeleTracking.FuGID = " & lngFuGID & ")
            ORDER BY tblTeleTracking.Zeitstempel", Datum)
        ' Columns 10 and 11 are the device's Zusatzinfo and the deployment type's name.
        Assert.Equal({"Streuer", "Streuen"}, {Positionen.Rows(0)(10), Positionen.Rows(0)(11)})
    End Sub

    <Fact>
    Public Sub POIs_zeichnen_bearbeiten_und_loeschen()
        ' Page_GMap.btnSavePOI_Click, new own point: user text as parameters, the rest in the statement.
        Dim Befehl = Function(strSQL As String, Werte As Dictionary(Of String, Object)) As Integer
                         ' Runs a statement on the shared conn_SQL with every dictionary entry as
                         ' a named parameter, including entries the statement never uses, and
                         ' returns the number of rows affected.
                         Using cmd As New SqlClient.SqlCommand(strSQL, conn_SQL)
                             For Each w In Werte
                                 cmd.Parameters.AddWithValue(w.Key, w.Value)
                             Next
                             Return cmd.ExecuteNonQuery()
                         End Using
                     End Function
        Dim Texte As New Dictionary(Of String, Object) From {{"@MarkerInfos", "Holzbank"}, {"@TipText", "Bank"}, {"@Title", "Bänke"}, {"@User", D.Benutzer}, {"@OldTitle", "Bänke"}}
        ' Only the user-typed texts go in as parameters. Colour, coordinates, size, opacity, time
        ' stamp and state are spliced into the SQL text.
        Befehl("INSERT INTO tblGISKarteninfos ( Markerinfos, MarkerColor, GPSString, ForeignKey, ClientID, Breitengrad, MarkerSize, TipText, Laengengrad, MarkerArt, Title, Modul, opacity, [User], [Timestamp], [State] )
                SELECT  @MarkerInfos, '" & "#FFFF0000" & "', '" & "" & "', " & 0 & ", " & lngActClientID & ", " & "52.6" & ", " & 10 & ", @TipText, " & "13.6" & ", " & 1 & ", @Title, '" & "Eigene POIs" & "', " & 80 & ", @User, '" & FormatDateToSQLDateTime(Now) & "', '" & "own" & "'", Texte)
        ' Takes the highest key as the new row, which holds only while keys rise and nothing else
        ' inserts at the same time.
        Dim selectedID = CLng(D.Sql("SELECT MAX(KartInfoID) FROM tblGISKartenInfos"))
        Dim Zeile = D.Tabelle("SELECT MarkerInfos, TipText, Title, opacity
                            FROM tblGISKarteninfos WHERE (KartInfoID = " & selectedID & ")").Rows(0)
        Assert.Equal({"Holzbank", "Bank", "Bänke", "80"}, {Zeile(0), Zeile(1), Zeile(2), CStr(Zeile(3))})
        ' Compared with the string "52.6", so the column must hand back the text exactly as it was
        ' written.
        Assert.Equal("52.6", D.Sql("SELECT Breitengrad FROM tblGISKartenInfos WHERE KartInfoID = @p0", selectedID))

        ' Editing: the opacity of every object of the title, then the selected object.
        Assert.Equal(2, Befehl("UPDATE tblGISKarteninfos
                                SET opacity = " & 50 & "
                                WHERE tblGISKarteninfos.Title = @OldTitle AND tblGisKartenInfos.ClientID = " & lngActClientID & "", Texte))
        ' Only the tip text changes for the next update; the other parameters keep their values.
        Texte("@TipText") = "Sitzbank"
        Befehl("UPDATE tblGISKarteninfos
                                SET Markerinfos = @MarkerInfos, MarkerColor = '" & "#FF0000FF" & "', MarkerSize = " & 12 & ", TipText = @TipText, Title = @Title, [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now) & "', [State] = '" & "public" & "'
                                WHERE tblGISKarteninfos.KartInfoID = " & selectedID & "", Texte)
        ' The second update does not set opacity, so the 50 from the title-wide update must
        ' survive next to the new tip text and state.
        Assert.Equal("Sitzbank|public|50", D.Sql("SELECT TipText + '|' + State + '|' + CONVERT(nvarchar, opacity) FROM tblGISKartenInfos WHERE KartInfoID = @p0", selectedID))

        ' A TelePOI's edit panel (ModFunctions.Drive/.EditPOI) and its save: class, section, buffer, type, map row.
        Assert.Equal("10|1", D.Tabelle("SELECT PufferMeter, POITypID
                From tblTelePOI
                Where TelePOIID=@p0", D.TelePOIID).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "|" & CStr(r(1))).Single())
        ' IDENTITY_INSERT fixes the customer number at 4711, the value the section update later
        ' writes as Kunde, and is switched off again in the same batch.
        D.Sql("SET IDENTITY_INSERT tblKunden ON; INSERT INTO tblKunden (Kundennummer, ClientID, Name) VALUES (4711, @p0, @p1); SET IDENTITY_INSERT tblKunden OFF", D.ClientID, "Landkreis")
        Assert.Equal("Landkreis", D.Tabelle("Select tblKunden.Kundennummer, tblKunden.Name
		FROM tblKunden
		WHERE tblKunden.ClientID=" & lngActClientID & " and IsDeleted=0
		ORDER BY [tblKunden].[Name]").Rows(0)(1))
        ' Before class K exists for this client and year, the join finds no free section.
        Assert.Empty(D.Tabelle("SELECT [tbl NK Abschnitte].Abschnitt, [tbl NK Abschnitte].RefNKAbschnID
        FROM Klasse INNER JOIN [tbl NK Abschnitte] ON Klasse.Klasse = [tbl NK Abschnitte].Klasse AND Klasse.ClientID = [tbl NK Abschnitte].ClientID
        WHERE ([tbl NK Abschnitte].SchnittID IS NULL) AND ([tbl NK Abschnitte].IsDeleted = 0) AND (Klasse.ClientID = " & lngActClientID & ") AND (Klasse.Year = " & Now.Year & ")
        ORDER BY [tbl NK Abschnitte].Abschnitt").Rows)
        Dim Klasse As New Dictionary(Of String, Object) From {{"@Klasse", "K"}, {"@Zwischen", "B"}, {"@NKAbschnitt", "2"}, {"@Abschnitt", "K B  2"}}
        Assert.Empty(D.Tabelle("SELECT * FROM Klasse WHERE [Klasse]= @p0", "K").Rows)
        ' Creates class K for the current client and year; Kunde takes the class name too.
        Befehl("INSERT INTO Klasse ( Klasse, " &
                            "Kunde, Sortierung, ClientID, Year)
                                SELECT @Klasse, " &
                            "@Klasse, " &
                            "0, " & lngActClientID & ", " &
                            "" & Now.Year & "", Klasse)
        ' With the class in place, the two sections without a SchnittID now join and are listed.
        Assert.Equal(2, D.Tabelle("SELECT [tbl NK Abschnitte].Abschnitt, [tbl NK Abschnitte].RefNKAbschnID
        FROM Klasse INNER JOIN [tbl NK Abschnitte] ON Klasse.Klasse = [tbl NK Abschnitte].Klasse AND Klasse.ClientID = [tbl NK Abschnitte].ClientID
        WHERE ([tbl NK Abschnitte].SchnittID IS NULL) AND ([tbl NK Abschnitte].IsDeleted = 0) AND (Klasse.ClientID = " & lngActClientID & ") AND (Klasse.Year = " & Now.Year & ")
        ORDER BY [tbl NK Abschnitte].Abschnitt").Rows.Count)
        ' Only the section linked to the TelePOI through SchnittID changes, so exactly one row is
        ' affected.
        Assert.Equal(1, Befehl("UPDATE [tbl NK Abschnitte]
                                SET Klasse = @Klasse, Straße = @Klasse, Zwischen = @Zwischen, [NK-Abschnitt] = @NKAbschnitt, Abschnitt = @Abschnitt, Kunde = " & 4711 & ", RefNKAbschnID = " & D.ReferenzortID & "
                                WHERE (SchnittID = " & D.TelePOIID & ") AND (ClientID = " & lngActClientID & ")", Klasse))
        ' These statements take no parameters; the dictionary passed along is simply bound and
        ' left unused.
        Befehl("UPDATE tblTelePOI
                                    SET PufferMeter = " & "25" & "
                                    WHERE (TelePOIID = " & D.TelePOIID & ")", Klasse)
        Befehl("UPDATE tblTelePOI
                                    SET POITypID = " & "3" & "
                                    WHERE (TelePOIID = " & D.TelePOIID & ")", Klasse)
        ' The TelePOI's map row is found through ForeignKey, not through its own key.
        Assert.Equal(1, Befehl("UPDATE tblGISKarteninfos
                                SET Markerinfos = @MarkerInfos, MarkerColor = '" & "#FF808080" & "', MarkerSize = " & 4 & ", TipText = @TipText, Title = @Title, [User] = @User, [Timestamp] = '" & FormatDateToSQLDateTime(Now) & "', [State] = '" & "public" & "'
                                WHERE tblGISKarteninfos.ForeignKey = " & D.TelePOIID & "", Texte))
        ' Buffer, type and section name are read back in one joined query, so a single string
        ' checks all three updates.
        Assert.Equal("25|3|K B  2", D.Sql("SELECT CONVERT(nvarchar, PufferMeter) + '|' + CONVERT(nvarchar, POITypID) + '|' + n.Abschnitt FROM tblTelePOI INNER JOIN [tbl NK Abschnitte] n ON n.SchnittID = tblTelePOI.TelePOIID WHERE TelePOIID = @p0", D.TelePOIID))

        ' Deleting the own POI, then the TelePOI with its map row and section.
        Assert.Equal(1, Befehl("DELETE FROM tblGISKarteninfos
                    WHERE KartInfoID = " & selectedID & "", Texte))
        ' The TelePOI goes in three steps: its map row, the TelePOI itself, then its section. Each
        ' step must remove exactly one row.
        For Each strSQL In {"DELETE FROM tblGISKarteninfos
                    WHERE ForeignKey = ", "DELETE FROM tblTelePOI
                    WHERE TelePOIID = ", "DELETE FROM [tbl NK Abschnitte]
                    WHERE SchnittID = "}
            Assert.Equal(1, Befehl(strSQL & D.TelePOIID & "", Texte))
        Next
    End Sub

    <Fact>
    Public Sub Medien_finden_Modul_Fotos_und_Dokumente()
        ' Page_Media: the module of the selected ID (own POI by KartInfoID, others by ForeignKey), then its media rows.
        Dim Modul = "SELECT tblGISKartenInfos.Modul
            FROM tblGISKartenInfos
            WHERE (((tblGISKartenInfos.{0})=@p0))
            GROUP BY tblGISKartenInfos.Modul"
        ' An own POI is looked up by its own KartInfoID.
        Assert.Equal("Eigene POIs", D.Sql(String.Format(Modul, "KartInfoID"), D.KartInfoIDPOI))
        ' Other modules are looked up through ForeignKey, and the grouping yields one row per
        ' module using that key. Contains is used because the deployment's ID may appear under
        ' more than one module.
        Assert.Contains("Telematik", D.Tabelle(String.Format(Modul, "ForeignKey"), D.Einsatz2).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        ' One statement inserts two media rows, one under area 11 for the deployment and one under
        ' area 3 for the order, bound as @p0 to @p7.
        D.Sql("INSERT INTO tblDragAndDrop (ID, AreaID, relativPath, FileType, Extension) VALUES (@p0, 11, @p1, @p2, @p3), (@p4, 3, @p5, @p6, @p7)",
              D.Einsatz2, "Einsatz\Foto.jpg", "Bild", ".jpg", D.AuftragID, "Auftrag\Plan.pdf", "Dokument", ".pdf")
        ' A deployment's media are filtered on ID and area 11; column 1 is the relative path.
        Assert.Equal("Einsatz\Foto.jpg", D.Tabelle("SELECT tblDragAndDrop.PrimaryKey, tblDragAndDrop.relativPath, tblDragAndDrop.FileType, tblDragAndDrop.Extension
                    FROM tblDragAndDrop
                    WHERE (((tblDragAndDrop.ID)=@p0) AND ((tblDragAndDrop.AreaID)=11))", D.Einsatz2).Rows(0)(1))
        ' An order's media are reached through tblAuftragserinnerung and area 3; column 3 is the
        ' file extension.
        Assert.Equal(".pdf", D.Tabelle("SELECT tblDragAndDrop.PrimaryKey, tblDragAndDrop.relativPath, tblDragAndDrop.FileType, tblDragAndDrop.Extension
                    FROM tblDragAndDrop INNER JOIN tblAuftragserinnerung ON tblDragAndDrop.ID = tblAuftragserinnerung.AuftragsErinnID
                    WHERE (((tblAuftragserinnerung.AuftragsErinnID)=@p0) AND ((tblDragAndDrop.AreaID)=3))", D.AuftragID).Rows(0)(3))
        ' An object's photos are reached through its inspections. The grouping removes duplicates
        ' when several inspections lead to the same photo.
        Assert.Equal("Baum\1.jpg", D.Tabelle("SELECT tblObjectPhoto.ObjectPhotoID, tblObjectPhoto.relativPath, tblObjectPhoto.FileType, tblObjectPhoto.Extension
                FROM (tblObject INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID) INNER JOIN tblObjectPhoto ON tblObjectKontrolle.ObjectKontrollID = tblObjectPhoto.ObjectKontrollID
                WHERE (((tblObject.ObjectID)=@p0))
                GROUP BY tblObjectPhoto.ObjectPhotoID, tblObjectPhoto.relativPath, tblObjectPhoto.FileType, tblObjectPhoto.Extension", D.ObjectID).Rows(0)(1))
    End Sub
End Class
