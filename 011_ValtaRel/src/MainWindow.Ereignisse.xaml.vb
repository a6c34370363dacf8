' Handles the main window's events: the one-time autostart run, debounced search, opening modules
' as tabs, tracking the active module, the inactivity countdown, the connection badges and
' shutdown. MenuClick stores "name|id" in the Tag of each tab's Frame, and
' MetroWindow_PreviewMouseDown parses that Tag back into strActModul and lngActDBObjectID on every
' mouse press. lngUserTimeout holds the remaining seconds. BrdTimeout_MouseDown reloads it and
' CheckTimer_Timeout counts it down toward the timeout lock screen. Search input goes through a
' one-second DispatcherTimer before LoadPageSearchResults reloads or opens the results tab.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.IO
Imports ClosedXML.Excel
Imports System.Windows.Controls.Primitives
Imports MahApps.Metro.Controls
Imports cyneren.base


Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

#Region "1. Initialisierung"

#Region "1.1. Suchfunktion"
#End Region

#Region "1.1. Boolean"
#End Region

#Region "2. Load Funktionen"
    ''' <summary>
    ''' Runs once after start: it reads the BaseAutostart field list for the current client and
    ''' user, and runs selected entries through MakeFunction before returning the window to normal
    ''' use.
    ''' </summary>
    Private Sub Timer_Autostart(sender As Object, e As EventArgs)

        ' The late-bound stop keeps the timer from ticking again, so the handler runs a single
        ' time.
        sender.stop()
        sender = Nothing

        Dim lngCount As Long

        Using objSQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

            Dim lstAutostart As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "BaseAutostart", "", "", objSQLConnection)

            For i = 0 To lstAutostart.Count - 1

                'Break if there isnt anything left
                If lstAutostart.Count <= lngCount Then

                    Exit For

                End If

                ' lngCount, not i, picks the entry and grows by 9, so only indices 0, 9, 18, ...
                ' run. With 20 entries, indices 0, 9 and 18 run, and the check above leaves the
                ' loop once lngCount reaches 27.
                MakeFunction(lstAutostart.Item(lngCount), "")

                ' Pumps the WinForms message loop four times with 10 ms pauses, so the UI can
                ' render what the previous function opened before the next one starts.
                For iCounter = 0 To 3
                    System.Threading.Thread.Sleep(10)
                    System.Windows.Forms.Application.DoEvents()
                Next

                lngCount += 9

            Next

        End Using

        ' After the autostart entries, the first tab is selected, the main menu is re-enabled and
        ' boolAutostart is cleared.
        TabControl_Main.SelectedIndex = 0
        MainWindow_Global.MenuMain.IsEnabled = True

        boolAutostart = False

        'Loadingscreen ausschalten
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub
#End Region

#Region "2.1. Suche"
    ''' <summary>
    ''' Debounces search input: every keystroke cancels the pending timer. Only text of three or
    ''' more characters starts a new one-second timer that carries the text box in its Tag.
    ''' </summary>
    Private Sub TBSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        'Falls Timer gestartet ist
        If TimerSearchResults IsNot Nothing Then
            TimerSearchResults.Stop()
        End If

        ' Below three characters no search starts, and an already created results page is told to
        ' show its empty state instead.
        If Len(sender.text) >= 3 Then

            'Neuen Timer starten
            TimerSearchResults = New DispatcherTimer With {.Tag = sender}
            With TimerSearchResults
                .Interval = New TimeSpan(0, 0, 1)
                .Start()
            End With

            ' The tick calls LoadPageSearchResults, so a search runs only after one second without
            ' further typing.
            AddHandler TimerSearchResults.Tick, AddressOf LoadPageSearchResults

        Else
            If Not IsNothing(PageSearchResults_Global) Then
                PageSearchResults_Global.ShowNoResults()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the search when the debounce timer fires, or directly when called with Nothing as
    ''' sender. If a tab headed Suchergebnisse exists, its page reloads the results; otherwise
    ''' MenuClick opens that tab.
    ''' </summary>
    Public Sub LoadPageSearchResults(sender As Object, e As EventArgs)

        Dim sender_Old = sender

        ' Stopping the timer here makes it a one-shot; without this it would search again every
        ' second.
        If Not IsNothing(sender_Old) Then

            'Timer stoppen
            sender.Stop()

            Dim strSearchText = sender_Old.tag

        End If

        For i = 0 To TabControl_Main.Items.Count - 1

            If TabControl_Main.Items(i).header = "Suchergebnisse" Then

                PageSearchResults_Global.LoadSearchResults()

                'Falls Nodule läd / geladen ist dann abrechen
                Exit Sub

            End If
        Next

        ' -2 is MenuClick's default ID, so the new tab's page is looked up in DicPages under that
        ' key, with the fallbacks described at MenuClick.
        MainWindow_Global.MenuClick("Suchergebnisse", -2)

    End Sub

