' Manages spare-part groups and their parts for the resource 'Fahrzeuge' of the current client. A
' tree lists each group with its parts, filtered by the search box, and a tab control edits either
' a part (tab 0) or a group (tab 1). Selecting a tree item fills the editor. The add buttons and
' menu items switch into new-record mode, and SaveData and btnDelete_Click write to the database
' and then rebuild the tree. Item tags of the form "Gruppe|id" or "Artikel|id" drive every
' dispatch. ActSelectedTVI and lstIsExpanded carry the selection and the expanded groups across
' each rebuild, and a one-second timer delays search reloads while the user types.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base

''' <summary>
''' Interaktionslogik für SubPage_Ersatzteile.xaml
''' </summary>
Public Class SubPage_Ersatzteile


    ''' <summary>
    ''' True while the editor holds an unsaved new record. SaveData inserts when it is True and
    ''' updates when it is False. Only SetTreeViewToNew assigns it.
    ''' </summary>
    Private boolNew As Boolean = False

    ''' <summary>
    ''' Tag of the last selected or just-saved item, for example "Artikel|42". LoadTreeView and
    ''' AddUnterkategorie1 compare each rebuilt item's tag against it so the same item is selected
    ''' again after a reload.
    ''' </summary>
    Private ActSelectedTVI As String
    ''' <summary>
    ''' Group IDs whose nodes should be expanded when the tree is rebuilt. TVI_Expanded,
    ''' ExpandAll_Click, ExpandNo_Click and SaveData keep it up to date.
    ''' </summary>
    Private lstIsExpanded As New List(Of Long)
    ''' <summary>
    ''' Set to True only around the first LoadTreeView call from Page_Initialized, so that load
    ''' ignores lstIsExpanded.
    ''' </summary>
    Private boolOpen As Boolean = False

    ''' <summary>
    ''' Menu for the tree as a whole. Group and part items get their own menus in LoadTreeView and
    ''' AddUnterkategorie1, and those take over when one of them is right-clicked.
    ''' </summary>
    Private CM_Main As New ContextMenu
    Private TxtSearch As TextBox


    ''' <summary>
    ''' Replaced by a new timer on each keystroke in TxtSearch_TextChanged. The field always refers
    ''' to the most recent timer, which is the one that gets stopped.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer

    ''' <summary>
    ''' Control that FocusFields focuses when TimerFocusField ticks. BtnAdd_Click sets it just
    ''' before starting that timer.
    ''' </summary>
    Private FocusField As Object
    ''' <summary>
    ''' No Interval is set, so the timer keeps the zero default and ticks on a later dispatcher
    ''' pass. The focus call therefore runs after the handler that switched tabs has returned.
    ''' </summary>
    Private TimerFocusField As New DispatcherTimer
    ''' <summary>
    ''' Set after any successful save or delete. Abort reads it to decide whether the page data must
    ''' be refreshed.
    ''' </summary>
    Private boolChangeData As Boolean = False

    ''' <summary>
    ''' Order matters here: TxtSearch must be assigned before LoadTreeView, because
    ''' AddUnterkategorie1 reads TxtSearch.Text for every part row.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)


        ' The first child of the search user control's content is taken to be its TextBox. The
        ' assignment throws if that child is of another type.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        AddHandler TimerFocusField.Tick, AddressOf FocusFields

        CreateContextMenu()

        SetComboboxen()

        ' Makes the first load skip the expansion restore in LoadTreeView. The flag is reset
        ' immediately afterwards, so later reloads use lstIsExpanded.
        boolOpen = True
        LoadTreeView()
        boolOpen = False

    End Sub
    ''' <summary>
    ''' Fills the group combo box of the part editor. SaveData calls it again after each save so a
    ''' newly created group becomes selectable.
    ''' </summary>
    Public Sub SetComboboxen()

        Dim Cmb As ComboBox = UC_Gruppe.Content.children(0)

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Uses the same client and resource filter as LoadTreeView, so the combo box lists the
            ' same groups as the tree. Items use ErsatzGrID as the value and Ersatzteilgruppe as
            ' the display text.
            SetValues.SetComboSource(Cmb, "SELECT * FROM tblErsatzteilgruppe WHERE ClientID=" & lngActClientID & " AND Ressource='Fahrzeuge' Order by Ersatzteilgruppe", "ErsatzGrID|Text", "Ersatzteilgruppe", "ErsatzGrID", SQLConn)
        End Using

    End Sub
    ''' <summary>
    ''' The timer is stopped first so each Start leads to exactly one focus call. The sender here is
    ''' the timer itself.
    ''' </summary>
    Private Sub FocusFields(sender As Object, e As EventArgs)
        sender.stop()
        FocusField.focus()
    End Sub

    ''' <summary>
    ''' Builds CM_Main with three entries: add group, expand all and collapse all. Only the add
    ''' entry carries the tag "Gruppe", which BtnAdd_Click accepts even when nothing is selected.
    ''' </summary>
    Private Sub CreateContextMenu()

        Dim CM_FWI_Add As New MenuItem With {
            .Header = "Ersatzteilgruppe hinzufügen",
            .Tag = "Gruppe",
            .Foreground = clsThememanager.Default_SlateGray,
            .FontSize = 13,
            .FontWeight = FontWeights.SemiBold
        }
        AddHandler CM_FWI_Add.Click, AddressOf BtnAdd_Click
        CM_Main.Items.Add(CM_FWI_Add)

        ' The separator style comes from the application resource "VsMenuSep". FindResource throws
        ' if that key is missing.
        CM_Main.Items.Add(New Separator With {
            .Template = Application.Current.FindResource("VsMenuSep")
        })

        Dim CM_FWI_Ex As New MenuItem With {
            .Header = "Alle Ersatzteilgruppen aufklappen",
            .Foreground = clsThememanager.Default_SlateGray,
            .FontSize = 13,
            .FontWeight = FontWeights.SemiBold
        }
        AddHandler CM_FWI_Ex.Click, AddressOf ExpandAll_Click
        CM_Main.Items.Add(CM_FWI_Ex)

        Dim CM_FWI_Con As New MenuItem With {
            .Header = "Alle Ersatzteilgruppen zuklappen",
            .Foreground = clsThememanager.Default_SlateGray,
            .FontSize = 13,
            .FontWeight = FontWeights.SemiBold
        }
        AddHandler CM_FWI_Con.Click, AddressOf ExpandNo_Click
        CM_Main.Items.Add(CM_FWI_Con)

        TV_Main.ContextMenu = CM_Main

    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree from the database. The first row is an untagged add-group button.
    ''' Each group node is headed "name (0)" and tagged "Gruppe|id", its matching parts follow, and
    ''' an untagged add-part button row comes last. The totals are recounted at the end.
    ''' </summary>
    Private Sub LoadTreeView()

        ' Clearing discards all items and their handlers. Selection and expansion come back only
        ' through ActSelectedTVI and lstIsExpanded.
        TV_Main.Items.Clear()

        ' This row has no Tag, which is how CountTreeViewItems, ExpandAll_Click and ExpandNo_Click
        ' tell it apart from group nodes.
        Dim TVI_Add As New TreeViewItem With {
            .Focusable = False,
            .Background = clsThememanager.Default_Transparent,
            .Margin = New Thickness(0, 10, 0, 5)
        }

        Dim btn As New Button With {
            .Content = "+ Neue Ersatzteilgruppe anlegen",
            .Tag = "Gruppe",
            .Focusable = False,
            .HorizontalAlignment = HorizontalAlignment.Left,
            .FontWeight = FontWeights.SemiBold,
            .FontSize = 13,
            .Foreground = clsThememanager.Default_Blue,
            .Style = FindResource("MahApps.Styles.Button.Calendar.Header")
        }
        ' The button's tag "Gruppe" sends BtnAdd_Click into its group branch.
        TVI_Add.Header = btn

        TV_Main.Items.Add(TVI_Add)
        AddHandler btn.Click, AddressOf BtnAdd_Click


        Dim strSQL As String
        strSQL = "SELECT tblErsatzteilGruppe.ErsatzGrID, tblErsatzteilGruppe.Ersatzteilgruppe
        FROM tblErsatzteilGruppe
        WHERE (((tblErsatzteilGruppe.ClientID)=@ClientID) AND ((tblErsatzteilGruppe.Ressource)=@Ressource)) ORDER BY Ersatzteilgruppe"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCom = New SqlCommand(strSQL, SQLConn)

                SQLCom.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCom.Parameters.AddWithValue("@Ressource", "Fahrzeuge")


                Using SQLRead = SQLCom.ExecuteReader

                    While SQLRead.Read

                        ' " (0)" is a placeholder that AddUnterkategorie1 replaces with the
                        ' filtered part count. The selection handler strips everything from the
                        ' last " (" to get the bare name back.
                        Dim TVI_2 As New TreeViewItem With {
                            .Header = SQLRead("Ersatzteilgruppe") & " (0)",
                            .Tag = "Gruppe|" & SQLRead("ErsatzGrID"),
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .Background = clsThememanager.Default_Transparent,
                            .Foreground = clsThememanager.Default_Black
                        }

                        Dim CM_GI As New ContextMenu

                        Dim CM_FWI_Del As New MenuItem With {
                            .Header = "Ersatzteilgruppe löschen",
                            .Tag = "Gruppe",
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold
                        }
                        AddHandler CM_FWI_Del.Click, AddressOf btnDelete_Click
                        CM_GI.Items.Add(CM_FWI_Del)
                        TVI_2.ContextMenu = CM_GI


                        ' Expansion is restored from lstIsExpanded except during the first load.
                        If boolOpen = False AndAlso lstIsExpanded.Contains(SQLRead("ErsatzGrID")) Then
                            TVI_2.IsExpanded = True
                        End If
                        ' Expansion is tracked on mouse-up rather than through the Expanded event.
                        ' TVI_Expanded reads IsExpanded at that moment. As a tunneling event, it
                        ' also fires for clicks on the group's child rows.
                        AddHandler TVI_2.PreviewMouseUp, AddressOf TVI_Expanded

                        TV_Main.Items.Add(TVI_2)

                        ' Reselects the group after a rebuild when its tag equals the one
                        ' remembered in ActSelectedTVI.
                        If ActSelectedTVI = TVI_2.Tag Then
                            TVI_2.IsSelected = True
                        End If

                        ' Parts are added before the add-part row, so that button always stays the
                        ' group's last child.
                        AddUnterkategorie1(SQLRead("ErsatzGrID"), TVI_2)

                        ' This row is untagged as well. CountChildItems still counts it, which is
                        ' why CountTreeViewItems subtracts one per group.
                        Dim TVI_Add_FWI As New TreeViewItem With {
                            .Focusable = False,
                            .IsExpanded = True,
                            .Background = clsThememanager.Default_Transparent
                        }

                        ' The tag carries the group ID, not a part ID. BtnAdd_Click uses it to
                        ' preselect this group in the new part's combo box, for example
                        ' "Artikel|7" selects group 7.
                        Dim btn_FWI As New Button With {
                            .Content = "+ Ersatzteil hinzufügen",
                            .Margin = New Thickness(0, 0, 0, 0),
                            .Tag = "Artikel|" & SQLRead("ErsatzGrID"),
                            .Focusable = False,
                            .HorizontalAlignment = HorizontalAlignment.Left,
                            .FontWeight = FontWeights.SemiBold,
                            .FontSize = 13,
                            .Foreground = clsThememanager.Default_Blue,
                            .Style = FindResource("MahApps.Styles.Button.Calendar.Header")
                        }
                        TVI_Add_FWI.Header = btn_FWI

                        TVI_2.Items.Add(TVI_Add_FWI)
                        AddHandler btn_FWI.Click, AddressOf BtnAdd_Click

                    End While

                End Using
            End Using

        End Using
        ' Runs after all groups and parts are in place, because the totals are taken from the
        ' finished tree.
        CountTreeViewItems(TV_Main)

    End Sub
    ''' <summary>
    ''' Adds the parts of group ID under the given node, keeping only those whose Langtext contains
    ''' the search text. Their number is counted in c and written into the node's header afterwards.
    ''' </summary>
    Private Sub AddUnterkategorie1(ID As Long, TVI_Übergeordnet As TreeViewItem)

        Dim sqlCMD As String

        sqlCMD = "SELECT tblErsatzteilDetails.Langtext, tblErsatzteilDetails.ErsatzDetID
        FROM tblErsatzteilDetails
        WHERE (((tblErsatzteilDetails.ErsatzGrID)=@ID)) ORDER BY Langtext"

        Dim c As Long


        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCom As New SqlCommand(sqlCMD, SQLConn)
                SQLCom.Parameters.AddWithValue("@ID", ID)
                Using SQLRead As SqlDataReader = SQLCom.ExecuteReader
                    While SQLRead.Read

                        ' The match is case-insensitive, and an empty search shows every part. For
                        ' example, search "FILT" lowercases to "filt" and matches "Ölfilter",
                        ' because InStr returns its 1-based position, 3. It returns 0 when there
                        ' is no match.
                        If Len(TxtSearch.Text) = 0 OrElse InStr(SQLRead("Langtext").tolower, TxtSearch.Text.ToLower) > 0 Then
                            ' Only shown parts are counted, so the header count follows the active
                            ' filter.
                            c += 1

                            Dim TVI As New TreeViewItem With {
                                .Header = SQLRead("Langtext"),
                                .Tag = "Artikel|" & SQLRead("ErsatzDetID"),
                                .FontSize = 13,
                                .FontWeight = FontWeights.Normal,
                                .Background = clsThememanager.Default_Transparent,
                                .Foreground = clsThememanager.Default_Black
                            }

                            TVI_Übergeordnet.Items.Add(TVI)

                            ' Each part gets its own menu, whose delete entry leads to
                            ' btnDelete_Click.
                            Dim CM_A As New ContextMenu

                            Dim CM_FDI_Add As New MenuItem With {
                                .Header = "Ersatzteil löschen",
                                .Tag = "Artikel",
                                .Foreground = clsThememanager.Default_SlateGray,
                                .FontSize = 13,
                                .FontWeight = FontWeights.SemiBold
                            }
                            AddHandler CM_FDI_Add.Click, AddressOf btnDelete_Click
                            CM_A.Items.Add(CM_FDI_Add)

                            TVI.ContextMenu = CM_A

                            ' Restores the selection of a part after a rebuild, for example right
                            ' after SaveData stored its new ID in ActSelectedTVI.
                            If ActSelectedTVI = TVI.Tag Then
                                TVI.IsSelected = True
                            End If

                        End If

                    End While
                End Using
            End Using

        End Using

        ' Replaces the count part of the header, keeping the name before the last " (". For
        ' example, "Filter (0)" with 3 matches becomes "Filter (3)".
        TVI_Übergeordnet.Header = Trim(Left(TVI_Übergeordnet.Header, InStrRev(TVI_Übergeordnet.Header, " (") - 1)) & " (" & c & ")"

    End Sub
    ''' <summary>
    ''' Adds the group ID from the tag "Gruppe|id" to lstIsExpanded when the node is open and
    ''' removes it when the node is closed. Removing an ID that is not in the list does nothing.
    ''' </summary>
    Private Sub TVI_Expanded(sender As Object, e As MouseButtonEventArgs)

        Dim TVI As TreeViewItem = TryCast(sender, TreeViewItem)

        If TVI.IsExpanded = True Then
            If lstIsExpanded.Contains(CLng(Split(TVI.Tag, "|")(1))) = False Then
                lstIsExpanded.Add(CLng(Split(TVI.Tag, "|")(1)))
            End If
        Else
            lstIsExpanded.Remove(CLng(Split(TVI.Tag, "|")(1)))
        End If

    End Sub
    ''' <summary>
    ''' Fills the editor from the selected item. A group only needs its tag and header, while a part
    ''' is read from tblErsatzteilDetails. The tab index set here later tells SaveData and
    ''' btnDelete_Click which kind of record is being edited.
    ''' </summary>
    Private Sub TV_Main_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))

        ' While the "not assigned" border is showing, the tab selection is cleared first. A tab is
        ' set again below only for a group or part item.
        If brdNotAssigned.Visibility = Visibility.Visible Then
            TC_Edit.SelectedIndex = -1
        End If

        ' SelectedValue is Nothing when the selection has just been cleared, for example by
        ' ClearTreeViewSelection or by a rebuild. In that case the editor is left as it is.
        If IsNothing(TV_Main.SelectedValue) = False Then

            Dim TVI As TreeViewItem = TV_Main.SelectedValue

            ' Remembered so that LoadTreeView can select this item again and btnDelete_Click can
            ' take the ID from it.
            ActSelectedTVI = TVI.Tag

            Select Case Split(TVI.Tag, "|")(0)
                Case "Gruppe"

                    Dim ID As Long = Split(TVI.Tag, "|")(1)

                    UC_ID_Gruppen.Content.children(0).text = ID
                    ' Strips the count suffix from the header, so "Filter (3)" becomes "Filter".
                    UC_Ersatzteilgruppe.Content.children(0).text = Trim(Left(TVI.Header, InStrRev(TVI.Header, " (") - 1))

                    TC_Edit.SelectedIndex = 1

                    TeBlo_EditTitle.Text = "Ersatzteilgruppe (" & UC_Ersatzteilgruppe.Content.children(0).text & ") bearbeiten"

                Case "Artikel"

                    Dim ID As Long = Split(TVI.Tag, "|")(1)

                    Dim sqlCMD As String

                    sqlCMD = "SELECT * FROM tblErsatzteilDetails WHERE ErsatzDetID = @ID"

                    Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Using SQLCom As New SqlCommand(sqlCMD, SQLConn)
                            SQLCom.Parameters.AddWithValue("@ID", ID)
                            Using SQLRead As SqlDataReader = SQLCom.ExecuteReader
                                While SQLRead.Read

                                    UC_ID_Artikel.Content.children(0).text = ID

                                    ' Selecting by ErsatzGrID relies on SetComboboxen having
                                    ' loaded the group list.
                                    UC_Gruppe.Content.children(0).selectedvalue = SQLRead("ErsatzGrID")
                                    UC_Beschreibung.Content.children(0).text = Nz(SQLRead("Langtext"), Nothing)
                                    UC_Artikelnummer.Content.children(0).text = Nz(SQLRead("ArtNr"), Nothing)
                                    UC_Sonstiges.Content.children(0).text = Nz(SQLRead("Sonstiges"), Nothing)
                                End While
                            End Using
                        End Using

                    End Using
                    ' Tab 0 is shown only after all part fields are filled, so the title below
                    ' reads the loaded description.
                    TC_Edit.SelectedIndex = 0

                    TeBlo_EditTitle.Text = "Ersatzteil (" & UC_Beschreibung.Content.children(0).text & ") bearbeiten"

            End Select

            brdNotAssigned.Visibility = Visibility.Collapsed
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds lstIsExpanded from scratch with the ID of every top-level tagged group, so the next
    ''' rebuild reopens all of them. The untagged add row is skipped by the Nothing check.
    ''' </summary>
    Private Sub ExpandAll_Click(sender As Object, e As RoutedEventArgs)

        lstIsExpanded.Clear()

        For Each TVI As TreeViewItem In TV_Main.Items
            If IsNothing(TVI.Tag) = False AndAlso Split(TVI.Tag, "|")(0) = "Gruppe" Then
                TVI.IsExpanded = True

                lstIsExpanded.Add(Split(TVI.Tag, "|")(1))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Emptying the list means that later rebuilds also keep every group collapsed.
    ''' </summary>
    Private Sub ExpandNo_Click(sender As Object, e As RoutedEventArgs)

        lstIsExpanded.Clear()

        For Each TVI As TreeViewItem In TV_Main.Items
            If IsNothing(TVI.Tag) = False AndAlso Split(TVI.Tag, "|")(0) = "Gruppe" Then
                TVI.IsExpanded = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' Proceeds unless the sender is a MenuItem whose tag is not "Gruppe" and nothing is selected.
    ''' Tree buttons and the add-group menu entry therefore always work. VB's And evaluates both
    ''' sides here.
    ''' </summary>
    Private Sub BtnAdd_Click(sender As Object, e As RoutedEventArgs)

        If (sender.GetType.Name = "MenuItem" And sender.tag <> "Gruppe") = False OrElse Not IsNothing(TV_Main.SelectedValue) Then

            ' Clears the tree selection, resets all fields and locks the page before the editor is
            ' prepared for the new record.
            SetTreeViewToNew(True)

            Select Case Split(sender.tag, "|")(0)
                Case "Gruppe"

                    ' Switching away and back makes the tab control register a change even when
                    ' tab 1 was already selected.
                    TC_Edit.SelectedIndex = 0
                    TC_Edit.SelectedIndex = 1
                    TeBlo_EditTitle.Text = "Neue Ersatzteilgruppe anlegen"

                    ' Focus is applied through the timer, after this handler finishes.
                    FocusField = UC_Ersatzteilgruppe.Content.children(0)
                    TimerFocusField.Start()

                Case "Artikel"

                    ' Same switch in the opposite direction, so tab 0 ends up freshly selected.
                    TC_Edit.SelectedIndex = 1
                    TC_Edit.SelectedIndex = 0
                    TeBlo_EditTitle.Text = "Neues Ersatzteil hinzufügen"

                    ' The group ID comes from the add-part button's tag, for example "Artikel|7"
                    ' gives 7.
                    UC_Gruppe.Content.children(0).selectedvalue = Split(sender.tag, "|")(1)

                    FocusField = UC_Beschreibung.Content.children(0)
                    TimerFocusField.Start()

            End Select

        End If

    End Sub
    ''' <summary>
    ''' Clears the selection of every item in the tree. Result True enters new-record mode: fields
    ''' are reset, the lock border is shown, Abort is offered and Delete is hidden. False returns to
    ''' normal mode and shows the "not assigned" border until something is selected.
    ''' </summary>
    Private Sub SetTreeViewToNew(Result As Boolean)

        For Each Element In TV_Main.Items
            If TypeOf (Element) Is TreeViewItem Then
                ClearTreeViewSelection(TryCast(Element, TreeViewItem))
            End If
        Next

        If Result = True Then
            boolNew = True

            ' Resetting happens after the selection is cleared, so the selection handler does not
            ' refill the fields afterwards.
            ResetFields()

            brdLock.Visibility = Visibility.Visible

            btnAbort.Visibility = Visibility.Visible
            ' Delete is hidden because a new record has nothing stored to delete yet.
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
    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Leaves new-record mode without saving. The fields are not reset here.
        SetTreeViewToNew(False)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    ''' <summary>
    ''' Returns True when the group already has a part whose Langtext, Sonstiges and ArtNr all equal
    ''' the given values. It uses the caller's open connection and leaves it open.
    ''' </summary>
    Public Function IsErsatzteilAlreadyExists(GruppenID As Long, Ersatzteil As String, Sonstiges As String, ArtNr As String, SQLConn As SqlConnection) As Boolean

        Dim strSQL As String

        strSQL = "SELECT * FROM tblErsatzteilDetails
        WHERE ErsatzGrID=@GrID and Langtext=@Ersatzteil AND Sonstiges=@Sonstiges AND ArtNr=@ArtNr"


        Using SQLCom As New SqlCommand(strSQL, SQLConn)
            SQLCom.Parameters.AddWithValue("@GrID", GruppenID)
            SQLCom.Parameters.AddWithValue("@Ersatzteil", Ersatzteil)
            SQLCom.Parameters.AddWithValue("@Sonstiges", Sonstiges)
            SQLCom.Parameters.AddWithValue("@ArtNr", ArtNr)

            Using SQLRead As SqlDataReader = SQLCom.ExecuteReader

                ' Whether any row exists is enough, so no row is read.
                If SQLRead.HasRows Then
                    Return True
                End If

            End Using
        End Using

        Return False


    End Function
    ''' <summary>
    ''' Checks for an existing group name within the current client and the 'Fahrzeuge' resource
    ''' only, the same scope that LoadTreeView shows.
    ''' </summary>
    Public Function IsGroupAlreadyExists(Gruppenname As String, SQLConn As SqlConnection) As Boolean

        Dim strSQL As String

        strSQL = "SELECT * FROM tblErsatzteilGruppe
        WHERE ClientID=@ClientID and Ressource=@Ressource and Ersatzteilgruppe=@Gruppenname"


        Using SQLCom As New SqlCommand(strSQL, SQLConn)

            SQLCom.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCom.Parameters.AddWithValue("@Ressource", "Fahrzeuge")

            SQLCom.Parameters.AddWithValue("@Gruppenname", Gruppenname)

            Using SQLRead As SqlDataReader = SQLCom.ExecuteReader

                If SQLRead.HasRows Then
                    Return True
                End If

            End Using
        End Using

        Return False


    End Function
    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub

    ''' <summary>
    ''' If anything was saved or deleted, the page data is refreshed before the lock screen is released.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If

        ' Passes the current module, this page's navigation URI and False to SwitchLockScreen.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub
    ''' <summary>
    ''' Deselects the item and then recurses into its children, so nested parts are cleared too.
    ''' Child entries that are not TreeViewItems are skipped.
    ''' </summary>
    Private Sub ClearTreeViewSelection(treeViewItem As TreeViewItem)
        If treeViewItem IsNot Nothing Then
            treeViewItem.IsSelected = False

            For Each item In treeViewItem.Items
                If TypeOf (item) Is TreeViewItem Then
                    ClearTreeViewSelection(TryCast(item, TreeViewItem))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Delays the search reload. Each keystroke stops the previous timer and starts a new one: one
    ''' second while text is present and zero when the box is empty, so clearing reloads at once.
    ''' Typing "filt" quickly therefore triggers only one reload, one second after the last key.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        'TimerSearchFlexiFields anhalten, um jeden Buchstaben zu überprüfen:
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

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

        'Timer starten:
        TimerSearchFlexiFields.Start()

        ' Eventhandler für das Tick-Ereignis des Timers:
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub
    ''' <summary>
    ''' Stops the current timer so it ticks once, then runs the search.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        'Suchfunktion durchführen:
        Search()

    End Sub
    Private Sub Search()

        'Suchfeld direkt vor dem Page_Initialized aufgerufen
        If IsNothing(TxtSearch) Then Exit Sub

        ' Every search rebuilds the whole tree from the database, and AddUnterkategorie1 applies
        ' the filter.
        LoadTreeView()

    End Sub
    ''' <summary>
    ''' Enter anywhere on the page raises the save button's Click, which leads to SaveData. The key
    ''' event is not marked as handled.
    ''' </summary>
    Private Sub Grid_Page_KeyDown(sender As Object, e As KeyEventArgs)

        ' Überprüfen, ob die gedrückte Taste "Enter" ist
        If e.Key = Key.Enter Then

            'Button-Click simulieren
            btnSave.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
        End If
    End Sub
    ''' <summary>
    ''' Counts the top-level tagged items as groups, which skips the untagged add row. For parts, it
    ''' takes all descendants of each group minus one for its add-part row. For example, a group
    ''' with 3 shown parts has 4 child rows and contributes 3.
    ''' </summary>
    Private Sub CountTreeViewItems(treeView As TreeView)
        Dim buchung As Integer
        Dim kontierung As Integer

        For Each item In treeView.Items
            If Not IsNothing(item.tag) AndAlso TypeOf item Is TreeViewItem Then
                buchung += 1
                kontierung += CountChildItems(item) - 1
            End If
        Next

        TeBloSumme_Gruppen.Text = "Ersatzteilgruppen: " & buchung
        TeBloSumme_Artikel.Text = "Ersatzteile: " & kontierung
    End Sub

    ''' <summary>
    ''' Counts every TreeViewItem below the given item at any depth, including untagged button rows.
    ''' </summary>
    Private Function CountChildItems(treeViewItem As TreeViewItem) As Integer
        Dim count As Integer = 0

        For Each item In treeViewItem.Items
            If TypeOf item Is TreeViewItem Then
                count += 1 ' Hier wird die aktuelle Ebene mitgezählt
                count += CountChildItems(item) ' Rekursiver Aufruf für Unterkategorien
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Validates the panel of the active tab and stops with a message if CheckBeforeSave returns
    ''' text. Otherwise one connection serves both the duplicate check and the write: tab 1 saves a
    ''' group and tab 0 saves a part, inserting or updating according to boolNew. On success it
    ''' returns to normal mode, refreshes the combo box and the tree, and sets boolChangeData.
    ''' </summary>
    Private Async Sub SaveData()

        'SQLCheck führen:
        Dim Msg As String

        ' Tab 0 is the part editor, so its panel SP_Artikel is checked. Otherwise the group panel
        ' is checked.
        If TC_Edit.SelectedIndex = 0 Then

            Msg = CheckBeforeSave(SP_Artikel, True, False)

        Else

            Msg = CheckBeforeSave(SP_Gruppen, True, False)
        End If

        If Len(Msg) > 0 Then
            Dim messageBoxResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", Msg, "Ok", "", "", "", 0)
            Await messageBoxResult

            Exit Sub
        End If

        'erst die Connection erzeugen:
        Dim SQLConn As SqlConnection
        SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)


        ' The Using block disposes the connection on every exit, including the early Exit Sub
        ' after a duplicate message.
        Using SQLConn

            Select Case TC_Edit.SelectedIndex

                Case 1 'Gruppe

                    ' The duplicate check runs before the new/edit split, so it applies to updates
                    ' as well as inserts.
                    If IsGroupAlreadyExists(UC_Ersatzteilgruppe.Content.children(0).text, SQLConn) Then

                        Dim messageBoxResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Ersatzteilgruppe existiert bereits", "Die Gruppe, die Sie anlegen möchten, existiert bereits!", "Ok", "", "", "", 0)
                        Await messageBoxResult

                        Exit Sub
                    End If

                    Select Case boolNew


                        Case True

                            Dim dctFields As New Dictionary(Of String, String)
                            ' Values are passed as ready SQL literals with single quotes doubled,
                            ' for example O'Neil becomes 'O''Neil'. ClientID is passed as a bare
                            ' number.
                            dctFields.Add("Ersatzteilgruppe", "'" & Replace(UC_Ersatzteilgruppe.Content.children(0).text, "'", "''") & "'")
                            dctFields.Add("Ressource", "'Fahrzeuge'")
                            dctFields.Add("ClientID", lngActClientID)

                            SQL.InsertInto("tblErsatzteilgruppe", dctFields, SQLConn)

                            ' The value from SQL.GetMaxID becomes the ID of the item to reselect
                            ' after the rebuild, as "Gruppe|id".
                            ActSelectedTVI = "Gruppe" & "|" & SQL.GetMaxID("tblErsatzteilgruppe", "ErsatzGrID", SQLConn)

                            ' Adding the ID makes the new group open after the rebuild.
                            lstIsExpanded.Add(Split(ActSelectedTVI, "|")(1))

                        Case False

                            ' The ID comes from the hidden ID field filled by the selection
                            ' handler.
                            Dim ErsatzGrID As Long = UC_ID_Gruppen.Content.children(0).text

                            Dim dctFields As New Dictionary(Of String, String)
                            dctFields.Add("Ersatzteilgruppe", "'" & Replace(UC_Ersatzteilgruppe.Content.children(0).text, "'", "''") & "'")
                            SQL.UpdateTable("tblErsatzteilgruppe", "ErsatzGrID", ErsatzGrID, "", dctFields, SQLConn)

                    End Select

                Case 0 'Artikel

                    ' Empty optional fields are passed as "" for the duplicate comparison.
                    If IsErsatzteilAlreadyExists(UC_Gruppe.Content.children(0).selectedvalue, UC_Beschreibung.Content.children(0).text, Nz(UC_Sonstiges.Content.children(0).text, ""), Nz(UC_Artikelnummer.Content.children(0).text, ""), SQLConn) Then

                        Dim messageBoxResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Ersatzteil existiert bereits", "Das Ersatzteil, welches Sie anlegen möchten, existiert bereits!", "Ok", "", "", "", 0)
                        Await messageBoxResult

                        Exit Sub
                    End If
                    Select Case boolNew

                        Case True

                            Dim dctFields As New Dictionary(Of String, String)
                            dctFields.Add("ErsatzGrID", UC_Gruppe.Content.children(0).selectedvalue)
                            dctFields.Add("Sonstiges", "'" & Replace(Nz(UC_Sonstiges.Content.children(0).text, Nothing), "'", "''") & "'")
                            ' Kennzeichen is always written as an empty string and Intervall as 0,
                            ' in both the insert and the update.
                            dctFields.Add("Kennzeichen", "''")
                            dctFields.Add("Langtext", "'" & Replace(UC_Beschreibung.Content.children(0).text, "'", "''") & "'")
                            dctFields.Add("ArtNr", "'" & Replace(Nz(UC_Artikelnummer.Content.children(0).text, Nothing), "'", "''") & "'")
                            dctFields.Add("Intervall", "0")

                            SQL.InsertInto("tblErsatzteilDetails", dctFields, SQLConn)

                            ' Stores the new part's tag so AddUnterkategorie1 selects it after the
                            ' rebuild.
                            ActSelectedTVI = "Artikel" & "|" & SQL.GetMaxID("tblErsatzteilDetails", "ErsatzDetID", SQLConn)

                        Case False

                            ' The ID comes from the hidden part ID field filled by the selection
                            ' handler.
                            Dim ErsatzDetID As Long = UC_ID_Artikel.Content.children(0).text
                            Dim dctFields As New Dictionary(Of String, String)
                            dctFields.Add("ErsatzGrID", "'" & UC_Gruppe.Content.children(0).selectedvalue & "'")
                            dctFields.Add("Sonstiges", "'" & Replace(Nz(UC_Sonstiges.Content.children(0).text, Nothing), "'", "''") & "'")
                            dctFields.Add("Kennzeichen", "''")
                            dctFields.Add("Langtext", "'" & Replace(Nz(UC_Beschreibung.Content.children(0).text, Nothing), "'", "''") & "'")
                            dctFields.Add("ArtNr", "'" & Replace(Nz(UC_Artikelnummer.Content.children(0).text, Nothing), "'", "''") & "'")
                            dctFields.Add("Intervall", "0")

                            SQL.UpdateTable("tblErsatzteilDetails", "ErsatzDetID", ErsatzDetID, "", dctFields, SQLConn)

                    End Select


            End Select

        End Using


        ' Normal mode is restored before the rebuild, and LoadTreeView then reselects the saved
        ' item through ActSelectedTVI.
        SetTreeViewToNew(False)

        ' Reloaded so that a newly added or renamed group appears in the part editor's combo box.
        SetComboboxen()

        LoadTreeView()

        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)

        ' Tells Abort that page data has changed and must be refreshed.
        boolChangeData = True

    End Sub
    ''' <summary>
    ''' Works from a context menu or the delete button. For a menu item, the item the menu was
    ''' opened on is selected first. That selection fills the editor and sets ActSelectedTVI and the
    ''' tab that decide below whether a group or a part is deleted.
    ''' </summary>
    Private Async Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)

        If TypeOf sender Is MenuItem Then
            Dim CM As ContextMenu = TryCast(CType(sender, MenuItem).Parent, ContextMenu)
            If CM IsNot Nothing AndAlso TypeOf CM.PlacementTarget Is TreeViewItem Then
                CType(CM.PlacementTarget, TreeViewItem).IsSelected = True
            End If
        End If

        ' Without a selection there is nothing to delete.
        If IsNothing(TV_Main.SelectedValue) Then Exit Sub

        'Befüllung der Modale-Dialog-Security-Frage
        Dim strTitle As String = ""
        Dim strMsg As String = ""

        Dim strSQL As String = ""

        Dim ID As Long

        Try
            ' If ActSelectedTVI has no "|" part, indexing throws and the method returns without
            ' doing anything.
            ID = Split(ActSelectedTVI, "|")(1)
        Catch ex As Exception
            Exit Sub
        End Try

        Select Case TC_Edit.SelectedIndex

            Case "1" 'Gruppe

                ' A group is deleted only when no part in tblErsatzteilDetails still belongs to
                ' it.
                strSQL = "SELECT tblErsatzteilDetails.ErsatzDetID
                FROM tblErsatzteilDetails INNER JOIN tblErsatzteilGruppe ON tblErsatzteilDetails.ErsatzGrID = tblErsatzteilGruppe.ErsatzGrID
                WHERE (((tblErsatzteilDetails.ErsatzGrID)=" & ID & ") AND ((tblErsatzteilGruppe.Ressource)='Fahrzeuge') AND ((tblErsatzteilGruppe.ClientID)=" & lngActClientID & "))"

                Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Using SQLCom As New SqlCommand(strSQL, SQLConn)
                        Using SQLRead As SqlDataReader = SQLCom.ExecuteReader

                            If SQLRead.HasRows = True Then

                                Dim messageBoxResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Die Ersatzteilgruppe kann nicht gelöscht werden, da es noch Ersatzteile darin gibt.", "Ok", "", "", "", 0)
                                Await messageBoxResult

                                Exit Sub

                            End If
                        End Using
                    End Using

                End Using

                strTitle = "Ersatzteilgruppe löschen"
                strMsg = "Möchten Sie die Ersatzteilgruppe wirklich löschen?"
                strSQL = "DELETE FROM tblErsatzteilGruppe WHERE ErsatzGrID=" & ID

            Case "0" 'Ersatzteil

                ' A part is deleted only when no row in tblFahrzeugeErsatzteile references it. The
                ' Kennzeichen values of the referencing rows are listed in the message.
                strSQL = "SELECT tblFahrzeugeErsatzteile.FzErsatzDetID, tblFahrzeugeErsatzteile.Kennzeichen
                FROM tblFahrzeugeErsatzteile INNER JOIN tblErsatzteilDetails ON tblFahrzeugeErsatzteile.FzErsatzDetail = tblErsatzteilDetails.ErsatzDetID
                WHERE (((tblErsatzteilDetails.ErsatzDetID)=" & ID & "))"

                Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Using SQLCom As New SqlCommand(strSQL, SQLConn)
                        Using SQLRead As SqlDataReader = SQLCom.ExecuteReader

                            If SQLRead.HasRows = True Then
                                Dim Kennzeichen As String = ""

                                While SQLRead.Read

                                    If IsDBNull(SQLRead("Kennzeichen")) = False Then

                                        ' Kennzeichen values are collected as "A, B, ", and null
                                        ' values are skipped.
                                        Kennzeichen = Kennzeichen & SQLRead("Kennzeichen") & ", "
                                    End If

                                End While

                                ' Drops the trailing ", ", so "AB-1, CD-2, " becomes "AB-1, CD-2".
                                ' If every Kennzeichen was null, the message lists none.
                                If Len(Kennzeichen) > 0 AndAlso InStr(Kennzeichen, ",") > 0 Then
                                    Kennzeichen = Left(Kennzeichen, Len(Kennzeichen) - 2)
                                End If

                                Dim messageBoxResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, "Löschen nicht möglich", "Das Ersatzteil kann nicht gelöscht werden, da es noch eine Zuweisung bei nachfolgenden Fahrzeugen/Geräten gibt:" & vbNewLine & Kennzeichen, "Ok", "", "", "", 0)
                                Await messageBoxResult

                                Exit Sub

                            End If
                        End Using
                    End Using

                End Using

                strTitle = "Ersatzteil löschen"
                strMsg = "Möchten Sie das Ersatzteil wirklich löschen?"
                strSQL = "DELETE FROM tblErsatzteilDetails WHERE ErsatzDetID=" & ID

        End Select

        ' The prepared DELETE runs only when the user answers Ja. Nein leaves everything
        ' unchanged.
        Dim confirmResult As Task(Of Boolean) = ShowMessageBox(CurrentWindow, strTitle, strMsg, "Ja", "Nein", "", "", 0)
        Select Case Await confirmResult

            Case True

                'Executen

                Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' A separate connection is opened for the delete, because the connection used
                    ' for the dependency check has already been disposed.
                    SQL.ExecuteSQLString(strSQL, SQLConn, 0, Nothing)
                End Using

                ' ActSelectedTVI still holds the deleted item's tag, so the rebuilt tree selects
                ' nothing.
                SetTreeViewToNew(False)

                LoadTreeView()

                ShowStatusInfo("Datensatz gelöscht", "Green", 1, False)
                ' Tells Abort that page data has changed and must be refreshed.
                boolChangeData = True

            Case False

                'nix tun

        End Select
    End Sub

End Class
