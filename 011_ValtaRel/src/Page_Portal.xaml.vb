' Builds the portal start page from three per-user sources. The first is a widget panel filled
' from tblDBUserWidgets in SQL Server. The second is a recently used list from tblFieldValue
' entries of group ValtaRel_Verlauf. The third is a favourites list from tblDBUserFavMenu joined
' to tblSQLObjectMenu, with display names and menu paths looked up in the local SQLite database.
' Each list is cleared, rebuilt row by row and then faded in by AnimateWidgetFlyIn. A user without
' widget rows gets the catalogue defaults copied in once, guarded by a stored "completed" value.
' Reordering by drag and drop goes through Mod_DragAndDrop and is written back as MenuPosition
' values, while the shared flag Mod_Funktionen.strFavDragDropObject tells the widget panel to
' ignore drops that began in the favourites list.
Imports System.Data.SqlClient
Imports cyneren.base
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation

Public Class Page_Portal
    ''' <summary>
    ''' Page settings handed to Mod_PageSettings when the page becomes visible; ObjPage ties them
    ''' back to this page instance, and source, area and table ID field start empty.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(83) With {
      .lngSourceID = 0,
      .lngAreaID = 0,
      .strTableIDField = "",
      .ObjPage = Me
    }

    ''' <summary>
    ''' Registers the page globally before anything else, so Mod_Funktionen.Page_Portal_Global
    ''' already points here while widgets, title, history and favourites are being built.
    ''' LoadElements_Favoriten is an Async Sub, so this handler returns before the favourites query
    ''' has finished.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Portal-Seite als globales Objekt erzeugen
        Mod_Funktionen.Page_Portal_Global = Me

        'Widgets initialisieren
        SetWidgets()

        'Startmenü Titel
        txtStartmenuUser.Text = ""
        ' The title is made of two runs so the application title with its "›" separator can be
        ' styled apart from the word "Startmenü"; both get the page title size, and only the last
        ' run is set to semi-bold.
        txtStartmenuUser.Inlines.Add(New Documents.Run(Mod_Funktionen.strActApplicationTitle & " ›"))
        txtStartmenuUser.Inlines.Add(New Documents.Run(" Startmenü"))
        ' FindResource returns an Object that is converted to the Double FontSize at run time; a
        ' missing "Sizes_PageTitle" key makes FindResource throw and stops initialization at this
        ' point.
        txtStartmenuUser.Inlines.FirstInline.FontSize = FindResource("Sizes_PageTitle")
        txtStartmenuUser.Inlines.FirstInline.FontSize = FindResource("Sizes_PageTitle")
        txtStartmenuUser.Inlines.LastInline.FontSize = FindResource("Sizes_PageTitle")
        txtStartmenuUser.Inlines.LastInline.FontWeight = FontWeights.SemiBold

        ' History is filled synchronously; favourites start loading here and finish after later
        ' awaits, guarded by intFavLoadVersion.
        LoadElements_Verlauf()
        LoadElements_Favoriten()
    End Sub
    ''' <summary>
    ''' Runs after Page_Initialized, so the page content is already built when the visibility change
    ''' is reported and the main window loading call is made with False as its first argument.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' Verlaufs-Komponente Initialisierung
        Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)
        Mod_Funktionen.SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)


    End Sub
    ''' <summary>
    ''' Rebuilds the widget panel from the user's rows ordered by MenuPosition, wrapping each widget
    ''' page in a Frame inside a shadowed Border inside a StackPanel. Without rows it either seeds
    ''' the defaults on the first run and calls itself again, or shows the empty-list border. In
    ''' every case it then animates and updates the count in the title.
    ''' </summary>
    Public Sub SetWidgets()
        WPFav.Children.Clear()
        ' The empty-list border is hidden first so that the visibility check after the Try
        ' reflects only this run; a border left visible by an earlier empty run would otherwise
        ' stay and suppress the widget animation.
        brdNoWidgets.Visibility = Visibility.Hidden

        ' Any exception from connecting, reading or seeding is reported in a message box and
        ' swallowed, so the animation and title count below still run on whatever was added before
        ' the failure.
        Try
            'SQL Lesen
            Using conSql As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)

                ' True only when no "completed" value exists for this client and user in the group
                ' ValtaRel_PortalInitialized.
                Dim boolSetWidgets As Boolean = False
                '---Abfrage, ob dies die erste Widget-Initialisierung ist
                If Functions.GetFieldValue("", "completed", Mod_Funktionen.lngActClientID.ToString(), Mod_Funktionen.lngActUserID.ToString(), "", "ValtaRel_PortalInitialized", "", "", conSql).Count = 0 Then boolSetWidgets = True

                'Sql Abfrage für alle Menüpunkte eines Ressourcenbereichs generieren
                Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT tblDBUserWidgets.DBWidgetID, PageName, DBWidgetID
                FROM tblDBUserWidgets
                WHERE (((tblDBUserWidgets.UserID)=" & Mod_Funktionen.lngActUserID & "))
                ORDER BY tblDBUserWidgets.MenuPosition"
                ' Each row supplies PageName, the XAML file name under the Widgets folder of the
                ' ValtaRel assembly, and DBWidgetID, which becomes the panel's Tag.
                Using conCmd As SqlCommand = New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conSql)

                    Using conRD As SqlDataReader = conCmd.ExecuteReader()
                        ' HasRows decides between building and seeding; if rows exist but none has
                        ' a matching resource, neither seeding nor the empty-list border happens
                        ' and the panel stays empty with a count of 0.
                        If conRD.HasRows = True Then
                            Do While conRD.Read

                                '--- Widget Uri zusammensetzen
                                Dim strUriSuffix As String = "pack://application:,,,/ValtaRel;component/Widgets/" & conRD("PageName")
                                Dim widgetUri As Uri = New Uri(strUriSuffix, UriKind.Absolute)

                                '--- Existiert das Widget überhaupt?
                                Dim checkIfWidgetExists As Boolean
                                ' GetResourceStream may return Nothing or throw for a part that is
                                ' not in the assembly; both count as missing, so a row naming an
                                ' unknown page is skipped without touching the database.
                                Try
                                    checkIfWidgetExists = Not Application.GetResourceStream(widgetUri) Is Nothing
                                Catch
                                    checkIfWidgetExists = False
                                End Try

                                If checkIfWidgetExists = True Then

                                    '---Uri in Frame Source und Ramme in StackPanel eintragen
                                    Dim SpWidget As New StackPanel With {.Tag = conRD("DBWidgetID")}
                                    ' These handlers let the panel be picked up for reordering,
                                    ' and MouseMove also marks the drag as a widget drag.
                                    AddHandler SpWidget.MouseDown, AddressOf Me.StackPanel_MouseDown
                                    AddHandler SpWidget.MouseMove, AddressOf Me.StackPanel_MouseMove

                                    Dim brdRahmen = New Border With {
                                                    .CornerRadius = New CornerRadius(2.5),
                                                    .Margin = New Thickness(10),
                                                    .Background = Brushes.White,
                                                    .BorderThickness = New Thickness(0),
                                                    .BorderBrush = clsThememanager.BorderLine_GrayLight
                                                    }
                                    ' These shadow values equal the resting shadow restored by
                                    ' Widget_MouseLeave, while Widget_MouseEnter raises opacity,
                                    ' blur and depth.
                                    brdRahmen.Effect = New DropShadowEffect With {
                                        .Color = clsThememanager.Color_Default_Black,
                                        .Opacity = 0.05,
                                        .BlurRadius = 25,
                                        .ShadowDepth = 1,
                                        .Direction = 270
                                    }
                                    ' The Frame navigates to the widget page itself; the one-pixel
                                    ' margin keeps its content inside the border's rounded
                                    ' corners.
                                    Dim FrameFav As New Frame With {.Source = widgetUri, .Margin = New Thickness(1)}

                                    brdRahmen.Child = FrameFav
                                    SpWidget.Children.Add(brdRahmen)
                                    WPFav.Children.Add(SpWidget)
                                End If

                            Loop
                        Else
                            ' First-run seeding reads the default widget catalogue from SQLite,
                            ' restricted to entries marked for first display, visible and not
                            ' admin-only, in catalogue order.
                            If boolSetWidgets = True Then 'Beim ersten Ausführen der Widgets sollen sich Widgets automatisch selbst verteilen
                                Using conSqLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
                                    Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT PageName, DBWidgetID, WidgetCaption
                                FROM tblDBWidgets
                                WHERE DefaultShowFirstTime=1 AND Visible=1 AND OnlyAdminMode=0
                                ORDER BY MenuPosition"
                                    Using conCmdLw As SQLiteCommand = New SQLiteCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conSqLite)
                                        Using conRDLw As SQLiteDataReader = conCmdLw.ExecuteReader
                                            Do While conRDLw.Read
                                                ' Nz replaces a database null with Nothing, which
                                                ' CInt turns into 0 and CStr leaves as Nothing.
                                                Dim lngDBWidgetID As Integer = CInt(Functions.Nz(conRDLw("DBWidgetID"), Nothing))
                                                Dim strWidgetName As String = CStr(Functions.Nz(conRDLw("WidgetCaption"), Nothing))
                                                Dim strPageName As String = CStr(Functions.Nz(conRDLw("PageName"), Nothing))

                                                ' The current highest position is read again for
                                                ' every default so that new rows are appended. With
                                                ' no rows, ISNULL yields 0 and the first default
                                                ' gets position 1. As long as each insert is visible
                                                ' to the next query, the following defaults get 2, 3
                                                ' and so on.
                                                Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT ISNULL(MAX(tblDBUserWidgets.MenuPosition), 0)
                                                FROM tblDBUserWidgets
                                                WHERE tblDBUserWidgets.UserID = " & Mod_Funktionen.lngActUserID
                                                Using cmd As New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conSql)
                                                    Dim lngMaxSorter As Long = CLng(Functions.Nz(cmd.ExecuteScalar, 0))
                                                    'Widget für den Benutzer eintragen
                                                    Dim dictWidget As New Dictionary(Of String, String) From {
                                                         {"WidgetCaption", "'" & Replace(strWidgetName, "'", "''") & "'"},
                                                         {"PageName", "'" & Replace(strPageName, "'", "''") & "'"},
                                                         {"UserID", Mod_Funktionen.lngActUserID.ToString()},
                                                         {"MenuPosition", (lngMaxSorter + 1).ToString()},
                                                         {"DBWidgetID", lngDBWidgetID.ToString()}
                                                    }
                                                    ' The insert runs on its own connection created for
                                                    ' this call rather than on conSql.
                                                    SQL.InsertInto("tblDBUserWidgets", dictWidget, SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, False, True, Nothing, -1))
                                                End Using

                                            Loop
                                        End Using
                                    End Using
                                End Using
                                ' Stores the current time as the "completed" value and rebuilds;
                                ' the second call finds the inserted rows and builds them. If the
                                ' catalogue offered no defaults, the second call finds no rows but
                                ' no longer qualifies for seeding, so it shows the empty-list
                                ' border instead of recursing again.
                                Functions.SetFieldValue(Now.ToString(), "completed", Mod_Funktionen.lngActClientID.ToString(), Mod_Funktionen.lngActUserID.ToString(), "", "ValtaRel_PortalInitialized", "", "", conSql)
                                SetWidgets()
                            Else
                                brdNoWidgets.Visibility = Visibility.Visible
                            End If

                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Only the exception message is shown to the user.
            MsgBox(ex.Message)
        End Try

        'Set Transformation
        If brdNoWidgets.Visibility = Visibility.Visible Then
            ' The empty-list border fades in without delay, while widgets get staggered start
            ' times.
            AnimateWidgetFlyIn(brdNoWidgets, 0)
        Else
            AnimateWidgetsFlyIn()
        End If

        ' The count covers only the widgets actually built, not rows skipped because their
        ' resource was missing.
        TeBloTitle_Widgets.Text = "Widgets" & " (" & WPFav.Children.Count & ")"

    End Sub


    ''' <summary>
    ''' Both openers show Page_AddWidgets through the lock screen, differing in the key passed first
    ''' and in the leading slash of the path; Button_Click is also the click handler of the context
    ''' menu item.
    ''' </summary>
    Private Sub OpenWidgets(sender As Object, e As RoutedEventArgs)
        Mod_LockScreen.SwitchLockScreen("AddWidgets", "ValtaRel;component/Main/Pages/Page_AddWidgets.xaml", True)

    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Mod_LockScreen.SwitchLockScreen("FavMenu", "/ValtaRel;component/Main/Pages/Page_AddWidgets.xaml", True)
    End Sub
    ''' <summary>
    ''' Drops of favourites items also arrive here; the "FavMenü" flag identifies them, so they are
    ''' ignored and the flag is cleared.
    ''' </summary>
    Private Sub WPFav_Drop(sender As Object, e As DragEventArgs)
        If Mod_Funktionen.strFavDragDropObject = "FavMenü" Then
            Mod_Funktionen.strFavDragDropObject = ""
            Exit Sub
        End If

        ' After Panel_Drop has rearranged the children, every widget's position is rewritten as
        ' its index plus one. Dragging the third of A, B, C to the front gives C, A, B and stores
        ' C=1, A=2, B=3, with one UPDATE per widget on a new connection.
        Mod_DragAndDrop.Panel_Drop(sender, e, Me)
        For lngCursor As Integer = 0 To WPFav.Children.Count - 1
            Dim lngWidgetID As Long = CLng(CType(WPFav.Children(lngCursor), StackPanel).Tag)
            Mod_Ressourcenmanager_Funktionen.strSQL = "UPDATE tblDBUserWidgets SET tblDBUserWidgets.MenuPosition = " & (lngCursor + 1) & "
            WHERE (((tblDBUserWidgets.UserID)=" & Mod_Funktionen.lngActUserID & ") AND ((tblDBUserWidgets.DBWidgetID)=" & lngWidgetID & "))"
            SQL.ExecuteSQLString(Mod_Ressourcenmanager_Funktionen.strSQL, SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)
        Next

        ' Clearing the flag ends the drag so the next DragOver starts from a neutral state.
        Mod_Funktionen.strFavDragDropObject = ""
    End Sub

    ''' <summary>
    ''' Drags that began in the favourites list keep their "FavMenü" flag and get no drag-over
    ''' handling here; any other drag is marked as a widget drag and handed to Mod_DragAndDrop.
    ''' </summary>
    Private Sub WPFav_DragOver(sender As Object, e As DragEventArgs)
        If Not Mod_Funktionen.strFavDragDropObject = "FavMenü" Then
            Mod_Funktionen.strFavDragDropObject = "Widgets"
            Mod_DragAndDrop.Panel_DragOver(sender, e, Me)
        End If
    End Sub

    Private Sub StackPanel_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Mod_DragAndDrop.Panel_ReorderDrag(sender, e, Me)
    End Sub
    ''' <summary>
    ''' The flag is set on move rather than on press, so WPFav_Drop sees whichever list's item was
    ''' last moved with the left button held.
    ''' </summary>
    Private Sub StackPanel_MouseMove(sender As Object, e As MouseEventArgs)
        Mod_DragAndDrop.Panel_ReOrderMouseMove(sender, e, Me)
        If e.LeftButton = MouseButtonState.Pressed Then
            Mod_Funktionen.strFavDragDropObject = "Widgets"
        End If
    End Sub

    ''' <summary>
    ''' The condition reduces to "the original source is the ScrollViewer or the WrapPanel itself",
    ''' so the menu opens only on empty space and not when right-clicking inside a widget.
    ''' </summary>
    Private Sub ScrollViewer_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        'ContextMenü anzeigen
        If Not (e.OriginalSource.GetType().Name <> "ScrollViewer" And e.OriginalSource.GetType().Name <> "WrapPanel") Then

            Dim ClickedOn As Object = CType(e.OriginalSource, Object)

            'Open Regler
            Dim ClickMI_OpenRegler As New MenuItem() With {
                .Header = "Widgets hinzufügen",
                .Tag = e.Source,
                .Template = CType(Application.Current.TryFindResource("Template_ContextMenuSub"), ControlTemplate),
                .Icon = "Medien\Icons\neu_24px.png"
                }
            ' Button_Click opens the widget selection page through the lock screen.
            AddHandler ClickMI_OpenRegler.Click, AddressOf Button_Click

            'ContextMenu erstellen und anzeigen
            Dim ContextMenu_NoteTabs As New ContextMenu With {.Template = CType(Application.Current.FindResource("Template_ContextMenu"), ControlTemplate)}
            ContextMenu_NoteTabs.Items.Add(ClickMI_OpenRegler)

            'Zoom berücksichtigen
            Dim actScaleTransform = TryCast(ContextMenu_NoteTabs.LayoutTransform, ScaleTransform)
            If actScaleTransform Is Nothing Then
                actScaleTransform = New ScaleTransform(Mod_Funktionen.dblActZoomValue, Mod_Funktionen.dblActZoomValue)
                ContextMenu_NoteTabs.LayoutTransform = actScaleTransform
            End If

            ' Opening without a PlacementTarget leaves the menu at its default placement at the
            ' mouse pointer.
            ContextMenu_NoteTabs.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Reloads all three areas between two loading-display calls. Because LoadElements_Favoriten is
    ''' an Async Sub, the closing call can run while the favourites are still being read.
    ''' </summary>
    Private Sub RefreshData(sender As Object, e As RoutedEventArgs)
        'Loadingbar
        Mod_Funktionen.SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        'Widgets laden 
        SetWidgets()

        'Verlauf laden
        LoadElements_Verlauf()

        'Favoriten laden
        LoadElements_Favoriten()

        '--Ladebildschirm Funktion
        Mod_Funktionen.SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub

    ''' <summary>
    ''' Right-clicks on the widget panel go through the same source filter as those on the scroll
    ''' viewer.
    ''' </summary>
    Private Sub WPFav_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ScrollViewer_MouseRightButtonUp(sender, e)
    End Sub

    ''' <summary>
    ''' Cleared to an empty string by both handlers below.
    ''' </summary>
    Dim strAdminIdentifier As String

    ''' <summary>
    ''' The sender is stopped through a late-bound call, so the handler runs once per start of
    ''' whatever object raised it.
    ''' </summary>
    Private Sub CheckAdminIdentifier(sender As Object, e As EventArgs)
        sender.stop
        strAdminIdentifier = ""

    End Sub
    ''' <summary>
    ''' Besides stopping and clearing, this variant leaves admin mode and returns the main window
    ''' title colour to the default black.
    ''' </summary>
    Private Sub CheckAdminIdentifierClose(sender As Object, e As EventArgs)
        sender.stop
        strAdminIdentifier = ""
        Mod_Funktionen.boolAdminMode = False
        Mod_Funktionen.MainWindow_Global.TitleForeground = clsThememanager.Default_Black
    End Sub
    ''' <summary>
    ''' Public entry for the refresh button, passing its arguments straight to RefreshData.
    ''' </summary>
    Public Sub BtnRefresh_Click(sender As Object, e As RoutedEventArgs)
        RefreshData(sender, e)
    End Sub

    ''' <summary>
    ''' Public counterparts of the favourites item handlers; MenuItem_MouseMove sets the same
    ''' "FavMenü" flag that makes WPFav_Drop ignore the drop.
    ''' </summary>
    Public Sub MenuItem_MouseDown(sender As Object, e As MouseButtonEventArgs)

        Mod_DragAndDrop.Panel_ReorderDrag(sender, e, Me)
    End Sub
    Public Sub MenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        Mod_DragAndDrop.Panel_ReOrderMouseMove(sender, e, Me)
        If e.LeftButton = MouseButtonState.Pressed Then
            Mod_Funktionen.strFavDragDropObject = "FavMenü"
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the recently used list from tblFieldValue rows of the current client and user in
    ''' group ValtaRel_Verlauf, where FieldValue holds the object ID and secondFieldValue a
    ''' timestamp text. Rows come newest first through the CAST to datetime, so a timestamp text
    ''' that SQL Server cannot convert makes the query fail, and that exception is not caught here.
    ''' </summary>
    Public Sub LoadElements_Verlauf()
        SP_Elements.Children.Clear()
        brdNoVerlauf.Visibility = Windows.Visibility.Hidden
        'Listen-Elemente vorbereiten und zu Liste hinzufügen
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT FieldIdentity, FieldValue, secondFieldValue, FieldValueID
        FROM tblFieldValue
        WHERE (((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.[Group])=@Group) AND ((tblFieldValue.FieldIdentity)=@UserID))
        ORDER BY CAST(secondFieldValue AS datetime) DESC"
        ' The client ID is bound with an explicit int type, while user ID and group rely on
        ' AddWithValue inferring the type from the .NET value.
        Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            Using conCMDResult As SqlCommand = New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conSQL)
                conCMDResult.Parameters.Add("@ClientID", SqlDbType.Int).Value = Mod_Funktionen.lngActClientID
                conCMDResult.Parameters.AddWithValue("@UserID", Mod_Funktionen.lngActUserID)
                conCMDResult.Parameters.AddWithValue("@Group", "ValtaRel_Verlauf")
                Using conRD As SqlDataReader = conCMDResult.ExecuteReader
                    If (conRD.HasRows) Then
                        Do While conRD.Read
                            Dim LabelText As String = ""
                            Dim strSubtite As String = ""

                            ' FieldValue is converted implicitly to Long, so a non-numeric value
                            ' throws here.
                            Dim lngDBObjectID As Long = conRD("FieldValue")

                            'Als Object kann sowohl ein Menüpunkt als auch ein Modul
                            Using conSqLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
                                LabelText = SQLite.GetModulName(lngDBObjectID, conSqLite)
                                strSubtite = SQLite.GetMenuPath(lngDBObjectID, conSqLite)
                            End Using

                            'Element erstellen
                            Dim ucElement As New UC_ElementAssigned() With {
                                .UC_Title = LabelText,
                                .UC_ImageSource = "/Medien/Logo/Logo.png",
                                .UC_IsImageVisibility = Visibility.Visible,
                                .UC_ImageHeight = 16.0,
                                .UC_SubTitle = strSubtite,
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .UC_BorderThickness = New Thickness(0),
                                .Margin = New Thickness(0, 0, 0, 5),
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_DDBEditText = "Bearbeiten",
                                .UC_ShowMouseOverEffect = True,
                                .UC_SubTitleWrap = TextWrapping.NoWrap
                                }

                            'Control auslegen
                            Dim objDDBmenu As ItemsControl = ucElement.ObjDDB
                            ' Each entry gets four menu actions whose handlers rely on Tag: open
                            ' and add-to-favourites carry the object ID, the single delete carries
                            ' the row key FieldValueID, and clearing everything needs no Tag.
                            Dim MI_Open_Antenne As New MenuItem() With {
                                .Header = "Öffnen",
                                .Icon = "Medien\Images\open_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_Open_Antenne)

                            Dim MI_AddToFavorite As New MenuItem With {
                                .Header = "Als Favorit speichern",
                                .Icon = "Medien\Icons\star_32px.png",
                                .Template = FindResource("Template_DDBMenuItem"),
                                .Tag = lngDBObjectID
                            }
                            objDDBmenu.Items.Add(MI_AddToFavorite)

                            Dim MI_DeleteUseEntry As New MenuItem() With {
                                .Header = "Aus Verlauf entfernen",
                                .Icon = "Medien\Images\delete2_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_DeleteUseEntry)

                            Dim MI_DeleteAll As New MenuItem() With {
                                .Header = "Gesamten Verlauf leeren",
                                .Icon = "Medien\Images\delete_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_DeleteAll)

                            'Ereignisse /Tag benötigt um weitere Funktion durchzuführen
                            MI_Open_Antenne.Tag = lngDBObjectID
                            ' The row key lets MI_Delete_Click remove exactly this history row
                            ' rather than every row for the same object.
                            MI_DeleteUseEntry.Tag = conRD("FieldValueID")
                            ucElement.Tag = lngDBObjectID
                            AddHandler MI_Open_Antenne.Click, AddressOf MI_Edit_Click
                            AddHandler MI_AddToFavorite.Click, AddressOf MI_AddToFavorite_Click
                            AddHandler MI_DeleteUseEntry.Click, AddressOf MI_Delete_Click
                            AddHandler MI_DeleteAll.Click, AddressOf MI_DeleteAll_Click
                            ' Clicking anywhere on the element opens the object too, using the
                            ' element's Tag, which holds the same object ID.
                            AddHandler ucElement.MouseUp, AddressOf MI_Edit_Click

                            SP_Elements.Children.Add(ucElement)
                        Loop
                    Else
                        brdNoVerlauf.Visibility = Windows.Visibility.Visible
                    End If
                End Using
            End Using
        End Using

        ' The count reflects the rows added; the content grid fades in 60 ms after the call, while
        ' favourites start without delay.
        TeBloTitle_Verlauf.Text = "Zuletzt verwendet" & " (" & SP_Elements.Children.Count & ")"
        AnimateWidgetFlyIn(GRD_VerlaufContent, 60)

    End Sub

    ''' <summary>
    ''' sender.tag is resolved late-bound, which works for both the MenuItem and the
    ''' UC_ElementAssigned element because both Tags were set to the object ID.
    ''' </summary>
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        'Öffnen
        Mod_Funktionen.MakeFunction(sender.tag, "")
    End Sub
    ''' <summary>
    ''' Resolves the display name and the menu ID from SQLite by object ID and hands both to
    ''' Mod_CreateMenu.AddToFavorite; this handler does not reload the favourites list itself.
    ''' </summary>
    Private Sub MI_AddToFavorite_Click(sender As Object, e As RoutedEventArgs)
        Dim strLabelText As String = ""
        'Namen herausfinden
        Using conSqLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            strLabelText = SQLite.GetModulName(sender.tag, conSqLite)
            Mod_CreateMenu.AddToFavorite(SQLite.GetMenuID(sender.tag, conSqLite), strLabelText)
        End Using

    End Sub
    Private Sub MI_Helpcenter_Click(sender As Object, e As RoutedEventArgs)
        Mod_Funktionen.OpenHelpcenter()
    End Sub

    ''' <summary>
    ''' Each LoadElements_Favoriten call increments this and keeps its own copy; the copy is
    ''' compared after every await, so an older call stops once a newer one has begun. Call A takes
    ''' 1 and awaits the reader, then call B takes 2 and clears the panel. A resumes, sees 1 against
    ''' 2 and exits, so only B fills the list.
    ''' </summary>
    Private intFavLoadVersion As Integer
    ''' <summary>
    ''' Holds each element's RenderTransform from before its fly-in, so a fly-in started while an
    ''' earlier one is still running wraps the true original rather than the earlier temporary
    ''' group.
    ''' </summary>
    Private ReadOnly dictFlyInOriginalTransform As New Dictionary(Of UIElement, Transform)

    ''' <summary>
    ''' Asynchronously rebuilds the favourites list from tblDBUserFavMenu joined to
    ''' tblSQLObjectMenu, ordered by MenuPosition. Each item gets a star on the right, open and
    ''' delete actions, and reorder handlers. The title count and fade-in are applied only by the
    ''' call that is still current.
    ''' </summary>
    Public Async Sub LoadElements_Favoriten()
        intFavLoadVersion += 1
        Dim intLoadVersion As Integer = intFavLoadVersion
        ' Clearing happens before the first await, so the panel empties at once, and a newer call
        ' clears whatever an overtaken call had already added.
        SP_Elements_Favoriten.Children.Clear()
        brdNoFavoriten.Visibility = Windows.Visibility.Hidden
        'Listen-Elemente vorbereiten und zu Liste hinzufügen
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT tblSQLObjectMenu.DBObjectID, tblDBUserFavMenu.DBUserFavMenuID
        FROM tblDBUserFavMenu INNER JOIN tblSQLObjectMenu ON tblDBUserFavMenu.DBObjectMenuID = tblSQLObjectMenu.DBObjectMenuID
        WHERE (((tblDBUserFavMenu.UserID)=@UserID))
        ORDER BY tblDBUserFavMenu.MenuPosition"

        Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            Using conCMDResult As SqlCommand = New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, conSQL)
                conCMDResult.Parameters.AddWithValue("@UserID", Mod_Funktionen.lngActUserID)
                Using conRD As SqlDataReader = Await conCMDResult.ExecuteReaderAsync()
                    ' Rechecked after each await because another call may have started while this
                    ' one was waiting.
                    If intLoadVersion <> intFavLoadVersion Then Exit Sub
                    If (conRD.HasRows) Then
                        Do While Await conRD.ReadAsync()
                            If intLoadVersion <> intFavLoadVersion Then Exit Sub
                            Dim LabelText As String = ""
                            Dim strSubtite As String = ""

                            ' The object ID comes from the joined menu table, while the favourite
                            ' row key is read further down for deletion.
                            Dim lngDBObjectID As Long = conRD("DBObjectID")

                            'Als Object kann sowohl ein Menüpunkt als auch ein Modul
                            Using conSqLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
                                LabelText = SQLite.GetModulName(lngDBObjectID, conSqLite)
                                strSubtite = SQLite.GetMenuPath(lngDBObjectID, conSqLite)
                            End Using

                            'Element erstellen
                            Dim ucElement As New UC_ElementAssigned() With {
                               .UC_Title = LabelText,
                               .UC_ImageSource = "/Medien/Logo/Logo.png",
                               .UC_IsImageVisibility = Visibility.Visible,
                               .UC_ImageHeight = 16.0,
                               .UC_SubTitle = strSubtite,
                               .UC_IsBorderVisibility = Visibility.Collapsed,
                               .UC_BorderThickness = New Thickness(0),
                               .Margin = New Thickness(0, 0, 0, 5),
                               .UC_IsEditDDBVisibility = Visibility.Visible,
                               .UC_DDBEditText = "Bearbeiten",
                               .UC_ShowMouseOverEffect = True,
                               .UC_SubTitleWrap = TextWrapping.NoWrap
                            }

                            ' A yellow star on the right marks the entry as a favourite.
                            ucElement.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"
                            ucElement.UC_IsImageRightVisibility = Visibility.Visible
                            ucElement.UC_ImageRightHeight = 16.0

                            'Control auslegen
                            Dim objDDBmenu As ItemsControl = ucElement.ObjDDB
                            Dim MI_Open_Antenne As New MenuItem() With {
                                .Header = "Öffnen",
                                .Icon = "Medien\Images\open_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_Open_Antenne)

                            Dim MI_DeleteFav As New MenuItem() With {
                                .Header = "Als Favorit entfernen",
                                .Icon = "Medien\Images\delete2_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_DeleteFav)

                            Dim MI_DeleteAllFav As New MenuItem() With {
                                .Header = "Alle Favoriten entfernen",
                                .Icon = "Medien\Images\delete_gray_24px.png",
                                .Template = FindResource("Template_DDBMenuItem")
                                }
                            objDDBmenu.Items.Add(MI_DeleteAllFav)

                            'Ereignisse /Tag benötigt um weitere Funktion durchzuführen
                            MI_Open_Antenne.Tag = lngDBObjectID
                            ' The favourite row key lets MI_DeleteFav_Click delete exactly this
                            ' favourite of the user.
                            MI_DeleteFav.Tag = conRD("DBUserFavMenuID")
                            ucElement.Tag = lngDBObjectID
                            AddHandler MI_Open_Antenne.Click, AddressOf MI_Edit_Click
                            AddHandler MI_DeleteFav.Click, AddressOf MI_DeleteFav_Click
                            AddHandler MI_DeleteAllFav.Click, AddressOf MI_DeleteAllFav_Click
                            AddHandler ucElement.MouseUp, AddressOf MI_Edit_Click

                            ' Items take part in reordering: MouseDown starts the drag and
                            ' MouseMove flags it as "FavMenü".
                            ucElement.AllowDrop = True
                            AddHandler ucElement.MouseDown, AddressOf Me.SP_Elements_Favoriten_Item_MouseDown
                            AddHandler ucElement.MouseMove, AddressOf Me.SP_Elements_Favoriten_Item_MouseMove

                            SP_Elements_Favoriten.Children.Add(ucElement)
                        Loop
                    Else
                        brdNoFavoriten.Visibility = Windows.Visibility.Visible
                    End If
                End Using
            End Using
        End Using


        ' A call that was overtaken after its last read leaves the title and the animation to the
        ' newer call.
        If intLoadVersion <> intFavLoadVersion Then Exit Sub
        TeBloTitle_Favoriten.Text = "Favoriten" & " (" & SP_Elements_Favoriten.Children.Count & ")"
        AnimateWidgetFlyIn(GRD_FavoritenContent, 0)
    End Sub

    ''' <summary>
    ''' Only after the user confirms, deletes the single history row whose FieldValueID is in the
    ''' menu item's Tag, limited to the history group and the current client, and then rebuilds the
    ''' list.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        'Löschen
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Menüpunkt aus Verlauf entfernen", "Möchten Sie diesen Menüpunkt wirklich aus dem Verlauf entfernen?", "Ja", "Nein", "", "", 0) Then
            Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblFieldValue WHERE [Group]='ValtaRel_Verlauf' AND FieldValueID=" & sender.tag & " AND ClientID=" & Mod_Funktionen.lngActClientID & "", conSQL, 0, Nothing)
            End Using
            LoadElements_Verlauf()
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, removes every history row of the current user and client, then rebuilds
    ''' the now empty list, which shows its empty-list border.
    ''' </summary>
    Private Async Sub MI_DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        'Verlauf Löschen
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Gesamten Verlauf leeren", "Möchten Sie wirklich den gesamten Verlauf leeren?", "Ja", "Nein", "", "", 0) Then
            Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblFieldValue WHERE [Group]='ValtaRel_Verlauf' AND FieldIdentity=" & Mod_Funktionen.lngActUserID & " AND ClientID=" & Mod_Funktionen.lngActClientID & "", conSQL, 0, Nothing)
            End Using
            LoadElements_Verlauf()
        End If
    End Sub

    ''' <summary>
    ''' After Panel_Drop has rearranged the list, each non-Separator item's position is written back
    ''' as its index plus one, so separators still use up a number: A, Separator, B stores A=1 and
    ''' B=3.
    ''' </summary>
    Private Sub SP_Elements_Favoriten_Drop(sender As Object, e As DragEventArgs)
        Mod_DragAndDrop.Panel_Drop(sender, e, Me)
        For lngCursor As Integer = 0 To SP_Elements_Favoriten.Children.Count - 1
            If SP_Elements_Favoriten.Children(lngCursor).GetType().Name <> "Separator" Then
                ' The Tag is read late-bound and the part before the first "|" is taken; for the
                ' items built here the Tag is a plain object ID, so Split returns it whole.
                Dim lngDBObjectID As Long = Split(CObj(SP_Elements_Favoriten.Children(lngCursor)).Tag, "|")(0)
                ' The UPDATE reaches the favourite row through its menu entry, matching both the
                ' object ID and the current user.
                Mod_Ressourcenmanager_Funktionen.strSQL = "UPDATE tblDBUserFavMenu
            SET tblDBUserFavMenu.MenuPosition = " & (lngCursor + 1) & "
            FROM tblDBUserFavMenu
            INNER JOIN tblSQLObjectMenu ON tblDBUserFavMenu.DBObjectMenuID = tblSQLObjectMenu.DBObjectMenuID
            WHERE tblSQLObjectMenu.DBObjectID = " & lngDBObjectID & "
            AND tblDBUserFavMenu.UserID = " & Mod_Funktionen.lngActUserID & ""
                SQL.ExecuteSQLString(Mod_Ressourcenmanager_Funktionen.strSQL, SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drag feedback for the favourites list is left entirely to Mod_DragAndDrop, without touching
    ''' the drag flag.
    ''' </summary>
    Private Sub SP_Elements_Favoriten_DragOver(sender As Object, e As DragEventArgs)

        Mod_DragAndDrop.Panel_DragOver(sender, e, Me)
    End Sub

    Private Sub SP_Elements_Favoriten_Item_MouseDown(sender As Object, e As MouseButtonEventArgs)

        Mod_DragAndDrop.Panel_ReorderDrag(sender, e, Me)
    End Sub

    Private Sub SP_Elements_Favoriten_Item_MouseMove(sender As Object, e As MouseEventArgs)
        Mod_DragAndDrop.Panel_ReOrderMouseMove(sender, e, Me)
        If e.LeftButton = MouseButtonState.Pressed Then
            Mod_Funktionen.strFavDragDropObject = "FavMenü"
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the favourite whose row key is in the menu item's Tag, limited
    ''' to the current user, then starts a new favourites load.
    ''' </summary>
    Private Async Sub MI_DeleteFav_Click(sender As Object, e As RoutedEventArgs)
        'Löschen
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Menüpunkt aus Favoriten entfernen", "Möchten Sie diesen Menüpunkt wirklich aus den Favoriten entfernen?", "Ja", "Nein", "", "", 0) Then
            Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblDBUserFavMenu WHERE DBUserFavMenuID=" & sender.tag & " AND UserID=" & Mod_Funktionen.lngActUserID & "", conSQL, 0, Nothing)
            End Using
            LoadElements_Favoriten()
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, deletes all favourites of the current user and reloads the list, which
    ''' then shows its empty-list border.
    ''' </summary>
    Private Async Sub MI_DeleteAllFav_Click(sender As Object, e As RoutedEventArgs)
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Gesamte Favoritenliste leeren", "Möchten Sie wirklich die gesamte Favoritenliste leeren?", "Ja", "Nein", "", "", 0) Then
            Using conSQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                SQL.ExecuteSQLString("DELETE FROM tblDBUserFavMenu WHERE UserID=" & Mod_Funktionen.lngActUserID & "", conSQL, 0, Nothing)
            End Using
            LoadElements_Favoriten()
        End If
    End Sub

    ''' <summary>
    ''' Hover feedback for a widget Border: entering deepens the shadow, and leaving restores
    ''' exactly the resting shadow that SetWidgets gives each border. The sender must be a Border,
    ''' or the cast throws.
    ''' </summary>
    Private Sub Widget_MouseEnter(sender As Object, e As MouseEventArgs)
        CType(sender, Border).Effect = New DropShadowEffect With {
                 .Color = clsThememanager.Color_Default_Black,
                 .Opacity = 0.1,
                 .BlurRadius = 35,
                 .ShadowDepth = 4,
                 .Direction = 270
                }
    End Sub
    Private Sub Widget_MouseLeave(sender As Object, e As MouseEventArgs)
        CType(sender, Border).Effect = New DropShadowEffect With {
                .Color = clsThememanager.Color_Default_Black,
                .Opacity = 0.05,
                .BlurRadius = 25,
                .ShadowDepth = 1,
                .Direction = 270
               }
    End Sub
    ''' <summary>
    ''' Start delays grow by 45 ms per widget up to 180 ms, giving 0, 45, 90, 135, 180; every widget
    ''' from the fifth on starts at 180 ms, so long lists do not keep waiting longer.
    ''' </summary>
    Private Sub AnimateWidgetsFlyIn()
        If WPFav.Children.Count <> 0 Then
            For lngCursor As Integer = 0 To WPFav.Children.Count - 1

                'BeginTime staffeln verändert keinen Unterschied

                Dim BeginTime = Math.Min(lngCursor * 45, 180)
                AnimateWidgetFlyIn(WPFav.Children(lngCursor), BeginTime)


            Next
        End If
    End Sub


    ''' <summary>
    ''' Fades the element in from opacity 0, slides it up from 18 pixels below and grows it from 97
    ''' to 100 percent over 360 ms after the given delay, easing out exponentially. It wraps the
    ''' element's original transform in a temporary group for the run. When the slide finishes, it
    ''' restores the transform, origin, cache and hit testing.
    ''' </summary>
    Private Sub AnimateWidgetFlyIn(Widget As UIElement, BeginTimeMilliseconds As Integer)

        ' ---------------------------------
        ' Eigenschaften der Animation
        ' ---------------------------------

        ' Zeitpunkt
        Dim BeginTime = TimeSpan.FromMilliseconds(BeginTimeMilliseconds)

        ' Länge
        Dim Duration = TimeSpan.FromMilliseconds(360)

        ' Geschwindigkeit (EasingFunction)
        Dim EasingFunction = New ExponentialEase With {
        .EasingMode = EasingMode.EaseOut,
        .Exponent = 5
    }

        ' ---------------------------------
        ' Die alte TranformGroup sichern
        ' und die neue TranformGroup vorbereiten
        ' ---------------------------------

        ' Alte TranformGroup (des Framework-Element)
        Dim OldTransformation As Transform = Nothing
        ' The first call for an element records its current transform; a repeat call while the
        ' entry still exists reuses the recorded original, so temporary groups never nest inside
        ' each other.
        If Not dictFlyInOriginalTransform.TryGetValue(Widget, OldTransformation) Then
            OldTransformation = Widget.RenderTransform
            dictFlyInOriginalTransform(Widget) = OldTransformation
        End If

        ' ScaleTransform updown 0.97, 0.97, 1, 1
        Dim ScaleTransform = New ScaleTransform With {
        .ScaleX = 0.97,
        .ScaleY = 0.97
    }

        ' TranslateTransform oder YTranslateTransform 0, 18
        Dim YTranslateTransform = New TranslateTransform With {
        .Y = 18
    }

        ' Neue TranformGroup vorbereiten
        Dim NewTransformation = New TransformGroup
        ' The original transform stays first in the group, so the element keeps whatever transform
        ' it had, with the scale and shift applied on top of it.
        NewTransformation.Children.Add(OldTransformation)
        NewTransformation.Children.Add(ScaleTransform)
        NewTransformation.Children.Add(YTranslateTransform)

        ' ------------------------------------
        ' Die neue TranformGroup vorbereiten
        ' ------------------------------------

        Dim AsFrameworkElement = TryCast(Widget, FrameworkElement)
        ' The origin is saved and set to the centre so the 0.97 scale shrinks the element evenly
        ' toward its middle instead of toward its top-left corner.
        Dim OldRenderTransformOrigin As Point
        If AsFrameworkElement IsNot Nothing Then
            OldRenderTransformOrigin = AsFrameworkElement.RenderTransformOrigin
            AsFrameworkElement.RenderTransformOrigin = New Point(0.5, 0.5)
        End If


        ' ---------------------------------
        ' Animation vorbereiten
        ' ---------------------------------

        ' 1. Animation für die Opacity von 0 zu 1
        Dim OpacityAnimation = New DoubleAnimation(0, 1, Duration) With {
        .BeginTime = BeginTime,
        .EasingFunction = EasingFunction
    }

        ' 2. Animation für die Verschiebung von 18 zu 0
        Dim TranslateAnimation = New DoubleAnimation(18, 0, Duration) With {
        .BeginTime = BeginTime,
        .EasingFunction = EasingFunction
    }

        ' 3. Animation für die Größe (Zoom) gleichzeitig für ScaleX und ScaleY  von 0.97 zu 1
        Dim ScaleAnimation = New DoubleAnimation(0.97, 1, Duration) With {
        .BeginTime = BeginTime,
        .EasingFunction = EasingFunction
    }

        ' 4. Nach Ende der Animation die alte (ursprüngliche) TranformGroup wieder zurücksetzen. 
        '    Dies lässt die Behälter frei, erst zu diesem Zeitpunkt existiert die neue TranformGroup
        '    auch in der visuellen Struktur (aufgrund von Data-Binding wird diese beim Zuweisen
        '    bereits in eine Kopie konvertiert). Damit muss natürlich auch alle Änderungen an
        '    dieser normalen TranformGroup gemacht werden.

        AddHandler TranslateAnimation.Completed, Sub()
                                                     ' 1. Die Transformationen spendieren alle Animation.
                                                     '    Um die Werte der Animationen für weitere Änderungen zurück 
                                                     '    freizugeben, rufen wir die Methode BeginAnimation mit dem Wert null auf.
                                                     Widget.BeginAnimation(UIElement.OpacityProperty, Nothing)
                                                     ' Removing the animation returns Opacity to its
                                                     ' local value, which was set to 0 before the run, so
                                                     ' it is set to 1 here or the element would vanish.
                                                     Widget.Opacity = 1

                                                     ' Clearing the transform animations releases their
                                                     ' animated values; the group holding these
                                                     ' transforms is replaced right after.
                                                     YTranslateTransform.BeginAnimation(TranslateTransform.YProperty, Nothing)
                                                     ScaleTransform.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
                                                     ScaleTransform.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)

                                                     ' 2. Ein FrameworkElement zurücksetzen
                                                     If Widget.RenderTransform Is NewTransformation Then dictFlyInOriginalTransform.Remove(Widget)
                                                     ' The dictionary entry was removed just above only
                                                     ' when the element still shows this run's group; if
                                                     ' a newer fly-in has replaced it, the entry stays
                                                     ' for that run to restore. The original transform
                                                     ' and origin then come back.
                                                     Widget.RenderTransform = OldTransformation
                                                     If AsFrameworkElement IsNot Nothing Then
                                                         AsFrameworkElement.RenderTransformOrigin = OldRenderTransformOrigin
                                                     End If

                                                     ' 3. Cache löschen (VERY IMPORTANT).
                                                     '    WPF sorgt aus unsichtbaren Gründen nicht
                                                     '    von alleine dafür dass der Cache gelöscht wird 
                                                     Widget.CacheMode = Nothing
                                                     ' Hit testing, switched off for the duration of the
                                                     ' run, comes back here so the element reacts to the
                                                     ' mouse again.
                                                     Widget.IsHitTestVisible = True

                                                 End Sub

        ' ---------------------------------
        ' Animation starten
        ' ---------------------------------

        ' Für jede Transformation einen eigene Animation mit der GleichenDuration und BeginTime starten
        ' Das Hinzufügen der Transformation in die visuellen Struktur und zur Transformationsgruppe
        ' passiert implizit in der Methode BeginAnimation

        ' Opacity des Framework-Element unmittelbar auf 0 setzen
        Widget.Opacity = 0

        ' TranformGroup des Framework-Element unmittelbar auf die neue TranformGroup zuweisen
        Widget.RenderTransform = NewTransformation

        ' Cache erstellen, um die Animation flüssig ablaufen zu lassen
        Widget.CacheMode = New BitmapCache()

        ' Framework-Element während der Animation auslegen
        Widget.IsHitTestVisible = False

        ' Animationen starten
        Widget.BeginAnimation(UIElement.OpacityProperty, OpacityAnimation)
        ' Only TranslateAnimation carries the Completed cleanup. All three animations share
        ' duration, delay and easing so they end together, and one ScaleAnimation drives both
        ' axes.
        YTranslateTransform.BeginAnimation(TranslateTransform.YProperty, TranslateAnimation)
        ScaleTransform.BeginAnimation(ScaleTransform.ScaleXProperty, ScaleAnimation)
        ScaleTransform.BeginAnimation(ScaleTransform.ScaleYProperty, ScaleAnimation)
    End Sub

End Class