#End Region

#End Region

#Region "3. Funktionen"

    ''' <summary>
    ''' Fills the loading screen with user, client, connection and version info plus the given
    ''' status, with Functions.Nz supplying " - " for missing names. UpdateLayout forces a layout
    ''' pass so both texts are laid out at once.
    ''' </summary>
    Private Sub SetLoadingContent(Loadingstatus As String)

        'Infotext kopieren
        Dim strInfoText As String = "Benutzer: " & Functions.Nz(strActUsername, " - ") & vbNewLine
        strInfoText &= "Mandant: " & Functions.Nz(strActClientname, " - ") & vbNewLine

        'Verbindungsinfos
        strInfoText &= "Verbindung: " & strActServer & " | " & strActDatabase & vbNewLine

        'Verionsnummer
        strInfoText &= "Version: " & strActVersionsNumber

        'Userinfo
        txtLoadingDetail_UserClientInfo.Text = strInfoText

        'LoadingScreen Infotext
        txtLoadingDetail_Loadingstatus.Text = Loadingstatus

        'Laden von Content aktualisieren
        txtLoadingDetail_UserClientInfo.UpdateLayout()
        txtLoadingDetail_Loadingstatus.UpdateLayout()

    End Sub

    ''' <summary>
    ''' The menu item's Tag is a pipe-separated string whose fourth field (index 3) goes to
    ''' MakeFunction; a tag with fewer than four fields throws.
    ''' </summary>
    Public Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

        MakeFunction(Split(sender.tag, "|")(3), "")

    End Sub

    ''' <summary>
    ''' Opens a module as a tab. An existing tab whose header, with underscores removed, equals
    ''' strElement is just selected, except for DBObjectID 87, where the old tab is removed and
    ''' rebuilt. The page URI comes from DicPages by DBObjectID. Unknown IDs get Page_NotFound when
    ''' the main window is visible, otherwise the page under key -1. The Frame's Tag "name|id" is
    ''' parsed later by MetroWindow_PreviewMouseDown.
    ''' </summary>
    Public Sub MenuClick(strElement As String, Optional DBObjectID As Long = -2)

        'Tab löschen, wenn man ihn schon hat
        Dim tabMain_Item_Help As MetroTabItem
        ' lngCount tracks the index of tabMainItem, because For Each gives no position.
        Dim lngCount As Integer
        For Each tabMainItem In TabControl_Main.Items
            If Replace(tabMainItem.header, "_", "") = strElement Then
                If DBObjectID = 87 Then
                    tabMain_Item_Help = TabControl_Main.Items(lngCount)
                    Exit For
                Else
                    TabControl_Main.SelectedIndex = lngCount
                    Exit Sub
                End If
            End If
            lngCount += 1
        Next

        'Tab in der Collection löschen, damit er nicht noch einmal wieder angezeigt wird
        If Not IsNothing(tabMain_Item_Help) Then

            TabControl_Main.Items.Remove(tabMain_Item_Help)

        End If

        'Startseite
        If lngActDBObjectID <> 83 Then
            'Loadingscreen anschalten 
            SetLoadingMainWindow(True, "Daten werden geladen...", 15, False, 0, True)
        End If

        'MetroTabItem anlegen
        Dim tabMainNewTab As New MetroTabItem
        With tabMainNewTab
            .Header = strElement
            .Tag = DBObjectID
            .SetValue(HeaderedControlHelper.HeaderFontSizeProperty, 13.0)
            .SetValue(HeaderedControlHelper.HeaderFontWeightProperty, FontWeights.SemiBold)
            ' The loading screen and the close button are both skipped while the active module ID
            ' is 83 (the start page); tabs opened from any other module get a close button.
            If lngActDBObjectID <> 83 Then
                .CloseButtonEnabled = True
                .CloseButtonMargin = New Thickness(0, 2.5, 1, 2.5)
            End If
        End With

        'Frame anlegen
        Dim Frame_PageHelp As New Frame With {
            .Margin = New Thickness(0),
            .Tag = strElement & "|" & DBObjectID,
            .NavigationUIVisibility = Navigation.NavigationUIVisibility.Hidden
        }

        'Falls Seite vorhanden
        If DicPages.ContainsKey(DBObjectID) Then

            'Helppage laden
            Frame_PageHelp.Source = New Uri(DicPages(DBObjectID), UriKind.RelativeOrAbsolute)

        Else

            'Main Window sichtbar
            If MainWindow_Global.Visibility = Visibility.Visible Then

                'Seite nicht vorhanden
                Frame_PageHelp.Source = New Uri("/ValtaRel;component/Main/Pages/Page_NotFound.xaml", UriKind.RelativeOrAbsolute)

                'Loadingscreen ausschalten
                SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

            Else

                'Helppage laden
                Frame_PageHelp.Source = New Uri(DicPages(-1), UriKind.RelativeOrAbsolute)

            End If

        End If

        'Inhalt eintragen
        tabMainNewTab.Content = Frame_PageHelp

        'Tabitem füllen
        TabControl_Main.Items.Add(tabMainNewTab)

        'Tab selektieren
        TabControl_Main.SelectedItem = tabMainNewTab

    End Sub

