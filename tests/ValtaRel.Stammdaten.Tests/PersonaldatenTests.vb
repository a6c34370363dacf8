' Personaldaten (DBObjectID 9, Flexi source 4) with the statements MainPage_Personaldaten.2.vb builds: a new person
' (Personaldaten_Insert, the page's fields as GetSaveValues' value list), a changed Pers Nr whose recorded work follows it
' (Personaldaten_checkForDependenciesWithValidation, then Personaldaten_updateDependencies per dependency row), a
' deactivated person; and a new absence type of the Fehlzeiten subpage (Planer_Create_Fehlzeit).
Imports System.Data.SqlClient

Public Class PersonaldatenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>SQL_SaveOrUpdate: the value list of GetSaveValues into the table type, then the procedure.</summary>
    Private Shared Function Speichern(ID As Long, Felder As List(Of Object), conn As SqlConnection) As DataTable
        Dim lst = If(ID = 0, GetSaveValues(Felder, ID, lngActClientID, Jahr, strActUsername, Now, False), GetSaveValues(Felder, ID, 0, 0, "", Date.MinValue, False))
        Dim strSQLValues As String = String.Concat(lst)
        strSQLValues = Left(strSQLValues, Len(strSQLValues) - 1)
        If ID = 0 Then
            Return Ergebnisse("DECLARE @persValuesToInsert dbo.tblt_Personaldaten_ValuesToInsert
            INSERT INTO  @persValuesToInsert(persColumnName, persValue)
            VALUES " & strSQLValues & "
            EXEC dbo.Personaldaten_Insert 
            @persValuesToInsert  = @persValuesToInsert, @userID  = " & lngActUserID, conn)(0)
        End If
        Return Ergebnisse("DECLARE @persValuesToUpdate dbo.tblt_Personaldaten_Values
            INSERT INTO  @persValuesToUpdate(persId, persColumnName, persValue)
            VALUES " & strSQLValues & "
            EXEC dbo.Personaldaten_Update 
            @persValuesToUpdate = @persValuesToUpdate, @userID  = " & lngActUserID, conn)(0)
    End Function

    <Fact>
    Public Sub Person_anlegen_PersNr_aendern_deaktivieren()
        Using conn = Verbinden(Db)
            Dim ID As Long = NeueID(Speichern(0, New List(Of Object) From {Textfeld(3001, "PersNr", "123"), Textfeld(3002, "Name", "Muster"), Textfeld(3003, "Vorname", "Max"),
                                                                        Feld(3004, "Euro", New UC_TextboxNumbers, New TextBox With {.Text = "42,5"}, "4")}, conn))
            Assert.True(ID > 0)
            Dim Geladen = Laden(4, "PersID", ID, conn)
            Assert.Equal({"123", "Muster, Max", "42.5"}, {CStr(Geladen("persnr")), CStr(Geladen("namevorname")), CDbl(Geladen("euro")).ToString(Globalization.CultureInfo.InvariantCulture)})
            ' the same Pers Nr once more in the year is refused
            Assert.Equal("error", Speichern(0, New List(Of Object) From {Textfeld(3001, "PersNr", "123"), Textfeld(3002, "Name", "Doppelt")}, conn).Rows(0)("msgType"))

            ' recorded work of the person follows a changed Pers Nr
            Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 100, '20260105');
                  INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES (SCOPE_IDENTITY(), N'123', 8)", conn, "@C", Mandant, "@J", Jahr)
            Dim Felder As New List(Of Object) From {Textfeld(3001, "PersNr", "777")}
            Dim Pruefung = Prozedur(conn, "dbo.Personaldaten_checkForDependenciesWithValidation", "dbo.tblt_Personaldaten_Values", "@persValuesToValidateAndCheckForDepend",
                                    {"PersID", "persColumnName", "persValue"}, GetSaveValues(Felder, ID, lngActClientID, Jahr, "", Date.MinValue, True), False)
            Assert.Equal(0, Pruefung(0).Rows.Count)
            Dim Abh = Pruefung(1).Rows(0)
            Assert.Equal({CStr(ID), "tbl Nachk Personal", "Name", "123", "777"},
                         {CStr(Abh("persId")), CStr(Abh("dependentTableName")), CStr(Abh("dependentColumnName")), CStr(Abh("currentValue")), CStr(Abh("newValue"))})
            Prozedur(conn, "dbo.Personaldaten_updateDependencies", "dbo.tblt_Personaldaten_checkForDependenciesResult", "@dependenciesToUpdate",
                     {"persId", "tableName", "ColumnName", "dependentTableName", "dependentColumnName", "currentValue", "newValue"},
                     {String.Join("|", Abh.ItemArray.Select(Function(x) CStr(x)))}, False)
            Assert.Equal(ID, NeueID(Speichern(ID, Felder, conn)))
            Assert.Equal("777", Wert("SELECT Name FROM [tbl Nachk Personal]", conn))
            Assert.Equal("777", Wert("SELECT [Pers Nr] FROM tblPersonaldetails WHERE PersID = @ID", conn, "@ID", ID))

            ' Preise nachrechnen: the person's work of the period at its price
            Dim Personen As New DataTable("persIdsToUpdate")
            Personen.Columns.Add("persId", GetType(Integer)) : Personen.Columns.Add("fromDate", GetType(String)) : Personen.Columns.Add("toDate", GetType(String))
            Personen.Rows.Add(ID, FormatDateToSQLDate(New Date(2026, 1, 1)), FormatDateToSQLDate(New Date(2026, 1, 31)))
            Using cmd As New SqlCommand("dbo.Personaldaten_updateReportCosts", conn) With {.CommandType = CommandType.StoredProcedure}
                Dim procParam = cmd.Parameters.AddWithValue("@persIdsToUpdate", Personen)
                procParam.SqlDbType = SqlDbType.Structured
                procParam.TypeName = "dbo.tblt_Personaldaten_persIdsFromTo"
                cmd.ExecuteNonQuery()
            End Using
            Assert.Equal(340.0, CDbl(Wert("SELECT Euro FROM [tbl Nachk Personal]", conn)))

            ' DeleteFlexiRow: Löschen 1 asks first, then the person is among the deleted rows
            Felder = New List(Of Object) From {Feld(3005, "Löschen", New UC_TextboxText, New TextBox With {.Text = "1"}, "1")}
            Assert.Equal("warning", Prozedur(conn, "dbo.Personaldaten_checkForDependenciesWithValidation", "dbo.tblt_Personaldaten_Values", "@persValuesToValidateAndCheckForDepend",
                                             {"PersID", "persColumnName", "persValue"}, GetSaveValues(Felder, ID, lngActClientID, Jahr, "", Date.MinValue, True), False)(0).Rows(0)("msgType"))
            Assert.Equal(ID, NeueID(Speichern(ID, Felder, conn)))
            Assert.Null(Zeile(Tabelle(4, "PersID", conn), "PersID", ID))
            Assert.NotNull(Zeile(Tabelle(4, "PersID", conn, True), "PersID", ID))
        End Using
    End Sub

    <Fact>
    Public Sub Fehlzeit_anlegen()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, LBID) VALUES (950, @C, @J, N'Kur', 1);
                  INSERT INTO tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten, Farbe, HexFarbe, isAntragTyp) VALUES (1, @C, N'Krankheit', 255, N'#FF0000', 0)", conn, "@C", Mandant, "@J", Jahr)
            ' the subpage's combo of performance areas
            Assert.Equal("950 Kur", Wert("SELECT Kombo FROM vw_Leistungsbereiche WHERE ClientID=" & Mandant & " AND IsDeleted=0 AND Year=" & Jahr, conn))
            Using cmd As New SqlCommand("Planer_Create_Fehlzeit", conn) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.AddWithValue("@strFehlzeit", "Kur")
                cmd.Parameters.AddWithValue("@strProbNr", "950")
                cmd.Parameters.AddWithValue("@intCLientID", lngActClientID)
                cmd.Parameters.AddWithValue("@intYear", lngActYear)
                cmd.Parameters.AddWithValue("@strKurzBez", "KU")
                cmd.Parameters.AddWithValue("@bitOhneLohnfortzahlung", CByte(1))
                cmd.Parameters.AddWithValue("@intAntragFehlzeitID", 1)
                cmd.Parameters.AddWithValue("@strUserName", strActUsername)
                cmd.ExecuteNonQuery()
            End Using
            Dim Neu = Ergebnisse("SELECT * FROM tblFehlzeiten WHERE ClientID=" & Mandant & " AND FehlzeitenID = 2", conn)(0).Rows(0)
            Assert.Equal({"Kur", "KU", "#FF0000"}, {CStr(Neu("Fehlzeiten")), CStr(Neu("Kurzbez")), CStr(Neu("HexFarbe"))})
            Assert.Equal("Fehlzeit", Wert("SELECT Typ FROM tblBesonderheiten WHERE BesonderheitenID = 2", conn))
            Assert.Equal(2, CInt(Wert("SELECT Besonderheiten FROM [tbl Leistungsbereiche] WHERE ProbNr = 950", conn)))
        End Using
    End Sub
End Class
