' Keeps the active client's priorities in tblPrioritäten: it lists them, filters them with a
' search box, and lets the user add, edit or delete one. The tab control MATC switches between the
' overview (index 0) and the input form (index 1). ByteStatus records whether the next save
' inserts (1) or updates (2). Each list element and its two menu items share a tag list holding
' the row's ZustandsID and priority text, which the edit and delete handlers read. Every save or
' delete reloads the list, and a save sets boolChangeData so that Abort refreshes the page data.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports cyneren.base

Public Class SubPage_Auftragsmanager_Prioritaeten

    ''' <summary>
    ''' Stays 0 until btnNew_Click sets 1 or MI_Edit_Click sets 2; with 0, SaveData writes nothing
    ''' but still reloads the list and switches back to the overview.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox
    ''' <summary>
    ''' TxtSearch_TextChanged replaces this instance on every keystroke, so the first instance is
    ''' only ever stopped, never started.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Only SaveData sets this to True, and Abort reads it to decide whether page data must be
    ''' refreshed.
    ''' </summary>
    Private boolChangeData As Boolean = False

    ''' <summary>
    ''' ProzessWindow geladen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' SetHandler runs before LoadElements so that TxtSearch is already set when LoadElements
        ' clears the search text.
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        'Searchtextbox in variable speichern
        TxtSearch = UC_Search.Content.children(0)

        'eventhahndler setzen
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ''' <summary>
    ''' Alle Ressourcen werden geladen
    ''' </summary>
    Private Sub LoadElements()
        Dim UC As UC_ElementAssigned
        Dim DDBMenuItem_Edit As MenuItem
        Dim DDBMenuItem_Delete As MenuItem

        ' Old elements and the search text are cleared first, so a reload always shows the full,
        ' unfiltered list.
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""
        ' Only rows of the active client with a non-null priority are loaded, in ascending
        ' priority order.
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT * FROM tblPrioritäten WHERE ClientID=@ClientID AND Priorität is not null ORDER BY Priorität"
        Using conn = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            Using command As SqlCommand = New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conn)
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = Mod_Funktionen.lngActClientID
                Using reader As SqlDataReader = command.ExecuteReader()

                    While reader.Read
                        Dim strTitle As String = Nz(reader("Priorität"), Nothing)

                        UC = New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                             .UC_IsEditDDBVisibility = Visibility.Visible,
                             .UC_DDBEditText = "Bearbeiten",
                             .UC_ShowMouseOverEffect = True,
                             .UC_IsBorderVisibility = Visibility.Collapsed
                        }

                        ' The element's drop-down is used as an ItemsControl so that the edit and
                        ' delete menu items can be added to it.
                        Dim ddb As ItemsControl = UC.ObjDDB
                        'Menüeinträge erstellen
                        DDBMenuItem_Edit = New MenuItem With {
                            .Header = "Editieren",
                            .Template = DirectCast(FindResource("Template_DDBMenuItem_Edit"), ControlTemplate)
                        }
                        ddb.Items.Add(DDBMenuItem_Edit)
                        DDBMenuItem_Delete = New MenuItem With {
                            .Header = "Löschen",
                            .Template = DirectCast(FindResource("Template_DDBMenuItem_Delete"), ControlTemplate)
                        }
                        ddb.Items.Add(DDBMenuItem_Delete)
                        ' Index 0 holds ZustandsID and index 1 holds the priority text; one list
                        ' instance is shared by the element and both menu items, so every handler
                        ' reads the same values whichever sender fired.
                        Dim tags As New List(Of String)
                        tags.Add(reader("ZustandsID"))
                        tags.Add(Nz(reader("Priorität"), Nothing))

                        DDBMenuItem_Edit.Tag = tags
                        DDBMenuItem_Delete.Tag = tags
                        UC.Tag = tags

                        AddHandler DDBMenuItem_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler DDBMenuItem_Delete.Click, AddressOf MI_Delete_Click
                        ' A mouse-up on the element itself also opens the edit form, with the
                        ' element as the sender.
                        AddHandler UC.MouseUp, AddressOf MI_Edit_Click

                        SP_Elements.Children.Add(UC)
                    End While
                End Using
            End Using
        End Using

        ' The no-data hint appears only when the query returned no rows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Anzahl dem Nutzermitteilen
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    ''' <summary>
    ''' Speicher Button wurde geklickt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Neu Button wurde geklickt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the next save as an insert; the priority box is cleared so text from an earlier
        ' edit does not carry over.
        ByteStatus = 1
        MATC.SelectedIndex = 1

        'Textbox leeren
        UC_Priorität.Content.children(0).text = ""
    End Sub

    ''' <summary>
    ''' Abbrechen für einen Page-Reload
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        ' Page data is refreshed only after a save; either way SwitchLockScreen is then called
        ' with False for the current module and page source.
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Abbrechen für die Eingabe
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        ' Returns to the overview without saving; ByteStatus and the form fields keep their
        ' values.
        MATC.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Farbe der ausgewählten Ressveränern
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'TimerObjekt mit dem sender Objekt erzeugen
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        ' Debounce: an empty search filters at once through a zero interval; any other text waits
        ' one second, and because each keystroke stops the previous timer, the filter runs one
        ' second after the last keystroke.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                    .Interval = New TimeSpan(0, 0, 0)
                }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                   .Interval = New TimeSpan(0, 0, 1)
               }
        End If

        'Timer starten und eventhandler setzen
        TimerSearchFlexiFields.Start()
        ' The handler is attached to the newly created timer, so each timer carries one Tick
        ' handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stopping the timer at the first tick makes each timer filter only once.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        'Timer anhalten
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        'Daten filtern
        Search()
    End Sub

    Private Sub Search()

        'Falls Suchbox nicht vorhanden ist, Methode beenden.
        If IsNothing(TxtSearch) Then
            Exit Sub
        End If

        'Alle Elemente des Suchfeldes bearbeiten
        For Each UC As UC_ElementAssigned In SP_Elements.Children

            'Daten Filtern und Sichtbarkeit manipulieren
            If InStr(UC.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(UC.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                'Wenn Wert gefunden, Element anzeigen
                UC.Visibility = Visibility.Visible
            Else
                'Wenn Wert NICHT gefunden, Element verstecken
                UC.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prio löschen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' Only a confirmed dialog (True) leads to the delete.
        Dim msg As Boolean = Await ShowMessageBox(CurrentWindow, "Priorität löschen", "Möchten Sie wirklich diese Priorität löschen?", "Ja", "Nein", "", "", 0)
        If msg = True Then
            Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The ZustandsID from tag index 0 goes through CLng, so only a number is placed in
                ' the statement.
                SQL.ExecuteSQLString("DELETE FROM tblPrioritäten WHERE ZustandsID=" & CLng(sender.tag(0)) & "", conn, 0, Nothing)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Prioritäten editieren
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the next save as an update; the ID box is filled so that SaveData can read back
        ' which row to change.
        ByteStatus = 2

        'Wechseln zur Detailpage!
        MATC.SelectedIndex = 1

        'Daten anzeigen
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Priorität.Content.children(0).text = sender.tag(1)

    End Sub

    ''' <summary>
    ''' Datens spreichern
    ''' </summary>
    Private Async Sub SaveData()
        Dim strPriorität As String

        'Prüfen, ob alle wichtigen Felder ausgefüllt sind
        strPriorität = UC_Priorität.Content.children(0).text
        ' Empty priority text is rejected with a message; nothing is saved and the form stays
        ' open.
        If Len(strPriorität) = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Die Priorität muss gefüllt sein.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Select Case ByteStatus
                Case 1   ' Neu
                    Dim dict As New Dictionary(Of String, String)
                    ' Dictionary values are SQL literals, so the text is wrapped in single quotes
                    ' with inner quotes doubled, e.g. O'Neil becomes 'O''Neil'; ClientID is passed
                    ' as numeric text.
                    dict.Add("Priorität", "'" & Replace(strPriorität, "'", "''") & "'")
                    dict.Add("ClientID", lngActClientID)
                    SQL.InsertInto("tblPrioritäten", dict, conn)

                Case 2   ' Ändern
                    'Aktuelle ID des editierten Auftrages holen
                    Dim lngActAuftragsID As Long = UC_ID.Content.children(0).text

                    ' Update the existing record
                    Dim UpdateDict As New Dictionary(Of String, String)
                    UpdateDict.Add("Priorität", "'" & Replace(strPriorität, "'", "''") & "'")
                    ' Only the priority column of the row whose ZustandsID matches is updated.
                    SQL.UpdateTable("tblPrioritäten", "ZustandsID", lngActAuftragsID, "", UpdateDict, conn)

            End Select
        End Using

        ' The list is reloaded before switching to the overview so that it shows the saved change.
        LoadElements()

        'Wechseln zur Übersichtsmaske!
        MATC.SelectedIndex = 0

        boolChangeData = True

    End Sub

End Class
