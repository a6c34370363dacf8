' Detects the licensed version and drives the main window's playback controls. CheckVersion
' queries tblKundenObjectServer over the shared ModFunctions.conn_SQL connection and maps a
' matching ObjectID to ModFunctions.ByteVersion. That version then sets the window title and the
' version fields. The drive handlers start and stop ModFunctions.TimerDrive, whose Tick handler
' lives in ModFunctions, swap button images and move Slider_Drive, whose ValueChanged calls
' ModFunctions.ShowTimeSpan. The POI search box debounces typing through
' ModFunctions.TimerChangeSource before ChangeSource reloads the data through LoadKarteninfos.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.UI
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Returns True when the query finds any of the three ObjectIDs and False otherwise. When
    ''' several rows match, the loop keeps the last row read, so the mapped version depends on row
    ''' order. With no rows, lngObjectID stays 0 and no Case matches. ByteVersion then keeps the
    ''' value it already had, so the title switch below may still apply an earlier version.
    ''' </summary>
    Private Function CheckVersion() As Boolean
        Dim blnResult As Boolean
        Dim strSQL As String
        Dim lngObjectID As Long = 0
        strSQL = "SELECT ObjectID" & vbCrLf & "        FROM tblKundenObjectServer" & vbCrLf & "        WHERE (ObjectID = 2147359792 OR ObjectID = 2147359793 OR ObjectID = 2147359794)"
        Dim cmd As New SqlCommand(strSQL, ModFunctions.conn_SQL)
        ' ExecuteReader requires conn_SQL to be open already, because SqlCommand does not open the
        ' connection itself.
        Dim reader As SqlDataReader = cmd.ExecuteReader()
        If reader.HasRows Then
            blnResult = True
            While reader.Read()
                lngObjectID = CLng(reader.GetValue(0))
            End While
        Else
            reader.Close()
            blnResult = False
        End If
        reader.Close()

        Select Case lngObjectID
            Case 2147359792
                ModFunctions.ByteVersion = 1
            Case 2147359793
                ModFunctions.ByteVersion = 2
            Case 2147359794
                ModFunctions.ByteVersion = 3
        End Select

        ' Each version sets the window title, mirrors it into TB_Modul_2 and stores both a text
        ' form and a numeric form in ModFunctions. A ByteVersion outside 1 to 3 leaves all of them
        ' untouched.
        Select Case ModFunctions.ByteVersion
            Case 1
                Me.Title = "GIS | Lite"
                TB_Modul_2.Text = Me.Title
                ModFunctions.strActGISVersion = "GalriTix|Lite"
                ModFunctions.lngActGISVersion = 1
            Case 2
                Me.Title = "GIS | Basic"
                TB_Modul_2.Text = Me.Title
                ModFunctions.strActGISVersion = "GalriTix|Basic"
                ModFunctions.lngActGISVersion = 2
            Case 3
                Me.Title = "GIS | Pro"
                TB_Modul_2.Text = Me.Title
                ModFunctions.strActGISVersion = "GalriTix|Pro"
                ModFunctions.lngActGISVersion = 3
        End Select
        Return blnResult
    End Function

    ''' <summary>
    ''' Closes both flyouts, clears the time-span symbols and the selected ID, then deselects
    ''' graphics on the active view.
    ''' </summary>
    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        FlyoutPoiInfo.IsOpen = False
        FlyoutDrive.IsOpen = False
        ModFunctions.RemoveTimeSpanSymbols(True)
        ModFunctions.ActSelectedID = 0
        Dim overlay As GraphicsOverlay
        ' bool3D decides whether the scene view or the 2D map view holds the overlays. In each
        ' overlay only the first selected graphic is cleared.
        If ModFunctions.bool3D Then
            For Each overlay In ModFunctions.Member_Page_Gmap.MySceneView.GraphicsOverlays
                If overlay.SelectedGraphics.Count() > 0 Then
                    overlay.SelectedGraphics.FirstOrDefault().IsSelected = False
                End If
            Next
        Else
            For Each mapOverlay As GraphicsOverlay In ModFunctions.Member_Page_Gmap.myMapView.GraphicsOverlays
                If mapOverlay.SelectedGraphics.Count() > 0 Then
                    mapOverlay.SelectedGraphics.FirstOrDefault().IsSelected = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mouse and touch presses on the frame border both close any open flyouts through
    ''' ModFunctions.CloseFlyouts.
    ''' </summary>
    Private Sub BrdFrameMainWindow_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ModFunctions.CloseFlyouts()
    End Sub

    Private Sub BrdFrameMainWindow_TouchDown(sender As Object, e As TouchEventArgs)
        ModFunctions.CloseFlyouts()
    End Sub

    ''' <summary>
    ''' Returns MahApps dialog settings that carry the given button captions, with show and hide
    ''' animations turned off.
    ''' </summary>
    Private Function DesignModernMsgBox(AffirmativeButtonText As String, NegativeButtonText As String) As MetroDialogSettings
        Dim settings As New MetroDialogSettings()
        settings.AffirmativeButtonText = AffirmativeButtonText
        settings.NegativeButtonText = NegativeButtonText
        settings.AnimateHide = False
        settings.AnimateShow = False
        Return settings
    End Function

    Private Sub Frame_MainWindow_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ModFunctions.CloseFlyouts()
    End Sub

    Public Sub Start_Drive_Click(sender As Object, e As RoutedEventArgs)
        Dim brush As New ImageBrush()
        ' A running timer means this click pauses. It stops ticking, shows the play image and
        ' restores the rendering mode of the first found overlay: Dynamic when
        ' boolLoadDynamicGraphics is set, Static otherwise.
        If Not IsNothing(ModFunctions.TimerDrive) AndAlso ModFunctions.TimerDrive.IsEnabled Then
            ModFunctions.TimerDrive.Stop()
            brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Play (4).png"))
            ModFunctions.Member_MainWindows.Start_Drive.Background = brush
            If ModFunctions.boolLoadDynamicGraphics Then
                ModFunctions.ActFoundOverlay(0).GraphicsOverlay.RenderingMode = GraphicsRenderingMode.Dynamic
                Exit Sub
            End If
            ModFunctions.ActFoundOverlay(0).GraphicsOverlay.RenderingMode = GraphicsRenderingMode.Static
            Exit Sub
        End If

        brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Pause.png"))
        ModFunctions.Member_MainWindows.Start_Drive.Background = brush
        ' In 2D the overlay switches to Static while playing, while in 3D its mode is left as it
        ' is.
        If Not ModFunctions.bool3D Then
            ModFunctions.ActFoundOverlay(0).GraphicsOverlay.RenderingMode = GraphicsRenderingMode.Static
        End If
        ModFunctions.RemoveTimeSpanSymbols(False)
        ' A new timer is created on every start, so each timer instance gets the Tick handler
        ' attached exactly once.
        ModFunctions.TimerDrive = New DispatcherTimer()
        AddHandler ModFunctions.TimerDrive.Tick, AddressOf ModFunctions.TimerDrive_Tick
        ' boolSpeed picks 100 ms ticks and otherwise 200 ms, so fast mode ticks twice as often.
        ' Speed_Drive_Click keeps the interval in step while playback runs.
        If ModFunctions.boolSpeed Then
            ModFunctions.TimerDrive.Interval = New TimeSpan(0, 0, 0, 0, 100)
        Else
            ModFunctions.TimerDrive.Interval = New TimeSpan(0, 0, 0, 0, 200)
        End If
        ' The sender's Tag is read late-bound and passed to the tick handler through the timer's
        ' Tag.
        ModFunctions.TimerDrive.Tag = sender.tag
        ModFunctions.TimerDrive.Start()
    End Sub

    Private Sub Follow_Drive_Click(sender As Object, e As RoutedEventArgs)
        ' Flips the follow flag, and the button image shows the new state.
        ModFunctions.boolFollow = Not ModFunctions.boolFollow
        Dim brush As New ImageBrush()
        If ModFunctions.boolFollow Then
            brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Follow (2).png"))
        Else
            brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Follow (1).png"))
        End If
        Follow_Drive.Background = brush
    End Sub

    Private Sub Speed_Drive_Click(sender As Object, e As RoutedEventArgs)
        ModFunctions.boolSpeed = Not ModFunctions.boolSpeed
        Dim brush As New ImageBrush()
        If ModFunctions.boolSpeed Then
            brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/speed (4).png"))
        Else
            brush.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/speed (1).png"))
        End If
        Speed_Drive.Background = brush
        ' Only a running timer gets its interval changed. A stopped one picks up boolSpeed when
        ' Start_Drive_Click creates the next timer.
        If Not IsNothing(ModFunctions.TimerDrive) AndAlso ModFunctions.TimerDrive.IsEnabled Then
            If ModFunctions.boolSpeed Then
                ModFunctions.TimerDrive.Interval = New TimeSpan(0, 0, 0, 0, 100)
                Exit Sub
            End If
            ModFunctions.TimerDrive.Interval = New TimeSpan(0, 0, 0, 0, 200)
        End If
    End Sub

    ''' <summary>
    ''' Every slider change, whether dragged or set by the step buttons below, redraws through
    ''' ShowTimeSpan.
    ''' </summary>
    Private Sub Slider_Drive_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ModFunctions.ShowTimeSpan()
    End Sub

    Private Sub RightEnd_Drive_Click(sender As Object, e As RoutedEventArgs)
        Slider_Drive.Value = Slider_Drive.Maximum
    End Sub

    ''' <summary>
    ''' The step buttons move the slider by one unit. WPF coerces Value into the Minimum to Maximum
    ''' range, so stepping past either end leaves it at the limit.
    ''' </summary>
    Private Sub Right_Drive_Click(sender As Object, e As RoutedEventArgs)
        Slider_Drive.Value = Slider_Drive.Value + 1
    End Sub

    Private Sub Left_Drive_Click(sender As Object, e As RoutedEventArgs)
        Slider_Drive.Value = Slider_Drive.Value - 1
    End Sub

    Private Sub LeftEnd_Drive_Click(sender As Object, e As RoutedEventArgs)
        Slider_Drive.Value = Slider_Drive.Minimum
    End Sub

    Private Sub TxtSearchPOIs_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' The clear-text button shows only while the box holds text.
        If Len(sender.text & vbNullString) > 0 Then
            sender.SetValue(TextBoxHelper.ClearTextButtonProperty, True)
        Else
            sender.SetValue(TextBoxHelper.ClearTextButtonProperty, False)
        End If

        ' The first keystroke creates the debounce timer with an 800 ms delay and ChangeSource as
        ' its Tick handler.
        If IsNothing(ModFunctions.TimerChangeSource) Then
            ModFunctions.TimerChangeSource = New DispatcherTimer()
            AddHandler ModFunctions.TimerChangeSource.Tick, AddressOf ChangeSource
            ModFunctions.TimerChangeSource.Interval = New TimeSpan(0, 0, 0, 0, 800)
            ModFunctions.TimerChangeSource.Start()
            Exit Sub
        End If

        ' An idle timer is restarted. Emptying the box fires it after 1 ms, so clearing the search
        ' reloads almost at once, while any other text waits 800 ms.
        If Not ModFunctions.TimerChangeSource.IsEnabled Then
            If Len(sender.text) = 0 Then
                ModFunctions.TimerChangeSource.Interval = New TimeSpan(0, 0, 0, 0, 1)
                ModFunctions.TimerChangeSource.Start()
                Exit Sub
            End If
            ModFunctions.TimerChangeSource.Interval = New TimeSpan(0, 0, 0, 0, 800)
            ModFunctions.TimerChangeSource.Start()
            Exit Sub
        End If

        ' While the timer is counting, Stop followed by Start restarts the 800 ms wait. For
        ' example, keys typed 300 ms apart keep postponing it, and ChangeSource runs 800 ms after
        ' the last one.
        ModFunctions.TimerChangeSource.Stop()
        ModFunctions.TimerChangeSource.Interval = New TimeSpan(0, 0, 0, 0, 800)
        ModFunctions.TimerChangeSource.Start()
    End Sub

    ''' <summary>
    ''' Stopping the sender first makes each debounce fire only once. boolTimerChangeSource is True
    ''' only while LoadKarteninfos runs, with the search text already copied into
    ''' strFlexiSearchText.
    ''' </summary>
    Public Sub ChangeSource(sender As Object, e As EventArgs)
        sender.Stop()
        ModFunctions.strFlexiSearchText = txtSearchPOIs.Text
        ModFunctions.boolTimerChangeSource = True
        ModFunctions.LoadKarteninfos()
        ModFunctions.boolTimerChangeSource = False
    End Sub

    ''' <summary>
    ''' Lowers lngFlightSpeed by 100 and clamps it at 0; for example, 50 becomes -50 and then 0.
    ''' Kmh_Minus_Click raises it by 100 with no upper bound.
    ''' </summary>
    Private Sub Kmh_Plus_Click(sender As Object, e As RoutedEventArgs)
        ModFunctions.lngFlightSpeed = ModFunctions.lngFlightSpeed - 100
        If ModFunctions.lngFlightSpeed < 0 Then
            ModFunctions.lngFlightSpeed = 0
        End If
    End Sub

    Private Sub Kmh_Minus_Click(sender As Object, e As RoutedEventArgs)
        ModFunctions.lngFlightSpeed = ModFunctions.lngFlightSpeed + 100
    End Sub

    ''' <summary>
    ''' Selection changes call RefreshTracking with False, while the refresh button passes the combo
    ''' box itself with True.
    ''' </summary>
    Private Sub cboTracking_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        RefreshTracking(sender, False)
    End Sub

    Private Sub btnRefreshTracking_Click(sender As Object, e As RoutedEventArgs)
        RefreshTracking(cboTracking, True)
    End Sub
End Class
