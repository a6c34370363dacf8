Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports ClosedXML.Excel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base

''' <summary>
''' Shows the cost centres (rows of table Klasse for the current client and year) as a list, lets
''' the user filter it, and create, edit or soft-delete entries. Page_Initialized attaches the
''' handlers and sets boolRefresh; each time the page becomes visible TimerSetData fires GoSetData,
''' which queues LoadElements to rebuild SP_Elements. New and edit switch MATC to the form tab and
''' disable two sibling tabs. SaveData then writes according to ByteStatus, reloads the list and
''' switches back. The flags boolRefresh and boolLoading decide whether a reload actually happens.
''' </summary>
Public Class SubPage_Kostenarten_Kostenstellen

    ''' <summary>
    ''' Form mode set by the new and edit handlers: 1 inserts and 2 updates in SaveData. With the
    ''' initial 0, SaveData writes nothing but still reloads the list.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox

    ''' <summary>
    ''' Search debounce timer; TxtSearch_TextChanged replaces it on every keystroke.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Reload request: LoadElements only queries when this is True and clears it before starting.
    ''' </summary>
    Private boolRefresh As Boolean
    ''' <summary>
    ''' Re-entrance guard, needed because DoEvents inside the load loop can run other handlers that
    ''' call LoadElements.
    ''' </summary>
    Private boolLoading As Boolean

    ''' <summary>
    ''' Looked up when the instance is created, so DicSubPages must already hold an entry for the
    ''' current lngActDBObjectID at that time.
    ''' </summary>
    Dim MTI_Kostenstellen As MetroTabItem = DicSubPages.Item(Mod_Funktionen.lngActDBObjectID).getMTI_Kostenstellen
    Dim MTI_Kostentraeger As MetroTabItem = DicSubPages.Item(Mod_Funktionen.lngActDBObjectID).getMTI_Kostentraeger
    Dim MTI_Sachkonten As MetroTabItem = DicSubPages.Item(Mod_Funktionen.lngActDBObjectID).getMTI_Sachkonten


    ''' <summary>
    ''' Tick handler of TimerSetData; stopping the timer makes each visibility change trigger one
    ''' load rather than a repeating one.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As System.EventArgs)
        'Timer prüfen und stoppen, wenn aktiv
        If TimerSetData.IsEnabled = True Then
            TimerSetData.Stop()
        End If

        ' InvokeAsync queues the load on the dispatcher instead of running it inside the timer
        ' tick.
        Me.Dispatcher.InvokeAsync(Sub()
                                      'Füllen der Kostendaten
                                      Call LoadElements()
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Restarts the load timer whenever the page is shown. The list is only rebuilt if boolRefresh
    ''' was set, so showing the page again without a change does not query the database.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.NewValue Then

            'Daten laden:
            TimerSetData.Start()

        End If
    End Sub

    ''' <summary>
    ''' Expects the first child of UC_Search's content to be the search TextBox. It is called once
    ''' from Page_Initialized, so each handler is attached once.
    ''' </summary>
    Private Sub SetHandler()
        'Handler setzen
        TxtSearch = UC_Search.Content.children(0)

        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        AddHandler TimerSetData.Tick, AddressOf GoSetData
    End Sub

    ''' <summary>
    ''' Rebuilds the list from all non-deleted Klasse rows of the current client and year, ordered
    ''' by Klasse. Each row becomes a UC_ElementAssigned with edit and delete menu entries.
    ''' </summary>
    Private Sub LoadElements()
        If boolLoading Then Exit Sub
        If boolRefresh = True Then
            boolRefresh = False
            boolLoading = True
            Try

            ' Clearing first ensures a reload replaces the list rather than appending duplicates.
            SP_Elements.Children.Clear()

            Dim strSQL As String = "SELECT *
        FROM Klasse
        WHERE ClientID=@ClientID AND [Year]=@Year AND IsDeleted=@IsDeleted
        ORDER BY Klasse"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCom As New SqlCommand(strSQL, SQLConn)
                    SQLCom.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    SQLCom.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCom.Parameters.AddWithValue("@IsDeleted", 0)

                    Using SQLReader As SqlDataReader = SQLCom.ExecuteReader

                        Do While SQLReader.Read

                            'Titel:
                            Dim strTitel As String = SQLReader("Klasse")
                            ' A house number is appended to the title, e.g. Klasse "Verwaltung"
                            ' with HausNr "12" becomes "Verwaltung (12)".
                            If Len(Nz(SQLReader("HausNr"))) > 0 Then
                                strTitel &= " (" & SQLReader("HausNr") & ")"
                            End If

                            ' A missing budget counts as 0, which selects the grey badge below;
                            ' any other value selects yellow.
                            Dim doubHaushalt As Double = Nz(SQLReader("Haushalt"), 0)

                            Dim BackColor As SolidColorBrush
                            Dim ForeColor As SolidColorBrush
                            If doubHaushalt = 0 Then
                                BackColor = clsThememanager.Default_SlateGray_Light
                                ForeColor = clsThememanager.Default_SlateGray
                            Else
                                BackColor = clsThememanager.Default_Yellow_Light
                                ForeColor = clsThememanager.Default_Yellow_Dark2
                            End If

                            ' Subtitle falls back to "?" when Kunde is missing; Search matches on
                            ' it as well.
                            Dim strKunde As String = Nz(SQLReader("Kunde"), "?")

                            ' Holds the row's KlasseID as item 0 and serves as Tag for the element
                            ' and both menu items. The click handlers read it through
                            ' sender.tag(0).
                            Dim KostenstelleID As New List(Of String)
                            KostenstelleID.Add(SQLReader("KlasseID"))

                            'Element_Assigned einsetzen:
                            Dim UC_Element_Assigned As New UC_ElementAssigned With {.UC_Title = strTitel,
                                                                                    .UC_SubTitle = strKunde,
                                                                                    .Margin = New Thickness(5, 2.5, 5, 2.5),
                                                                                    .UC_IsEditDDBVisibility = Visibility.Visible,
                                                                                    .UC_ShowMouseOverEffect = True,
                                                                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                                    .UC_SubBorderRightText = doubHaushalt.ToString("N0") & " €",
                                                                                    .UC_SubBorderRightVisible = Visibility.Visible,
                                                                                    .UC_SubBorderRightBackcolor = BackColor,
                                                                                    .UC_SubBorderRightForeground = ForeColor,
                                                                                    .UC_SubBorderRightWidth = 80,
                                                                                    .Tag = KostenstelleID}

                            'DropDownButton bearbeiten:
                            Dim ObjDDB As ItemsControl = UC_Element_Assigned.ObjDDB

                            'Bestehende Einträge löschen
                            ObjDDB.Items.Clear()

                            'Neue MenuItems setzen
                            Dim MI_Bearbeiten As New MenuItem With {.Header = "Bearbeiten", .Template = FindResource("Template_DDBMenuItem_Edit"), .Tag = KostenstelleID}
                            ObjDDB.Items.Add(MI_Bearbeiten)
                            AddHandler MI_Bearbeiten.Click, AddressOf MI_Edit_Click

                            ' Clicking anywhere on the element also opens the edit form; it works
                            ' because the element carries the same Tag list as the menu item.
                            AddHandler UC_Element_Assigned.MouseUp, AddressOf MI_Edit_Click

                            'Löschen-MenuItem:
                            Dim MI_Loeschen As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete"), .Tag = KostenstelleID}
                            ObjDDB.Items.Add(MI_Loeschen)
                            AddHandler MI_Loeschen.Click, AddressOf MI_Delete_Click

                            '... und einsetzen in SP.
                            SP_Elements.Children.Add(UC_Element_Assigned)

                            ' Pumps pending messages so rows appear while loading. Any handler
                            ' that runs here and requests a refresh is deferred by boolLoading and
                            ' picked up after the Finally block.
                            System.Windows.Forms.Application.DoEvents()

                        Loop

                    End Using
                End Using

            End Using

            ' The placeholder is shown only when the query returned no rows.
            If SP_Elements.Children.Count = 0 Then
                UC_NoData.Visibility = Visibility.Visible
            Else
                UC_NoData.Visibility = Visibility.Collapsed
            End If

            ' Counts every loaded element, regardless of which ones the search filter later hides.
            TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
            Finally
                ' In Finally so a failed query does not leave the page permanently locked against
                ' reloading.
                boolLoading = False
            End Try
            ' Runs a second pass if a refresh was requested while this one was loading.
            If boolRefresh Then LoadElements()

        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Prepares the form for a new entry: mode 1, form tab, sibling tabs disabled.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ByteStatus = 1

        MATC.SelectedIndex = 1

        SetMTIs(False)

        'Felder löschen:
        UC_ID.Content.children(0).text = ""
        ' All input fields are cleared; UC_ID stays empty because SaveData's insert branch does
        ' not use it.
        UC_Klasse.Content.children(0).text = ""
        UC_Kunde.Content.children(0).text = ""
        UC_HausNr.Content.children(0).text = ""
        UC_Haushalt.Content.children(0).text = ""

    End Sub

    ''' <summary>
    ''' Leaves the form without saving; ByteStatus keeps its value until the next new or edit
    ''' action.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
        SetMTIs(True)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Passing False disables the cost-unit and ledger-account tabs and dims them to opacity 0.5;
    ''' True restores 1.
    ''' </summary>
    Private Sub SetMTIs(Enable As Boolean)
        MTI_Kostentraeger.IsEnabled = Enable
        MTI_Sachkonten.IsEnabled = Enable

        Dim EnableValue As Double = 1
        If Enable = False Then EnableValue = 0.5

        MTI_Kostentraeger.Opacity = EnableValue
        MTI_Sachkonten.Opacity = EnableValue

    End Sub

    ''' <summary>
    ''' Debounces filtering: an emptied box filters at once (zero interval), otherwise one second
    ''' after the last keystroke. Each keystroke stops the previous timer and creates a new one, so
    ''' only the last one fires.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()

        ' Attaching after Start is fine, because the first tick is raised later on the dispatcher.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    ''' <summary>
    ''' Stops the timer so the filter runs once per debounce.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As System.EventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Search()

    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on title or subtitle, e.g. "ver" shows "Verwaltung (12)".
    ''' With empty text InStr returns 1, so every element becomes visible again.
    ''' </summary>
    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            ' Every child added by LoadElements is a UC_ElementAssigned, which this typed loop
            ' depends on.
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
    ''' After confirmation the row is soft-deleted by setting IsDeleted to 1; LoadElements filters
    ''' such rows out. The reload is then forced.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        Dim MessageBoxResult As Boolean = Await ShowMessageBox(CurrentWindow, "Kostenstelle löschen", "Möchten Sie diese Kostenstelle wirklich löschen?", "Ja", "Nein")

        If MessageBoxResult = True Then
            'Daten löschen, also auf gelöscht setzen:
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

                Dim Dic_Go As New Dictionary(Of String, String)
                Dic_Go.Add("IsDeleted", 1)
                SQL.UpdateTable("Klasse", "KlasseID", sender.tag(0), "", Dic_Go, SQLConn)

            End Using

            boolRefresh = True
            LoadElements()

        End If
    End Sub

    ''' <summary>
    ''' Fills the form from the clicked row and sets mode 2. It is reached from the menu item and
    ''' from MouseUp on the element, whose MouseButtonEventArgs is a RoutedEventArgs.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        ByteStatus = 2

        MATC.SelectedIndex = 1

        SetMTIs(False)

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Dim strSQL As String = "SELECT * FROM Klasse WHERE KlasseID=@KlasseID AND ClientID=@ClientID AND [Year]=@Year"
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The query is scoped to the current client and year in addition to the ID taken
                ' from the sender's Tag list.
                SQLComm.Parameters.AddWithValue("@KlasseID", sender.tag(0))
                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader

                    Do While SQLReader.Read

                        ' UC_ID keeps the key that SaveData's update uses.
                        UC_ID.Content.children(0).text = SQLReader("KlasseID")
                        UC_Klasse.Content.children(0).text = SQLReader("Klasse")
                        UC_Kunde.Content.children(0).text = Nz(SQLReader("Kunde"))
                        UC_HausNr.Content.children(0).text = Nz(SQLReader("HausNr"))
                        UC_Haushalt.Content.children(0).text = Nz(SQLReader("Haushalt"))

                    Loop

                End Using
            End Using
        End Using

    End Sub

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()

        ' Ensures the first time the page becomes visible actually loads the list.
        boolRefresh = True
    End Sub

    ''' <summary>
    ''' Validates the form, then inserts or updates according to ByteStatus, reloads the list and
    ''' returns to the list tab.
    ''' </summary>
    Private Async Sub SaveData()

        'Plausibilisierung:
        Dim strCheck As String = CheckBeforeSave(Me, False, True)

        ' A non-empty result from CheckBeforeSave is the error text. It is shown, and the user
        ' stays on the form.
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
            Exit Sub
        End If

        'Wenn Plausibilisierung geklappt hat:

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Select Case ByteStatus
                Case 1 'neuer Eintrag
                    Dim Dic_Go As New Dictionary(Of String, String)

                    ' Dictionary values are SQL literal text: strings go through QuoteSqlText.
                    ' Haushalt is left unquoted with a decimal comma turned into a dot, e.g.
                    ' "1234,5" becomes 1234.5; Nz turns a missing value into "0".
                    Dic_Go.Add("Klasse", QuoteSqlText(UC_Klasse.Content.children(0).Text))
                    Dic_Go.Add("Kunde", QuoteSqlText(UC_Kunde.Content.children(0).text))
                    Dic_Go.Add("IsDeleted", 0)
                    Dic_Go.Add("Haushalt", Replace(Nz(UC_Haushalt.Content.children(0).text, "0"), ",", "."))
                    Dic_Go.Add("HausNr", QuoteSqlText(UC_HausNr.Content.children(0).text))
                    ' New rows get fixed sorting and NKThemenID values and are bound to the
                    ' current year and client.
                    Dic_Go.Add("Sortierung", 0)
                    Dic_Go.Add("Year", lngActYear)
                    Dic_Go.Add("NKThemenID", 1)
                    Dic_Go.Add("ClientID", lngActClientID)

                    SQL.InsertInto("Klasse", Dic_Go, SQLConn)


                Case 2 'Bearbeiten

                    'Daten holen:
                    Dim Dic_Go As New Dictionary(Of String, String)

                    Dic_Go.Add("Klasse", QuoteSqlText(UC_Klasse.Content.children(0).Text))
                    Dic_Go.Add("Kunde", QuoteSqlText(UC_Kunde.Content.children(0).text))
                    Dic_Go.Add("IsDeleted", 0)
                    Dic_Go.Add("Haushalt", Replace(Nz(UC_Haushalt.Content.children(0).text, "0"), ",", "."))
                    Dic_Go.Add("HausNr", QuoteSqlText(UC_HausNr.Content.children(0).text))

                    ' Updates the row whose KlasseID was loaded into UC_ID by MI_Edit_Click.
                    SQL.UpdateTable("Klasse", "KlasseID", UC_ID.Content.children(0).text, "", Dic_Go, SQLConn)

            End Select
        End Using

        ' Forces a rebuild so the saved values appear, then re-enables the sibling tabs.
        boolRefresh = True
        LoadElements()

        MATC.SelectedIndex = 0
        SetMTIs(True)

    End Sub

    ''' <summary>
    ''' Wraps a value as an SQL string literal with doubled single quotes, e.g. O'Neil becomes
    ''' 'O''Neil'. Nothing yields '' because of the concatenation with "".
    ''' </summary>
    Private Shared Function QuoteSqlText(value As String) As String
        Return "'" & Replace(value & "", "'", "''") & "'"
    End Function

End Class
