' Lists a client's order statuses, stored as rows of tblFieldValue in the group "Auftragsstatus",
' and lets the user create, edit and deactivate them, each with a colour. LoadElements builds one
' UC_ElementAssigned per row and attaches a five-entry string list to it and to its menu items,
' and MI_Edit_Click reads that list back into the form on tab 1. ByteStatus, set to 1 by
' btnNew_Click or 2 by MI_Edit_Click, tells SaveData whether to insert or update after the
' plausibility and duplicate checks. After each write LoadElements rebuilds the list from the
' database rather than patching it. Typing in the search box restarts a DispatcherTimer whose tick
' filters the loaded elements.
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class SubPage_Auftragsmanager_EditStatus

    ''' <summary>
    ''' Form mode read by SaveData and CheckDublette: 1 means a new status, 2 means editing the row
    ''' whose ID is in UC_ID; 0 until one of the two buttons is used, and SaveData then writes
    ''' nothing.
    ''' </summary>
    Private ByteStatus As Byte = 0
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new instance on every keystroke, so this first instance is only stopped, never
    ''' started.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer()
    ''' <summary>
    ''' Set after any successful save; nothing in this class reads it.
    ''' </summary>
    Private boolChangeData As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        ' SetHandler runs before LoadElements, so clearing the search text in LoadElements already
        ' goes through TxtSearch_TextChanged.
        SetHandler()
        LoadElements()
    End Sub

    Private Sub SetHandler()
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.textchanged, AddressOf TxtSearch_TextChanged
    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' Clearing the filter here matters because the rebuilt elements all start visible, and a
        ' leftover search text would no longer match what is shown.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblFieldValue WHERE ClientID=@ClientID AND [Group]=@Group"
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@Group", "Auftragsstatus")

                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                    Do While SQLReader.Read = True
                        Try
                            Dim lngFieldValueID As Long = CLng(SQLReader.Item("FieldValueID"))
                            Dim lngFieldIdentity As Long = CLng(SQLReader.Item("FieldIdentity"))
                            ' A row without a stored colour is shown in the default grey; the same
                            ' fallback string is carried in the tag list, so editing such a row
                            ' opens with grey.
                            Dim strColor As String = If(IsDBNull(SQLReader.Item("secondFieldValue")), "#8e8e93", CStr(SQLReader.Item("secondFieldValue")))
                            Dim strStatus As String = SQLReader.Item("FieldValue")
                            Dim boolDeleted As Boolean = CBool(SQLReader.Item("isDeleted"))

                            Dim BrushColor As SolidColorBrush = New BrushConverter().ConvertFromString(If(strColor, "#8e8e93"))
                            Dim UC_Status As New UC_ElementAssigned With {
                                .UC_Title = strStatus,
                                .UC_IsBorderVisibility = Visibility.Visible,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .UC_ElementBackground = BrushColor,
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_ShowMouseOverEffect = True
                            }
                            ' Deactivated statuses stay in the list and are only marked with a red
                            ' right subtitle.
                            If boolDeleted = True Then
                                UC_Status.TeBloSubTitleRight.Text = "deaktiviert"
                                UC_Status.UC_SubTitleRightForeground = clsThememanager.Default_Red
                            End If

                            Dim ObjDDB As ItemsControl = UC_Status.ObjDDB

                            Dim MI_Edit As New MenuItem() With {.Header = "Editieren", .Template = FindResource("Template_DDBMenuItem_Edit")}: ObjDDB.Items.Add(MI_Edit)
                            Dim MI_Delete As New MenuItem() With {.Header = "Deaktivieren", .Template = FindResource("Template_DDBMenuItem_Delete")}: ObjDDB.Items.Add(MI_Delete)
                            ' Tag layout shared with MI_Edit_Click and MI_Delete_Click: 0
                            ' FieldValueID, 1 name, 2 FieldIdentity, 3 colour string, 4 deleted
                            ' flag as "True" or "False".
                            Dim List = New List(Of String) From {CStr(lngFieldValueID), strStatus, CStr(lngFieldIdentity), strColor, CStr(boolDeleted)}
                            MI_Edit.Tag = List : MI_Delete.Tag = List : UC_Status.Tag = List

                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click
                            ' Clicking the element itself opens the edit form too; the handler
                            ' gets the element as sender, which carries the same tag list.
                            AddHandler UC_Status.MouseUp, AddressOf MI_Edit_Click
                            SP_Elements.Children.Add(UC_Status)
                        Catch ex As Exception

                        End Try
                    Loop
                End Using
            End Using
        End Using

        ' Visibility 0 is Visible and 2 is Collapsed, so the empty-state control shows only when
        ' no row was loaded.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = 0
        Else
            UC_NoData.Visibility = 2
        End If

        ' The count includes deactivated rows.
        TeBloAnzahl.Text = "Anzahl: " & CStr(SP_Elements.Children.Count)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Returns True when a conflicting row exists. The name comes from the form, so in edit mode a
    ''' row keeping its own name does not collide with itself.
    ''' </summary>
    Private Function CheckDublette()
        Dim boolDelete As Integer = CInt(UC_isDeleted.Content.children(0).ison)

        ' A duplicate means another row of this group with the same client, the same name and the
        ' same active flag. The same name with the other flag is not counted.
        Dim SQLString As String = "SELECT FieldValue
        FROM tblFieldValue
        WHERE ClientID=@ClientID AND [Group]=@Group AND FieldValue=@FieldValue AND isDeleted=@isDeleted AND (@FieldValueID IS NULL OR FieldValueID<>@FieldValueID)"
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCmd As New SqlCommand(SQLString, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@FieldValue", UC_Status.Content.children(0).text)
                SQLCmd.Parameters.AddWithValue("@isDeleted", boolDelete)
                SQLCmd.Parameters.AddWithValue("@Group", "Auftragsstatus")
                ' In new mode the parameter is NULL, so the OR clause lets every row of the group
                ' be compared.
                SQLCmd.Parameters.Add("@FieldValueID", SqlDbType.BigInt).Value = If(ByteStatus = 2, CObj(CLng(UC_ID.Content.children(0).text)), DBNull.Value)
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                    If SQLReader.HasRows = True Then
                        Return True
                    End If
                End Using
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Runs on the caller's open connection, so the read happens inside SaveData's Using block
    ''' before the insert.
    ''' </summary>
    Private Function GetMaxFieldIdentity(SQLConn As SqlConnection)
        Dim lngMaxFieldIdentity As Long
        Dim SQLString As String = "SELECT MAX(FieldIdentity) AS MaxvonFieldIdentity
            FROM tblFieldValue
            WHERE [Group]=@Group AND ClientID=@ClientID"
        Using SQLCmd As New SqlCommand(SQLString, SQLConn)
            SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCmd.Parameters.AddWithValue("@Group", "Auftragsstatus")
            Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                If SQLReader.Read = True Then
                    ' The next identity is the group's highest plus one, e.g. highest 7 gives
                    ' 8. An empty group gives 1.
                    lngMaxFieldIdentity = If(IsDBNull(SQLReader.Item("MaxvonFieldIdentity")), 0L, CLng(SQLReader.Item("MaxvonFieldIdentity"))) + 1
                End If
            End Using
        End Using
        Return lngMaxFieldIdentity
    End Function

    Private Async Sub SaveData()
        ' A non-empty description from CheckBeforeSave stops the save before the database is
        ' touched.
        Dim strDescription As String = CheckBeforeSave(Me)
        If Len(strDescription) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strDescription, "Ok")
            Exit Sub
        End If

        If CheckDublette() = True Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Dieser Status existiert bereits.", "Ok")
            Exit Sub
        Else
            Dim boolDelete As Integer = CInt(UC_isDeleted.Content.children(0).ison)

            Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                ' Text values are wrapped in quotes with embedded quotes doubled, e.g. O'Neil
                ' becomes 'O''Neil', because the dictionary values go into the statement as
                ' literals.
                Select Case ByteStatus
                    Case 1
                        Dim Dict As New Dictionary(Of String, String) From {
                            {"FieldValue", "'" & Replace(UC_Status.Content.children(0).text, "'", "''") & "'"},
                            {"Group", "'Auftragsstatus'"},
                            {"FieldIdentity", GetMaxFieldIdentity(SQLConn)},
                            {"secondFieldValue", "'" & btnColor.Background.ToString & "'"},
                            {"ClientID", CStr(lngActClientID)},
                            {"isDeleted", CStr(boolDelete)}
                        }
                        cyneren.base.SQL.InsertInto("tblFieldValue", Dict, SQLConn)
                    Case 2
                        Dim Dict As New Dictionary(Of String, String) From {
                            {"FieldValue", "'" & Replace(UC_Status.Content.children(0).text, "'", "''") & "'"},
                            {"isDeleted", CStr(boolDelete)},
                            {"secondFieldValue", "'" & btnColor.Background.ToString & "'"}
                        }
                        ' The key comes from UC_ID, filled by MI_Edit_Click from tag entry 0; the
                        ' name, flag and colour are updated, while FieldIdentity and ClientID stay
                        ' unchanged.
                        cyneren.base.SQL.UpdateTable("tblFieldValue", "FieldValueID", UC_ID.Content.children(0).text, "", Dict, SQLConn)
                End Select
            End Using

            ' Reloading before switching to tab 0 means the list already shows the saved state
            ' when it appears.
            LoadElements()
            MATC.SelectedIndex = 0
            boolChangeData = True
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Set before the fields are reset so a later save inserts rather than updates.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
        ' New statuses start orange until btnColor_Click picks another colour.
        btnColor.Background = FindResource("Default_Orange")
    End Sub

    Private Sub ResetFields()
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        RefreshPageData()
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString(), False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Switches to update mode and fills the form from the tag list, so edits start from the
        ' values read at the last load, not from a fresh query.
        ByteStatus = 2
        MATC.SelectedIndex = 1
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Status.Content.children(0).text = sender.tag(1)
        UC_isDeleted.Content.children(0).ison = sender.tag(4)
        Dim BrushColor As SolidColorBrush = New BrushConverter().ConvertFromString(sender.tag(3))
        btnColor.Background = BrushColor
    End Sub
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop() 'set persistent timer stopped
        End If

        ' An empty box uses a zero interval so the full list returns on the next dispatcher pass;
        ' any other text waits one second, and each further keystroke restarts that wait.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The Tick handler is attached to the new timer only, so a stopped older timer cannot fire
        ' the search.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stops the timer first so each timer searches once rather than every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop() 'set persistent timer stopped
        End If
        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each objElement As UC_ElementAssigned In SP_Elements.Children
                ' A case-insensitive substring match on title or subtitle; with an empty search
                ' InStr returns 1, so every element becomes visible.
                If (InStr(objElement.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0) Or (InStr(objElement.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0) Then
                    objElement.Visibility = Visibility.Visible
                Else
                    objElement.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deactivation only flags the row after the user answers "Ja"; the row stays in the table and
    ''' can be reactivated through the edit form's switch.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Status deaktivieren", "Möchten Sie den Status " & sender.tag(1) & " wirklich deaktivieren?", "Ja", "Nein") Then
            Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                ' Flags the row as inactive, then reloads the list so the entry shows as
                ' deactivated.
                cyneren.base.SQL.ExecuteSQLString("UPDATE tblFieldValue SET isDeleted=" & CStr(CInt(True)) & " WHERE FieldValueID=" & CLng(sender.tag(0)) & "", SQLConn, , Nothing)
            End Using
            LoadElements()
        End If
    End Sub

    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        ' Only the RGB channels of the chosen colour are copied into a new WPF brush.
        Dim objColor As New System.Windows.Forms.ColorDialog
        Dim boolColorPicked As Boolean? = objColor.ShowDialog

        If boolColorPicked Then
            ' A colour named "Black" is ignored, so the button keeps its previous colour.
            If objColor.Color.Name <> "Black" Then
                btnColor.Background = New SolidColorBrush(Color.FromRgb(objColor.Color.R, objColor.Color.G, objColor.Color.B))
            End If
        End If
    End Sub

End Class
