' Lists, searches, creates, renames and deletes the client's device groups, and can push group
' prices onto the client's vehicles and devices for the current year. LoadElements reads every
' group of the current client into clickable cards. Each card carries a list of ID, name and price
' that the edit and delete handlers read back. ByteStatus selects between insert and update when
' SaveData and CheckDublette run, so an edit or new action must set it before saving.
' boolChangeData tells Abort whether the surrounding page data must be refreshed.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Partial Public Class SubPage_FahrzeugeUndGeraete_Geraetegruppe
    ''' <summary>
    ''' Mode of the edit tab: 0 after load, 1 after "new", 2 after choosing a group to edit;
    ''' SaveData writes nothing while it is 0.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    ''' <summary>
    ''' First child of the search control's content, resolved once in SetHandler and read by Search.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box, replaced on every keystroke.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer
    ''' <summary>
    ''' Set after a successful save so that Abort refreshes the page data.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'ausgewähltes Tab 
        MATC.SelectedIndex = 0
        ' SetHandler runs first so TxtSearch is assigned before the list is built and searched.
        SetHandler()
        LoadElements()
    End Sub

    ''' <summary>
    ''' Setzt die Handler für Steuerelemente auf der Seite
    ''' </summary>
    Private Sub SetHandler()
        ' Late-bound access: the search control's content is expected to hold the text box as its
        ' first child.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    ''' <summary>
    ''' Lädt alle Elemente
    ''' </summary>
    Private Sub LoadElements()
        ' Clears old cards so a reload after save or delete does not duplicate them.
        SP_Elements.Children.Clear()
        'Suchstring in UC_Search zurücksetzen 
        UC_Search.Content.children(0).text = ""

        ' The CASE sorts the group named 'Ohne' first (key 0), then all others by name. The query
        ' goes into the shared module field strSQL, which the command below reads.
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT * FROM tblGerätegruppe WHERE ClientID=@ClientID ORDER BY
        CASE WHEN Gerätegruppe = 'Ohne' THEN 0 ELSE 1 END,
        Gerätegruppe"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                ' Only groups of the active client are loaded.
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader()
                    While SQLReader.Read()
                        Dim StrTitle As String = SQLReader("Gerätegruppe")
                        Dim UC_Element As New UC_ElementAssigned() With {
                            .UC_Title = StrTitle,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True,
                            .UC_IsBorderVisibility = Visibility.Collapsed
                        }


                        Dim DDB_Aendern As ItemsControl = UC_Element.ObjDDB

                        ' The 'Ohne' group, matched case-insensitively, is shown dimmed and
                        ' disabled, so neither its menu nor a click on the card can edit or delete
                        ' it.
                        If StrTitle.ToLower = "ohne" Then
                            UC_Element.IsEnabled = False
                            UC_Element.Opacity = 0.5
                        End If

                        '* Add Items - Bearbeiten
                        Dim MI As New MenuItem() With {
                            .Header = "Editieren",
                            .Template = FindResource("Template_DDBMenuItem_Edit")
                        }
                        ' The "Editieren" entry of the card's drop-down, wired to MI_Edit_Click
                        ' below.
                        DDB_Aendern.Items.Add(MI)

                        '* Add Items - Löschen
                        Dim MI_Delete As New MenuItem() With {
                            .Header = "Löschen",
                            .Template = FindResource("Template_DDBMenuItem_Delete")
                        }
                        ' The "Löschen" entry, wired to MI_Delete_Click below.
                        DDB_Aendern.Items.Add(MI_Delete)

                        ' Erstelle das Objekte für Übergabe-Werte
                        Dim GrList = New List(Of String) From {
                            SQLReader("GeräteGrID"),
                            SQLReader("Gerätegruppe"),
                            Nz(SQLReader("GeraeteGruppenEuro"))
                        }

                        ' Speichere das KD-Objekt in der Tag-Eigenschaft wo man es braucht
                        MI.Tag = GrList
                        ' The same list object sits on both menu items and the card. The handlers
                        ' read index 0 as GeräteGrID and index 1 as the name.
                        MI_Delete.Tag = GrList
                        UC_Element.Tag = GrList

                        AddHandler MI.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' A mouse-up anywhere on the card opens the same edit view as the menu
                        ' entry; the card's Tag provides the ID and name.
                        AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click

                        '\\ ADD ELEMENTS

                        SP_Elements.Children.Add(UC_Element)

                    End While
                End Using
            End Using
        End Using

        ' Shows the empty-state hint when the client has no groups.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' Counts every loaded card, including cards that a search has collapsed.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Switches to the edit tab in insert mode with cleared fields.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        '//New Item
        ByteStatus = 1

        MATC.SelectedIndex = 1 'ausgewähltes Tab 
        ResetFields()
    End Sub

    ''' <summary>
    ''' Vergleich mit ClientID, Gerätegruppe
    ''' </summary>
    ''' <returns></returns>
    Private Function CheckDublette() As Boolean
        ' Returns True when another group of the client already has the entered name.
        Dim strSQLLookup As String

        strSQLLookup = "SELECT * FROM tblGerätegruppe WHERE Gerätegruppe=@Gerätegruppe AND ClientID=@ClientID"
        ' In edit mode the group's own row is excluded, so saving a group under its unchanged name
        ' is not reported as a duplicate.
        If ByteStatus = 2 Then
            strSQLLookup &= " AND GeräteGrID<>@GeräteGrID"
        End If
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLComm As New SqlCommand(strSQLLookup, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLComm.Parameters.AddWithValue("@Gerätegruppe", UC_Gerätegruppe.Content.children(0).text)
                If ByteStatus = 2 Then
                    ' The ID field is filled by MI_Edit_Click from the card's tag, so CLng expects
                    ' numeric text there.
                    SQLComm.Parameters.AddWithValue("@GeräteGrID", CLng(UC_ID.Content.children(0).text))
                End If
                Using SQLReader = SQLComm.ExecuteReader
                    ' Any returned row counts as a duplicate.
                    If SQLReader.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub
    ''' <summary>
    ''' Leaves the page: refreshes page data only if something was saved, then releases the lock
    ''' screen for the current module and page.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True)
        End If
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Debounces typing: each keystroke stops the previous timer and starts a new one. For example,
    ''' typing "abc" quickly leads to one search 1 s after the "c". An empty box uses a zero
    ''' interval, so all cards reappear at once.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached after Start. This still works because the Tick fires later on
        ' the dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Zeitverzögerung beim Suchen um lags zu umgehen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each debounce run Search once, not once per interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub
    ''' <summary>
    ''' Durchsucht alle vorhandenen Elemente auf die Eingabe im Input
    ''' </summary>
    Private Sub Search()
        ' Shows a card when the text occurs in its title or subtitle, ignoring case. InStr with an
        ' empty search string returns 1, so an empty box shows every card.
        If Not IsNothing(TxtSearch) Then
            For Each Element As UC_ElementAssigned In SP_Elements.Children
                If InStr(Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Element.Visibility = Visibility.Visible
                Else
                    Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes a group after confirmation, but only when the vehicle/device view has no rows for it
    ''' within the client.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' User fragen ob er das Element wirklich löschen will

        If Not Await ShowMessageBox(CurrentWindow, "Fahrzeug-/Gerätegruppe löschen", "Möchten Sie diese Fahrzeug-/Gerätegruppe wirklich löschen?", "Ja", "Nein") Then
            Return
        End If

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSQL As String = "SELECT * FROM vw_FahrzeugundGeräte WHERE GeräteGrID=@GeräteGrID AND ClientID=@ClientID"
            Using comm = New SqlCommand(strSQL, conn)
                comm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                comm.Parameters.AddWithValue("@GeräteGrID", sender.tag(0))
                Using dr = comm.ExecuteReader
                    ' A referenced group is kept, and the user is told it is already in use.
                    If dr.HasRows Then
                        Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Fahrzeug-/Gerätegruppe wurde schon bebucht und kann nicht gelöscht werden.", "Ok")
                    Else
                        ' Deletes by ID alone; the reference check above already limited the ID to
                        ' the current client.
                        SQL.ExecuteSQLString("DELETE FROM tblGerätegruppe WHERE GeräteGrID=" & CLng(sender.tag(0)) & "", conn)
                    End If
                End Using
            End Using
        End Using
        ' Reloads in every case, including a refused delete.
        LoadElements()
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Edit mode makes CheckDublette exclude this ID and makes SaveData update instead of
        ' insert.
        ByteStatus = 2

        MATC.SelectedIndex = 1 'ausgewähltes Tab 
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Gerätegruppe.Content.children(0).text = sender.tag(1)
    End Sub

    ''' <summary>
    ''' For the current client and year, sets each vehicle's Preis to its group price and Extern to
    ''' that price plus txtProzente percent. Example: price 100 and 15 % gives Extern 115; a NULL
    ''' percentage gives 100. Groups with a price of 0 or less are skipped.
    ''' </summary>
    Private Async Sub btnRecalcPreise_Click(sender As Object, e As RoutedEventArgs)
        If Not Await ShowMessageBox(CurrentWindow, "Preise nachrechnen", "Möchten Sie die Preise jetzt nachrechnen?", "Ja", "Nein") Then
            Return
        End If

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            SQL.ExecuteSQLString("UPDATE tblFahrzeugeundGeräte
                SET tblFahrzeugeundGeräte.Preis = tblGerätegruppe.GeraeteGruppenEuro ,tblFahrzeugeundGeräte.Extern = (tblGerätegruppe.GeraeteGruppenEuro + (tblGerätegruppe.GeraeteGruppenEuro * ISNULL(tblFahrzeugeundGeräte.txtProzente,0)/100)) 
                FROM dbo.tblFahrzeugeundGeräte INNER JOIN dbo.tblGerätegruppe ON tblGerätegruppe.ClientID = tblFahrzeugeundGeräte.ClientID AND tblGerätegruppe.GeräteGrID = tblFahrzeugeundGeräte.GeräteGrID
                WHERE tblFahrzeugeundGeräte.ClientID = " & lngActClientID & " AND tblFahrzeugeundGeräte.Year = " & lngActYear & " AND tblGerätegruppe.GeraeteGruppenEuro>0", conn)
        End Using
        Await ShowMessageBox(CurrentWindow, "Fertig", "Nachberechnung abgeschlossen.", "Ok")

    End Sub

    Private Async Sub SaveData()
        ' CheckBeforeSave returns the validation messages for the page; any text stops the save.
        Dim StrTmp As String = CheckBeforeSave(Me)
        If Len(StrTmp) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", StrTmp, "Ok")
            Return
        End If

        Dim GeräteGruppenValue As String = UC_Gerätegruppe.Content.children(0).text

        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' CheckDublette opens its own connection and relies on ByteStatus having been set by
            ' the new or edit action.
            If CheckDublette() Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Fahrzeug-/Gerätegruppe existiert bereits.", "Ok")
                Return
            End If

            Select Case ByteStatus
                Case 1 'New
                    ' The value is passed as SQL text, so it is quoted and single quotes are
                    ' doubled: O'Neil becomes 'O''Neil'.
                    Dim KeyValuesGr As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                        {"Gerätegruppe", "'" & Replace(GeräteGruppenValue, "'", "''") & "'"},
                        {"ClientID", lngActClientID}
                    }
                    SQL.InsertInto("tblGerätegruppe", KeyValuesGr, conn)
                    'Nach Insert LastID auslesen
                    Dim SQLLastID As String = "SELECT Max(GeräteGrID) AS Max FROM tblGerätegruppe WHERE ClientID=@ClientID AND Gerätegruppe=@Gerätegruppe"
                    Using SQLcommID As New SqlCommand(SQLLastID, conn)
                        SQLcommID.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        SQLcommID.Parameters.AddWithValue("@Gerätegruppe", GeräteGruppenValue)
                        Dim ReaderLastID As Object = SQLcommID.ExecuteScalar

                        KeyValuesGr = New Dictionary(Of String, String) From {
                           {"TeleRefGeräteGruppen", ReaderLastID}
                        }
                        ' Stores the new row's own ID in TeleRefGeräteGruppen.
                        SQL.UpdateTable("tblGerätegruppe", "GeräteGrID", ReaderLastID, "", KeyValuesGr, conn)
                    End Using
                Case 2 ' Edit
                    Dim IDValue As Long = UC_ID.Content.children(0).text
                    Dim KeyValues As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                        {"Gerätegruppe", "'" & Replace(GeräteGruppenValue, "'", "''") & "'"},
                        {"ClientID", lngActClientID}
                    }
                    ' Rewrites name and ClientID of the edited row, identified by the ID field.
                    SQL.UpdateTable("tblGerätegruppe", "GeräteGrID", IDValue, "", KeyValues, conn)
            End Select
        End Using

        ' Rebuilds the list and returns to it, and marks the data as changed for Abort.
        LoadElements()
        MATC.SelectedIndex = 0
        boolChangeData = True
    End Sub

End Class
