' Lets the user pick which planner grid columns are shown and in what order, then saves that
' choice. On initialization, SetColumns fills SP_Columns with one checkable entry per column of
' the active planner's DataTable, taking each entry's checked state from the grid's column
' dictionary. The drag handlers pass reordering to shared Panel_ helpers. btnSave_Click then walks
' SP_Columns in its current order, builds a title=flag string, stores it and refreshes the grid.
' Both SetColumns and btnSave_Click find the planner through DicMainPages keyed by
' lngActDBObjectID.
Imports cyneren.base
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports Cyneren
Imports System.Net.Mail
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports MahApps.Metro.Controls
Public Class SubPage_Zeiterfassung_Settings
    Dim ByteStatus As Byte = 1 '1 = normal edit  'X = editiert
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box; each keystroke throws it away and creates a new one.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetColumns() ' add all columns in stackpanel
        MTC.SelectedIndex = 0
        SetHandler()
    End Sub

    Private Sub SetColumns()
        SP_Columns.Children.Clear()
        Dim GridUC As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
        Dim PlanerGridDT As DataTable = GridUC.Planer_DT_Grid
        Dim DicColumns As Dictionary(Of String, Boolean) = GridUC.GetDicSpalten

        ' Entries are added in DataTable column order, so the list starts out matching the grid.
        For i = 0 To PlanerGridDT.Columns.Count - 1
            ' Columns whose names are numeric are not offered in the list at all.
            If IsNumeric(PlanerGridDT.Columns(i).ColumnName) = False Then
                Dim UC_EA As New UC_ElementAssigned With {
                    .UC_Title = Replace(PlanerGridDT.Columns(i).ColumnName, Environment.NewLine, "_"),
                    .UC_ElementBackground = Default_Blue,
                    .UC_IsCheckBoxVisibility = Visibility.Visible,
                    .Margin = New Thickness(0, 0, 0, 5),
                    .UC_ShowMouseOverEffect = True
                    }
                SP_Columns.Children.Add(UC_EA)
                ' The Name column stays in the list but is dimmed and disabled, so the user cannot
                ' interact with it.
                If PlanerGridDT.Columns(i).ColumnName = "Name" Then
                    UC_EA.Opacity = 0.5
                    UC_EA.IsEnabled = False
                End If
                ' These columns are collapsed to zero height rather than skipped, so they stay
                ' among the children and are still written out on save.
                If PlanerGridDT.Columns(i).ColumnName = "Year" Or PlanerGridDT.Columns(i).ColumnName = "ClientID" Or PlanerGridDT.Columns(i).ColumnName = "PersNr" Then
                    UC_EA.Visibility = Visibility.Hidden
                    UC_EA.Margin = New Thickness(0)
                    UC_EA.Height = 0
                End If
                ' Entries are only ever unchecked here; when the dictionary says True, the control
                ' keeps its own default state. A title missing from the dictionary makes the
                ' indexer throw.
                If DicColumns(Replace(PlanerGridDT.Columns(i).ColumnName, Environment.NewLine, "_").ToString) = False Then
                    UC_EA.UC_IsChecked = False
                End If
            End If
        Next
    End Sub
    '##############################################
    '################## Funktions ##################
    '##############################################
    'DragDrop
    Sub MenuItem_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Panel_ReorderDrag(sender, e, Me)
    End Sub

    Sub MenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    ''' <summary>
    ''' Leaves without saving and releases the lock screen for the current module page.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) 'Verhindert das der Focus verändert wird wenn man auf Page klickt
        ' On becoming visible again, the previously selected tab index is restored.
        If CBool(e.NewValue) Then
            MTC.SelectedIndex = byteOldIndex
        End If
    End Sub


    '======= Objekte Verschieben =======
    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)

        ' The dragged element is read back from the drag data. Its background flashes from white
        ' to light blue and back: 0.4 s each way because of AutoReverse, so 0.8 s in all.
        Dim Data = e.Data.GetData("ReOrderData")
        Dim Duration As Double = 0.4
        Dim Sbrush As New SolidColorBrush
        Dim animBorder As New ColorAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(Duration)),
            .AutoReverse = True,
            .From = Color_White,
            .To = Color_Default_Blue_Light3
            }
        Sbrush.BeginAnimation(SolidColorBrush.ColorProperty, animBorder)
        Data.Background = Sbrush
    End Sub


    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub
    '#########################################################
    ' Textbox search field
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Typing restarts the wait. Empty text searches on the next dispatcher pass (zero
        ' interval); any other text searches one second after the last keystroke.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each debounce run the search just once.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()

    End Sub

    Private Sub SetHandler()
    End Sub
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ShowLoading_Page(True, brdLoading)
        Dim ColString As String = ""
        Dim GridUC As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
        ColString = ""
        For i = 0 To SP_Columns.Children.Count - 1
            ' Every child is cast directly, relying on SetColumns having added only
            ' UC_ElementAssigned controls.
            Dim UC = DirectCast(SP_Columns.Children(i), UC_ElementAssigned)
            Dim checked As Byte = 0
            If UC.UC_IsChecked = True Then checked = 1
            ' For example, Name checked and Year unchecked give "Name=1|Year=0|".
            ColString += UC.UC_Title & "=" & checked & "|"
        Next
        ' Drops the trailing separator, so "Name=1|Year=0|" becomes "Name=1|Year=0".
        ColString = Left(ColString, Len(ColString) - 1)
        ' Stored for the active client, user and DB object over a freshly created SQL connection.
        UpdateFieldValue(0, "Planer_Spaltenreihenfolge", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", "FieldValue", ColString, False, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1))
        GridUC.RefreshGrid()
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)
    End Sub
End Class
