Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Security.Permissions
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Mapping.Popups
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGIS.Client
Imports Esri.ArcGIS.Client.Geometry
Imports System.Reflection
Imports Esri.ArcGISRuntime
Imports ValtaRel.cyneren.base
Imports ValtaRel.cyneren.base.Log
Imports ValtaRel.cyneren.base.CynerenFunctions
Imports ValtaRel.cyneren.base.Notifications
Imports ValtaRel.cyneren.base.Converters
Imports ValtaRel.cyneren.base.Tables
Imports ValtaRel.cyneren.base.Commissions
Imports System.Windows.Media.Animation
Imports Esri.ArcGISRuntime.Location
Imports System.Windows.Automation.Peers
Imports ValtaRel.cyneren.base.Productionline
Imports MahApps.Metro.Controls.Dialogs
Imports Esri.ArcGISRuntime.UI.Controls

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Runs after MetroWindow_Initialized has read the ini values. It checks the settings, server,
    ''' database, backend path and license in that order. A failed check switches MATC_Loading to a
    ''' settings or license tab and returns, leaving the window waiting there. On success it reads
    ''' the start arguments, logs the user in, builds the menu and opens the start mode. It then
    ''' sets up the timeout timer, autostart and update notice. Last, it starts the notification and
    ''' background tasks.
    ''' </summary>
    Private Async Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs)
        ' Awaiting a one-millisecond delay hands control back to the dispatcher once, so the
        ' window can finish its Loaded handling and render the loading screen before the checks
        ' start.
        Await Task.Delay(1)

        Dim boolServer As Boolean = False
        Await RefreshLoadingAsync("Einstellungen prüfen...")
        ' All three values must hold more than whitespace. For example, server "SRV" with an empty
        ' database gives False, so no connection test is made and the settings tab opens below.
        Dim boolServerSettingsOk As Boolean = (Not String.IsNullOrWhiteSpace(strActServer) AndAlso Not String.IsNullOrWhiteSpace(strActDatabase) AndAlso Not String.IsNullOrWhiteSpace(strActBackendPath))

        boolFindServerSettings = False
        If boolServerSettingsOk Then boolFindServerSettings = True

        ' The fields are filled even when the settings are incomplete. This lets the settings tab
        ' show whatever the ini delivered.
        If Not String.IsNullOrWhiteSpace(strActServer) Then
            UC_Server.Content.children(0).Text = strActServer
        End If
        If Not String.IsNullOrWhiteSpace(strActDatabase) Then
            UC_Database.Content.children(0).Text = strActDatabase
        End If
        If Not String.IsNullOrWhiteSpace(strActBackendPath) Then
            UC_BackendPath.Content.children(0).Text = strActBackendPath
        End If

        If boolFindServerSettings Then
            ' The database is only tested when the server answered. Otherwise the connection flag
            ' is forced to False, so the database badge shows a failure too.
            boolServer = Await SQL.CheckSQLServer(strActServer, strActSQLUser, strActSQLPassword, strActBackendPath)
            SetBadgeCheck_Server(boolServer)
            If boolServer Then
                boolServerConnection = SQL.CheckDatabase(True, strActDatabase, strActServer, strActSQLUser, strActSQLPassword, strActBackendPath)
            Else
                boolServerConnection = False
            End If
            SetBadgeCheck_Database(boolServerConnection)
        End If
        TeBloHinweisText.Visibility = Visibility.Collapsed
        ' This and the two other failure branches below (no database connection, backend
        ' unreachable) share one pattern. Each selects tab 1 and shows the hint, clears the status
        ' text, draws a 1-wide border and returns. The border and tab are reset to 0 further down
        ' once the checks pass.
        If Not boolFindServerSettings Then
            TeBloHinweisText.Visibility = Visibility.Visible
            MATC_Loading.SelectedIndex = 1
            brdMATC.Background = clsThememanager.Default_WhiteSmoke

            Await RefreshLoadingAsync("")
            brdMATC.BorderThickness = New Thickness(1)
            Exit Sub
        Else
            If Not boolServerConnection Then
                MATC_Loading.SelectedIndex = 1
                TeBloHinweisText.Visibility = Visibility.Visible
                brdMATC.Background = clsThememanager.Default_WhiteSmoke

                Await RefreshLoadingAsync("")
                brdMATC.BorderThickness = New Thickness(1)
                Exit Sub
            Else
                ' This one connection serves the backend path, year, client, user and title
                ' lookups. It is disposed at End Using, before the proxy and menu setup.
                Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    'Backendpfad ermitteln
                    '----------------------------------
                    strActBackendPath = GetValues.GetBackendPathFromTable(strActBackendPath, SQLConn)
                    ' Derived from the backend path that GetBackendPathFromTable returned, which
                    ' is given the ini value as input. For example, "X:\Base" becomes
                    ' "X:\Base\Telematik\".
                    strActTelematikPath = strActBackendPath & "\Telematik\"
                    UC_BackendPath.Content.children(0).Text = strActBackendPath

                    ' The backend check runs on the path returned by the table lookup, not the raw
                    ' ini value. The settings field is updated to that path first.
                    boolBackendConnection = Functions.CheckBackend(strActBackendPath, False)
                    SetBadgeCheck_BackendPath(boolBackendConnection)
                    If Not boolBackendConnection Then
                        MATC_Loading.SelectedIndex = 1
                        TeBloHinweisText.Visibility = Visibility.Visible
                        brdMATC.Background = clsThememanager.Default_WhiteSmoke

                        Await RefreshLoadingAsync("")
                        brdMATC.BorderThickness = New Thickness(1)
                        Exit Sub
                    Else
                        ' More than one start argument always turns single mode off, whatever the
                        ' stored setting was.
                        If ParameterArgs.Count > 1 Then
                            boolOpenSingleMode = False
                        End If
                        ' The password dialog appears in single mode or when Shift is held, but
                        ' only for users outside the domain that also keeps the admin menu item in
                        ' MetroWindow_Initialized. It repeats until the entry equals strActPW_DA.
                        ' Cancelling returns Nothing and ends the process with exit code 1. A
                        ' match turns on admin mode and map access.
                        If boolOpenSingleMode Or My.Computer.Keyboard.ShiftKeyDown Then
                            If Environment.UserDomainName.ToLower <> "cyneren" Then
                                Dim DSS As LoginDialogSettings = New LoginDialogSettings()
                                DSS.AffirmativeButtonText = "Weiter"
                                DSS.NegativeButtonText = "Abbrechen"
                                DSS.AnimateHide = False
                                DSS.AnimateShow = False
                                DSS.EnablePasswordPreview = False
                                DSS.ShouldHideUsername = True
                                DSS.NegativeButtonVisibility = Visibility.Visible
                                DSS.PasswordWatermark = "Passwort"

                                Dim boolBreak As Boolean = False
                                Do
                                    Dim Result As LoginDialogData = Await DialogManager.ShowLoginAsync(MainWindow_Global, "Authentifizierung", "Sie müssen sich authentifizieren um fortfahren zu können!" & vbCrLf & "Bitte tragen Sie ein gültiges Passwort ein.", DSS)
                                    If Result Is Nothing Then
                                        Environment.Exit(1)
                                        Exit Sub
                                    Else
                                        If Result.Password = strActPW_DA Then
                                            boolBreak = True
                                            boolAdminMode = True
                                            boolAllowUC_Map = True
                                        Else
                                            Await ShowMessageBox(CurrentWindow, "Falsches Passwort", "Die Passwort-Eingabe war nicht korrekt." & vbCrLf & "Bitte versuchen Sie es erneut", "Ok", "", "", "", 0)
                                        End If
                                    End If
                                Loop Until boolBreak
                            End If
                        End If
                        ' The license is only checked in single mode; every other start counts as
                        ' licensed. A failure fills the machine name and product key and selects
                        ' tab 2.
                        If boolOpenSingleMode Then
                            If CheckLicense() = True Then boolLicense = True
                        Else
                            boolLicense = True
                        End If

                        If Not boolLicense Then
                            UC_Devicename.Content.children(0).Text = Environment.MachineName
                            UC_ProductKey.Content.children(0).Text = clsLicense.GetProductKey("00007")
                            MATC_Loading.SelectedIndex = 2
                            brdMATC.Background = clsThememanager.Default_WhiteSmoke

                            Await RefreshLoadingAsync("")
                            brdMATC.BorderThickness = New Thickness(1)
                            Exit Sub
                        Else
                            ' The current business year must exist in the database. If it does
                            ' not, the message is shown and the process ends with exit code 1.
                            If Not Functions.IsYearExists(lngActYear, SQLConn) Then
                                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Das aktuelle Geschäftsjahr (" & lngActYear & ") wurde von CYNEREN noch nicht angelegt." + vbCrLf + "Starten Sie CYNEREN bitte noch einmal neu und versuchen es dann erneut!", "Ok", "", "", "", 0)
                                Environment.Exit(1)
                            End If
                            If ParameterArgs.Count = 0 Then
                                ' Apostrophes in the NT user name are doubled so the name stays
                                ' inside the SQL string literal. The query's default is 0, and a
                                ' result of 0 falls back to client 1001001.
                                lngActClientID = SQL.GetSingleLongFromSQL("SELECT LastClientID FROM tblUser WHERE NTUser='" & Replace(strActNTUser, "'", "''") & "'", SQLConn, 0)
                                If lngActClientID = 0 Then
                                    lngActClientID = 1001001
                                End If
                            End If

                            'Login
                            '--------------------
                            boolNoLogin = False
                            ' Without arguments, only users of the named domain get their user ID
                            ' from the NT user here. With arguments, argument 2 sets the client,
                            ' and a missing or unconvertible value leaves the previous client.
                            ' When the desktop parameter is 0, the login page is skipped.
                            If ParameterArgs.Count = 0 Then
                                If Environment.UserDomainName.ToLower = "cyneren" Then
                                    lngActUserID = GetValues.GetUserID(strActNTUser, lngActClientID, SQLConn)
                                End If
                            Else
                                Try
                                    ' Assigning the string argument to a Long converts it
                                    ' implicitly. A failure is swallowed so the client from before
                                    ' stays in place.
                                    lngActClientID = ParameterArgs(2)
                                Catch
                                End Try
                                If ParameterArgs.Count > 7 Then
                                    lngOpenFromDesktop_Parameter = ParameterArgs(7)
                                End If
                                If lngOpenFromDesktop_Parameter = 0 Then
                                    boolNoLogin = True
                                End If
                            End If


                            Await RefreshLoadingAsync("Login")
                            ' The title is read per client and written to the application resource
                            ' "ApplicationTitle". Elements bound to that resource pick it up, and
                            ' the window title and exit messages below use it.
                            strActApplicationTitle = GetValues.GetApplicationTitle(lngActClientID, SQLConn)
                            Application.Current.Resources("ApplicationTitle") = strActApplicationTitle

                            Me.Title = strActApplicationTitle & " | " & "Basis"
                            If Not boolNoLogin Then
                                ' The login page returns a list whose first entry is the user ID.
                                ' Nothing means the dialog was cancelled, so the application
                                ' closes.
                                Dim ReturnUserClient As List(Of String) = Mod_LockScreen.LoadInputWindow(New Page_Login(), True)
                                If Not IsNothing(ReturnUserClient) Then
                                    lngActUserID = ReturnUserClient(0) 'User
                                Else
                                    MainWindow_Global.txtLoading.Text = strActApplicationTitle & " wird beendet..."
                                    CloseApplication()
                                    Exit Sub
                                End If
                            End If
                            Await RefreshLoadingAsync("Startparameter prüfen...")

                            ' Undoes the failure layout set in the branches above, putting the
                            ' loading tab back to its status view.
                            brdMATC.BorderThickness = New Thickness(0)
                            MATC_Loading.SelectedIndex = 0

                            ' The start log is only written for users of the named domain and not
                            ' for one test database. It also skips one user account, and it is
                            ' only written when the network share answers within 500 milliseconds,
                            ' so an unreachable share cannot stall startup.
                            If Environment.UserDomainName.ToLower = "cyneren" And strActDatabase.ToLower <> "dinobfirma_test" Then
                                Dim logText As String = vbCrLf & vbCrLf
                                logText &= Now() & vbCrLf
                                logText &= "Gestartet von " & Environment.UserName & vbCrLf
                                logText &= "Server: " & strActServer & " | Datenbank: " & strActDatabase & vbCrLf
                                logText &= "---------------------------------------------------------------------"
                                If Functions.FileExistsWithTimeOut("", "\\192.168.1.5\Daten", 500) AndAlso Environment.UserName.ToLower <> "k.muster" Then Log.WriteLog(logText, "\\192.168.1.5\Daten\Mitarbeiter\Konrad\Base_Log\")
                            End If
                            boolAllowWriteHistory = True
                            ' Argument positions are 0 mode, 1 module name, 2 client, 3 user, 4
                            ' load argument, 5 object ID, 6 year, 8 user-log flag and 9 special
                            ' arguments; 7 was read above. Positions 0 to 3 share one Try that
                            ' shows the error. The later ones have their own Try, so a missing
                            ' argument simply leaves its field unchanged.
                            If ParameterArgs.Count > 0 Then
                                Try
                                    byteModus_Parameter = ParameterArgs(0)
                                    strModulname_Parameter = ParameterArgs(1)
                                    lngClientID_Parameter = ParameterArgs(2)
                                    lngUserID_Parameter = CLng(Functions.Nz(ParameterArgs(3), Nothing))
                                Catch ex As Exception
                                    MsgBox(ex.Message)
                                End Try

                                Try
                                    Dim Paraload = ParameterArgs(4)
                                    ' A numeric load argument ends up in strActOpenArgs as its
                                    ' number text. Any other non-empty text is kept unchanged and
                                    ' also triggers the terminal check used in mode 1, 2 and 4 for
                                    ' the user menu items.
                                    If Len(Paraload) > 0 Then
                                        If IsNumeric(Paraload) Then
                                            lngLoadID_Parameter = CLng(Paraload)
                                            strActOpenArgs = CStr(lngLoadID_Parameter)
                                            lngLoadID_Parameter = 0
                                        Else
                                            strActOpenArgs = Paraload
                                            boolTerminal = IsTerminal()
                                        End If
                                    End If
                                Catch
                                End Try

                                Try
                                    lngDBObjectID_Parameter = ParameterArgs(5)
                                Catch
                                End Try

                                Try
                                    lngYear_Parameter = ParameterArgs(6)
                                Catch
                                End Try
                                ' Only a positive year argument replaces the current year. This
                                ' happens after the year existence check above, which therefore
                                ' ran on the year set before.
                                If lngYear_Parameter > 0 Then lngActYear = lngYear_Parameter
                                If ParameterArgs.Count > 8 Then
                                    boolLogUser_Parameter = ParameterArgs(8)
                                End If

                                If ParameterArgs.Count > 9 Then
                                    strSpecialArguments = ParameterArgs(9)
                                End If


                                lngActClientID = CLng(lngClientID_Parameter)
                                ' wegen falscher schreibweise wurde der parameter jetzt intern ausgebessert
                                If strModulname_Parameter = "Kataster-Strassenbeleuchtung" Then
                                    strModulname_Parameter = "Kataster-Straßenbeleuchtung"
                                End If


                                ' The user ID from the arguments is used only when login or the
                                ' domain lookup produced none, that is, when the ID is 0 or
                                ' negative.
                                If lngActUserID <= 0 Then lngActUserID = lngUserID_Parameter
                            End If
                            Await InitializedUser()

                            If Len(lngClientID_Parameter) = 0 Then
                                lngActClientID = GetValues.GetClientIDByUserID(lngActUserID, SQLConn)
                            End If

                        End If
                    End If
                End Using
                ' A client ID of -1 means user or client could not be resolved. The application
                ' closes before proxy and menu setup.
                If lngActClientID = -1 Then
                    Await ShowMessageBox(CurrentWindow, strActApplicationTitle & "-Anmeldung", "Benutzer oder Client konnten nicht ermittelt werden." + vbCrLf + strActApplicationTitle & " wird beendet.", "Ok", "", "", "", 0)
                    CloseApplication()
                    Exit Sub
                End If

                'NEU 05.02.2024
                ReadProxy()
                ' When ReadProxy asks for a restart, loading stops here and none of the menu or
                ' startup steps run.
                If boolProxyRestart Then
                    Exit Sub
                End If

                ' The order matters. FillPageDictionary fills DicPages, which the start modes
                ' below read for the main frame source, and the main menu is built after it. Any
                ' error here closes the application.
                Try
                    MainInitialized()
                    Await RefreshLoadingAsync("Tabellen verknüpfen...")
                    BaseDBtoMSSQL(True)
                    FillPageDictionary() ' Seiteninfos vorhdl. Module laden
                    CreateMainMenu() 'Erstmal Hauptmenü erstellen
                Catch ex As Exception
                    MsgBox(ex.Message)
                    CloseApplication()
                    Exit Sub
                End Try

            End If
        End If

        Try
            ' Reached only by the successful path, because every failure branch above returned. An
            ' error in the startup procedures is shown but does not stop loading.
            Await ExecStartUpProcedures(True) ' Prozeduren mit Startbefehl ausführen 
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        TeBloLogo.Visibility = Visibility.Collapsed
        UC_Search.Visibility = Visibility.Visible


        Try

            ' Mode 0 and 3 open the start menu (ID 83). Modes 1, 2 and 4 show a single module in a
            ' reduced layout. Without arguments the page stored under key -1 opens, and holding
            ' Shift turns on admin mode.
            If ParameterArgs.Count > 0 Then

                Select Case byteModus_Parameter
                    Case 0
                        ' The favourites module name loads the key -1 page instead of the start
                        ' menu. Otherwise, without an object ID the start menu is opened and then
                        ' the named module with a leading underscore. With an object ID, year,
                        ' client, password and user changes are locked and only the start menu is
                        ' opened.
                        If strModulname_Parameter <> "Favoritenmenü" Then
                            RemoveStartmenü()
                            If lngDBObjectID_Parameter = 0 Then
                                MainWindow_Global.MenuClick("Startmenü", 83)
                                MainWindow_Global.MenuClick("_" & strModulname_Parameter, 0)
                            Else
                                boolFromCynerenWithStartMenu = True
                                boolSingleMode = False
                                MenuYear.IsEnabled = False
                                MenuClient.IsEnabled = False
                                MI_ChangePasswort.Visibility = Visibility.Collapsed
                                MI_ChangeUser.Visibility = Visibility.Collapsed
                                TeBloLogo.Visibility = Visibility.Collapsed
                                UC_Search.Visibility = Visibility.Visible
                                lngActDBObjectID = lngDBObjectID_Parameter
                                MainWindow_Global.MenuClick("Startmenü", 83)
                            End If
                        Else
                            FRMain.Source = New Uri(DicPages(-1), UriKind.RelativeOrAbsolute)
                        End If
                    Case 1, 2, 4
                        boolSingleMode = True
                        '--------------------------
                        brdMain.Margin = New Thickness(10, 0, 10, 10)
                        MenuMain.Margin = New Thickness(10, 0, 0, 0)
                        brdMainBackground.Visibility = Visibility.Collapsed
                        btnHome.Visibility = Visibility.Collapsed
                        TeBloLogo.Visibility = Visibility.Visible
                        UC_Search.Visibility = Visibility.Collapsed
                        If Not boolTerminal Then
                            MI_ChangeUser.Visibility = Visibility.Collapsed
                            MI_ChangePasswort.Visibility = Visibility.Collapsed
                        End If
                        MenuYear.IsEnabled = False
                        MenuClient.IsEnabled = False
                        'Aufruf Modul/Funktion
                        '-------------------------------
                        If lngDBObjectID_Parameter = 0 Then
                            Using LiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                                lngDBObjectID_Parameter = SQLite.GetModulID(strModulname_Parameter, LiteConn)
                            End Using
                        End If
                        If lngDBObjectID_Parameter <= 0 Then
                            Exit Select
                        End If
                        Using LiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                            Dim ObjectType As String = SQLite.GetDBObjectType(lngDBObjectID_Parameter, LiteConn)
                            ' A "Modul" with a page in DicPages loads into the main frame. A
                            ' "Modul" without one opens in a separate child window. A "Funktion"
                            ' runs and then closes the application, and any other type shows a
                            ' message and closes.
                            Select Case ObjectType
                                Case "Modul"
                                    lngActDBObjectID = lngDBObjectID_Parameter
                                    If DicPages.ContainsKey(lngDBObjectID_Parameter) Then
                                        FRMain.Source = New Uri(DicPages(lngDBObjectID_Parameter), UriKind.RelativeOrAbsolute)
                                        SetNoMenu()
                                        ' Mode 2 differs from modes 1 and 4 only by showing
                                        ' brdModus2.
                                        If byteModus_Parameter = 2 Then
                                            brdModus2.Visibility = Visibility.Visible
                                        End If
                                        If Len(strModulname_Parameter) = 0 Then
                                            ' Without a module name from the arguments, the tab
                                            ' header comes from the SQLite module name.
                                            MetroTabItem.Header = SQLite.GetModulName(lngDBObjectID_Parameter, LiteConn)
                                        Else
                                            MetroTabItem.Header = strModulname_Parameter
                                        End If

                                        ' Main Titelzeile ändern
                                        Me.Title = strActApplicationTitle & " | " & MetroTabItem.Header

                                        ' This uses the same share check with a 500 millisecond
                                        ' timeout and the same excluded account as the start log
                                        ' above.
                                        If Functions.FileExistsWithTimeOut("", "\\192.168.1.5\Daten", 500) AndAlso Environment.UserName.ToLower <> "k.muster" Then Log.WriteLog("- " & Now() & " | Modul: " & MetroTabItem.Header & " | User: " & Environment.UserName & " | Client: " & strActClientname, "\\192.168.1.5\Daten\Mitarbeiter\Konrad\Base_Log\")

                                    Else
                                        Dim strUri As String = ""
                                        strSQL = "SELECT ObjectCodeDescription
                                            FROM tblDBObject
                                            WHERE DBObjectID=" & lngDBObjectID_Parameter & ""
                                        Using LiteCommand As SQLiteCommand = New SQLiteCommand(strSQL, LiteConn)
                                            Using LiteReader As SQLiteDataReader = LiteCommand.ExecuteReader
                                                Do While LiteReader.Read()
                                                    ' The description is expected to look like
                                                    ' "OpenChildPage(a, b)". After removing the prefix
                                                    ' and ")" it is split on the comma, and with exactly
                                                    ' two parts the trimmed second part becomes the URI.
                                                    ' "OpenChildPage(x, /P.xaml)" yields "/P.xaml". With
                                                    ' several rows the last match wins.
                                                    Dim strInput As String = Replace(Replace(LiteReader.GetValue(0), "OpenChildPage(", ""), ")", "")
                                                    If Split(strInput, ",").Length = 2 Then
                                                        strUri = Trim(Split(strInput, ",")(1))
                                                    End If
                                                Loop
                                            End Using
                                        End Using
                                        ' The child window copies the main window's chrome and
                                        ' sizes itself to the page. The main window is hidden, and
                                        ' CurrentWindow and ActFrameSmallCenter point to the
                                        ' child, so later dialogs and small-center navigation use
                                        ' it.
                                        Dim testWindow As MahApps.Metro.Controls.MetroWindow = New MahApps.Metro.Controls.MetroWindow
                                        testWindow.Background = clsThememanager.Default_WhiteSmoke
                                        testWindow.BorderThickness = Me.BorderThickness
                                        testWindow.BorderBrush = Me.BorderBrush
                                        testWindow.NonActiveBorderBrush = Me.NonActiveBorderBrush
                                        testWindow.OverrideDefaultWindowCommandsBrush = Me.OverrideDefaultWindowCommandsBrush
                                        testWindow.Foreground = Me.Foreground
                                        testWindow.TitleForeground = Me.TitleForeground
                                        testWindow.WindowTitleBrush = Me.WindowTitleBrush
                                        testWindow.NonActiveWindowTitleBrush = Me.NonActiveWindowTitleBrush
                                        testWindow.WindowStartupLocation = Me.WindowStartupLocation
                                        testWindow.WindowTransitionsEnabled = Me.WindowTransitionsEnabled
                                        testWindow.SizeToContent = SizeToContent.WidthAndHeight
                                        AddHandler testWindow.Closed, AddressOf MetroWindowChild_Closed

                                        Dim UcGrid As New Grid
                                        Dim myPage As New Frame With {
                                        .Source = New Uri(strUri, UriKind.RelativeOrAbsolute),
                                        .Margin = New Thickness(0),
                                        .VerticalAlignment = VerticalAlignment.Top,
                                        .HorizontalAlignment = HorizontalAlignment.Stretch,
                                        .NavigationUIVisibility = Navigation.NavigationUIVisibility.Hidden
                                    }
                                        UcGrid.Children.Add(myPage)
                                        testWindow.Content = UcGrid
                                        lstSubPages.Add(strUri)
                                        testWindow.Title = SQLite.GetModulName(lngDBObjectID_Parameter, LiteConn)
                                        testWindow.TitleBarHeight = FindResource("Sizes_MainMenuHeight")
                                        testWindow.TitleAlignment = HorizontalAlignment.Left
                                        testWindow.TitleTemplate = FindResource("MetroWindowTitleTemplate")
                                        testWindow.Visibility = Visibility.Visible
                                        testWindow.ResizeMode = ResizeMode.NoResize
                                        MainWindow_Global.Visibility = Visibility.Collapsed
                                        ActFrameSmallCenter = myPage
                                        CurrentWindow = testWindow
                                        testWindow.UpdateLayout()
                                        ' UpdateLayout measures the page first, so the maximum
                                        ' size can be taken from its actual size, with 50 added to
                                        ' the height. Exit Sub then skips the timeout, autostart
                                        ' and notification setup.
                                        testWindow.MaxHeight = myPage.ActualHeight + 50
                                        testWindow.MaxWidth = myPage.ActualWidth
                                        Exit Sub
                                    End If
                                Case "Funktion"
                                    MakeFunction(lngDBObjectID_Parameter, "")
                                    ' A function start has no window of its own. The main window
                                    ' is hidden and the application closes once MakeFunction
                                    ' returns.
                                    Visibility = Visibility.Collapsed
                                    CloseApplication()
                                Case Else
                                    MsgBox("ModulID " & lngDBObjectID_Parameter & " nicht gefunden")
                                    CloseApplication()
                            End Select
                        End Using

                    Case 3  ' Startmenü
                        ' With an object ID, boolAbortLoading stays True while the start menu (83)
                        ' is opened and then the requested object. The second call is skipped when
                        ' that object is 83 itself.
                        RemoveStartmenü()
                        If lngDBObjectID_Parameter = 0 Then
                            MainWindow_Global.MenuClick("Startmenü", 83)
                            MainWindow_Global.MenuClick("_" & strModulname_Parameter, 0)
                        Else

                            boolFromCynerenWithStartMenu = True
                            boolSingleMode = False
                            MenuYear.IsEnabled = False
                            MenuClient.IsEnabled = False
                            MI_ChangePasswort.Visibility = Visibility.Collapsed
                            MI_ChangeUser.Visibility = Visibility.Collapsed
                            TeBloLogo.Visibility = Visibility.Collapsed
                            UC_Search.Visibility = Visibility.Visible
                            lngActDBObjectID = lngDBObjectID_Parameter
                            boolAbortLoading = True
                            MakeFunction(83, "")
                            If lngDBObjectID_Parameter <> 83 Then
                                MakeFunction(lngDBObjectID_Parameter, "")
                            End If
                            boolAbortLoading = False

                        End If
                End Select
            Else
                If My.Computer.Keyboard.ShiftKeyDown Then
                    boolAdminMode = True
                    boolAllowUC_Map = True
                End If
                FRMain.Source = New Uri(DicPages(-1), UriKind.RelativeOrAbsolute)
            End If
        Catch ex As Exception
            Dim pException As Exception = ex
            MsgBox(pException.Message)
            ' Any error while opening the start mode shows the message and closes the window,
            ' skipping the remaining setup.
            Me.Close()
            SetLoadingContent("")
            Exit Sub
        End Try

        ' A timeout of 0 or less starts no timer. The value 43200 is handled separately: the timer
        ' ticks every 12 hours, lngUserTimeout is reset to 60 and the 12-hour flag is set. Any
        ' other positive value ticks every second and shows the countdown border.
        lngUserTimeout = GetUserTimeout()
        If lngUserTimeout > 0 Then
            If lngUserTimeout = 43200 Then
                TimerTimeout.Interval = New System.TimeSpan(12, 0, 0)
                lngUserTimeout = 60
                boolTimerTimeout12Hours = True
            Else
                brdTimeout.Visibility = Visibility.Visible
                TimerTimeout.Interval = New System.TimeSpan(0, 0, 1)
            End If
            AddHandler TimerTimeout.Tick, AddressOf CheckTimer_Timeout
            TimerTimeout.Start()
            TimerTimeout_StartTime = Now()
        End If
        AddHandler CType(UC_Search.Content.children(0), TextBox).TextChanged, AddressOf TBSearch_TextChanged

        txtLoadingDetail_UserClientInfo.Text = ""
        txtLoadingDetail_Loadingstatus.Text = ""

        ' Autostart is skipped in single mode. When the BaseAutostart field has any value for this
        ' client and user, the main menu is disabled. A DispatcherTimer then fires
        ' Timer_Autostart, and since no Interval is set it keeps its default of zero.
        If Not boolSingleMode Then
            Using MyConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                If Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "BaseAutostart", "", "", MyConn).Count > 0 Then
                    boolAutostart = True
                    MainWindow_Global.MenuMain.IsEnabled = False
                    Dim myTimer As New DispatcherTimer()
                    AddHandler myTimer.Tick, AddressOf Timer_Autostart
                    myTimer.Start()
                End If
            End Using
        End If
        ' boolShowUpdateHinweis is set by MetroWindow_Initialized only after the launcher file was
        ' replaced. Old update notices are then deleted and one new notice with the current
        ' version is inserted. Otherwise the last update notice is removed and the hint is hidden.
        If boolShowUpdateHinweis Then
            SetOffUpdateHinweis()
            Using MyConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ModNotifications.DeleteAllNotificationsWithTitle(strActApplicationTitle & "-Update", False, False)
                ModNotifications.InsertNotification(strActApplicationTitle & "-Update", "Ein neues Update wurde eingespielt (" & strActVersionsNumber & ")", MyConn, "/ValtaRel;component/Medien/Icons/info_24px.png", "", True, 0)
            End Using
        Else
            ModNotifications.DeleteLastNotificationsWithTitle(strActApplicationTitle & "-Update", False, False)
            GrUpdateHinweis.Visibility = Visibility.Collapsed
        End If

        ' Applied only here, after the password dialog and the Shift checks had their chance to
        ' set admin mode.
        SetAdminMode(boolAdminMode, False)

        ' Both tasks are started without awaiting and kept in fields, so loading ends while
        ' notifications and background procedures keep running.
        _notificationStartupTask = ModNotifications.SetNotifications()
        _backgroundStartupTask = RunBackgroundStartupProceduresAsync()
    End Sub


End Class
