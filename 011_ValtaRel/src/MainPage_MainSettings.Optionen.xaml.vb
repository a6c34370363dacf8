' Code-behind for the main settings page: most handlers pass a control event straight to a shared
' flag or helper, such as opening Explorer or a sub-page, switching dark mode, admin mode or zoom.
' The picture-shrink and splitter-saving switches first store their state per client and user in
' the database, then update the in-memory flags. LoadCynerenUserVersions lists each recorded
' client version with its users and marks older ones. ExecuteAdminCommand dispatches settings
' buttons by reflection, and TestPingLatency reports the average ping round-trip time to a fixed
' host.
Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Windows
Imports cyneren.base

Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

#Region "Deklarationen"
    ''' <summary>
    ''' While True, the maximize and notification toggles ignore their events, so switch changes
    ''' made during loading write no setting back.
    ''' </summary>
    Dim boolLoading As Boolean
    ''' <summary>
    ''' Set only after LoadCynerenUserVersions has filled the panel.
    ''' </summary>
    Dim boolCynerenUserVersionsLoaded As Boolean
#End Region

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        ResetDarkMode()
    End Sub

    Private Sub TxtFrontend_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' Sender is late-bound, so it must expose UC_Subtitle holding the folder path that
        ' Explorer opens.
        Process.Start("explorer.exe", sender.UC_Subtitle)
    End Sub

    Private Sub TxtBackend_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        Process.Start("explorer.exe", sender.UC_SubTitle)
    End Sub

    Private Sub btnExportErrorlog_Click(sender As Object, e As RoutedEventArgs)
        ' The export is chosen only by this number; the error log and change log buttons differ
        ' only in it.
        ExportToExcel(151)
    End Sub

    Private Sub btnExportChangelog_Click(sender As Object, e As RoutedEventArgs)
        ExportToExcel(152)
    End Sub

#Region "Entwicklerversion"
    ''' <summary>
    ''' The panel is cleared first, so calling this again rebuilds the list instead of appending
    ''' duplicates.
    ''' </summary>
    Private Sub LoadCynerenUserVersions()
        Dim verLastClientVersion As Version = Nothing
        SP_CynerenUserVersions.Children.Clear()
        ' Groups the per-user version records by version, joining each user suffix after the
        ' 'ClientYearQueryVersion_' prefix with ", ". Rows are sorted newest first by numeric
        ' parts, with ")" removed; for a three-part value such as 3.2.1, PARSENAME parts 3, 2 and
        ' 1 are 3, 2 and 1.
        strSQL = "SELECT
    FieldValue,
    STRING_AGG(
        SUBSTRING([Group], LEN('ClientYearQueryVersion_') + 1, LEN([Group])),
        ', '
    ) AS Users
FROM dbo.tblFieldValue
WHERE [Group] LIKE 'ClientYearQueryVersion_%'
  AND secondFieldValue IS NOT NULL
  AND LTRIM(RTRIM(secondFieldValue)) <> ''
GROUP BY FieldValue
ORDER BY
    TRY_CONVERT(int, PARSENAME(REPLACE(FieldValue, ')', ''), 3)) DESC,
    TRY_CONVERT(int, PARSENAME(REPLACE(FieldValue, ')', ''), 2)) DESC,
    TRY_CONVERT(int, PARSENAME(REPLACE(FieldValue, ')', ''), 1)) DESC;
"

        Using conSQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5,
                                                             True, True, , -1)

            Using sqlCmd As New SqlCommand(strSQL, conSQL)
                Using rst As SqlDataReader = sqlCmd.ExecuteReader
                    While rst.Read
                        Dim strClientVersion As String = rst("FieldValue")
                        Dim strUsers As String = rst("Users")
                        Dim CynerenVersionBorderSource As String = "/ValtaRel;component/Medien/Icons/check_green_24px.png"
                        Dim verClientVersion As Version = Nothing
                        ' On a failed parse verClientVersion stays Nothing, and such a row keeps
                        ' the green icon.
                        Version.TryParse(strClientVersion.Replace(")", ""), verClientVersion)
                        ' The first row that parses becomes the reference. With rows 3.2.1 then
                        ' 3.1.9, 3.2.1 stays green and 3.1.9 turns yellow. If the first row fails
                        ' to parse, the reference stays Nothing and the next row takes its place.
                        If verLastClientVersion Is Nothing Then
                            verLastClientVersion = verClientVersion
                        ElseIf verClientVersion IsNot Nothing AndAlso verLastClientVersion > verClientVersion Then
                            CynerenVersionBorderSource = "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png"
                        End If
                        Dim uc_VersionUser As New UC_ElementAssigned With {
                            .UC_Title = strClientVersion,
                            .UC_ImageSource = CynerenVersionBorderSource,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .UC_ImageHeight = 16,
                            .UC_SubTitle = strUsers,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(0, 2.5, 0, 2.5)
                        }
                        SP_CynerenUserVersions.Children.Add(uc_VersionUser)
                    End While
                End Using
            End Using
        End Using
        boolCynerenUserVersionsLoaded = True
    End Sub
#End Region
    Private Sub GetVersion_App()
        ' Shows the file version and the executable's last write time. strActApplicationPath is
        ' joined directly to the file name, so it must end with a path separator.
        txtVersion.UC_SubTitle = ActAppInfo.FileVersion.ToString & " (" & New FileInfo(strActApplicationPath & AppDomain.CurrentDomain.FriendlyName).LastWriteTime & ")"
    End Sub

#Region "APPLICATION"

    Private Sub UC_OpenMaximized_Toggled(sender As Object, e As RoutedEventArgs)
        If boolLoading Then
            Exit Sub
        End If
        ' IsOn is read late-bound from the sender; the shared flag must be set before
        ' SetWindowMaximized runs.
        boolOpenMaximized = sender.ison
        SetWindowMaximized()
    End Sub
    Private Sub UC_ShowNotifications_Toggled(sender As Object, e As RoutedEventArgs)
        If boolLoading Then
            Exit Sub
        End If
        boolShowNotifications = sender.ison
        SetShowNotifications()
    End Sub

    Private Sub btnWebseite_Click(sender As Object, e As RoutedEventArgs)
        System.Diagnostics.Process.Start("https://www.vendor.example")
    End Sub

#End Region

#Region "Besondere Eigenschaften"
    Private Sub TSB_DarkMode_Toggled(sender As Object, e As RoutedEventArgs)
        ' Unlike the other toggles, this one has no boolLoading guard, so dark mode is applied or
        ' reset on every change.
        boolDarkMode = DirectCast(sender, MahApps.Metro.Controls.ToggleSwitch).IsOn
        If boolDarkMode Then
            SetDarkMode()
        Else
            ResetDarkMode()
        End If
    End Sub

    Private Sub TSB_ShrinkPics_Toggled(sender As Object, e As RoutedEventArgs)
        Dim clickedToggleSwitch As MahApps.Metro.Controls.ToggleSwitch = sender
        Using conZweitDB As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5,
                                                                   True, True, , -1)
            ' Looks up an existing per-client, per-user record; an empty list means none exists
            ' yet, so one is created instead of updated.
            Dim lstFieldValue As List(Of String) = GetFieldValue(, , lngActClientID, lngActUserID, , "ValtaRel_ShrinkPics", , , conZweitDB)
            If lstFieldValue.Count() = 0 Then
                SetFieldValue(, clickedToggleSwitch.IsOn, lngActClientID, lngActUserID, , "ValtaRel_ShrinkPics", , , conZweitDB)
            Else
                ' The element at index 1 of the looked-up list is what UpdateFieldValue receives
                ' to identify the record, so a found record must return at least two entries.
                UpdateFieldValue(lstFieldValue(1), , , lngActClientID, , , , , , "FieldValue", clickedToggleSwitch.IsOn, False, conZweitDB)
            End If
        End Using
        boolShrinkPics = clickedToggleSwitch.IsOn
        ' lngShrinkPics carries the setting as a number: 85 when on, 0 when off.
        If boolShrinkPics Then
            lngShrinkPics = 85
        Else
            lngShrinkPics = 0
        End If

    End Sub

    Private Sub TSB_SaveGridSplitters_Toggled(sender As Object, e As RoutedEventArgs)
        Dim clickedToggleSwitch As MahApps.Metro.Controls.ToggleSwitch = sender

        Using conZweitDB As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5,
                                                                       True, True, , -1)
            Dim lstFieldValue As List(Of String) = GetFieldValue(, , lngActClientID, lngActUserID, , "ValtaRel_SaveGridSplitters", , , conZweitDB)
            If lstFieldValue.Count() = 0 Then
                SetFieldValue(, clickedToggleSwitch.IsOn, lngActClientID, lngActUserID, , "ValtaRel_SaveGridSplitters", , , conZweitDB)
            Else
                UpdateFieldValue(lstFieldValue(1), , , lngActClientID, , , , , , "FieldValue", clickedToggleSwitch.IsOn, False, conZweitDB)
            End If
        End Using
        ' Only the in-memory flag changes here; the switch state has already been written to the
        ' database above.
        boolSaveGridSplitterPositions = clickedToggleSwitch.IsOn

    End Sub
#End Region

    Private Sub TSB_AdminMode_Toggled(sender As Object, e As RoutedEventArgs)
        Dim clickedToggleSwitch As MahApps.Metro.Controls.ToggleSwitch = sender
        SetAdminMode(clickedToggleSwitch.IsOn, True)
    End Sub

    Private Sub SliderZoom_ValueChanged(sender As Object, e As Input.MouseButtonEventArgs)
        ' The slider gives a percentage, so 125 becomes a factor of 1.25. SetWindowZoom takes no
        ' argument, so this shared value must be set before it is called.
        dblActZoomValue = sender.value / 100
        Dim clsFunctions As New ClsDynamicFunctions
        clsFunctions.SetWindowZoom()
    End Sub

    Private Sub MI_DSH_Click(sender As Object, e As RoutedEventArgs)
        System.Diagnostics.Process.Start("https://www.vendor.example/wp-content/uploads/2018/05/Datenschutzhinweise.pdf")
    End Sub

    Private Sub MI_WB_Click(sender As Object, e As RoutedEventArgs)
        System.Diagnostics.Process.Start("https://www.vendor.example/wp-content/uploads/2022/04/Widerrufsbelehrung-Datenverarbeitung.pdf")
    End Sub

    Private Sub ExecuteAdminCommand(sender As Object, e As RoutedEventArgs)
        ' The button's tag sits three parents up and has the form "Method|Parameter". Segments
        ' after the second are ignored.
        Dim strTag As String = CType(sender.parent.parent.parent, UC_SettingsButton).UC_Settings_Function
        Dim strCommand As String = Split(strTag, "|")(0)
        Dim clsFunctions As New clsDynamicAdminFunctions
        Dim strParameter As String = ""
        If (Split(strTag, "|").Length > 1) Then
            strParameter = Split(strTag, "|")(1)
        End If
        Dim myMethodInfo As MethodInfo
        ' A name with no matching public method on clsDynamicAdminFunctions leaves myMethodInfo as
        ' Nothing, and the click does nothing.
        myMethodInfo = clsFunctions.[GetType]().GetMethod(strCommand)
        If Not IsNothing(myMethodInfo) Then
            ' A tag such as "Run|abc" calls Run("abc"), while "Run" or "Run|" calls Run with no
            ' arguments.
            If Len(strParameter & "") > 0 Then
                myMethodInfo.Invoke(clsFunctions, New Object() {strParameter})
            Else
                myMethodInfo.Invoke(clsFunctions, Nothing)
            End If
        End If
    End Sub


    Private Sub TextBlock_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        Process.Start("https://www.vendor.example")
    End Sub

    Private Sub TextBlock_MouseDown_1(sender As Object, e As Input.MouseButtonEventArgs)
        Process.Start("mailto: info@vendor.example")
    End Sub
    Private Sub MI_ChangePic_Click(sender As Object, e As RoutedEventArgs)
        ' The new image is chosen and stored first, then both the main window's user image and
        ' this page's copy are refreshed from it.
        SearchAndSetImage(26, lngActUserID, sender)
        SetImage(MainWindow_Global.brdUserImage, 26, lngActUserID, strActUsername, MainWindow_Global.TeBloUser)
        SetImage(brdUserImage, 26, lngActUserID, strActUsername, Nothing)
    End Sub

#Region "Autostart"
    Private Sub btnAddAutostart_Click(sender As Object, e As RoutedEventArgs)
        ' Passes the current module and the autostart sub-page's resource path to
        ' SwitchLockScreen.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Settings/SubPage_Settings_Autostart.xaml", True)
    End Sub
#End Region

#Region "SQL_Server"

    Private Sub btnSQLPerformance_Click(sender As Object, e As RoutedEventArgs)

    End Sub


#End Region

#Region "Netzwerktest"

    Private Sub TestPingLatency()
        Dim strTarget As String = "google.com"
        Dim dblTotalLatency As Double = 0.0

        Try
            ' 0 To 10 sends eleven pings, which matches the divisor below.
            For i As Integer = 0 To 10
                ' A new Ping is created and disposed for each send.
                Using Send As New Ping()
                Dim result As PingReply = Send.Send(strTarget)

                If result.Status = IPStatus.Success Then
                    dblTotalLatency += result.RoundtripTime
                Else
                    MessageBox.Show("Ping failed: " & result.Status.ToString())
                    ' Any failed reply or exception zeroes the total and stops, so the shown
                    ' average is 0.00.
                    dblTotalLatency = 0.0
                    Exit For
                End If
                End Using
            Next

        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
            dblTotalLatency = 0.0
        End Try
        ' Example: eleven replies summing to 462 ms give an average of 42.00.
        dblTotalLatency /= 11
        ' This plain title is replaced by one of the rated titles below for any numeric average.
        TeBloNetworkPerformane.UC_Title = dblTotalLatency.ToString("F2") & " Millisekunden"
        ' Below 10 ms (10 included) shows green "Schnell", between 10 and 100 ms yellow "Normal",
        ' 100 ms and above red "Langsam". For example, 42.5 shows "Normal (42.50 MS)", formatted in
        ' the current culture.
        If dblTotalLatency <= 10 Then
            TeBloNetworkPerformane.UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png"
            TeBloNetworkPerformane.UC_Title = "Schnell (" & dblTotalLatency.ToString("F2") & " MS)"
        ElseIf dblTotalLatency > 10 And dblTotalLatency < 100 Then
            TeBloNetworkPerformane.UC_ImageSource = "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png"
            TeBloNetworkPerformane.UC_Title = "Normal (" & dblTotalLatency.ToString("F2") & " MS)"
        ElseIf dblTotalLatency >= 100 Then
            TeBloNetworkPerformane.UC_ImageSource = "/ValtaRel;component/Medien/Icons/warning_red_24px.png"
            TeBloNetworkPerformane.UC_Title = "Langsam (" & dblTotalLatency.ToString("F2") & " MS)"
        End If
        TeBloNetworkPerformane.Visibility = Visibility.Visible
    End Sub

#End Region

#Region "TextDesign"
    Private Sub txtActLoginUsers_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_LoggedUser.xaml", True)
    End Sub

    Private Sub MTI_CPU_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' InvokeAsync queues SetCPU on the dispatcher, so it runs after the mouse handler returns
        ' rather than inside it.
        Dispatcher.InvokeAsync(Sub()
                                   SetCPU()
                               End Sub)

    End Sub


#End Region

#Region "Pfade"
    Private Sub Path_Click(sender As Object, e As Input.MouseButtonEventArgs)
        ' Sender is late-bound; its Tag must hold the path Explorer opens.
        Process.Start("explorer.exe", sender.tag)
    End Sub

#End Region
End Class
