' Prepares and persists the per-page state of the module pages. It registers each opened page
' under its database object ID, sets the shared "current module" globals in Mod_Funktionen, builds
' the page title, wires toolbar and menu handlers, and restores saved grid splitter positions.
' PageLoadStartParameter is the central entry point and must run after a page's controls exist,
' because it finds them by name and hooks their events. Most other routines read the current
' object, client and user IDs from those globals, so PageVisibleChange_ToVisible has to run
' whenever another page comes to the front. Menu structure and object titles come from the local
' SQLite database and are cached per object ID, while history, splitter sizes and per-user
' settings are written to SQL Server through the base library's field-value and SQL helpers.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports Syncfusion.Windows.Tools.Controls
Imports System.Threading
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Data.SQLite
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports cyneren.base
Imports System.Windows.Media
Imports System.Windows.Documents

Module Mod_PageSettings

#Region "PageBaseSettings"


    ''' <summary>
    ''' Object ID to title cache filled by GetDBObjectTitle. An entry stays until the process ends,
    ''' so a title changed in the SQLite database is not seen again in this session.
    ''' </summary>
    Private ReadOnly DicDBObjectTitleCache As New Dictionary(Of Long, String)

    ''' <summary>
    ''' Object ID to title-segment cache filled by GetPageTitleParts. Lists are copied on the way in
    ''' and on the way out, so callers can change the list they get without corrupting the cache.
    ''' </summary>
    Private ReadOnly DicPageTitlePartsCache As New Dictionary(Of Long, List(Of String))


    Public Sub SubPageLoadStartParameter(ByVal Page As Object, ByVal DBObjectID As Long, ByVal TeBloStartMenu As TextBlock, Optional Title As String = "", Optional SaveVerlauf As Boolean = False)
        ' Adds the sub-page or replaces an existing entry, so loading the same object ID again
        ' leaves only the newest page registered.
        If Mod_Funktionen.DicSubPages.TryGetValue(DBObjectID, vbNull) Then
            Mod_Funktionen.DicSubPages(DBObjectID) = Page
        Else
            Mod_Funktionen.DicSubPages.Add(DBObjectID, Page)
        End If

        ' The start-menu caption is only overwritten when a non-empty title and a target TextBlock
        ' are both given; otherwise the caption is left as it was.
        If Len(Title) > 0 And Not IsNothing(TeBloStartMenu) Then
            TeBloStartMenu.Text = Title
        End If

        ' SaveModulVerlauf reads the global current object ID rather than taking a parameter, so
        ' the ID has to be set first or the history would be logged for the previously active
        ' page.
        If SaveVerlauf Then
            Mod_Funktionen.lngActDBObjectID = DBObjectID
            SaveModulVerlauf()
        End If

    End Sub


    ''' <summary>
    ''' Opens a fresh SQLite connection on the current local database for each call and hands the
    ''' lookup to the base library; the connection is disposed before the name is returned.
    ''' </summary>
    Public Function FindModulname(ByVal lngDBObjectID As Object) As String
        Dim strReturn As String = ""
        Using Conn_SQLite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            strReturn = cyneren.base.SQLite.GetModulName(lngDBObjectID, Conn_SQLite)
        End Using

        Return strReturn
    End Function

    ''' <summary>
    ''' Initialises a main page in a fixed order. It runs the access check, sets the globals and
    ''' registers the page, applies the title, zoom and combobox data, builds the grid, and wires
    ''' the optional controls. It then logs the history, applies mode-specific visibility and
    ''' restores the splitters. Every handler is removed before it is added, so calling this again
    ''' for the same page does not fire the handler twice. Optional controls passed as Nothing are
    ''' simply skipped.
    ''' </summary>
    Public Sub PageLoadStartParameter(ByVal MainPagePropertys As clsMainPagePropertys,
                                      ByVal TeBloStartMenu As TextBlock,
                                      ByVal Grid_Page As Grid,
                                      Optional UC_Flexi As UC_Flexi = Nothing,
                                      Optional TxtSearch As TextBox = Nothing,
                                      Optional MTC As TabControl = Nothing,
                                      Optional MTC_More As TabControl = Nothing,
                                      Optional ClosePageButton As Button = Nothing,
                                      Optional RefreshPageButton As Button = Nothing,
                                      Optional NotchPageInButton As Button = Nothing,
                                      Optional NotchPageOutButton As Button = Nothing,
                                      Optional FavoriteButton As Button = Nothing,
                                      Optional boolReadOnly As Boolean = False,
                                      Optional SaveGridSplitterWidths As Boolean = True,
                                      Optional TimerSetData As DispatcherTimer = Nothing,
                                      Optional JumpToID As Long = 0,
                                      Optional DDBHelp As DropDownButton = Nothing,
                                      Optional SetChangehandlerAndFieldsettings As Boolean = False)
