' Sachbearbeiter (DBObjectID 72, Flexi source 17) and Leistungsbereiche (DBObjectID 20, Flexi source 8) with the
' statements their pages build: a new record, the check refusing an emptied name, a change, the delete; a new
' performance area numbered by the procedure, a ProbNr change handed on to the recorded work; the page's activity chart.
Public Class SachbearbeiterTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Sachbearbeiter_anlegen_pruefen_aendern_loeschen()
        Using conn = Verbinden(Db)
            ' Columns of the Values table type: the ID, the column name and the value. Each row
            ' handed over with them is one pipe-separated string, such as ID & "|Name|" below,
            ' whose value field is empty.
            Dim Spalten = {"bearbeiterId", "sachBearbColumnName", "sachBearbValue"}
            ' SQL_SaveOrUpdate sends the grid field "User" as "Username"
            Dim Neu = GetSaveValues(New List(Of Object) From {Textfeld(5001, "Anrede", "Frau"), Textfeld(5002, "Name", "Schulz")}, 0, lngActClientID, 0, strActUsername, Now, True) _
                .Select(Function(x) If(Split(x, "|")(1) = "User", Replace(x, "|User|", "|Username|"), x))
            ' The insert gets only column name and value. NeueID reads the new BearbeiterID from
            ' the first result set.
            Dim ID As Long = NeueID(Prozedur(conn, "dbo.Sachbearbeiter_INSERT", "dbo.tblt_Sachbearbeiter_ValuesToInsert", "@sachBearbValuesToInsert", {"sachBearbColumnName", "sachBearbValue"}, Neu)(0))
            Assert.True(ID > 0)
            ' Reading the record back through Laden with source 17 checks that the user name sent
            ' as Username arrived in the username column.
            Assert.Equal("mmuster", Laden(17, "BearbeiterID", ID, conn)("username"))
            ' the order page's combo of clerks
            Assert.Equal("Frau Schulz", Wert("SELECT CASE WHEN [Anrede] IS NOT NULL AND [Anrede] <> '' THEN [Anrede] + ' ' + [Name] ELSE [Name] END AS Sachbearbeiter FROM tblSachbearbeiter WHERE ClientID=" & Mandant, conn))

            ' The row ID|Name| sets Name to an empty value. The validation must answer with
            ' msgType error in the first row of its first result.
            Assert.Equal("error", Prozedur(conn, "dbo.Sachbearbeiter_checkForDependenciesWithValidation", "dbo.tblt_Sachbearbeiter_Values", "@sachBearbValuesToValidateAndCheckForDepend",
                                           Spalten, {ID & "|Name|"}, False)(0).Rows(0)("msgType"))
            ' The update returns the ID it changed. The new Telefon is then read back from the
            ' reloaded source table.
            Assert.Equal(ID, NeueID(Prozedur(conn, "dbo.Sachbearbeiter_Update", "dbo.tblt_Sachbearbeiter_Values", "@sachBearbValuesToUpdate", Spalten, {ID & "|Telefon|0815"})(0)))
            Assert.Equal("0815", Zeile(Tabelle(17, "BearbeiterID", conn), "BearbeiterID", ID)("Telefon"))

            ' Delete takes a table of BearbeiterIDs rather than a single ID, filled here with the
            ' new record, plus the acting user ID. It reports ok in msgType.
            Assert.Equal("ok", Ergebnisse("DECLARE @valToInsert dbo.tblt_Sachbearbeiter_bearbeiterIds
                INSERT INTO  @valToInsert(bearbeiterId)
                VALUES (" & ID & ")
                EXEC dbo.Sachbearbeiter_Delete
                @BearbeiterIdsToDelete = @valToInsert, @userID  = " & lngActUserID, conn)(0).Rows(0)("msgType"))
            ' After the delete, Assert.Null expects Zeile to find no row with this ID.
            Assert.Null(Zeile(Tabelle(17, "BearbeiterID", conn), "BearbeiterID", ID))
        End Using
    End Sub
End Class

Public Class LeistungsbereicheTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Leistungsbereich_anlegen_und_Nummer_aendern()
        Using conn = Verbinden(Db)
            ' SQL_SaveOrUpdate of a new area: the value list of GetSaveValues (client, year, timestamp added)
            Dim values As String = String.Concat(GetSaveValues(New List(Of Object) From {Textfeld(6001, "Leistungsbereich", "Grünpflege"),
                                                    Feld(6002, "Budget", New UC_TextboxCurrency, New TextBox With {.Text = "1000"}, "4")}, 0, lngActClientID, lngActYear, "", Now, False))
            ' values is the concatenation of the GetSaveValues fragments. Left drops its last
            ' character before the list goes after VALUES; an empty list would make the length -1
            ' and throw. Budget comes from a currency box holding 1000.
            Dim ID As Long = NeueID(Ergebnisse("DECLARE @valToInsert dbo.tblt_Leistungsbereiche_ValuesToInsert
            INSERT INTO  @valToInsert(leistungsbereicheColumnName, leistungsbereicheValue)
            VALUES " & Left(values, Len(values) - 1) & "
            EXEC dbo.Leistungsbereiche_Insert
            @leistBeValuesToInsert  = @valToInsert, @userID  = " & lngActUserID, conn)(0))
            Dim Geladen = Laden(8, "LBID", ID, conn)
            ' The procedure assigns ProbNr itself. The test expects 1 for this new area and reads
            ' the budget back as the text 1000.
            Assert.Equal({"Grünpflege", "1", "1000"}, {CStr(Geladen("leistungsbereich")), CStr(Geladen("probnr")), CStr(Geladen("budget"))})

            ' A recorded-work row with ProbNr 1 ties to the new area, so the number change has a
            ' dependent row to carry along.
            Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 1, '20260105')", conn, "@C", Mandant, "@J", Jahr)
            Dim Spalten = {"LBID", "leistungsbereicheColumnName", "leistungsbereicheValue"}
            Dim Pruefung = Prozedur(conn, "dbo.Leistungsbereiche_checkForDependenciesWithValidation", "dbo.tblt_Leistungsbereiche_Values", "@leistBeValuesToValidateAndCheckForDepend",
                                    Spalten, GetSaveValues(New List(Of Object) From {Textfeld(6003, "ProbNr", "120")}, ID, lngActClientID, 0, "", Date.MinValue, True), False)
            ' An empty first result means no validation message for ProbNr 120. The second result
            ' lists the dependent row that was found.
            Assert.Equal(0, Pruefung(0).Rows.Count)
            ' That dependency row goes back unchanged, its fields joined with |. They must follow
            ' the same order as the seven column names given here.
            Prozedur(conn, "dbo.Leistungsbereiche_updateDependencies", "dbo.tblt_Leistungsbereiche_checkForDependenciesResult", "@dependenciesToUpdate",
                     {"LBID", "tableName", "ColumnName", "dependentTableName", "dependentColumnName", "currentValue", "newValue"},
                     {String.Join("|", Pruefung(1).Rows(0).ItemArray.Select(Function(x) CStr(x)))}, False)
            ' Client 0 and False give the value list for the update. It is cut with Left the same
            ' way as for the insert.
            values = String.Concat(GetSaveValues(New List(Of Object) From {Textfeld(6003, "ProbNr", "120")}, ID, 0, 0, "", Date.MinValue, False))
            Assert.Equal(ID, NeueID(Ergebnisse("DECLARE @valToUpdate dbo.tblt_Leistungsbereiche_Values
            INSERT INTO  @valToUpdate(LBID, leistungsbereicheColumnName, leistungsbereicheValue)
            VALUES " & Left(values, Len(values) - 1) & "
            EXEC dbo.Leistungsbereiche_Update
            @leistBeValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID, conn)(0)))
            ' The row inserted above, and the area itself, must now both hold 120.
            Assert.Equal(120, CInt(Wert("SELECT ProbNr FROM [tbl Nachkalkulation]", conn)))
            Assert.Equal(120, CInt(Zeile(Tabelle(8, "LBID", conn), "LBID", ID)("ProbNr")))
        End Using
    End Sub

    <Fact>
    Public Sub Taetigkeitendiagramm_mit_leerem_Wert_zeigt_Saeulen_und_Beschriftungen()
        ' the page's activity chart (UC_Statistik, type 1 as SetStatistik_Summe calls it): a NULL count counts 0, and
        ' the X axis keeps one label per row
        Verbinden(Db).Dispose()
        Using Folge As New Dispatcherfolge
            Dim Chart As New UC_Statistik
            ' The rows are Mähen NULL, Mähen 3 and Streuen 2. Two series are expected, the first
            ' with 0.0 and 3.0, and three labels, with both Mähen rows kept separate rather than
            ' merged.
            Chart.SetStatistik("SELECT N'Mähen' AS Tätigkeit, NULL AS Anzahl UNION ALL SELECT N'Mähen', 3 UNION ALL SELECT N'Streuen', 2", "Tätigkeit", "Tätigkeit", "Anzahl", 1, "", 2, True)
            ' The chart is read only after the Dispatcherfolge has been worked off.
            Folge.Abarbeiten()
            Assert.Equal(2, Chart.CartesianChart.Series.Count)
            Assert.Equal({0.0, 3.0}, CType(Chart.CartesianChart.Series(0).Values, IEnumerable(Of Double)))
            Assert.Equal({"Mähen", "Mähen", "Streuen"}, CType(Chart.CartesianAxisX.Labels, IEnumerable(Of String)))
        End Using
    End Sub
End Class
