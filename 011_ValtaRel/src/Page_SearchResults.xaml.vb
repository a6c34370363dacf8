' Builds the search-results page from a SQLite query and lets the user reload it from a search
' box. The search text is read from the main window's search control and matched against each
' module's Flag column. For users without admin mode, rows are filtered through the show and
' access checks. Each hit becomes a UC_ElementAssigned with "Öffnen" and favourite menu items.
' Typing restarts a one-second timer, Return reloads at once, and ReloadPage runs
' LoadSearchResults unless the sending box's background is the theme's light red.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base


Public Class Page_SearchResults

    ''' <summary>
    ''' Replaced by a new instance on each text change. Its Tag holds the text box that raised the
    ''' change, which ReloadPage inspects.
    ''' </summary>
    Private TimerSearchResults As New DispatcherTimer
    ''' <summary>
    ''' Stays True until the first LoadSearchResults finishes, so TextChanged events fired while the
    ''' page is being set up start no timer.
    ''' </summary>
    Private boolStart As Boolean = True

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        PageSearchResults_Global = Me

        LoadSearchResults()
        boolStart = False

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub


    Public Sub ShowNoResults()
        SP_Menus.Children.Clear()
        UC_NoData.Visibility = Visibility.Visible
    End Sub

    Public Sub LoadSearchResults()

        ' The text comes from the first child of the main window's search control, not from this
        ' page, so both boxes search the same value.
        Dim strSearchText As String = MainWindow_Global.UC_Search.Content.children(0).text

        SP_Menus.Children.Clear()
        UC_NoData.Visibility = Visibility.Collapsed

        ' The search text is bound as a parameter and wrapped in '%' on both sides, giving a
        ' substring match. Only 'Modul' objects with a visible menu entry are returned.
        Dim SQLQuery As String = "SELECT tblDBObject.DBObjectID, tblDBObject.ObjectType, tblDBObject.ObjectCodeDescription, tblDBObject.ObjectMenuDescription, tblDBObject.ObjectTitle, tblDBObjectMenu.Visible, tblDBObjectMenu.OnlyAdminMode
        FROM tblDBObject INNER JOIN tblDBObjectMenu ON tblDBObject.DBObjectID = tblDBObjectMenu.DBObjectID
        WHERE (((tblDBObject.ObjectType) Is Not Null) AND ((tblDBObject.Flag) Like '%' || @SearchText || '%') AND ((tblDBObjectMenu.Visible)=1)  AND tblDBObject.ObjectType='Modul')
        ORDER BY tblDBObject.ObjectType DESC"


        Using conSearch As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmd_Search As New SQLiteCommand(SQLQuery, conSearch)
                cmd_Search.Parameters.AddWithValue("@SearchText", strSearchText)

                Using rdr_Search As SQLiteDataReader = cmd_Search.ExecuteReader
                    ' An empty search would match every row through LIKE '%%'. The length check
                    ' turns it into the no-data state instead. Appending "" makes a Nothing text
                    ' count as length 0.
                    If rdr_Search.HasRows And Len(strSearchText & "") > 0 Then
                        Do While rdr_Search.Read
                            Dim intDBObjectID As Long = rdr_Search("DBObjectID")

                            Dim strModulname As String
                            Dim strMenuPath As String
                            Dim boolOnlyAdmin As Boolean = rdr_Search("OnlyAdminMode")
                            ' In admin mode every returned row is shown. Otherwise a row is
                            ' skipped if it is admin-only or fails either the show check or the
                            ' access check.
                            If boolAdminMode = False Then
                                'Prüfen, ob die Objekt überhaupt angezeigt werden sollen
                                If boolOnlyAdmin = True OrElse Not CheckIsModulShow(intDBObjectID) OrElse Not CheckIsModulAccess(intDBObjectID) Then
                                    Continue Do
                                End If
                            End If
                            ' Both lookups reuse the connection that the open reader is still
                            ' reading from.
                            strModulname = SQLite.GetModulName(intDBObjectID, conSearch)
                            strMenuPath = SQLite.GetMenuPath(intDBObjectID, conSearch)

                            ' Tag carries the object ID, and both click handlers read it back from
                            ' their sender.
                            Dim elementAssigned As New UC_ElementAssigned With {
                                .UC_Title = strModulname,
                                .Tag = intDBObjectID,
                                .UC_ImageSource = "/Medien/Logo/Logo.png",
                                .UC_IsImageVisibility = Visibility.Visible,
                                .UC_ImageHeight = 16,
                                .UC_SubTitle = strMenuPath,
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .UC_BorderThickness = New Thickness(0),
                                .Margin = New Thickness(0, 0, 0, 5),
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_DDBEditText = "Bearbeiten",
                                .UC_ShowMouseOverEffect = True,
                                .UC_SubTitleWrap = TextWrapping.NoWrap
                            }

                            Dim itms As ItemsControl = elementAssigned.ObjDDB
                            ' A mouse-up anywhere on the element opens the module, just like the
                            ' "Öffnen" item.
                            AddHandler elementAssigned.MouseUp, AddressOf MI_Edit_Click
                            Dim mnuItem As New MenuItem() With {
                            .Header = "Öffnen",
                            .Tag = intDBObjectID,
                            .Icon = "Medien\Images\open_gray_24px.png",
                            .Template = Me.FindResource("Template_DDBMenuItem")
                        }
                            itms.Items.Add(mnuItem)
                            AddHandler mnuItem.Click, AddressOf MI_Edit_Click

                            Dim mnuItemStar As New MenuItem() With {
                                    .Header = "Als Favorit speichern",
                                    .Tag = intDBObjectID,
                                    .Icon = "Medien\Icons\star_32px.png",
                                    .Template = Me.FindResource("Template_DDBMenuItem")
                                }
                            itms.Items.Add(mnuItemStar)
                            AddHandler mnuItemStar.Click, AddressOf MI_AddToFavorite_Click

                            SP_Menus.Children.Add(elementAssigned)

                        Loop
                        ' Every row can be filtered out, so the empty check has to come after the
                        ' loop. For example, three rows that are all admin-only leave zero
                        ' children.
                        If SP_Menus.Children.Count = 0 Then UC_NoData.Visibility = Visibility.Visible
                    Else
                        UC_NoData.Visibility = Visibility.Visible

                    End If
                End Using
            End Using
        End Using

        txtSearchHinweis_2.Text = strSearchText
        ' This shows the number of entries actually displayed, not the number of rows the query
        ' returned.
        txtSearchHinweis_4.Text = SP_Menus.Children.Count

        'TabControl auf Suchergebnisse setzen
        For i As Integer = 0 To MainWindow_Global.TabControl_Main.Items.Count - 1
            ' The header is compared by text, and the first match is selected. If no tab has this
            ' header, the selection stays unchanged.
            If MainWindow_Global.TabControl_Main.Items(i).header = "Suchergebnisse" Then
                MainWindow_Global.TabControl_Main.SelectedIndex = i
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Works for both the element and the menu item, because each has its Tag set to the object ID.
    ''' </summary>
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        'bearbeiten
        MakeFunction(sender.tag, "")

    End Sub


    Private Sub MI_AddToFavorite_Click(sender As Object, e As RoutedEventArgs)
        ' Opens its own connection, because the search connection was disposed when loading
        ' finished.
        Using conSearch As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Dim strModulname As String
            strModulname = SQLite.GetModulName(sender.tag, conSearch)
            ' The favourite is stored under the menu ID looked up from the object ID, together
            ' with the module name.
            Mod_CreateMenu.AddToFavorite(SQLite.GetMenuID(sender.tag, conSearch), strModulname)

        End Using
    End Sub

    Private Sub BtnClosePage_Click(sender As Object, e As RoutedEventArgs)
        ' Clears the shared search box so the text does not remain after the page closes.
        MainWindow_Global.UC_Search.Content.children(0).text = ""
        RemoveTabItem()
    End Sub

    Private Sub BtnNotch_Click(sender As Object, e As RoutedEventArgs)
        ' Chooses the action by button name. Notch-in takes its target from the button's Tag.
        Select Case sender.name
            Case "btnNotchOut"
                NotchPageOut(MainWindow_Global.TabControl_Main.SelectedItem, Nothing)
            Case "btnNotchIn"
                NotchPageIn(sender.tag, Nothing)
        End Select
    End Sub

    Private Sub TBSearch_KeyUp(sender As Object, e As KeyEventArgs)
        ' Stops any pending timer so it will not fire a second reload. The timer itself is passed
        ' on, so ReloadPage applies the same background check.
        If e.Key.ToString = "Return" Then
            TimerSearchResults.Stop()
            TimerSearchResults.Tag = sender
            ReloadPage(TimerSearchResults, Nothing)
        End If
    End Sub

    Private Sub TBSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Für Ctr+V usw.
        'Wenn etwas eingefügt wurde, Timer auslösen.

        If boolStart = True Then Exit Sub

        ' Debounce: each keystroke cancels the previous timer. Only the last one fires, one second
        ' after typing stops.
        If TimerSearchResults IsNot Nothing Then
            TimerSearchResults.Stop()
        End If

        TimerSearchResults = New DispatcherTimer With {
                .Tag = sender
            }

        With TimerSearchResults
            .Interval = New TimeSpan(0, 0, 1)
            .Start()
        End With
        ' Attaching the handler after Start is fine, since the first Tick only comes after the
        ' interval.
        AddHandler TimerSearchResults.Tick, AddressOf ReloadPage
    End Sub

    Private Sub ReloadPage(sender As Object, e As EventArgs)
        Dim timer As Object = sender
        If IsNothing(timer) = False Then
            timer.Stop()
            ' When the triggering text box shows the theme's light-red background, the timer is
            ' stopped and the results stay unchanged.
            If timer.tag.background.ToString = clsThememanager.Default_Red_Light1.ToString Then
                Exit Sub
            End If
        End If
        LoadSearchResults()
    End Sub



End Class