#Region "Buttons"
    ''' <summary>
    ''' Shows the info page on the lock screen layer via SwitchLockScreen.
    ''' </summary>
    Private Sub BtnInfo_Click(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen("Info", "/ValtaRel;component/Main/Page_Info.xaml", True)

    End Sub
#End Region
#End Region

#Region "4. Kontrolle"
#Region "4.1. Main Window"
#Region "4.1.1. Mouse"
    ''' <summary>
    ''' Every mouse press sets the mouse-down flag, may restart the timeout timer, and re-reads the
    ''' active module from the selected tab's content Tag.
    ''' </summary>
    Private Sub MetroWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)

        MainWindow_IsMouseDown = True

        If boolTimerTimeout12Hours = True Then

            ' TimeSpan.Hours is only the hours component, so the timer restarts when that part is
            ' nonzero; for example, 1 h 10 min elapsed gives 1, while shorter spans leave the
            ' timer running.
            If (Date.Now - TimerTimeout_StartTime).Hours > 0 Then

                'Timer neu laden 
                TimerTimeout.Stop()
                TimerTimeout.Start()

                TimerTimeout_StartTime = Now()

            End If

        End If

        ' SelectedContent is the Frame built in MenuClick. Underscores are removed from its
        ' "name|id" Tag, and the parts go to strActModul and lngActDBObjectID. A tag with fewer
        ' than two parts changes nothing, and a non-numeric ID leaves lngActDBObjectID as it was.
        Dim selectedTab As FrameworkElement = TryCast(TabControl_Main.SelectedContent, FrameworkElement)

        If selectedTab IsNot Nothing Then

            Dim tag As String = Convert.ToString(selectedTab.Tag)

            If Not String.IsNullOrWhiteSpace(tag) Then
                Dim parts = tag.Replace("_", "").Split("|"c)

                If parts.Length >= 2 Then

                    strActModul = parts(0)

                    'ModulID
                    Dim tmpModulID As Long
                    If Long.TryParse(parts(1), tmpModulID) Then

                        lngActDBObjectID = tmpModulID

                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clears the flag set in MetroWindow_PreviewMouseDown.
    ''' </summary>
    Private Sub MetroWindow_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        MainWindow_IsMouseDown = False
    End Sub
#End Region

