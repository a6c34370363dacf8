' Builds the settings page's startup state and two sections that load lazily. Page_Initialized
' applies pending open arguments to the tab controls, wires handlers to controls nested inside the
' settings user controls, fills the client menu, and then loads system and user data. The first
' time the backend grid becomes visible, Grid_IsVisibleChanged scans four backend locations in
' parallel and fills five column panels. The first time the SQL grid becomes visible,
' Grid_SQL_IsVisibleChanged shows an overlay and calls SetSQLServer. Both lazy loaders use a pair
' of Loaded/Loading flags so the work starts once and is not re-entered while it runs.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' e.NewValue holds the new IsVisible value, so the scan starts only when the grid is shown,
    ''' not when it is hidden.
    ''' </summary>
    Private Async Sub Grid_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) = True Then
            ' Loaded stops a repeat after a successful scan; Loading stops a second start while
            ' the Await below is still pending, for example if the grid is hidden and shown again
            ' during the scan.
            If boolBackendStatsLoaded = False AndAlso boolBackendStatsLoading = False Then
                ' This is set before the first Await, so the guard already holds when control
                ' returns to the dispatcher.
                boolBackendStatsLoading = True
                Try
                    Try
                        brdLoadingBackend.Visibility = Visibility.Visible
                        ' The five panels are columns of one table; clearing them first keeps a
                        ' retry after a failure from appending to an older, partial set of rows.
                        SP_Backendpfad_Path.Children.Clear()
                        SP_Backendpfad_Files.Children.Clear()
                        SP_Backendpfad_Folders.Children.Clear()
                        SP_Backendpfad_Size.Children.Clear()
                        SP_Backendpfad_MostFiles.Children.Clear()

                        ' The four scans run in parallel on the thread pool. WhenAll returns the
                        ' results in argument order, so index 0 to 3 are Daten, KE, Telematik and
                        ' Backup. If any scan throws, the Await rethrows, the inner Catch swallows
                        ' it, the inner Catch clears the rows, and the next time the grid is shown
                        ' the scan runs again.
                        Dim allStats As List(Of String)() = Await Task.WhenAll(
                            Task.Run(Function() GetBackendStats()),
                            Task.Run(Function() GetBackendStats("KE")),
                            Task.Run(Function() GetBackendStats("Telematik")),
                            Task.Run(Function() GetBackendStats("Backup")))

                        ' Each list is read by fixed index: 0 path, 1 files, 2 folders, 3 total
                        ' size, 5 the folder with most files. A list shorter than six entries
                        ' throws here or below and lands in the inner Catch.
                        Dim lstStats As List(Of String) = allStats(0)
                        Dim lstStats_KE As List(Of String) = allStats(1)
                        Dim lstStats_Telematik As List(Of String) = allStats(2)
                        Dim lstStats_Backup As List(Of String) = allStats(3)

                        ' The Tag holds the path text with its "Pfad: " label removed. All four
                        ' path labels share Path_Click, and only their Text and Tag differ.
                        Dim Click_Path = New TextBlock With {.Text = "Daten", .Cursor = Input.Cursors.Hand, .Tag = lstStats(0).Replace("Pfad: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                        AddHandler Click_Path.MouseUp, AddressOf Path_Click
                        SP_Backendpfad_Path.Children.Add(Click_Path)
                        ' Rows line up across the columns only through insertion order: the n-th
                        ' TextBlock in each panel belongs to the n-th scan, so every scan must add
                        ' exactly one entry to each of the five panels.
                        SP_Backendpfad_Files.Children.Add(New TextBlock With {.Text = lstStats(1).Replace("Dateien: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Folders.Children.Add(New TextBlock With {.Text = lstStats(2).Replace("Ordner: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Size.Children.Add(New TextBlock With {.Text = lstStats(3).Replace("Gesamtgröße: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        ' Removing strActBackendPath shortens the folder to a path relative to the
                        ' backend; for example, with a backend path of C:\B and an entry of
                        ' "Ordner mit den meisten Dateien: C:\B\Archiv", the column shows
                        ' "\Archiv".
                        SP_Backendpfad_MostFiles.Children.Add(New TextBlock With {.Text = lstStats(5).Replace("Ordner mit den meisten Dateien: ", "").Replace(strActBackendPath, ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})

                        Dim Click_KE = New TextBlock With {.Text = "KE", .Cursor = Input.Cursors.Hand, .Tag = lstStats_KE(0).Replace("Pfad: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                        AddHandler Click_KE.MouseUp, AddressOf Path_Click
                        SP_Backendpfad_Path.Children.Add(Click_KE)
                        SP_Backendpfad_Files.Children.Add(New TextBlock With {.Text = lstStats_KE(1).Replace("Dateien: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Folders.Children.Add(New TextBlock With {.Text = lstStats_KE(2).Replace("Ordner: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Size.Children.Add(New TextBlock With {.Text = lstStats_KE(3).Replace("Gesamtgröße: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_MostFiles.Children.Add(New TextBlock With {.Text = lstStats_KE(5).Replace("Ordner mit den meisten Dateien: ", "").Replace(strActBackendPath, ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})

                        Dim Click_Telematik = New TextBlock With {.Text = "Telematik", .Cursor = Input.Cursors.Hand, .Tag = lstStats_Telematik(0).Replace("Pfad: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                        AddHandler Click_Telematik.MouseUp, AddressOf Path_Click
                        SP_Backendpfad_Path.Children.Add(Click_Telematik)
                        SP_Backendpfad_Files.Children.Add(New TextBlock With {.Text = lstStats_Telematik(1).Replace("Dateien: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Folders.Children.Add(New TextBlock With {.Text = lstStats_Telematik(2).Replace("Ordner: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Size.Children.Add(New TextBlock With {.Text = lstStats_Telematik(3).Replace("Gesamtgröße: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_MostFiles.Children.Add(New TextBlock With {.Text = lstStats_Telematik(5).Replace("Ordner mit den meisten Dateien: ", "").Replace(strActBackendPath, ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})

                        Dim Click_Backup = New TextBlock With {.Text = "Backup", .Cursor = Input.Cursors.Hand, .Tag = lstStats_Backup(0).Replace("Pfad: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                        AddHandler Click_Backup.MouseUp, AddressOf Path_Click
                        SP_Backendpfad_Path.Children.Add(Click_Backup)
                        SP_Backendpfad_Files.Children.Add(New TextBlock With {.Text = lstStats_Backup(1).Replace("Dateien: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Folders.Children.Add(New TextBlock With {.Text = lstStats_Backup(2).Replace("Ordner: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_Size.Children.Add(New TextBlock With {.Text = lstStats_Backup(3).Replace("Gesamtgröße: ", ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})
                        SP_Backendpfad_MostFiles.Children.Add(New TextBlock With {.Text = lstStats_Backup(5).Replace("Ordner mit den meisten Dateien: ", "").Replace(strActBackendPath, ""), .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)})

                        ' This is set only when the inner Try succeeded, so a failed scan is
                        ' repeated.
                        boolBackendStatsLoaded = True
                    Catch ex As Exception
                        ' The error only goes to debug output; the user sees the emptied table and
                        ' no message.
                        System.Diagnostics.Debug.WriteLine(ex.ToString())
                        SP_Backendpfad_Path.Children.Clear()
                        SP_Backendpfad_Files.Children.Clear()
                        SP_Backendpfad_Folders.Children.Clear()
                        SP_Backendpfad_Size.Children.Clear()
                        SP_Backendpfad_MostFiles.Children.Clear()
                    End Try
                Finally
                    ' Runs on success and on failure, so the overlay is always hidden and a later
                    ' visibility change can try again when Loaded is still False.
                    boolBackendStatsLoading = False
                    brdLoadingBackend.Visibility = Visibility.Collapsed
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' Unlike the backend handler, this one sets neither flag itself.
    ''' </summary>
    Private Async Sub Grid_SQL_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) = True AndAlso boolSQLServerLoaded = False AndAlso boolSQLServerLoading = False Then
            brdLoadingSQL.Visibility = Visibility.Visible
            ' Yielding at Background priority lets WPF render the now-visible overlay before
            ' SetSQLServer runs on the UI thread and blocks it.
            Await Dispatcher.Yield(DispatcherPriority.Background)

            SetSQLServer()
            brdLoadingSQL.Visibility = Visibility.Collapsed
        End If
    End Sub


    ''' <summary>
    ''' As an Async Sub, the handler returns to WPF at the Await on GetCPUInfo, so the lines after
    ''' it run later, possibly after other page events.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        If Len(strActOpenArgs) > 0 Then
            ' The two checks look at different tab controls; any other value is ignored but still
            ' cleared below.
            If strActOpenArgs = "OpenUpdateTab" Then MATC.SelectedIndex = 3
            If strActOpenArgs = "OpenSettings_Dienste" Then MATC_Auslastung.SelectedIndex = 5

            ' Clearing consumes the argument, so the next page instance does not jump to the same
            ' tab again.
            strActOpenArgs = ""
        End If

        If Not IsNothing(ClsDynamicFunctions.lstOpenArgs) Then
            ' More than one element is required, although only the first is used as the tab index.
            ' The assignment converts it implicitly, and an out-of-range value is handled by the
            ' tab control.
            If ClsDynamicFunctions.lstOpenArgs.Length > 1 Then
                MATC.SelectedIndex = ClsDynamicFunctions.lstOpenArgs(0)
            End If
        End If

        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, Nothing, Nothing, Nothing, Nothing, False, True, Nothing, 0, Nothing, False)
        CreateAdminCommands()

        ' Each settings control keeps its real input as the third child of its content's child,
        ' reached late-bound. The CType throws if that child is not the expected type, which
        ' aborts the rest of the initialisation.
        AddHandler CType(UC_Tabletmode.Content.child.children(2), ToggleSwitch).Toggled, AddressOf UC_Tabletmode_Toggled
        AddHandler CType(UC_OpenMaximized.Content.child.children(2), ToggleSwitch).Toggled, AddressOf UC_OpenMaximized_Toggled
        AddHandler CType(UC_ShowNotifications.Content.child.children(2), ToggleSwitch).Toggled, AddressOf UC_ShowNotifications_Toggled
        AddHandler CType(TSB_AdminMode.Content.child.children(2), ToggleSwitch).Toggled, AddressOf TSB_AdminMode_Toggled
        AddHandler CType(TSB_DarkMode.Content.child.children(2), ToggleSwitch).Toggled, AddressOf TSB_DarkMode_Toggled

        AddHandler CType(UC_ExportErrorlog.Content.child.children(2), Button).Click, AddressOf btnExportErrorlog_Click
        AddHandler CType(UC_ExportChangelog.Content.child.children(2), Button).Click, AddressOf btnExportChangelog_Click

        ' The slider is kept in a field so it can be reached outside this method.
        Sl_Zoom = CType(UC_Zoom.Content.child.children(2), Slider)
        ' PreviewMouseUp means the zoom handler fires when the mouse button is released over the
        ' slider, not on each value step while dragging.
        AddHandler Sl_Zoom.PreviewMouseUp, AddressOf SliderZoom_ValueChanged
        SetSliderZoom()
        SetMailAbsender()
        SetApplicationTitle()

        AddHandler CType(UC_ShrinkPics.Content.child.children(2), ToggleSwitch).Toggled, AddressOf TSB_ShrinkPics_Toggled
        AddHandler CType(UC_SaveGridSplitters.Content.child.children(2), ToggleSwitch).Toggled, AddressOf TSB_SaveGridSplitters_Toggled

        ' Here the TextBox is the first child of the content itself, one level less deep than the
        ' controls above.
        AddHandler CType(UC_SearchAdminCommands.Content.children(0), TextBox).TextChanged, AddressOf Search

        With txtClientname.ObjDDB
            ' Clearing first means the drop-down holds only the one client-info entry, whatever it
            ' contained before.
            .Items.Clear()
            Dim tmpMI_ClientInfo As New MenuItem With {.Header = "Mandanteninfos", .Icon = "Medien\Icons\settings_32px.png", .Template = FindResource("Template_DDBMenuItem")}
            AddHandler tmpMI_ClientInfo.Click, AddressOf MI_SetMandant_Click
            .Items.Add(tmpMI_ClientInfo)
        End With

        SPSystem.Children.Clear()
        Initializing_LoadDrives(False)
        ' GetCPUInfo runs on the thread pool so the UI stays responsive. The Await resumes on the
        ' UI thread, so CPUItem is set before LoadSystem runs.
        CPUItem = Await Task.Run(Function() GetCPUInfo())
        LoadSystem()
        SetImage(brdUserImage, 26, lngActUserID, strActUsername, Nothing)
        LoadAutostart()

        ' This call comes last, so it runs only after the awaited CPU lookup and the loads above
        ' have finished.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

End Class
