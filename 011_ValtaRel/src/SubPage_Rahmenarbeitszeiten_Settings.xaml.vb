' Code-behind for a tabbed settings page: it opens on the first tab and recolors tabs when the
' selection changes; Abort optionally refreshes the active planner grid behind a loading overlay,
' then calls SwitchLockScreen with False for this page.
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Web
Imports DocumentFormat.OpenXml.Bibliography
Imports Esri.ArcGISRuntime
Imports Syncfusion.Data
Imports DocumentFormat.OpenXml.Wordprocessing

Public Class SubPage_Rahmenarbeitszeiten_Settings
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' When True, Abort refreshes the grid of the page keyed by lngActDBObjectID before leaving.
    ''' </summary>
    Public boolRefreshMainObject As Boolean = False

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MTC.SelectedIndex = 0
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolRefreshMainObject = True Then
            SetLoading(True)
            DicMainPages(lngActDBObjectID).getUC_Planer.RefreshGrid()
            SetLoading(False)
        End If
        ' Runs whether or not a refresh happened.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub SetLoading(ByVal Show As Boolean)
        If Show Then
            brdLoading.Visibility = Visibility.Visible
            ' Four 5 ms sleep-and-DoEvents passes give the overlay a chance to render before the
            ' blocking refresh starts on the UI thread.
            For i As Integer = 0 To 3
                Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

End Class
