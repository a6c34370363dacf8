' Lets the user choose which planner grid columns are shown and in what order. LoadElements builds
' one checkable, draggable element per non-numeric column of the planner grid's DataTable. The
' shared panel drag helpers reorder them. SaveData writes the panel order and check states as a
' single string under "Planer_Spaltenreihenfolge" for the current client, user and DB object, then
' refreshes the grid. Reset deletes that stored value, refreshes the grid and rebuilds the list.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MahApps.Metro.Controls.Dialogs
Public Class SubPage_Rahmenarbeitszeiten_Columns

    Private TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for TxtSearch; a new instance replaces it on every keystroke.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer

    ''' <summary>
    ''' Created on Initialized and recreated on Loaded when Unloaded has released it, so each page
    ''' load has exactly one active search helper.
    ''' </summary>
    Private clsSearch As clsSearch_UCElementsAssigned

#Region "Events"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        '--- Select first Tab
        MATC.SelectedIndex = 0

        LoadElements()

        ' The first child of UC_Search's content is used as the search text box, and SP_Columns is
        ' the panel it filters.
        clsSearch = New clsSearch_UCElementsAssigned(UC_Search.Content.children(0), SP_Columns)

    End Sub


    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        ' A page can be loaded again after Page_Unloaded set clsSearch to Nothing, so it is
        ' rebuilt here.
        If IsNothing(clsSearch) Then clsSearch = New clsSearch_UCElementsAssigned(UC_Search.Content.children(0), SP_Columns)


    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)

        If IsNothing(clsSearch) = False Then
            clsSearch.Unload()
            clsSearch = Nothing
        End If

    End Sub

    Private Sub LoadElements()

        Dim dt As DataTable
        Dim uc As UC_PlanerGrid
        Dim uc_assigned As UC_ElementAssigned
        Dim dicSpalten As Dictionary(Of String, Boolean)

        SP_Columns.Children.Clear()

        ' Resets the search box text together with the rebuilt list.
        UC_Search.Content.children(0).text = ""

        uc = DicMainPages(lngActDBObjectID).GetUC_Planer
        dt = uc.Planer_DT_Grid

        dicSpalten = uc.GetDicSpalten

        For i = 0 To dt.Columns.Count - 1 Step 1

            ' Columns with numeric names are skipped, e.g. "15" is left out while "Name" is
            ' listed.
            If IsNumeric(dt.Columns(i).ColumnName) Then Continue For

            ' Line breaks in titles become "_", e.g. "Soll" + NewLine + "Std" gives "Soll_Std".
            ' This title is both the dicSpalten key and the name written by SaveData.
            uc_assigned = New UC_ElementAssigned With {.UC_Title = Replace(dt.Columns(i).ColumnName, Environment.NewLine, "_"), .UC_ElementBackground = clsThememanager.Default_Blue, .UC_IsCheckBoxVisibility = Visibility.Visible, .Margin = New Thickness(0, 0, 0, 5), .UC_ShowMouseOverEffect = True, .UC_SortingImageVisibility = Visibility.Visible}
            SP_Columns.Children.Add(uc_assigned)

            '--- Faded and disable "Name"
            If dt.Columns(i).ColumnName = "Name" Then
                uc_assigned.Opacity = 0.5
                uc_assigned.IsEnabled = False
            End If
            '--- Hide "Year", "ClientID" and "PersNr"
            If dt.Columns(i).ColumnName = "Year" Or dt.Columns(i).ColumnName = "ClientID" Or dt.Columns(i).ColumnName = "PersNr" Then
                ' Hidden columns stay in the panel so SaveData still writes them; zero height and
                ' margin keep them from taking space.
                uc_assigned.Visibility = Visibility.Collapsed
                uc_assigned.Margin = New Thickness(0)
                uc_assigned.Height = 0

            End If

            ' Only an explicit False in dicSpalten unchecks an element; otherwise the element
            ' keeps its default check state.
            If dicSpalten(Replace(dt.Columns(i).ColumnName, Environment.NewLine, "_").ToString()) = False Then
                uc_assigned.UC_IsChecked = False
            End If
            ' Both handlers forward to the shared reorder helpers, passing this page.
            AddHandler uc_assigned.MouseDown, AddressOf MenuItem_MouseDown
            AddHandler uc_assigned.MouseMove, AddressOf MenuItem_MouseMove

        Next

    End Sub

    Private Sub MenuItem_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Panel_ReorderDrag(sender, e, Me)

    End Sub
    Private Sub MenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    ''' <summary>
    ''' Walks SP_Columns in its current visual order, so the string records order as well as
    ''' visibility. For example, "Name" checked followed by "Ort" unchecked gives "Name=1|Ort=0".
    ''' </summary>
    Private Sub SaveData()
        Dim strWerte As String = ""

        Dim uc As UC_PlanerGrid

        uc = DicMainPages(lngActDBObjectID).GetUC_Planer

        strWerte = "" '--- Init

        For i = 0 To SP_Columns.Children.Count - 1 Step 1
            Dim uc_Assigned As UC_ElementAssigned = SP_Columns.Children(i)

            Dim bool As Byte = 0
            If uc_Assigned.UC_IsChecked = True Then bool = 1

            strWerte &= uc_Assigned.UC_Title & "=" & bool & "|"

        Next i

        ' Drops the trailing "|" left by the loop.
        strWerte = Left(strWerte, Len(strWerte) - 1)

        Call cyneren.base.Functions.UpdateFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", "FieldValue", strWerte, False, cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1))

        '--- Close Page
        SwitchLockScreen(strActModul, Replace(Me.NavigationService.Source.ToString(), "_Columns", "_Settings"), False)

        ' The grid is refreshed only after the new value has been stored.
        uc.RefreshGrid()

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        ' Rebuilds the list from the grid's current state, discarding unsaved reordering and check
        ' changes.
        LoadElements()

        '--- Close Page
        SwitchLockScreen(strActModul, Replace(Me.NavigationService.Source.ToString(), "_Columns", "_Settings"), False)

    End Sub

