' Rows of one client for the map's jobs, made through parameters in the SQL Server stand-in: a work order, a Kataster
' object with its control, two Telematik Einsätze (the first drawn as points, the second as tracking), a TelePOI
' with its road section and a reference place, a tracked vehicle, and a map info row per module of the own user.
Friend Class KartenDaten
    Public ReadOnly Conn As SqlClient.SqlConnection
    Public ClientID, AuftragID, ObjectID, Einsatz1, Einsatz2, TelePOIID, AbschnittID, ReferenzortID, FuGID, KartInfoIDPOI As Long
    Public ReadOnly Benutzer As String = Environment.UserName

    Private ReadOnly Server As String

    Public Sub New(Db As SqlServerFixture)
        Server = Db.Server
        Conn = New SqlClient.SqlConnection("Data Source=" & Db.Server & ";Database=" & SqlServerFixture.Database & ";User ID=gis_user;Password=;MultipleActiveResultSets=True")
        Conn.Open()
        Aktivieren()
    End Sub

    ''' <summary>Points 006's globals (connection, server, client) at this database.</summary>
    Public Sub Aktivieren()
        strServer = Server : strDatabase = SqlServerFixture.Database : strPassword = ""
        conn_SQL = Conn
        If ClientID > 0 Then lngActClientID = ClientID
    End Sub

    ''' <summary>Runs strSQL with @p0, @p1 ... set to Werte and gives the first value of its last result.</summary>
    Public Function Sql(strSQL As String, ParamArray Werte() As Object) As Object
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(Werte(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Tabelle(strSQL As String, ParamArray Werte() As Object) As DataTable
        Dim dt As New DataTable
        Using cmd As New SqlClient.SqlCommand(strSQL, Conn)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            Using rd = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
        End Using
        Return dt
    End Function

    Private Function Neu(strSQL As String, ParamArray Werte() As Object) As Long
        Return CLng(Sql(strSQL & "; SELECT SCOPE_IDENTITY()", Werte))
    End Function

    Public Sub Anlegen()
        Dim Heute = Date.Today
        ClientID = Neu("INSERT INTO tblClient (Client, ClientDescription) VALUES (@p0, @p1)", "Muster", "Musterstadt")
        lngActClientID = ClientID
        Sql("INSERT INTO tblTeleEinsatzTypStatic (TeleEinsatzTyp, EinsatzTyp, EinsatzTypColor) VALUES (1, @p0, @p1), (2, @p2, NULL)", "Streuen", "#FF0000", "Räumen")
        Sql("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES (@p0, @p1, @p2, @p3, @p4)", "P1", ClientID, Heute.Year, "Muster", "Max")

        ' Work order with status "offen" (tblFieldValue group Auftragsstatus) and category "Straße".
        Sql("INSERT INTO tblFieldValue (FieldValue, secondFieldValue, ClientID, FieldIdentity, [Group]) VALUES (@p0, @p1, @p2, 1, @p3)", "offen", "#FF00FF00", ClientID, "Auftragsstatus")
        Dim Kategorie = Neu("INSERT INTO tblAuftragserinnerungKategorien (Bauwerk) VALUES (@p0)", "Straße")
        AuftragID = Neu("INSERT INTO tblAuftragserinnerung (ClientID, Merkdatum, Auftrag, Status, Kategorie, Name, ErledigungsTermin) VALUES (@p0, @p1, @p2, 1, @p3, @p4, @p5)",
                        ClientID, Heute, "Schlagloch", CStr(Kategorie), "P1", Heute.AddDays(7))

        ' Kataster object "Linde" (object art of Kataster "Baum") on a road section, controlled by P1.
        AbschnittID = Neu("INSERT INTO [tbl NK Abschnitte] (ClientID, Klasse, Abschnitt) VALUES (@p0, @p1, @p2)", ClientID, "K", "Hauptstraße")
        Sql("INSERT INTO tblFieldValue (FieldValue, ClientID, FieldIdentity, [Group]) VALUES (@p0, @p1, 7, @p2)", "Linde", ClientID, "Baum|ObjectArt")
        Dim Kataster = Neu("INSERT INTO tblObjectKataster (ObjectKatasterStandardID) VALUES (3)")
        ObjectID = Neu("INSERT INTO tblObject (ObjectKatasterID, ObjectArtID, NKAbschnittID, Laenge, Breite, ActualGeneration, Kilometer) VALUES (@p0, 7, @p1, @p2, @p3, 1, 1.5)", Kataster, AbschnittID, "13.4", "52.5")
        Dim Kontrolle = Neu("INSERT INTO tblObjectKontrolle (ObjectID, Generation, PersNr) VALUES (@p0, 1, @p1)", ObjectID, "P1")
        Dim Parameter = Neu("INSERT INTO tblObjectServerKontrollParameter (Typ) VALUES (@p0)", "Text")
        Dim Feld = Neu("INSERT INTO tblObjectServerKontrollField (ObjectKontrollParameterID, ObjectKatasterStandardID, ClientID, KatasterName, LabelCaption, FieldName, TabIndex) VALUES (@p0, 3, @p1, @p2, @p3, @p4, 1)",
                       Parameter, ClientID, "Baum", "Zustand", "Zustand")
        Dim Detail = Neu("INSERT INTO tblObjectKontrollDetail (ObjectKontrollFieldID, Value) VALUES (@p0, @p1)", Feld, "gut")
        Sql("INSERT INTO tblObjectKontrollRelation (ObjectKontrollID, ObjectKontrollDetailID, isActual) VALUES (@p0, @p1, 1)", Kontrolle, Detail)
        Sql("INSERT INTO tblObjectPhoto (ObjectKontrollID, relativPath, FileType, Extension) VALUES (@p0, @p1, @p2, @p3)", Kontrolle, "Baum\1.jpg", "Bild", ".jpg")

        ' Vehicle, two Einsätze with GPS points (X latitude, Y longitude, times 6,000,000; the last on TelePOI 900's road
    ' section) and a sensor value.
        FuGID = Neu("INSERT INTO tblFahrzeugeundGeräte (ClientID, Kennzeichen) VALUES (@p0, @p1)", ClientID, "B-GT 1")
        Einsatz1 = Neu("INSERT INTO tblTeleEinsatz (ClientID, FUGID, TeleVersionID) VALUES (@p0, @p1, 2)", ClientID, FuGID)
        Einsatz2 = Neu("INSERT INTO tblTeleEinsatz (ClientID, FUGID, TeleVersionID) VALUES (@p0, @p1, 2)", ClientID, FuGID)
        Sql("INSERT INTO tblDorsatec_CynerenEinsatzmanager (EinsatzNr, ClientID, Unterscheid) VALUES (@p0, @p2, 1), (@p1, @p2, 2)", Einsatz1, Einsatz2, ClientID)
        Dim GPS = "INSERT INTO tblTeleGPS (TeleEinsatzID, TeleEinsatzTypID, Zeitstempel, X, Y, KM, StrassenID) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)"
        Dim Punkt1 = Neu(GPS, Einsatz1, 1, Heute.AddHours(8), 315000000, 80400000, 0, Nothing)
        Neu(GPS, Einsatz1, 1, Heute.AddHours(9), 315060000, 80460000, 12.5, Nothing)
        Neu(GPS, Einsatz2, 2, Heute.AddHours(10), 315120000, 80520000, 0, 900)
        Dim Geraet = Neu("INSERT INTO tblTeleGPSGeraet (TeleGPSID, FuGID, Aktiv) VALUES (@p0, @p1, 1)", Punkt1, FuGID)
        Sql("INSERT INTO tblTeleSensorStatic (TeleSensorID, Beschreibung, Einheit, Umrechnung) VALUES (10, @p0, @p1, 1)", "Streumenge", "g/m²")
        Sql("INSERT INTO tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert) VALUES (@p0, 10, 20)", Geraet)

        ' TelePOI 900 (a line) with its own section, assigned to the reference place "Markt".
        TelePOIID = 900
        ReferenzortID = Neu("INSERT INTO [tbl NK Abschnitte] (ClientID, Klasse, Abschnitt) VALUES (@p0, @p1, @p2)", ClientID, "K", "Markt")
        Dim POIAbschnitt = Neu("INSERT INTO [tbl NK Abschnitte] (SchnittID, ClientID, Klasse, Zwischen, [NK-Abschnitt], Abschnitt, RefNKAbschnID) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                               TelePOIID, ClientID, "K", "A", "1", "K A  1", ReferenzortID)
        Sql("INSERT INTO tblTelePOI (TelePOIID, POIName, geomString, GueltigAb, PufferMeter, POITypID) VALUES (@p0, @p1, @p2, @p3, 10, 1)", TelePOIID, "Brücke", "3;0;13.4|52.5|13.5|52.6", Heute)
        Sql("INSERT INTO tblTelePOINKGueltig (TelePOIID, NKAbschnittID, GueltigAb) VALUES (@p0, @p1, @p2)", TelePOIID, POIAbschnitt, Heute)

        ' Tracked position of the vehicle yesterday.
        Dim Tracking = Neu("INSERT INTO tblTeleTracking (ClientID, FuGID, TeleEinsatzTypID, Zeitstempel, X, Y, Geschwindigkeit) VALUES (@p0, @p1, 1, @p2, 315000000, 80400000, 30)", ClientID, FuGID, Heute.AddDays(-1).AddHours(7))
        Sql("INSERT INTO tblTeleTrackingGeraet (TeleTrackingID, FuGID, Zusatzinfo) VALUES (@p0, @p1, @p2)", Tracking, FuGID, "Streuer")

        ' Map info rows of the own user, as 011's fctShowInGalriTix and the own POIs write them.
        Dim Karte = "INSERT INTO tblGISKartenInfos (ClientID, Markerinfos, MarkerColor, GPSString, ForeignKey, MarkerSize, Laengengrad, TipText, MarkerArt, opacity, [User], Breitengrad, [Timestamp], [State], Title, Modul) " &
                    "VALUES (@p0, '', @p1, @p2, @p3, 10, @p4, @p5, @p6, 100, @p7, @p8, GETDATE(), @p9, @p10, @p11)"
        Sql(Karte, ClientID, "#FF0000FF", "", AuftragID, "13.4", "Auftrag", 1, Benutzer, "52.5", "private", "Aufträge", "Aufträge")
        Sql(Karte, ClientID, "#FF00FF00", Nothing, ObjectID, "13.4", "Linde", 1, Benutzer, "52.5", "private", "Baum", "Kataster")
        Sql(Karte, ClientID, "#FFFF0000", "", Einsatz1, Nothing, "Einsatz", 1, Benutzer, Nothing, "private", "Einsatz " & Einsatz1, "Telematik")
        Sql(Karte, ClientID, "#FFFF0000", "", Einsatz2, Nothing, "Einsatz", 1, Benutzer, Nothing, "private", "Einsatz " & Einsatz2, "Telematik")
        Sql(Karte, ClientID, "#FF808080", "", TelePOIID, Nothing, "Brücke", 2, Benutzer, Nothing, "public", "TelePOI", "TelePOI")
        KartInfoIDPOI = Neu(Karte, ClientID, "#FFFFFF00", "", 0, "13.45", "Bank", 1, Benutzer, "52.55", "own", "Bänke", "Eigene POIs")
    End Sub
End Class

' One stand-in database with the rows above, loaded once with 006's start (Thread_FillStartParameter) for the
' tests of the map's handlers.
Public Class KartenFixture
    Inherits SqlServerFixture
    Friend ReadOnly D As KartenDaten

    Public Sub New()
        D = New KartenDaten(Me)
        D.Anlegen()
        ByteVersion = 2
        DicTeleInfo.Clear() : AryMultiTeleGPSID.Clear() : DicTrackingInfo.Clear()
        Thread_FillStartParameter()
    End Sub
End Class
