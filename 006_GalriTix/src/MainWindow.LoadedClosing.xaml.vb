' Starts up and shuts down the main window. On load it reads the settings, takes the client, start
' mode and screenshot path from the first command-line argument, checks the SQL connection and the
' licence, and then starts a one-shot timer. That timer's tick does the heavy loading while the
' loading overlay and progress bar are shown. When the tick ends, it either hands over to a
' recurring shell-parameter timer or, in screenshot mode, captures the map and exits. The close
' menu item and the window's Closing event both ask for confirmation before CloseApplication is
' called.
Imports ControlzEx
Imports DotSpatial.Data
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.Controls.Dialogs.DialogManager
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing
Imports System.Threading
Imports System.Threading.Thread
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Dotspatial.Topology
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Microsoft.SqlServer.Types
Imports Application = System.Windows.Forms.Application
Imports Button = System.Windows.Controls.Button
Imports CheckBox = System.Windows.Controls.CheckBox
Imports Point = System.Windows.Point

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Runs once the window is loaded. It sets up shared state that TimerTick and the rest of the
    ''' window rely on.
    ''' </summary>
    Private Async Sub FrmMain_Loaded(sender As Object, e As RoutedEventArgs)
        Member_MainWindows = Me
        WindowState = WindowState.Maximized

        ' Both colours are added together, so checking one key is enough to keep them from being
        ' added a second time.
        If Not Resources.Contains("Ress_AccentColor") Then
            Resources.Add("Ress_AccentColor", System.Windows.Media.Color.FromRgb(1, 143, 215))
            Resources.Add("Ress_AccentColor3", System.Windows.Media.Color.FromRgb(225, 225, 225))
        End If


        boolUpdateParameter = False

        Grid_Loading.Visibility = Visibility.Visible

        ReadXML(False)

        Dim actDate As Date = Now()
        lngActYear = actDate.Year
        ' The first argument is split on "|" as client|mode|path, so "12|screenshot|folder" gives
        ' client 12, screenshot mode and that folder. Each part has its own Try, so a shorter
        ' argument, or none at all, just leaves the remaining values unchanged.
        Try
            lngActClientID = Split(Environment.GetCommandLineArgs()(1), "|")(0)
        Catch
        End Try

        Try

            Dim strAppStartParameter As String = Split(Environment.GetCommandLineArgs()(1), "|")(1)

            If Len(strAppStartParameter & "") > 0 Then
                If strAppStartParameter = "screenshot" Then
                    boolAutoGenerateScreenshot = True
                End If
            End If

        Catch
        End Try
        Try
            strScreenshotSavePath = Split(Environment.GetCommandLineArgs()(1), "|")(2)
        Catch
        End Try

        'Gibt es eine Verbindung ?
        '*****************************************************
        Dim boolNoConnection As Boolean = False
        ' If no connection object exists, loading stops here and the loading grid stays visible,
        ' because the timer is never started.
        If Not IsNothing(conn_SQL) Then
            Try
                conn_SQL.Open()
            Catch ex As Exception
                boolNoConnection = True
            End Try
        Else
            Exit Sub
        End If

        If boolNoConnection Then

            Dim settings As MetroDialogSettings = New MetroDialogSettings() With {
                    .AffirmativeButtonText = "Ok",
                    .DefaultButtonFocus = MessageDialogResult.Affirmative,
                    .AnimateHide = False,
                    .AnimateShow = False
                }
            ' This dialog is awaited before the application closes, so the user sees which server
            ' could not be reached.
            Await DialogManager.ShowMessageAsync(System.Windows.Application.Current.MainWindow, "Verbindung nicht möglich", "Keine Verbindung zum angegebenen SQL-Server möglich (" & strServer & ").", MessageDialogStyle.Affirmative, settings)
            CloseApplication()
            Exit Sub
        End If


        If Not CheckVersion() Then
            System.Windows.Forms.MessageBox.Show("Das Produkt wurde nicht zugewiesen oder steht Ihnen nicht zur Verfügung.", "Lizenzierungskonflikt", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CloseApplication()
            Exit Sub
        End If
        GetClient()
        MainMenuMandant.Header = "Mandant: " & strActClient


        ReadProxy()
        If boolProxyRestart Then
            Exit Sub
        End If


        ' A separate connection is used only for reading the station label. Finally closes it even
        ' if reading fails.
        Dim aConnection As SqlConnection = SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, True, True, Nothing, -1)

        Try
            ' If the client has no station label yet, it is first set to "Station". That way the
            ' read on the next line always finds at least one value, and element 0 is taken.
            If Functions.GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", aConnection).Count = 0 Then
                Functions.SetFieldValue("", "Station", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", aConnection)
            End If
            Stationierungsbezeichnung = Functions.GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", aConnection)(0)
        Finally
            aConnection.Close()
        End Try

        ActBorderLock = brdLockScreen
        ActBorderSmallCenter = BrdCenterSmall
        ActFrameSmallCenter = Frame_CenterSmall

        ' This flag stays True while loading runs. TimerTick clears it only when no POI timer
        ' exists.
        boolOpen = True

        ' Loading is deferred to the timer tick so the window and its loading overlay can appear
        ' before the long work begins.
        AddHandler TimerLoading.Tick, AddressOf Me.TimerTick
        TimerLoading.Start()

        If boolAutoGenerateScreenshot Then
            ' In screenshot mode the window is hidden, but loading still runs so the map can be
            ' captured.
            Me.Visibility = Visibility.Hidden
        End If
    End Sub

    Private Async Sub MI_Fahrzeugortung_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 1) = False Then
            Exit Sub
        End If

        ' The date list is filled only the first time, while the combo box is empty. Rows are read
        ' from last to first, so later rows are listed first. Each entry is the first ten
        ' characters of column 1, and rows that share them add only one entry.
        cboTracking.SelectedIndex = -1

        If cboTracking.Items.Count = 0 AndAlso Not IsNothing(DataTable_Tracking) Then
            For i As Int32 = DataTable_Tracking.Rows.Count - 1 To 0 Step -1

                Dim DatumOnly As String = Strings.Left(DataTable_Tracking.Rows(i)(1), 10)
                If Not cboTracking.Items.Contains(DatumOnly) Then
                    cboTracking.Items.Add(DatumOnly)
                End If
            Next
        End If

        FlyoutMenuLeftMini.IsOpen = False
        FlyoutTracking.IsOpen = True

    End Sub

    Private Async Sub MI_Settings_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Settings", "/GalriTix;component/Page_Settings.xaml", True)
    End Sub

    Private Async Sub MI_AddWMS_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = False Then
            Exit Sub
        End If

        ' The sender is kept so the WMS page can tell which menu item opened it.
        WMSSender = sender
        SwitchLockScreen("WMS", "/GalriTix;component/Page_WMS.xaml", True)

    End Sub

    Private Async Sub MI_Close_Click(sender As Object, e As RoutedEventArgs)
        Dim settings As New MetroDialogSettings()
        settings.AffirmativeButtonText = "Ja"
        settings.NegativeButtonText = "Nein"

        settings.AffirmativeButtonText = "Ja"
        settings.AnimateHide = False
        settings.AnimateShow = False
        boolClosed = False

        Dim result = Await DialogManager.ShowMessageAsync(Me, "GalriTix beenden", "Möchten Sie GalriTix jetzt beenden?", MessageDialogStyle.AffirmativeAndNegative, settings)

        If result = MessageDialogResult.Affirmative Then
            CloseApplication()
        End If

    End Sub

    ''' <summary>
    ''' Stopping the timer first makes this a one-shot load. DoEvents after each step lets the
    ''' progress bar repaint, because all of this work runs on the UI thread.
    ''' </summary>
    Private Async Sub TimerTick()
        TimerLoading.Stop()

        FlyoutMenuLeftMini.Width = 60
        ProgressbarLoading.Value = 10
        System.Windows.Forms.Application.DoEvents()
        SetMapScales()

        FillTeleEinsatzTypColors()
        RefreshAuftragsfarben()

        ' Start parameters are loaded on a background thread. The loop that follows keeps pumping
        ' messages until that thread ends, so later steps can use its results.
        Dim ThreadStartParameter As Thread = New Thread(New ThreadStart(AddressOf Thread_FillStartParameter))
        ThreadStartParameter.IsBackground = True
        ThreadStartParameter.Start()

        While ThreadStartParameter.IsAlive
            System.Windows.Forms.Application.DoEvents()
        End While

        ProgressbarLoading.Value = 50
        System.Windows.Forms.Application.DoEvents()

        LoadKarteninfos()
        ProgressbarLoading.Value = 60
        System.Windows.Forms.Application.DoEvents()

        ' This waits until the POI loading thread, if one exists, has finished before memory is
        ' flushed.
        If Not IsNothing(ThreadLoadPOIs) Then
            Do While ThreadLoadPOIs.IsAlive

            Loop
        End If


        Dim ThreadFlushMemory As New Thread(New ThreadStart(AddressOf Thread_FlushMemory))
        ThreadFlushMemory.IsBackground = True
        ThreadFlushMemory.Start()
        ProgressbarLoading.Value = 96
        System.Windows.Forms.Application.DoEvents()

        ' In normal mode the shell parameters are polled every two seconds. In screenshot mode the
        ' map is captured with an empty argument, and the application closes right afterwards.
        If boolAutoGenerateScreenshot = False Then
            AddHandler TimerCheckShellParameter.Tick, AddressOf Me.Timer_CheckShellParameter
            TimerCheckShellParameter.Interval = New TimeSpan(0, 0, 0, 2)

            TimerCheckShellParameter.Start()
        Else


            Await Member_Page_Gmap.TakePhotoFromMap(String.Empty)
            CloseApplication()
        End If


        ' The overlay is hidden here only when no POI timer exists. Otherwise it stays visible and
        ' boolOpen stays True.
        If IsNothing(TimerLoadPOIs) Then
            boolOpen = False
            Member_MainWindows.Grid_Loading.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Async Function FrmMain_ClosingAsync(sender As Object, e As CancelEventArgs) As Task
        ' When boolClosed is set, the handler returns without cancelling, so the window closes.
        If boolClosed Then
            Exit Function
        End If

        Dim settings As New MetroDialogSettings()
        settings.AffirmativeButtonText = "Ja"
        settings.NegativeButtonText = "Nein"
        settings.AffirmativeButtonText = "Ja"
        settings.AnimateHide = False
        settings.AnimateShow = False

        boolClosed = False

        ' An async handler hands control back to its caller at the first Await. Cancel must
        ' therefore be set before the dialog is awaited, or the window would close before the user
        ' answers. If the user confirms, CloseApplication performs the actual shutdown.
        e.Cancel = True


        Dim result = Await DialogManager.ShowMessageAsync(Me, "GalriTix beenden", "Möchten Sie GalriTix jetzt beenden?", MessageDialogStyle.AffirmativeAndNegative, settings)

        If result = MessageDialogResult.Affirmative Then
            CloseApplication()
        End If
    End Function
End Class
