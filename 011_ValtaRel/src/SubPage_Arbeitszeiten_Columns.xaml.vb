' Builds a checkable, draggable list from the non-numeric columns of the active planner grid's
' data table, and lets the user reorder the entries and toggle their visibility. Initialization
' fills the list, and loading attaches a search helper to it. Saving writes the panel's children,
' in their current order, as one "Title=flag" string under "Planer_Spaltenreihenfolge", then
' unlocks the screen and refreshes the grid. Reset deletes that stored value, refreshes the grid
' and rebuilds the list, so the order of SP_Columns' children is the order that gets persisted.
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base

Public Class SubPage_Arbeitszeiten_Columns
    ''' <summary>
    ''' Created on page load and unloaded and cleared on page unload.
    ''' </summary>
    Dim clsSearch As clsSearch_UCElementsAssigned
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        LoadElements()
    End Sub
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' The first child of UC_Search's content must be a TextBox, or the CType cast throws.
        clsSearch = New clsSearch_UCElementsAssigned(CType(UC_Search.Content.children(0), TextBox), SP_Columns)
    End Sub
    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(clsSearch) Then
            clsSearch.Unload()
            clsSearch = Nothing
        End If
    End Sub


    Private Sub LoadElements()
        SP_Columns.Children.Clear()
        ' Clears the search text before the list is rebuilt.
        UC_Search.Content.children(0).text = ""
        Dim UCPlaner As UC_PlanerGrid
        UCPlaner = DicMainPages(lngActDBObjectID).GetUC_Planer
        Dim dtplanerdata As DataTable
        Dim dicColumnsVisibile As Dictionary(Of String, Boolean)
        dtplanerdata = UCPlaner.Planer_DT_Grid
        dicColumnsVisibile = UCPlaner.GetDicSpalten

        For index = 0 To dtplanerdata.Columns.Count - 1

            ' Columns whose names are numeric, such as "12", get no entry, so they are neither
            ' shown nor saved.
            If Not IsNumeric(dtplanerdata.Columns(index).ColumnName) Then
                Dim uc = New UC_ElementAssigned
                ' Newlines become underscores so the title matches the key in the visibility
                ' dictionary and in the saved string; for example, "Soll", newline, "Std" becomes
                ' "Soll_Std".
                uc.UC_Title = Replace(dtplanerdata.Columns(index).ColumnName, Environment.NewLine, "_")
                uc.UC_ElementBackground = clsThememanager.Default_Blue
                uc.UC_IsCheckBoxVisibility = Visibility.Visible
                uc.Margin = New Thickness(0, 0, 0, 5)
                uc.UC_ShowMouseOverEffect = True
                uc.UC_SortingImageVisibility = Visibility.Visible
                SP_Columns.Children.Add(uc)

                ' A disabled WPF element receives no mouse events, so the "Name" entry cannot be
                ' dragged or toggled, though it is still saved.
                If dtplanerdata.Columns(index).ColumnName = "Name" Then
                    uc.Opacity = 0.5
                    uc.IsEnabled = False
                End If

                ' These entries stay in the panel with zero height, so they keep their place and
                ' checked state in the saved string.
                If dtplanerdata.Columns(index).ColumnName = "Year" Or dtplanerdata.Columns(index).ColumnName = "ClientID" Or dtplanerdata.Columns(index).ColumnName = "PersNr" Then
                    uc.Visibility = Visibility.Hidden
                    uc.Margin = New Thickness(0)
                    uc.Height = 0
                End If


                ' The dictionary lookup throws if a title has no key; the box is unchecked only
                ' when the stored value is False.
                If dicColumnsVisibile(Replace(dtplanerdata.Columns(index).ColumnName, Environment.NewLine, "_").ToString) = False Then
                    uc.UC_IsChecked = False
                End If

                ' Both handlers pass the page to the shared reorder helpers.
                AddHandler uc.MouseDown, AddressOf MenuItem_MouseDown
                AddHandler uc.MouseMove, AddressOf MenuItem_MouseMove
            End If

        Next

    End Sub

    Private Sub MenuItem_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    Private Sub MenuItem_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Panel_ReorderDrag(sender, e, Me)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub SaveData()
        Dim EntityName As String = ""

        Dim UCPlaner As UC_PlanerGrid
        UCPlaner = DicMainPages(lngActDBObjectID).GetUC_Planer
        EntityName = ""

        ' Walks the children in visual order, which dragging has set, including hidden and
        ' disabled entries.
        For index = 0 To SP_Columns.Children.Count - 1
            Dim nextcolumn = CType(SP_Columns.Children.Item(index), UC_ElementAssigned)
            Dim intisvisible As Byte = 0
            If nextcolumn.UC_IsChecked Then
                intisvisible = 1
            End If
            ' With A checked and B unchecked, this builds "A=1|B=0|".
            EntityName = EntityName & nextcolumn.UC_Title & "=" & intisvisible & "|"
        Next
        ' Drops the trailing pipe; with no children, Left gets length -1 and raises an
        ' ArgumentException.
        EntityName = Left(EntityName, Len(EntityName) - 1)

        UpdateFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", "FieldValue", EntityName, False, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1))
        ' Switches to the sibling page URI by replacing "_Columns" with "_Settings" in the current
        ' source.
        SwitchLockScreen(strActModul, Replace(NavigationService.Source.ToString, "_Columns", "_Settings"), False)
        UCPlaner.RefreshGrid()

    End Sub

    ''' <summary>
    ''' Discards unsaved changes by rebuilding the list from the grid's current table and visibility
    ''' dictionary.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        LoadElements()
        SwitchLockScreen(strActModul, Replace(NavigationService.Source.ToString, "_Columns", "_Settings"), False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)

        ' The dropped item's Background is set late-bound; the brush fades from white to light
        ' blue over 0.4 s and back, 0.8 s in all.
        Dim droppedElement As Object = e.Data.GetData("ReOrderData")
        Dim TimeinSeconds As Double = 0.4
        Dim dynamicGreen As New SolidColorBrush()
        Dim colorAnimationGreen As New ColorAnimation() With {
        .Duration = New Duration(TimeSpan.FromSeconds(TimeinSeconds)),
        .AutoReverse = True,
        .From = clsThememanager.Color_White,
        .To = clsThememanager.Color_Default_Blue_Light3
        }

        dynamicGreen.BeginAnimation(SolidColorBrush.ColorProperty, colorAnimationGreen)
        droppedElement.Background = dynamicGreen


    End Sub

    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub

    Private Async Sub btnReset_Click(sender As Object, e As RoutedEventArgs)
        Dim ShowMBResult As Boolean
        ShowMBResult = Await ShowMessageBox(CurrentWindow, "Spalten zurücksetzen", "Möchten Sie die Spalten wirklich zurücksetzen?", "Ja", "Nein", "", "", 0)
        ' Continues only when the dialog returns True.
        If ShowMBResult Then
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            Using sqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                DeleteFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", sqlConnection)
            End Using
            ' The grid is refreshed before LoadElements so the list is rebuilt from the reset
            ' columns.
            Dim uc As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
            uc.RefreshGrid()
            LoadElements()
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End If
    End Sub

End Class
