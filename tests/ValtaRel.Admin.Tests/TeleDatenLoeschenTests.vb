' "Daten löschen" of telematics (clsDynamicAdminFunctions.DeleteTeleData, Telematik "0" / Streckenkontrolle "1"):
' the procedure call it sends removes the deployments up to the date with their points; deployments with damage
' points (route checks) only with @withSK = 1; later deployments stay.
Imports System.Data.SqlClient

Public Class TeleDatenLoeschenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared Sub Loeschen(conn As SqlConnection, dtdate As Date, boolSK As String)
        Dim sql As String = " EXECUTE [dbo].[Tele_Delete_OldData] @DeleteDateTo =@Date, @withSK = @WithSK"
        Using cmd As SqlCommand = New SqlCommand(sql, conn)
            cmd.CommandTimeout = 0
            cmd.Parameters.AddWithValue("@Date", FormatDateToSQLDate(dtdate))
            cmd.Parameters.AddWithValue("@WithSK", CInt(boolSK))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub Einsaetze_bis_zum_Datum_loeschen()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' three deployments: January, January with a damage point (sensor 158), March
            Lies(conn, "INSERT INTO tblTeleEinsatz (ClientID, [Year], Von, Bis) VALUES (5, 2026, '20260110 08:00', '20260110 10:00'),
                    (5, 2026, '20260112 08:00', '20260112 10:00'), (5, 2026, '20260301 08:00', '20260301 10:00');
                INSERT INTO tblTeleGPS (TeleEinsatzID, Zeitstempel) SELECT TeleEinsatzID, Von FROM tblTeleEinsatz;
                INSERT INTO tblTeleGPSGeraet (TeleGPSID) SELECT TeleGPSID FROM tblTeleGPS WHERE TeleEinsatzID = 2;
                INSERT INTO tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert) SELECT MAX(TeleGPSGeraetID), 158, 1 FROM tblTeleGPSGeraet")
            Dim Einsaetze = Function() Lies(conn, "SELECT TeleEinsatzID FROM tblTeleEinsatz ORDER BY TeleEinsatzID").AsEnumerable().Select(Function(r) CInt(r(0))).ToArray()

            Loeschen(conn, New Date(2026, 1, 31), "0")
            Assert.Equal({2, 3}, Einsaetze())
            Loeschen(conn, New Date(2026, 1, 31), "1")
            Assert.Equal({3}, Einsaetze())
            Assert.Equal({1, 0}, {CInt(Lies(conn, "SELECT COUNT(*) FROM tblTeleGPS").Rows(0)(0)), CInt(Lies(conn, "SELECT COUNT(*) FROM tblTeleSensorWert").Rows(0)(0))})
        End Using
    End Sub

    ''' <summary>
    ''' The button itself (clsDynamicAdminFunctions.TeleDaten.vb, compiled here) with a date as its dialog offers it (a date with
    ''' separators, in German "31.12.2025", which VB also reads as a number): it deletes up to that day. The deployment gets
    ''' its own negative ID, so the identities of the other case stay.
    ''' </summary>
    <Fact>
    Public Sub Knopf_loescht_bis_zum_eingegebenen_Datum()
        strActServer = Db.Server
        strActDatabase = SqlServerFixture.Database
        Antwort = True
        Dim Kultur = Threading.Thread.CurrentThread.CurrentCulture
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            For Each strKultur In {"de-DE", "en-US"}
                Meldungen.Clear()
                Lies(conn, "SET IDENTITY_INSERT tblTeleEinsatz ON; INSERT INTO tblTeleEinsatz (TeleEinsatzID, ClientID, [Year], Von, Bis) VALUES (-1, 5, 2025, '20251210 08:00', '20251210 10:00'); SET IDENTITY_INSERT tblTeleEinsatz OFF")
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(strKultur)
                Try
                    MahApps.Metro.Controls.Dialogs.DialogManager.Eingabe = CStr(New Date(2025, 12, 31))
                    Call New clsDynamicAdminFunctions().DeleteTeleData("0")
                Finally
                    Threading.Thread.CurrentThread.CurrentCulture = Kultur
                End Try
                Assert.Equal(strKultur & ": Funktion ausgeführt: Die Funktion wurde erfolgreich ausgeführt", strKultur & ": " & Meldungen.Last)
                Assert.Equal(0, Zeilen(conn, "SELECT TeleEinsatzID FROM tblTeleEinsatz WHERE TeleEinsatzID < 0"))
            Next
        End Using
    End Sub
End Class
