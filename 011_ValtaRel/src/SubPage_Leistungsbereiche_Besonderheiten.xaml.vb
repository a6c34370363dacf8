' Lists the client's absence types from tblFehlzeiten as UC_ElementAssigned cards in SP_Elements,
' and lets the user create, edit and delete their own absence types; in admin mode it also shows
' the entries of tblBesonderheiten that are not of type 'Fehlzeit', read-only. Each absence card
' carries a Tag list (ID, name, short name, hex color) that the edit and delete handlers read
' back. The edit handler copies that list into the form on the second MATC tab and sets ByteStatus
' to 2, while the New button clears the form and sets ByteStatus to 1. SaveData then validates,
' checks for duplicates, and inserts or updates a row in both tables under one shared ID before
' reloading the list. A debounced search box filters the cards by title and subtitle.
Imports System.Data.SqlClient
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports cyneren.base.Colors

Public Class SubPage_Leistungsbereiche_Besonderheiten

    ''' <summary>
    ''' Mode for SaveData: 1 after btnNew_Click (insert), 2 after MI_Edit_Click (update). The
    ''' initial 0 matches no Case, so saving in that state writes nothing and only reloads.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox

    ''' <summary>
    ''' Replaced by a new timer on every keystroke in TxtSearch_TextChanged, so only the last one
    ''' created is still pending.
    ''' </summary>
    Private TimerSearchFlexiFields As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Fixed absence IDs. Their cards get no delete item, their name fields are locked in the edit
    ''' form, and GetNextFehlzeitenID never hands them out for new rows.
    ''' </summary>
    Private lstAusnahmen As List(Of Long) = New List(Of Long)({1, 2, 3, 7, 12, 14, 15})

    ''' <summary>
    ''' Set after a successful save, so that Abort knows to call RefreshPageData before leaving the
    ''' page.
    ''' </summary>
    Private boolChangeData As Boolean = False

    ''' <summary>
    ''' Shows the list tab first, then wires the search box before LoadElements runs. LoadElements
    ''' clears the search text, which triggers the search handler.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Ansichten zurücksetzen
        MATC.SelectedIndex = 0

        SetHandler()
        LoadElements()
    End Sub
    ''' <summary>
    ''' The search text box is assumed to be the first child of UC_Search's content. The cast to
    ''' TextBox fails if that layout changes.
    ''' </summary>
    Private Sub SetHandler()
        'Handler setzen

        'Suche
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    ''' <summary>
    ''' Rebuilds every card from the database, so it is called after each save and delete. Clearing
    ''' the search text fires TextChanged, which schedules a zero-delay search and makes all new
    ''' cards visible.
    ''' </summary>
    Private Sub LoadElements()
        'Datenquelle laden und LB anzeigen
        SP_Elements.Children.Clear()

        'Suchfeld zurücksetzen
        UC_Search.Content.children(0).text = ""

        'Elemente laden
        strSQL = "SELECT * FROM tblFehlzeiten WHERE ClientID=@ClientID"

        ' Each query opens its own short-lived connection, and the Using blocks close the reader,
        ' command and connection even if a row throws.
        Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using comm As SqlCommand = New SqlCommand(strSQL, conn)

                'Parameter setzen
                comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using oleRead As SqlDataReader = comm.ExecuteReader
                    While oleRead.Read
                        ' A row whose values fail to convert or render is left out, and the loop
                        ' goes on with the next row.
                        Try

                            'Bezeichnung if notNothing
                            Dim lngID As Long = oleRead("FehlzeitenID")
                            Dim strKurzbez As String = Nz(oleRead("Kurzbez"), "")
                            Dim strLeistungsbereich As String = "Fehlzeit"
                            ' The title joins name and short name, e.g. "Krank" and "K" give
                            ' "Krank (K)". With no short name it reads "Krank ()".
                            Dim strTitle As String = Nz(oleRead("Fehlzeiten"), Nothing) & " (" & strKurzbez & ")"
                            Dim strSQLColor As String = Nz(oleRead("HexFarbe"), Nothing)

                            ' A missing HexFarbe falls back to the gray #8e8e93, the same default
                            ' MI_Edit_Click uses when it fills the color button.
                            Dim ActColor As SolidColorBrush = New BrushConverter().ConvertFromString(If(Not strSQLColor Is Nothing, strSQLColor, "#8e8e93"))

                            Dim NewElementAssigned As UC_ElementAssigned = New UC_ElementAssigned
                            With NewElementAssigned
                                .UC_Title = strTitle
                                .UC_SubTitle = strLeistungsbereich
                                .Margin = New Thickness(5, 2.5, 5, 2.5)
                                .UC_IsEditDDBVisibility = Visibility.Visible
                                .UC_DDBEditText = "Bearbeiten"
                                .UC_ShowMouseOverEffect = True
                                .UC_ElementBackground = ActColor
                            End With

                            'Kontextmenü hinzufügen
                            Dim DDB As MahApps.Metro.Controls.DropDownButton = NewElementAssigned.ObjDDB

                            Dim MI_Edit As MenuItem = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                            DDB.Items.Add(MI_Edit)

                            Dim MI_Delete As MenuItem = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}

                            'Bestimmte ID ausschließen vom Löschen
                            If Not lstAusnahmen.Contains(lngID) Then
                                DDB.Items.Add(MI_Delete)

                                NewElementAssigned.UC_SubBorderRightText = "Eigene Fehlzeit"
                                NewElementAssigned.UC_SubBorderRightForeground = clsThememanager.Default_Blue
                                NewElementAssigned.UC_SubBorderRightBackcolor = clsThememanager.Default_Blue_Light3
                                NewElementAssigned.UC_SubBorderRightWidth = 130
                                NewElementAssigned.UC_SubBorderRightVisible = Visibility.Visible
                            Else
                                NewElementAssigned.UC_SubBorderRightText = "Fixierte Fehlzeit"
                                NewElementAssigned.UC_SubBorderRightForeground = clsThememanager.Default_SlateGray
                                NewElementAssigned.UC_SubBorderRightBackcolor = clsThememanager.Default_SlateGray_Light
                                NewElementAssigned.UC_SubBorderRightWidth = 130
                                NewElementAssigned.UC_SubBorderRightVisible = Visibility.Visible
                            End If

                            'Tag setzen
                            Dim lstData As List(Of String) = New List(Of String)
                            ' Tag layout read by MI_Edit_Click and MI_Delete_Click: index 0 is the
                            ' ID, 1 the name, 2 the short name and 3 the raw hex color. Index 3
                            ' stays Nothing when no color is stored, so that the editor applies
                            ' the gray default.
                            lstData.Add(oleRead("FehlzeitenID"))
                            lstData.Add(Nz(oleRead("Fehlzeiten"), Nothing))
                            lstData.Add(Nz(oleRead("Kurzbez"), ""))
                            lstData.Add(strSQLColor)

                            MI_Edit.Tag = lstData
                            MI_Delete.Tag = lstData
                            NewElementAssigned.Tag = lstData

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' Clicking the card itself opens the editor too. The handler reads the
                            ' card's Tag, which is the same list as on the menu items.
                            AddHandler NewElementAssigned.MouseUp, AddressOf MI_Edit_Click

                            SP_Elements.Children.Add(NewElementAssigned)
                        Catch ex As Exception

                        End Try
                    End While
                End Using
            End Using
        End Using

        'Falls entsprechender Benutzer, dann zusätzlich Besonderheiten anzeigen
        If boolAdminMode Then
            ' Rows typed 'Fehlzeit' are excluded because SaveData creates one of those for every
            ' absence type, and those are already shown above.
            strSQL = "SELECT * FROM tblBesonderheiten WHERE ClientID=@ClientID AND Typ<>'Fehlzeit'"

            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using comm As SqlCommand = New SqlCommand(strSQL, conn)

                    'Parameter setzen
                    comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                    Using oleRead As SqlDataReader = comm.ExecuteReader
                        While oleRead.Read
                            Try

                                Dim Bereich As String = Nz(oleRead("Typ"), Nothing)
                                Dim Bezeichnung As String = Nz(oleRead("Besonderheiten"), Nothing)
                                Dim ActColor As SolidColorBrush = clsThememanager.White

                                Dim NewElementAssigned As UC_ElementAssigned = New UC_ElementAssigned
                                With NewElementAssigned
                                    .UC_Title = Bezeichnung
                                    .UC_SubTitle = Bereich
                                    .Margin = New Thickness(5, 2.5, 5, 2.5)
                                    .UC_IsEditDDBVisibility = Visibility.Visible
                                    .UC_DDBEditText = "Bearbeiten"
                                    .UC_ShowMouseOverEffect = True
                                    .UC_ElementBackground = ActColor
                                End With

                                'Unbenutzbar machen, ist nur zur Ansicht
                                NewElementAssigned.IsEnabled = False
                                NewElementAssigned.Opacity = 0.75
                                'Füge Border für fixierte Elemente hinzu
                                NewElementAssigned.UC_SubBorderRightText = "Fixierte Besonderheit"
                                NewElementAssigned.UC_SubBorderRightForeground = clsThememanager.Default_SlateGray
                                NewElementAssigned.UC_SubBorderRightBackcolor = clsThememanager.Default_SlateGray_Light
                                NewElementAssigned.UC_SubBorderRightWidth = 130
                                NewElementAssigned.UC_SubBorderRightVisible = Visibility.Visible

                                'Ins SP hinzufügen
                                SP_Elements.Children.Add(NewElementAssigned)
                            Catch ex As Exception

                            End Try
                        End While
                    End Using
                End Using
            End Using
        End If

        'Anzahl der Elemente prüfen
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Textblöcke füllen
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ''' <summary>
    ''' Async Sub, so callers do not wait for it. An early Exit after a message box leaves the form
    ''' and ByteStatus as they are, so the user can correct the input and save again.
    ''' </summary>
    Private Async Sub SaveData()
        ' CheckBeforeSave gets the page and returns an empty string when every check passes; any
        ' text is shown as the error.
        Dim strMessage = CheckBeforeSave(Me)
        If Len(strMessage) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMessage)
            Exit Sub
        End If

        'Falls Datensatz bereits auf Datenbank abgelegt wurde
        If CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Besonderheit existiert bereits.")
            Exit Sub
        End If

        'Wenn Plausibilisierung ohne Fehler, dann Daten aktualisieren/hinzufügen
        Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Select Case ByteStatus
                Case 1
                    ' Both inserts reuse the connection from which the ID was reserved. A return
                    ' of 0 means that no free ID was found within the search range.
                    Dim lngFehlzeitenID = GetNextFehlzeitenID(conn)
                    If lngFehlzeitenID <> 0 Then
                        'Daten in tblFehlzeiten hinzufügen
                        Dim SQLData As New Dictionary(Of String, String)
                        ' Values are stored as ready-made SQL literals. Doubling each apostrophe
                        ' keeps a name such as "Arzt's" from ending the literal early.
                        SQLData.Add("Fehlzeiten", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                        SQLData.Add("Kurzbez", "'" & Replace(UC_Kurzbezeichnung.Content.children(0).text, "'", "''") & "'")
                        SQLData.Add("Farbe", "'" & Replace(GetAccessFromHex(btnColor.Background.ToString), "0", "1") & "'")
                        ' SolidColorBrush.ToString yields the "#AARRGGBB" form. CheckDublette
                        ' compares HexFarbe against the same string, so both places must format it
                        ' alike.
                        SQLData.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                        SQLData.Add("FehlzeitenID", lngFehlzeitenID)
                        SQLData.Add("ClientID", lngActClientID)

                        'Daten einfügen
                        InsertInto("tblFehlzeiten", SQLData, conn)

                        'Daten in tblBesonderheiten hinzufügen
                        SQLData = New Dictionary(Of String, String)
                        ' The tblBesonderheiten twin gets the same ID and the type 'Fehlzeit'.
                        ' MI_Delete_Click removes both rows by that shared ID, and the admin list
                        ' hides them by that type.
                        SQLData.Add("Besonderheiten", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                        SQLData.Add("Typ", "'Fehlzeit'")
                        SQLData.Add("BesonderheitenID", lngFehlzeitenID)
                        SQLData.Add("ClientID", lngActClientID)

                        'Daten einfügen
                        InsertInto("tblBesonderheiten", SQLData, conn)
                    Else
                        Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fehler beim Anlegen")
                        Exit Sub
                    End If
                Case 2
                    'Daten in tblFehlzeiten aktualisieren
                    Dim SQLData As New Dictionary(Of String, String)
                    SQLData.Add("Fehlzeiten", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                    SQLData.Add("Kurzbez", "'" & Replace(UC_Kurzbezeichnung.Content.children(0).text, "'", "''") & "'")
                    SQLData.Add("Farbe", Replace(GetAccessFromHex(btnColor.Background.ToString), "0", "1"))
                    SQLData.Add("HexFarbe", "'" & btnColor.Background.ToString & "'")
                    ' The ID comes from the hidden UC_ID field that MI_Edit_Click filled. The same
                    ' ID selects the row in both tables.
                    UpdateTable("tblFehlzeiten", "FehlzeitenID", UC_ID.Content.children(0).text, "", SQLData, conn)

                    'Daten in tblBesonderheiten aktualisieren
                    SQLData = New Dictionary(Of String, String)
                    SQLData.Add("Besonderheiten", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                    ' Only the description is copied to tblBesonderheiten; short name and color
                    ' exist only in tblFehlzeiten.
                    UpdateTable("tblBesonderheiten", "BesonderheitenID", UC_ID.Content.children(0).text, "", SQLData, conn)
            End Select
        End Using

        'Daten neu laden
        LoadElements()

        'Ansichten zurücksetzen
        MATC.SelectedIndex = 0
        ' Reload and tab switch run after every save, also when ByteStatus is 0 and nothing was
        ' written.
        boolChangeData = True
    End Sub
    ''' <summary>
    ''' Scans upward from GetNextMaxIDFromTable's result, skipping the fixed IDs and any ID that
    ''' already has a tblBesonderheiten row for this client. For example, a start of 12 is fixed and
    ''' skipped; 13 is returned if no row uses it. At most 101 candidates are tried.
    ''' </summary>
    Private Function GetNextFehlzeitenID(SQLConn As SqlConnection) As Long
        Dim intTryCount = 0
        Dim lngFehlzeitenID As Long = GetNextMaxIDFromTable("tblFehlzeiten", "FehlzeitenID", SQLConn)
        Do
            If Not lstAusnahmen.Contains(lngFehlzeitenID) Then
                'Wenn Datensatz noch nicht vorhanden, dann verzweigen
                Dim strSQL As String = "SELECT * FROM tblBesonderheiten WHERE BesonderheitenID=@ID and ClientID=@ClientID"

                ' The Using closes the reader before the next pass issues another command on the
                ' same connection.
                Using cmd As SqlCommand = New SqlCommand(strSQL, SQLConn)
                    'Parameter setzen
                    cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    cmd.Parameters.AddWithValue("@ID", lngFehlzeitenID)

                    Using oleRead As SqlDataReader = cmd.ExecuteReader
                        If Not oleRead.HasRows Then
                            Return lngFehlzeitenID
                        End If
                    End Using
                End Using
            End If
            lngFehlzeitenID += 1
            intTryCount += 1
        Loop Until intTryCount > 100

        'Hier Suche nicht erfolgreich
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when the entered values clash with a stored absence type of this client.
    ''' </summary>
    Private Function CheckDublette()
        Dim strSQL As String

        ' For new entries, a match on the name or the short name alone already counts as a
        ' duplicate.
        If ByteStatus = 1 Then
            'Über Bezeichnung prüfen
            strSQL = "SELECT Fehlzeiten
            FROM tblFehlzeiten
            WHERE ClientID=@ClientID AND (Fehlzeiten=@Fehlzeiten OR Kurzbez=@Kurzbez)"

            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using comm As SqlCommand = New SqlCommand(strSQL, conn)

                    'Parameter setzen
                    comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    comm.Parameters.AddWithValue("@Fehlzeiten", UC_Beschreibung.Content.children(0).text)
                    comm.Parameters.AddWithValue("@Kurzbez", UC_Kurzbezeichnung.Content.children(0).text)

                    Using oleRead As SqlDataReader = comm.ExecuteReader
                        If oleRead.HasRows Then
                            Return True
                        End If
                    End Using
                End Using
            End Using
        End If


        'Über Bezeichnung prüfen
        'Auch prüfen ob Fehlzeit mit identischen Faktoren bereits vorhanden, unabhängig vom Datenfeld ID
        strSQL = "SELECT Fehlzeiten
            FROM tblFehlzeiten
            WHERE ClientID=@ClientID AND Fehlzeiten=@Fehlzeiten AND Kurzbez=@Kurzbez AND HexFarbe=@Hex"

        Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using comm As SqlCommand = New SqlCommand(strSQL, conn)

                'Parameter setzen
                comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                comm.Parameters.AddWithValue("@Fehlzeiten", UC_Beschreibung.Content.children(0).text)
                comm.Parameters.AddWithValue("@Kurzbez", UC_Kurzbezeichnung.Content.children(0).text)
                ' Compared against the string stored in HexFarbe, so colors match only when both
                ' are in the same "#AARRGGBB" text form.
                comm.Parameters.AddWithValue("@Hex", btnColor.Background.ToString)

                Using oleRead As SqlDataReader = comm.ExecuteReader
                    If oleRead.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        'Kein Datensatz vorhanden
        Return False
    End Function

    ''' <summary>
    ''' Sets the insert mode before the form is shown and cleared, so that SaveData takes the insert
    ''' branch.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        'Status anpassen, dann Anlegen-Page laden
        ByteStatus = 1
        MATC.SelectedIndex = 1

        'Alle Felder zurücksetzen
        ResetFields()
    End Sub
    ''' <summary>
    ''' Clears the form and re-enables the name fields, which MI_Edit_Click may have locked for a
    ''' fixed ID.
    ''' </summary>
    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
        UC_Beschreibung.IsEnabled = True
        UC_Kurzbezeichnung.IsEnabled = True
        UC_InfoFix.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Leaves the page through SwitchLockScreen, refreshing the parent data first only when
    ''' something was saved.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData Then
            RefreshPageData()
        End If

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
    ''' <summary>
    ''' Returns to the list without saving; ByteStatus keeps its last value until New or Edit sets
    ''' it again.
    ''' </summary>
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    ''' <summary>
    ''' Serves both the menu item and the card's MouseUp. Either way sender.Tag is the list built in
    ''' LoadElements, and the code reads it late-bound.
    ''' </summary>
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        'Set Status
        ByteStatus = 2

        'Ansicht wechseln
        MATC.SelectedIndex = 1

        'Textfelder füllen
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Beschreibung.Content.children(0).text = sender.tag(1)
        UC_Kurzbezeichnung.Content.children(0).text = sender.tag(2)

        ' Tag index 3 is Nothing when no color is stored, and then the same gray default as in the
        ' list is used.
        Dim ActColor As SolidColorBrush = New BrushConverter().ConvertFromString(If(Not (sender.tag(3)) Is Nothing, sender.tag(3), "#8e8e93"))
        btnColor.Background = ActColor

        'Falls Datensatz dem gesperrten Datensatz entspricht, dann Button sperren
        If lstAusnahmen.Contains(sender.tag(0)) Then
            UC_Beschreibung.IsEnabled = False
            UC_Kurzbezeichnung.IsEnabled = False
            UC_InfoFix.Visibility = Visibility.Visible
        Else
            UC_Beschreibung.IsEnabled = True
            UC_Kurzbezeichnung.IsEnabled = True
            UC_InfoFix.Visibility = Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Only reachable for IDs outside lstAusnahmen, since fixed cards get no delete item. Both
    ''' tables are cleared by the shared ID, and the list is rebuilt only if the user confirms.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        'Sicherheitsabfrage, dann Fehlzeit und Besonderheit löschen
        If Await ShowMessageBox(CurrentWindow, "Fehlzeit löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0) Then
            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' CLng turns the ID string from the Tag into a number before it is joined into the
                ' statement.
                ExecuteSQLString("DELETE FROM tblFehlzeiten WHERE FehlzeitenID=" & CLng(sender.tag(0)) & " AND ClientID=" & lngActClientID & "", conn, 0, Nothing)
                ExecuteSQLString("DELETE FROM tblBesonderheiten WHERE BesonderheitenID=" & CLng(sender.tag(0)) & " AND ClientID=" & lngActClientID & "", conn, 0, Nothing)
            End Using

            'Daten neu laden
            LoadElements()
        End If
    End Sub
    ''' <summary>
    ''' Debounce: every keystroke discards the pending timer and starts a new one. Non-empty text is
    ''' searched one second after the last keystroke; an emptied box is handled at once so that all
    ''' cards show again.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Timer stoppen, Stop wird auch bei erstmaligem Start aufgerufen. Deswegen Null-Check!
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        'Timer Initilaisieren, je nach Laenge des Suchbegriffes verschiedene Intervaldauern
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached after Start; the tick still reaches it because it fires later on
        ' the dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Stopping the timer first makes each timer trigger the search only once.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        'Timer stoppen
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        'Suche starten
        Search()
    End Sub
    ''' <summary>
    ''' The match ignores case and looks for a substring in either the title or the subtitle. Empty
    ''' search text is found in any non-empty title, so clearing the box makes all cards visible
    ''' again.
    ''' </summary>
    Private Sub Search()
        'Checken ob Suchfeld irgendwo bei Besonderheiten, Beschreibung vorkommt in Suchbegriff
        If Not IsNothing(TxtSearch) Then
            'In allen ElementAssigned suchen
            For Each ObjBox As UC_ElementAssigned In SP_Elements.Children
                If InStr((ObjBox.UC_Title & "").ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(ObjBox.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    ObjBox.Visibility = Visibility.Visible
                Else
                    ObjBox.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        'Farbdialog öffnen und Farbe in Button aktualisieren
        btnColor.Background = GetColorFromDialog()
    End Sub
    ''' <summary>
    ''' Uses the Windows Forms color dialog and converts the result into a WPF brush. The alpha
    ''' channel is always opaque, so the stored hex reads "#FF" followed by the RGB digits.
    ''' </summary>
    Public Function GetColorFromDialog() As SolidColorBrush
        Dim colorDialog As New System.Windows.Forms.ColorDialog()

        If colorDialog.ShowDialog() Then

            Dim Farbe = colorDialog.Color
            'Schwarz anpassen
            If Farbe.Name = "Black" Then
                Return New SolidColorBrush(System.Windows.Media.Colors.Black)
            Else
                Return New SolidColorBrush(System.Windows.Media.Color.FromRgb(Farbe.R, Farbe.G, Farbe.B))
            End If
        Else
            ' A dialog that does not report a choice yields black, which replaces the button's
            ' previous color.
            Return New SolidColorBrush(System.Windows.Media.Colors.Black)
        End If
    End Function
End Class