#Region "Aufbereiten der Page, alles setzen"


        ' Admin mode skips the user check procedure entirely. Otherwise an error from the
        ' procedure is shown to the user and loading still continues.
        If Not Mod_Funktionen.boolAdminMode Then
            Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                strSQL = " EXECUTE dbo.[Base_Modul_UserCheck] @intUserID= " & Mod_Funktionen.lngActUserID & ", @intDBObjectID = " & MainPagePropertys.lngDBObjectID & ", @intClientID = " & Mod_Funktionen.lngActClientID & ""

                Try
                    cyneren.base.SQL.ExecuteSQLString(strSQL, Conn_SQL)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
        End If

        ' The module name is taken from the SQLite object title, cached per object ID, so later
        ' loads of the same page do not query again.
        MainPagePropertys.strModulname = GetDBObjectTitle(MainPagePropertys.lngDBObjectID)


        ' These globals must be set before the steps below, because BuildGrid, SaveModulVerlauf,
        ' SetGridSplitters and the splitter handlers all read the current module, source and
        ' object ID from them instead of from MainPagePropertys.
        Mod_Funktionen.strActModul = MainPagePropertys.strModulname

        Mod_Funktionen.lngActSourceID = MainPagePropertys.lngSourceID
        Mod_Funktionen.lngActDBObjectID = MainPagePropertys.lngDBObjectID

        ' Same add-or-replace pattern as for sub-pages: the newest page object for an object ID
        ' always wins.
        If Mod_Funktionen.DicMainPages.TryGetValue(Mod_Funktionen.lngActDBObjectID, vbNull) Then
            Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID) = MainPagePropertys.objPage
        Else
            Mod_Funktionen.DicMainPages.Add(Mod_Funktionen.lngActDBObjectID, MainPagePropertys.objPage)
        End If

        ' Drops any DicPageUCs entry kept for this object ID, so the page starts without entries
        ' left from an earlier load.
        If Not Mod_Funktionen.DicPageUCs Is Nothing Then
            If Mod_Funktionen.DicPageUCs.ContainsKey(Mod_Funktionen.lngActDBObjectID) Then Mod_Funktionen.DicPageUCs.Remove(Mod_Funktionen.lngActDBObjectID)
        End If

        ' Pending open arguments are handed to the page's properties exactly once. The Finally
        ' block clears the global even when the late-bound assignment throws, so the arguments
        ' cannot leak into the next page that loads.
        If Not Len(Mod_Funktionen.strActOpenArgs) = 0 Then
            Try
                Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.strOpenargs = Mod_Funktionen.strActOpenArgs
            Catch ex As Exception
            Finally
                Mod_Funktionen.strActOpenArgs = ""    '#### Dies EXTREM GEFÄHRLICH!!!
            End Try
        End If

        SetPageTitle(Mod_Funktionen.strActModul, TeBloStartMenu, MainPagePropertys.lngSourceID, Mod_Funktionen.lngActDBObjectID, boolReadOnly)

        ' Zoom is only applied when it differs from 1. For example, a zoom value of 1.25 gives
        ' every MenuItem a ScaleTransform of 1.25 on both axes. An existing transform is reused
        ' and only changed when either axis differs, so repeated loads do not pile up new
        ' transform objects.
        If Not Mod_Funktionen.dblActZoomValue = 1 Then
            For Each ctrl As MenuItem In Mod_Funktionen.FindLogicalChildren(Of MenuItem)(MainPagePropertys.objPage)
                Dim scale = TryCast(ctrl.LayoutTransform, ScaleTransform)
                If scale Is Nothing Then
                    ctrl.LayoutTransform = New ScaleTransform(Mod_Funktionen.dblActZoomValue, Mod_Funktionen.dblActZoomValue)
                Else
                    If Not scale.ScaleX = Mod_Funktionen.dblActZoomValue OrElse Not scale.ScaleY = Mod_Funktionen.dblActZoomValue Then
                        scale.ScaleX = Mod_Funktionen.dblActZoomValue
                        scale.ScaleY = Mod_Funktionen.dblActZoomValue
                    End If
                End If
            Next
        End If

        Try
            If Not MainPagePropertys.objPage Is Nothing Then
                ' Reflection checks whether the page has a public SetComboboxen method, so pages
                ' without one are skipped rather than raising a late-binding error. Any failure
                ' while filling the comboboxes is ignored.
                If Not MainPagePropertys.objPage.GetType().GetMethod("SetComboboxen") Is Nothing Then
                    Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                        MainPagePropertys.objPage.SetComboboxen(Conn_SQL)
                    End Using
                End If
            End If
        Catch ex As Exception
        End Try

        If Not IsNothing(UC_Flexi) Then
            Try
                ' Builds the flexible grid for the current module, then stores its DataGrid in the
                ' page's properties so later checks such as CheckBeforeSave can reach the
                ' selection.
                UC_Flexi.BuildGrid(Mod_Funktionen.strActModul, Mod_Funktionen.lngActSourceID, Mod_Funktionen.lngActDBObjectID, True)
                Dim dgTemp As DataGrid = UC_Flexi.GetDGMain()
                MainPagePropertys.objPage.MainPagePropertys.DGFlexi = dgTemp
                RemoveHandler dgTemp.SelectionChanged, AddressOf MainPagePropertys.objPage.DGrid_Flexi_SelectionChanged
                AddHandler dgTemp.SelectionChanged, AddressOf MainPagePropertys.objPage.DGrid_Flexi_SelectionChanged
                ' With rows present, a non-zero JumpToID moves focus to that record; otherwise the
                ' first row is selected, which raises SelectionChanged on the handler just
                ' attached. An empty grid instead calls the page's btnNew_Click directly, and any
                ' error from that call is swallowed.
                If dgTemp.Items.Count > 0 Then
                    If Not JumpToID = 0 Then
                        UC_Flexi.SetFocusonID(JumpToID)
                    Else
                        dgTemp.SelectedIndex = 0
                    End If


                Else
                    Try
                        MainPagePropertys.objPage.btnNew_Click(Nothing, Nothing)
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If


        If Not TxtSearch Is Nothing Then
            ' The page object is parked in the search box's Tag because SearchFields is a shared
            ' handler and gets the page back only through sender.Tag.
            TxtSearch.Tag = MainPagePropertys.objPage
            RemoveHandler TxtSearch.TextChanged, AddressOf SearchFields
            AddHandler TxtSearch.TextChanged, AddressOf SearchFields
        End If
        If Not MTC Is Nothing Then
            RemoveHandler MTC.SelectionChanged, AddressOf SetMTCForecolor
            AddHandler MTC.SelectionChanged, AddressOf SetMTCForecolor
            Try
                If Not UC_Flexi Is Nothing Then
                    Dim dtg As DataGrid = UC_Flexi.GetDGMain
                    If Not dtg Is Nothing Then
                        ' SelectionChanged will not fire for an empty grid, so the tab colouring
                        ' is applied once by hand in that case.
                        If dtg.Items.Count = 0 Then
                            SetMTCForecolor(MTC, Nothing)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try

        End If
        If Not MTC_More Is Nothing Then
            RemoveHandler MTC_More.SelectionChanged, AddressOf SetMTCForecolor
            AddHandler MTC_More.SelectionChanged, AddressOf SetMTCForecolor
        End If
        If Not RefreshPageButton Is Nothing Then
            RemoveHandler RefreshPageButton.Click, AddressOf RefreshUCFlexi
            AddHandler RefreshPageButton.Click, AddressOf RefreshUCFlexi
        End If
        ' GoSetData is bound late on the page object. A page without that method makes AddressOf
        ' fail, and the Try makes the timer stay unwired instead of aborting the whole load.
        If Not IsNothing(TimerSetData) Then
            Try
                RemoveHandler TimerSetData.Tick, AddressOf MainPagePropertys.objPage.GoSetData
                AddHandler TimerSetData.Tick, AddressOf MainPagePropertys.objPage.GoSetData
            Catch ex As Exception

            End Try
        End If

        '#### HelpCenter-Button einstellen

        Dim MI_Context_Help As MenuItem = TryCast(MainPagePropertys.objPage.FindName("MI_Helpcenter"), MenuItem)
        ' The help, stand-alone and change-log menu items are optional and are found by name in
        ' the page's XAML namescope. Pages that lack them get no handler.
        If Not MI_Context_Help Is Nothing Then
            RemoveHandler MI_Context_Help.Click, AddressOf Mod_Funktionen.OpenHelpcenter
            AddHandler MI_Context_Help.Click, AddressOf Mod_Funktionen.OpenHelpcenter
        End If


        '#### MI_CreateAsStandAlone einstellen
        Dim MI_Context_CreateAsStandAlone As MenuItem = TryCast(MainPagePropertys.objPage.FindName("MI_CreateAsStandAlone"), MenuItem)
        If Not MI_Context_CreateAsStandAlone Is Nothing Then
            RemoveHandler MI_Context_CreateAsStandAlone.Click, AddressOf Mod_Funktionen.CreateAsStandAlone
            AddHandler MI_Context_CreateAsStandAlone.Click, AddressOf Mod_Funktionen.CreateAsStandAlone
        End If

        '#### MI_ChangeLog einstellen
        Dim MI_Context_ChangeLog As MenuItem = TryCast(MainPagePropertys.objPage.FindName("MI_ChangeLog"), MenuItem)
        If Not MI_Context_ChangeLog Is Nothing Then
            RemoveHandler MI_Context_ChangeLog.Click, AddressOf Mod_Funktionen.LoadChangeLog
            AddHandler MI_Context_ChangeLog.Click, AddressOf Mod_Funktionen.LoadChangeLog
        End If

        If Not DDBHelp Is Nothing Then
            ' The button stores itself in Tag; the click handler itself works from sender.
            DDBHelp.Tag = DDBHelp
            RemoveHandler DDBHelp.Click, AddressOf DDBHelp_Click
            AddHandler DDBHelp.Click, AddressOf DDBHelp_Click
        End If

