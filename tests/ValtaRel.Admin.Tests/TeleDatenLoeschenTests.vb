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
End Class
