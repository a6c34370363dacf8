' Shows the rows of tblGrobeinteilung for the active client and year as a list, and lets the user
' create, edit, delete, filter and reorder them. LoadElements builds one UC_ElementAssigned per
' row and stores GrobNr, name and budget as a string list in the Tag of the element and of its
' menu items. The edit handlers copy that list into the form on tab 1. SaveData inserts or updates
' depending on ByteStatus and then reloads the list. Typing in the search box starts a debounce
' timer that filters the list, and drag reordering is written back to the Sort column by
' btnSave_Main_Click.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base
Imports cyneren.base.Functions


Public Class SubPage_Leistungsbereiche_Leistungsgruppen

    ''' <summary>
    ''' Set to 1 by btnNew_Click and to 2 by MI_Edit_Click. While it is still 0, SaveData's Select
    ''' Case writes nothing, although the list is still reloaded.
    ''' </summary>
    Dim ByteStatus As Byte = 0 '0=Not in edit/new mode, 1=new, 2=edit
    ''' <summary>
    ''' Assigned in SetHandler as the first child of UC_Search's content, so Search and
    ''' MenuItem_MouseMove guard against it being Nothing.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke, so only the timer from the latest change
    ''' survives to tick.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer
    ''' <summary>
    ''' Becomes True after a successful save and stays True, so Abort refreshes the page data when
    ''' it unlocks it.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Tab 0 holds the list and tab 1 holds the create/edit form, as used by the handlers
        ' below.
        MATC.SelectedIndex = 0

        'Set search handler
        SetHandler()

        ' The search handler is attached first, so clearing a non-empty search box inside a later
        ' LoadElements call triggers a filter pass that makes every element visible again.
        LoadElements()
    End Sub

    Private Sub SetHandler()
        TxtSearch = UC_Search.Content.children(0)

        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()

        SP_Elements.Children.Clear()

        ' The search text is cleared so the freshly built list is not left filtered by an earlier
        ' term.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblGrobeinteilung
        WHERE ClientID = @ClientID AND Year = @Year
        ORDER BY Sort"
        Using con As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlClient.SqlCommand(strSQL, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' Each row is wrapped in its own Try, so a row that throws is skipped
                        ' without a message and the remaining rows still load.
                        Try

                            ' A NULL budget counts as 0 for display and colouring, while the Tag
                            ' below keeps Nothing for it instead.
                            Dim dblBudget As Double = Nz(dr("Budget"), 0)
                            Dim strSubTitle As String = ""
                            Dim strTitle As String = Nz(dr("Grobeinteilung"), Nothing)

                            Dim NewElement As New UC_ElementAssigned
                            With NewElement
                                .UC_Title = strTitle
                                .UC_SubTitle = strSubTitle
                                .UC_IsBorderVisibility = Visibility.Collapsed
                                .Margin = New Thickness(5, 2.5, 5, 2.5)
                                .UC_IsEditDDBVisibility = Visibility.Visible
                                .UC_DDBEditText = "Bearbeiten"
                                .UC_ShowMouseOverEffect = True

                                'BorderRight
                                .UC_SubBorderRightVisible = Visibility.Visible
                                .UC_SubBorderRightBackcolor = clsThememanager.Default_SlateGray_Light
                                .UC_SubBorderRightForeground = clsThememanager.Default_SlateGray
                                .UC_SubBorderRightWidth = 85
                                .UC_SubBorderRightText = GetThousandsPoints(dblBudget, True) & " €"

                                ' Only a positive budget switches the badge to yellow; zero or a
                                ' NULL budget keeps the slate-gray colours.
                                If dblBudget > 0 Then
                                    .UC_SubBorderRightBackcolor = clsThememanager.Default_Yellow_Light
                                    .UC_SubBorderRightForeground = clsThememanager.Default_Yellow_Dark2
                                End If

                                With .ObjDDB

                                    Dim NewMI_Edit As MenuItem = New MenuItem With {
                                        .Header = "Editieren",
                                        .Template = Me.FindResource("Template_DDBMenuItem_Edit")
                                    }
                                    .Items.Add(NewMI_Edit)

                                    Dim NewMI_Delete As MenuItem = New MenuItem With {
                                        .Header = "Löschen",
                                        .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                                    }
                                    .Items.Add(NewMI_Delete)

                                    ' The same list instance is shared by both menu items, the
                                    ' dropdown and the element. Readers use it by position: 0 is
                                    ' GrobNr, 1 is the name, 2 is the budget.
                                    Dim NewTag As New List(Of String)
                                    NewTag.Add(dr("GrobNr"))
                                    NewTag.Add(Nz(dr("Grobeinteilung"), Nothing))
                                    NewTag.Add(Nz(dr("Budget"), Nothing))

                                    NewMI_Edit.Tag = NewTag
                                    NewMI_Delete.Tag = NewTag

                                    .Tag = NewTag
                                    NewElement.Tag = NewTag

                                    AddHandler NewMI_Edit.Click, AddressOf MI_Edit_Click
                                    AddHandler NewMI_Delete.Click, AddressOf MI_Delete_Click

                                    ' Releasing the mouse on the element also opens the edit form,
                                    ' which works because the element's Tag is the same list the
                                    ' menu items carry.
                                    AddHandler NewElement.MouseUp, AddressOf MI_Edit_Click

                                End With

                                SP_Elements.Children.Add(NewElement)

                                ' MouseDown turns on dropping for the panel, and MouseMove starts
                                ' the reorder drag in MenuItem_MouseMove.
                                AddHandler NewElement.MouseDown, AddressOf Me.MenuItem_MouseDown
                                AddHandler NewElement.MouseMove, AddressOf Me.MenuItem_MouseMove

                            End With

                        Catch ex As Exception

                        End Try
                    End While
                End Using
            End Using
        End Using

        ' The no-data hint and the count reflect all built elements, regardless of any later
        ' search filter.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Call SaveData()
    End Sub

    Private Async Sub SaveData()

        ' A non-empty result is the validation message, and it stops the save.
        Dim strCheck As String = CheckBeforeSave(Me, True, False)

        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok", "", "", "", 0)
        ElseIf CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieses Produkt existiert bereits.", "Ok", "", "", "", 0)
        Else
            Using con As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Case 1 inserts a new row with the next GrobNr, and case 2 updates the row whose
                ' key MI_Edit_Click put into UC_ID.
                Select Case ByteStatus
                    Case 1
                        ' The values are SQL literal text: the name is quoted with its apostrophes
                        ' doubled, and the budget comes from GetBudgetSqlValue.
                        Dim NewValues As New Dictionary(Of String, String) From {
                            {"Grobeinteilung", "'" & Replace(UC_Produktbereich.Content.children(0).text, "'", "''") & "'"},
                            {"Budget", GetBudgetSqlValue()},
                            {"GrobNr", SQL.GetNextMaxIDFromTable("tblGrobeinteilung", "GrobNr", con)},
                            {"ClientID", lngActClientID},
                            {"Year", lngActYear}
                        }
                        SQL.InsertInto("tblGrobeinteilung", NewValues, con)
                    Case 2
                        Dim NewValues As New Dictionary(Of String, String) From {
                            {"Grobeinteilung", "'" & Replace(UC_Produktbereich.Content.children(0).text, "'", "''") & "'"},
                            {"Budget", GetBudgetSqlValue()}
                        }
                        SQL.UpdateTable("tblGrobeinteilung", "GrobNr", CLng(UC_ID.Content.children(0).text), "", NewValues, con)
                End Select
            End Using

            ' The list is rebuilt and tab 0 is shown again. The flag makes Abort refresh the page
            ' data later.
            LoadElements()
            MATC.SelectedIndex = 0
            boolChangeData = True
        End If

    End Sub

    ''' <summary>
    ''' Turns the budget text into an invariant-culture number string. For example, "1234,5" becomes
    ''' "1234.5" and parses to 1234.5. Blank text is returned unchanged, and "1.234,50" becomes
    ''' "1.234.50", which makes Decimal.Parse throw a FormatException.
    ''' </summary>
    Private Function GetBudgetSqlValue() As String
        Dim strBudget As String = Replace(UC_Budget.Content.children(0).text & "", ",", ".")
        If String.IsNullOrWhiteSpace(strBudget) Then Return strBudget
        Dim decBudget As Decimal = Decimal.Parse(strBudget.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
        Return decBudget.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns True as soon as the reader reports any matching row, and False otherwise.
    ''' </summary>
    Private Function CheckDublette()

        Dim strSQL As String = "SELECT Grobeinteilung
        FROM tblGrobeinteilung
        WHERE ClientID=@ClientID AND Grobeinteilung=@Grobeinteilung AND Budget=@Budget"

        Using con As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlClient.SqlCommand(strSQL, con)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Grobeinteilung", UC_Produktbereich.Content.children(0).text)
                ' The budget is passed as the normalized string from GetBudgetSqlValue, so it goes
                ' through the same parsing as the insert.
                cmd.Parameters.AddWithValue("@Budget", GetBudgetSqlValue())
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False

    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Switches to create mode and shows the form with its fields cleared.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    ''' <summary>
    ''' Refreshes only when something was saved during this visit, then releases the screen lock for
    ''' this module and page URI.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData Then
            RefreshPageData(True, True, False)
        End If
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Returns to the list without clearing the form or changing ByteStatus.
    ''' </summary>
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' The sender is either a menu item or the element itself; both carry the same Tag list, so the
    ''' fields are filled by position from it.
    ''' </summary>
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)


        ByteStatus = 2

        MATC.SelectedIndex = 1

        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Produktbereich.Content.children(0).text = sender.tag(1)
        UC_Budget.Content.children(0).text = sender.tag(2)


    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        ' Continues only when the user confirms with "Ja".
        If Await ShowMessageBox(CurrentWindow, "Produkt löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0) Then
            Using conNadi As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' A GrobNr still referenced in tbl Leistungsbereiche for this client blocks the
                ' delete.
                Dim strSQL As String = "SELECT GrobNr
            FROM [tbl Leistungsbereiche]
            WHERE (((GrobNr)=@GrobNr) AND ((ClientID)=@ClientID))"
                Using cmdNadi As New SqlClient.SqlCommand(strSQL, conNadi)
                    cmdNadi.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    cmdNadi.Parameters.AddWithValue("@GrobNr", sender.tag(0))
                    Using drNadi As SqlClient.SqlDataReader = cmdNadi.ExecuteReader
                        If Not drNadi.HasRows Then
                            ' The delete matches key, name, budget, year and client, with the
                            ' values written straight into the statement text. The budget's
                            ' decimal comma is turned into a dot, the same way GetBudgetSqlValue
                            ' does it.
                            SQL.ExecuteSQLString("DELETE FROM tblGrobeinteilung WHERE GrobNr=" & sender.tag(0) & " AND Grobeinteilung='" & Replace(sender.tag(1), "'", "''") & "' AND Budget=" & Replace(sender.tag(2), ",", ".") & " AND [Year]=" & lngActYear & " AND ClientID=" & lngActClientID & "", conNadi, 0, Nothing)
                        Else
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok", "", "", "", 0)
                        End If
                    End Using
                End Using
            End Using
            ' The list is reloaded after any confirmed attempt, whether the row was deleted or
            ' blocked.
            LoadElements()

        End If
    End Sub

    ''' <summary>
    ''' Debounces the filter. Empty text uses a zero interval so the full list comes back at once,
    ''' and any other text waits one second after the last keystroke.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Timer Setzen
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)}
        Else

            TimerSearchFlexiFields = New Threading.DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()

        ' The Tick handler is added after Start, but it is still in place for the first tick,
        ' because ticks run on the same dispatcher after this method returns.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping here makes each timer fire only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each el As UC_ElementAssigned In SP_Elements.Children
                ' A case-insensitive substring test on title or subtitle. An empty search term
                ' makes InStr return 1, so every element stays visible.
                If InStr(el.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(el.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    el.Visibility = Visibility.Visible
                Else
                    el.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Public Sub MenuItem_MouseDown(sender As Object, e As MouseEventArgs)
        SP_Elements.AllowDrop = True
    End Sub

    Public Sub MenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        ' Reordering is allowed only while no search text is active, so collapsed elements do not
        ' distort the drop positions.
        If IsNothing(TxtSearch) OrElse Len(TxtSearch.Text & "") <= 0 Then Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    Private Sub SP_Settings_Drop(sender As Object, e As DragEventArgs)

        ' After Panel_Drop, the dropped panel's background flashes from white to light blue and
        ' back, taking 0.4 s each way because of AutoReverse.
        Panel_Drop(sender, e, Me)

        Dim PanelPointer As Object = e.Data.GetData("ReOrderData")
        Dim TimeSpanInSeconds As Double = 0.4
        Dim myBrush As New SolidColorBrush

        Dim myAnimation As New ColorAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(TimeSpanInSeconds)),
            .AutoReverse = True,
            .From = clsThememanager.Color_White,
            .To = clsThememanager.Color_Default_Blue_Light3
        }

        myBrush.BeginAnimation(SolidColorBrush.ColorProperty, myAnimation)
        PanelPointer.Background = myBrush

        ' The button that saves the new order appears only after a drop.
        SP_SaveSort.Visibility = Visibility.Visible
    End Sub

    Private Sub SP_Settings_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub


    Private Sub btnSave_Main_Click(sender As Object, e As RoutedEventArgs)

        Using con As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Sort is written as the panel position plus one, so the third child gets Sort = 3,
            ' with the key taken from Tag(0).
            For i = 0 To SP_Elements.Children.Count - 1
                Dim LngID As Long = CType(DirectCast(SP_Elements.Children(i), UC_ElementAssigned).Tag(0), Long)
                Dim NewValues As New Dictionary(Of String, String) From {
                    {"Sort", i + 1}
                }
                SQL.UpdateTable("tblGrobeinteilung", "GrobNr", LngID, "", NewValues, con)
            Next
        End Using
        ' Leaves the page through Abort, which refreshes only if boolChangeData was set earlier,
        ' since saving the order does not set it.
        Abort(Nothing, Nothing)
    End Sub

End Class
