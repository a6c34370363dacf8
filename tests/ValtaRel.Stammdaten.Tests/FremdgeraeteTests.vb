' Fremdgeräte (DBObjectID 71, Flexi source 16) through the page's own code: the page built from its XAML, a device of
' the grid shown in its fields (SetFields, the unit selected in its list), Kennzeichen and Preis changed and saved
' (the check asks before the hours booked under the old Kennzeichen follow it), a new device, another's Kennzeichen
' and an empty Preis refused with the page's message; the dialog SubPage_Fremdgeraete_Neu (its own XAML and code)
' saving a new device and the page's changed fields (Mod_Save.SaveData, with the old values in tblUpdateHistory).
Public Class FremdgeraeteTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Fremdgeraet_zeigen_aendern_anlegen_Pflichtfeld()
        Using conn = Verbinden(Db)
            Dim ID As Long = Wert("INSERT INTO tblFremdgeräte (ClientID, [Year], Kennzeichen, JAP, Preis) VALUES (@C, @J, N'Bagger 7', N'Std', 65.5); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant, "@J", Jahr)
            Wert("INSERT INTO tblEinheiten (ClientID, Einheit) VALUES (@C, N'Tag'), (@C, N'Std')", conn, "@C", Mandant)
            Wert("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], Datum) VALUES (@C, @J, '20260105');
                  INSERT INTO tblNachkFremdgeräte ([Blatt Nr], Kennzeichen, [FremdGeräte Std]) VALUES (SCOPE_IDENTITY(), N'Bagger 7', 4)", conn, "@C", Mandant, "@J", Jahr)
            Dim Maske = Seite(Of MainPage_Fremdgeraete)(conn)
            Maske.UC_Flexi.SetFocusonID(ID)
            Assert.Equal({"Bagger 7", "Std", "65,5"}, {Eingabe(Maske.UC_Kennzeichen).Text, Eingabe(Maske.UC_JAP).SelectedValue, Eingabe(Maske.UC_Preis).Text})

            Eingabe(Maske.UC_Kennzeichen).Text = "Bagger 8"
            Eingabe(Maske.UC_JAP).SelectedValue = "Tag"
            Assert.Equal(ID, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.Equal({"Bagger 8", "Tag"}, Ergebnisse("SELECT Kennzeichen, JAP FROM tblFremdgeräte WHERE IDFremd = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal("Soll das Fremdgerät wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", Meldungen.Last)
            Assert.Equal("Bagger 8", Wert("SELECT Kennzeichen FROM tblNachkFremdgeräte", conn))

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Kennzeichen).Text = "Walze 1"
            Eingabe(Maske.UC_JAP).SelectedValue = "Std"
            Eingabe(Maske.UC_Preis).Text = "12,25"
            Dim Neu As Long = Aufruf(Maske, "SaveWithoutLockScreen")
            Assert.True(Neu > ID)
            Assert.Equal({"Walze 1", "Std", "12.25", CStr(Mandant), CStr(Jahr)}, Ergebnisse("SELECT Kennzeichen, JAP, CAST(Preis AS nvarchar(20)), ClientID, [Year] FROM tblFremdgeräte WHERE IDFremd = " & Neu, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())

            Maske.btnNew_Click(Nothing, Nothing)
            Eingabe(Maske.UC_Kennzeichen).Text = "Walze 2"
            Eingabe(Maske.UC_JAP).SelectedValue = "Std"
            Meldungen.Clear()
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.StartsWith("Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt.", Meldungen.Single())

            ' Bagger 8 renamed to the client's Walze 1 of that year: refused with the check's answer
            Aufruf(Maske, "BtnAbort_Click", Nothing, Nothing)
            Maske.UC_Flexi.SetFocusonID(ID)
            Eingabe(Maske.UC_Kennzeichen).Text = "Walze 1"
            Assert.Equal(0L, Aufruf(Maske, "SaveWithoutLockScreen"))
            Assert.Equal("Das Kennzeichen Walze 1 gibt es schon.", Meldungen.Last)
            Assert.Equal("Bagger 8", Wert("SELECT Kennzeichen FROM tblFremdgeräte WHERE IDFremd = " & ID, conn))
        End Using
    End Sub

    <Fact>
    Public Sub Dialog_Neu_und_Aenderungen_speichern()
        Using conn = Verbinden(Db)
            Dim Maske = Seite(Of MainPage_Fremdgeraete)(conn)
            Maske.btnNew_Click(Nothing, Nothing)
            Dim Dialog As New SubPage_Fremdgeraete_Neu
            ' "Weiter" only with the mandatory Kennzeichen, then the list of what is saved
            Assert.False(Dialog.btnAddObject.IsEnabled)
            Eingabe(Dialog.UC_Kopfdaten_Kennzeichen).Text = "Radlader 3"
            Assert.True(Dialog.btnAddObject.IsEnabled)
            Aufruf(Dialog, "btnAddObject_Click", Nothing, Nothing)
            Assert.Equal({"Kennzeichen", "Radlader 3"}, FindLogicalChildren(Of TextBlock)(Dialog.WP_CheckChanges).Select(Function(t) t.Text).ToArray())
            Aufruf(Dialog, "btnSave_Click", Nothing, Nothing)
            Dim ID As Long = Wert("SELECT IDFremd FROM tblFremdgeräte WHERE Kennzeichen = N'Radlader 3' AND ClientID = @C AND [Year] = @J", conn, "@C", Mandant, "@J", Jahr)

            ' a device of the grid: the page's two changed fields listed and saved by the dialog
            Maske.UC_Flexi.BuildGrid(strActModul, 16, 71, False, ID)
            Eingabe(Maske.UC_Fahrzeugbeschreibung).Text = "Knicklenker"
            Eingabe(Maske.UC_von).Text = "Verleih Nord"
            Dialog = New SubPage_Fremdgeraete_Neu
            Aufruf(Dialog, "Page_IsVisibleChanged", Nothing, New DependencyPropertyChangedEventArgs With {.NewValue = True})
            Assert.Equal({"Beschreibung", "Knicklenker", "Verleiher", "Verleih Nord"}, FindLogicalChildren(Of TextBlock)(Dialog.WP_CheckChanges).Select(Function(t) t.Text).ToArray())
            Aufruf(Dialog, "btnSave_Click", Nothing, Nothing)
            Assert.Equal({"Knicklenker", "Verleih Nord"}, Ergebnisse("SELECT Fahrzeugbeschreibung, von FROM tblFremdgeräte WHERE IDFremd = " & ID, conn)(0).Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal(2, CInt(Wert("SELECT COUNT(*) FROM tblUpdateHistory WHERE DS_PKID = @ID AND ColumnID IN (1004006, 1004009)", conn, "@ID", ID)))
        End Using
    End Sub

End Class
