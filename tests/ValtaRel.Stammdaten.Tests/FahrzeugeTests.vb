' Fahrzeuge und Geräte (DBObjectID 18, Flexi source 5) with the statements MainPage_FahrzeugeUndGeraete.8/.9 build:
' a new vehicle (FahrzeugUndGeraete_INSERT), its write-off per year, a Kennzeichen taken twice refused with the
' column named, a changed Kennzeichen handed on to its recorded work; the page's start procedures (prices of the price
' history, notes merged).
Imports System.Data.SqlClient

Public Class FahrzeugeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared ReadOnly Werte As String() = {"FuGID", "fugColumnName", "fugValue"}

    ''' <summary>MainPage_FahrzeugeUndGeraete.9 SQL_SaveOrUpdate for a new vehicle.</summary>
    Private Shared Function Anlegen(Felder As List(Of Object), conn As SqlConnection) As DataTable
        Dim values As String = String.Concat(GetSaveValues(Felder, 0, lngActClientID, Jahr, strActUsername, Now()))
        Return Ergebnisse("DECLARE @valToInsert dbo.tblt_FahrzeugUndGeraete_ValuesToInsert
            INSERT INTO  @valToInsert(fugColumnName, fugValue)
            VALUES " & Left(values, Len(values) - 1) & "
            EXEC dbo.FahrzeugUndGeraete_INSERT 
            @fugValuesToInsert  = @valToInsert, @userID  = " & lngActUserID, conn)(0)
    End Function

    <Fact>
    Public Sub Fahrzeug_anlegen_abschreiben_Kennzeichen_aendern()
        Using conn = Verbinden(Db)
            Dim ID As Long = NeueID(Anlegen(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-AB 1"), Textfeld(4002, "Fahrzeugbeschreibung", "Unimog"),
                Feld(4003, "Anschaffungsdatum", New UC_DatePicker, New DatePicker With {.SelectedDate = New Date(2024, 2, 1)}, "8"),
                Feld(4004, "Anschaffungspreis", New UC_TextboxCurrency, New TextBox With {.Text = "50000"}, "4"),
                Feld(4005, "NutzungsdauerJahre", New UC_TextboxNumbers, New TextBox With {.Text = "5"}, "4")}, conn))
            Assert.True(ID > 0)
            Assert.Equal("Unimog", Laden(5, "FuGID", ID, conn)("fahrzeugbeschreibung"))
            Assert.Equal("Kein interner Preis", Zeile(Tabelle(5, "FuGID", conn), "FuGID", ID)("PlausiInternPreis"))
            Assert.Equal("error", Anlegen(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-AB 1")}, conn).Rows(0)("msgType"))

            ' SetAnalyse_Stunden
            Using cmd As New SqlCommand("FahrzeugUndGeraete_getYearlyWriteOff", conn) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@kennzeichen", "M-AB 1")
                Dim r = Ergebnisse(cmd)(0).Rows(0)
                Assert.Equal({Jahr, 10000.0}, {CLng(r("Year")), CDbl(r("writeOff"))})
            End Using

            ' a second vehicle's Kennzeichen is refused, the column named for CheckAndOptimizeMessageText
            Dim Zweites As Long = NeueID(Anlegen(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-AB 2")}, conn))
            Dim Pruefung = Prozedur(conn, "dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation", "dbo.tblt_FahrzeugUndGeraete_Values", "@fugValuesToValidateAndCheckForDepend",
                                    Werte, GetSaveValues(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-AB 1")}, Zweites, lngActClientID, Jahr, , , True), False)
            Assert.Equal({"error", "Kennzeichen"}, {CStr(Pruefung(0).Rows(0)("msgType")), CStr(Pruefung(0).Rows(0)("fugColumnName"))})

            ' recorded work follows a new Kennzeichen
            Wert("INSERT INTO [tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Stunden) VALUES (1, N'M-AB 1', 3)", conn)
            Dim Aenderung = GetSaveValues(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-XY 9")}, ID, lngActClientID, Jahr, , , True)
            Pruefung = Prozedur(conn, "dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation", "dbo.tblt_FahrzeugUndGeraete_Values", "@fugValuesToValidateAndCheckForDepend", Werte, Aenderung, False)
            Assert.Equal(0, Pruefung(0).Rows.Count)
            Prozedur(conn, "dbo.FahrzeugUndGeraete_updateDependencies", "dbo.tblt_FahrzeugUndGeraete_checkForDependenciesResult", "@dependenciesToUpdate",
                     {"FuGID", "tableName", "ColumnName", "dependentTableName", "dependentColumnName", "currentValue", "newValue"},
                     {String.Join("|", Pruefung(1).Rows(0).ItemArray.Select(Function(x) CStr(x)))}, False)
            Dim values As String = String.Concat(GetSaveValues(New List(Of Object) From {Textfeld(4001, "Kennzeichen", "M-XY 9")}, ID))
            Assert.Equal(ID, NeueID(Ergebnisse("DECLARE @valToUpdate dbo.tblt_FahrzeugUndGeraete_Values;
                INSERT INTO  @valToUpdate(FuGID, fugColumnName, fugValue)
                VALUES " & Left(values, Len(values) - 1) & "
                EXEC dbo.FahrzeugUndGeraete_Update 
                @fugValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID, conn)(0)))
            Assert.Equal("M-XY 9", Wert("SELECT Kennzeichen FROM [tbl Nachk Geräte]", conn))

            ' Preise nachrechnen: the vehicle's work of the period at its price
            Wert("UPDATE tblFahrzeugeundGeräte SET Preis = 20 WHERE FuGID = @ID;
                  INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 100, '20260105');
                  UPDATE [tbl Nachk Geräte] SET [Blatt Nr] = SCOPE_IDENTITY()", conn, "@ID", ID, "@C", Mandant, "@J", Jahr)
            Dim Fahrzeuge As New DataTable("fugCostToUp")
            Fahrzeuge.Columns.Add("fugId", GetType(Integer)) : Fahrzeuge.Columns.Add("fromDate", GetType(String)) : Fahrzeuge.Columns.Add("toDate", GetType(String))
            Fahrzeuge.Rows.Add(ID, FormatDateToSQLDate(New Date(2026, 1, 1)), FormatDateToSQLDate(New Date(2026, 12, 31)))
            Using cmd As New SqlCommand("dbo.FahrzeugUndGeraete_updateReportCosts", conn) With {.CommandType = CommandType.StoredProcedure}
                Dim param = cmd.Parameters.AddWithValue("@fugIdsToUpdate", Fahrzeuge)
                param.SqlDbType = SqlDbType.Structured
                param.TypeName = "dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo"
                cmd.ExecuteNonQuery()
            End Using
            Assert.Equal(60.0, CDbl(Wert("SELECT Euro FROM [tbl Nachk Geräte]", conn)))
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
