' Builds the data grid's context menu from the tblFlexiContextMenu rows for the current source and
' dispatches clicks on its entries. Rows are filtered by admin mode, FlexiStatus, the
' supplementary source ID and module access. Each MenuItem carries its row as a pipe-joined Tag,
' which CtmMain_OpenContext later splits to either run a database object through MakeFunction or
' call a ClsDynamicContextMenu method by name through reflection. The search box handlers share
' TimerChangeSource and TimerChangeSourceSender with the timer's tick code, and GetFlexiIDValue
' reads the ID of the grid's selected row.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class UC_Flexi
    Inherits UserControl
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Menu rows arrive in MenuPosition order, and a child row can only attach to a parent already
    ''' created from an earlier row. Item is not reset between rows, so it keeps the last created
    ''' MenuItem from any earlier row.
    ''' </summary>
    Private Sub CreateContextMenu_OLD()

        Dim strSQL As String
        Dim CtmMain = New ContextMenu
        Dim itemList As New List(Of MenuItem)
        Dim itemListSubs As New List(Of MenuItem)
        Dim item As MenuItem = Nothing
        CtmMain.Template = CType(System.Windows.Application.Current.FindResource("Template_ContextMenu"), ControlTemplate)

        ' A freshly created ContextMenu has no ScaleTransform as its LayoutTransform, so the
        ' current zoom dblActZoomValue is applied equally on both axes.
        Dim ctmScale As ScaleTransform = TryCast(CtmMain.LayoutTransform, ScaleTransform)
        If ctmScale Is Nothing Then
            ctmScale = New ScaleTransform(dblActZoomValue, dblActZoomValue)
            CtmMain.LayoutTransform = ctmScale
        End If

        'Kontextmenü 
        strSQL = "SELECT FlexiContextMenuID, MenuName, [Function], Separator, MenuPosition, MenuParentID, Icon, DBObjectID, OnlyAdminMode, ShowWhenDeletedSource, ShowWhenFlexiSource, ShowWhenFlexiZusatzSource, ShowWhenMerkliste
        FROM tblFlexiContextMenu"
        ' Admin mode lists every entry for the source, while other users get only rows with
        ' OnlyAdminMode = 0.
        If boolAdminMode Then
            strSQL &= " WHERE (FlexiSourceID = @SourceID)"
        Else
            strSQL &= " WHERE (FlexiSourceID = @SourceID) AND OnlyAdminMode=0"
        End If
        strSQL &= " ORDER BY MenuPosition"

        Using conCyneren As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmdCyneren As SQLiteCommand = New SQLiteCommand(strSQL, conCyneren)
                cmdCyneren.Parameters.AddWithValue("@SourceID", lngActSourceID)
                Using rdCyneren As SQLiteDataReader = cmdCyneren.ExecuteReader
                    ' A row is skipped when the flag for the current state is 0:
                    ' ShowWhenDeletedSource for status 1, ShowWhenFlexiSource for status 0, and
                    ' ShowWhenFlexiZusatzSource whenever lngActSourceZusatzID > 0. Status 3 has no
                    ' flag of its own here.
                    While rdCyneren.Read
                        'PopUp kontrollieren 
                        If (FlexiStatus = 1 AndAlso rdCyneren("ShowWhenDeletedSource") = 0) _
                        OrElse (FlexiStatus = 0 AndAlso rdCyneren("ShowWhenFlexiSource") = 0) _
                        OrElse (lngActSourceZusatzID > 0 AndAlso rdCyneren("ShowWhenFlexiZusatzSource") = 0) Then Continue While
                        ' A row on the Merkliste, which is status 2, also needs ShowWhenMerkliste
                        ' to be set.
                        If (FlexiStatus = 2 AndAlso rdCyneren("ShowWhenMerkliste") = 0) Then Continue While

                        ' A null DBObjectID becomes 0 here, so only rows with a positive ID are
                        ' checked against module access.
                        Dim lngDBObjectID As Long = cyneren.base.Functions.Nz(rdCyneren("dbObjectid"), Nothing)
                        If lngDBObjectID > 0 Then
                            If Not CheckIsModulAccess(lngDBObjectID) Then Continue While
                        End If

                        ' The separator goes straight into the top level of the menu, before this
                        ' row's own item, even when the row is a child.
                        If rdCyneren("Separator") Then
                            CtmMain.Items.Add(New System.Windows.Controls.Separator() With {
                                .Template = CType(System.Windows.Application.Current.FindResource("VsMenuSep"), ControlTemplate)
                            })
                        End If
                        ' A child row is attached to the first created item whose Tag starts with
                        ' the parent's FlexiContextMenuID. If no such item exists yet, no new item
                        ' is made for this row.
                        If rdCyneren("MenuParentID") <> 0 Then
                            For i As Integer = 0 To itemList.Count - 1
                                If Split(itemList(i).Tag, "|")(0) = rdCyneren("MenuParentID") Then
                                    ' Tag fields are: 0 ID, 1 name, 2 function, 3 separator flag,
                                    ' 4 position, 5 icon, 6 DBObjectID. For example,
                                    ' "12|Export|OpenReport(Kunden)|False|3||0" has no icon and no
                                    ' DB object.
                                    item = New MenuItem() With {
                                        .Header = rdCyneren("MenuName"),
                                        .Tag = rdCyneren("FlexiContextMenuID") & "|" & rdCyneren("MenuName") & "|" _
                                             & rdCyneren("Function") & "|" & rdCyneren("Separator") & "|" _
                                             & rdCyneren("MenuPosition") & "|" & rdCyneren("Icon") & "|" _
                                             & lngDBObjectID,
                                        .Template = CType(System.Windows.Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
                                    }

                                    ' Quote characters are stripped from the icon field, and a
                                    ' non-empty result is set as the item's Icon content.
                                    Dim strIcon As String = Split(item.Tag, "|")(5).Replace("""", "")
                                    If Len(strIcon) > 0 Then
                                        item.Icon = strIcon
                                    End If

                                    AddHandler item.Click, AddressOf CtmMain_OpenContext

                                    ' Once the parent has children, its own click handler is
                                    ' removed, so clicking it no longer runs its function.
                                    RemoveHandler itemList(i).Click, AddressOf CtmMain_OpenContext
                                    itemList(i).Items.Add(item)
                                    ' Child items are collected so that the last one created can
                                    ' get a zero margin after the loop.
                                    itemListSubs.Add(item)
                                    Exit For
                                End If
                            Next
                        Else
                            item = New MenuItem() With {
                                .Header = rdCyneren("MenuName"),
                                .Tag = rdCyneren("FlexiContextMenuID") & "|" & rdCyneren("MenuName") & "|" _
                                        & rdCyneren("Function") & "|" & rdCyneren("Separator") & "|" _
                                        & rdCyneren("MenuPosition") & "|" & rdCyneren("Icon") & "|" _
                                        & lngDBObjectID,
                                .Template = CType(System.Windows.Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
                            }

                            Dim strIcon As String = Split(item.Tag, "|")(5).Replace("""", "")
                            If Len(strIcon) > 0 Then
                                item.Icon = strIcon
                            End If

                            AddHandler item.Click, AddressOf CtmMain_OpenContext
                            CtmMain.Items.Add(item)
                        End If
                        ' Every created item, child or top level, is recorded so that later rows
                        ' can use it as their parent, which allows deeper nesting.
                        If Not IsNothing(item) Then
                            itemList.Add(item)
                        Else
                            ' This branch is reached only while no item has been created yet, for
                            ' example when the first accepted row names a parent that has not been
                            ' read. That row is then placed at the top level.
                            item = New MenuItem() With {
                                .Header = rdCyneren("MenuName"),
                                .Tag = rdCyneren("FlexiContextMenuID") & "|" & rdCyneren("MenuName") & "|" _
                                    & rdCyneren("Function") & "|" & rdCyneren("Separator") & "|" _
                                    & rdCyneren("MenuPosition") & "|" & rdCyneren("Icon") & "|" _
                                    & lngDBObjectID,
                                .Template = CType(System.Windows.Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
                            }

                            Dim strIcon As String = Split(item.Tag, "|")(5).Replace("""", "")
                            If Len(strIcon) > 0 Then
                                item.Icon = strIcon
                            End If

                            AddHandler item.Click, AddressOf CtmMain_OpenContext
                            CtmMain.Items.Add(item)
                        End If
                    End While
                End Using
            End Using
        End Using

        ' Only the last child item created, across all submenus, loses its margin.
        If itemListSubs.Count > 0 Then itemListSubs(itemListSubs.Count - 1).Margin = New Thickness(0)

        'Special Kataster CTM
        If Left(strActModul, 9) = "Kataster-" Then SetSpecialContextMenu_Kataster(CtmMain)

        ' The finished menu is both shown on DGMain and kept in FlexiContextMenu.
        DGMain.ContextMenu = CtmMain
        FlexiContextMenu = CtmMain
    End Sub
    ''' <summary>
    ''' Swaps the wording of the activate/deactivate and show/hide entries to match the current
    ''' state. Status 0 or 3 gets "deaktivieren" and "anzeigen", and every other status gets
    ''' "aktivieren" and "ausblenden". Only top-level items are checked, and separators are passed
    ''' over by their type name.
    ''' </summary>
    Private Sub SetSpecialContextMenu_Kataster(CtmMain As ContextMenu)

        Select Case FlexiStatus
            Case 0, 3
                For i As Integer = 0 To CtmMain.Items.Count - 1
                    If CtmMain.Items(i).GetType.Name = "MenuItem" Then
                        If CtmMain.Items(i).header = "Datensatz aktivieren" Then
                            CtmMain.Items(i).header = "Datensatz deaktivieren"
                        End If
                        If CtmMain.Items(i).header = "deaktivierte Datensätze ausblenden" Then
                            CtmMain.Items(i).header = "deaktivierte Datensätze anzeigen"
                        End If
                    End If
                Next i
            Case Else
                For i As Integer = 0 To CtmMain.Items.Count - 1
                    If CtmMain.Items(i).GetType.Name = "MenuItem" Then
                        If CtmMain.Items(i).header = "Datensatz deaktivieren" Then
                            CtmMain.Items(i).header = "Datensatz aktivieren"
                        End If
                        If CtmMain.Items(i).header = "deaktivierte Datensätze anzeigen" Then
                            CtmMain.Items(i).header = "deaktivierte Datensätze ausblenden"
                        End If
                    End If
                Next i
        End Select

    End Sub
    Private Sub CtmMain_OpenContext(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The function name is field 2 of the Tag built in CreateContextMenu_OLD.
        Dim FunktionName As String = Split(CStr(sender.tag), "|")(2) 'FlexiContextMenu.Function
        Dim context As New ClsDynamicContextMenu
        Dim strFilter As String
        Dim tuple = context.GetType()
        ' Field 6 holds the DBObjectID. A positive ID takes priority over the function name and is
        ' run through MakeFunction.
        Dim lngDBOjectID As Long = Split(CType(sender.tag, String), "|")(6)

        If lngDBOjectID > 0 Then
            MakeFunction(lngDBOjectID, "")
            Exit Sub
        End If

        If InStr(FunktionName, "(") > 0 Then
            ' "OpenReport(Kunden)" gives strFilter "Kunden" and then FunktionName "OpenReport",
            ' the text before the first "(".
            strFilter = Replace(Right(FunktionName, Len(FunktionName) - InStr(FunktionName, "(")), ")", "")
            FunktionName = Trim(Left(FunktionName, InStr(FunktionName, "(") - 1))
        End If
        ' The method is looked up by name on ClsDynamicContextMenu, and an unknown name does
        ' nothing. strFilter stays Nothing when there are no parentheses, and Nothing & "" is an
        ' empty string, so the call then gets no arguments instead of one.
        Dim method = tuple.GetMethod(FunktionName)
        If Not IsNothing(method) Then
            If Len(strFilter & "") > 0 Then method.Invoke(context, {strFilter}) : Exit Sub
            method.Invoke(context, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' The checkbox's Tag is expected to hold an element with a Text property, which mirrors the
    ''' check state as a check mark or as empty text.
    ''' </summary>
    Private Sub SeachCheckbox_CheckChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ischecked = sender.ischecked

        If ischecked = True Then
            sender.tag.Text = "✔"
        ElseIf ischecked = False Then
            sender.tag.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Each keystroke stops and restarts the shared timer, so its tick runs only after typing
    ''' pauses, with the sender stored for the tick code. Non-empty text other than the check mark
    ''' waits TimerChangeSourceIntervall ticks, while empty text or the check mark set by
    ''' SeachCheckbox_CheckChanged fires with zero delay. A sender that is not a TextBox stops the
    ''' timer without restarting it.
    ''' </summary>
    Private Sub Seachbox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        If TimerChangeSourceIntervall = -8000000 Then Exit Sub
        TimerChangeSource.Stop()
        TimerChangeSourceSender = sender
        Dim tb As TextBox = TryCast(sender, TextBox)
        If Not tb Is Nothing Then
            If Len(tb.Text & "") > 0 AndAlso tb.Text <> "✔" Then
                TimerChangeSource.Interval = TimeSpan.FromTicks(TimerChangeSourceIntervall)
            Else
                TimerChangeSource.Interval = TimeSpan.Zero
            End If
            TimerChangeSource.Start()
        End If
    End Sub
    ''' <summary>
    ''' Returns "0" when nothing is selected, when the ID column is missing, or when any step
    ''' throws, for example when the selected item is not a DataRowView.
    ''' </summary>
    Private Function GetFlexiIDValue() As String
        Dim strFlexiIDValue As String = "0"
        If DGMain.SelectedItem Is Nothing Then Return strFlexiIDValue
        Try
            Dim dataView As DataRowView = CType(DGMain.SelectedItem, DataRowView)
            Dim dataTable As DataTable = dataView.DataView.Table
            Dim ridFieldName As String = DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField

            ' The comparison ignores case. When the first column is the table's ID field, column 0
            ' is read directly, and otherwise the ID column is looked up by name.
            If Not String.Equals(dataTable.Columns.Item(0).ColumnName, ridFieldName, StringComparison.OrdinalIgnoreCase) Then 'Is Kataster Page
                If dataTable.Columns.Contains(ridFieldName) Then 'check if coloumn name exists
                    strFlexiIDValue = dataView.Item(ridFieldName).ToString
                End If
            Else
                If dataTable.Columns.Count > 0 Then
                    strFlexiIDValue = dataView.Item(0).ToString
                End If
            End If
        Catch ex As Exception
            strFlexiIDValue = "0"
        End Try

        Return strFlexiIDValue
    End Function

End Class