#Region "4.1.2. Zoom"

    Private Sub GridMainWindow_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)

        ZoomOnMouseWheel(sender, e)

    End Sub

    ''' <summary>
    ''' Closing this child window ends the whole application, not just the window.
    ''' </summary>
    Private Sub MetroWindowChild_Closed(sender As Object, e As EventArgs)

        'Hauptanwendung beenden
        Application.Current.Shutdown()

    End Sub

#End Region

#Region "4.1.3. Fensterfunktionen"

    ''' <summary>
    ''' Before exiting, drops every table listed in lstActFlexiTables over one connection, then logs
    ''' the user out via LogUser(False) and shuts down.
    ''' </summary>
    Private Sub MetroWindow_Closed(sender As Object, e As EventArgs)

        'Auflösen der Flexitabellen
        If lstActFlexiTables.Count > 0 Then

            Using _Connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                For i = 0 To lstActFlexiTables.Count - 1

                    Using _Command As New SqlClient.SqlCommand("DROP TABLE " & lstActFlexiTables(i), _Connection)
                        ' Each drop has its own empty Catch, so one failing table does not stop
                        ' the remaining drops or the shutdown.
                        Try
                            _Command.ExecuteNonQuery()
                        Catch

                        End Try
                    End Using

                Next

            End Using

        End If

        'Benutzer loggen
        LogUser(False)

        'gesamte Anwendung beenden
        Application.Current.Shutdown()

    End Sub

#Region "4.1.3.1. Userimage"
    Private Sub BtnUser_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub BtnCloseUserInfo_Click(sender As Object, e As RoutedEventArgs)

        FlyoutNotificationCenter.IsOpen = False

    End Sub

    ''' <summary>
    ''' Saves the connection settings and restarts. An empty backend path aborts. Otherwise server,
    ''' database and path go to the ini file, and the path goes into the database over the current
    ''' connection, before the restart.
    ''' </summary>
    Private Sub BtnSaveServerCheck_Click(sender As Object, e As RoutedEventArgs)

        'Zwischen Variable
        Dim strBackendPath As String = Functions.Nz(UC_BackendPath.Content.children(0).Text, "")

        'Wenn der Tb nicht leer ist
        If Len(strBackendPath) = 0 Then
            Exit Sub
        End If

        'In die Datei schreiben
        SaveIni(strBackendPath, UC_Server.Content.children(0).Text, UC_Database.Content.children(0).Text)

        'Wert in die Datenbank schreiben
        Using objSQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

            SetValues.SetBackendPathInTable(strBackendPath, objSQLConnection)

        End Using

        ' Application.Restart starts a new instance, and the WPF application then shuts down, so
        ' only the instance that reads the saved settings keeps running.
        System.Windows.Forms.Application.Restart()
        Application.Current.Shutdown()

    End Sub

    ''' <summary>
    ''' Maps a connection check to the server badge: a green check when reachable, a red X
    ''' otherwise.
    ''' </summary>
    Private Sub SetBadgeCheck_Server(boolConnection As Boolean)

        If boolConnection = True Then
            BadgeServer.BadgeBackground = clsThememanager.Default_Green
            BadgeServer.Badge = "✓"
            BadgeServer.ToolTip = "Verbindung Ok"
        Else
            BadgeServer.BadgeBackground = clsThememanager.Default_Red
            BadgeServer.Badge = "X"
            BadgeServer.ToolTip = "Keine Verbindung zum Server"
        End If

    End Sub

    ''' <summary>
    ''' Same mapping as the server badge, applied to the database badge.
    ''' </summary>
    Private Sub SetBadgeCheck_Database(boolConnection As Boolean)

        If boolConnection = True Then
            BadgeDatabase.BadgeBackground = clsThememanager.Default_Green
            BadgeDatabase.Badge = "✓"
            BadgeDatabase.ToolTip = "Verbindung Ok"
        Else
            BadgeDatabase.BadgeBackground = clsThememanager.Default_Red
            BadgeDatabase.Badge = "X"
            BadgeDatabase.ToolTip = "Keine Verbindung zur Datenbank"
        End If

    End Sub

    ''' <summary>
    ''' Three states: reachable and writable is green, reachable without write access
    ''' (boolBackendAuthorizion False) is a yellow "!", and unreachable is a red X.
    ''' </summary>
    Private Sub SetBadgeCheck_BackendPath(boolConnection As Boolean)

        If boolConnection = True Then

            If boolBackendAuthorizion = False Then
                BadgeBackendPath.BadgeBackground = clsThememanager.Default_Yellow
                BadgeBackendPath.Badge = "!"
                BadgeBackendPath.ToolTip = "keine Schreibrechte"
            Else
                BadgeBackendPath.BadgeBackground = clsThememanager.Default_Green
                BadgeBackendPath.Badge = "✓"
                BadgeBackendPath.ToolTip = "Verbindung Ok"
            End If

        Else
            BadgeBackendPath.BadgeBackground = clsThememanager.Default_Red
            BadgeBackendPath.Badge = "X"
            BadgeBackendPath.ToolTip = "Keine Verbindung zum Datenpfad"
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a folder; the full path gets a trailing backslash, so the field holds a
    ''' directory path ending in a separator.
    ''' </summary>
    Private Sub BtnOpenPath_Click(sender As Object, e As RoutedEventArgs)

        Dim fbdBackendPath As New System.Windows.Forms.FolderBrowserDialog
        With fbdBackendPath

            If CBool(.ShowDialog()) Then

                If Len(.SelectedPath & "") > 0 Then

                    Dim DirInfo As New IO.FileInfo(.SelectedPath)

                    UC_BackendPath.Content.children(0).Text = DirInfo.FullName & "\"

                End If

            End If

        End With

    End Sub
#End Region
#End Region

#Region "4.1.4. Close Functions"

    Private Sub Shutdown(sender As Object, e As RoutedEventArgs)

        'Hauptanwendung beenden
        Application.Current.Shutdown()

    End Sub

#End Region

#Region "4.1.5. Setup"
#Region "Steuerelemente"
    ''' <summary>
    ''' Copies the product key field's text (its first child) to the clipboard.
    ''' </summary>
    Private Sub BtnCopyProductKey_Click(sender As Object, e As RoutedEventArgs)

        Windows.Clipboard.SetText(UC_ProductKey.Content.children(0).Text)

    End Sub

    ''' <summary>
    ''' Replaces the license key field's text with the current clipboard text.
    ''' </summary>
    Private Sub BtnInsertLicenseKey_Click(sender As Object, e As RoutedEventArgs)

        UC_LicenseKey.Content.children(0).Text = Windows.Clipboard.GetText()

    End Sub
#End Region

#Region "Grid/Row"

    ''' <summary>
    ''' 83 is the same ID that MenuClick treats as the start page.
    ''' </summary>
    Private Sub BtnHome_Click(sender As Object, e As RoutedEventArgs)

        MakeFunction(83, "")

    End Sub

    Private Sub MI_Settings_Click(sender As Object, e As RoutedEventArgs)

        MakeFunction(81, "")

    End Sub

    Private Sub MI_DatabaseBackup_Click(sender As Object, e As RoutedEventArgs)

        MakeFunction(8, "")

    End Sub

    Private Sub MI_Helpcenter_Click(sender As Object, e As RoutedEventArgs)

        Process.Start("https://helpcenter.example/wiki")

    End Sub

