' Startup and window-level handlers for the main window. ExecStartUpProcedures runs its loaders
' over one shared SQL connection: on first start it also loads clients, years, colours and
' services, and every call refreshes user and region settings. A non-startup call then sets
' notifications after the connection is closed. The other handlers confirm closing, check server,
' database and backend entries and show a badge for each, store a license and restart, leave admin
' mode, and start a remote-maintenance program. The strAct* fields filled by the server check are
' the same values every connection here is built from.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Syncfusion.Windows.PdfViewer
Imports cyneren.base
Imports System.Configuration
Imports System.Data.SqlClient
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow
    ''' <summary>
    ''' Startup=True is the first load. False skips the one-time loaders and instead refreshes
    ''' notifications at the end.
    ''' </summary>
    Public Async Function ExecStartUpProcedures(Optional Startup As Boolean = True) As Task
        Using SQL As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If Startup Then
                Call initializeBUColumns(SQL)
                Call SetMandanten(SQL)
                Call SetYears(SQL)
                Call FillTeleEinsatzTypColors(SQL)
                Call CheckServices(SQL)
                Call cyneren.base.Colors.SetDefaultAuftragscolors(lngActClientID, SQL)
                ' This clears the connection strings of the exe configuration object just opened.
                ' Nothing here saves that object back.
                Call ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).ConnectionStrings.ConnectionStrings.Clear()
            End If
            ' The steps from here to End Using run on every call, whatever the value of Startup.
            boolLandBayern = cyneren.base.Functions.IsLandBayern(SQL)
            Call LogUser(True)
            Call GetSettings_ShowNotifications(SQL)
            Call GetSettings_ShrinkPics(SQL)
            Call GetSettings_SaveGridSplitters(SQL)
            Call GetSettings_OpenMaximized(SQL)
            Call CleanWidgets()
            Call SetDefaultRegion(SQL)
        End Using
        ' This runs after End Using, so the notification refresh does not use the shared
        ' connection.
        If Startup = False Then
            Await ModNotifications.SetNotifications()
        End If
    End Function

    Private Async Function RefreshLoadingAsync(Loadingstatus As String) As Task
        Call SetLoadingContent(Loadingstatus)
        ' Yielding at ContextIdle lets the dispatcher render the new loading text before the
        ' caller's next step runs.
        Await System.Windows.Threading.Dispatcher.Yield(DispatcherPriority.ContextIdle)
    End Function

    Private Async Sub MetroWindow_Closing(sender As Object, e As CancelEventArgs)
        ' The close is cancelled at once because this async handler returns to the event at its
        ' first Await. The app then ends only through Shutdown, after the user confirms.
        e.Cancel = True
        ' When this returns False, the user gets a plain quit prompt. Otherwise the user is asked
        ' whether to discard unsaved changes.
        If CheckNotSavedBeforeClose() = False Then
            If Await ShowMessageBox(CurrentWindow, "Beenden", "Möchten Sie dieses Modul wirklich beenden?", "Ja", "Nein", "", "", 1) Then
                System.Windows.Application.Current.Shutdown()
                IsClosed = True
            End If
        Else
            If Await ShowMessageBox(CurrentWindow, "Änderungen verwerfen?", "Sie haben Änderungen vorgenommen, die noch nicht gespeichert wurden. Möchten Sie dieses Modul dennoch beenden?", "Ja", "Nein", "", "", 0) Then
                System.Windows.Application.Current.Shutdown()
                IsClosed = True
            End If
        End If
    End Sub

    Private Async Sub BtnCheckServer_Click(sender As Object, e As RoutedEventArgs)

        strSQLConnection_AppStart = ""
        ' Each UC_ control holds its text box as first child. These values replace the shared
        ' fields used by later connections.
        strActServer = UC_Server.Content.children(0).Text
        strActDatabase = UC_Database.Content.children(0).Text
        strActBackendPath = UC_BackendPath.Content.children(0).Text
        strActTelematikPath = strActBackendPath & "\Telematik\"
        Dim boolConn_Successfull As Boolean = Await cyneren.base.SQL.CheckSQLServer(strActServer, strActSQLUser, strActSQLPassword, strActBackendPath)
        SetBadgeCheck_Server(boolConn_Successfull)
        ' The database check receives the server result, so a failed server check is passed on
        ' into it.
        SetBadgeCheck_Database(cyneren.base.SQL.CheckDatabase(boolConn_Successfull, strActDatabase, strActServer, strActSQLUser, strActSQLPassword, strActBackendPath))
        SetBadgeCheck_BackendPath(cyneren.base.Functions.CheckBackend(strActBackendPath, False))
        ' The hint is hidden only when all three badges show the check mark.
        If BadgeServer.Badge = "✓" And BadgeDatabase.Badge = "✓" And BadgeBackendPath.Badge = "✓" Then
            TeBloHinweisText.Visibility = Visibility.Collapsed
        Else
            TeBloHinweisText.Visibility = Visibility.Visible
        End If
    End Sub

    Private Async Sub BtnSaveLicense_Click(sender As Object, e As RoutedEventArgs)
        ' The entered key must equal the key derived from product key "00007". Otherwise nothing
        ' is written.
        If UC_LicenseKey.Content.children(0).text <> cyneren.base.clsLicense.GetLicenseKey(cyneren.base.clsLicense.GetProductKey("00007")) Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Lizenzschlüssel nicht korrekt", "Ok", "", "", "", 0)
        Else
            Using SQL As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                cyneren.base.clsLicense.WriteLicense(UC_Devicename.Content.children(0).Text, UC_LicenseKey.Content.children(0).text, "00007", SQL)
            End Using
            ' A new process of the running assembly is started before this one shuts down, so the
            ' application comes back up with the stored license.
            Call Process.Start(System.Windows.Application.ResourceAssembly.Location)
            Call System.Windows.Application.Current.Shutdown()
        End If
    End Sub

    Private Async Sub BrdAdminMode_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Admin-Modus beenden", "Möchten Sie den Entwickler-Modus beenden?", "Ja", "Nein", "", "", 0) Then
            Call SetAdminMode(False, True)
        End If
    End Sub

    Private Async Sub MI_StartAnyDesk_Click(sender As Object, e As RoutedEventArgs)
        Dim strFVWPath As String
        ' The search goes up from the application path to its parent, grandparent and
        ' great-grandparent. The last candidate is taken without a check and is only tested below.
        If File.Exists(Directory.GetParent(strActApplicationPath).ToString & "\" & "fvw_k.exe") Then
            strFVWPath = Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString & "\" & "fvw_k.exe"
        ElseIf File.Exists(Directory.GetParent(Directory.GetParent(strActApplicationPath).ToString).ToString & "\" & "fvw_k.exe") Then
            strFVWPath = Directory.GetParent(Directory.GetParent(strActApplicationPath).ToString).ToString & "\" & "fvw_k.exe"
        Else
            strFVWPath = Directory.GetParent(Directory.GetParent(Directory.GetParent(strActApplicationPath).ToString).ToString).ToString & "\" & "fvw_k.exe"
        End If

        ' If no candidate exists, the user sees a message instead of a process start.
        If File.Exists(strFVWPath) Then
            Call Process.Start(strFVWPath)
        Else
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fernwartung nicht gefunden!", "Ok", "", "", "", 0)
        End If
    End Sub

End Class
