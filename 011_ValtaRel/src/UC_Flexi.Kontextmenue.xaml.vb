' Builds and refreshes the right-click menu of the grid DGMain, and resets its filtering.
' CreateContextMenu reads the configured entries from a SQLite table, filters them by source,
' admin mode and grid status, and nests them by parent ID. It stores the result in
' FlexiContextMenu. On every right click, DGRightClick reattaches that menu and rebuilds two items
' for the clicked cell: a select-all entry and a filter submenu fitted to the column's type and
' the cell's text. Sort and filter items carry a pipe-joined Tag "column|operation|value" for
' RunContextMenuFilter. The user's saved filters are read from SQL Server once and cached until
' OpenFlexiFilter clears the cache.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports cyneren.base
Imports Syncfusion

Partial Public Class UC_Flexi
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' rechts Mousebutton über einem Feld einer Flexi-Datagrid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DGRightClick(sender As Object, e As MouseButtonEventArgs)

        ' FlexiContextMenu is only assigned at the end of CreateContextMenu, so a right click
        ' before that changes nothing.
        If IsNothing(FlexiContextMenu) = True Then Exit Sub

        ' An empty grid shows no menu. The entries loaded by CreateContextMenu are kept and the
        ' menu is attached again once rows are present.
        If DGMain.Items.Count = 0 Then
            DGMain.ContextMenu = Nothing
            Exit Sub
        End If
        ' Reattaching here restores the menu after the grid was empty and DGMain.ContextMenu was
        ' cleared.
        DGMain.ContextMenu = FlexiContextMenu

        ' GetColName:
        Dim CellCaption As TextBlock
        Dim FlexiCell As DataGridCell

        ' The original source depends on where inside the cell the click landed. It can be a Grid
        ' whose first child is a ContentPresenter holding the TextBlock, the TextBlock itself, or
        ' the DataGridCell.
        Select Case e.OriginalSource.GetType.Name
            Case "Grid"
                Try
                    ' If the visual structure differs, a cast throws and the method exits. The
                    ' menu is already attached by then, so it still opens with the entries left
                    ' from the previous click.
                    CellCaption = CType(CType(e.OriginalSource, Grid).Children(0), ContentPresenter).Content
                    FlexiCell = CType(CellCaption.Parent, DataGridCell)
                Catch ex As Exception

                    Exit Sub
                End Try
            Case "TextBlock"
                CellCaption = CType(e.OriginalSource, TextBlock)
                ' A TextBlock outside a cell, such as in a column header, has no DataGridCell
                ' parent and ends here.
                FlexiCell = TryCast(CellCaption.Parent, DataGridCell)
                If FlexiCell Is Nothing Then Exit Sub
            Case Else
                Try
                    CellCaption = CType(CType(e.OriginalSource, DataGridCell).Content, TextBlock)
                    FlexiCell = CType(CellCaption.Parent, DataGridCell)
                Catch ex As Exception
                    Exit Sub
                End Try

        End Select

        ' These headers name the items this method appends on every click. Removing them first
        ' stops the menu from gaining another copy per click. Removal matches by header text, so
        ' the headers set below must stay identical to these strings.
        Dim arrMenuItem() As String = {"Filterfunktionen", "Alles selektieren (Strg+A)"}


        ' The loop runs backwards so RemoveAt does not shift indices that are still to be visited.
        For a = FlexiContextMenu.Items.Count - 1 To 0 Step -1

            Dim Item = TryCast(FlexiContextMenu.Items(a), MenuItem)
            If Item IsNot Nothing AndAlso arrMenuItem.Contains(Convert.ToString(Item.Header)) Then
                FlexiContextMenu.Items.RemoveAt(a)
            End If
        Next

        ' The separator between configured and dynamic entries is added only once. After the
        ' dynamic items are removed, it is still the last item on later clicks and is reused.
        If FlexiContextMenu.Items.Count > 0 Then
            If FlexiContextMenu.Items(FlexiContextMenu.Items.Count - 1).GetType.Name <> "Separator" Then
                Dim SepExtF As New Separator
                SepExtF.Template = CType(Application.Current.FindResource("VsMenuSep"), ControlTemplate)
                FlexiContextMenu.Items.Add(SepExtF)
            End If
        End If


        Dim myMenuItemSelect As New MenuItem

        myMenuItemSelect.Header = "Alles selektieren (Strg+A)"
        myMenuItemSelect.Icon = "Medien\ContextMenu\select_all_32px.png"
        myMenuItemSelect.Tag = "SelectAll"
        myMenuItemSelect.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)

        ' Add Handler to Flexi
        Dim Item2 As New ClsDynamicContextMenu
        ' The lambda captures the ClsDynamicContextMenu instance created for this click.
        AddHandler myMenuItemSelect.Click, Sub(s, ev) Item2.fctSelectAllFlexiRows()
        FlexiContextMenu.Items.Add(myMenuItemSelect)

        Dim myMenuItemFilter As New MenuItem
        myMenuItemFilter.Header = "Filterfunktionen"

        myMenuItemFilter.Tag = "Filterfunktionen"
        myMenuItemFilter.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        FlexiContextMenu.Items.Add(myMenuItemFilter)
        Dim strColCaption As String = ""
        Dim strColType As String = ""
        Dim strColName As String = ""

        ' The column is found by comparing each setting's ColumnName with the clicked column's
        ' header. With no match, caption, type and name stay empty. The sort headers then read
        ' "nach ''", and no operator list is chosen below.
        For a = 0 To lstClsColSettings.Count - 1
            If lstClsColSettings(a).ColumnName = FlexiCell.Column.Header Then
                strColCaption = lstClsColSettings(a).ColumnCaption
                strColType = lstClsColSettings(a).ColumnType
                strColName = lstClsColSettings(a).ColumnName
                Exit For
            End If
        Next

        Dim smi As MenuItem

        smi = New MenuItem
        smi.Header = "⮝ nach '" & strColCaption & "' aufsteigend sortieren"
        ' Sort items leave the value part of the Tag empty, because sorting needs only the column
        ' and the direction.
        smi.Tag = strColName & "|" & "aufsteigend sortieren" & "|" & ""
        smi.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        AddHandler smi.Click, AddressOf RunContextMenuFilter
        myMenuItemFilter.Items.Add(smi)

        smi = New MenuItem
        smi.Header = "⮟ nach '" & strColCaption & "' absteigend sortieren"
        smi.Tag = strColName & "|" & "absteigend sortieren" & "|" & ""
        smi.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        AddHandler smi.Click, AddressOf RunContextMenuFilter
        myMenuItemFilter.Items.Add(smi)

        Dim strFilterOperators As List(Of String) = Nothing

        ' "Ja/Nein" and any unlisted type leave the list Nothing. The submenu then holds only the
        ' sort items, the separator and the fixed filter entries.
        Select Case strColType
            Case "Text"
                strFilterOperators = New List(Of String) From {"ist gleich", "ist ungleich", "enthält", "enthält nicht", "leer", "nicht leer"}

            Case "Zahl"
                strFilterOperators = New List(Of String) From {"ist gleich", "ist ungleich", "enthält", "enthält nicht", "kleiner oder gleich", "größer oder gleich", "kleiner als", "größer als", "leer", "nicht leer"}

            Case "Datum"
                strFilterOperators = New List(Of String) From {"ist gleich",
                                                               "ist ungleich",
                                                               "enthält",
                                                               "enthält nicht",
                                                               "kleiner oder gleich",
                                                               "größer oder gleich",
                                                               "kleiner als",
                                                               "größer als",
                                                               "Morgen...",
                                                               "Heute...",
                                                               "Gestern...",
                                                               "Nächste Woche...",
                                                               "Diese Woche...",
                                                               "Letzte Woche...",
                                                               "Nächster Monat...",
                                                               "Dieser Monat...",
                                                               "Letzter Monat...",
                                                               "Dieses Jahr...",
                                                               "Letztes Jahr...",
                                                               "leer",
                                                               "nicht leer",
                                                               "Zeitraum wählen"}

            Case "Zeit"
                strFilterOperators = New List(Of String) From {"ist gleich", "ist ungleich", "kleiner oder gleich", "größer oder gleich", "kleiner als", "größer als"}

            Case "Ja/Nein"
                ' no filter

        End Select

        If IsNothing(strFilterOperators) = False Then
            For a = 0 To strFilterOperators.Count - 1
                Dim smi2 As New MenuItem


                ' Every operator carries the clicked cell's displayed text as its comparison
                ' value, even "leer" and "nicht leer", whose headers omit it. Example: cell text
                ' 42 in a numeric column "Betrag" with "größer als" gives Tag "Betrag|größer
                ' als|42" and header "größer als '42'".
                smi2.Tag = strColName & "|" & strFilterOperators(a) & "|" & CellCaption.Text

                smi2.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
                smi = smi2
                ' For date columns, the value is shown only for operators containing "gleich",
                ' "enthält" or "als". That covers the comparison operators. Relative periods such
                ' as "Heute...", "Zeitraum wählen", "leer" and "nicht leer" show just their name.
                If strColType <> "Datum" Then
                    If strFilterOperators(a) = "leer" Or strFilterOperators(a) = "nicht leer" Then
                        smi.Header = strFilterOperators(a) & ""
                    Else

                        smi.Header = strFilterOperators(a) & " '" & CellCaption.Text & "'"
                    End If

                Else
                    If InStr(strFilterOperators(a), "gleich") > 0 Or InStr(strFilterOperators(a), "enthält") > 0 _
                        Or InStr(strFilterOperators(a), "als") > 0 Then
                        smi.Header = strFilterOperators(a) & " '" & CellCaption.Text & "'"

                    Else
                        smi.Header = strFilterOperators(a)
                    End If

                End If
                AddHandler smi.Click, AddressOf RunContextMenuFilter
                myMenuItemFilter.Items.Add(smi)
            Next
        End If
        Dim mySepF As New Separator
        mySepF.Template = CType(Application.Current.FindResource("VsMenuSep"), ControlTemplate)

        myMenuItemFilter.Items.Add(mySepF)

        myMenuItemFilter.Icon = "Medien\Icons\filter_gray_24px.png"

        Dim smiONWN As MenuItem


        ''MAIN SUBMENU
        smiONWN = New MenuItem
        ' The "Eigene Filter" entry has no click handler; only its children apply a filter.
        smiONWN.Header = "Eigene Filter"
        smiONWN.Tag = "Filter zurücksetzen"
        smiONWN.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        smiONWN.Icon = "Medien\Icons\filterown_gray_24px.png"

        myMenuItemFilter.Items.Add(smiONWN)

        ''susbmenu for every datafilter for this modul from the current user
        Dim smC              As MenuItem
        ' Each saved filter becomes a child whose header is the filter name. Its Tag is
        ' "FilterComplete|SortString", which ApplyOwnFilter receives. The list comes from the
        ' cache, so rebuilding the menu on each click does not query the database again.
        For Each row In GetOwnFilterRows()
            smC =            New MenuItem
            smC.Header =     row.Item1
            smC.Tag =        row.Item2
            smC.Template =   CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
            AddHandler smC.Click, AddressOf ApplyOwnFilter
            smiONWN.Items.Add(smC)
        Next

        smiONWN = New MenuItem
        smiONWN.Header = "Filtergenerator"
        smiONWN.Tag = "Filtergenerator"
        smiONWN.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        smiONWN.Icon = "Medien\Icons\filtergenerator_gray_24px.png"
        ' Opening the generator also clears the filter cache, so filters saved there show up on
        ' the next right click.
        AddHandler smiONWN.Click, AddressOf OpenFlexiFilter
        myMenuItemFilter.Items.Add(smiONWN)

        smiONWN = New MenuItem
        smiONWN.Header = "Filter zurücksetzen"
        smiONWN.Tag = "Filter zurücksetzen"
        smiONWN.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)
        smiONWN.Icon = "Medien\Icons\filterreset_gray_24px.png"
        AddHandler smiONWN.Click, AddressOf ResetContextMenuFilter
        myMenuItemFilter.Items.Add(smiONWN)


    End Sub

    ''' <summary>
    ''' The grid is rebound to a new DataView over DT, which drops the previous view's row filter.
    ''' strOwnRowFilter takes that new view's filter. The context-menu reset logic then runs without
    ''' a click, and all search field texts are emptied.
    ''' </summary>
    Public Sub ResetFilter()




        Dim dv = New DataView
        dv.Table = DT
        strOwnRowFilter = dv.RowFilter
        DGMain.ItemsSource = dv

        ResetContextMenuFilter(Nothing, Nothing)


        For a = 0 To lstSearchFields.Count - 1
            lstSearchFields(a).text = ""
        Next

    End Sub
    Private Sub OpenFlexi()



        ' Filtering is reset before ChangeSource runs, and afterwards every main search panel is
        ' painted in the default theme blue.
        ResetFilter()

        ChangeSource(Nothing, Nothing)

        For a = 0 To lstSPSearchMain.Count - 1
            lstSPSearchMain(a).Background = clsThememanager.Default_Blue
        Next

    End Sub
    Private Sub OpenDeletedObjects()


    End Sub
    Private Sub OpenFlexiFilter(sender As Object, e As RoutedEventArgs)

        ' Clearing the cache makes GetOwnFilterRows query again, so filters saved in the generator
        ' appear in the next menu.
        _ownFilterRowsCache = Nothing

        ' A click on a menu item starts with no active filter. Any other sender passes its Tag as
        ' the filter to load.
        If sender.GetType.Name = "MenuItem" Then
            strActFlexiFilter = ""
        Else
            strActFlexiFilter = sender.tag
        End If


        SwitchLockScreen("Filtergenerator", "/ValtaRel;component/Main/Pages/Page_FlexiFilter.xaml", True)

    End Sub

    ''' <summary>
    ''' Returns (filter name, "FilterComplete|SortString") pairs for the current module, user and
    ''' client. The first result, even an empty list, is kept in _ownFilterRowsCache and returned
    ''' until OpenFlexiFilter sets the cache to Nothing.
    ''' </summary>
    Private Function GetOwnFilterRows() As List(Of Tuple(Of String, String))

        If _ownFilterRowsCache IsNot Nothing Then Return _ownFilterRowsCache

        Dim ownFilterRows As New List(Of Tuple(Of String, String))

        ' GROUP BY over all selected columns collapses duplicate rows, and ORDER BY lists the
        ' filters alphabetically by name.
        Dim ssql As String = "SELECT Filtername, FilterComplete, SortString FROM tblFlexiFilter
        WHERE Modul=@Modulname AND UserID=@UserID AND ClientID=@ClientID 
        GROUP BY Filtername, FilterComplete, SortString ORDER BY Filtername"
        Using SQLConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand = New SqlCommand(ssql, SQLConnection)

                ' In the "Flexi" module, filters are stored under the specific flexi module name
                ' rather than the generic one.
                If strActModul = "Flexi" Then
                    SQLCommand.Parameters.AddWithValue("@Modulname", strActFlexiModul)
                Else
                    SQLCommand.Parameters.AddWithValue("@Modulname", strActModul)
                End If

                SQLCommand.Parameters.AddWithValue("@UserID", lngActUserID)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using Reader = SQLCommand.ExecuteReader
                    Do While Reader.Read
                        ownFilterRows.Add(
                            Tuple.Create(Convert.ToString(Reader.GetValue(0)),
                                         Convert.ToString(Reader.GetValue(1)) & "|" & Convert.ToString(Reader.GetValue(2))))
                    Loop
                End Using
            End Using
        End Using

        _ownFilterRowsCache = ownFilterRows
        Return _ownFilterRowsCache
    End Function

    ''' <summary>
    ''' Builds the configured menu from tblFlexiContextMenu rows ordered by MenuPosition. Rows with
    ''' MenuParentID 0 go directly into the menu. Any other row is attached under an item already
    ''' created with that ID. Afterwards, Kataster modules get extra entries, stray separators are
    ''' removed, and the menu is assigned to the grid and kept in FlexiContextMenu.
    ''' </summary>
    Private Sub CreateContextMenu()
        Dim ssql As String

        Dim objContextMenu As New ContextMenu
        Dim listLevel1Items As New List(Of MenuItem)
        Dim listLevel2Items As New List(Of MenuItem)
        Dim menuLevel1Item As MenuItem = Nothing

        objContextMenu.Template = CType(Application.Current.FindResource("Template_ContextMenu"), ControlTemplate)

        ' The menu is scaled uniformly by the current zoom value.
        Dim ttf As ScaleTransform = TryCast(objContextMenu.LayoutTransform, ScaleTransform)
        If ttf Is Nothing Then
            ttf = New ScaleTransform(dblActZoomValue, dblActZoomValue)
            objContextMenu.LayoutTransform = ttf
        End If

        ssql = "SELECT FlexiContextMenuID, MenuName, [Function], Separator, MenuPosition, MenuParentID, Icon, DBObjectID, OnlyAdminMode, ShowWhenDeletedSource, ShowWhenFlexiSource, ShowWhenFlexiZusatzSource, ShowWhenMerkliste, CheckModulAccess FROM tblFlexiContextMenu"

        ' Outside admin mode, rows flagged OnlyAdminMode are excluded. Ordering by MenuPosition
        ' also decides nesting: a child read before its parent finds no parent and is dropped.
        If boolAdminMode Then
            ssql = ssql & " WHERE (FlexiSourceID = @SourceID)"
        Else
            ssql = ssql & " WHERE (FlexiSourceID = @SourceID) AND OnlyAdminMode = 0"
        End If
        ssql = ssql & " ORDER BY MenuPosition"

        Using SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using SQLiteCommand As New System.Data.SQLite.SQLiteCommand(ssql, SQLiteConnection)

                SQLiteCommand.Parameters.AddWithValue("@SourceID", lngActSourceID)

                Using Reader = SQLiteCommand.ExecuteReader

                    Do While Reader.Read

                        ' The grid status decides which visibility flag a row needs. Status 1
                        ' needs ShowWhenDeletedSource, 0 needs ShowWhenFlexiSource, and 2 needs
                        ' ShowWhenMerkliste. An additional source (lngActSourceZusatzID > 0) also
                        ' needs ShowWhenFlexiZusatzSource. Failing any of these skips the row.
                        If FlexiStatus = 1 AndAlso Reader.Item("ShowWhenDeletedSource") = 0 Then Continue Do
                        If FlexiStatus = 0 AndAlso Reader.Item("ShowWhenFlexiSource") = 0 Then Continue Do
                        If lngActSourceZusatzID > 0 AndAlso Reader.Item("ShowWhenFlexiZusatzSource") = 0 Then Continue Do
                        If FlexiStatus = 2 AndAlso Reader.Item("ShowWhenMerkliste") = 0 Then Continue Do

                        Dim lngDBObjectID As Long = Nz(Reader.Item("DBObjectID"), Nothing)

                        ' Module access is checked only when the row links to a database object
                        ' and its CheckModulAccess flag is set.
                        If lngDBObjectID > 0 AndAlso CBool(Reader.Item("CheckModulAccess")) AndAlso
                            CheckIsModulAccess(lngDBObjectID) = False Then Continue Do

                        menuLevel1Item = Nothing
                        Dim lngFlexiContextMenuID As Long = Nz(Reader.Item("FlexiContextMenuID"), Nothing)
                        Dim strMenuName As String = Nz(Reader.Item("MenuName"), Nothing)
                        Dim strFunction As String = Nz(Reader.Item("Function"), Nothing)
                        Dim boolSeparator As Boolean = Reader.Item("Separator")
                        Dim lngMenuPosition As Long = Nz(Reader.Item("MenuPosition"), Nothing)
                        Dim lngMenuParentID As Long = Nz(Reader.Item("MenuParentID"), Nothing)
                        Dim strIcon As String = Convert.ToString(Nz(Reader.Item("Icon"), "")).Replace(Chr(34), "")

                        ' The Tag packs the row's fields pipe-joined, with the menu ID first.
                        ' Example: ID 7, position 3, no icon and object 0 give
                        ' "7|name|function|False|3||0". The parent lookup below reads only field
                        ' 0, so a "|" inside a name does not affect it.
                        Dim strMenuID As String = CStr(lngFlexiContextMenuID) & "|" & strMenuName & "|" & strFunction & "|" & boolSeparator &
                            "|" & lngMenuPosition & "|" & strIcon & "|" & lngDBObjectID

                        'Hauptmenüpunkt ist kein Parent-Menü
                        If lngMenuParentID = 0 Then

                            menuLevel1Item = New MenuItem

                            menuLevel1Item.Header = strMenuName
                            menuLevel1Item.Tag = strMenuID
                            menuLevel1Item.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)

                            If Len(strIcon) > 0 Then
                                menuLevel1Item.Icon = strIcon
                            End If

                            AddHandler menuLevel1Item.Click, AddressOf CtmMain_OpenContext

                            objContextMenu.Items.Add(menuLevel1Item)

                            If boolSeparator Then
                                objContextMenu.Items.Add(New Separator With {
                                    .Template = CType(Application.Current.FindResource("VsMenuSep"), ControlTemplate)
                                    })
                            End If

                        Else

                            ' listLevel1Items receives every created item, nested ones included. A
                            ' row can therefore hang under any earlier item, giving deeper levels
                            ' than two.
                            For Each ParentMenu In listLevel1Items
                                If CLng(Split(ParentMenu.Tag.ToString, "|")(0)) = lngMenuParentID Then

                                    menuLevel1Item = New MenuItem
                                    menuLevel1Item.Header = strMenuName
                                    menuLevel1Item.Tag = strMenuID
                                    menuLevel1Item.Template = CType(Application.Current.FindResource("Template_ContextMenuSub"), ControlTemplate)

                                    If Len(strIcon) > 0 Then
                                        menuLevel1Item.Icon = strIcon
                                    End If

                                    AddHandler menuLevel1Item.Click, AddressOf CtmMain_OpenContext

                                    ' An item that gains children loses its own click action, so
                                    ' clicking it only opens its submenu.
                                    RemoveHandler ParentMenu.Click, AddressOf CtmMain_OpenContext

                                    ParentMenu.Items.Add(menuLevel1Item)
                                    listLevel2Items.Add(menuLevel1Item)

                                    ' Both branches leave the loop after the first matching
                                    ' parent. The separator flag only decides whether a separator
                                    ' follows the child.
                                    If boolSeparator = False Then
                                        Exit For
                                    Else
                                        ParentMenu.Items.Add(New Separator With {
                                            .Template = CType(Application.Current.FindResource("VsMenuSep"), ControlTemplate)
                                            })
                                    End If
                                    Exit For
                                End If
                            Next

                        End If

                        ' Rows whose parent was not found leave menuLevel1Item Nothing, so they
                        ' neither appear nor become parents.
                        If IsNothing(menuLevel1Item) = False Then listLevel1Items.Add(menuLevel1Item)
                    Loop
                End Using
            End Using
        End Using

        If listLevel2Items.Count > 0 Then
            ' Only the child item created last has its margin set to zero.
            listLevel2Items(listLevel2Items.Count - 1).Margin = New Thickness(0)
        End If

        ' Modules whose name starts with "Kataster-" get their special entries before cleanup, so
        ' separators around them are tidied as well.
        If Left(strActModul, 9) = "Kataster-" Then
            SetSpecialContextMenu_Kataster(objContextMenu)
        End If

        ' Skipped rows can leave separators at the edges or next to each other, so cleanup runs
        ' once everything is added.
        CleanupSeparators(objContextMenu.Items)

        DGMain.ContextMenu = objContextMenu
        ' The reference is kept so DGRightClick can detach the menu for an empty grid and attach
        ' it again later.
        FlexiContextMenu = objContextMenu
    End Sub

    ''' <summary>
    ''' Recurses into each submenu first, then removes a separator at the first or last position or
    ''' next to another separator. Walking backwards handles runs. Example: [A, S, S] removes the
    ''' last S, then the S that is now last, leaving [A]. [A, S, S, B] removes index 2, and the
    ''' remaining S sits between A and B and stays.
    ''' </summary>
    Private Sub CleanupSeparators(objItems As ItemCollection)
        For i = objItems.Count - 1 To 0 Step -1
            If TypeOf objItems(i) Is MenuItem Then
                CleanupSeparators(CType(objItems(i), MenuItem).Items)
            End If
            Dim remove_element As Boolean = False
            If TypeOf objItems(i) Is Separator Then
                If i = 0 OrElse
                    i = objItems.Count - 1 OrElse
                    TypeOf objItems(i - 1) Is Separator OrElse
                    TypeOf objItems(i + 1) Is Separator Then
                    remove_element = True
                End If
            End If
            If remove_element Then
                objItems.RemoveAt(i)
            End If
        Next
    End Sub
End Class