#End Region


    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub


    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Each keystroke stops the pending timer. Empty text searches on the next tick with zero
        ' interval; other text waits one second after the last keystroke.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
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

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping here makes each timer run Search only once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then

            For Each Child As UC_ElementAssigned In SP_Columns.Children

                ' Case-insensitive substring match on either the title or the subtitle.
                If InStr(Child.UC_Title.ToLower, TxtSearch.Text.ToLower()) > 0 Or InStr(Child.UC_SubTitle.ToLower(), TxtSearch.Text.ToLower()) > 0 Then
                    Child.Visibility = Visibility.Visible
                Else
                    Child.Visibility = Visibility.Collapsed
                End If

            Next

        End If
    End Sub

    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)

        Panel_Drop(sender, e, Me)

        '--- Color drop

        Dim ucDrop As Object = e.Data.GetData("ReOrderData")

        Dim colorBound As Double = 0.4

        Dim AnimatedColor As New SolidColorBrush
        ' Fades from white to light blue in 0.4 s, then AutoReverse brings it back, for 0.8 s in
        ' total.
        Dim strBoundColorList As New ColorAnimation With {.Duration = New Duration(TimeSpan.FromSeconds(colorBound)), .AutoReverse = True, .From = clsThememanager.Color_White, .To = clsThememanager.Color_Default_Blue_Light3}
        AnimatedColor.BeginAnimation(SolidColorBrush.ColorProperty, strBoundColorList)
        ucDrop.Background = AnimatedColor

    End Sub

    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub

    Private Async Sub btnReset_Click(sender As Object, e As RoutedEventArgs)
        ' Reset runs only after the user confirms the dialog.
        If Await ShowMessageBox(CurrentWindow, "Spalten zurücksetzen", "Möchten Sie die Spalten wirklich zurücksetzen?", "Ja", "Nein", "", "", 0) = True Then
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            Using DBConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Removing the stored value, then refreshing the grid and calling LoadElements,
                ' rebuilds the list from whatever GetDicSpalten returns without that setting.
                Call cyneren.base.Functions.DeleteFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", DBConn)
            End Using


            Dim uc_planer As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer()
            uc_planer.RefreshGrid()

            Me.LoadElements()
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End If
    End Sub

End Class
