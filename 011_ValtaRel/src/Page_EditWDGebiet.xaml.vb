' Maintains a client's list of entries in tblVerwFachbereiche on a two-tab page: tab 0 lists them
' and tab 1 is the form to create or edit one. LoadElements rebuilds the list from the database,
' and each row carries its ID and description as a Tag that the edit and delete handlers read.
' ByteStatus is set by btnNew_Click or MI_Edit_Click before the form opens, and SaveData uses it
' to decide between insert and update. After saving, SaveData reloads the list, returns to tab 0
' and sets boolChangeData, which Abort uses to decide whether to refresh the page data. The search
' box filters the loaded rows in place through a timer that restarts on each keystroke.
Imports ValtaRel.Mod_Funktionen
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports cyneren.base
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop

Public Class Page_EditWDGebiet

    Private ByteStatus As Byte = 0 '1 = create, 2 = edit
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Recreated on every keystroke in TxtSearch_TextChanged, so this initial instance is only
    ''' there so the first Stop call has something to stop.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set only by a successful save, so Abort refreshes the page data only when something was
    ''' written.
    ''' </summary>
    Private boolChangeData As Boolean = False

#Region "Page Events/Initialisation"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        MATC.SelectedIndex = 0

        ' The handler is attached before LoadElements clears the search box, so that clearing also
        ' runs the filter when it changes the text.
        SetHandler()

        LoadElements()

    End Sub
    Private Sub SetHandler()

        ' Takes the first child of the search control's content as its text box; the cast to
        ' TextBox fails at runtime if that child is another type.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub

    Private Sub LoadElements()

        ' Clears the list and the search text first, so a reload never shows an old filter over
        ' new rows.
        SP_Elements.Children.Clear()

        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblVerwFachbereiche WHERE ClientID=@ClientID"
        Using connSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, connSQL)

                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = Mod_Funktionen.lngActClientID

                Using readData As SqlDataReader = cmd.ExecuteReader()
                    While readData.Read

                        Dim strFileName As String = Functions.Nz(readData("VerwFachberBeschreib"), Nothing)

                        ' Each row shows only the description; the border is hidden and the
                        ' drop-down button is shown so the edit and delete items below are
                        ' reachable.
                        Dim tmpElement As New UC_ElementAssigned With {.UC_Title = strFileName,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_DDBEditText = "Bearbeiten",
                            .UC_ShowMouseOverEffect = True}

                        Dim ME_Settings As ItemsControl = tmpElement.ObjDDB

                        Dim MI_Edit As New Controls.MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        ME_Settings.Items.Add(MI_Edit)

                        Dim MI_Delete As New Controls.MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        ME_Settings.Items.Add(MI_Delete)

                        ' Index 0 holds the ID and index 1 the description; MI_Edit_Click and
                        ' MI_Delete_Click read the Tag by these positions.
                        Dim tmpTag As New List(Of String)
                        tmpTag.Add(readData("VerwFachberID"))
                        tmpTag.Add(Functions.Nz(readData("VerwFachberBeschreib"), Nothing))

                        MI_Edit.Tag = tmpTag
                        MI_Delete.Tag = tmpTag
                        tmpElement.Tag = tmpTag

                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                        ' Clicking the row itself opens the edit form as well, through the same
                        ' handler as the menu item.
                        AddHandler tmpElement.MouseUp, AddressOf MI_Edit_Click

                        SP_Elements.Children.Add(tmpElement)

                    End While
                End Using
            End Using
        End Using


        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible

        Else
            UC_NoData.Visibility = Visibility.Collapsed

        End If

        ' Counts every loaded row, including rows that a search has collapsed.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count


    End Sub


#End Region

#Region "Tab Verwaltung"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Async Sub SaveData()

        ' Plausibility checks run before the duplicate check, so an empty or invalid form never
        ' reaches the database query.
        Dim strError As String = Mod_PageSettings.CheckBeforeSave(Me, True, False)

        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError, "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' This runs for both create and edit; when editing, the entry itself is not counted.
        If CheckDublette() Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Kategorie existiert bereits.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Using connSQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' A status other than 1 or 2 writes nothing, but the list is still reloaded and the
            ' page is still marked as changed below.
            Select Case ByteStatus

                Case 1

                    ' Values are passed as ready-made SQL literals, so the text is quoted and each
                    ' single quote doubled; for example O'Brien becomes 'O''Brien'.
                    Dim dicValues As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                        {"VerwFachberBeschreib", "'" & Replace(UC_WDGebiet.Content.children(0).text, "'", "''") & "'"},
                        {"ClientID", CStr(Mod_Funktionen.lngActClientID)}}

                    SQL.InsertInto("tblVerwFachbereiche", dicValues, connSQL)

                Case 2

                    Dim dicValues As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                        {"VerwFachberBeschreib", "'" & Replace(UC_WDGebiet.Content.children(0).text, "'", "''") & "'"}}

                    ' The row to update is located by the ID that MI_Edit_Click copied from the
                    ' Tag into the hidden ID field.
                    SQL.UpdateTable("tblVerwFachbereiche", "VerwFachberID", CLng(UC_ID.Content.children(0).text), "", dicValues, connSQL)

            End Select

        End Using

        LoadElements()

        MATC.SelectedIndex = 0

        boolChangeData = True

    End Sub

    ''' <summary>
    ''' Returns True if this client already has another entry with exactly this name.
    ''' </summary>
    Private Function CheckDublette()

        ' In create mode @EditID is DBNull, so the ID condition is skipped and any row with the
        ' same name and client counts as a duplicate.
        Dim strSQL As String = "SELECT tblVerwFachbereiche.VerwFachberBeschreib
        FROM tblVerwFachbereiche
        WHERE (((tblVerwFachbereiche.VerwFachberBeschreib)=@WDGebiet) AND ((tblVerwFachbereiche.ClientID)=@ClientID) AND (@EditID IS NULL OR tblVerwFachbereiche.VerwFachberID<>@EditID))"
        Using connSQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, connSQL)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = Mod_Funktionen.lngActClientID
                cmd.Parameters.AddWithValue("@WDGebiet", UC_WDGebiet.Content.children(0).text)
                ' CLng throws if the ID field is not numeric while in edit mode.
                cmd.Parameters.Add("@EditID", SqlDbType.BigInt).Value = If(ByteStatus = 2, CObj(CLng(UC_ID.Content.children(0).text)), DBNull.Value)
                Using readData As SqlDataReader = cmd.ExecuteReader()

                    ' Only whether a row exists matters; the first match ends the function with
                    ' True.
                    If readData.HasRows Then

                        CheckDublette = True

                        Exit Function

                    End If

                End Using
            End Using
        End Using

        CheckDublette = False

    End Function

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        ByteStatus = 1

        MATC.SelectedIndex = 1

        ' The form is cleared after switching tabs, so values left over from an earlier edit do
        ' not carry into a new entry.
        ResetFields()

    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

        ByteStatus = 2

        MATC.SelectedIndex = 1

        ' Loads the form from the row's Tag rather than re-reading the database, so it shows the
        ' values from the last LoadElements.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_WDGebiet.Content.children(0).text = sender.tag(1)

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        ' The delete runs only if the dialog returns True, which is the "Ja" choice.
        If Await ShowMessageBox(CurrentWindow, "WD-Gebiet löschen", "Möchten Sie wirklich das WD-Gebiet löschen?", "Ja", "Nein", "", "", 0) Then

            Using connSQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The ID is converted with CLng before being joined into the statement, so only a
                ' number reaches the SQL text.
                SQL.ExecuteSQLString("DELETE FROM tblVerwFachbereiche WHERE VerwFachberID=" & CLng(sender.tag(0)) & "", connSQL, 0, Nothing)
            End Using

            LoadElements()

        End If

    End Sub

#End Region

    Private Sub ResetFields()

        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)


        If boolChangeData = True Then

            Mod_Funktionen.RefreshPageData(True, True, False)

        End If

        ' Leaves the page through the lock screen, passing the current navigation source.
        Mod_LockScreen.SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)

        MATC.SelectedIndex = 0

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        SetMTCForecolor(sender, e)

    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        If Len(TxtSearch.Text & "") = 0 Then
            ' An empty search fires on the next tick with no delay, while typed text waits one
            ' second; for example, typing "a" then "ab" within a second runs Search only once, one
            ' second after "ab".
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        ' The Tick handler is attached to the new timer, so each timer has exactly one handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping the timer makes each search run once per restart instead of once per interval.
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()

    End Sub

    Private Sub Search()

        If IsNothing(TxtSearch) = False Then

            For Each tmp As UC_ElementAssigned In SP_Elements.Children

                'Wenn ungleich Leerstring, dann Suchen, Nothing = Leerstring
                If InStr(tmp.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(tmp.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    tmp.Visibility = Visibility.Visible
                Else
                    tmp.Visibility = Visibility.Collapsed
                End If
                '------------------------------------------------------------------

            Next

        End If

    End Sub

End Class
