' Lists the flexi sources from the local SQLite database so that a user's flexi column settings
' can be reset one source at a time. LoadElements reads the sources, keeps only the land-register
' sources whose view name matches the current client, and builds one element for each source. Each
' element has a reset menu item tagged with its source ID. MI_Edit_Click asks for confirmation and
' then resets the current user's settings for that source on the SQL Server database. A search box
' filters the visible elements through a debounce timer, and SaveData runs the page check before
' it reloads the list.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports System.Windows.Threading

Class SubPage_AdminResetFlexiColumns

    Dim TxtSearch As TextBox
    ''' <summary>
    ''' A new instance replaces this one on every text change, and the previous instance is stopped
    ''' first, so only the most recent pending search ever fires.
    ''' </summary>
    Dim TimerSearchFlexiFields As New DispatcherTimer

    ''' <summary>
    ''' The handlers are wired before loading, so clearing a non-empty search field inside
    ''' LoadElements raises TextChanged and schedules an immediate search over the rebuilt list.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetHandler()
        LoadElements()
    End Sub

    ''' <summary>
    ''' Setzt die Handler für Änderungen im Layout
    ''' </summary>
    Private Sub SetHandler()
        ' This late-bound lookup takes the first child of the search control's content and expects
        ' it to be a TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ''' <summary>
    ''' Lädt die verfügbaren Fields
    ''' </summary>
    Private Sub LoadElements()
        Dim strSQL As String
        Dim lngSourceID As Long
        Dim strModul As String
        Dim oncAsc As SQLiteConnection

        ' The list is rebuilt from scratch, so reloading after a save never duplicates entries.
        SP_Elements.Children.Clear()

        'Flexiseach-Field leeren
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblFlexiSource " &
                 " WHERE Modul IS NOT NULL" &
                 " Order by Modul"

        Using oncLocal As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using objCommand As New SQLiteCommand(strSQL, oncLocal)
                Using objReader As SQLiteDataReader = objCommand.ExecuteReader

                    'Daten auslesen
                    Do While objReader.Read

                        'SourceID auslesen
                        lngSourceID = objReader("FlexiSourceID")

                        'Modul auslesen
                        strModul = objReader("Modul")

                        'Kataster-Elemente nur für den aktuellen Mandanten anzeigen
                        If InStr(strModul.ToLower, "kataster") > 0 Then

                            Dim strView = Nz(objReader("TableOrView"), Nothing)

                            ' A land-register source whose view name is null or empty skips the
                            ' client check and is always listed.
                            If Len(strView) > 0 Then

                                ' A land-register source stays only if the current client ID
                                ' appears as a whole number in its view name, e.g. client 7 keeps
                                ' "vwKataster7" and skips "vwKataster8" and "vwKataster17".
                                If Not Regex.IsMatch(strView, "(?<!\d)" & lngActClientID & "(?!\d)") Then
                                    ' The element for this source is skipped, so it neither
                                    ' appears in the list nor counts toward the total.
                                    Continue Do
                                End If

                            End If

                        End If

                        'Neuen Eintrag erzeugen
                        Dim UC_AddElement As New UC_ElementAssigned

                        UC_AddElement.UC_Title = strModul
                        ' Putting the ID in the subtitle lets the search match on it, so typing
                        ' "12" keeps SourceID 12, 120 and 312 visible.
                        UC_AddElement.UC_SubTitle = "SourceID: " & lngSourceID
                        UC_AddElement.UC_IsBorderVisibility = Visibility.Collapsed
                        UC_AddElement.Margin = New Thickness(5, 2.5, 5, 2.5)
                        UC_AddElement.UC_IsEditDDBVisibility = Visibility.Visible
                        UC_AddElement.UC_ShowMouseOverEffect = True

                        'Item hinzufügen
                        With UC_AddElement.ObjDDB

                            'Eintrag löschen
                            Dim MI_Edit = New MenuItem With {
                                        .Header = "Zurücksetzen",
                                        .Template = FindResource("Template_DDBMenuItem_Delete")
                                    }
                            .Items.Add(MI_Edit)

                            'tag übertragen
                            MI_Edit.Tag = lngSourceID
                            ' Both objects carry the source ID, and MI_Edit_Click reads it from
                            ' the clicked menu item passed as sender.
                            UC_AddElement.Tag = lngSourceID

                            'Handler hinzufügen
                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        End With

                        'Element hinzufügen
                        SP_Elements.Children.Add(UC_AddElement)

                    Loop

                End Using
            End Using
        End Using

        'Falls keine Elemente vorhanden sind, NoData anzeigen
        If SP_Elements.Children.Count = 0 Then
            ' An empty list can come from no sources at all or from every land-register source
            ' being filtered out by client.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Anzahl anzeigen
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        'Vorhandene Änderungen verwerfen
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        'Foreground anpassen
        SetMTCForecolor(sender, e)
    End Sub

#Region "Events Flexisearch"
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Empty text searches at once with a zero interval, and any other text waits one second
        ' after the last keystroke. Appending "" keeps a null Text from failing.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' Each new timer gets exactly one Tick handler, and older timers are only stopped, not
        ' reused.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer on its first tick makes the search one-shot, because a
        ' DispatcherTimer would otherwise repeat it every interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    Private Sub Search()
        Dim PageElement As UC_ElementAssigned

        If Not IsNothing(TxtSearch) Then

            'Alle items in der Ansicht durchsuchen
            For Each PageElement In SP_Elements.Children

                With PageElement
                    ' The match is a case-insensitive substring test on the title or subtitle.
                    ' With empty search text, InStr returns 1, so every element becomes visible
                    ' again.
                    If InStr(.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                        PageElement.Visibility = Visibility.Visible
                    Else
                        PageElement.Visibility = Visibility.Collapsed
                    End If
                End With
            Next
        End If
    End Sub

#End Region

#Region "EditAssignments"

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        'Abfrage, ob das Feld wirklich zurückgesetzt werden soll
        Dim intReturn = Await ShowMessageBox(CurrentWindow, "Flexieinstellungen zurücksetzen", "Möchten Sie wirklich die Flexieinstellungen zurücksetzen?", "Ja", "Nein", "", "", 0)

        ' The result is used as a Boolean, so any nonzero return proceeds with the reset.
        If intReturn Then
            'Benutzerdefinierte Felder für den Benutzer zurücksetzen
            Using oncAsc As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Only the current user's settings for the clicked source are reset, and the Using
                ' block closes the connection right afterwards.
                SQL.ResetFlexiColumnUserSettings(lngActUserID, sender.tag, oncAsc)
            End Using

            'Infobox einblenden
            ShowStatusInfo("Flexieinstellungen zurückgesetzt", "Green", 1, False)
        End If

    End Sub

#End Region

#Region "SaveData"

    ''' <summary>
    ''' As an Async Sub this runs without the caller waiting on it. The list reloads only after the
    ''' check passes.
    ''' </summary>
    Private Async Sub SaveData()
        Dim strMessage As String

        'Check
        strMessage = CheckBeforeSave(Me, True, False)

        ' A non-empty message means the check failed, so the reload is skipped and the current
        ' list stays as it is.
        If Len(strMessage) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMessage, "Ok", "", "", "", 0)
            Exit Sub
        End If

        'Daten aktualisieren
        Using oncAsc As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Nothing to do
        End Using

        'Elemente neu laden
        LoadElements()

    End Sub

#End Region

End Class
