' Lists the active client's rows from tblArbeitszeit as UC_ElementAssigned cards and lets the user
' filter, create, edit and delete them. Each card and its two menu items share one tag list with
' the row's values, and the edit handler copies that list into the form on the second tab of MATC.
' ByteStatus records whether the form holds a new or an existing row, and SaveData uses it to
' choose insert or update before reloading the list. boolChangeData marks that data changed, so
' Abort refreshes the parent page only then.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL
Imports cyneren.base.Functions

Public Class SubPage_Personaldaten_AbweichendeArbeitszeit
    ''' <summary>
    ''' Form mode: 0 at start, 1 after btnNew_Click (insert), 2 after MI_Edit_Click (update);
    ''' SaveData writes nothing while it is 0.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced with a new timer on every keystroke in the search box, so only the latest one ever
    ''' ticks.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Dim boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
        SetCombos()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        'Suchfenster
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub SetCombos()

    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Clearing the search box raises TextChanged if it held text, so the filter re-runs and
        ' every reloaded card is shown.
        UC_Search.Content.children(0).text = ""
        strSQL = "SELECT * FROM tblArbeitszeit WHERE ClientID=@ClientID"
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCMD = New SqlCommand(strSQL, SQLConn)
                SQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCMD.Parameters.AddWithValue("@PersNr", DicMainPages(lngActDBObjectID).MainPagePropertys.strActID)
                Using SQLDR = SQLCMD.ExecuteReader
                    Do While SQLDR.Read
                        Dim vonDate As Date = Nz(SQLDR("von"), Nothing)
                        Dim BisDate As Date = Nz(SQLDR("bis"), Nothing)

                        ' Only the time part is shown, e.g. a row from 08:00 to 16:30 gives "08:00
                        ' - 16:30" in a German culture.
                        Dim strTitle As String = vonDate.ToShortTimeString & " - " & BisDate.ToShortTimeString
                        ' " Std." is appended before Nz runs, so the subtitle reads e.g. "8 Std.".
                        Dim strSubTitle As String = CStr(Nz((SQLDR("Std") & " Std."), Nothing))

                        Dim stpUC As New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True
                            }
                        With stpUC.ObjDDB
                            Dim MI_Edit As New MenuItem With {
                            .Header = "Editieren",
                            .Template = FindResource("Template_DDBMenuItem_Edit")
                        }
                            .Items.Add(MI_Edit)

                            Dim MI_Delete As New MenuItem With {
                                .Header = "Löschen",
                                .Template = FindResource("Template_DDBMenuItem_Delete")
                            }
                            .Items.Add(MI_Delete)

                            ' Index order is the contract with MI_Edit_Click and MI_Delete_Click:
                            ' 0 ID, 1 von, 2 bis, 3 Std, 4 PauseStd, all held as strings.
                            Dim lstTags As New List(Of String)
                            lstTags.Add(SQLDR("ID"))
                            lstTags.Add(Nz(SQLDR("von"), Nothing))
                            lstTags.Add(Nz(SQLDR("bis"), Nothing))
                            lstTags.Add(Nz(SQLDR("Std"), Nothing))
                            lstTags.Add(Nz(SQLDR("PauseStd"), Nothing))
                            MI_Edit.Tag = lstTags
                            MI_Delete.Tag = lstTags
                            ' The card gets the same list so a click on the card itself can open
                            ' the editor.
                            stpUC.Tag = lstTags

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' MouseUp on the card goes to the edit handler with the card as
                            ' sender, which works because its Tag matches the menu items'.
                            AddHandler stpUC.MouseUp, AddressOf MI_Edit_Click
                            SP_Elements.Children.Add(stpUC)
                        End With
                    Loop
                End Using
            End Using
        End Using

        ' Shows the empty-state control when the query returned no rows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

