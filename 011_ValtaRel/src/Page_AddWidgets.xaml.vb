' Lets the current user choose and order the widgets on their portal. LoadWidgets merges the
' user's saved selection and order from SQL Server with the visible widget definitions in the
' local SQLite database, then fills WPWidgets with one checkable element per widget, sorted by the
' user's order. Each element's Tag holds a pipe-separated record that sorting and saving read back
' by index. The search box filters the list after a debounce, and drag-and-drop reorders it only
' while the search is empty. BtnSave_Click writes the panel's final order and check states back to
' SQL Server.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports cyneren.base.SQLite

Public Class Page_AddWidgets

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Leaves the page through the lock screen without saving anything.
        SwitchLockScreen("AddWidgets", Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' The search TextBox is taken as the first child of the search control's content; Search
        ' and Widget_MouseMove read it later.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        ' Widgets are loaded only while the lock-screen overlay is showing.
        If MainWindow_Global.brdLockScreen.Visibility = Visibility.Visible Then
            LoadWidgets()
        End If
    End Sub

    Private Sub LoadWidgets()
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim reader As SqlDataReader
        Dim objectlist1 As New List(Of UC_ElementAssigned)
        Dim selectedWidgetsPosition As New Dictionary(Of Long, Long)

        ' Both collections are cleared first so a reload does not duplicate elements or leave
        ' stale search targets.
        lstSearchBorders.Clear()
        WPWidgets.Children.Clear()
        strSQL =
            "
        SELECT DBWidgetID, MenuPosition
        FROM tblDBUserWidgets
        WHERE UserID = @UserID
        ORDER BY MenuPosition"

        Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd2 As New SqlCommand(strSQL, cn)
                cmd2.Parameters.AddWithValue("@UserID", lngActUserID)
                Using reader2 As SqlDataReader = cmd2.ExecuteReader()
                    While reader2.Read()
                        Dim widgetID As Long = Nz(reader2("DBWidgetID"), 0)
                        Dim menuPosition As Long = Nz(reader2("MenuPosition"), 999999)
                        ' Rows arrive ordered by MenuPosition, so for a duplicated widget ID the
                        ' first, lowest position is kept. A null position becomes 999999.
                        If widgetID > 0 AndAlso Not selectedWidgetsPosition.ContainsKey(widgetID) Then
                            selectedWidgetsPosition.Add(widgetID, menuPosition)
                        End If
                    End While
                End Using
            End Using
        End Using

        strSQL =
            "
        SELECT DBWidgetID, WidgetCaption, PageName, MenuPosition, DBObjectID, Icon, Visible, OnlyAdminMode
        FROM tblDBWidgets
        WHERE Visible = 1
        ORDER BY MenuPosition"

        Using cn As SQLiteConnection = MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmd2 As New SQLiteCommand(strSQL, cn)
                Using reader2 As SQLiteDataReader = cmd2.ExecuteReader()
                    While reader2.Read()
                        Dim isVisible As Boolean = Nz(reader2("Visible"), Nothing)
                        Dim isOnlyAdminMode As Boolean = Nz(reader2("OnlyAdminMode"), Nothing)
                        If isVisible Then
                            Dim objectID As Long = Nz(reader2("DBObjectID"), 0)
                            ' A widget tied to a module the user may not see is skipped, unless it
                            ' is admin-only and admin mode is on.
                            If objectID > 0 AndAlso CheckIsModulShow(objectID) = False AndAlso Not (isOnlyAdminMode AndAlso boolAdminMode) Then
                                Continue While
                            End If
                            ' Admin-only widgets are skipped outside admin mode. Any row reaching
                            ' the ElseIf meets its condition, so every remaining row is built.
                            If isOnlyAdminMode AndAlso boolAdminMode = False Then
                                Continue While
                            ElseIf Not isOnlyAdminMode OrElse boolAdminMode = True Then
                                Dim id As Long = Nz(reader2("DBWidgetID"), 0)
                                Dim caption As String = Nz(reader2("WidgetCaption"), Nothing)
                                Dim pageName As String = Nz(reader2("PageName"), Nothing)
                                Dim menuPosition As Long = Nz(reader2("MenuPosition"), 0)
                                Dim menuPositionUser As Long
                                ' Unselected widgets get 999999 plus their default position as the
                                ' sort key. For example, default position 3 gives 1000002, which
                                ' puts them after selected widgets whose saved positions are below
                                ' 999999, while keeping their default order among themselves.
                                If selectedWidgetsPosition.ContainsKey(id) Then
                                    menuPositionUser = selectedWidgetsPosition(id)
                                Else
                                    menuPositionUser = 999999 + menuPosition
                                End If

                                ' Tag layout is
                                ' id|caption|pageName|menuPosition|objectID|icon|menuPositionUser.
                                ' Index 6 drives the sort below, and indices 0 to 2 are read when
                                ' saving. A caption containing '|' would shift these indices.
                                Dim el As New UC_ElementAssigned With {
                                        .UC_Title = caption,
                                        .Tag = id & "|" & caption & "|" & pageName & "|" & menuPosition & "|" & objectID & "|" & Nz(reader2("Icon"), Nothing) & "|" & menuPositionUser,
                                        .UC_IsCheckBoxVisibility = Visibility.Visible,
                                        .UC_IsChecked = selectedWidgetsPosition.ContainsKey(id),
                                        .Cursor = Cursors.Hand,
                                        .UC_IsImageVisibility = Visibility.Visible,
                                        .UC_IsBorderVisibility = Visibility.Collapsed,
                                        .Margin = New Thickness(0, 2.5, 0, 2.5)
                                    }

                                If Not IsDBNull(reader2("Icon")) AndAlso Len(reader2("Icon").ToString) > 0 Then
                                    el.UC_ImageSource = "/ValtaRel;component/" & reader2("Icon").ToString
                                    el.UC_ImageHeight = 18
                                End If
                                el.UC_IsImageRightVisibility = Visibility.Visible
                                el.UC_ImageSourceRight = "pack://application:,,,/ValtaRel;component/Medien/Icons/hamburgermenu_32px (2).png"
                                el.UC_ImageRightHeight = 15
                                AddHandler el.MouseDown, AddressOf Widget_MouseDown
                                AddHandler el.MouseMove, AddressOf Widget_MouseMove

                                ' Widgets the user can see but not access stay listed, disabled
                                ' and dimmed, so their check state cannot be changed here.
                                If objectID > 0 AndAlso CheckIsModulAccess(objectID) = False Then
                                    el.IsEnabled = False
                                    el.Opacity = 0.5
                                End If

                                objectlist1.Add(el)
                            End If
                        End If

                    End While
                End Using
            End Using
        End Using

        ' Sorting by Tag field 6 puts previously selected widgets first, in the user's saved
        ' order.
        For Each Element In objectlist1.OrderBy(Function(x) CLng(Split(x.Tag.ToString, "|")(6)))
            WPWidgets.Children.Add(Element)
            lstSearchBorders.Add(Element)
        Next

        ' The count covers every loaded element, before any search filter.
        TeBloAnzahl.Text = "Anzahl: " & WPWidgets.Children.Count
    End Sub

    Private Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("AddWidgets", Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim cmd As SqlCommand

        ' One connection serves the whole save loop.
        Using cn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Children are walked in their current panel order, so a widget's position is its
            ' index after any drag reordering. Elements hidden by the search are still saved.
            For i As Integer = 0 To WPWidgets.Children.Count - 1
                Dim DBWidget As UC_ElementAssigned = WPWidgets.Children(i)
                Dim widgetID As String = Split(DBWidget.Tag, "|")(0)
                Dim caption As String = Split(DBWidget.Tag, "|")(1)
                Dim pageName As String = Split(DBWidget.Tag, "|")(2)

                ' A checked widget is updated if a row exists for this user and widget, otherwise
                ' inserted. An unchecked widget has its row deleted, which does nothing if none
                ' exists.
                If DBWidget.UC_IsChecked = True Then
                    strSQL =
                    "
                IF EXISTS (
                    SELECT 1 
                    FROM tblDBUserWidgets 
                    WHERE UserID = @UserID 
                    AND DBWidgetID = @DBWidgetID
                )
                BEGIN
                    UPDATE tblDBUserWidgets
                    SET MenuPosition = @MenuPosition,
                        WidgetCaption = @WidgetCaption,
                        PageName = @PageName
                    WHERE UserID = @UserID
                    AND DBWidgetID = @DBWidgetID
                END
                ELSE
                BEGIN
                    INSERT INTO tblDBUserWidgets
                    (
                        WidgetCaption,
                        PageName,
                        UserID,
                        MenuPosition,
                        DBWidgetID
                    )
                    VALUES
                    (
                        @WidgetCaption,
                        @PageName,
                        @UserID,
                        @MenuPosition,
                        @DBWidgetID
                    )
                END"
                    Using cmd2 As New SqlCommand(strSQL, cn)
                        cmd2.Parameters.AddWithValue("@UserID", lngActUserID)
                        cmd2.Parameters.AddWithValue("@DBWidgetID", widgetID)
                        ' The position saved is the panel index i, so saved positions start at 0
                        ' and skip the slots of unchecked widgets.
                        cmd2.Parameters.AddWithValue("@MenuPosition", i)
                        cmd2.Parameters.AddWithValue("@WidgetCaption", caption)
                        cmd2.Parameters.AddWithValue("@PageName", pageName)
                        cmd2.ExecuteNonQuery()
                    End Using
                Else
                    strSQL = "DELETE FROM tblDBUserWidgets
                    WHERE UserID = @UserID AND DBWidgetID = @DBWidgetID"
                    Using cmd2 As New SqlCommand(strSQL, cn)
                        cmd2.Parameters.AddWithValue("@UserID", lngActUserID)
                        cmd2.Parameters.AddWithValue("@DBWidgetID", widgetID)
                        cmd2.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using

        ' Runs only after every row has been written and the connection closed.
        Page_Portal_Global.SetWidgets()

        SwitchLockScreen("AddWidgets", Me.NavigationService.Source.ToString, False)
    End Sub

#Region "Search Function"
    Private TxtSearch As TextBox
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Private lstSearchBorders As New List(Of UC_ElementAssigned)
    ''' <summary>
    ''' Debounces typing: each keystroke stops the pending timer and starts a new one. An empty box
    ''' uses a zero interval, so the list is restored at once, while other text waits one second
    ''' after the last keystroke.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If (Not TimerSearchFlexiFields Is Nothing) Then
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
        TimerSearchFlexiFields.Start()
        ' The Tick handler is attached to the new timer right after Start. Since the timer is
        ' dispatcher-based, it cannot fire before this line runs.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stops the timer so the search runs once per debounce.
        If (Not TimerSearchFlexiFields Is Nothing) Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        Dim intVisibleFields As Long
        If Not IsNothing(TxtSearch) Then
            For i As Integer = 0 To lstSearchBorders.Count - 1
                ' Case-insensitive substring match on the title. VB's InStr returns 1 for an empty
                ' search string, so an empty box shows every element.
                If InStr(lstSearchBorders(i).UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    lstSearchBorders(i).Visibility = Visibility.Visible
                    intVisibleFields += 1
                Else
                    lstSearchBorders(i).Visibility = Visibility.Collapsed
                End If
            Next
        End If
        ' The count shown reflects only the elements left visible.
        TeBloAnzahl.Text = "Anzahl: " & intVisibleFields
    End Sub
#End Region

#Region "DragAndDrop"
    Public Sub Widget_MouseDown(sender As Object, e As MouseEventArgs)
        ' Enables dropping on the panel once a widget is pressed.
        WPWidgets.AllowDrop = True
    End Sub

    Public Sub Widget_MouseMove(sender As Object, e As MouseEventArgs)
        ' Reordering is allowed only while the search box is empty, so a drag never happens while
        ' some elements are hidden.
        If IsNothing(TxtSearch) OrElse Len(TxtSearch.Text & "") <= 0 Then
            Panel_ReOrderMouseMove(sender, e, Me)
        End If
    End Sub

    Private Sub WPWidgets_Drop(sender As Object, e As DragEventArgs)
        ' Panel_Drop runs first; then the dropped control, if the drag carried "ReOrderData", gets
        ' a new background brush.
        Panel_Drop(sender, e, Me)
        Dim isdroppedControl = e.Data.GetData("ReOrderData")
        If isdroppedControl IsNot Nothing Then
            Dim scb As New SolidColorBrush
            Dim anim As New ColorAnimation
            ' AutoReverse makes the flash go white to light blue and back, 0.4 seconds each way,
            ' then end on white.
            anim.Duration = New Duration(TimeSpan.FromSeconds(0.4))
            anim.AutoReverse = True
            anim.From = clsThememanager.Color_White
            anim.To = clsThememanager.Color_Default_Blue_Light3
            scb.BeginAnimation(SolidColorBrush.ColorProperty, anim)
            isdroppedControl.Background = scb
        End If
    End Sub

    Private Sub WPWidgets_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)
    End Sub
#End Region
End Class
