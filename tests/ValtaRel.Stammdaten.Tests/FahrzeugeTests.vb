' Fahrzeuge und Geräte (DBObjectID 18, Flexi source 5) through the page's own code and XAML: a vehicle of the grid shown
' in its fields, a changed Kennzeichen (the page asks, its recorded work of its client and year follows, not another's)
' saved by MainPage_FahrzeugeUndGeraete.Datenbank's SQL_SaveOrUpdate in its transaction, a new vehicle, one without Kennzeichen
' refused with the page's message; its write-off per year, the prices recalculated, "Preise ändern" on a vehicle without
' prices; the page's start procedures (prices of the price history, notes merged).
Imports System.Data.SqlClient

Public Class FahrzeugeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Fahrzeug_zeigen_Kennzeichen_aendern_anlegen_Pflichtfeld()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen, Fahrzeugbeschreibung, Preis, txtProzente, Extern, TBID, Anschaffungsdatum, Anschaffungspreis, NutzungsdauerJahre)
                VALUES (@C, @J, N'M-AB 1', N'Unimog', 20, 50, 30, 5, '20240201', 50000, 5); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            ' its day report, and another client's and the year before's with the same Kennzeichen
            Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 100, '20260105'), (@C + 1, @J, 100, '20260105'), (@C, @J - 1, 100, '20250105');
                  INSERT INTO [tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Stunden) SELECT [Blatt Nr], N'M-AB 1', 3 FROM [tbl Nachkalkulation]", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Seite(Of MainPage_FahrzeugeUndGeraete)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"M-AB 1", "Unimog", "20,00", "30,00"}, {Eingabe(Maske.UC_Kennzeichen).Text, Eingabe(Maske.UC_Fahrzeugbeschreibung).Text, Eingabe(Maske.UC_Preis).Text, Eingabe(Maske.UC_Extern).Text})

            ' a new Kennzeichen: the page asks, the recorded work follows, MainPage_FahrzeugeUndGeraete.Datenbank's SQL_SaveOrUpdate saves
            Eingabe(Maske.UC_Kennzeichen).Text = "M-XY 9"
            Eingabe(Maske.UC_Hersteller).Text = "Mercedes"
            Meldungen.Clear()
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Soll das Kennzeichen wirklich geändert werden?", Meldungen(0))
            Assert.Equal({"M-XY 9", "Mercedes"}, Ergebnisse("SELECT Kennzeichen, Hersteller FROM tblFahrzeugeundGeräte WHERE FuGID = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal({"M-XY 9", "M-AB 1", "M-AB 1"}, Ergebnisse("SELECT Kennzeichen FROM [tbl Nachk Geräte] ORDER BY [Blatt Nr]", conn)(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())

            ' a new vehicle (the prices left empty are saved as 0), then one without Kennzeichen: the page's message
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Kennzeichen).Text = "M-AB 2"
            Eingabe(Maske.UC_Fahrzeugbeschreibung).Text = "Radlader"
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.True(Neu > ID)
            Assert.Equal({"M-AB 2", "Radlader", "0", CStr(Mandant), CStr(Jahr)}, Ergebnisse("SELECT Kennzeichen, Fahrzeugbeschreibung, CAST(CAST(Preis AS int) AS nvarchar(10)), ClientID, [Year] FROM tblFahrzeugeundGeräte WHERE FuGID = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            ' a vehicle stored without prices: "Preise ändern" (OpenChangePreise's page) on it shows 0 €
            Dim OhnePreis As Long = Wert("INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen) VALUES (@C, @J, N'M-AB 3'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Maske.UC_Flexi.BuildGrid(strActModul, 5, 18, True, OhnePreis)
            Dim Preise As New SubPage_FahrzeugeUndGeraete_Aendern
            Assert.Equal("Intern: 0,00€ | Differenz: 0% | Extern: 0,00€", CType(CType(Preise.SP_Elements.Children.Single(), UC_ElementAssigned).GrObjects.Children(0), TextBlock).Text)
            ' new prices with the external one from the page's calculate button (10,01 € + 15 % = 11,5115, shown as 11,51): no inconsistency dialog
            Eingabe(Preise.UC_Preis).Text = "10,01"
            Eingabe(Preise.UC_txtProzente).Text = "15"
            Aufruf(Preise, "btnCalcExtern_Click", Nothing, Nothing)
            Assert.Equal("11,51", Eingabe(Preise.UC_Extern).Text)
            Meldungen.Clear()
            Assert.True(Aufruf(Preise, "CheckKalkulation"))
            Assert.Empty(Meldungen)
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Fahrzeugbeschreibung).Text = "Anhänger"
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

            ' SetAnalyse_Stunden: the write-off per year
            Using cmd As New SqlCommand("FahrzeugUndGeraete_getYearlyWriteOff", conn) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@kennzeichen", "M-XY 9")
                Dim r = Ergebnisse(cmd)(0).Rows(0)
                Assert.Equal({Jahr, 10000.0}, {CLng(r("Year")), CDbl(r("writeOff"))})
            End Using

            ' Preise nachrechnen: the vehicle's work of the period at its price
            Dim Fahrzeuge As New DataTable("fugCostToUp")
            Fahrzeuge.Columns.Add("fugId", GetType(Integer)) : Fahrzeuge.Columns.Add("fromDate", GetType(String)) : Fahrzeuge.Columns.Add("toDate", GetType(String))
            Fahrzeuge.Rows.Add(ID, FormatDateToSQLDate(New Date(2026, 1, 1)), FormatDateToSQLDate(New Date(2026, 12, 31)))
            Using cmd As New SqlCommand("dbo.FahrzeugUndGeraete_updateReportCosts", conn) With {.CommandType = CommandType.StoredProcedure}
                Dim param = cmd.Parameters.AddWithValue("@fugIdsToUpdate", Fahrzeuge)
                param.SqlDbType = SqlDbType.Structured
                param.TypeName = "dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo"
                cmd.ExecuteNonQuery()
            End Using
            Assert.Equal({60.0, 60.0, 60.0}, Ergebnisse("SELECT g.Euro, g.Gesamt, n.LKWEuro FROM [tbl Nachk Geräte] g INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr]", conn)(0).Rows(0).ItemArray.Select(Function(v) CDbl(v)))
        End Using
    End Sub

    <Fact>
    Public Sub Startprozeduren_Preise_und_Notizen()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblFahrzeugeundGeräte (ClientID, [Year], Kennzeichen, Kommentar, Sonstiges) VALUES (@C, YEAR(GETDATE()), N'M-P 1', N'alt', N'neu'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            ' CheckEPreisHistory hands a new price to Set_EPreisHistory; the page's start takes the prices valid today
            SQL.GetSingleStringFromSQL("EXECUTE Set_EPreisHistory @strKennzeichen = 'M-P 1', @dateDatum = '" & FormatDateToSQLDate(Today) & "', @intClientID = " & Mandant & ", @dblInternPreis = 40.5, @dblExternPreis = 55", conn, 0)
            SQL.ExecuteSQLString("exec FahrzeugUndGeraete_aggregateKommentarAndSonstiges", conn, 0, Nothing)
            SQL.ExecuteSQLString("exec FahrzeugUndGeraete_updatePrices", conn, 0, Nothing)
            Dim r = Ergebnisse("SELECT Preis, Extern, Kommentar, Sonstiges FROM tblFahrzeugeundGeräte WHERE FuGID=" & ID, conn)(0).Rows(0)
            Assert.Equal({40.5, 55.0}, {CDbl(r("Preis")), CDbl(r("Extern"))})
            Assert.Equal("alt" & vbCrLf & "neu", r("Kommentar"))
            Assert.True(IsDBNull(r("Sonstiges")))
        End Using
    End Sub
End Class