#Region "Screen"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' The parent page is refreshed only after a save or delete on this page.
        If boolChangeData = True Then RefreshPageData(True, True, False)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub SaveData()
        ' CheckBeforeSave returns a non-empty message on invalid input, and the save stops after
        ' showing it.
        Dim strPlausiCheck As String = CheckBeforeSave(Me)
        If Len(strPlausiCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strPlausiCheck, "Ok")
            Exit Sub
        End If

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            Select Case ByteStatus
                Case 1
                    Dim DicValues As New Dictionary(Of String, String)
                    ' Values are passed as ready SQL literals, so times are wrapped in quotes here
                    ' and numbers are formatted by ToSqlNumber.
                    DicValues.Add("von", "'" & UC_Von.Content.children(0).selecteddatetime.tolongtimestring & "'")
                    DicValues.Add("bis", "'" & UC_Bis.Content.children(0).selecteddatetime.tolongtimestring & "'")
                    DicValues.Add("Std", ToSqlNumber(UC_Std.Content.children(0).text))
                    DicValues.Add("PauseStd", ToSqlNumber(UC_PauseStd.Content.children(0).text))
                    ' ClientID is written only on insert; an update keeps the row's existing
                    ' client.
                    DicValues.Add("ClientID", CStr(lngActClientID))
                    InsertInto("tblArbeitszeit", DicValues, SQLConn)
                Case 2
                    Dim DicValues As New Dictionary(Of String, String)
                    DicValues.Add("von", "'" & UC_Von.Content.children(0).selecteddatetime.tolongtimestring & "'")
                    DicValues.Add("bis", "'" & UC_Bis.Content.children(0).selecteddatetime.tolongtimestring & "'")
                    DicValues.Add("Std", ToSqlNumber(UC_Std.Content.children(0).text))
                    DicValues.Add("PauseStd", ToSqlNumber(UC_PauseStd.Content.children(0).text))
                    ' The row key comes from the UC_ID field filled by MI_Edit_Click; CLng throws
                    ' if that field is empty or not numeric.
                    UpdateTable("tblArbeitszeit", "ID", CStr(CLng(UC_ID.Content.children(0).text)), "", DicValues, SQLConn)
            End Select
        End Using
        ' Reload the cards and return to the list tab after either branch.
        LoadElements()
        MATC.SelectedIndex = 0
        boolChangeData = True
    End Sub

    ''' <summary>
    ''' Turns user input into an invariant-culture number literal: null becomes 0, and a comma
    ''' becomes a dot, so "7,5" gives "7.5". Input that still fails to parse, such as "abc" or
    ''' "1.234,5" (which becomes "1.234.5"), gives "0".
    ''' </summary>
    Private Function ToSqlNumber(value As Object) As String
        Dim dblValue As Double
        If Double.TryParse(Replace(CStr(Nz(value, 0)), ",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, dblValue) Then
            Return dblValue.ToString(CultureInfo.InvariantCulture)
        End If
        Return "0"
    End Function

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        ' The row is deleted only if the user confirms with "Ja".
        Dim boolOperation = Await ShowMessageBox(CurrentWindow, "Eintrag löschen", "Möchten Sie wirklich den Eintrag löschen?", "Ja", "Nein")
        If boolOperation = True Then
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                ' The row ID is taken from index 0 of the clicked menu item's tag list.
                ExecuteSQLString("DELETE FROM tblArbeitszeit WHERE ID=" & CLng(sender.tag(0)) & "", SQLConn)
            End Using
            LoadElements()
            boolChangeData = True
        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Sets update mode and switches to the form tab before filling it, so a later save runs
        ' the UpdateTable branch.
        ByteStatus = 2
        MATC.SelectedIndex = 1
        UC_ID.Content.children(0).text = sender.tag(0)
        ' The tag strings are converted to the picker's date-time type at run time through late
        ' binding.
        UC_Von.Content.children(0).SelectedDateTime = sender.tag(1)
        UC_Bis.Content.children(0).SelectedDateTime = sender.tag(2)
        UC_Std.Content.children(0).text = sender.tag(3)
        UC_PauseStd.Content.children(0).text = sender.tag(4)
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each debounce timer fire only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        ' An empty box uses a zero interval so clearing the search restores the list at once;
        ' otherwise Search runs one second after the last keystroke, because each keystroke stops
        ' the previous timer.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each kid As UC_ElementAssigned In SP_Elements.Children
                ' Case-insensitive substring match on title or subtitle, e.g. "16:" keeps "08:00 -
                ' 16:30"; InStr with an empty search string returns 1, so an empty box shows every
                ' card.
                If InStr(kid.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(kid.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    kid.Visibility = Visibility.Visible
                Else
                    kid.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region


End Class
