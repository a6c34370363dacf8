' Shows the segments of one tour as a vertical list of bordered rows that the user can reorder by
' dragging, then writes the new order back to the database. Grid_Page_Initialized wires a
' debounced search box and calls LoadTour, which builds one Border per tblWDTourenStrecken row,
' ordered by Sorting. Drag moves are passed to the shared Panel_* handlers. A drop enables
' btnWeiter, which marks unsaved changes. SaveGrid then stores each row's position, and Abort
' offers to save when btnWeiter is enabled.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports cyneren.base

''' <summary>
''' Interaction logic for SubPage_Tourenzuweisung_Sort.xaml
''' </summary>
Partial Public Class SubPage_Tourenzuweisung_Sort

    Private UC_FlexiAct As UC_Flexi
    Private lstColSettings As New List(Of String)
    ''' <summary>
    ''' Replaced with a new timer on every keystroke, so only the most recently created timer can
    ''' still be running.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Holds the same Borders as SP_Settings, in load order. Both are cleared together at the start
    ''' of LoadTour.
    ''' </summary>
    Private lstSearchBorders As New List(Of Border)

    Private Sub Grid_Page_Initialized(sender As Object, e As EventArgs)
        ' The search TextBox is expected to be the first child of UC_Search's content panel; that
        ' cast fails if the layout differs.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        LoadTour()
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the previous timer before replacing it means a quickly typed word triggers only
        ' one search, one second after the last key. Clearing the box triggers it on the next
        ' dispatcher tick.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopped on the first tick so the search runs once per edit rather than repeating every
        ' interval.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For i = 0 To lstSearchBorders.Count - 1
            Next
        End If
    End Sub

    Private Sub LoadTour()
        Dim i As Integer
        Dim strSQL As String
        Dim strTourName As String
        Dim newBorder As Border

        SP_Settings.Children.Clear()
        lstSearchBorders.Clear()

        ' Joins to tblWDTouren only to get TourName. Ordering by Sorting makes the list show the
        ' last saved order.
        strSQL = "SELECT tblWDTouren.TourName, tblWDTourenStrecken.TStreckID, tblWDTourenStrecken.Abschnitt, tblWDTourenStrecken.Einheit, tblWDTourenStrecken.TourID, tblWDTourenStrecken.Menge, tblWDTourenStrecken.AuftragserinnID, tblWDTourenStrecken.Sorting, tblWDTourenStrecken.Bemerkungen
        FROM tblWDTourenStrecken INNER JOIN tblWDTouren ON tblWDTourenStrecken.TourID = tblWDTouren.TourID
        WHERE (((tblWDTouren.TourID)=@TourID))
        ORDER BY tblWDTourenStrecken.Sorting"

        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using cmd = New SqlClient.SqlCommand(strSQL, con)
                ' The tour comes from the active main page's entry in DicMainPages, so that entry
                ' must be set before this page loads.
                cmd.Parameters.AddWithValue("@TourID", DicMainPages(lngActDBObjectID).lngactTourID)
                Using sqlReader = cmd.ExecuteReader()
                    Do While sqlReader.Read = True

                        ' Every row comes from the same tour because of the WHERE clause, so
                        ' keeping the last value still gives the correct title.
                        strTourName = sqlReader.GetValue(0)

                        'Create MainGrid ###########################################################################################
                        Dim newMainCenterGrid As New Grid

                        'Col Definitions
                        Dim newColDefMain1 As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)}
                        ' Column 0 takes the remaining width, so long section names are trimmed
                        ' with an ellipsis. Column 1 sizes to the 15-pixel drag icon.
                        Dim newColDef2 As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)}
                        newMainCenterGrid.ColumnDefinitions.Add(newColDefMain1)
                        newMainCenterGrid.ColumnDefinitions.Add(newColDef2)

                        'TextBlock
                        Dim newTextBlock_ToolName As New TextBlock With {.Foreground = Default_Black, .IsHitTestVisible = False,
                                                                   .VerticalAlignment = VerticalAlignment.Center, .FontWeight = FontWeights.SemiBold, .Margin = New Thickness(0, 0, 0, 0), .FontSize = 13, .TextTrimming = TextTrimming.CharacterEllipsis,
                                                                   .Text = sqlReader.GetValue(2)}


                        Dim newImage_ReOrderImage As New Image With {.ToolTip = "Maustaste gedrückt halten zum Verschieben", .Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/hamburgermenu_32px (2).png")),
                                                                    .Height = 15, .Width = 15, .Margin = New Thickness(10, 0, 10, 0), .Opacity = 0.5}

                        newTextBlock_ToolName.SetValue(Grid.ColumnProperty, 0)
                        newImage_ReOrderImage.SetValue(Grid.ColumnProperty, 1)

                        newMainCenterGrid.Children.Add(newTextBlock_ToolName)
                        newMainCenterGrid.Children.Add(newImage_ReOrderImage)

                        'Create Border
                        newBorder = New Border With {.Child = newMainCenterGrid, .Tag = sqlReader.GetValue(1), .BorderThickness = New Thickness(1), .BorderBrush = BorderLine_GrayLight, .Height = FindResource("Sizes_TextMinHeight"), .Padding = New Thickness(10, 0, 0, 0), .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(0, 2.5, 0, 2.5), .Background = White}
                        newTextBlock_ToolName.IsEnabled = False

                        AddHandler newBorder.MouseEnter, AddressOf Menu_MouseEnter
                        AddHandler newBorder.MouseLeave, AddressOf Menu_MouseLeave
                        AddHandler newBorder.MouseMove, AddressOf MenuItem_MouseMove
                        ' The Border's Tag holds the row's TStreckID from column 1. SaveGrid reads
                        ' it back from every child of SP_Settings, so the panel must contain only
                        ' these Borders.
                        SP_Settings.Children.Add(newBorder)
                        lstSearchBorders.Add(newBorder)
                        i = i + 1
                    Loop
                End Using
            End Using
        End Using

        brdTourColor.Background = DicMainPages(lngActDBObjectID).GetTourColor
        TeBloTourTitle.Text = strTourName
    End Sub


    Public Sub Menu_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        Cursor = Cursors.Hand
    End Sub

    Public Sub Menu_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        Cursor = Cursors.Arrow
    End Sub

    Private Sub SaveGrid(sender As Object, e As RoutedEventArgs)

        Using con = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)

            For x = 0 To SP_Settings.Children.Count - 1

                ' The panel's child order after dragging is the order to persist. For example, a
                ' segment dragged to third place gets Sorting "2", because the numbering starts at
                ' zero.
                Dim lngCurrentTStreckID As Long = CType(SP_Settings.Children(x), Border).Tag
                Dim dic As New Dictionary(Of String, String)
                dic.Add("Sorting", CType(x, String))

                ' All updates share the one connection opened above; each call changes only the
                ' Sorting column of the row with that TStreckID.
                SQL.UpdateTable("tblWDTourenStrecken", "TStreckID", lngCurrentTStreckID, "", dic, con)

            Next
        End Using

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Public Sub MenuItem_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If IsNothing(TxtSearch) = False Then
            ' Dragging is blocked while the search box has text, so the list cannot be reordered
            ' while a search is active.
            If Len(TxtSearch.Text) > 0 Then
                Exit Sub
            End If
        End If

        Panel_ReOrderMouseMove(sender, e, Me)
    End Sub

    Private Sub SP_Settings_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)

        ' The dragged Border is read from the drag data under the key "ReOrderData" after
        ' Panel_Drop has handled the move.
        Dim ActBorder As Object = e.Data.GetData("ReOrderData")

        Dim duration As Double = 0.4

        Dim DefaultBrush As SolidColorBrush = New SolidColorBrush
        ' AutoReverse plays the fade from white to light blue and back, 0.4 s each way, so the
        ' dropped row flashes for 0.8 s in total and ends white.
        Dim OrigColorAnimation = New Media.Animation.ColorAnimation With {.Duration = New Duration(TimeSpan.FromSeconds(duration)), .AutoReverse = True, .From = Color_White, .To = Color_Default_Blue_Light3}
        DefaultBrush.BeginAnimation(Media.SolidColorBrush.ColorProperty, OrigColorAnimation)
        ActBorder.Background = DefaultBrush

        ' An enabled btnWeiter is the only record of unsaved changes; Abort uses it to decide
        ' whether to prompt.
        If btnWeiter.IsEnabled = False Then btnWeiter.IsEnabled = True

    End Sub

    Private Sub SP_Settings_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub

    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)
        If btnWeiter.IsEnabled = True Then
            ' A save prompt appears only after at least one drop; without a drop, the page goes
            ' straight to SwitchLockScreen.
            If Await ShowMessageBox(CurrentWindow, "Änderungen speichern", "Möchten Sie die Änderungen vor dem schließen speichern?", "Ja", "Nein", "", "", 0) = True Then
                SaveGrid(Nothing, Nothing)
            End If
        End If

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

End Class
