' The pages Leistungsbereiche, Material, Lohnzuschläge, Sachbearbeiter, Orte, Kreditorenrechnungen, Spezialitäten,
' Notizen and Eigene POIs through their own code, each built from its own XAML: a record of the grid shown in its
' fields (SetFields through each field's title and tblSQLBuColumn row), two fields changed and saved through the page's
' save, a new record, a mandatory field left empty refused with the page's message.
Public Class VerwaltungsseitenTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The database of the SqlServerFixture shared by all tests of this class.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The given columns of a record, as text.</summary>
    Private Shared Function Spalten(conn As SqlClient.SqlConnection, Tabelle As String, IDFeld As String, ID As Long, ParamArray Namen() As String) As String()
        ' Column names are bracketed and the ID is concatenated as a number. Rows(0) fails when no
        ' record matches. CStr turns each value into culture text, so a decimal 12.5 reads "12,5";
        ' a NULL column would make CStr fail.
        Return Ergebnisse("SELECT " & String.Join(", ", Namen.Select(Function(n) "[" & n & "]")) & " FROM [" & Tabelle & "] WHERE [" & IDFeld & "] = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray()
    End Function

    <Fact>
    Public Sub Notizen()
        Using conn = Verbinden(Db)
            ' Two note categories in tblFieldValue's group ObjectNotes; the note created below
            ' refers to the first.
            Dim K1 As Long = Wert("INSERT INTO tblFieldValue (FieldValue, ClientID, [Group]) VALUES (N'Wartung', @C, N'ObjectNotes'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim K2 As Long = Wert("INSERT INTO tblFieldValue (FieldValue, ClientID, [Group]) VALUES (N'Abrechnung', @C, N'ObjectNotes'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim ID As Long = Wert("INSERT INTO tblObjectNotes (ClientID, KategorieID, Notiz) VALUES (@C, @K, N'Öl prüfen'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@K", K1)
            Dim Maske = Seite(Of MainPage_Notizen)(conn)
            ' Selecting the record in the grid fills the page's fields with its values.
            Maske.UC_Flexi.SetFocusonID(ID)
            ' The category box shows the category's text, not its key.
            Assert.Equal({"Öl prüfen", "Wartung"}, {Eingabe(Maske.UC_Notiz).Text, Eingabe(Maske.UC_KategorieID).Text})

            Eingabe(Maske.UC_Notiz).Text = "Öl gewechselt"
            ' The category is changed by key, so the save must write K2's key into KategorieID.
            Eingabe(Maske.UC_KategorieID).SelectedValue = K2
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.Equal({"Öl gewechselt", CStr(K2)}, Spalten(conn, "tblObjectNotes", "ObjectNotesID", ID, "Notiz", "KategorieID"))

            ' Starts a new record: the fields are emptied and the next save inserts.
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Notiz).Text = "Neue Notiz"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The newest note is the one just saved. Its ClientID comes from the page, not from a
            ' field.
            Assert.Equal({"Neue Notiz", CStr(Mandant)}, Spalten(conn, "tblObjectNotes", "ObjectNotesID", CLng(Wert("SELECT MAX(ObjectNotesID) FROM tblObjectNotes", conn)), "Notiz", "ClientID"))

            Maske.btnNew_Click(Nothing, Nothing)
            ' Only the category is set; the note text stays empty.
            Eingabe(Maske.UC_KategorieID).SelectedValue = K1
            ' Messages are cleared so that Single() proves the refusal produced exactly one.
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Sachbearbeiter()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblSachbearbeiter (ClientID, Anrede, Name, Telefon) VALUES (@C, N'Herr', N'Schmidt', N'0815'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Sachbearbeiter)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"Herr", "Schmidt", "0815"}, {Eingabe(Maske.UC_Anrede).Text, Eingabe(Maske.UC_Name).Text, Eingabe(Maske.UC_Telefon).Text})

            Eingabe(Maske.UC_Telefon).Text = "4711"
            Eingabe(Maske.UC_ZimmerNr).Text = "B 12"
            ' For a changed record, the save returns that record's key.
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            ' Name was not changed in the fields; reading it back shows the save kept it.
            Assert.Equal({"4711", "B 12", "Schmidt"}, Spalten(conn, "tblSachbearbeiter", "BearbeiterID", ID, "Telefon", "ZimmerNr", "Name"))

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Anrede).Text = "Frau"
            Eingabe(Maske.UC_Name).Text = "Weber"
            ' For a new record, the save returns the inserted key.
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            ' Client and user name have no fields on the page; the page fills both on insert.
            Assert.Equal({"Frau", "Weber", CStr(Mandant), "mmuster"}, Spalten(conn, "tblSachbearbeiter", "BearbeiterID", Neu, "Anrede", "Name", "ClientID", "Username"))

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Telefon).Text = "123"
            Meldungen.Clear()
            ' A refused save returns 0.
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Material()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblMaterial (ClientID, Material, Artikelnummer, Einheit, Euro) VALUES (@C, N'Splitt 2/5', N'A-1', N't', 12.5); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Material)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            ' 12.5 appears as "12,5" because the field shows the decimal in the current culture.
            Assert.Equal({"Splitt 2/5", "A-1", "t", "12,5"}, {Eingabe(Maske.UC_Material).Text, Eingabe(Maske.UC_Artikelnummer).Text, Eingabe(Maske.UC_Einheit).Text, Eingabe(Maske.UC_Euro).Text})

            Eingabe(Maske.UC_Artikelnummer).Text = "A-2"
            Eingabe(Maske.UC_Einheit).Text = "kg"
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.Equal({"A-2", "kg", "Splitt 2/5"}, Spalten(conn, "tblMaterial", "TBID", ID, "Artikelnummer", "Einheit", "Material"))

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Material).Text = "Streusalz"
            ' The value is typed with a decimal comma and reads back in the same form.
            Eingabe(Maske.UC_Euro).Text = "0,8"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' MAX(TBID) picks the material just inserted.
            Assert.Equal({"Streusalz", "0,8", CStr(Mandant)}, Spalten(conn, "tblMaterial", "TBID", CLng(Wert("SELECT MAX(TBID) FROM tblMaterial", conn)), "Material", "Euro", "ClientID"))

            Maske.btnNew_Click(Nothing, Nothing)
            ' Only Einheit is filled; the Material name stays empty.
            Eingabe(Maske.UC_Einheit).Text = "Sack"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Lohnzuschlaege()
        Using conn = Verbinden(Db)
            ' Both rows come from one INSERT. SCOPE_IDENTITY returns the second row's key
            ' (Schicht), so B − 1 is Rufbereitschaft only while the two keys are consecutive: if
            ' Schicht is 8, Rufbereitschaft is 7.
            Dim B As Long = Wert("INSERT INTO [tblLohzuschlägeBesonderheiten] (ClientID, BesonderBeschreibung) VALUES (@C, N'Rufbereitschaft'), (@C, N'Schicht'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            ' Same pattern: V is steuerpflichtig and V − 1 is steuerfrei.
            Dim V As Long = Wert("INSERT INTO tblLohnVerarbeitungen (VerarbeitBeschreibung) VALUES (N'steuerfrei'), (N'steuerpflichtig'); SELECT SCOPE_IDENTITY()", conn)
            ' The record starts on Rufbereitschaft and steuerfrei.
            Dim ID As Long = Wert("INSERT INTO [tblLohnzuschläge] (ClientID, [Year], Lohnzuschlag, Schlüssel, Lohngruppe, LohnBesonderheiten, Verarbeitung, Personengruppe) VALUES (@C, @J, N'Sonntag', N'S', N'E5', @B, @V, N'Personal'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr, "@B", B - 1, "@V", V - 1)
            Dim Maske = Seite(Of MainPage_Lohnzuschläge)(conn)
            ' the three choices of the page's SetComboboxen (003's statements) under the first commit's column ids
            For Each f In {(Maske.UC_LohnBesonderheiten, Anweisung("SetValues.vb", "FROM tblLohzuschlägeBesonderheiten", Mandant), "BesonderBeschreibung", "BesonderZuschl"),
                           (Maske.UC_Verarbeitung, Anweisung("SetValues.vb", "FROM tblLohnVerarbeitungen"), "VerarbeitBeschreibung", "VerarbeitID"),
                           (Maske.UC_Personengruppe, Anweisung("SetValues.vb", "FROM tblPersonengruppe"), "Personengruppe", "Personengruppe")}
                ' Each combo box gets the rows of the page's statement, with the text column as
                ' display and the given column as value, so both loading and saving go by those
                ' columns.
                Eingabe(f.Item1).ItemsSource = Ergebnisse(f.Item2, conn)(0) : Eingabe(f.Item1).DisplayMemberPath = f.Item3 : Eingabe(f.Item1).SelectedValuePath = f.Item4
            Next
            ' The column ids on the three fields' titles are asserted exactly as they stand.
            Assert.Equal({1574312433L, 810759559L, 1064809148L}, {Maske.UC_LohnBesonderheiten, Maske.UC_Verarbeitung, Maske.UC_Personengruppe}.Select(Function(f) CType(CType(f.Parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID))
            Maske.UC_Flexi.SetFocusonID(ID)
            ' The combo boxes show the texts of the stored keys B − 1 and V − 1, and the
            ' Personengruppe by its name.
            Assert.Equal({"Sonntag", "S", "E5", "Rufbereitschaft", "steuerfrei", "Personal"}, {Eingabe(Maske.UC_Lohnzuschlag).Text, Eingabe(Maske.UC_Schlüssel).Text, Eingabe(Maske.UC_Lohngruppe).Text,
                         Eingabe(Maske.UC_LohnBesonderheiten).Text, Eingabe(Maske.UC_Verarbeitung).Text, Eingabe(Maske.UC_Personengruppe).Text})

            Eingabe(Maske.UC_Schlüssel).Text = "SO"
            Eingabe(Maske.UC_Lohngruppe).Text = "E6"
            ' The new entries are chosen by value: B and V by key, and the Personengruppe by its
            ' name, because its value path is the name column itself.
            Eingabe(Maske.UC_LohnBesonderheiten).SelectedValue = B
            Eingabe(Maske.UC_Verarbeitung).SelectedValue = V
            Eingabe(Maske.UC_Personengruppe).SelectedValue = "Außer Dienst"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Keys are stored for LohnBesonderheiten and Verarbeitung, the name for
            ' Personengruppe; Lohnzuschlag was not touched and keeps its value.
            Assert.Equal({"SO", "E6", "Sonntag", CStr(B), CStr(V), "Außer Dienst"}, Spalten(conn, "tblLohnzuschläge", "LohnzuschlagID", ID, "Schlüssel", "Lohngruppe", "Lohnzuschlag", "LohnBesonderheiten", "Verarbeitung", "Personengruppe"))

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Lohnzuschlag).Text = "Nacht"
            Eingabe(Maske.UC_ZuschlagsNr).Text = "N1"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The new record gets the fixture's client and year, although the page has no fields
            ' for them.
            Assert.Equal({"Nacht", "N1", CStr(Mandant), CStr(Jahr)}, Spalten(conn, "tblLohnzuschläge", "LohnzuschlagID", CLng(Wert("SELECT MAX(LohnzuschlagID) FROM [tblLohnzuschläge]", conn)), "Lohnzuschlag", "ZuschlagsNr", "ClientID", "Year"))

            Maske.btnNew_Click(Nothing, Nothing)
            ' Only Schlüssel is filled; Lohnzuschlag stays empty.
            Eingabe(Maske.UC_Schlüssel).Text = "X"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

            ' "Datensatz löschen" (the page's DeleteFlexiRow) deletes the selected record
            Maske.UC_Flexi.SetFocusonID(ID)
            ' Runs on the record that the line above selected again; before that, the form held
            ' the refused new record.
            Maske.DeleteFlexiRow()
            ' The row is gone, not just flagged.
            Assert.Equal(0, CInt(Wert("SELECT COUNT(*) FROM [tblLohnzuschläge] WHERE LohnzuschlagID = @I", conn, "@I", ID)))
        End Using
    End Sub

    <Fact>
    Public Sub Lohnzuschlaege_Stunden_zum_Vorjahr()
        Using conn = Verbinden(Db)
            ' The surcharge that both years' bookings refer to.
            Dim ID As Long = Wert("INSERT INTO [tblLohnzuschläge] (ClientID, [Year], Lohnzuschlag, Personengruppe) VALUES (@C, @J, N'Feiertag', N'Personal'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            ' booked on it: 100 hours in the year before, 150 this year (day reports, vw_Lohnzuschlagsbuchungen)
            For Each b In {(Jahr - 1, 100), (Jahr, 150)}
                ' One day report per year, dated within that year so it counts for that year.
                Dim Blatt As Long = Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], Datum) VALUES (@C, @J, @D); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", b.Item1, "@D", New Date(CInt(b.Item1), 3, 2))
                ' A person line on the report; its key links the surcharge booking to the report.
                Dim P As Long = Wert("INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name) VALUES (@B, N'1'); SELECT SCOPE_IDENTITY()", conn, "@B", Blatt)
                ' The hours go into InklUmgZuschläge: 100 for the year before and 150 for this
                ' year.
                Wert("INSERT INTO [tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge) VALUES (@P, @L, @S)", conn, "@P", P, "@L", ID, "@S", b.Item2)
            Next
            Dim Maske = Seite(Of MainPage_Lohnzuschläge)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            ' With the record selected, SetBuchungen compares the two years: (150 − 100) / 100 =
            ' +50%.
            Aufruf(Maske, "SetBuchungen")
            Assert.Equal("+50% zum Vorjahr", Maske.TeBloChaningPercent.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Orte()
        Using conn = Verbinden(Db)
            ' The name holds class, Zwischen and number, with one space after the class and two
            ' before the number.
            Dim ID As Long = Wert("INSERT INTO [tbl NK Abschnitte] (ClientID, Klasse, Zwischen, [NK-Abschnitt], Abschnitt) VALUES (@C, N'B', N'12', N'3', N'B 12  3'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Orte)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"B", "12", "3", "B 12  3"}, {Eingabe(Maske.UC_Klasse).Text, Eingabe(Maske.UC_Zwischen).Text, Eingabe(Maske.UC_NKAbschnitt).Text, Eingabe(Maske.UC_Abschnitt).Text})

            ' the page composes the section's name (Abschnitt) from class, Zwischen and number; its copied check of the
            ' changed fields' ids (Lohnzuschläge's) leaves a changed record unchecked, a new one with a name in use is refused
            Eingabe(Maske.UC_Zwischen).Text = "14"
            Eingabe(Maske.UC_NKAbschnitt).Text = "4"
            ' The name that the pending change will compose is already in use before the save.
            Wert("INSERT INTO [tbl NK Abschnitte] (ClientID, Abschnitt) VALUES (@C, N'B 14  4')", conn, "@C", Mandant)
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Zwischen 14 and number 4 compose "B 14  4".
            Assert.Equal({"14", "4", "B 14  4"}, Spalten(conn, "tbl NK Abschnitte", "NKAbschnittID", ID, "Zwischen", "NK-Abschnitt", "Abschnitt"))

            ' the section's costs per year for the chart (GetSQLString): its day reports by the section's name
            Dim Blatt As Long = Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], [NK-Abschnitt]) VALUES (@C, @J, N'B 14  4'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            ' Personnel 100, material 20 and devices 5 on the one report: 125 in all.
            Wert("INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Euro) VALUES (@B, 100); INSERT INTO [tbl Nachk Material] ([Blatt Nr], Euro) VALUES (@B, 20);
                INSERT INTO [tbl Nachk Geräte] ([Blatt Nr], Euro) VALUES (@B, 5)", conn, "@B", Blatt)
            ' GetSQLString returns an open reader, which Using closes before the connection is
            ' used again.
            Using r As SqlClient.SqlDataReader = Aufruf(Maske, "GetSQLString", CStr(ID), conn)
                Assert.True(r.Read())
                ' CDbl before CStr drops a decimal's trailing zeros, so a sum of 125.00 reads
                ' "125".
                Assert.Equal({CStr(ID), "B 14  4", CStr(Jahr), "125"}, {CStr(r(0)), CStr(r(1)), CStr(r(2)), CStr(CDbl(r(3)))})
            End Using

            ' the tab Touren lists the client's tours through the section, not another client's on a section of that name
            For Each t In {(Mandant, "Nord"), (Mandant + 1, "Fremd")}
                ' Two tours on sections with the same name, one for the client and one for the
                ' next client id.
                Wert("INSERT INTO tblWDTouren (ClientID, TourName) VALUES (@C, @N); INSERT INTO tblWDTourenStrecken (TourID, Abschnitt, Menge) VALUES (SCOPE_IDENTITY(), N'B 14  4', 2)", conn, "@C", t.Item1, "@N", t.Item2)
            Next
            Aufruf(Maske, "SetTouren")
            ' Only the client's own tour is listed.
            Assert.Equal({"Nord"}, Maske.SP_Touren.Children.OfType(Of UC_ElementAssigned).Select(Function(u) u.UC_Title))
            ' The tab header counts the listed tours.
            Assert.Equal("Touren (1)", CType(Maske.mti_Touren.Header, UC_TabItemHaeder).UC_Title)

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Zwischen).Text = "7"
            Eingabe(Maske.UC_NKAbschnitt).Text = "1"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' With no class the name starts with a space: Zwischen 7 and number 1 give " 7  1".
            Assert.Equal({"7", "1", " 7  1", CStr(Mandant)}, Spalten(conn, "tbl NK Abschnitte", "NKAbschnittID", CLng(Wert("SELECT MAX(NKAbschnittID) FROM [tbl NK Abschnitte]", conn)), "Zwischen", "NK-Abschnitt", "Abschnitt", "ClientID"))
            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Zwischen).Text = "7"
            Eingabe(Maske.UC_NKAbschnitt).Text = "1"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The same Zwischen and number compose " 7  1" again, a name already saved, so exactly
            ' this one message appears.
            Assert.Equal({"Der Speichervorgang kann nicht abgeschlossen werden."}, Meldungen)

            ' the refused record keeps Neu hidden until it is aborted
            Aufruf(Maske, "BtnAbort_Click", Nothing, Nothing)

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Zwischen).Text = "9"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Only Zwischen is filled; the number is missing.
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    ''' <summary>Orte's "Deaktivieren" of a section whose save is refused (its NK-Abschnitt, a mandatory field, empty): the
    ''' section stays active and on the Merkliste.</summary>
    <Fact>
    Public Sub Orte_nicht_gespeicherte_Deaktivierung_laesst_die_Merkliste()
        Using conn = Verbinden(Db)
            ' The section has no NK-Abschnitt, so every save of it fails the mandatory check.
            Dim ID As Long = Wert("INSERT INTO [tbl NK Abschnitte] (ClientID, Klasse, Zwischen, Abschnitt) VALUES (@C, N'L', N'1', N'L 1  '); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Orte)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            ' The section is put on the Merkliste before the deactivation.
            Maske.MainPagePropertys.lstMerkliste.Add(ID)
            Meldungen.Clear()
            ' Called by name; its save fails on the empty NK-Abschnitt.
            Aufruf(Maske, "DeleteFlexiRow")
            ' Last(): the mandatory-field message is the last one shown.
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind", Meldungen.Last())
            ' The deactivation was refused, so the Merkliste is unchanged.
            Assert.Equal({ID}, Maske.MainPagePropertys.lstMerkliste)
            ' IsDeleted stays 0.
            Assert.False(CBool(Wert("SELECT IsDeleted FROM [tbl NK Abschnitte] WHERE NKAbschnittID = @I", conn, "@I", ID)))
        End Using
    End Sub

    <Fact>
    Public Sub Kreditorenrechnungen()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblRechnungen (ClientID, [Year], Datum, Artikel, Preis) VALUES (@C, @J, '20260115', N'Diesel', 100.5); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Seite(Of MainPage_Kreditorenrechnungen)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            ' The date shows in day.month.year form, and the price with a decimal comma.
            Assert.Equal({"15.01.2026", "Diesel", "100,5"}, {Eingabe(Maske.UC_Datum).Text, Eingabe(Maske.UC_Artikel).Text, Eingabe(Maske.UC_Preis).Text})

            Eingabe(Maske.UC_Artikel).Text = "Heizöl"
            Eingabe(Maske.UC_Preis).Text = "99,9"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Datum was not changed and reads back the same.
            Assert.Equal({"Heizöl", "99,9", "15.01.2026"}, Spalten(conn, "tblRechnungen", "RechnID", ID, "Artikel", "Preis", "Datum"))

            Maske.btnNew_Click(Nothing, Nothing)
            ' The date is set through the picker's SelectedDate, not as text.
            Eingabe(Maske.UC_Datum).SelectedDate = New Date(2026, 2, 3)
            Eingabe(Maske.UC_Artikel).Text = "Reifen"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Client and year come from the page on insert.
            Assert.Equal({"03.02.2026", "Reifen", CStr(Mandant), CStr(Jahr)}, Spalten(conn, "tblRechnungen", "RechnID", CLng(Wert("SELECT MAX(RechnID) FROM tblRechnungen", conn)), "Datum", "Artikel", "ClientID", "Year"))

            Maske.btnNew_Click(Nothing, Nothing)
            ' Only Artikel is filled, and the save is refused by the mandatory check.
            Eingabe(Maske.UC_Artikel).Text = "Öl"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    ''' <summary>Eigene POIs: a POI shown, changed and saved into its table; a new one numbered by TelePOIID_up; the grid's
    ''' "Datensatz löschen" (DeleteDGRow, the page's DeleteFlexiRow) deletes the POI, not the note of its number.</summary>
    <Fact>
    Public Sub Eigene_POIs()
        Using conn = Verbinden(Db)
            ' The POI has no ClientID.
            Wert("INSERT INTO tblTelePOI (POIName, StrassenKlasse, Abschnitt, PufferMeter) VALUES (N'Schule', N'K', N'K 1', 50)", conn)
            Dim Maske = Seite(Of MainPage_Admin_POI)(conn)
            ' The test expects this POI to have key 2.
            Maske.UC_Flexi.SetFocusonID(2)
            Assert.Equal({"Schule", "K", "K 1", "50"}, {Eingabe(Maske.UC_POIName).Text, Eingabe(Maske.UC_StrassenKlasse).Text, Eingabe(Maske.UC_Abschnitt).Text, Eingabe(Maske.UC_PufferMeter).Text})

            Eingabe(Maske.UC_POIName).Text = "Grundschule"
            Eingabe(Maske.UC_PufferMeter).Text = "75,5"
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.Equal({"Grundschule", "75,5", "K"}, Spalten(conn, "tblTelePOI", "TelePOIID", 2, "POIName", "PufferMeter", "StrassenKlasse"))

            ' btnNew_Click is called by name through Aufruf here.
            Aufruf(Maske, "btnNew_Click", Nothing, Nothing)
            Eingabe(Maske.UC_POIName).Text = "Kindergarten"
            Eingabe(Maske.UC_Abschnitt).Text = "L 2"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The new POI is expected to get the next key, 3.
            Assert.Equal({"Kindergarten", "L 2"}, Spalten(conn, "tblTelePOI", "TelePOIID", 3, "POIName", "Abschnitt"))

            Aufruf(Maske, "btnNew_Click", Nothing, Nothing)
            ' Only Abschnitt is filled; the POI name stays empty.
            Eingabe(Maske.UC_Abschnitt).Text = "L 2"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

            ' Ensures a note with key 2, the same number as the POI. IDENTITY_INSERT allows the
            ' explicit key, and IF NOT EXISTS leaves an existing note as it is.
            Wert("SET IDENTITY_INSERT tblObjectNotes ON; IF NOT EXISTS (SELECT 1 FROM tblObjectNotes WHERE ObjectNotesID = 2) INSERT INTO tblObjectNotes (ObjectNotesID, ClientID) VALUES (2, @C); SET IDENTITY_INSERT tblObjectNotes OFF", conn, "@C", Mandant)
            Maske.UC_Flexi.SetFocusonID(2)
            ' The delete goes through the page registered as active in DicMainPages, as the grid's
            ' own delete does.
            DicMainPages(lngActDBObjectID).DeleteFlexiRow()
            ' POI 2 is gone, and the note with key 2 remains.
            Assert.Equal({0, 1}, {CInt(Wert("SELECT COUNT(*) FROM tblTelePOI WHERE TelePOIID = 2", conn)), CInt(Wert("SELECT COUNT(*) FROM tblObjectNotes WHERE ObjectNotesID = 2", conn))})
        End Using
    End Sub

    <Fact>
    Public Sub Leistungsbereiche()
        Using conn = Verbinden(Db)
            ' Key 501 and ProbNr 10 are set explicitly.
            Wert("INSERT INTO [tbl Leistungsbereiche] (LBID, ProbNr, ClientID, [Year], Leistungsbereich, Tätigkeit, Nr) VALUES (501, 10, @C, @J, N'Mähen', N'Grünpflege', N'A')", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Seite(Of MainPage_Leistungsbereiche)(conn)
            Maske.UC_Flexi.SetFocusonID(501)
            Assert.Equal({"10", "Mähen", "Grünpflege", "A"}, {Eingabe(Maske.UC_ProbNr).Text, Eingabe(Maske.UC_Leistungsbereich).Text, Eingabe(Maske.UC_Tätigkeit).Text, Eingabe(Maske.UC_Nr).Text})

            Eingabe(Maske.UC_Leistungsbereich).Text = "Mähen Böschung"
            Eingabe(Maske.UC_Nr).Text = "B"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' ProbNr was not changed and stays 10.
            Assert.Equal({"Mähen Böschung", "B", "10"}, Spalten(conn, "tbl Leistungsbereiche", "LBID", 501, "Leistungsbereich", "Nr", "ProbNr"))

            ' save-and-next refused by the dependency check (the number is taken): the input stays in the fields
            Wert("INSERT INTO [tbl Leistungsbereiche] (LBID, ProbNr, ClientID, [Year], Leistungsbereich) VALUES (502, 9, @C, @J, N'Kehren')", conn, "@C", Mandant, "@J", Jahr)
            ' 9 is the number of area 502, inserted just above.
            Eingabe(Maske.UC_ProbNr).Text = "9"
            Aufruf(Maske, "btnSaveAndNext_Click", Nothing, Nothing)
            ' The refused input stays in the fields.
            Assert.Equal({"9", "Mähen Böschung"}, {Eingabe(Maske.UC_ProbNr).Text, Eingabe(Maske.UC_Leistungsbereich).Text})
            ' Aborting drops the refused input, so area 501 keeps ProbNr 10.
            Aufruf(Maske, "BtnAbort_Click", Nothing, Nothing)

            ' a new area: the procedure gives it the client's next number; the page's unit for new areas is "Std."
            Aufruf(Maske, "btnNew_Click", Nothing, Nothing)
            Eingabe(Maske.UC_Leistungsbereich).Text = "Winterdienst"
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The client's highest number is 10 (501 kept it after the abort; 502 has 9), so the
            ' new area gets 11, with unit "Std." and the fixture's year.
            Assert.Equal({"11", "Std.", CStr(Jahr)}, Ergebnisse("SELECT ProbNr, LE, [Year] FROM [tbl Leistungsbereiche] WHERE Leistungsbereich = N'Winterdienst'", conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())

            Aufruf(Maske, "btnNew_Click", Nothing, Nothing)
            ' Only Nr is filled; Leistungsbereich stays empty.
            Eingabe(Maske.UC_Nr).Text = "X"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Spezialitaeten()
        Using conn = Verbinden(Db)
            ' One group with Ressource Personal, holding the two specialities D1 and D2.
            Dim Gruppe As Long = Wert("INSERT INTO tblErsatzteilGruppe (ClientID, Ressource, Ersatzteilgruppe) VALUES (@C, N'Personal', N'Schulung'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)
            Dim D1 As Long = Wert("INSERT INTO tblErsatzteilDetails (ErsatzGrID, Langtext) VALUES (@G, N'Ersthelfer'); SELECT SCOPE_IDENTITY()", conn, "@G", Gruppe)
            Dim D2 As Long = Wert("INSERT INTO tblErsatzteilDetails (ErsatzGrID, Langtext) VALUES (@G, N'Atemschutz'); SELECT SCOPE_IDENTITY()", conn, "@G", Gruppe)
            ' Person A1 already holds D2.
            Wert("INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail, Datum) VALUES (@C, N'A1', @D, '20250101')", conn, "@C", Mandant, "@D", D2)
            ' The record edited below: S7 with D1 and the note "Kurs". Kennzeichen holds the
            ' person's number.
            Dim ID As Long = Wert("INSERT INTO tblFahrzeugeErsatzteile (ClientID, Kennzeichen, FzErsatzDetail, Datum, Besonderheiten) VALUES (@C, N'S7', @D, '20250301', N'Kurs'); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@D", D1)
            ' the persons 003's SetComboSource_Personaldaten lists (by PersNr): the group Personal employed today, not one released
            Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname, Löschen) VALUES (N'A1', @C, @J, N'Alt', N'Anna', 0), (N'S7', @C, @J, N'Muster', N'Max', 0), (N'W9', @C, @J, N'Weg', N'Willi', 0);
                  INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], Personengruppe, Freisetzung) VALUES (N'A1', @C, @J, N'Personal', NULL), (N'S7', @C, @J, N'Personal', NULL), (N'W9', @C, @J, N'Personal', '20200101')", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Seite(Of MainPage_Spezialitäten)(conn)
            ' One reference to the person box, used throughout the test.
            Dim Pers = Eingabe(Maske.UC_Pers)
            ' Only A1 and S7, in that order, by PersNr.
            Assert.Equal({"A1", "S7"}, CType(Pers.ItemsSource, DataView).Cast(Of DataRowView).Select(Function(r) CStr(r("PersNr"))))
            Maske.UC_Flexi.SetFocusonID(ID)
            ' The box shows "Name, Vorname" for the stored number S7.
            Assert.Equal({"01.03.2025", "Kurs", "Muster, Max", CStr(D1)}, {Eingabe(Maske.UC_Datum).Text, Eingabe(Maske.UC_Besonderheit).Text, Pers.Text, CStr(Eingabe(Maske.UC_Ersatzteil).SelectedValue)})

            Eingabe(Maske.UC_Besonderheit).Text = "Kurs mit Prüfung"
            Eingabe(Maske.UC_Ersatzteil).SelectedValue = D2
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Kennzeichen stays S7, and the speciality is now D2.
            Assert.Equal({"Kurs mit Prüfung", CStr(D2), "S7"}, Spalten(conn, "tblFahrzeugeErsatzteile", "FzErsatzDetID", ID, "Besonderheiten", "FzErsatzDetail", "Kennzeichen"))

            ' a new one: the page's date of today; the same person and speciality once more is refused
            Maske.btnNew_Click(Nothing, Nothing)
            ' A1 with D1 is a new pair, since A1 so far holds only D2.
            Pers.SelectedValue = "A1"
            Eingabe(Maske.UC_Ersatzteil).SelectedValue = D1
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The date is the page's Today, stored without any input.
            Assert.Equal({"A1", CStr(D1), CStr(Today)}, Spalten(conn, "tblFahrzeugeErsatzteile", "FzErsatzDetID", CLng(Wert("SELECT MAX(FzErsatzDetID) FROM tblFahrzeugeErsatzteile", conn)), "Kennzeichen", "FzErsatzDetail", "Datum"))
            Maske.btnNew_Click(Nothing, Nothing)
            ' The same person again, with no speciality chosen yet.
            Pers.SelectedValue = "A1"
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' The missing speciality is refused as a mandatory field.
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())
            ' Now A1 with D1 again, the pair saved above.
            Eingabe(Maske.UC_Ersatzteil).SelectedValue = D1
            Meldungen.Clear()
            Aufruf(Maske, "SaveWithoutLockScreen")
            ' Exactly one message: the duplicate one.
            Assert.Equal({"Doppelter Datensatz erkannt!"}, Meldungen)
        End Using
    End Sub
End Class
