' Startup handler for the main window. It applies the theme and German language settings, then
' shows the loading border and stores this window and its lock and small-center controls in shared
' globals. It then reads cyneren.ini from the application folder into server, database and path
' globals, and writes a default ini first if none can be read. Afterwards it requires Base.db
' beside the program and can run the basedbtomssql conversion from a command-line argument. It
' also swaps in a pending EvtaLor.exe update and prepares the loading view, admin menu and window
' size.
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports MahApps.Metro.Controls

Imports WinForms = System.Windows.Forms
Imports ControlzEx.Standard
Imports cyneren.base
Imports System.Windows.Controls
Imports System.Security.Cryptography.X509Certificates

Partial Public Class MainWindow

#Region "Properties"

    'Loading
    '---------------------

#End Region

#Region "Initialize MainWindow"

    ''' <summary>
    ''' Async Sub so it can await the message box; CurrentWindow is assigned before that await,
    ''' which passes it as owner.
    ''' </summary>
    Private Async Sub MetroWindow_Initialized(sender As Object, e As EventArgs)

        clsThememanager.Initialize()

        CurrentWindow = Me
        MainWindow_Global = Me

        'X-------------------------------+          
        'X--   Init Einstellungen    ---+
        'X-------------------------------+

        Dim cultureDateInfo = New CultureInfo("de-DE")
        ' OverrideMetadata throws if called twice for the same type, so this must run once per
        ' process; it makes WPF bindings format dates and numbers as de-DE.
        FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(XmlLanguage.GetLanguage(cultureDateInfo.IetfLanguageTag)))

        btnNotificationcenter.Visibility = Visibility.Collapsed

        brdLoadingStart.Visibility = Visibility.Visible

        'X-------------------------------+          
        'X--   Init Version          ---+
        'X-------------------------------+

        TeBloVersion.Text = strActApplicationTitle & " | Version " & strActVersionsNumber

        'X-------------------------------+          
        'X--   Init Borders          ---+
        'X-------------------------------+

        ActBorderLock = brdLockScreen
        ActBorderSmallCenter = BrdCenterSmall
        ActFrameSmallCenter = Frame_CenterSmall

        'X-------------------------------+          
        'X--   Init Ini              ---+
        'X-------------------------------+

        ' The folder the ini is read from; SafeUpload (BackupDatabase) lies beside it.
        strActIniPath = AppDomain.CurrentDomain.BaseDirectory
        Dim dicIni As Dictionary(Of String, String) = Functions.ReadIni(strActIniPath)

        ' A Nothing result means no usable ini; a default with empty backend path, server and
        ' database and the SQL Server driver is appended, then read again.
        If IsNothing(dicIni) Then

            Try

                Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(AppDomain.CurrentDomain.BaseDirectory & "cyneren.ini", True)

                sw.WriteLine("backendpfad=")
                sw.WriteLine("driver=SQL Server")
                sw.WriteLine("server=")
                sw.WriteLine("database=")

                sw.Close()

                dicIni = Functions.ReadIni(AppDomain.CurrentDomain.BaseDirectory)

            Catch ex As Exception
                MsgBox("Es konnte keine Ini-Datei angelegt werden.")
                ' On a write failure the handler ends here, with the loading border still visible
                ' and no settings loaded.
                Exit Sub
            End Try

        End If

        ' Keys absent from the ini leave the matching globals unchanged.
        If dicIni.ContainsKey("server") Then
            strActServer = dicIni.Item("server")
        End If
        If dicIni.ContainsKey("database") Then
            strActDatabase = dicIni.Item("database")
        End If
        If dicIni.ContainsKey("backendpfad") Then
            strActBackendPath = dicIni.Item("backendpfad")
            strActBackendPathINI = strActBackendPath
        End If
        If dicIni.ContainsKey("frontendpfad") Then
            strActFrontendPath = dicIni.Item("frontendpfad")
        End If
        If dicIni.ContainsKey("templatepath") Then
            strActTemplatepath = dicIni.Item("templatepath")
        End If
        If dicIni.ContainsKey("frontendbasispfad") Then
            strActFrontendPathBasis = dicIni.Item("frontendbasispfad")
        End If
        ' Frontend path resolution: an empty frontendpfad falls back to the program folder, and
        ' any non-empty frontendbasispfad then overrides it, so with frontendpfad empty and
        ' frontendbasispfad set, the base path wins.
        If Len(strActFrontendPath) = 0 Then strActFrontendPath = AppDomain.CurrentDomain.BaseDirectory
        If Len(strActFrontendPathBasis) > 0 Then strActFrontendPath = strActFrontendPathBasis

        'X------------------------------------------+          
        'X--   Pfadname zur SQLite-Datenbank     ---+
        '  ------------------------------------------+

        strActSQLiteDatabase = AppDomain.CurrentDomain.BaseDirectory & "Base.db"

        If Not IO.File.Exists(strActSQLiteDatabase) Then

            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es wurde keine interne Datenbank gefunden!" & Constants.vbNewLine & strActSQLiteDatabase, "Ok", "", "", "", 0)

            CloseApplication()

        End If

        ' The password is looked up only while still empty, using the backend path just read.
        If Len(strActSQLPassword) = 0 Then strActSQLPassword = SQL.CheckSQLPassword(strActBackendPath)

        'X------------------------------------------+          
        'X--   Basisdatenbank zu MSSQL übernehmen---+
        '  ------------------------------------------+

        If ParameterArgs.Count > 1 Then

            ' The second argument is compared lower-cased, so BaseDBtoMSSQL in any casing runs the
            ' conversion and then closes.
            If Len(ParameterArgs(1)) > 0 Then

                If ParameterArgs.Item(1).ToLower = "basedbtomssql" Then

                    BaseDBtoMSSQL(True)

                    CloseApplication()

                End If

            End If

        End If

        'X------------------------------------------+          
        'X--   MainWindow launchen               ---+
        '  ------------------------------------------+

        If IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "EvtaLor.exe_Update") AndAlso IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory & "EvtaLor.exe") Then

            ' Only when both the new and current executable exist: the current one is deleted and
            ' the _Update file renamed over it, with short pauses between. Any failure is
            ' swallowed, so the update notice stays hidden.
            Try

                System.Threading.Thread.Sleep(500)

                IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory & "EvtaLor.exe")
                System.Threading.Thread.Sleep(500)

                IO.File.Move(AppDomain.CurrentDomain.BaseDirectory & "EvtaLor.exe_Update", AppDomain.CurrentDomain.BaseDirectory & "EvtaLor.exe")

                boolShowUpdateHinweis = True

                GrUpdateHinweis.Visibility = Visibility.Visible

            Catch ex As Exception

            End Try

        End If

        ' Resets the loading view to its first tab with an initial status text.
        brdMATC.BorderThickness = New Thickness(0)
        MATC_Loading.SelectedIndex = 0
        txtLoadingDetail_Loadingstatus.Text = "Initialisieren..."

        ' Admin mode is offered only to users of the cyneren domain, compared case-insensitively.
        If Environment.UserDomainName.ToLower <> "cyneren" Then MI_StartAdminMode.Visibility = Visibility.Collapsed

        ' Maximises only if the working area is at most 1920 wide and 1020 high; And evaluates
        ' both sides, so 1920×1040 stays unmaximised.
        If WinForms.Screen.PrimaryScreen.WorkingArea.Width <= 1920 And WinForms.Screen.PrimaryScreen.WorkingArea.Height <= 1020 Then
            Me.WindowState = WindowState.Maximized
        End If

    End Sub

#End Region

End Class
