' Loads the field definitions and the selected object's values for the active Kataster and shows
' them as editable controls grouped by category. The object ID comes from the grid selection, or
' from a programmatic selection when nothing is selected. Values arrive as "name|value" strings:
' header entries come before the first entry whose name starts with "ID", and field values follow.
' The field panels are built only when the container is empty or boolShowOnlyActive forces a
' clear; otherwise the stored panels in lstKatasterFields are refilled in place. The header
' entries are then copied into the fixed header controls, and BeginInit/EndInit is paired around
' the container even when an exception occurs.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports dinob
Imports cyneren.base.Functions

Partial Public Class MainPage_Kataster
    Inherits Page

    ''' <summary>
    ''' lngOldID is used only when the grid has rows but none is selected: a positive value asks
    ''' UC_Flexi to focus that row, otherwise row 0 is selected. All state lives in page-level
    ''' fields (dictionaries, lists, flags), so each call overwrites what the previous object left
    ''' there.
    ''' </summary>
    Private Sub LoadKatasterFields(Optional lngOldID As Long = 0)
        ' With search text present, a multi-selection is still loaded, and SelectedItem then
        ' supplies a single object ID.
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 And Len(TxtSearch.Text) = 0 Then
            Exit Sub
        End If
        ' Becomes True only after WP_KatasterFields.BeginInit, so the Catch calls EndInit only
        ' when it is actually owed.
        Dim boolInitOpen As Boolean = False
        Try
            Dim lngObjektID As Long
            ' A selected row supplies the object ID directly. The media and order searches below
            ' run only in the fallback path, where the code picks the row itself.
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                lngObjektID = MainPagePropertys.DGFlexi.SelectedItem("ObjectID")
            Else
                ' With an empty grid there is no object to show, and the method leaves before any
                ' UI is touched.
                If MainPagePropertys.DGFlexi.Items.Count > 0 Then
                    If lngOldID > 0 Then
                        UC_Flexi.SetFocusonID(lngOldID, 0, "", True)
                    Else
                        ' boolDontAllowSelectionChange is raised only while the index is set in
                        ' code and is lowered again right after.
                        MainPagePropertys.boolDontAllowSelectionChange = True
                        MainPagePropertys.DGFlexi.SelectedIndex = 0
                        MainPagePropertys.boolAllowChanges = True
                        MainPagePropertys.boolDontAllowSelectionChange = False
                    End If

                    ' Neither SetFocusonID nor the assignment above is relied on to leave a
                    ' selection, so row 0 is selected as a second attempt. Any failure here ends
                    ' the load quietly.
                    If MainPagePropertys.DGFlexi.SelectedIndex = -1 Then
                        Try
                            MainPagePropertys.boolDontAllowSelectionChange = True
                            MainPagePropertys.DGFlexi.SelectedIndex = 0
                            MainPagePropertys.boolDontAllowSelectionChange = False
                        Catch ex As Exception
                            Exit Sub
                        End Try
                    End If
                    Try
                        lngObjektID = MainPagePropertys.DGFlexi.SelectedItem("ObjectID")
                        ' The object ID is read again here because the selection has just been set
                        ' in code. If either search throws, the method exits without building
                        ' fields.
                        UC_Media.SearchMedia(0, lngObjektID, Nothing, TabControl_More, False, True, True)
                        UC_Aufträge.SearchAuftraege(strActKatasterShortName, lngObjektID, MainPagePropertys.DGFlexi, Visibility.Visible, Visibility.Collapsed, TabControl_More, False, True)
                    Catch ex As Exception
                        Exit Sub
                    End Try

                Else
                    Exit Sub
                End If

            End If

            Dim solThemeColor As SolidColorBrush
            Dim solBorderAktuell As SolidColorBrush
            Dim solBack As SolidColorBrush
            Dim solBackDetail As SolidColorBrush
            Dim solBrush As SolidColorBrush
            Dim lngSteingruppen As Integer
            ' Brushes are resolved once and shared by every group box, border and header created
            ' below. FindResource throws if a key is missing, and the outer Catch then reports it.
            solThemeColor = clsThememanager.Default_SlateGray_Light
            solBorderAktuell = FindResource("Kataster_IsActualBorder")
            solBack = clsThememanager.Default_SlateGray
            solBackDetail = clsThememanager.White
            solBrush = FindResource("Default_Gray_Light1")

            ' The connection is disposed at the end of this Using block, before any UI work
            ' starts. The early Exit Sub below also closes it.
            Using SQLClient1 As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' These three dictionaries are emptied before every load, so change tracking
                ' starts fresh for the new object even when the panels are only refilled.
                DicCheckChanges.Clear()
                DicKatasterIDFields.Clear()
                DicKatasterKopfdatenFields.Clear()
                ' The all-generation query also takes lngActGeneration. Its name entries are
                ' renamed so the header loop at the end matches them: "KontrollDatum" becomes
                ' "Letzte_Kontrolle" and "Name" becomes "Kontrolleur".
                If boolDifferentGeneration Then
                    lstKatasterValues = cyneren.base.Kataster.GetSingleKatasterValues_AllGeneration(strActKatasterShortName, lngActClientID, lngObjektID, lngActGeneration, SQLClient1)

                    For i = 0 To lstKatasterValues.Count - 1 Step 1
                        ' Only kp(0) is rebuilt, and kp(1) is appended unchanged. An entry without
                        ' a "|" would make kp(1) throw, which the outer Catch reports.
                        Dim kp As String() = lstKatasterValues(i).Split("|")
                        If kp(0) = "NextVisitDate" Then
                            lstKatasterValues(i) = Replace(kp(0), "NextVisitDate", "NextVisitDate") & "|" & kp(1)
                        End If
                        If kp(0) = "KontrollDatum" Then
                            lstKatasterValues(i) = Replace(kp(0), "KontrollDatum", "Letzte_Kontrolle") & "|" & kp(1)
                        End If
                        If kp(0) = "Name" Then
                            lstKatasterValues(i) = Replace(kp(0), "Name", "Kontrolleur") & "|" & kp(1)
                        End If
                    Next

                Else
                    lstKatasterValues = cyneren.base.Kataster.GetSingleKatasterValues_ActGeneration(strActKatasterShortName, lngActClientID, lngObjektID, SQLClient1)
                End If

                ' A missing value list ends the load before BeginInit, so no EndInit is owed.
                If IsNothing(lstKatasterValues) Then
                    Exit Sub
                End If

                ' intIDStarts marks where field values begin. Every field lookup below scans from
                ' this index, and the header loop stops here. Example: for "ObjectID|12",
                ' "Abschnitt|A", "ID5|x", FindIndex returns 2. With no "ID" entry it stays 0, and
                ' lookups scan the whole list.
                intIDStarts = 0
                Dim intIsID As Integer
                intIsID = lstKatasterValues.FindIndex(Function(value As String) As Boolean
                                                          Return Left(Split(value, "|")(0), 2) = "ID"
                                                      End Function)
                If intIsID <> -1 Then
                    intIDStarts = intIsID
                End If

                ' Field definitions for this client and Kataster, ordered by SortCategory and then
                ' TabIndex. Category grouping below starts a new group whenever KatasterKategorie
                ' changes between consecutive rows, so it relies on this order to keep each
                ' category together. Rows without a parameter type are dropped by HAVING.
                Dim strSQL As String = "Select tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ As Type, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.FieldSpecial
                FROM tblObjectServerKontrollField INNER JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
                WHERE (tblObjectServerKontrollField.Deleted = 0) AND (tblObjectServerKontrollField.ClientID = @ClientID) AND (tblObjectServerKontrollField.KatasterName = @KatasterName)
                GROUP BY tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.TabIndex, tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.FieldSpecial
                HAVING (tblObjectServerKontrollParameter.Typ IS NOT NULL)
                ORDER BY tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.TabIndex"
                Using SQLCmd As New SqlCommand(strSQL, SQLClient1)
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' The query matches the Kataster name with the "Kataster-" prefix removed.
                    SQLCmd.Parameters.AddWithValue("@KatasterName", Replace(strActKatastername, "Kataster-", ""))
                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                        ' DT is filled only when it is Nothing, so the definitions from the first
                        ' load are reused on later calls, and the reader goes unread afterwards.
                        If IsNothing(DT) Then
                            DT = New DataTable With {
                                                    .TableName = "DT"
                                                    }
                            DT.Load(SQLReader)

                        End If
                    End Using
                End Using
            End Using

            ' BeginInit defers layout of the container while many children are added. It must be
            ' matched by the EndInit at the end or in the Catch.
            WP_KatasterFields.BeginInit()
            boolInitOpen = True
            Dim boolGetSingleFields As Boolean = False
            Dim strTitelKategorie As String = ""
            Dim WP_Kategorie As WrapPanel = Nothing
            Dim grpScroll As GroupBox = Nothing
            Dim grp As GroupBox
            lstGroupboxes.Clear()
            ' With scroll viewers, each category box is capped at the page row height minus 150,
            ' clamped at 0. Controls are also 10 px narrower (182 instead of 192) to leave room
            ' for the scroll bar.
            If boolShowScrollViewerGroupBox Then
                lngMaxHeightGroupBox = Row_Page.ActualHeight - 150
                If lngMaxHeightGroupBox < 0 Then lngMaxHeightGroupBox = 0
                intControlWidth = 182
            Else
                intControlWidth = 192
            End If

            ' In show-only-active mode the container is always emptied, which forces the rebuild
            ' branch below, because the set of visible fields depends on the object's values.
            If boolShowOnlyActive Then
                DicCheckChanges.Clear()
                DicKatasterKopfdatenFields.Clear()
                DicKatasterIDFields.Clear()
                WP_KatasterFields.Children.Clear()
            End If

            ' An empty container means the panels must be built. Otherwise the existing panels in
            ' lstKatasterFields are refilled with the new object's values.
            If WP_KatasterFields.Children.Count = 0 Then
                boolGetSingleFields = True
                If boolDifferentGeneration = False Then
                    SetLoadingKatasterFields(True)
                End If
                DicCheckChanges.Clear()
                DicKatasterKopfdatenFields.Clear()
                DicKatasterIDFields.Clear()
                WP_KatasterFields.Children.Clear()
                WP_KatasterFields.Children.Clear()
                DicKatasterFieldTitles.Clear()
                DicKatasterFieldKategories.Clear()
                lstBorderOutside.Clear()

                Dim GrpInside As VirtualizingStackPanel
                Dim strName As String
                Dim Lbl As Label
                Dim Content As UC_TextblockTitle
                Dim Brd As Border
                Dim strFieldSpecial As String
                ' The fourth value entry is expected to hold the generation as "name|value"; a
                ' shorter list makes this throw into the outer Catch. The generation read here is
                ' passed to every CheckIsActual call.
                lngActGeneration = Split(lstKatasterValues(3), "|")(1)
                For i = 0 To DT.Rows.Count - 1
                    ' The search box filters by label caption, using a case-insensitive substring
                    ' match. Rows that don't match get no panel at all.
                    If String.IsNullOrEmpty(TxtSearch.Text) OrElse CStr(DT.Rows(i)("LabelCaption")).IndexOf(TxtSearch.Text, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        ' lngSteingruppen is still 0 only until the first matching row is handled.
                        ' Every handled field, whether added or skipped as empty, increments it,
                        ' so this branch opens exactly the first category box.
                        If lngSteingruppen = 0 Then
                            strTitelKategorie = DT.Rows(i)("KatasterKategorie")

                            Dim textBlock As New TextBlock With {
                                .Text = strTitelKategorie,
                                .FontWeight = FontWeights.SemiBold,
                                .ToolTip = strTitelKategorie,
                                .VerticalAlignment = VerticalAlignment.Center,
                                .TextTrimming = TextTrimming.CharacterEllipsis,
                                .FontSize = 13,
                                .Padding = New Thickness(2.5, 1, 2.5, 2.5),
                                .Foreground = solBack
                                }
                            grp = New GroupBox With {
                                .Header = textBlock,
                                .HorizontalAlignment = HorizontalAlignment.Stretch,
                                .BorderThickness = New Thickness(0),
                                .Margin = New Thickness(0, 0, 0, 10)
                                }

                            lstGroupboxes.Add(grp)
                            grp.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, solThemeColor)
                            WP_Kategorie = New WrapPanel With {
                                .HorizontalAlignment = HorizontalAlignment.Center,
                                .Margin = New Thickness(0, 0, 0, 5)
                            }
                        ElseIf strTitelKategorie <> DT.Rows(i)("KatasterKategorie") Then
                            If WP_Kategorie.Children.Count > 0 Then

                                Dim brddetail As New Border With {
                                    .CornerRadius = New CornerRadius(2.5),
                                    .Padding = New Thickness(1, 1, 1, 1),
                                    .Margin = New Thickness(10, 0, 10, 10),
                                    .Background = solBackDetail,
                                    .BorderBrush = solBrush,
                                    .BorderThickness = New Thickness(1)
                                }
                                lstBorderOutside.Add(brddetail)

                                ' The vertical layout fixes the outer border to BrdKategorieWidth.
                                ' Both layouts use a uniform margin of 10, replacing the
                                ' initializer's margin.
                                If boolShowGroupBoxVertical Then
                                    brddetail.Width = BrdKategorieWidth
                                    brddetail.Margin = New Thickness(10)

                                Else
                                    brddetail.Margin = New Thickness(10)
                                End If

                                ' In scroll mode the border gets the capped height, and the group
                                ' box scrolls its WrapPanel inside that height.
                                If boolShowScrollViewerGroupBox Then
                                    Dim scrollBrd As New ScrollViewer With {
                                        .Content = WP_Kategorie,
                                                .Margin = New Thickness(0, 0, -5, 0),
                                            .VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                                        }
                                    grp.Content = scrollBrd
                                    brddetail.Height = lngMaxHeightGroupBox

                                Else
                                    grp.Content = WP_Kategorie
                                End If
                                brddetail.Child = grp
                                WP_KatasterFields.Children.Add(brddetail)

                                strTitelKategorie = DT.Rows(i)("KatasterKategorie")
                                Dim titleKategorie As New TextBlock With {
                                    .Text = strTitelKategorie,
                                    .FontWeight = FontWeights.SemiBold,
                                    .ToolTip = strTitelKategorie,
                                    .VerticalAlignment = VerticalAlignment.Center,
                                    .TextTrimming = TextTrimming.CharacterEllipsis,
                                    .FontSize = 13,
                                    .Padding = New Thickness(2.5, 1, 2.5, 2.5),
                                    .Foreground = solBack
                                    }
                                grp = New GroupBox With {
                             .Header = titleKategorie,
                             .BorderThickness = New Thickness(0),
                             .Margin = New Thickness(0, 0, 0, 10)
                         }
                                lstGroupboxes.Add(grp)
                                grp.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, solThemeColor)
                            End If


                            WP_Kategorie = New WrapPanel With {
                                .HorizontalAlignment = HorizontalAlignment.Center,
                                .Margin = New Thickness(0, 0, 0, 5)
                            }
                        End If
                        ' grpScroll follows the current group box. It is used to rename the header
                        ' in show-only-active mode and to close the last category after the loop.
                        grpScroll = grp


                        ' Each field panel holds, in order, the caption label, the editor control
                        ' and the marker border. The refresh branch reads them back by these
                        ' indices 0, 1 and 2. The initial Tag is the FieldSpecial column and is
                        ' replaced by the field ID when the panel is added.
                        GrpInside = New VirtualizingStackPanel With {
                        .Orientation = Orientation.Vertical,
                        .Tag = DT.Rows(i)(5),
                        .Margin = New Thickness(10, -5, 10, 0),
                        .HorizontalAlignment = HorizontalAlignment.Center,
                            .VerticalAlignment = VerticalAlignment.Stretch
                        }

                        Lbl = New Label With {
                        .VerticalContentAlignment = VerticalAlignment.Bottom,
                        .HorizontalContentAlignment = HorizontalAlignment.Left,
                        .MinHeight = 40,
                        .Width = intControlWidth + 7.5,
                        .Margin = New Thickness(-3.5, 0, 0, -3.5)
                        }

                        Content = New UC_TextblockTitle With {
                            .UC_Text = DT.Rows(i)("LabelCaption"),
                            .UC_TextblockWidth = intControlWidth - 5,
                            .UC_IsEditableVisibility = Visibility.Collapsed,
                            .UC_IsAllowNullVisibility = Visibility.Collapsed
                        }
                        ' Captions over 60 characters also get a tooltip, since the title block is
                        ' narrower than the control.
                        If Len(DT.Rows(i)("LabelCaption") & vbNullString) > 60 Then
                            Content.UC_ToolTip = DT.Rows(i)("LabelCaption")
                        End If
                        Lbl.Content = Content
                        GrpInside.Children.Add(Lbl)

                        ' The first three letters of FieldName pick the editor family:
                        ' "txt"/"mem", "chk" or "lst"/"cbo". Any other prefix matches no case, so
                        ' the panel keeps only its label.
                        strFieldSpecial = Nz(DT.Rows(i)("FieldSpecial"), 0)
                        strName = Left(DT.Rows(i)("FieldName"), 3)
                        Dim lngType As Long = DT.Rows(i)("Type")
                        Dim lngFieldID As Long = DT.Rows(i)("ObjectKontrollFieldID")

                        Dim boolAdd As Boolean = True

                        ' Marker border under the editor. It gets a height of 2 and a negative top
                        ' margin of the same size only when CheckIsActual is true, so it overlaps
                        ' the editor's bottom edge. Otherwise no height is set.
                        Brd = New Border With {
                             .Width = intControlWidth,
                             .CornerRadius = New CornerRadius(2.5),
                             .Background = solBorderAktuell,
                            .HorizontalAlignment = HorizontalAlignment.Left
                        }
                        Select Case strName
                            Case "txt", "mem"
                                ' A field's value entry is found by stripping "ID" from the entry
                                ' name and comparing it with the field ID, so "ID42|abc" feeds
                                ' field 42. If no entry matches, no editor is added, but boolAdd
                                ' stays True and the label-only panel is still shown.
                                For j = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                    Dim kp As String() = lstKatasterValues(j).Split("|")
                                    If Replace(kp(0), "ID", "") = CStr(lngFieldID) Then
                                        ' In show-only-active mode an empty value skips the field
                                        ' and leaves boolAdd False. A non-empty value renames the
                                        ' reused group box when its header still shows an earlier,
                                        ' fully skipped category.
                                        If boolShowOnlyActive Then
                                            If Len(kp(1) & vbNullString) = 0 Then
                                                boolAdd = False
                                                lngSteingruppen += 1
                                                Exit For
                                            Else
                                                If strTitelKategorie <> DT.Rows(i)("KatasterKategorie") Then
                                                    If strTitelKategorie <> DT.Rows(i)("KatasterKategorie") Then
                                                        DirectCast(grpScroll.Header, TextBlock).Text = DT.Rows(i)("KatasterKategorie")
                                                        strTitelKategorie = DT.Rows(i)("KatasterKategorie")
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The parameter type code chooses the editor: 1 is a text
                                        ' box limited to 255 characters, 7 is a time box, 4 is a
                                        ' date picker, and any other code is a numeric box.
                                        Select Case lngType
                                            Case "1"
                                                Dim txt As New UC_TextboxTextAutosize With {
                                                    .Width = intControlWidth,
                                                    .HorizontalAlignment = HorizontalAlignment.Left
                                                }
                                                txt.UC_IntZeichenlaenge = 255
                                                txt.UC_CheckZeichenlaenge = True
                                                Dim TxtIn As TextBox = txt.Content.children(0)
                                                TxtIn.Text = kp(1)
                                                AddHandler TxtIn.TextChanged, AddressOf Txt_TextChanged
                                                ' FieldSpecial "1" makes the auto-count element of
                                                ' the title visible and gives it the field ID.
                                                If strFieldSpecial = "1" Then
                                                    Content.UC_IsAutoHochzählenVisibility = Visibility.Visible
                                                    Content.UC_FieldID = lngFieldID
                                                End If
                                                GrpInside.Children.Add(txt)
                                                ' DicKatasterIDFields keeps the value as loaded,
                                                ' keyed by field ID. A duplicate field ID would make
                                                ' Add throw into the outer Catch.
                                                DicKatasterIDFields.Add(lngFieldID, TxtIn.Text)
                                            Case "7"
                                                Dim ti As New UC_TextboxTime With {
                                                    .Width = intControlWidth,
                                                    .HorizontalAlignment = HorizontalAlignment.Left
                                                }
                                                Dim txt As TextBox = ti.Content.children(0)
                                                txt.Text = kp(1)
                                                AddHandler txt.TextChanged, AddressOf Txt_TextChanged
                                                GrpInside.Children.Add(ti)
                                                DicKatasterIDFields.Add(lngFieldID, txt.Text)
                                            Case "4"
                                                Dim dat As New UC_DatePicker With {
                                                    .Width = intControlWidth,
                                                    .HorizontalAlignment = HorizontalAlignment.Left
                                                }
                                                Dim txt As DatePicker = dat.Content.children(0)
                                                txt.Text = kp(1)
                                                AddHandler txt.SelectedDateChanged, AddressOf DP_SelectedDateChanged
                                                GrpInside.Children.Add(dat)
                                                DicKatasterIDFields.Add(lngFieldID, txt.Text)
                                            Case Else
                                                Dim txt As New UC_TextboxNumbers With {
                                                    .Width = intControlWidth,
                                                    .HorizontalAlignment = HorizontalAlignment.Left
                                                }
                                                Dim TxtIn As TextBox = txt.Content.children(0)
                                                TxtIn.Text = kp(1)
                                                ' The field configured as the own object ID is shown
                                                ' read-only when boolUseOwnObjectID is set, and its
                                                ' text box is kept in ObjOwnObjectID.
                                                If lngFieldID = lngOwnObject_KontrollFieldID And boolUseOwnObjectID Then
                                                    TxtIn.IsEnabled = False
                                                    ObjOwnObjectID = TxtIn
                                                End If
                                                AddHandler TxtIn.TextChanged, AddressOf Txt_TextChanged
                                                GrpInside.Children.Add(txt)
                                                DicKatasterIDFields.Add(lngFieldID, TxtIn.Text)
                                        End Select


                                        ' Title and category are recorded per field ID for all
                                        ' three editor families, so these dictionaries cover every
                                        ' field that received an editor.
                                        DicKatasterFieldTitles.Add(lngFieldID, DT.Rows(i)("LabelCaption"))
                                        DicKatasterFieldKategories.Add(lngFieldID, DT.Rows(i)("KatasterKategorie"))
                                        GrpInside.Children.Add(Brd)

                                        If CheckIsActual(lngObjektID, kp(0).Replace("ID", ""), lngActGeneration) Then
                                            Brd.Height = 2
                                            Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                        End If

                                        ' Only the first matching value entry is used for a field.
                                        Exit For
                                    End If
                                Next
                            Case "chk"
                                For j = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                    Dim kp As String() = lstKatasterValues(j).Split("|")
                                    If kp(0).Replace("ID", "") = CStr(lngFieldID) Then
                                        If boolShowOnlyActive Then
                                            ' For toggles, "nein" or an empty value counts as
                                            ' inactive in show-only-active mode. The comparison
                                            ' ignores case. Any value other than "ja" shows the
                                            ' switch off.
                                            If (kp(1).ToLower = "nein" Or kp(1).ToLower = "") Then
                                                boolAdd = False
                                                lngSteingruppen += 1
                                                Exit For
                                            Else
                                                If strTitelKategorie <> DT.Rows(i)("KatasterKategorie") Then
                                                    DirectCast(grpScroll.Header, TextBlock).Text = DT.Rows(i)("KatasterKategorie")
                                                    strTitelKategorie = DT.Rows(i)("KatasterKategorie")
                                                End If
                                            End If
                                        End If
                                        Dim f As New Controls.ToggleSwitch With {
                                            .Header = "",
                                            .Margin = New Thickness(0, -24, 0, 0),
                                            .OnContent = "",
                                            .OffContent = "",
                                            .Width = intControlWidth,
                                            .HorizontalAlignment = HorizontalAlignment.Left
                                        }

                                        If kp(1).ToLower = "ja" Then
                                            f.IsOn = True
                                        Else
                                            f.IsOn = False
                                        End If

                                        AddHandler f.Toggled, AddressOf TS_Toggled
                                        GrpInside.Children.Add(f)
                                        ' Toggle fields store the Boolean IsOn state rather than
                                        ' the raw text.
                                        DicKatasterIDFields.Add(lngFieldID, f.IsOn)

                                        DicKatasterFieldTitles.Add(lngFieldID, DT.Rows(i)("LabelCaption"))
                                        DicKatasterFieldKategories.Add(lngFieldID, DT.Rows(i)("KatasterKategorie"))

                                        GrpInside.Children.Add(Brd)

                                        If CheckIsActual(lngObjektID, kp(0).Replace("ID", ""), lngActGeneration) Then
                                            Brd.Height = 2
                                            Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                        End If

                                        Exit For
                                    End If
                                Next
                            Case "lst", "cbo"
                                For j = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                    Dim kp As String() = lstKatasterValues(j).Split("|")
                                    If kp(0).Replace("ID", "") = CStr(lngFieldID) Then
                                        If boolShowOnlyActive Then
                                            If Len(kp(1) & vbNullString) = 0 Then
                                                boolAdd = False
                                                lngSteingruppen += 1
                                                Exit For
                                            Else
                                                If strTitelKategorie <> DT.Rows(i)("KatasterKategorie") Then
                                                    DirectCast(grpScroll.Header, TextBlock).Text = DT.Rows(i)("KatasterKategorie")
                                                    strTitelKategorie = DT.Rows(i)("KatasterKategorie")
                                                End If
                                            End If
                                        End If

                                        ' The combo box accepts any typed value. Texts of 35
                                        ' characters or more also get a tooltip.
                                        Dim cmb As New UC_Combobox With {
                                            .Width = intControlWidth,
                                            .HorizontalAlignment = HorizontalAlignment.Left,
                                            .UC_boolAbortLostFocus = False,
                                            .UC_AllowAllValue = True
                                        }
                                        Dim cboIn As ComboBox = cmb.Content.children(0)
                                        cboIn.Text = kp(1)
                                        If Len(cboIn.Text) >= 35 Then
                                            cboIn.ToolTip = kp(1)
                                        End If
                                        AddHandler cboIn.KeyUp, AddressOf Cbo_KeyUp
                                        If (strName = "lst" Or strName = "cbo") Then
                                            ' The list source handler runs when the box gets focus
                                            ' rather than when it is built. The caption label at
                                            ' index 0 also gets mouse handlers.
                                            AddHandler cboIn.GotFocus, AddressOf CboSetListSource
                                            Dim LabelCbo As Label = GrpInside.Children(0)

                                            AddHandler LabelCbo.MouseEnter, AddressOf LblFound_MouseEnter
                                            AddHandler LabelCbo.MouseLeave, AddressOf LblFound_MouseLeave
                                            AddHandler LabelCbo.MouseDown, AddressOf LblFound_MouseDown

                                        End If
                                        ' TextChanged is attached as a routed event, because
                                        ' ComboBox has no TextChanged event of its own; it bubbles
                                        ' up from the editable text box inside.
                                        cboIn.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New TextChangedEventHandler(AddressOf Cbo_TextChanged))
                                        GrpInside.Children.Add(cmb)
                                        DicKatasterIDFields.Add(lngFieldID, cboIn.Text)

                                        DicKatasterFieldTitles.Add(lngFieldID, DT.Rows(i)("LabelCaption"))
                                        DicKatasterFieldKategories.Add(lngFieldID, DT.Rows(i)("KatasterKategorie"))

                                        GrpInside.Children.Add(Brd)

                                        If CheckIsActual(lngObjektID, kp(0).Replace("ID", ""), lngActGeneration) Then
                                            Brd.Height = 2
                                            Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                        End If
                                        Exit For
                                    End If
                                Next
                        End Select
                        ' Panels are added to the current category and remembered in
                        ' lstKatasterFields, whose order the refresh branch relies on. The Tag is
                        ' set to the field ID so the refresh can find the panel. Each category
                        ' name is added to lstCategories once.
                        If boolAdd Then
                            GrpInside.Tag = lngFieldID
                            lstKatasterFields.Add(GrpInside)
                            WP_Kategorie.Children.Add(GrpInside)
                            lngSteingruppen += 1
                            If lstCategories.Contains(DT.Rows(i)("KatasterKategorie")) = False Then
                                lstCategories.Add(DT.Rows(i)("KatasterKategorie"))
                            End If

                        End If
                    End If
                Next

            Else
                ' Refresh path: each DT row looks for its stored panel by field ID, scanning
                ' lstKatasterFields from position i onward, so panels are expected at or after
                ' their row's index. If row 0 finds no panel, boolSetText stays False and every
                ' later row is skipped.
                Dim boolSetText As Boolean = False
                For i = 0 To DT.Rows.Count - 1 Step 1
                    If Not (boolSetText = False And i > 0) Then
                        Dim dr As DataRow = DT.Rows(i)
                        Dim strName As String = CStr(dr("FieldName")).Substring(0, 3)
                        Dim lngFieldID As Long = dr("ObjectKontrollFieldID")
                        Dim lngType As Long = dr("Type")
                        For j = i To lstKatasterFields.Count - 1 Step 1

                            Dim GrpInside As VirtualizingStackPanel = lstKatasterFields(j)

                            Dim k As Long = GrpInside.Tag
                            If k = lngFieldID Then
                                boolSetText = True

                                ' A panel with only its label got no editor when it was built, so
                                ' there is nothing to refill.
                                If GrpInside.Children.Count < 2 Then
                                    Exit For
                                End If
                                Dim lstLayer As UIElement = GrpInside.Children.Item(1)
                                Dim Brd As Border = Nothing
                                ' The marker is reset to height 0 and then set again from
                                ' CheckIsActual for the new object, so a mark left by the previous
                                ' object doesn't remain.
                                If GrpInside.Children.Count > 2 Then
                                    Brd = GrpInside.Children.Item(2)
                                    Brd.Height = 0
                                End If

                                Select Case strName
                                    Case "txt", "mem"
                                        Dim txt As Object
                                        Select Case lngType
                                            Case "1"
                                                Dim tbl As UC_TextboxTextAutosize = lstLayer
                                                tbl.UC_IntZeichenlaenge = 255
                                                tbl.UC_CheckZeichenlaenge = True
                                                txt = tbl
                                            Case "7"
                                                txt = CType(lstLayer, UC_TextboxTime)
                                            Case "4"
                                                txt = CType(lstLayer, UC_DatePicker)
                                            Case Else
                                                Dim TxtIN As UC_TextboxNumbers = lstLayer
                                                txt = TxtIN
                                                If k = lngOwnObject_KontrollFieldID And boolUseOwnObjectID Then
                                                    ObjOwnObjectID = TxtIN.Content.children(0)
                                                End If
                                        End Select

                                        For h = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                            ' Here the field ID is taken as the entry name after
                                            ' its first two characters. "ID42" gives "42", which
                                            ' is compared with the panel's Tag.
                                            If lstKatasterValues(h).Split("|")(0).Substring(2) = CStr(k) Then
                                                txt.Content.children(0).text = Split(lstKatasterValues(h), "|")(1)
                                                ' Only the first value per field is recorded,
                                                ' because the dictionaries were cleared at the start
                                                ' of this load.
                                                If DicKatasterIDFields.ContainsKey(k) = False Then
                                                    DicKatasterIDFields.Add(k, Split(lstKatasterValues(h), "|")(1))
                                                End If
                                                If IsNothing(Brd) Then
                                                Else
                                                    If CheckIsActual(lngObjektID, lstKatasterValues(h).Split("|")(0).Substring(2), lngActGeneration) Then
                                                        Brd.Height = 2
                                                        Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                                    Else
                                                        Brd.Height = 0
                                                        Brd.Margin = New Thickness(0)
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    Case "chk"
                                        Dim ts As Controls.ToggleSwitch = lstLayer
                                        For h = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                            If lstKatasterValues(h).Split("|")(0).Substring(2) = CStr(k) Then
                                                ' Refreshed toggles follow the same rule as when
                                                ' they were built: only "ja", in any case, switches
                                                ' on.
                                                If Split(lstKatasterValues(h), "|")(1).ToLower = "ja" Then
                                                    ts.IsOn = True
                                                Else
                                                    ts.IsOn = False
                                                End If
                                                If DicKatasterIDFields.ContainsKey(k) = False Then
                                                    DicKatasterIDFields.Add(k, ts.IsOn)
                                                End If
                                                If IsNothing(Brd) Then
                                                Else

                                                    If CheckIsActual(lngObjektID, lstKatasterValues(h).Split("|")(0).Substring(2), lngActGeneration) Then
                                                        Brd.Height = 2
                                                        Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                                    Else
                                                        Brd.Height = 0
                                                        Brd.Margin = New Thickness(0)
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    Case "lst", "cbo"
                                        Dim cmb As UC_Combobox = lstLayer
                                        For h = intIDStarts To lstKatasterValues.Count - 1 Step 1
                                            If lstKatasterValues(h).Split("|")(0).Substring(2) = CStr(k) Then
                                                cmb.Content.children(0).text = Split(lstKatasterValues(h), "|")(1)
                                                ' The tooltip is cleared below 35 characters, so a
                                                ' long text from the previous object doesn't leave a
                                                ' stale tooltip.
                                                If Len(cmb.Content.children(0).Text) >= 35 Then
                                                    cmb.Content.children(0).ToolTip = cmb.Content.children(0).text
                                                Else
                                                    cmb.Content.children(0).ToolTip = ""
                                                End If
                                                If DicKatasterIDFields.ContainsKey(k) = False Then
                                                    DicKatasterIDFields.Add(k, Split(lstKatasterValues(h), "|")(1))
                                                End If
                                                If IsNothing(Brd) Then
                                                Else
                                                    If CheckIsActual(lngObjektID, lstKatasterValues(h).Split("|")(0).Substring(2), lngActGeneration) Then
                                                        Brd.Height = 2
                                                        Brd.Margin = New Thickness(0, Brd.Height * -1, 0, 0)
                                                    Else
                                                        Brd.Height = 0
                                                        Brd.Margin = New Thickness(0)
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        Next
                                End Select
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' Recomputes the group box heights after refreshing in place. The rebuild path
                ' sets them while creating the borders.
                SetMaxHeightGroupBox()
            End If

            ' Closes the last category, which the loop leaves open because boxes are only closed
            ' on a category change. In the refresh path grpScroll stays Nothing, so this is
            ' skipped.
            If IsNothing(grpScroll) = False Then
                If WP_Kategorie.Children.Count > 0 And IsNothing(grpScroll) = False Then

                    Dim brddetail As New Border With {
                        .CornerRadius = New CornerRadius(2.5),
                        .Padding = New Thickness(1, 1, 1, 1),
                        .Margin = New Thickness(10, 10, 10, 10),
                        .Background = solBackDetail,
                        .BorderBrush = solBrush,
                        .BorderThickness = New Thickness(1)
                        }
                    lstBorderOutside.Add(brddetail)

                    ' The vertical layout fixes the width to BrdKategorieWidth, and the horizontal
                    ' layout keeps a uniform margin of 10.
                    If boolShowGroupBoxVertical Then
                        brddetail.Width = BrdKategorieWidth
                    Else
                        brddetail.Margin = New Thickness(10, 10, 10, 10)
                    End If

                    If boolShowScrollViewerGroupBox Then
                        Dim scvKategorie As New ScrollViewer With {
                            .Content = WP_Kategorie,
                        .Margin = New Thickness(0, 0, -5, 0),
                        .VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                        }
                        grpScroll.Content = scvKategorie
                        brddetail.Height = lngMaxHeightGroupBox
                    Else
                        grpScroll.Content = WP_Kategorie
                    End If
                    brddetail.Child = grpScroll
                    WP_KatasterFields.Children.Add(brddetail)

                    Dim titleKategorie As New TextBlock With {
                        .Text = strTitelKategorie,
                        .ToolTip = strTitelKategorie,
                        .VerticalAlignment = VerticalAlignment.Center,
                        .TextTrimming = TextTrimming.CharacterEllipsis,
                        .FontSize = 13,
                        .Padding = New Thickness(2.5, 1, 2.5, 2.5),
                        .Foreground = solBack
                        }
                    grpScroll = New GroupBox With {
                        .Header = titleKategorie,
                        .BorderThickness = New Thickness(0),
                        .Margin = New Thickness(0, 0, 0, 15)
                    }
                    lstGroupboxes.Add(grpScroll)
                    grpScroll.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, solThemeColor)
                End If
            End If

            ' The header loop reads indices 0 to intIDStarts. With the list "ObjectID|12",
            ' "Abschnitt|A", "ID5|x", intIDStarts is 2, so entries 0 and 1 are applied and entry 2
            ' is skipped as a field value. With no ID entry at all, every entry is read.
            For i = 0 To lstKatasterValues.Count - 1 Step 1
                ' Header entries are applied to the fixed controls. Entries starting with "ID" are
                ' never treated as header data.
                If intIDStarts > 0 And i > intIDStarts Then
                    Exit For
                End If

                If lstKatasterValues(i).StartsWith("ID") = False Then
                    ' Each header entry needs a "|"; without one this index throws into the outer
                    ' Catch. Names are matched case-insensitively through ToLower.
                    Dim strValue As String = Split(lstKatasterValues(i), "|")(1)
                    Select Case Split(lstKatasterValues(i), "|")(0).ToLower
                        Case "objectid"
                            txtObjectID.Text = strValue
                            ' The object ID is written to its text box while the container of
                            ' UC_ObjectID is collapsed. The external ID container is shown, and it
                            ' is enabled only with boolUseOwnObjectID.
                            CType(UC_ObjectID.Parent, UIElement).Visibility = Visibility.Collapsed
                        Case "externobjectid"
                            txtExternObjectID.Text = strValue
                            CType(UC_ExternObjectID.Parent, UIElement).Visibility = Visibility.Visible
                            If boolUseOwnObjectID Then
                                CType(UC_ExternObjectID.Parent, UIElement).IsEnabled = True
                            Else
                                CType(UC_ExternObjectID.Parent, UIElement).IsEnabled = False
                            End If
                        Case "abschnitt"
                            cboAbschnitt.Text = strValue
                        ' Both "akt_generation" and "generation" feed the same info text;
                        ' whichever comes later in the list wins.
                        Case "akt_generation"
                            TeBloInfo_Generation.Text = strValue
                        Case "generation"
                            TeBloInfo_Generation.Text = strValue
                        Case "nächste_kontrolle"
                            datNaechstesKontrolldatum.Text = strValue
                            TeBloInfo_NextVisitDate.Text = strValue
                            ' Colours the next-visit badge: a date before today is red (overdue),
                            ' more than 7 days ahead is green, and anything from today up to 7
                            ' days ahead is yellow. For example, 10 days ahead is green, 5 days
                            ' ahead is yellow and yesterday is red. Text that CDate can't parse
                            ' throws into the outer Catch.
                            If TeBloInfo_NextVisitDate.Text.Length > 0 Then
                                Dim datNextVisit As Date = CDate(TeBloInfo_NextVisitDate.Text)
                                If datNextVisit < Now.Date Then
                                    brdNextVisitDate.Background = clsThememanager.Default_Red_Light1
                                    TeBloInfo_NextVisitDate.Foreground = clsThememanager.Default_Red
                                    brdNextVisitDate.ToolTip = "Kontrolle überfällig!"
                                Else
                                    If Now.Date < DateAdd("d", -7, datNextVisit) Then
                                        brdNextVisitDate.Background = clsThememanager.Default_Green_Light1
                                        TeBloInfo_NextVisitDate.Foreground = clsThememanager.Default_Green
                                        brdNextVisitDate.ToolTip = ""
                                    Else
                                        brdNextVisitDate.Background = clsThememanager.Default_Yellow_Light
                                        TeBloInfo_NextVisitDate.Foreground = clsThememanager.Default_Yellow_Dark2
                                        brdNextVisitDate.ToolTip = "Kontrolle bald fällig!"

                                    End If
                                End If

                            End If
                        Case "letzte_kontrolle"
                            datLetztesKontrolldatum.Text = strValue
                            TeBloInfo_LastVisitDate.Text = strValue
                        Case "kontrolleur"
                            cboKontrolleur.Text = strValue
                            TeBloInfo_Kontrolleur.Text = strValue
                        Case "kontrollart"
                            cboKontrollart.Text = strValue
                            TeBloInfo_KontrollArt.Text = strValue
                        Case "objectart"
                            cboObjektart.Text = strValue
                        Case "kilometer"
                            txtKM.Text = strValue
                        Case "laenge"
                            txtLaengengrad.Text = strValue
                        Case "breite"
                            txtBreitengrad.Text = strValue
                        Case "rechts"
                            txtE.Text = strValue
                        Case "hoch"
                            txtN.Text = strValue
                        Case "gpsstring"
                            txtGPSString.Text = strValue
                        ' Relies on "createdate" coming before "createuser", so the result reads
                        ' "date / user". In the reverse order the user would be overwritten by the
                        ' date.
                        Case "createdate"
                            TeBloInfo_TimestampUser.Text = strValue
                        Case "createuser"
                            TeBloInfo_TimestampUser.Text = TeBloInfo_TimestampUser.Text & " / " & strValue
                    End Select

                    ' Header values are recorded under their original names, not lower-cased. The
                    ' first occurrence of a name wins.
                    If DicKatasterKopfdatenFields.ContainsKey(Split(lstKatasterValues(i), "|")(0)) = False Then
                        DicKatasterKopfdatenFields.Add(Split(lstKatasterValues(i), "|")(0), strValue)
                    End If
                End If
            Next


            ' An empty GPS string shows the X/Y coordinate panel; otherwise only the GPS string
            ' panel is shown.
            If Len(txtGPSString.Text & vbNullString) = 0 Then
                SP_XY.Visibility = Visibility.Visible
                SP_GPSString.Visibility = Visibility.Collapsed
            Else
                SP_XY.Visibility = Visibility.Collapsed
                SP_GPSString.Visibility = Visibility.Visible
            End If


            ' The object type entry is looked up by the object ID text, and the second "|" part of
            ' its value is parsed as a brush colour. A parse failure clears the button background
            ' instead of aborting the load.
            If UC_Map.DicKatasterObjektArten.ContainsKey(txtObjectID.Text) Then
                Try
                    btnEditObjectArtColor.Content.Background = New System.Windows.Media.BrushConverter().ConvertFromString(Split(UC_Map.DicKatasterObjektArten(txtObjectID.Text), "|")(1))
                Catch ex As Exception
                    btnEditObjectArtColor.Content.Background = Nothing
                End Try
            End If

            ' Category visibility and tabs are set up again only after a rebuild, since a refresh
            ' keeps the existing boxes.
            If boolGetSingleFields Then
                SetKatVisibility()
                SetKategorieTab()
            End If

            ' The flag is lowered before EndInit, so an exception thrown by EndInit itself doesn't
            ' cause a second EndInit in the Catch.
            boolInitOpen = False
            WP_KatasterFields.EndInit()
            SetLoadingKatasterFields(False)
        Catch ex As Exception
            ' If the error came after BeginInit, the container is ended and the loading state
            ' reset before the message is shown. Earlier failures only show the message.
            If boolInitOpen Then
                WP_KatasterFields.EndInit()
                SetLoadingKatasterFields(False)
            End If
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