#End Region

        ' History is written after all wiring, with the globals already pointing at this page.
        SaveModulVerlauf()

        Try
            ' In single mode the stand-alone menu item is hidden unless admin mode is active.
            ' `And` evaluates both flags, which is harmless here.
            If Mod_Funktionen.boolSingleMode And Not Mod_Funktionen.boolAdminMode Then
                Dim MI_CreateAsStandAlone As MenuItem = TryCast(MainPagePropertys.objPage.FindName("MI_CreateAsStandAlone"), MenuItem)
                If Not MI_CreateAsStandAlone Is Nothing Then
                    MI_CreateAsStandAlone.Visibility = Visibility.Collapsed
                End If
            End If
        Catch ex As Exception
        End Try

        ' The admin label shows the raw object and source IDs, for example "ObjectID: 12 |
        ' SourceID: 3".
        If Mod_Funktionen.boolAdminMode Then
            Dim Lbl_AdminInfos As Label = TryCast(MainPagePropertys.objPage.FindName("AdminInfos"), Label)
            If Not Lbl_AdminInfos Is Nothing Then
                Lbl_AdminInfos.Content = "ObjectID: " & Mod_Funktionen.lngActDBObjectID & " | SourceID: " & Mod_Funktionen.lngActSourceID
            End If
        End If

        ' Single mode cuts the page controls down. For object 87 the main window's notice menu
        ' item is collapsed. The close button keeps working only for object 81 and is hidden on
        ' all other pages. The notch-in, notch-out and favorite buttons are always hidden.
        If Mod_Funktionen.boolSingleMode Then
            If MainPagePropertys.lngDBObjectID = 87 Then
                Mod_Funktionen.MainWindow_Global.MI_OpenNotice.Visibility = Visibility.Collapsed
            End If

            If Not IsNothing(ClosePageButton) Then
                If MainPagePropertys.lngDBObjectID = 81 Then
                    RemoveHandler ClosePageButton.Click, AddressOf Mod_Funktionen.RemoveTabItem
                    AddHandler ClosePageButton.Click, AddressOf Mod_Funktionen.RemoveTabItem
                Else
                    ClosePageButton.Visibility = Visibility.Collapsed
                End If
            End If
            If Not IsNothing(NotchPageOutButton) Then
                NotchPageOutButton.Visibility = Visibility.Collapsed
            End If
            If Not IsNothing(NotchPageInButton) Then
                NotchPageInButton.Visibility = Visibility.Collapsed
            End If
            If Not IsNothing(FavoriteButton) Then
                FavoriteButton.Visibility = Visibility.Collapsed
            End If
        Else

            ' Outside single mode every supplied button is wired. Notch-in and notch-out share one
            ' handler, which has to tell them apart by sender.
            If Not IsNothing(ClosePageButton) Then
                RemoveHandler ClosePageButton.Click, AddressOf Mod_Funktionen.RemoveTabItem
                AddHandler ClosePageButton.Click, AddressOf Mod_Funktionen.RemoveTabItem
            End If
            If Not IsNothing(NotchPageInButton) Then
                RemoveHandler NotchPageInButton.Click, AddressOf NotchPageInOut
                AddHandler NotchPageInButton.Click, AddressOf NotchPageInOut
            End If
            If Not IsNothing(NotchPageOutButton) Then
                RemoveHandler NotchPageOutButton.Click, AddressOf NotchPageInOut
                AddHandler NotchPageOutButton.Click, AddressOf NotchPageInOut
            End If
            If Not IsNothing(FavoriteButton) Then
                ' The star is set from the menu entry for the current object before the click
                ' handler is attached, so it reflects the stored favorite state right after
                ' loading.
                SetFavoriteStar(FavoriteButton, GetActMenuID("", Mod_Funktionen.lngActDBObjectID))
                RemoveHandler FavoriteButton.Click, AddressOf FavContextClick
                AddHandler FavoriteButton.Click, AddressOf FavContextClick
            End If
        End If


        Try
            ' Page-specific late-bound hook called after the common setup, so it can override
            ' visibility or handlers set above; a missing method or an error in it is ignored.
            MainPagePropertys.objPage.SetPageSettings()
        Catch ex As Exception
        End Try

        ' Grid_Page only gates the call; the splitter search runs over the whole page object.
        If SaveGridSplitterWidths Then
            If Not IsNothing(Grid_Page) Then
                Try
                    SetGridSplitters(MainPagePropertys.objPage)
                Catch ex As Exception
                End Try
            End If
        End If

        ' Field settings are only applied on request.
        If SetChangehandlerAndFieldsettings Then
            Mod_Fields.SetAllFieldSettings(MainPagePropertys.objPage, MainPagePropertys.objPage)
        End If

        ' The automatic filter runs only when no specific record was asked for, so it cannot move
        ' the selection away from the JumpToID target.
        If Not IsNothing(UC_Flexi) And JumpToID = 0 Then
            UC_Flexi.SearchAndGetAutoFilter()
        End If


    End Sub

    ''' <summary>
    ''' Fills the drop-down with the user's own notes; senders that are not a DropDownButton are
    ''' ignored.
    ''' </summary>
    Private Sub DDBHelp_Click(sender As Object, e As EventArgs)
        Dim DDB_Context_Help As DropDownButton = TryCast(sender, DropDownButton)
        If Not DDB_Context_Help Is Nothing Then
            Mod_Funktionen.SetDDB_OwnNotes(DDB_Context_Help)
        End If
    End Sub

    ''' <summary>
    ''' Records that the current user opened the current object. For objects other than 87 and 81,
    ''' it upserts a per-user history timestamp and refreshes the portal's history list when not in
    ''' single mode. In admin mode that part only runs when the Windows domain matches a fixed name.
    ''' Independently of those conditions, a row is always appended to the object log when the
    ''' object maps to a positive ID. Errors inside the history block are swallowed; any other error
    ''' is shown in a message box.
    ''' </summary>
    Public Sub SaveModulVerlauf()
        Try
            Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                If Not Mod_Funktionen.lngActDBObjectID = 87 And Not Mod_Funktionen.lngActDBObjectID = 81 Then
                    If Not Mod_Funktionen.boolAdminMode Then

                        '#### Verlauf an UserWork weiterleiten
                        Try
                            ' If a history entry for this object, client and user already exists,
                            ' its second value is updated with the timestamp; otherwise a new
                            ' entry is created with the timestamp as its value. The timestamp is
                            ' always formatted with the German culture as day.month.year and
                            ' 24-hour time, whatever the machine's culture is.
                            If cyneren.base.Functions.GetFieldValue("", Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", Conn_SQL).Count > 0 Then
                                cyneren.base.Functions.UpdateFieldValue(0, "", Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", "secondFieldValue", Now.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.GetCultureInfo("de-DE")), False, Conn_SQL)
                            Else
                                cyneren.base.Functions.SetFieldValue(Now.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.GetCultureInfo("de-DE")), Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", Conn_SQL)
                            End If
                        Catch ex As Exception
                        End Try


                        Try
                            If Not Mod_Funktionen.boolSingleMode Then
                                Mod_Funktionen.Page_Portal_Global.LoadElements_Verlauf()
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        ' The comparison is made in lower case, so the domain match is
                        ' case-insensitive.
                        If Environment.UserDomainName.ToLower = "cyneren" Then

                            '#### Verlauf an UserWork weiterleiten
                            Try
                                If cyneren.base.Functions.GetFieldValue("", Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", Conn_SQL).Count > 0 Then
                                    cyneren.base.Functions.UpdateFieldValue(0, "", Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", "secondFieldValue", Now.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.GetCultureInfo("de-DE")), False, Conn_SQL)
                                Else
                                    cyneren.base.Functions.SetFieldValue(Now.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.GetCultureInfo("de-DE")), Mod_Funktionen.lngActDBObjectID, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "ValtaRel_Verlauf", "", "", Conn_SQL)
                                End If
                            Catch ex As Exception
                            End Try

                            Try
                                If Not Mod_Funktionen.boolSingleMode Then
                                    Mod_Funktionen.Page_Portal_Global.LoadElements_Verlauf()
                                End If
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                End If

                ' The log insert sits outside the conditions above, so it also runs for objects 87
                ' and 81 and in admin mode, but only when the library returns a mapped ID greater
                ' than zero.
                Dim lngTempDBObjectID As Long = cyneren.base.Functions.GetCynerenObjectID(Mod_Funktionen.lngActDBObjectID, Conn_SQL)
                If lngTempDBObjectID > 0 Then
                    ' Only the timestamp is wrapped in single quotes here; the numeric IDs and the
                    ' year are passed as bare text.
                    Dim dic As New Dictionary(Of String, String) From {{"ObjectID", lngTempDBObjectID}, {"UserID", Mod_Funktionen.lngActUserID}, {"Geschäftsjahr", Mod_Funktionen.lngActYear}, {"UserLogTimestamp", "'" & Now.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.GetCultureInfo("de-DE")) & "'"}}
                    cyneren.base.SQL.InsertInto("tblCynerenUserObjectLog", dic, Conn_SQL)
                End If

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' sender.Tag holds the page assigned in PageLoadStartParameter, so the search marks fields on
    ''' the page the text box belongs to.
    ''' </summary>
    Private Sub SearchFields(ByVal sender As Object, ByVal e As EventArgs)
        MarkSearchFields(DirectCast(sender, TextBox), sender.Tag)
    End Sub

    ''' <summary>
    ''' Runs the save checks in order and returns the message of the first one that fails: required
    ''' fields, fields marked as erroneous, the mass-change access check, and then grid selection.
    ''' When everything passes, strReturn is never assigned and Nothing is returned. Callers should
    ''' therefore treat Nothing or an empty string as "may save".
    ''' </summary>
    Public Function CheckBeforeSave(ByVal depObject As DependencyObject, Optional AllowSave As Boolean = False, Optional CheckSelectedItems As Boolean = True) As String
        Dim strReturn As String

        ' Required fields are checked first, so a form with both missing and invalid entries
        ' reports only the missing ones.
        If SetAllFields_CheckPflichtfelder(depObject) Then
            strReturn = "Eingabefelder, die mit einem roten * markiert sind, wurden nicht alle gefüllt." & vbNewLine & "Bitte prüfen Sie Ihre Eingaben und versuchen es dann erneut."
            Return strReturn
        End If

        If CheckFieldsForErrors(depObject) Then
            strReturn = "Es wurden fehlerhafte Eingaben erkannt." & vbNewLine & "Bitte prüfen Sie Ihre Eingaben und versuchen es dann erneut."
            Return strReturn
        End If

        ' A non-empty string from the mass-change access check is passed on unchanged as the
        ' failure message.
        Dim strTemp As String = SetAllFields_CheckAccessMassenänderung()
        If Len(strTemp) > 0 Then
            strReturn = strTemp
            Return strReturn
        End If

        Try
            ' The selection checks only apply to pages that expose a public GetUC_Flexi member;
            ' other pages pass straight through to the end.
            If FindPageMethod(Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID), "GetUC_Flexi") Then
                Dim dgTemp As DataGrid = DirectCast(Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetUC_Flexi, UC_Flexi).GetDGMain
                If Not Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.boolnew Then

                    ' For an existing record (boolnew False), saving needs at least one selected
                    ' grid row unless CheckSelectedItems is False.
                    If CheckSelectedItems AndAlso dgTemp.SelectedItems.Count = 0 Then
                        strReturn = "Es wurde kein Datensatz selektiert." & vbNewLine & "Bitte selektieren Sie mindestens einen Datensatz und versuchen es dann erneut."
                        GoTo Exit_Function
                    End If
                End If
                ' Sub-pages are recognised by "SubPage_" in the object's ToString and skip this
                ' check, as does any call with AllowSave. Otherwise an existing-record save is
                ' refused when the grid has no rows at all. Any exception in this block leaves
                ' strReturn as Nothing, so the save is allowed.
                If Not AllowSave AndAlso InStr(depObject.ToString, "SubPage_") = 0 Then
                    If Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.boolnew = False Then
                        If dgTemp.Items.Count = 0 Then
                            strReturn = "Datensatz kann nicht gespeichert werden." & vbNewLine & "Klicken Sie zuerst auf 'Neuer Datensatz' und versuchen es dann erneut."
                            GoTo Exit_Function
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
Exit_Function:

        Return strReturn
    End Function

    ''' <summary>
    ''' Finds every Border tagged "ToolTipError" whose third ancestor is a Panel, counts the field
    ''' as faulty, and records its enclosing tab in a set. Marking the tabs is done once at the end,
    ''' so a tab holding several faulty fields is only marked once. Borders whose tag or parent
    ''' chain cannot be evaluated are skipped silently.
    ''' </summary>
    Public Function CheckFieldsForErrors(ByVal depObject As DependencyObject) As Boolean
        Dim blnReturn As Boolean = False
        Dim hstTabItems As New System.Collections.Generic.HashSet(Of TabItem)

        For Each ctrl As Object In FindLogicalChildren(Of Border)(depObject)
            Try
                If CBool(ctrl.Tag = "ToolTipError") Then
                    Dim uiElement As Panel = TryCast(ctrl.Parent.Parent.Parent, Panel)
                    If Not uiElement Is Nothing Then
                        Dim ctlTemp As UIElement = uiElement.Children(0)

                        blnReturn = True
                        SetTabControlAndIndex(ctrl, hstTabItems)

                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        If blnReturn Then
            MarkTabsWithErrors(hstTabItems)
        End If
        Return blnReturn
    End Function

    ''' <summary>
    ''' Clears the "ToolTipError" tag on every Border under the object. The return value stays False
    ''' on every path, so callers cannot learn from it whether anything was reset.
    ''' </summary>
    Public Function ResetFieldsForErrors(ByVal depObject As DependencyObject) As Boolean
        Dim blnReturn As Boolean = False

        For Each ctrl As Object In FindLogicalChildren(Of Border)(depObject)
            Try
                If CBool(ctrl.tag = "ToolTipError") Then
                    ctrl.tag = ""
                End If
            Catch ex As Exception
            End Try
        Next
        Return blnReturn
    End Function


    ''' <summary>
    ''' Restores saved splitter positions and hooks the save and reset handlers. It does nothing
    ''' unless the global save-positions flag is set. Horizontal values set columns 0 and 1 of the
    ''' splitter's parent grid; vertical values set rows 1 and 2. These are the same layouts that
    ''' GridSplitterChange_PreviewMouseUp saves, which only writes for grids with 2 columns and 3
    ''' rows.
    ''' </summary>
    Public Sub SetGridSplitters(ByVal depObject As DependencyObject)


        If boolSaveGridSplitterPositions Then
            Dim bool_GridSplitter As Boolean = False
            ' The first GridSplitter found is enough; this avoids opening a SQL connection for
            ' pages without splitters.
            For Each ctrl As GridSplitter In FindLogicalChildren(Of GridSplitter)(depObject)
                bool_GridSplitter = True
                Exit For
            Next
            If bool_GridSplitter Then
                Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                    Dim lst_GridSplitterHorizontal As List(Of String) = cyneren.base.Functions.GetFieldValue(Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Horizontal", "", "", Conn_SQL)
                    If lst_GridSplitterHorizontal.Count > 0 Then
                        For Each ctrl As Object In FindLogicalChildren(Of GridSplitter)(depObject)
                            Try
                                If ctrl.name = "GrSplit_Horizontal" Then
                                    Dim grdcd As ColumnDefinitionCollection
                                    Dim grd As Grid = ctrl.Parent
                                    grdcd = grd.ColumnDefinitions

                                    ' The stored value has the form "left|right". The stars are
                                    ' removed and dots turned into commas before CDbl, so the
                                    ' parse depends on a comma-decimal current culture. For
                                    ' example, "1.5*|1*" becomes "1,5|1", which under such a
                                    ' culture gives star widths of 1.5 and 1. A malformed value
                                    ' throws and is swallowed, and the layout then keeps its XAML
                                    ' defaults.
                                    Dim strTemp As String = Replace(Replace(lst_GridSplitterHorizontal(0), "*", ""), ".", ",")
                                    grdcd(0).Width = New GridLength(CDbl(Split(strTemp, "|")(0)), GridUnitType.Star)
                                    grdcd(1).Width = New GridLength(CDbl(Split(strTemp, "|")(1)), GridUnitType.Star)
                                End If

                            Catch ex As Exception
                            End Try
                        Next
                    End If
                    Dim lst_GridSplitterVertical As List(Of String) = cyneren.base.Functions.GetFieldValue(Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Vertical", "", "", Conn_SQL)
                    If lst_GridSplitterVertical.Count > 0 Then
                        For Each ctrl As Object In FindLogicalChildren(Of GridSplitter)(depObject)
                            Try
                                If ctrl.name = "GrSplit_Vertical" Then
                                    Dim grdrd As RowDefinitionCollection
                                    Dim grd As Grid = ctrl.Parent
                                    grdrd = grd.RowDefinitions
                                    ' Same parsing as the horizontal case, but applied to rows 1
                                    ' and 2 instead of columns.
                                    Dim strTemp As String = Replace(Replace(lst_GridSplitterVertical(0), "*", ""), ".", ",")
                                    grdrd(1).Height = New GridLength(CDbl(Split(strTemp, "|")(0)), GridUnitType.Star)
                                    grdrd(2).Height = New GridLength(CDbl(Split(strTemp, "|")(1)), GridUnitType.Star)
                                End If

                            Catch ex As Exception
                            End Try
                        Next
                    End If

                End Using
            End If

            '#### Ende: Die im Grid befindlichen Splitter bearbeiten

            For Each ctrl As Object In FindLogicalChildren(Of GridSplitter)(depObject)
                ' Handlers are attached even when nothing was stored, so the first drag on a fresh
                ' page creates the stored value.
                Try
                    If ctrl.name = "GrSplit_Horizontal" Then
                        Dim Split_Horizontal As GridSplitter = ctrl

                        RemoveHandler Split_Horizontal.PreviewMouseUp, AddressOf GridSplitterChange_PreviewMouseUp
                        RemoveHandler Split_Horizontal.MouseDoubleClick, AddressOf GridSplitterReset_MouseDoubleClick
                        AddHandler Split_Horizontal.PreviewMouseUp, AddressOf GridSplitterChange_PreviewMouseUp
                        AddHandler Split_Horizontal.MouseDoubleClick, AddressOf GridSplitterReset_MouseDoubleClick
                    End If
                    If ctrl.name = "GrSplit_Vertical" Then
                        Dim Split_Vertical As GridSplitter = ctrl

                        RemoveHandler Split_Vertical.PreviewMouseUp, AddressOf GridSplitterChange_PreviewMouseUp
                        RemoveHandler Split_Vertical.MouseDoubleClick, AddressOf GridSplitterReset_MouseDoubleClick
                        AddHandler Split_Vertical.PreviewMouseUp, AddressOf GridSplitterChange_PreviewMouseUp
                        AddHandler Split_Vertical.MouseDoubleClick, AddressOf GridSplitterReset_MouseDoubleClick
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the save button caption: "Neuer Datensatz" for a new record and "Änderungen speichern"
    ''' otherwise.
    ''' </summary>
    Public Sub SetTitle_NewOrSave(ByVal boolNew As Boolean, ByVal Teblo As TextBlock)

        If boolNew Then
            Teblo.Text = "Neuer Datensatz"
        Else
            Teblo.Text = "Änderungen speichern"
        End If

    End Sub

    ''' <summary>
    ''' Returns True when closing would lose work. For modules whose name starts with "Kataster-", a
    ''' disabled grid is taken to mean editing is in progress. For all other modules the page's
    ''' lstCheckChanges must be non-empty. Any exception returns False. A Kataster module without a
    ''' grid falls through to the default False.
    ''' </summary>
    Public Function CheckNotSavedBeforeClose() As Boolean
        Dim boolReturn As Boolean
        Try
            If Left(Mod_Funktionen.strActModul, 9) = "Kataster-" Then
                Dim UCFlexi_Temp As UC_Flexi = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetUC_Flexi
                If Not IsNothing(UCFlexi_Temp) Then
                    If UCFlexi_Temp.IsEnabled = False Then
                        Return True 'Kataster-Page
                    Else
                        Return False 'Kataster-Page
                    End If
                End If
            Else
                Try
                    If Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).MainPagePropertys.lstCheckChanges.count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End If
        Catch ex As Exception
            Return False
        End Try

        Return boolReturn
    End Function

    ''' <summary>
    ''' Points the shared globals back at this page when it becomes visible again, so helpers that
    ''' work from the globals (history, splitters, save checks) act on the visible page.
    ''' </summary>
    Public Sub PageVisibleChange_ToVisible(ByVal MainPagePropertys As clsMainPagePropertys)
        Mod_Funktionen.strActModul = MainPagePropertys.strModulname
        Mod_Funktionen.lngActSourceID = MainPagePropertys.lngSourceID
        Mod_Funktionen.lngActDBObjectID = MainPagePropertys.lngDBObjectID
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no page is registered for the ID and when the registered page is
    ''' not a T.
    ''' </summary>
    Public Function GetPage(Of T As Class)(dbObjectId As Long) As T
        If Not Mod_Funktionen.DicMainPages.ContainsKey(dbObjectId) Then
            Return Nothing
        End If

        Return TryCast(Mod_Funktionen.DicMainPages(dbObjectId), T)
    End Function


    ''' <summary>
    ''' Rebuilds the title as inline runs joined by " › ", with only the last segment in semibold.
    ''' For example, parts [Verwaltung, Stammdaten, Kunden] show as "Verwaltung › Stammdaten ›
    ''' Kunden" with "Kunden" bold. Settings and notes pages show only the application title. A
    ''' Nothing TextBlock leaves everything unchanged.
    ''' </summary>
    Public Sub SetPageTitle(ByVal Modul As String, ByVal Txt As TextBlock, ByVal SourceID As Long, ByVal DBObjectID As Long, ByVal Lesend As Boolean)
        If Not Txt Is Nothing Then

            Dim titleParts As List(Of String)
            If Modul = "Einstellungen" OrElse Modul = "Notizen" Then
                titleParts = New List(Of String) From {Mod_Funktionen.strActApplicationTitle}
            Else
                titleParts = GetPageTitleParts(Modul, DBObjectID)
            End If

            Txt.Inlines.Clear()

            ' The font size comes from the application resource "Sizes_PageTitle". FindResource
            ' throws when that key is missing, so the resource has to be defined.
            Dim sizePageTitle = Application.Current.FindResource("Sizes_PageTitle")

            For i = 0 To titleParts.Count - 1
                Dim run As New Run(titleParts(i)) With {
                    .FontSize = sizePageTitle
                }
                If i = titleParts.Count - 1 Then
                    run.FontWeight = FontWeights.SemiBold
                End If

                Txt.Inlines.Add(run)

                If i < titleParts.Count - 1 Then
                    Txt.Inlines.Add(New Run(" › ") With {
                        .FontSize = sizePageTitle
                    })
                End If
            Next

            ' Read-only pages get a red, fixed 13-point suffix that is centred on the text
            ' baseline.
            If Lesend Then
                Txt.Inlines.Add(New Run("    (eingeschränkter Zugriff)") With {
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .BaselineAlignment = System.Windows.BaselineAlignment.Center,
                    .Foreground = clsThememanager.Default_Red
                })
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the menu path of the object from the SQLite menu table and appends the module name.
    ''' The result is cached per object ID, so later calls skip the five queries.
    ''' </summary>
    Private Function GetPageTitleParts(ByVal Modul As String, ByVal DBObjectID As Long) As List(Of String)
        Dim list As List(Of String) = Nothing

        If DicPageTitlePartsCache.TryGetValue(DBObjectID, list) Then
            Return New List(Of String)(list)
        End If

        Dim titleParts As New List(Of String)
        Dim titleParts_Temp As New List(Of String)

        ' #### Infos zum Modul aus ValtaRel holen
        Using Conn_SQLite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            ' One query per level, from the fourth ancestor (i = 4) down to the item itself (i =
            ' 0), so parts are gathered outermost first. The LEFT JOINs yield NULL for levels a
            ' shallow menu does not have; those come back as empty strings and are skipped. Only
            ' the first row of each query is used.
            For i As Integer = 4 To 0 Step -1
                Dim strMenuStructTemp As String
                If i > 0 Then
                    strMenuStructTemp = "tblDBObjectMenu_" & CStr(i)
                Else
                    strMenuStructTemp = "tblDBObjectMenu"
                End If

                Dim strSQL As String = "SELECT tblDBObjectMenu.DBObjectID, " & strMenuStructTemp & ".MenuName AS Menüstruktur " &
         "FROM (((tblDBObjectMenu LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_1 ON tblDBObjectMenu.DBObjectMenuParentID = tblDBObjectMenu_1.DBObjectMenuID) LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_2 ON tblDBObjectMenu_1.DBObjectMenuParentID = tblDBObjectMenu_2.DBObjectMenuID) LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_3 ON tblDBObjectMenu_2.DBObjectMenuParentID = tblDBObjectMenu_3.DBObjectMenuID) LEFT JOIN tblDBObjectMenu AS tblDBObjectMenu_4 ON tblDBObjectMenu_3.DBObjectMenuParentID = tblDBObjectMenu_4.DBObjectMenuID " &
         "WHERE tblDBObjectMenu.DBObjectID = @DBObjectID"

                Using cmdStrukt As New SQLiteCommand(strSQL, Conn_SQLite)
                    cmdStrukt.Parameters.AddWithValue("@DBObjectID", DBObjectID)
                    Using rstStrukt As SQLiteDataReader = cmdStrukt.ExecuteReader

                        If rstStrukt.Read Then
                            Dim strTemp As String = Nz(rstStrukt.GetValue(1), "")
                            If strTemp <> "" Then titleParts_Temp.Add(strTemp)
                        End If
                    End Using
                End Using
            Next
        End Using

        ' The last collected part is the item's own menu name, and the module name is appended
        ' anyway, so it is dropped when there are several. Example: [Verwaltung, Stammdaten,
        ' Kunden] becomes [Verwaltung, Stammdaten] before "Kunden" is added again.
        If titleParts_Temp.Count > 1 Then
            ' Wenn mehr als 1 Element in tblDBObjectMenu.MenuName stehen, die unterste Stufe auch entfernen, diese ist immer gleich dem aktuellen Modul.
            For i As Integer = 0 To titleParts_Temp.Count - 2
                titleParts.Add(titleParts_Temp(i))
            Next
        ElseIf titleParts_Temp.Count = 1 Then
            ' Die oberste Stufe ist die Modulengruppe: diese braucht es nur, wenn was anderes oben drüber steht.
            titleParts.Add(titleParts_Temp(0))
        End If

        ' The module name is appended without its "Kataster-" prefix. The only case that appends
        ' nothing is a single collected part equal to the full module name; for example, [Kunden]
        ' with module "Kunden" stays [Kunden]. Because that test uses the name with the prefix, a
        ' part "Bäume" with module "Kataster-Bäume" gives [Bäume, Bäume].
        Dim modulname As String = Replace(Modul, "Kataster-", "")
        If titleParts.Count = 0 Then
            titleParts.Add(modulname)
        ElseIf titleParts.Count <> 1 OrElse titleParts(0) <> Modul Then
            titleParts.Add(modulname)
        End If

        DicPageTitlePartsCache(DBObjectID) = New List(Of String)(titleParts)

        Return titleParts
    End Function

    ''' <summary>
    ''' Returns the DBObjectMenuID of the last matching row, or 0 when the object has no menu entry.
    ''' </summary>
    Private Function FindObjectMenuID(ByVal ObjectID As Long, ByVal Conn_SQLite As SQLiteConnection) As Long
        Dim lngReturn As Long

        Dim strSQL As String = "SELECT DBObjectMenuID
        FROM tblDBObjectMenu
        WHERE (((DBObjectID)=" & ObjectID & "))"

        Using CMD As New SQLiteCommand(strSQL, Conn_SQLite)
            Using RST As SQLiteDataReader = CMD.ExecuteReader
                While RST.Read
                    lngReturn = Nz(RST.GetValue(0), 0)
                End While
            End Using
        End Using

        Return lngReturn
    End Function

    ''' <summary>
    ''' Looks up the object title once per ID. A missing row or a NULL title is cached as an empty
    ''' string, so it is not queried again either.
    ''' </summary>
    Private Function GetDBObjectTitle(dbObjectId As Long) As String
        Dim strReturn As String = Nothing

        If DicDBObjectTitleCache.TryGetValue(dbObjectId, strReturn) Then
            Return strReturn
        End If

        Using Conn_SQLite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            Dim strSQL As String = "SELECT ObjectTitle FROM tblDBObject WHERE DBObjectID=@DBObjectID"

            Using CMD As New SQLiteCommand(strSQL, Conn_SQLite)
                CMD.Parameters.AddWithValue("@DBObjectID", dbObjectId)
                strReturn = Nz(CMD.ExecuteScalar, "")
                DicDBObjectTitleCache(dbObjectId) = strReturn
                Return strReturn
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Walks up the menu tree from lngParentID. When the row has a parent, the method recurses with
    ''' the parent's ID and this row's name; at a root row, the root's name is joined to the name
    ''' handed down by " › ". Example: called with child C, whose parent is root R, it recurses to R
    ''' with "C" and returns "R › C". An unknown ID returns an empty string.
    ''' </summary>
    Public Function FindParentMenuStructure(ByVal lngParentID As Long, ByVal Conn_SQLite As SQLiteConnection, Optional MenuName As String = "") As String
        Dim strReturn As String = ""


        strSQL = "SELECT tblDBObjectMenu.MenuName, tblDBObjectMenu.DBObjectMenuParentID
        FROM tblDBObjectMenu
        WHERE (((tblDBObjectMenu.DBObjectMenuID)=" & lngParentID & "))"

        Using CMD As New SQLiteCommand(strSQL, Conn_SQLite)
            Using RST As SQLiteDataReader = CMD.ExecuteReader
                While RST.Read
                    Dim strTemp As String = Nz(RST.GetValue(0), "")

                    If RST.GetValue(1) > 0 Then
                        strReturn = FindParentMenuStructure(RST.GetValue(1), Conn_SQLite, strTemp)
                        Exit While
                    Else
                        If Len(MenuName) > 0 Then
                            strTemp &= " › " & MenuName
                        End If
                        strReturn = strTemp

                    End If
                End While
            End Using
        End Using

        Return strReturn
    End Function

    Public Sub SetPageIcon(ByVal PageImage As Controls.Image, ByVal Modul As String)

        For t As Integer = 0 To Mod_Funktionen.lstAllMenus.Count - 1
            ' Stops at the first menu with a matching header, even when that menu has no icon. The
            ' icon is a path relative to the ValtaRel assembly's pack URI.
            If Mod_Funktionen.lstAllMenus(t).Header = Modul Then
                ' Concatenating with Nothing turns the icon value into a string so that Len
                ' measures its text; a matching menu with an empty icon leaves the image
                ' unchanged.
                If Not IsNothing(Mod_Funktionen.lstAllMenus(t).Icon) AndAlso Len(Mod_Funktionen.lstAllMenus(t).Icon & Nothing) > 0 Then
                    PageImage.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/" & Mod_Funktionen.lstAllMenus(t).Icon & ""))
                End If
                Exit For
            End If
        Next

    End Sub
#End Region

#Region "PageSettings"

    ''' <summary>
    ''' Returns a dictionary from property code description to the current user's stored value for
    ''' the module's object. The function name is used as the result variable, so an early exit
    ''' returns the empty dictionary created here.
    ''' </summary>
    Public Function LoadPageSettings(ByVal Modul As String) As Dictionary(Of String, String)
        If IsNothing(LoadPageSettings) Then
            LoadPageSettings = New Dictionary(Of String, String)
        End If

        Dim strTemp As String = ""
        Dim lngDBObjectID As Long

        Dim lngDBObjectPropertyID As Long
        Dim strSQL As String


        Using Conn_SQLite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase, "", True)
            ' ##### zuerst die ObjectID besorgen


            strSQL = "SELECT tblDBObjectMenu.DBObjectID
            FROM tblDBObjectMenu
            WHERE (((tblDBObjectMenu.MenuName)=@MenuName))"
            ' When several menu entries share the name, the last row read wins.
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Cmd.Parameters.AddWithValue("@MenuName", Modul & "")

                Using RstData As SQLiteDataReader = Cmd.ExecuteReader()
                    While RstData.Read()
                        lngDBObjectID = Nz(RstData.GetValue(0), 0)
                    End While
                End Using


            End Using
            ' An empty module name falls back to the current object ID; if no object is found
            ' either way, the empty dictionary is returned.
            If Len(Modul) = 0 And Mod_Funktionen.lngActDBObjectID > 0 Then
                lngDBObjectID = Mod_Funktionen.lngActDBObjectID
            End If
            If lngDBObjectID = 0 Then
                Exit Function
            End If

            strSQL = "SELECT tblDBObjectProperty.DBObjectPropertyID, tblDBObjectProperty.CodeDescription
            FROM tblDBObjectProperty
            WHERE (((tblDBObjectProperty.DBObjectID)=" & lngDBObjectID & "))"
            ' A new SQL Server connection is opened for every property row. Properties without a
            ' user row are simply missing from the result. If two rows end up with the same code
            ' description, Dictionary.Add throws; that exception is not caught here and goes up to
            ' the caller.
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Using RstData As SQLiteDataReader = Cmd.ExecuteReader()
                    While RstData.Read()
                        lngDBObjectPropertyID = Nz(RstData.GetValue(0), 0)
                        strTemp = Nz(RstData.GetValue(1), "")
                        ' ##### Finden, ob es einen User-Eintrag gibt


                        strSQL = "SELECT tblDBObjectUserProperty.UserPropertyValue
                        FROM tblDBObjectUserProperty
                        WHERE UserClientAccessID=" & Mod_Funktionen.lngActUserClientAccessID & " AND DBObjectPropertyID=" & lngDBObjectPropertyID & ""

                        Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                            Using Cmd4 As New SqlCommand(strSQL, Conn_SQL)
                                Using rst4 As SqlDataReader = Cmd4.ExecuteReader
                                    While rst4.Read
                                        LoadPageSettings.Add(strTemp, rst4.GetValue(0))
                                    End While
                                End Using
                            End Using
                        End Using
                    End While
                End Using
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Saves one user value for a page property. The object is resolved from the menu name when
    ''' DBObjectID is 0, and the property is resolved by its code description. If either lookup
    ''' comes back as 0, the method returns without writing anything. The value is then updated if
    ''' the user already has a row, or inserted if not.
    ''' </summary>
    Public Sub SavePageSettings(ByVal DBObjectID As Long, ByVal Modul As String, ByVal CodeDescription As String, ByVal strValue As String)
        Dim lngDBObjectPropertyID As Long
        Dim strSQL As String
        Using Conn_SQLite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(Mod_Funktionen.strActSQLiteDatabase)
            If DBObjectID = 0 Then
                ' ##### zuerst die ObjectID besorgen


                strSQL = "SELECT tblDBObjectMenu.DBObjectID
                FROM tblDBObjectMenu
                WHERE (((tblDBObjectMenu.MenuName)=@MenuName))"
                Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                    Cmd.Parameters.AddWithValue("@MenuName", Modul & "")

                    Using RstData As SQLiteDataReader = Cmd.ExecuteReader()
                        While RstData.Read()
                            DBObjectID = Nz(RstData.GetValue(0), 0)
                        End While

                    End Using
                End Using
            End If
            If DBObjectID = 0 Then
                Exit Sub
            End If

            strSQL = "SELECT tblDBObjectProperty.DBObjectPropertyID
            FROM tblDBObjectProperty
            WHERE (((tblDBObjectProperty.CodeDescription)=@CodeDescription) AND ((tblDBObjectProperty.DBObjectID)=" & DBObjectID & "));"
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Cmd.Parameters.AddWithValue("@CodeDescription", CodeDescription & "")
                Using RstData As SQLiteDataReader = Cmd.ExecuteReader()
                    While RstData.Read()
                        lngDBObjectPropertyID = Nz(RstData.GetValue(0), 0)
                    End While
                End Using
            End Using
            If lngDBObjectPropertyID = 0 Then
                Exit Sub
            End If
        End Using
        ' ##### Finden, ob es einen User-Eintrag gibt


        Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
            ' Existence is tested for this property and this user access ID only, so each user
            ' keeps one value per property.
            strSQL = "SELECT DBObjectPropertyID
            FROM tblDBObjectUserProperty
            WHERE (DBObjectPropertyID = " & lngDBObjectPropertyID & ") AND UserClientAccessID=" & Mod_Funktionen.lngActUserClientAccessID

            Using Cmd As New SqlCommand(strSQL, Conn_SQL)
                Using Rst As SqlDataReader = Cmd.ExecuteReader
                    If Rst.HasRows Then
                        ' Single quotes in the value are doubled so the literal stays intact
                        ' inside the SQL text. An UPDATE error is shown to the user, while an
                        ' insert error in the other branch goes up to the caller.
                        strSQL = "UPDATE tblDBObjectUserProperty SET UserPropertyValue = '" & Replace(strValue, "'", "''") & "'
                        WHERE UserClientAccessID=" & Mod_Funktionen.lngActUserClientAccessID & " AND DBObjectPropertyID = " & lngDBObjectPropertyID & ""

                        Try
                            cyneren.base.SQL.ExecuteSQLString(strSQL, Conn_SQL)
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Else
                        Dim dic As New Dictionary(Of String, String) From {{"UserClientAccessID", Mod_Funktionen.lngActUserClientAccessID}, {"DBObjectPropertyID", lngDBObjectPropertyID}, {"UserPropertyValue", "'" & Replace(strValue, "'", "''") & "'"}}
                        cyneren.base.SQL.InsertInto("tblDBObjectUserProperty", dic, Conn_SQL)
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Configures the shared edit-table control for the key stored in the global edit-control name.
    ''' It sets the table to edit, the title, the query, the column descriptions (caption and field
    ''' name first, separated by "|") and the field definitions. Each field definition starts with a
    ''' fixed value from the current context or with nothing, followed by "++"-separated settings.
    ''' An unknown key leaves the control untouched.
    ''' </summary>
    Public Sub GetEditTableValues(ByVal UC As UC_EditTableValues)
        Dim strSQL As String = ""

        'Bei neuen EditTables bitte anpassen
        Select Case Mod_Funktionen.strActEditControl
            Case "dynamic_kraftstoffe"
                strSQL = "SELECT *
                FROM tblKraftstoffe
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & " AND [Year]=" & Mod_Funktionen.lngActYear & "
                ORDER BY Kraftstoff"
                UC.strEditTable = "tblKraftstoffe"
                UC.strTitle = "Kraftstoffe verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Kraftstoffe|Kraftstoff|300|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Kraftstoff", "++Text++1++Kraftstoff++1"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0"},
                    {"Year", Mod_Funktionen.lngActYear & "++Zahl++0"}
                }
            Case "dynamic_materialgruppe"
                strSQL = "SELECT *
                FROM tblMaterialgruppe
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & "
                ORDER BY Materialgruppe"
                UC.strEditTable = "tblMaterialgruppe"
                UC.strTitle = "Materialgruppen verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Materialgruppe|Materialgruppe|300|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Materialgruppe", "++Text++1++Materialgruppe++1"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0"}
                }
            Case "dynamic_materiallager"
                Dim lngDefaultID As Long

                ' The default storage ID comes from the getNextNumber procedure for this client
                ' and is fixed as the LagerArtID value in the field definitions.
                Using Conn_Sql As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                    lngDefaultID = cyneren.base.SQL.GetSingleStringFromSQL("EXECUTE getNextNumber @strTable = '[tblLagerart]', @strField = '[LagerArtID]', @intClientID = " & Mod_Funktionen.lngActClientID & ", @intYear = 0, @boolIsNumber = 0", Conn_Sql, 0)
                End Using

                strSQL = "SELECT *
                    FROM tblLagerart
                    WHERE ClientID=" & Mod_Funktionen.lngActClientID & "
                    ORDER BY Lagerart"
                UC.strEditTable = "tblLagerart"
                UC.strTitle = "Lager verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Lager|Lagerart|300|0",
                    "Farbe|Farbe|80|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Lagerart", "++Text++1++Lager++1"},
                    {"Farbe", Application.Current.FindResource("Default_Blue_Light").ToString & "++Text++0++Farbe++0"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0"},
                    {"LagerArtID", lngDefaultID & "++Zahl++0"}
                }
            Case "dynamic_pflegegänge"
                ' The open arguments are consumed here and cleared at once. Their value, used as
                ' BestandsNr, filters the query and is preset in the field definitions.
                Dim strOpenArgsTemp As String = Mod_Funktionen.strActOpenArgs
                Mod_Funktionen.strActOpenArgs = ""

                ' Lookup query for the combo column: it lists every care step for the current year
                ' and client, labelled with the problem number and activity.
                Dim strSQLTemp As String = "SELECT tblLeistungPflegegang.LeistungPflegegangID, [tbl Leistungsbereiche].ProbNr + ' ' + [tbl Leistungsbereiche].Tätigkeit AS Tät, [tbl Leistungsbereiche].LE, STR(tblLeistungPflegegang.Sorting) + '. ' + tblLeistungPflegegang.Description AS Sort
                FROM tblLeistungPflegegang INNER JOIN [tbl Leistungsbereiche] ON tblLeistungPflegegang.ProbNr = [tbl Leistungsbereiche].ProbNr AND tblLeistungPflegegang.ClientID = [tbl Leistungsbereiche].ClientID AND tblLeistungPflegegang.Year = [tbl Leistungsbereiche].Year
                WHERE ([tbl Leistungsbereiche].Year = " & Mod_Funktionen.lngActYear & ") AND ([tbl Leistungsbereiche].ClientID = " & Mod_Funktionen.lngActClientID & ")"

                strSQL = "SELECT *
                FROM tblBestandsPflege
                WHERE BestandsNr=" & strOpenArgsTemp & ""
                UC.strEditTable = "tblBestandsPflege"
                UC.strTitle = "Pflegegänge verwalten"
                UC.strQuery = strSQL
                ' The first column description has two extra parts, a display field and the lookup
                ' query, which makes it a combo column.
                UC.strlst = New List(Of String) From {
                    "Tätigkeit und Pflegegang|LeistungPflegegangID|500|0|Tät|" & strSQLTemp,
                    "Menge|BestPflMenge|100|0",
                    "Durchgänge|AnzDurchgang|80|0",
                    "Gesamtmenge|GesamtMenge|125|1"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"LeistungPflegegangID", "++Combo++1++Tätigkeit und Pflegegang++1++LeistungPflegegangID++Tät++Tät|Text++" & strSQLTemp},
                    {"BestPflMenge", "++Zahl++1++Menge++1"},
                    {"AnzDurchgang", "++Zahl++1++Durchgänge++0"},
                    {"BestandsNr", strOpenArgsTemp & "++Zahl++0++Durchgänge++0"},
                    {"Year", Mod_Funktionen.lngActYear & "++Zahl++0++0"}
                }

            Case "dynamic_spezialitätenkategorie"
                strSQL = "SELECT [tblErsatzteilGruppe].[ErsatzGrID], [tblErsatzteilGruppe].[Ersatzteilgruppe], [tblErsatzteilGruppe].[ClientID], [tblErsatzteilGruppe].[Ressource]
                FROM tblErsatzteilGruppe WHERE [tblErsatzteilGruppe].[ClientID] = " & Mod_Funktionen.lngActClientID & " AND [tblErsatzteilGruppe].[Ressource] = 'Personal' 
                ORDER BY [tblErsatzteilGruppe].[Ersatzteilgruppe]"
                UC.strEditTable = "tblErsatzteilGruppe"
                UC.strTitle = "Kategorien verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Gruppenname|Ersatzteilgruppe|500|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Ersatzteilgruppe", "++Text++1++Gruppenname++1"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0++0"},
                    {"Ressource", "Personal++Text++0++0"}
                }

            Case "dynamic_spezialitätenartikelart"
                strSQL = "SELECT * 
                FROM tblErsatzteilGruppe INNER JOIN tblErsatzteilDetails ON tblErsatzteilGruppe.ErsatzGrID = tblErsatzteilDetails.ErsatzGrID 
                WHERE (((tblErsatzteilGruppe.Ressource)='Personal'))"
                UC.strEditTable = "tblErsatzteilDetails"
                UC.strTitle = "Kategorien verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Artikelbeschreibung|Langtext|200|0",
                    "Artikelnummer|ArtNr|200|0",
                    "Sonstiges|Sonstiges|200|0",
                    "Intervall|Intervall|80|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Kennzeichen", "++Text++1++Gruppenname++1"},
                    {"Langtext", "++Text++1++Gruppenname++1"},
                    {"Sonstiges", "++Text++1++Gruppenname++1"},
                    {"ArtNr", "++Text++1++Gruppenname++1"},
                    {"ErsatzGrID", "++Text++1++Gruppenname++1"},
                    {"Intervall", "++Zahl++0++0"}
                }

            Case "dynamic_materialzugänge"
                strSQL = "SELECT *
                FROM tblLager
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & " AND [Year]=" & Mod_Funktionen.lngActYear & "
                ORDER BY Datum"
                UC.strEditTable = "tblLager"
                UC.strTitle = "Zu/Abgänge verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Datum|Datum|100|0",
                    "Material|Material|300|0",
                    "Menge|Menge|100|0",
                    "Bemerkung|Bemerkung|300|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Datum", "++Datum++1++Datum++1"},
                    {"Material", "++Text++1++Material++1"},
                    {"Menge", "++Zahl++1++Menge++1"},
                    {"Bemerkung", "++Text++1++Bemerkung++0"},
                    {"User", Mod_Funktionen.strActUsername & "++Text++0++0"},
                    {"Timestamp", Now & "++Zeit++0++0"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0++0"}
                }

            Case "dynamic_tanklager"
                strSQL = "SELECT *
                FROM tblTanklagerOrt
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & "
                ORDER BY Tanklager"
                UC.strEditTable = "tblTanklagerOrt"
                UC.strTitle = "Tanklager verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Tanklager|Tanklager|300|0"
                }

                UC.DicTableFields = New Dictionary(Of String, String) From {
                    {"Tanklager", "++Text++1++Tanklager++1"},
                    {"ClientID", Mod_Funktionen.lngActClientID & "++Zahl++0++0"}
                }

            Case "dynamic_aufträge_new"
                UC.strEditTable = "tblAuftragserinnerung"
                UC.ShowOnlyNew = True
                UC.strTitleForNew = "Neuer Auftrag"
                ' Date, issuer and customer are read late-bound from the current page, so that
                ' page must provide GetDate, GetPersNr and GetKundennummer.
                Dim datDate As Date = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetDate
                Dim strPersNr As String = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetPersNr
                Dim lngKundennummer As Long = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetKundennummer

                ' A date left empty is Date.MinValue.
                If datDate.Date = Date.MinValue Then
                    ' Each check overwrites strError, so when several checks fail the message from
                    ' the last one wins. For example, a missing date and a missing customer
                    ' together report the customer message. Any failure leaves the control in its
                    ' error state without field definitions.
                    UC.boolError = True
                    UC.strError = "Um einen Auftrag anlegen zu können, muss zuerst ein Datum eingetragen werden."
                End If
                If lngKundennummer = 0 Then
                    UC.boolError = True
                    UC.strError = "Um einen Auftrag anlegen zu können, muss zuerst ein Empfänger eingetragen werden."
                End If
                If IsNothing(strPersNr) Then
                    UC.boolError = True
                    UC.strError = "Um einen Auftrag anlegen zu können, muss zuerst ein Herausgeber eingetragen werden."
                End If
                If UC.boolError Then Exit Select

                Dim lngCount As Long
                ' Makes sure the client has the two entries "1 Extern" and "2 Intern" in the group
                ' that feeds the "Auftrag für" combo; a missing entry is created, so the combo
                ' always has both choices.
                Using Conn_Sql As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, False)
                    lngCount = cyneren.base.Functions.GetFieldValue("1", "Extern", Mod_Funktionen.lngActClientID, "", "", "Ressourcenmanager|Intern|Extern", "", "", Conn_Sql).Count
                    If lngCount = 0 Then cyneren.base.Functions.SetFieldValue("1", "Extern", Mod_Funktionen.lngActClientID, "", "", "Ressourcenmanager|Intern|Extern", "", "", Conn_Sql)
                    lngCount = cyneren.base.Functions.GetFieldValue("2", "Intern", Mod_Funktionen.lngActClientID, "", "", "Ressourcenmanager|Intern|Extern", "", "", Conn_Sql).Count
                    If lngCount = 0 Then cyneren.base.Functions.SetFieldValue("2", "Intern", Mod_Funktionen.lngActClientID, "", "", "Ressourcenmanager|Intern|Extern", "", "", Conn_Sql)
                End Using
                Dim strSQL2 As String = "SELECT tblFieldValue.FieldValue, tblFieldValue.secondFieldValue
                    FROM tblFieldValue
                    WHERE (((tblFieldValue.[Group])='Ressourcenmanager|Intern|Extern') AND ((tblFieldValue.ClientID)=" & Mod_Funktionen.lngActClientID & "))"

                Dim strSQL3 As String = "SELECT Kundennummer, [Name]
                    FROM tblKunden
                    WHERE (ClientID = " & Mod_Funktionen.lngActClientID & ") AND (IsDeleted = 0) AND ([Name] <> N'')
                    ORDER BY [Name]"

                ' Unlike the other cases, the field definitions are built with SetValues on an
                ' empty dictionary instead of with a literal.
                UC.DicTableFields = New Dictionary(Of String, String)
                UC.SetValues("Merkdatum", datDate, "Datum", 0, "Datum", 1, "", "", "", "", 1)
                UC.SetValues("Name", strPersNr, "Text", 0, "Herausgeber", 1, "", "", "", "", 1)
                UC.SetValues("Kundennummer", lngKundennummer, "Combo", 1, "Kunde", 1, "Kundennummer", "Name", "Name|Text", strSQL3, 0)
                UC.SetValues("Auftrag", "", "Text", 1, "Auftragstext", 1, "", "", "", "", 1)
                UC.SetValues("AuftragFür", "", "Combo", 1, "Auftrag für", 1, "secondFieldValue", "FieldValue", "FieldValue|Text", strSQL2, 1)
                UC.SetValues("MWSt", "0", "Zahl", 1, "MwSt (%)", 1, "", "", "", "", 1)
                UC.SetValues("AuftrUnterscheid", "1000", "Zahl", 0, "AuftrUnterscheid", 1, "", "", "", "", 1)
                UC.SetValues("User", Mod_Funktionen.lngActUserID, "Zahl", 0, "User", 1, "", "", "", "", 1)
                UC.SetValues("AuftragsDatum", Now.ToShortDateString, "Datum", 0, "AuftragsDatum", 1, "", "", "", "", 1)
                UC.SetValues("Timestamp", Now, "Zeit", 0, "Timestamp", 1, "", "", "", "", 1)
                UC.SetValues("ClientID", Mod_Funktionen.lngActClientID, "Zahl", 0, "ClientID", 1, "", "", "", "", 1)

            Case "dynamic_fehlzeiten"
                strSQL = "SELECT Fehlzeiten, Kurzbez, HexFarbe, ClientID, FehlzeitenID
                FROM tblFehlzeiten
                WHERE ClientID=" & Mod_Funktionen.lngActClientID & "
                ORDER BY Fehlzeiten"

                Dim lng_Neu_FehlzeitenID As Long
                Using Conn_Sql As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                    ' The next ID is the highest FehlzeitenID over the whole table plus one, not
                    ' filtered by client. For example, a maximum of 41 gives 42 for the new row.
                    lng_Neu_FehlzeitenID = cyneren.base.SQL.GetSingleLongFromSQL("SELECT FehlzeitenID FROM tblFehlzeiten WHERE FehlzeitenID = (SELECT MAX(FehlzeitenID) FROM tblFehlzeiten)", Conn_Sql)
                End Using

                UC.strEditTable = "tblFehlzeiten"
                UC.strTitle = "Fehlzeiten verwalten"
                UC.strQuery = strSQL
                UC.strlst = New List(Of String) From {
                    "Fehlzeit|Fehlzeiten|300|0",
                    "Kurzbez|Kurzbez|100|0",
                    "Farbe|HexFarbe|100|0"
                }
                UC.DicTableFields = New Dictionary(Of String, String) From {}
                UC.SetValues("Fehlzeiten", "", "Text", 1, "Fehlzeiten", 1, "", "", "", "", 1)
                UC.SetValues("Kurzbez", "", "Text", 1, "Kurzbez", 1, "", "", "", "", 1)
                UC.SetValues("ClientID", Mod_Funktionen.lngActClientID, "Zahl", 0, "ClientID", 1, "", "", "", "", 1)
                UC.SetValues("FehlzeitenID", lng_Neu_FehlzeitenID + 1, "Zahl", 0, "FehlzeitenID", 1, "", "", "", "", 1)
                UC.SetValues("HexFarbe", Application.Current.FindResource("Default_Gray").ToString, "Text", 0, "Farbe", 0, "", "", "", "", 1)

        End Select
        ' The key is cleared after every call, so each request configures the control only once.
        Mod_Funktionen.strActEditControl = ""

    End Sub

