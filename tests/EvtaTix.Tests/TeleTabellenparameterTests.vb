Imports System.Data.SqlClient

' 005's TelematikData hands a deployment to teleGetReportData as a table-valued parameter of dbo.tblt_teleEinsatzIds
' (GetMultipleRecordSets, a stored-procedure call) and reads back its three result sets: the key figures with their
' decimal places, the header, and the deployment's row with one column per key figure, rounded as the key figures say
' (the distance to 3 places).
Public Class TeleTabellenparameterTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Fixture shared by every test of the class; its Server names the database instance that each
    ''' statement below connects to.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Function Sql(text As String, ParamArray werte As Object()) As Object
        Using c As New SqlConnection("Data Source=" & Db.Server & ";Initial Catalog=" & SqlServerFixture.Database & ";User ID=sa;Password=")
            c.Open()
            Using cmd As New SqlCommand(text, c)
                For i = 0 To werte.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, werte(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    <Fact>
    Public Sub Einsatzdaten_mit_Kennzahlen_ueber_den_Tabellenparameter()
        ' TelematikData reads its connection from these shared fields, so they must name the test
        ' database before LoadTeleData runs.
        Functions.strActServer = Db.Server
        Functions.strActDatabase = SqlServerFixture.Database
        Functions.strActSQLPassword = ""
        Dim Gruppe = CInt(Sql("INSERT INTO dbo.[tblGerätegruppe] (ClientID, Gerätegruppe, GerätegruppeEinsatzart) VALUES (5, @p0, @p1); SELECT SCOPE_IDENTITY()", "Streuer", "Winterdienst"))
        Dim Fahrzeug = CInt(Sql("INSERT INTO dbo.[tblFahrzeugeundGeräte] (ClientID, [Year], Kennzeichen, GeräteGrID) VALUES (5, 2026, @p0, @p1); SELECT SCOPE_IDENTITY()", "WE-XY 12", Gruppe))
        Dim Einsatz = CInt(Sql("INSERT INTO dbo.tblTeleEinsatz (ClientID, FUGID, Von, Bis, Dauer, Distanz, StreetString) VALUES (5, @p0, @p1, @p2, 90, 12.34567, @p3); SELECT SCOPE_IDENTITY()",
                               Fahrzeug, New Date(2026, 1, 5, 4, 0, 0), New Date(2026, 1, 5, 5, 30, 0), "K 101"))
        Sql("INSERT INTO dbo.tblTeleSensorStatic (TeleSensorID, Beschreibung, Einheit, Umrechnung) VALUES (10, @p0, @p1, 10)", "Streumenge", "g/m²")
        ' Two GPS points, each with its own device row and one value of sensor 10. The expected
        ' 22.35 matches their sum, 223.456, divided by the sensor's Umrechnung of 10 and rounded
        ' to the key figure's 2 decimal places.
        For Each Wert In {123.456, 100.0}
            Dim Punkt = Sql("INSERT INTO dbo.tblTeleGPS (TeleEinsatzID) VALUES (@p0); SELECT SCOPE_IDENTITY()", Einsatz)
            Dim Geraet = Sql("INSERT INTO dbo.tblTeleGPSGeraet (TeleGPSID, FuGID) VALUES (@p0, @p1); SELECT SCOPE_IDENTITY()", Punkt, Fahrzeug)
            Sql("INSERT INTO dbo.tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert) VALUES (@p0, 10, @p1)", Geraet, Wert)
        Next

        Dim Daten As New TelematikData
        Daten.LoadTeleData(Einsatz)

        ' The column name joins the group's ID, 10 and client 5 with underscores; a group ID of 7
        ' would give "7_10_5".
        Dim Kennzahl = Gruppe & "_10_5"
        Dim Spalte = Daten.dtReportColumns.Rows.Cast(Of DataRow).Single()
        Assert.Equal({Kennzahl, "Winterdienst", "2"}, {CStr(Spalte("GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID")), CStr(Spalte("GerätegruppeEinsatzart")), CStr(Spalte("DezimalStellen"))})
        Assert.Equal("WE-XY 12", Daten.dtReportHeader.Rows(0)("Kennzeichen"))
        Dim Zeile = Daten.dtReportData.Rows.Cast(Of DataRow).Single()
        ' The stored distance of 12.34567 must come back as 12.346, rounded to 3 places.
        Assert.Equal({CDbl(Einsatz), 12.346, 22.35}, {CDbl(Zeile("TeleEinsatzID")), CDbl(Zeile("Strecke")), CDbl(Zeile(Kennzahl))})
        Assert.Equal("K 101", Zeile("Straße"))
    End Sub
End Class
