' Personaldaten (9): the page's choices that come from their own editors, with the statements the pages send: the
' working-time models (SubPage_Personaldaten_AbweichendeArbeitszeit saves them, the page's ModellID list shows them),
' the time-clock settings (tblPZE_Einstellungen) and the travel allowance kinds (SubPage_Personaldaten_Wegegeldtypen:
' save and the price of a distance; MainPage_Personaldaten.UeberstundenWegegeld: a person's allowances).
Public Class PersonaldatenAuswahlTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Zeitmodelle_Zeiterfassung_und_Wegegeld()
        Using conn = Verbinden(Db)
            ' a working-time model as the subpage inserts it: the times as the culture's long time, the hours as numbers
            SQL.InsertInto("tblArbeitszeit", New Dictionary(Of String, String) From {
                {"von", "'" & New Date(2026, 1, 1, 7, 0, 0).ToLongTimeString & "'"}, {"bis", "'" & New Date(2026, 1, 1, 15, 30, 0).ToLongTimeString & "'"},
                {"Std", "8"}, {"PauseStd", "0.5"}, {"ClientID", CStr(lngActClientID)}}, conn)
            Assert.Equal("07:00 - 15:30 = 8 Std.", Ergebnisse("SELECT tblArbeitszeit.ID, " &
            "Format(tblArbeitszeit.von,'HH:mm') + ' - ' + FORMAT(tblArbeitszeit.bis ,'HH:mm') + ' = ' + CAST(tblArbeitszeit.Std AS NVARCHAR(10)) + ' Std.' AS Val" &
             " FROM dbo.tblArbeitszeit" &
             " WHERE tblArbeitszeit.ClientID = " & lngActClientID &
             "", conn)(0).Rows(0)("Val"))
            Dim Modell = Ergebnisse("SELECT * FROM tblArbeitszeit WHERE ClientID=@ClientID", conn, "@ClientID", Mandant)(0).Rows(0)
            Assert.Equal(New TimeSpan(15, 30, 0), CDate(Modell("bis")).TimeOfDay)

            Wert("INSERT INTO tblPZE_Einstellungen (PZE_Kategorie, PZE_Buch_Wert, PZE_Wert_Erläuterung) VALUES (N'KommtRundung', 15, N'auf 15 Minuten')", conn)
            Assert.Equal(15, CInt(Ergebnisse("SELECT *" & " FROM tblPZE_Einstellungen" & " WHERE PZE_Kategorie='KommtRundung'" & " ORDER BY PZE_Wert_Erläuterung", conn)(0).Rows(0)("PZE_Buch_Wert")))

            ' a kind of travel allowance (rate per km) and a person's allowance of that kind
            SQL.InsertInto("tblWegegeld", New Dictionary(Of String, String) From {{"Strecke", "'Bauhof'"}, {"Vergütung", "0.35"}, {"PrivDienstKFZ", "'Privat'"}, {"ClientID", "" & lngActClientID}}, conn)
            Dim ID = CLng(Wert("SELECT MAX(WegegeldID) FROM tblWegegeld", conn))
            Assert.Equal(0.35, CDbl(Ergebnisse("SELECT Vergütung FROM tblWegegeld WHERE WegegeldID=@WegegeldID and ClientID=@ClientID", conn, "@WegegeldID", ID, "@ClientID", Mandant)(0).Rows(0)("Vergütung")))
            Wert("INSERT INTO tblWegegeldPersonal ([Pers Nr], ClientID, WegegeldID, km, KMKosten) VALUES (N'100', @C, @W, 20, 6)", conn, "@C", Mandant, "@W", ID)
            Assert.Equal("Bauhof (0.35 €)", Ergebnisse("SELECT tblWegegeld.Strecke, tblWegegeldPersonal.km, tblWegegeldPersonal.KMKosten, tblWegegeldPersonal.WegePersID, tblWegegeld.PrivDienstKFZ, tblWegegeldPersonal.WegeGeldID, [Strecke] + ' (' + convert(nvarchar,[Vergütung]) + ' €)' AS Anz
        FROM tblWegegeldPersonal INNER JOIN tblWegegeld ON tblWegegeldPersonal.WegegeldID = tblWegegeld.WegegeldID
        WHERE (((tblWegegeldPersonal.[Pers Nr])=@PersNr) AND ((tblWegegeldPersonal.ClientID)=@ClientID))", conn, "@ClientID", Mandant, "@PersNr", "100")(0).Rows(0)("Anz"))
        End Using
    End Sub
End Class
