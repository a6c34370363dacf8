' Personaldaten (DBObjectID 9, Flexi source 4) through the page's own code and XAML: a person of the grid shown in its
' fields and in "Preise ändern", a changed Pers Nr (the page asks; Personaldaten_checkForDependenciesWithValidation, the recorded work handed on
' by Personaldaten_updateDependencies) saved by MainPage_Personaldaten.Datenbank.vb's SQL_SaveOrUpdate in its transaction, a new
' person (Personaldaten_Insert), one without Pers Nr refused with the page's message, the prices recalculated, a
' deactivated person; a new absence type of the Fehlzeiten subpage (Planer_Create_Fehlzeit); and the person's payroll
' details saved by the Lohn-Specials subpage.

Imports System.Data.SqlClient

Public Class PersonaldatenTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Person_zeigen_PersNr_aendern_anlegen_Pflichtfeld_deaktivieren()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname, Löschen) VALUES (N'123', @C, @J, N'Muster', N'Max', 0);
                SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Wert("INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], PersID, Euro, PersExtern, Personengruppe, Geburtstag, NTUser) VALUES (N'123', @C, @J, @ID, 42.5, 50, N'Personal', '19800315', N'mmax');
                INSERT INTO tblKalenderdetails ([Date], KWYear) VALUES ('20260105', @J);
                INSERT INTO tblUser (NTUser, LastYear) VALUES (N'mmax', @J); INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (SCOPE_IDENTITY(), @C);

                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 100, '20260105');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES (SCOPE_IDENTITY(), N'123', 8)", conn, "@C", Mandant, "@J", Jahr, "@ID", ID)
            Dim Maske = Seite(Of MainPage_Personaldaten)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"Muster", "Max", "123", "42,5000"}, {Eingabe(Maske.UC_Name).Text, Eingabe(Maske.UC_Vorname).Text, Eingabe(Maske.UC_PersNr).Text, Eingabe(Maske.UC_Euro).Text})
            ' "Preise ändern" on the person: both prices with their cents
            Dim Preise As New SubPage_Personaldaten_PreiseAendern
            Assert.Equal("Intern: 42,50€ | Extern: 50,00€", CType(CType(Preise.SP_Elements.Children.Single(), UC_ElementAssigned).GrObjects.Children(0), TextBlock).Text)
            ' the age tiles (SetAltersentwicklung): the person's age in the year
            Assert.Equal({"46 Jahre", "46 Jahre", "46 Jahre"}, {Maske.IB_Jüngster1.UC_Title, Maske.IB_Ältester1.UC_Title, Maske.IB_AlterDurchschnitt1.UC_Title})
            ' the Windows user chosen anew: the persons it is already given to (UC_NTUser_SelectionChanged)
            Eingabe(Maske.UC_NTUser).SelectedIndex = -1
            Eingabe(Maske.UC_NTUser).SelectedValue = "mmax"
            Assert.Contains("Max Muster", Meldungen.Last())

            ' a changed Pers Nr: the page asks, the recorded work follows (..._updateDependencies), then SQL_SaveOrUpdate
            Eingabe(Maske.UC_PersNr).Text = "777"
            Eingabe(Maske.UC_Vorname).Text = "Moritz"
            Meldungen.Clear()
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Soll die Personalnummer wirklich geändert werden?", Meldungen(0))
            Assert.Equal({"777", "Moritz"}, Ergebnisse("SELECT [Pers Nr], Vorname FROM [tbl Personaldaten] WHERE PersID = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal("777", Wert("SELECT [Pers Nr] FROM tblPersonaldetails WHERE PersID = @ID", conn, "@ID", ID))
            Assert.Equal("777", Wert("SELECT Name FROM [tbl Nachk Personal]", conn))

            ' a new person (the prices left empty are saved as 0,0001)
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Name).Text = "Beispiel"
            Eingabe(Maske.UC_PersNr).Text = "124"
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.True(Neu > ID)
            Assert.Equal({"Beispiel", "124", CStr(Mandant), CStr(Jahr)}, Ergebnisse("SELECT Name, [Pers Nr], ClientID, [Year] FROM [tbl Personaldaten] WHERE PersID = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal({"Personal", "0.0001"}, Ergebnisse("SELECT Personengruppe, CAST(Euro AS nvarchar(20)) FROM tblPersonaldetails WHERE PersID = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            ' Anz0er: the persons of the year with a price 0 or none (the new person's 0,0001 is not), from vw_Personaldaten
            Assert.Equal(0L, CLng(Aufruf(Maske, "Anz0er")))
            Wert("UPDATE tblPersonaldetails SET PersExtern = 0 WHERE PersID = " & Neu, conn)
            Assert.Equal(1L, CLng(Aufruf(Maske, "Anz0er")))

            ' without a Pers Nr: the page's message
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Name).Text = "Ohne"
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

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
            Assert.Equal({340.0, 340.0, 340.0}, Ergebnisse("SELECT p.Euro, p.GesamtPersonal, n.PersonalEuro FROM [tbl Nachk Personal] p INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = p.[Blatt Nr]", conn)(0).Rows(0).ItemArray.Select(Function(v) CDbl(v)))

            ' the new record given up (Abbrechen), then DeleteFlexiRow: Löschen 1 after the questions, the person among the deleted rows
            Aufruf(Maske, "BtnAbort_Click", Nothing, Nothing)
            Maske.UC_Flexi.SetFocusonID(ID)

            Maske.DeleteFlexiRow()
            Assert.Null(Zeile(Tabelle(4, "PersID", conn), "PersID", ID))
            Assert.NotNull(Zeile(Tabelle(4, "PersID", conn, True), "PersID", ID))
        End Using
    End Sub

    <Fact>
    Public Sub Lohndaten_der_Person_speichern()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname, Löschen) VALUES (N'L1', @C, @J, N'Lohn', N'Lena', 0); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Wert("INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], PersID, Euro, PersExtern) VALUES (N'L1', @C, @J, @ID, 40, 45)", conn, "@C", Mandant, "@J", Jahr, "@ID", ID)
            Dim Maske = Seite(Of MainPage_Personaldaten)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            ' the person's changed RAZ max saved by the subpage
            Eingabe(Maske.UC_RAZMax).Text = "40"
            Aufruf(New SubPage_Personaldaten_LohnSpecials, "btnSave_Click", Nothing, Nothing)
            Assert.Equal(40.0, CDbl(Wert("SELECT RAZMax FROM tblPersonaldetails WHERE PersID = @ID", conn, "@ID", ID)))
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
