Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports cyneren.base


Public Class SubPage_EditKlasse
    '-----Global Variables-----
    Dim ByteStatus As Byte = 0

    'Elements
    Dim TxtSearch As TextBox

    'Timer
    Dim TimerSearchFlexiFields As New DispatcherTimer


    ''' <summary>
    ''' Tab 0 is the list and tab 1 is the create/edit form. SetHandler runs before LoadElements, so
    ''' TxtSearch is already assigned when LoadElements clears the search text.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        LoadElements()
    End Sub

    '===============================================================================================
    '======================================Формы====================================================
    '===============================================================================================
    '--------------------Handler---------------------------
    Private Sub SetHandler()
        ' The first child of UC_Search's content must be a TextBox, or this assignment fails.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        ' Элементы очистки
        Dim strTitle As String

        ' Old rows are removed so each reload replaces the list instead of appending to it.
        ' Clearing the search text also drops any active filter.
        SP_Elements.Children.Clear()
        UC_Search.Content.children(0).text = ""

        ' Only rows of the current client and year are listed; both values are bound as Int
        ' parameters below.
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT * FROM Klasse WHERE ClientID=@ClientID AND Year=@Year"

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCommand As New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using SQLDataReader As SqlDataReader = SQLCommand.ExecuteReader()
                    While SQLDataReader.Read()
                        Dim Haushalt As String

                        ' --- форматируем Haushalt как “xx.xxx €”
                        Dim DblHaushalt As Double = SQLDataReader("Haushalt")
                        Haushalt = "Haushalt: " & DblHaushalt.ToString("N0") & " €"
                        ' The title reads "Klasse (Kunde)", e.g. "7b (Nord)". Search matches
                        ' against both this title and the subtitle.
                        strTitle = SQLDataReader("Klasse") & " (" & SQLDataReader("Kunde") & ")"

                        ' --- создаём саму строку
                        Dim UC_Element As New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .UC_SubTitle = Haushalt,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True
                        }

                        ' --- Меню DropdownButton
                        With UC_Element.ObjDDB
                            Dim MI_Edit As New MenuItem With {
                                .Header = "Editieren",
                                .Template = Me.FindResource("Template_DDBMenuItem_Edit")
                            }
                            .Items.Add(MI_Edit)
                            Dim MI_Delete As New MenuItem With {
                                .Header = "Löschen",
                                .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                            }
                            .Items.Add(MI_Delete)

                            ' --- Данные в Tag
                            Dim Tag As New List(Of String)
                            ' Tag order is fixed: 0 KlasseID, 1 Klasse, 2 Kunde, 3 Haushalt, 4
                            ' HausNr. MI_Edit_Click and MI_Delete_Click read by these indices, and
                            ' the same list is shared by both menu items and the row.
                            Tag.Add(SQLDataReader("KlasseID"))
                            Tag.Add(Nz(SQLDataReader("Klasse"), Nothing))
                            Tag.Add(Nz(SQLDataReader("Kunde"), Nothing))
                            Tag.Add(SQLDataReader("Haushalt"))
                            Tag.Add(Nz(SQLDataReader("HausNr"), Nothing))
                            MI_Edit.Tag = Tag
                            MI_Delete.Tag = Tag
                            UC_Element.Tag = Tag

                            ' --- обработка кликов
                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' Releasing the mouse on the row itself also opens the editor. The
                            ' sender is then the row, whose Tag is the same list.
                            AddHandler UC_Element.MouseUp, AddressOf MI_Edit_Click
                        End With

                        SP_Elements.Children.Add(UC_Element)
                    End While
                End Using
            End Using
        End Using

        ' --- показ “NoData” если нет ни одной строки ---
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub


    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Sets insert mode before showing the form tab, so a later save creates a new row.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForeColor(sender, e)
    End Sub

    ''' <summary>
    ''' Each change stops the previous timer and starts a new one. An empty box gets a zero interval
    ''' so the filter clears at once; otherwise the search runs one second after typing pauses. The
    ''' Tick handler is attached after Start, which still works because the tick is raised later on
    ''' the dispatcher.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping the timer makes one tick run exactly one search.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()

    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on title or subtitle, so an amount such as "12.346" is
    ''' found too. With empty search text InStr returns 1, so every row becomes visible.
    ''' </summary>
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            ' Every child is cast to UC_ElementAssigned, which holds because LoadElements adds
            ' nothing else.
            For Each UC_Element As UC_ElementAssigned In SP_Elements.Children
                If InStr(UC_Element.UC_Title.ToLower(), TxtSearch.Text.ToLower()) > 0 Or
                   InStr(UC_Element.UC_SubTitle.ToLower(), TxtSearch.Text.ToLower()) > 0 Then
                    UC_Element.Visibility = Visibility.Visible
                Else
                    UC_Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub


    ' ================== Click-обработчики для DropdownButton ==================
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' Deletes only after the user confirms. The ID comes from Tag index 0, converted with
        ' CLng; the list is then reloaded from the database.
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Klasse löschen", "Möchten Sie die Klasse wirklich löschen?", "Ja", "Nein") Then
            Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                SQL.ExecuteSQLString("DELETE FROM Klasse WHERE KlasseID=" & CLng(sender.tag(0)) & "", SQLConnection)
            End Using
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' The sender is either the "Editieren" menu item or the row itself, and both carry the same
    ''' Tag list. UC_ID keeps the KlasseID that SaveData uses as the update key.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Klasse.Content.children(0).text = sender.tag(1)
        UC_Kunde.Content.children(0).text = sender.tag(2)
        UC_Haushalt.Content.children(0).text = sender.tag(3)
        UC_Nummer.Content.children(0).text = sender.tag(4)
    End Sub

    Private Async Sub SaveData()
        Dim strError As String

        ' A non-empty result lists validation problems; it is shown to the user and nothing is
        ' saved.
        strError = CheckBeforeSave(Me, True)

        If Len(strError) > 0 Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilisierungsfehler", strError, "Ok")
            Exit Sub
        End If

        Using SQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Select Case ByteStatus
                Case 1
                    Dim NewData As New Dictionary(Of String, String)
                    ' Values are passed as ready SQL literals with apostrophes doubled, e.g.
                    ' O'Neil becomes 'O''Neil'. For Haushalt a decimal comma becomes a dot, so
                    ' "1234,50" becomes '1234.50'.
                    NewData.Add("Klasse", "'" & Replace(UC_Klasse.Content.children(0).text, "'", "''") & "'")
                    NewData.Add("Kunde", "'" & Replace(UC_Kunde.Content.children(0).text, "'", "''") & "'")
                    NewData.Add("Haushalt", "'" & Replace(Replace(Nz(UC_Haushalt.Content.children(0).text, 0), "'", "''"), ",", ".") & "'")
                    NewData.Add("HausNr", "'" & Replace(UC_Nummer.Content.children(0).text, "'", "''") & "'")
                    ' ClientID and Year go in unquoted, converted to String by the Dictionary(Of
                    ' String, String).
                    NewData.Add("ClientID", lngActClientID)
                    NewData.Add("Year", lngActYear)
                    SQL.InsertInto("Klasse", NewData, SQLConnection)
                Case 2
                    Dim UpdatedData As New Dictionary(Of String, String)
                    UpdatedData.Add("Klasse", "'" & Replace(UC_Klasse.Content.children(0).text, "'", "''") & "'")
                    UpdatedData.Add("Kunde", "'" & Replace(UC_Kunde.Content.children(0).text, "'", "''") & "'")
                    UpdatedData.Add("Haushalt", "'" & Replace(Replace(UC_Haushalt.Content.children(0).text, "'", "''"), ",", ".") & "'")
                    UpdatedData.Add("HausNr", "'" & Replace(UC_Nummer.Content.children(0).text, "'", "''") & "'")
                    ' Updates the row whose KlasseID equals the value in UC_ID. ClientID and Year
                    ' are left unchanged.
                    SQL.UpdateTable("Klasse", "KlasseID", UC_ID.Content.children(0).text, "", UpdatedData, SQLConnection)
            End Select
        End Using
        ' Runs for every status, so the list is refreshed and shown again even when nothing was
        ' written.
        LoadElements()
        MATC.SelectedIndex = 0
    End Sub

End Class