#End Region

#End Region

#Region "4.1.6. Timeout"
    ''' <summary>
    ''' Reloads lngUserTimeout from GetUserTimeout, giving CheckTimer_Timeout a fresh value to count
    ''' down.
    ''' </summary>
    Private Sub BrdTimeout_MouseDown(sender As Object, e As MouseButtonEventArgs)

        'Aktualisieren
        lngUserTimeout = GetUserTimeout()

    End Sub

#Region "Change Userpic"
    ''' <summary>
    ''' Lets the user choose a new picture for ID lngActUserID, then refreshes brdUserImage and
    ''' TeBloUser with it.
    ''' </summary>
    Private Sub MI_ChangePic_Click(sender As Object, e As RoutedEventArgs)

        'Popup for changing the pic
        ModImages.SearchAndSetImage(26, lngActUserID, sender)

        'Refresh Picture
        ModImages.SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)

    End Sub

#End Region

    ''' <summary>
    ''' Release notes open only for users of one specific Windows domain (compared in lower case) or
    ''' in admin mode; for anyone else the click does nothing.
    ''' </summary>
    Private Sub BtnVersion_Click(sender As Object, e As RoutedEventArgs)

        'Falls User Domäne = dinobg, was intern bedeutet unser Admin
        If Environment.UserDomainName.ToLower = "cyneren" Or boolAdminMode Then

            SwitchLockScreen("Info", "/ValtaRel;component/Main/Pages/Page_ReleaseNotes.xaml", True)

        End If

    End Sub

    Private Sub BtnCloseNotifikations_Click(sender As Object, e As RoutedEventArgs)

        FlyoutNotificationCenter.IsOpen = False

    End Sub

