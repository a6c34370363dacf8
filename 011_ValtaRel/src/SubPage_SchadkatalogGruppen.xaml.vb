' Shows the top-level catalog rows of tblTeleKatalog (TeleKatalogGruppeID 0, ProbNr not 0) as a
' filterable list and lets the user add or rename them on a second tab. Page_Initialized wires the
' search box, fills the main-group combo and loads the list. Each list element stores a two-item
' string list (ID, short name) in its Tag, which the edit menu item copies into the form.
' ByteStatus records whether the form was opened for a new entry (1) or a rename (2), and SaveData
' picks its branch from it before reloading the list and returning to the first tab.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports System.Threading.Tasks
Public Class SubPage_SchadkatalogGruppen
    ''' <summary>
    ''' Set to 1 by btnNew_Click and to 2 by MI_Edit_Click; with 0 SaveData writes nothing but still
    ''' reloads the list.
    ''' </summary>
    Dim ByteStatus As Byte = 0 ' Status des Arbeitsablaufes 0 = Übersicht; 1 = Neu; 2 = Update
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke, after the previous one is stopped, so only the
    ''' latest timer can tick.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer 'Delay for search
    Dim cboMainGroup As ComboBox

    ' Einstellungen zur Page
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Dem MTC den 1. Tab zuweisen
        MATC.SelectedIndex = 0

        ' Allgemeine Handler zuweisen
        SetHandler()

        ' Allgemeine Comboboxen belegen
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' This connection is used only to fill the combo; LoadElements opens its own.
            SetComboboxen(SQLConn)
        End Using

        ' Lade Elemente
        LoadElements()
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)
        ' Requires the first child of UC_Name's content to be a ComboBox; btnNew_Click and
        ' SaveData read the same control.
        cboMainGroup = UC_Name.Content.children(0)

        SetValues.SetComboSource_Leistungsbereiche(cboMainGroup, "Leistungsbereich|Text", "Leistungsbereich", "ProbNr", lngActClientID, lngActYear, SQLConn)
        ' With exactly one choice it is preselected, so the user does not have to pick it.
        If cboMainGroup.Items.Count = 1 Then cboMainGroup.SelectedIndex = 0
    End Sub

    ' Allgemeine Handler zuweisen
    Private Sub SetHandler()
        ' Suche zuweisen
        TxtSearch = UC_Search.Content.children(0)

        ' TextChanged Handler
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ' Lade alle Gruppen
    Private Sub LoadElements()

        ' Lösche alle derzeitigen Elemente
        SP_Elements.Children.Clear()
        ' If the box held text, clearing it raises TextChanged, which starts a zero-interval timer
        ' and reapplies the empty filter to the freshly loaded elements.
        UC_Search.Content.children(0).text = ""

        ' SQL-Befehl
        strSQL = "SELECT * FROM tblTeleKatalog WHERE TeleKatalogGruppeID=0 AND ProbNr <> 0 ORDER by GueltigAb DESC"

        ' Each row of the query becomes one UC_ElementAssigned in SP_Elements, newest GueltigAb
        ' first.
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                Using DBRead As SqlDataReader = SQLComm.ExecuteReader()

                    While DBRead.Read
                        ' Kurzname and GueltigAb must be non-NULL, since DBNull cannot be
                        ' converted to String.
                        Dim strText As String = DBRead("Kurzname")
                        Dim strSubText As String = DBRead("GueltigAb")

                        Dim UC_ElementAssigned As New UC_ElementAssigned With {.UC_Title = strText,
                            .UC_SubTitle = "Gültig ab: " & strSubText,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Collapsed,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = False,
                            .UC_IsBorderVisibility = Visibility.Collapsed}

                        ' Overrides the Collapsed value from the initializer so the edit dropdown
                        ' button is shown.
                        UC_ElementAssigned.UC_IsEditDDBVisibility = Visibility.Visible

                        ' Erzeuge einen DropDownButton
                        With UC_ElementAssigned.ObjDDB

                            Dim MI_Edit As MenuItem = New MenuItem With {.Header = "Umbenennen", .Template = FindResource("Template_DDBMenuItem_Edit")}
                            .Items.Add(MI_Edit)

                            ' Index 0 is read as the ID and index 1 as the name by MI_Edit_Click;
                            ' MI_Delete_Click also reads index 0 as the ID.
                            Dim lstBind As New List(Of String) From {DBRead("TeleKatalogID"), DBRead("Kurzname")}
                            MI_Edit.Tag = lstBind
                            UC_ElementAssigned.Tag = lstBind

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        End With

                        SP_Elements.Children.Add(UC_ElementAssigned)

                    End While

                End Using
            End Using
        End Using

        ' Falls keine Objekte vorhanden sind => Text "Keine Daten vorhanden" einblenden
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

    ' Speichern
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Daten speichern
        SaveData()
    End Sub

    ' Suche nach Dubletten => Leistungsbereich ist eindeutig
    Private Function CheckDublette()
#Disable Warning BC42105 ' Funktion gibt keinen Wert für alle Pfade zurück
#Disable Warning BC42106 ' "Rückgabe": Wird möglicherweise nie verwendet. Um die Werte dieses Ausdrucks zu ignorieren, weisen Sie ihn einer Variablen "_" zu.
        ' SQL-Befehl
        Dim strSQL As String = "SELECT ProbNr
        FROM tblTeleKatalog
        WHERE ProbNr=@ProbNr"

        ' True as soon as any row of tblTeleKatalog has the selected ProbNr, whatever its group
        ' ID; no row is read, only HasRows is checked.
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.AddWithValue("@ProbNr", UC_Name.Content.children(0).selectedvalue)

                Using DBRead As SqlDataReader = SQLComm.ExecuteReader()
                    If DBRead.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
#Enable Warning BC42105 ' Funktion gibt keinen Wert für alle Pfade zurück
#Enable Warning BC42106 ' "Rückgabe": Wird möglicherweise nie verwendet. Um die Werte dieses Ausdrucks zu ignorieren, weisen Sie ihn einer Variablen "_" zu.
    End Function


    ' Neue Gruppe
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 1 makes SaveData insert a new row instead of updating one.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = ""
        UC_Name.Content.children(0).text = ""

        ' New entries are chosen from the combo; renaming uses the text box in SP_Name_Text
        ' instead.
        SP_Name_Combo.Visibility = Visibility.Visible
        SP_Name_Text.Visibility = Visibility.Collapsed

        UC_InfoLabel.UC_Title = "Das System benötigt für eine neue Kontrollart zwingend die Verbindung zu einer Arbeitsnummer. Alle Schadkatalogeinträge der neuen Kontrollart werden im Hintergrund damit verknüpft."

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Try
            ' Refreshes the combos of the main page registered under lngActDBObjectID before
            ' leaving; any exception is caught and ignored, so navigating back still happens.
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                DicMainPages(lngActDBObjectID).SetComboboxen(SQLConn)
            End Using
        Catch ex As Exception

        End Try

        ' Verlasse die Page; springe zur vorherigen Page zurück
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    ' Abbrechen => zurück zur Übersicht
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    ' Tabwechsel
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Debounce: an empty box filters at once (zero interval), any other text waits one second.
        ' Typing "ab" quickly stops the timer from "a" and starts a new one, so Search runs once,
        ' one second after the last key.
        If Not IsNothing(TimerSearchFlexiFields) Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        ' The handler is attached after Start; the first Tick is raised later by the dispatcher,
        ' so it is not missed.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(ByVal sender As Object, ByVal e As EventArgs)
        ' Stopping the timer makes each search run only once per pause in typing.
        If Not IsNothing(TimerSearchFlexiFields) Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            ' Every child of SP_Elements must be a UC_ElementAssigned, or the loop cast fails.
            For Each Elem As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring test on title or subtitle. An empty search text makes
                ' InStr return 1, so every element is shown; since each subtitle starts with
                ' "Gültig ab: ", typing "gültig" also matches every element.
                If InStr(Elem.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(Elem.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Elem.Visibility = Visibility.Visible
                Else
                    Elem.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Async Sub MI_Edit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1

        ' sender is the MenuItem whose Tag is the list built in LoadElements; tag(0) is the ID,
        ' tag(1) the short name.
        UC_ID.Content.children(0).text = sender.tag(0)
        SP_Name_Combo.Visibility = Visibility.Collapsed
        SP_Name_Text.Visibility = Visibility.Visible
        UC_NameText.Content.children(0).text = sender.tag(1)

        UC_InfoLabel.UC_Title = "Hier kann die Bezeichnung nur für das Modul Streckenkontrolle angepasst werden. Die normale Arbeitsbeschreibung für die Tätigkeitsberichte ändert sich dadurch nicht."
    End Sub

    Private Async Sub SaveData()
        Dim strName As String
        Dim strID As String

        Select Case ByteStatus
            Case 1 ' NEU - Da noch nicht vorhanden
                ' Requires a selected combo entry; otherwise nothing is saved and the form stays
                ' open.
                If String.IsNullOrEmpty(UC_Name.Content.children(0).text) Then Exit Sub
                Dim cboName As ComboBox = UC_Name.Content.children(0)
                If cboName.SelectedIndex = -1 Then Exit Sub
                Dim strFullName As String = cboName.Text
                ' Takes the text after the first "(" and drops its last character. Example:
                ' "Kontrolle (ABC)" splits into "Kontrolle " and "ABC)", which becomes "ABC". Text
                ' without "(" has no index 1, so the display text must contain one.
                strName = Split(strFullName, "(")(1)
                strName = Left(strName, Len(strName) - 1)

                ' The combo value is the ProbNr and is stored as the new row's ProbNr.
                strID = UC_Name.Content.children(0).selectedvalue

                If Len(strName) = 0 Then Exit Sub

                Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' If the ProbNr already exists the user must confirm; answering "Nein" leaves
                    ' without saving or reloading.
                    If CheckDublette() Then
                        If Not Await ShowMessageBox(CurrentWindow, "Kontrollart bereits vorhanden", "Diese Kontrollart ist bereits vorhanden. Soll diese trotzdem angelegt werden?" & vbCrLf & "Der alte Katalog wird dadurch nicht mehr sichtbar sein.", "Ja", "Nein", "", "", 0) Then
                            Exit Sub
                        End If
                    End If
                    ' Values are written as ready SQL literals with single quotes doubled. Name
                    ' and TeleKatalogHash are cut to 255 characters, Kurzname to 50, and the hash
                    ' is the name followed by "|". Numeric entries become strings through the
                    ' String dictionary. GueltigAb is the current time, so the new row heads the
                    ' list.
                    Dim dicValues As New Dictionary(Of String, String) From {
                                        {"ProbNr", "'" & Replace(strID, "'", "''") & "'"},
                                        {"TeleKatalogParentID", -1},
                                        {"TeleKatalogGruppeID", 0},
                                        {"Name", "'" & Replace(Left(strName, 255), "'", "''") & "'"},
                                        {"TeleKatalogHash", "'" & Replace(Left(strName, 255), "'", "''") & "|'"},
                                        {"Kurzname", "'" & Replace(Left(strName, 50), "'", "''") & "'"},
                                        {"GueltigAb", "'" & Functions.FormatDateToSQLDate(Now) & "'"},
                                        {"Verarbeitung", 0}
                                    }

                    SQL.InsertInto("tblTeleKatalog", dicValues, SQLConn)
                End Using

            Case 2 ' Update
                Dim strText As String = UC_NameText.Content.children(0).text
                ' An empty name saves nothing; names over 255 characters are rejected with a
                ' message instead of being cut.
                If Len(strText) = 0 Then Exit Sub
                If Len(strText) > 255 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Wert ist zu lang!", "Ok", "", "", "", 0)
                    Exit Sub
                End If

                ' Only the three name columns of the row whose TeleKatalogID is held in UC_ID are
                ' changed; Kurzname still gets only the first 50 characters.
                Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                    ' Updatewerte vorbereiten
                    Dim dicValues As New Dictionary(Of String, String) From {
                        {"Name", "'" & Replace(Left(strText, 255), "'", "''") & "'"},
                        {"TeleKatalogHash", "'" & Replace(Left(strText, 255), "'", "''") & "|'"},
                        {"Kurzname", "'" & Replace(Left(strText, 50), "'", "''") & "'"}
                    }

                    ' Tabelle updaten
                    SQL.UpdateTable("tblTeleKatalog", "TeleKatalogID", CLng(UC_ID.Content.children(0).text), "", dicValues, SQLConn)

                End Using
        End Select

        ' Liste aktualisieren
        LoadElements()

        ' TabkControl wieder auf den ersten Tab stellen
        MATC.SelectedIndex = 0

    End Sub

    Private Async Sub MI_Delete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Deletes only after confirmation. The status text depends on the count returned by
        ' SQL_Delete, and the list is reloaded in both cases.
        If Await ShowMessageBox(CurrentWindow, "Schadensgruppe löschen", "Möchten Sie die Schadensgruppe wirklich löschen?", "Ja", "Nein", "", "", 0) Then
            Dim lngAnz = Await SQL_Delete(CLng(sender.tag(0)))
            If lngAnz > 0 Then
                ShowStatusInfo("Eintrag erfolgreich gelöscht", "Green", 1, False)
            Else
                ShowStatusInfo("Eintrag konnte nicht gelöscht werden", "Red", 1, False)
            End If
            LoadElements()
        End If
    End Sub

    ' Lösche den Schadkatalog mit allen Unter-Einträgen
    Private Async Function SQL_Delete(TeleKatalogID As Long) As Task(Of Long)
        ' The ID goes into a table variable of type dbo.tblt_Stramot_teleKatIds, which is passed
        ' to dbo.Stramot_deleteKatalog. As a Long it can only add digits to the statement.
        Dim strSQL As String = "DECLARE @valToDelete dbo.tblt_Stramot_teleKatIds;
        INSERT INTO  @valToDelete(telekatalogId)
        VALUES (" & TeleKatalogID & ")
        EXEC dbo.Stramot_deleteKatalog 
        @toDelete = @valToDelete"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The procedure runs in one ReadCommitted transaction. Success commits and returns 1;
            ' any exception rolls back and returns 0, which makes the caller show the red message.
            Dim transaction As SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)

            Using sqlComm As New SqlCommand(strSQL, SQLConn, transaction)

                Try
                    sqlComm.ExecuteNonQuery()

                    transaction.Commit()

                    Return 1
                Catch ex As Exception
                    transaction.Rollback()
                    Return 0
                End Try
            End Using
        End Using
    End Function
End Class
