' A WPF page for maintaining personnel detail groups and their entries for the current client.
' Groups are rows of tblErsatzteilGruppe with Ressource 'Personal', and entries are rows of
' tblErsatzteilDetails. LoadTreeView rebuilds a tree of groups and search-filtered entries, and
' each node's Tag ("Gruppe|id" or "Artikel|id") decides which edit tab TV_Main_SelectedItemChanged
' fills: tab 1 for groups, tab 0 for entries. The add buttons switch the page into new mode
' through SetTreeViewToNew. SaveData validates, rejects duplicates, inserts or updates, then
' reloads the combobox and the tree. ActSelectedTVI and lstIsExpanded carry the selection and the
' expanded groups across every rebuild.
Imports System.Windows.Controls.Primitives
Imports System.Globalization
Imports MahApps.Metro.Controls
Imports cyneren.base
Imports Saxon.Api

Public Class SubPage_Spezialitäten

    ''' <summary>
    ''' True while the edit pane holds a record not yet in the database; SaveData picks insert over
    ''' update on it, and only SetTreeViewToNew sets it.
    ''' </summary>
    Dim boolNew As Boolean = False
    ''' <summary>
    ''' Tag of the last selected node, e.g. "Artikel|42". LoadTreeView reselects the node with this
    ''' Tag after a rebuild, SaveData points it at a newly inserted row, and btnDelete_Click reads
    ''' the ID to delete from it.
    ''' </summary>
    Dim ActSelectedTVI As String
    ''' <summary>
    ''' IDs of the groups the user has expanded; LoadTreeView reads it to re-expand those groups
    ''' after each rebuild.
    ''' </summary>
    Dim lstIsExpanded As New List(Of Long)
    ''' <summary>
    ''' True only during the first LoadTreeView from Page_Initialized, so that load does not restore
    ''' any expansion state.
    ''' </summary>
    Dim boolOpen As Boolean = False

    Dim CM_Main As New ContextMenu

    ''' <summary>
    ''' Inner text box of UC_Search; AddUnterkategorie1 filters entries by its text.
    ''' </summary>
    Dim TxtSearch As TextBox

    ''' <summary>
    ''' Replaced by a new timer on every keystroke in TxtSearch_TextChanged, so one search runs
    ''' after typing pauses.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Control that FocusFields focuses on the next tick of TimerFocusField; BtnAdd_Click sets it.
    ''' </summary>
    Dim FocusField
    Dim TimerFocusField As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set after any successful save or delete; Abort refreshes the page data only when this is
    ''' True.
    ''' </summary>
    Dim boolChangeData As Boolean = False

    ''' <summary>
    ''' The search box is hooked up before LoadTreeView runs, because AddUnterkategorie1 reads
    ''' TxtSearch.Text while it builds the tree.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The user controls wrap their input in a panel whose first child is the actual control;
        ' the edit fields below are read and written the same way.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
        ' TimerFocusField has no interval set, so it ticks on a later dispatcher pass, after the
        ' tab switch made by BtnAdd_Click has been processed.
        AddHandler TimerFocusField.Tick, AddressOf FocusFields

        CreateContextMenu()
        SetComboboxen()
        boolOpen = True
        LoadTreeView()
        boolOpen = False
    End Sub

    ''' <summary>
    ''' Fills the group combobox on the entry tab with this client's personnel groups, using
    ''' ErsatzGrID as value so SelectedValue matches the IDs in the node tags; SaveData calls it
    ''' again so new or renamed groups appear.
    ''' </summary>
    Sub SetComboboxen()
        Dim cboGruppe As ComboBox = UC_Gruppe.Content.children(0)
        Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            SetValues.SetComboSource(cboGruppe,
                                         "SELECT * FROM tblErsatzteilgruppe WHERE ClientID=" & lngActClientID &
                                         " AND Ressource='Personal' Order by Ersatzteilgruppe", "ErsatzGrID|Text", "Ersatzteilgruppe", "ErsatzGrID", SQLConnection)
        End Using
    End Sub

    ''' <summary>
    ''' The timer is stopped first, so each Start in BtnAdd_Click focuses the field exactly once.
    ''' </summary>
    Private Sub FocusFields(sender As Object, e As EventArgs)
        sender.stop
        FocusField.focus()
    End Sub

    ''' <summary>
    ''' Builds the context menu for the empty area of the tree; group and entry nodes get their own
    ''' delete menus in LoadTreeView and AddUnterkategorie1.
    ''' </summary>
    Private Sub CreateContextMenu()
        Dim btnAddGroup As New MenuItem With {.Header = "Gruppe hinzufügen", .Tag = "Gruppe", .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
        AddHandler btnAddGroup.Click, AddressOf BtnAdd_Click
        CM_Main.Items.Add(btnAddGroup)

        CM_Main.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

        Dim btnExpandAll As New MenuItem With {.Header = "Alle Gruppen aufklappen", .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
        AddHandler btnExpandAll.Click, AddressOf ExpandAll_Click
        CM_Main.Items.Add(btnExpandAll)

        Dim btnExpandNo As New MenuItem With {.Header = "Alle Gruppen zuklappen", .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
        AddHandler btnExpandNo.Click, AddressOf ExpandNo_Click
        CM_Main.Items.Add(btnExpandNo)

        TV_Main.ContextMenu = CM_Main
    End Sub

    ''' <summary>
    ''' The tree is rebuilt from scratch each time. The static add row, and the add row inside each
    ''' group, carry no Tag, so the counters and the expand/collapse loops skip them.
    ''' </summary>
    Private Sub LoadTreeView()

        TV_Main.Items.Clear()

        ' erst mal btnadd statisch im treeview einfügen
        Dim TVI_AddGroup = New TreeViewItem With {.Focusable = False, .Background = clsThememanager.Default_Transparent, .Margin = New Thickness(0.0, 10.0, 0.0, 5.0)}
        Dim BtnAdd As New Button With {.Content = "+ Neue Personaldetailgruppe anlegen", .Tag = "Gruppe", .Focusable = False, .HorizontalAlignment = HorizontalAlignment.Left, .FontWeight = FontWeights.SemiBold, .FontSize = 13, .Foreground = clsThememanager.Default_Blue, .Style = FindResource("MahApps.Styles.Button.Calendar.Header")}
        TVI_AddGroup.Header = BtnAdd
        TV_Main.Items.Add(TVI_AddGroup)

        AddHandler BtnAdd.Click, AddressOf BtnAdd_Click

        Dim sqlGruppen As String = "SELECT tblErsatzteilGruppe.ErsatzGrID, tblErsatzteilGruppe.Ersatzteilgruppe
        FROM tblErsatzteilGruppe
        WHERE (((tblErsatzteilGruppe.ClientID)=@ClientID) AND ((tblErsatzteilGruppe.Ressource)=@Ressource)) ORDER BY Ersatzteilgruppe"

        Using mySQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mySQLCMD As New SqlClient.SqlCommand(sqlGruppen, mySQLConn)
                mySQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                mySQLCMD.Parameters.AddWithValue("@Ressource", "Personal")
                Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                    While DR.Read

                        ' The " (0)" suffix is a placeholder: AddUnterkategorie1 cuts the header
                        ' at its last " (" and appends the real count.
                        Dim TVI_Gruppe = New TreeViewItem With {.Header = DR("Ersatzteilgruppe") & " (0)", .Tag = "Gruppe|" & DR("ErsatzGrID"), .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Background = clsThememanager.Default_Transparent, .Foreground = clsThememanager.Default_Black}

                        Dim CM_TVI As New ContextMenu

                        Dim btnDeleteGroup As New MenuItem With {.Header = "Personaldetailgruppe löschen", .Tag = "Gruppe", .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
                        AddHandler btnDeleteGroup.Click, AddressOf btnDelete_Click
                        CM_TVI.Items.Add(btnDeleteGroup)

                        TVI_Gruppe.ContextMenu = CM_TVI

                        ' Expansion is restored only on reloads, not on the initial load while
                        ' boolOpen is True.
                        If Boolopen = False AndAlso lstIsExpanded.Contains(DR("ErsatzGrID")) = True Then
                            TVI_Gruppe.IsExpanded = True
                        End If

                        ' The mouse-up handler records whether this group is expanded, so the
                        ' state survives the next rebuild.
                        AddHandler TVI_Gruppe.PreviewMouseUp, AddressOf TVI_Expanded
                        TV_Main.Items.Add(TVI_Gruppe)

                        ' Restores the selection after a rebuild; setting IsSelected raises
                        ' SelectedItemChanged, which reloads the edit fields for this node.
                        If ActSelectedTVI = TVI_Gruppe.Tag Then TVI_Gruppe.IsSelected = True

                        ' Entries are added before the "+ Hinzufügen" row, so that row always
                        ' stays the last child of its group.
                        AddUnterkategorie1(DR("ErsatzGrID"), TVI_Gruppe)

                        Dim TVI_AddArtikel = New TreeViewItem With {.Focusable = False, .IsExpanded = True, .Background = clsThememanager.Default_Transparent}
                        ' The button's Tag carries the group ID, so BtnAdd_Click can preselect
                        ' this group for the new entry.
                        Dim BtnAddArtikel As New Button With {.Content = "+ Hinzufügen", .Margin = New Thickness(0.0, 0.0, 0.0, 0.0), .Tag = "Artikel|" & DR("ErsatzGrID"), .Focusable = False, .HorizontalAlignment = HorizontalAlignment.Left, .FontWeight = FontWeights.SemiBold, .FontSize = 13, .Foreground = clsThememanager.Default_Blue, .Style = FindResource("MahApps.Styles.Button.Calendar.Header")}
                        TVI_AddArtikel.Header = BtnAddArtikel
                        TVI_Gruppe.Items.Add(TVI_AddArtikel)
                        AddHandler BtnAddArtikel.Click, AddressOf BtnAdd_Click
                    End While
                End Using
            End Using
        End Using

        ' Recounts after the whole tree is built, so the totals reflect only the entries that
        ' passed the search filter.
        CountTreeViewItems(TV_Main)

    End Sub

    ''' <summary>
    ''' Adds the entries of one group under its node. With an empty search box every entry is shown;
    ''' otherwise only entries whose Langtext contains the search text, ignoring case. For example,
    ''' "pass" matches "Reisepass". A null Langtext is compared as "", so it shows only when the box
    ''' is empty.
    ''' </summary>
    Private Sub AddUnterkategorie1(ID As Long, TVI_Übergeordnet As TreeViewItem)

        'das Child füllen
        Dim Sum As Long
        Dim sqlArtikel As String = "SELECT tblErsatzteilDetails.Langtext, tblErsatzteilDetails.ErsatzDetID
        FROM tblErsatzteilDetails
        WHERE (((tblErsatzteilDetails.ErsatzGrID)=@ID)) ORDER BY Langtext"

        Using mySQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using mySQLCMD As New SqlClient.SqlCommand(sqlArtikel, mySQLConn)
                ' The ID comes from the group query, which is already limited to this client and
                ' to Ressource 'Personal'.
                mySQLCMD.Parameters.AddWithValue("@ID", ID)
                Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                    While DR.Read

                        If Len(TxtSearch.Text) <= 0 OrElse InStr(Functions.Nz(DR("Langtext"), "").tolower, TxtSearch.Text.ToLower) <> 0 Then

                            ' Counts only the entries actually added, which becomes the number
                            ' shown in the group header.
                            Sum += 1

                            Dim TVI = New TreeViewItem With {.Header = Functions.Nz(DR("Langtext"), Nothing), .Tag = "Artikel|" & DR("ErsatzDetID"), .FontSize = 13, .FontWeight = FontWeights.Normal, .Background = clsThememanager.Default_Transparent, .Foreground = clsThememanager.Default_Black}
                            TVI_Übergeordnet.Items.Add(TVI)

                            Dim CM_TVI As New ContextMenu

                            Dim btnDeleteArticle As New MenuItem With {.Header = "Personaldetail löschen", .Tag = "Artikel", .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
                            AddHandler btnDeleteArticle.Click, AddressOf btnDelete_Click
                            CM_TVI.Items.Add(btnDeleteArticle)

                            TVI.ContextMenu = CM_TVI

                            ' Same reselection rule as for groups: the node whose Tag equals
                            ' ActSelectedTVI is selected again.
                            If ActSelectedTVI = TVI.Tag Then TVI.IsSelected = True

                        End If

                    End While
                End Using
            End Using
        End Using

        ' Keeps the group name as the text before the last " (" and appends the number of entries
        ' that passed the search filter. For example, "Ausweis (0)" with 3 matching entries
        ' becomes "Ausweis (3)". Groups with no matches stay in the tree and show "(0)".
        TVI_Übergeordnet.Header = Trim(CStr(TVI_Übergeordnet.Header).Substring(0, CStr(TVI_Übergeordnet.Header).LastIndexOf(" (", StringComparison.Ordinal))) & " (" & Sum & ")"

    End Sub

    ''' <summary>
    ''' Adds or removes the group ID taken from the Tag, e.g. "Gruppe|7" gives 7. The Contains check
    ''' keeps the list free of duplicates.
    ''' </summary>
    Private Sub TVI_Expanded(sender As Object, e As MouseButtonEventArgs)
        Dim temp As TreeViewItem = TryCast(sender, TreeViewItem)
        If temp.IsExpanded = True Then
            If lstIsExpanded.Contains(Split(temp.Tag, "|")(1)) = False Then lstIsExpanded.Add(Split(temp.Tag, "|")(1))
        Else
            lstIsExpanded.Remove(Split(temp.Tag, "|")(1))
        End If
    End Sub

    ''' <summary>
    ''' The Tag prefix chooses the edit tab. A group fills tab 1 from the node itself, while an
    ''' entry is read back from the database into tab 0.
    ''' </summary>
    Private Sub TV_Main_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))

        ' While the "nothing assigned" overlay is shown, no tab is selected first, so the tab set
        ' below is always a fresh selection.
        If brdNotAssigned.Visibility = Visibility.Visible Then
            TC_Edit.SelectedIndex = -1
        End If
        ' SelectedValue is Nothing after the selection is cleared, e.g. by SetTreeViewToNew; in
        ' that case the edit fields and ActSelectedTVI are left as they are.
        If Not IsNothing(TV_Main.SelectedValue) Then

            Dim SelectedTVI As TreeViewItem = TV_Main.SelectedValue
            ActSelectedTVI = SelectedTVI.Tag

            Select Case Split(SelectedTVI.Tag, "|")(0)

                Case "Gruppe"

                    Dim ID As Long = Split(SelectedTVI.Tag, "|")(1)

                    UC_ID_Gruppen.Content.children(0).text = ID
                    ' Strips the count suffix from the header: "Ausweis (3)" becomes "Ausweis".
                    UC_Ersatzteilgruppe.Content.children(0).text = Trim(CStr(SelectedTVI.Header).Substring(0, CStr(SelectedTVI.Header).LastIndexOf(" (", StringComparison.Ordinal)))

                    TC_Edit.SelectedIndex = 1

                    TeBlo_EditTitle.Text = "Personaldetailgruppe (" & UC_Ersatzteilgruppe.Content.children(0).text & ") bearbeiten"

                Case "Artikel"

                    Dim ID As Long = Split(SelectedTVI.Tag, "|")(1)

                    Dim strSQL = "SELECT * FROM tblErsatzteilDetails WHERE ErsatzDetID = @ID"

                    ' If no row matches the ID, the loop body never runs and the fields keep their
                    ' previous values.
                    Using mySQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                        Using mySQLCMD As New SqlClient.SqlCommand(strSQL, mySQLConn)
                            mySQLCMD.Parameters.AddWithValue("@ID", ID)
                            Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                                While DR.Read

                                    UC_ID_Artikel.Content.children(0).text = ID
                                    ' The combobox value path is ErsatzGrID (see SetComboboxen),
                                    ' so assigning the row's group ID selects that group.
                                    UC_Gruppe.Content.children(0).selectedvalue = DR("ErsatzGrID")
                                    UC_Beschreibung.Content.children(0).text = Functions.Nz(DR("Langtext"), Nothing)
                                    UC_Artikelnummer.Content.children(0).text = Functions.Nz(DR("ArtNr"), Nothing)
                                    UC_Sonstiges.Content.children(0).text = Functions.Nz(DR("Sonstiges"), Nothing)
                                    UC_Intervall.Content.children(0).text = Functions.Nz(DR("Intervall"), Nothing)

                                End While
                            End Using
                        End Using
                    End Using

                    TC_Edit.SelectedIndex = 0

                    TeBlo_EditTitle.Text = "Personaldetail (" & UC_Beschreibung.Content.children(0).text & ") bearbeiten"

            End Select

            ' Hides the overlay once a group or an entry has been loaded into the edit pane.
            brdNotAssigned.Visibility = Visibility.Collapsed

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds lstIsExpanded from the top-level group nodes, so the next LoadTreeView keeps every
    ''' group open.
    ''' </summary>
    Private Sub ExpandAll_Click(sender As Object, e As RoutedEventArgs)

        lstIsExpanded.Clear()

        For Each TVI As TreeViewItem In TV_Main.Items
            If Not IsNothing(TVI.Tag) AndAlso Split(TVI.Tag, "|")(0) = "Gruppe" Then
                TVI.IsExpanded = True
                lstIsExpanded.Add(Split(TVI.Tag, "|")(1))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Clearing the list also keeps every group collapsed after the next rebuild.
    ''' </summary>
    Private Sub ExpandNo_Click(sender As Object, e As RoutedEventArgs)

        lstIsExpanded.Clear()

        For Each TVI As TreeViewItem In TV_Main.Items
            If Not IsNothing(TVI.Tag) AndAlso Split(TVI.Tag, "|")(0) = "Gruppe" Then TVI.IsExpanded = False
        Next

    End Sub

    ''' <summary>
    ''' For the three handlers registered in this file (the menu item tagged "Gruppe" and two
    ''' buttons), the condition is always met. The first part of the sender's Tag chooses whether a
    ''' new group or a new entry is prepared.
    ''' </summary>
    Private Sub BtnAdd_Click(sender As Object, e As RoutedEventArgs)
        If Not (sender.GetType.name = "MenuItem" And sender.tag <> "Gruppe") OrElse Not IsNothing(TV_Main.SelectedValue) Then

            SetTreeViewToNew(True)

            Select Case Split(sender.tag, "|")(0)

                Case "Gruppe"

                    ' Switching to the other tab first makes the switch to the target tab a real
                    ' change, even when that tab was already selected.
                    TC_Edit.SelectedIndex = 0
                    TC_Edit.SelectedIndex = 1

                    TeBlo_EditTitle.Text = "Neue Personaldetailgruppe anlegen"

                    ' The field is focused by the timer tick instead of directly, so the tab
                    ' switch has taken effect first.
                    FocusField = UC_Ersatzteilgruppe.Content.children(0)
                    TimerFocusField.Start()

                Case "Artikel"

                    TC_Edit.SelectedIndex = 1
                    TC_Edit.SelectedIndex = 0

                    TeBlo_EditTitle.Text = "neues Personaldetail hinzufügen"

                    ' The group ID from the add row's Tag, e.g. "Artikel|7" selects group 7 in the
                    ' combobox.
                    UC_Gruppe.Content.children(0).selectedvalue = Split(sender.tag, "|")(1)

                    FocusField = UC_Beschreibung.Content.children(0)
                    TimerFocusField.Start()

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Clears the selection in the whole tree recursively. True enters new mode: lock overlay and
    ''' abort button shown, delete hidden. False returns to browse mode with the "nothing assigned"
    ''' overlay.
    ''' </summary>
    Private Sub SetTreeViewToNew(Result As Boolean)

        For Each TreeViewItem In TV_Main.Items
            If TypeOf TreeViewItem Is TreeViewItem Then
                ClearTreeViewSelection(TryCast(TreeViewItem, TreeViewItem))
            End If
        Next

        If Result = True Then

            boolNew = True
            ResetFields()

            brdLock.Visibility = Visibility.Visible
            btnAbort.Visibility = Visibility.Visible

            btnDelete.Visibility = Visibility.Collapsed
            brdNotAssigned.Visibility = Visibility.Collapsed

        Else

            boolNew = False

            brdLock.Visibility = Visibility.Collapsed
            btnAbort.Visibility = Visibility.Collapsed

            btnDelete.Visibility = Visibility.Visible

            brdNotAssigned.Visibility = Visibility.Visible

        End If

    End Sub

    ''' <summary>
    ''' Abandons new mode without saving; the cleared fields stay until another node is selected.
    ''' </summary>
    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs)

        SetTreeViewToNew(False)

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()

    End Sub

    ''' <summary>
    ''' The validation panel follows the open tab: SP_Artikel for tab 0, SP_Gruppen otherwise. Any
    ''' message from CheckBeforeSave stops the save before a connection is opened.
    ''' </summary>
    Private Async Sub SaveData()

        Dim strCheck = CheckBeforeSave(If(TC_Edit.SelectedIndex = 0, SP_Artikel, SP_Gruppen))
        If Len(strCheck) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheck, "Ok")
            Exit Sub
        End If

        Using sqlConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Select Case TC_Edit.SelectedIndex

                Case 1

                    ' The duplicate check runs for both new groups and updates, and compares the
                    ' name only within this client's personnel groups.
                    If IsGroupAlreadyExists(UC_Ersatzteilgruppe.Content.children(0).text, sqlConn) Then
                        Await ShowMessageBox(CurrentWindow, "Gruppe existiert bereits", "Die Gruppe, die Sie anlegen möchten, existiert bereits!", "Ok")
                        Exit Sub
                    End If

                    Select Case boolNew

                        Case True

                            Dim Dict As New Dictionary(Of String, String)
                            With Dict
                                ' Text values are put in the dictionary already quoted, with
                                ' embedded quotes doubled: O'Neil becomes 'O''Neil'. ClientID is
                                ' added unquoted.
                                .Add("Ersatzteilgruppe", "'" & Replace(UC_Ersatzteilgruppe.Content.children(0).text, "'", "''") & "'")
                                .Add("Ressource", "'" & "Personal" & "'")
                                .Add("ClientID", lngActClientID)
                            End With

                            SQL.InsertInto("tblErsatzteilgruppe", Dict, sqlConn)

                            ' The highest ErsatzGrID is taken as the new row's ID. It becomes the
                            ' selection and is marked expanded, so the reload shows and selects
                            ' the new group.
                            ActSelectedTVI = "Gruppe|" & GetMaxID("tblErsatzteilgruppe", "ErsatzGrID", sqlConn)

                            lstIsExpanded.Add(Split(ActSelectedTVI, "|")(1))

                        Case False

                            ' The ID was written into this hidden field when the group was
                            ' selected in the tree.
                            Dim ElementID As Long = UC_ID_Gruppen.Content.children(0).text

                            Dim Dict As New Dictionary(Of String, String)

                            With Dict
                                .Add("Ersatzteilgruppe", "'" & Replace(UC_Ersatzteilgruppe.Content.children(0).text, "'", "''") & "'")
                            End With

                            SQL.UpdateTable("tblErsatzteilgruppe", "ErsatzGrID", ElementID, "", Dict, sqlConn)

                    End Select

                Case 0

                    ' An entry counts as a duplicate only if group, text, remark, article number
                    ' and interval all match; empty text fields become "" and an empty interval
                    ' becomes 0 before the comparison.
                    If IsErsatzteilAlreadyExists(UC_Gruppe.Content.children(0).selectedvalue, UC_Beschreibung.Content.children(0).text, Functions.Nz(UC_Sonstiges.Content.children(0).text, ""), Functions.Nz(UC_Artikelnummer.Content.children(0).text, ""), Functions.Nz(UC_Intervall.Content.children(0).text, 0), sqlConn) Then
                        Await ShowMessageBox(CurrentWindow, "Personaldetail existiert bereits", "Das Personaldetail, welches Sie anlegen möchten, existiert bereits!", "Ok")
                        Exit Sub
                    End If

                    Select Case boolNew

                        Case True

                            Dim Dict As New Dictionary(Of String, String)
                            With Dict
                                .Add("ErsatzGrID", UC_Gruppe.Content.children(0).selectedvalue)
                                .Add("Sonstiges", "'" & Replace(Functions.Nz(UC_Sonstiges.Content.children(0).text, Nothing), "'", "''") & "'")
                                .Add("Kennzeichen", "''")
                                .Add("Langtext", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                                .Add("ArtNr", "'" & Replace(Functions.Nz(UC_Artikelnummer.Content.children(0).text, Nothing), "'", "''") & "'")
                                ' The decimal comma becomes a dot, e.g. "1,5" is stored as '1.5'.
                                .Add("Intervall", "'" & Functions.Nz(Replace(UC_Intervall.Content.children(0).text, ",", "."), Nothing) & "'")
                            End With

                            SQL.InsertInto("tblErsatzteilDetails", Dict, sqlConn)

                            ' As for groups, the highest ErsatzDetID is taken as the new row's ID
                            ' so the rebuilt tree selects it.
                            ActSelectedTVI = "Artikel|" & GetMaxID("tblErsatzteilDetails", "ErsatzDetID", sqlConn)

                        Case False

                            ' ID written into the hidden field by TV_Main_SelectedItemChanged when
                            ' the entry was selected.
                            Dim ElementID As Long = UC_ID_Artikel.Content.children(0).text

                            Dim Dict As New Dictionary(Of String, String)

                            With Dict
                                .Add("ErsatzGrID", "'" & UC_Gruppe.Content.children(0).selectedvalue & "'")
                                .Add("Sonstiges", "'" & Replace(Functions.Nz(UC_Sonstiges.Content.children(0).text, Nothing), "'", "''") & "'")
                                .Add("Kennzeichen", "''")
                                .Add("Langtext", "'" & Replace(Functions.Nz(UC_Beschreibung.Content.children(0).text, Nothing), "'", "''") & "'")
                                .Add("ArtNr", "'" & Replace(Functions.Nz(UC_Artikelnummer.Content.children(0).text, Nothing), "'", "''") & "'")
                                .Add("Intervall", Functions.Nz(Replace(UC_Intervall.Content.children(0).text, ",", "."), Nothing))
                            End With

                            SQL.UpdateTable("tblErsatzteilDetails", "ErsatzDetID", ElementID, "", Dict, sqlConn)

                    End Select

            End Select

        End Using

        ' Order matters: leaving new mode clears the selection, the combobox is refilled with any
        ' new group name, and LoadTreeView then reselects ActSelectedTVI, which reloads the edit
        ' fields.
        SetTreeViewToNew(False)

        SetComboboxen()

        LoadTreeView()

        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        boolChangeData = True

    End Sub

    ''' <summary>
    ''' Looks for a row in the given group that matches all four values exactly. The interval is
    ''' passed to Replace, which turns the Double into text in the current culture and changes a
    ''' comma to a dot, e.g. 1.5 becomes "1.5" even under a German culture.
    ''' </summary>
    Public Function IsErsatzteilAlreadyExists(GruppenID As Long, Ersatzteil As String, Sonstiges As String, ArtNr As String, Intervall As Double, SQLConn As SqlClient.SqlConnection) As Boolean

        Dim strSQL As String = "SELECT * FROM tblErsatzteilDetails
        WHERE ErsatzGrID=@GrID and Langtext=@Ersatzteil AND Sonstiges=@Sonstiges AND ArtNr=@ArtNr AND Intervall=@Intervall"

        Using mySQLCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
            mySQLCMD.Parameters.AddWithValue("@GrID", GruppenID)
            mySQLCMD.Parameters.AddWithValue("@Ersatzteil", Ersatzteil)
            mySQLCMD.Parameters.AddWithValue("@Sonstiges", Sonstiges)
            mySQLCMD.Parameters.AddWithValue("@ArtNr", ArtNr)
            mySQLCMD.Parameters.AddWithValue("@Intervall", Replace(Intervall, ",", "."))
            Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                If DR.HasRows Then Return True
            End Using
        End Using

        Return False

    End Function

    ''' <summary>
    ''' True when this client already has a personnel group with exactly this name; the caller's
    ''' open connection is reused.
    ''' </summary>
    Public Function IsGroupAlreadyExists(Gruppenname As String, SQLConn As SqlClient.SqlConnection) As Boolean

        Dim strSQL As String = "SELECT * FROM tblErsatzteilGruppe
        WHERE ClientID=@ClientID and Ressource=@Ressource and Ersatzteilgruppe=@Gruppenname"

        Using mySQLCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
            mySQLCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            mySQLCMD.Parameters.AddWithValue("@Ressource", "Personal")
            mySQLCMD.Parameters.AddWithValue("@Gruppenname", Gruppenname)
            Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                If DR.HasRows Then Return True
            End Using
        End Using

        Return False

    End Function

    ''' <summary>
    ''' Returns the highest value in the column, which SaveData uses as the ID of the row it just
    ''' inserted on the same connection; 0 is returned only when no row is read.
    ''' </summary>
    Private Function GetMaxID(tbl As String, Col As String, SQLConn As SqlClient.SqlConnection) As Long

        Dim strSQL As String = "SELECT Max(" & tbl & "." & Col & ") AS Max FROM " & tbl & ""

        Using mySQLCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
            Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                While DR.Read
                    Return DR("Max")
                End While
            End Using
        End Using

        Return 0

    End Function

    Private Sub ResetFields()

        SetFields_Reset(Me)

    End Sub

    ''' <summary>
    ''' Refreshes the page data only when something was saved or deleted, then hands the current
    ''' module and page source to SwitchLockScreen.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        If boolChangeData = True Then RefreshPageData(True, True, False)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)

    End Sub

    ''' <summary>
    ''' Deselects the item and recurses into its children; non-TreeViewItem children are skipped.
    ''' </summary>
    Private Sub ClearTreeViewSelection(treeViewItem As TreeViewItem)

        If treeViewItem IsNot Nothing Then
            treeViewItem.IsSelected = False
            For Each childTreeViewItem In treeViewItem.Items
                If TypeOf childTreeViewItem Is TreeViewItem Then
                    ClearTreeViewSelection(TryCast(childTreeViewItem, TreeViewItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Debounces typing: each keystroke stops the previous timer and starts a new one. Non-empty
    ''' text waits one second before searching, e.g. typing "pass" quickly runs a single search.
    ''' Clearing the box searches on the next dispatcher pass, so the full tree returns at once.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()

        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stopping the timer makes each debounce run the search once instead of on every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            LoadTreeView()
        End If
    End Sub

    ''' <summary>
    ''' Enter anywhere on the page raises btnSave's Click event, so it acts like pressing the save
    ''' button.
    ''' </summary>
    Private Sub Grid_Page_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            btnSave.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
        End If
    End Sub

    ''' <summary>
    ''' Top-level items with a Tag are groups; the add rows have no Tag and are not counted. With
    ''' groups showing 3 and 0 entries, the totals read "Personaldetailgruppen: 2" and
    ''' "Personaldetails: 3".
    ''' </summary>
    Private Sub CountTreeViewItems(treeView As TreeView)
        Dim treeViewItemCount As Integer = 0
        Dim childItemCount As Integer = 0

        For Each item In treeView.Items
            If Not IsNothing(item.tag) AndAlso TypeOf item Is TreeViewItem Then
                treeViewItemCount += 1
                childItemCount += CountChildItems(item)
            End If
        Next

        TeBloSumme_Gruppen.Text = "Personaldetailgruppen: " & treeViewItemCount
        TeBloSumme_Artikel.Text = "Personaldetails: " & childItemCount

    End Sub

    ''' <summary>
    ''' Counts tagged descendants recursively, so the add row in each group is left out.
    ''' </summary>
    Private Function CountChildItems(treeViewItem As TreeViewItem) As Integer
        Dim childCount As Integer = 0

        For Each childItem In treeViewItem.Items
            If TypeOf childItem Is TreeViewItem AndAlso Not IsNothing(childItem.tag) Then
                childCount += 1
                childCount += CountChildItems(childItem)
            End If
        Next

        Return childCount
    End Function

    ''' <summary>
    ''' A right-click menu first selects the node it was opened on; SelectedItemChanged then sets
    ''' ActSelectedTVI and the edit tab, which decide below what is deleted.
    ''' </summary>
    Private Async Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)

        If TypeOf sender Is MenuItem AndAlso TypeOf CType(sender, MenuItem).Parent Is ContextMenu Then
            Dim TVI_Target As TreeViewItem = TryCast(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, TreeViewItem)
            If TVI_Target IsNot Nothing Then TVI_Target.IsSelected = True
        End If

        If IsNothing(TV_Main.SelectedValue) Then Exit Sub

        Dim strMessage As String = ""
        Dim strHeader As String = ""

        Dim strSQL As String = ""

        Dim GruppenID As Long

        Try
            ' The ID part of the selected Tag is used for both groups and entries; a missing or
            ' non-numeric part ends the handler silently.
            GruppenID = Split(ActSelectedTVI, "|")(1)
        Catch ex As Exception
            Exit Sub
        End Try

        ' The open tab, set by the selection, picks the branch: 1 deletes a group, 0 deletes an
        ' entry.
        Select Case TC_Edit.SelectedIndex

            Case "1"

                ' A group can be deleted only when it holds no entries for this client's personnel
                ' groups.
                strSQL = "SELECT tblErsatzteilDetails.ErsatzDetID
                FROM tblErsatzteilDetails INNER JOIN tblErsatzteilGruppe ON tblErsatzteilDetails.ErsatzGrID = tblErsatzteilGruppe.ErsatzGrID
                WHERE (((tblErsatzteilDetails.ErsatzGrID)=" & GruppenID & ") AND ((tblErsatzteilGruppe.Ressource)='Personal') AND ((tblErsatzteilGruppe.ClientID)=" & lngActClientID & "))"

                Using mySQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using mySQLCMD As New SqlClient.SqlCommand(strSQL, mySQLConn)
                        Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                            If DR.HasRows = True Then
                                Await ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Die Personaldetailgruppe kann nicht gelöscht werden, da es noch Personaldetails darin gibt.", "Ok")
                                Exit Sub
                            End If
                        End Using
                    End Using
                End Using

                strHeader = "Personaldetailgruppe löschen"
                strMessage = "Möchten Sie die Personaldetailgruppe wirklich löschen?"

                strSQL = "DELETE FROM tblErsatzteilGruppe WHERE ErsatzGrID=" & GruppenID

            Case "0"

                ' An entry can be deleted only while no tblFahrzeugeErsatzteile row refers to it
                ' through FzErsatzDetail.
                strSQL = "SELECT tblFahrzeugeErsatzteile.FzErsatzDetID
                FROM tblFahrzeugeErsatzteile INNER JOIN tblErsatzteilDetails ON tblFahrzeugeErsatzteile.FzErsatzDetail = tblErsatzteilDetails.ErsatzDetID
                WHERE (((tblErsatzteilDetails.ErsatzDetID)=" & GruppenID & "))"

                Using mySQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using mySQLCMD As New SqlClient.SqlCommand(strSQL, mySQLConn)
                        Using DR As SqlClient.SqlDataReader = mySQLCMD.ExecuteReader()
                            If DR.HasRows = True Then
                                Await ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Das Ersatzteil kann nicht gelöscht werden, da es noch eine Zuweisung gibt.", "Ok")
                                Exit Sub
                            End If
                        End Using
                    End Using
                End Using

                strHeader = "Personaldetail löschen"
                strMessage = "Möchten Sie das Personaldetail wirklich löschen?"

                strSQL = "DELETE FROM tblErsatzteilDetails WHERE ErsatzDetID=" & GruppenID

        End Select

        ' Nothing is deleted unless the user confirms; answering "Nein" leaves the tree and the
        ' edit pane unchanged.
        Dim ret As Boolean = Await ShowMessageBox(CurrentWindow, strHeader, strMessage, "Ja", "Nein")
        If ret = True Then

            Using sqlconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                SQL.ExecuteSQLString(strSQL, sqlconn)
            End Using

            ' After the delete, browse mode is restored before the rebuild; the deleted node's Tag
            ' no longer exists, so nothing is reselected.
            SetTreeViewToNew(False)

            LoadTreeView()

            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            boolChangeData = True

        End If

    End Sub

End Class