#End Region

#End Region

#End Region

#Region "5. ToDos"


#Region "ToDos"

    ''' <summary>
    ''' Each call shows the remaining time, then lowers lngUserTimeout by one second. Once the value
    ''' is 60 or less after that decrement, the timeout timer stops and the timeout lock screen is
    ''' shown, so the display never counts the last minute down here.
    ''' </summary>
    Private Sub CheckTimer_Timeout()

        If lngUserTimeout <= 3600 Then
            ' CLng rounds to the nearest whole number with ties to even: 80 s gives 1.33 → 1, so
            ' "Noch 80 Sekunden"; 90 s gives 1.5 → 2, so "Noch 2 Minuten".
            If CLng(lngUserTimeout / 60) <= 1 Then
                TeBloTimeout.Text = "Noch " & lngUserTimeout & " Sekunden"
            Else
                TeBloTimeout.Text = "Noch " & CLng(lngUserTimeout / 60) & " Minuten"
            End If
        Else
            ' Above one hour the same rounding applies to hours: 4000 s gives 1.11 → 1 ("Noch 1
            ' Stunde"), and 5400 s gives 1.5 → 2 ("Noch 2 Stunden").
            If CLng(lngUserTimeout / 60 / 60) <= 1 Then
                TeBloTimeout.Text = "Noch " & CLng(lngUserTimeout / 60 / 60) & " Stunde"
            Else
                TeBloTimeout.Text = "Noch " & CLng(lngUserTimeout / 60 / 60) & " Stunden"
            End If
        End If

        'reduzzieren um eine Sekunde
        lngUserTimeout -= 1

        'Falls der Wert bei einer Minute ist
        If lngUserTimeout <= 60 Then

            'Timer für den Timeout wieder stoppen
            TimerTimeout.Stop()

            'Timeout-Lockscreen aktivieren
            SwitchLockScreen("Timeout", "/ValtaRel;component/Main/Pages/Page_Timeout.xaml", True)

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Closes the notification flyout when focus moves to an element whose name is not one of the
    ''' flyout's own controls or the PART_Button and PART_Menu template parts. If focus moves to
    ''' nothing, the flyout stays open.
    ''' </summary>
    Private Sub FlyoutNotificationCenter_LostKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)

        If Not IsNothing(e.NewFocus) Then

            Dim eSender As Object = e.NewFocus

            'Falls wir andere eventsender haben dann Flyout schließen
            If eSender.name <> "SV_Notifications" And
               eSender.name <> "btnCloseNotifikations" And
               eSender.name <> "btnRefreshNotifikations" And
               eSender.name <> "FlyoutNotificationCenter" And
               eSender.name <> "btnDeleteNotification" And
               eSender.name <> "PART_Button" And
               eSender.name <> "PART_Menu" Then

                FlyoutNotificationCenter.IsOpen = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Releases a COM object reference through Marshal.ReleaseComObject, ignores any exception, and
    ''' forces a garbage collection in Finally whether or not the release succeeded.
    ''' </summary>
    Private Sub ReleaseObject(obj As Object)

        Try

            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing

        Catch ex As Exception

            obj = Nothing

        Finally

            GC.Collect()

        End Try

    End Sub

#End Region

End Class