#End Region

    ''' <summary>
    ''' A timer tagged "Start" fires its first tick after 1 ms, and the tag is cleared. Every later
    ''' call stops and restarts the timer with 10 ms, so calls that come in faster than that keep
    ''' pushing the tick back. For example, calls at 0 ms and 5 ms give a single tick at about 15
    ''' ms.
    ''' </summary>
    Public Sub SetPagePrecedureTimer(Timer As Threading.DispatcherTimer)
        If Timer.Tag = "Start" Then
            Timer.Tag = ""
            Timer.Interval = New TimeSpan(0, 0, 0, 0, 1)
            Timer.Start()
        Else
            If Timer.IsEnabled Then
                Timer.Stop()
            End If
            Timer.Interval = New TimeSpan(0, 0, 0, 0, 10)
            Timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' boolState True means normal editing: the new button is enabled, the delete panel is
    ''' collapsed and the tab contents are enabled. False reverses all three. With
    ''' SetBTNewState_Manuell, BTNewState sets the new button on its own. Kataster modules pass the
    ''' state to their own SetDeletePanel. Every error is swallowed.
    ''' </summary>
    Public Sub SetDeletePanel_New(ByVal boolState As Boolean, ByVal Page As Object, Optional ByVal SetBTNewState_Manuell As Boolean = False, Optional BTNewState As Boolean = False)
        Try
            If Left(Mod_Funktionen.strActModul, 9) = "Kataster-" Then
                Page.SetDeletePanel(boolState)
            Else
                If Not IsNothing(Page) Then
                    ' Name matching is case-insensitive, and only the first match is changed.
                    For Each btn As Button In FindLogicalChildren(Of Button)(Page)
                        If btn.Name.ToLower = "btnnew" Then
                            If Not SetBTNewState_Manuell Then
                                btn.isEnabled = boolState
                            Else
                                btn.isEnabled = BTNewState
                            End If

                            Exit For
                        End If
                    Next
                End If
                If Not IsNothing(Page) Then
                    For Each brd As Border In FindLogicalChildren(Of Border)(Page)
                        If brd.Name.ToLower = "brddeletepanel" Then
                            If boolState Then
                                brd.Visibility = Visibility.Collapsed
                            Else
                                brd.Visibility = Visibility.Visible
                            End If

                            Exit For
                        End If
                    Next
                End If
                If Not IsNothing(Page) Then
                    ' Tab contents are set late-bound and only written when their state differs.
                    For Each TI As MetroTabItem In FindLogicalChildren(Of MetroTabItem)(Page)
                        If Not TI.Content.isEnabled = boolState Then
                            TI.Content.isEnabled = boolState
                        End If
                    Next
                End If


            End If
        Catch ex As Exception

        End Try

    End Sub

    'Notwendig, da zB. FindLogicalChildren (GridSplitter) den Wrapper für Berichte nicht erkennen kann
    Public Function FindPageMethod(ByVal obj As Object, ByVal memberName As String) As Boolean
        ' Checks by reflection whether the object has a public instance property, field or method
        ' with the given name, ignoring case. `Return Nothing` in a Boolean function yields False,
        ' so a null object or an empty name both report "not found".
        If obj Is Nothing Then
            Return Nothing
        End If

        If String.IsNullOrWhiteSpace(memberName) Then
            Return Nothing
        End If

        ' ✅ Verwende Reflection, um Eigenschaften, Felder und Methoden abzurufen
        Dim objType As Type = obj.GetType()

        ' ✅ Überprüfe und versuche eine Eigenschaft zu finden
        If objType.GetProperty(memberName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public) IsNot Nothing Then
            Return True
        End If

        ' ✅ Überprüfe und versuche ein Feld zu finden
        If objType.GetField(memberName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public) IsNot Nothing Then
            Return True
        End If

        ' ✅ Überprüfe und versuche eine Methode zu finden
        If objType.GetMethod(memberName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public) IsNot Nothing Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' After confirmation, deletes the stored horizontal and vertical splitter values for the
    ''' current object, client and user. The open page keeps its current sizes; the defaults only
    ''' come back when the module is loaded again.
    ''' </summary>
    Public Async Sub GridSplitterReset_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Spaltenbreiten zurücksetzen", "Sollen die Spaltenbreiten für dieses Modul auf die Standard-Werte zurückgesetzt werden?",
                           "Ja", "Nein") Then

            Using conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                cyneren.base.Functions.DeleteFieldValue(0, Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Horizontal", "", "", conn)
                cyneren.base.Functions.DeleteFieldValue(0, Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Vertical", "", "", conn)
            End Using

            Await ShowMessageBox(CurrentWindow, "Spaltenbreiten wurden zurückgesetzt", "Die Spaltenbreiten wurden zurückgesetzt!" & vbNewLine & "Sie müssen das Modul neustarten, damit die Änderungen sichtbar werden.", "Ok")

        End If
    End Sub


    Private Async Sub GridSplitterChange_PreviewMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim grdcd As ColumnDefinitionCollection
        Dim grdrd As RowDefinitionCollection

        'Hier WarteAlsoWennZulange.....
        Await Task.Delay(300)

        ' After the 300 ms wait, the splitter's parent grid is read; by then the layout has had
        ' time to apply the final sizes of the drag.
        Dim grd As Grid = sender.Parent
        grdcd = grd.ColumnDefinitions
        grdrd = grd.RowDefinitions

        ' Only grids with exactly 2 columns and 3 rows are saved. These are the layouts that
        ' SetGridSplitters restores through columns 0/1 and rows 1/2.
        If grdcd.Count = 2 And grdrd.Count = 3 Then
            Using Conn_SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
                ' The value is stored as the two GridLength strings joined by "|", for example
                ' "2*|1*". The entry is keyed on the current object, client and user, which are
                ' the same keys SetGridSplitters reads and the reset handler deletes.
                If sender.name = "GrSplit_Horizontal" Then
                    Dim Grid_GridWidth0 As GridLength = grdcd(0).Width
                    Dim Grid_GridWidth1 As GridLength = grdcd(1).Width
                    If cyneren.base.Functions.GetFieldValue(Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Horizontal", "", "", Conn_SQL).Count > 0 Then
                        cyneren.base.Functions.UpdateFieldValue(0, Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Horizontal", "", "", "FieldValue", Grid_GridWidth0.ToString & "|" & Grid_GridWidth1.ToString, False, Conn_SQL)
                    Else
                        cyneren.base.Functions.SetFieldValue(Mod_Funktionen.lngActDBObjectID, Grid_GridWidth0.ToString & "|" & Grid_GridWidth1.ToString, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Horizontal", "", "", Conn_SQL)
                    End If
                End If
                ' Vertical splitters store rows 1 and 2, the same rows SetGridSplitters writes
                ' back.
                If sender.name = "GrSplit_Vertical" Then
                    Dim Grid_GridHeight1 As GridLength = grdrd(1).Height
                    Dim Grid_GridHeight2 As GridLength = grdrd(2).Height
                    If cyneren.base.Functions.GetFieldValue(Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Vertical", "", "", Conn_SQL).Count > 0 Then
                        cyneren.base.Functions.UpdateFieldValue(0, Mod_Funktionen.lngActDBObjectID, "", Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Vertical", "", "", "FieldValue", Grid_GridHeight1.ToString & "|" & Grid_GridHeight2.ToString, False, Conn_SQL)
                    Else
                        cyneren.base.Functions.SetFieldValue(Mod_Funktionen.lngActDBObjectID, Grid_GridHeight1.ToString & "|" & Grid_GridHeight2.ToString, Mod_Funktionen.lngActClientID, Mod_Funktionen.lngActUserID, "", "GrSplit_Vertical", "", "", Conn_SQL)

                    End If
                End If
            End Using
        End If
    End Sub
End Module
