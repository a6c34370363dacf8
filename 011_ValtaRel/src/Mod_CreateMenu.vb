Imports System.Data.SqlClient

''' <summary>
''' The DB-driven main menu: the tree of tblDBObjectMenu in Base.db (DBObjectMenuID, DBObjectMenuParentID,
''' DBObjectID, MenuName, Visible, OnlyAdminMode). Entries with a DBObjectID run MakeFunction through
''' MainWindow.MenuItem_Click (the fourth "|" field of the tag), and the user's favourites are rows of
''' tblDBUserFavMenu.
''' </summary>
Module Mod_CreateMenu

    ''' <summary>
    ''' Set when another program opened a single module and the start menu is still wanted.
    ''' </summary>
    Public boolFromCynerenWithStartMenu As Boolean

    Public Sub CreateMainMenu()
        Dim MenuMain As Menu = MainWindow_Global.MenuMain
        MenuMain.Items.Clear()
        lstAllMenus.Clear()
        MenuMain.Visibility = Visibility.Visible

        Dim dicItems As New Dictionary(Of Long, MenuItem)
        Dim lstParents As New List(Of Tuple(Of MenuItem, Long))

        Using conMenu As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmdMenu As New SQLiteCommand("SELECT DBObjectMenuID, IFNULL(DBObjectMenuParentID, 0), IFNULL(DBObjectID, 0), MenuName, IFNULL(OnlyAdminMode, 0)
                FROM tblDBObjectMenu
                WHERE Visible = 1
                ORDER BY DBObjectMenuID", conMenu)
                Using rdrMenu As SQLiteDataReader = cmdMenu.ExecuteReader()
                    While rdrMenu.Read()
                        Dim lngMenuID As Long = rdrMenu.GetInt64(0)
                        Dim lngParentID As Long = rdrMenu.GetInt64(1)
                        Dim lngDBObjectID As Long = rdrMenu.GetInt64(2)
                        Dim strMenuName As String = Nz(rdrMenu.GetValue(3), "")
                        Dim boolOnlyAdmin As Boolean = rdrMenu.GetInt64(4) <> 0

                        ' Same filter as the search: admin entries, hidden or locked modules only in admin mode.
                        If Not boolAdminMode AndAlso lngDBObjectID > 0 Then
                            If boolOnlyAdmin OrElse Not CheckIsModulShow(lngDBObjectID) OrElse Not CheckIsModulAccess(lngDBObjectID) Then Continue While
                        End If

                        Dim MI As New MenuItem With {.Header = strMenuName,
                            .Tag = lngMenuID & "|" & lngParentID & "|" & strMenuName & "|" & lngDBObjectID}
                        If lngDBObjectID > 0 Then AddHandler MI.Click, AddressOf MainWindow_Global.MenuItem_Click
                        dicItems(lngMenuID) = MI
                        lstParents.Add(Tuple.Create(MI, lngParentID))
                        lstAllMenus.Add(MI)
                    End While
                End Using
            End Using
        End Using

        ' Hang each entry below its parent; entries without a (visible) parent form the top row.
        For Each itm In lstParents
            If itm.Item2 > 0 AndAlso dicItems.ContainsKey(itm.Item2) Then
                dicItems(itm.Item2).Items.Add(itm.Item1)
            Else
                MenuMain.Items.Add(itm.Item1)
            End If
        Next

        ' A folder left without any shown entry below it and without a function of its own is not shown; from the last
        ' entry back, so a folder's subfolders (read after it) are decided first.
        For Each itm In Enumerable.Reverse(lstParents)
            Dim lngDBObjectID As Long = Split(itm.Item1.Tag, "|")(3)
            If itm.Item1.Items.Cast(Of MenuItem).All(Function(c) c.Visibility = Visibility.Collapsed) AndAlso lngDBObjectID = 0 Then itm.Item1.Visibility = Visibility.Collapsed
        Next
    End Sub

    ''' <summary>
    ''' Single mode (one module opened by another program): no main menu.
    ''' </summary>
    Public Sub SetNoMenu()
        MainWindow_Global.MenuMain.Items.Clear()
        lstAllMenus.Clear()
        MainWindow_Global.MenuMain.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Adds the menu entry to the user's favourites (last position) unless it is there already, then
    ''' reloads the favourites of the portal.
    ''' </summary>
    Public Sub AddToFavorite(MenuID As Long, strLabelText As String)
        If MenuID = 0 Then Exit Sub

        Using SQLconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmdCount As New SqlCommand("SELECT COUNT(*) FROM tblDBUserFavMenu WHERE UserID = @UserID AND DBObjectMenuID = @MenuID", SQLconn)
                cmdCount.Parameters.AddWithValue("@UserID", lngActUserID)
                cmdCount.Parameters.AddWithValue("@MenuID", MenuID)
                If CInt(cmdCount.ExecuteScalar()) > 0 Then
                    ShowStatusInfo("'" & strLabelText & "' ist bereits ein Favorit", "Yellow")
                    Exit Sub
                End If
            End Using

            Using cmdInsert As New SqlCommand("INSERT INTO tblDBUserFavMenu (UserID, DBObjectMenuID, MenuPosition)
                SELECT @UserID, @MenuID, ISNULL(MAX(MenuPosition), 0) + 1 FROM tblDBUserFavMenu WHERE UserID = @UserID", SQLconn)
                cmdInsert.Parameters.AddWithValue("@UserID", lngActUserID)
                cmdInsert.Parameters.AddWithValue("@MenuID", MenuID)
                cmdInsert.ExecuteNonQuery()
            End Using
        End Using

        ShowStatusInfo("'" & strLabelText & "' zu den Favoriten hinzugefügt", "Green")
        If Not IsNothing(Page_Portal_Global) Then Page_Portal_Global.LoadElements_Favoriten()
    End Sub

    ''' <summary>
    ''' Marks a page's favourite button: its Tag keeps the menu ID, full opacity shows a favourite.
    ''' </summary>
    Public Sub SetFavoriteStar(FavoriteButton As Button, MenuID As Long)
        Dim boolFavorite As Boolean = False
        Using SQLconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using cmdCount As New SqlCommand("SELECT COUNT(*) FROM tblDBUserFavMenu WHERE UserID = @UserID AND DBObjectMenuID = @MenuID", SQLconn)
                cmdCount.Parameters.AddWithValue("@UserID", lngActUserID)
                cmdCount.Parameters.AddWithValue("@MenuID", MenuID)
                boolFavorite = CInt(cmdCount.ExecuteScalar()) > 0
            End Using
        End Using
        FavoriteButton.Tag = MenuID
        FavoriteButton.Opacity = If(boolFavorite, 1, 0.5)
        FavoriteButton.ToolTip = If(boolFavorite, "Aus den Favoriten entfernen", "Zu den Favoriten hinzufügen")
    End Sub

    ''' <summary>
    ''' Click on a page's favourite button: adds the page to the favourites or removes it.
    ''' </summary>
    Public Sub FavContextClick(sender As Object, e As RoutedEventArgs)
        Dim FavoriteButton As Button = sender
        Dim MenuID As Long = CLng(FavoriteButton.Tag)
        If FavoriteButton.Opacity = 1 Then
            DeleteFavMenu(MenuID)
        Else
            Using conMenu As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                AddToFavorite(MenuID, SQLite.GetModulName(lngActDBObjectID, conMenu))
            End Using
        End If
        SetFavoriteStar(FavoriteButton, MenuID)
    End Sub

End Module
