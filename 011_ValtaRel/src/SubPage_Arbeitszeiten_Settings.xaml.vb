' A WPF settings page that opens on its first tab and recolours the tab headers through
' SetMTCForecolor when the selection changes. Abort ends the page: if the flag is set, it
' refreshes the main planner grid behind a loading overlay, then always releases the lock screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ControlzEx
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports Microsoft.VisualBasic.ApplicationServices

Public Class SubPage_Arbeitszeiten_Settings
    Dim ByteStatus As Byte = 0 '0 Standby, 1 Suche, 2 Vergleichen, 3 Filtern, 4 Speichern
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Abort reads this public flag to decide whether the planner grid of the active database
    ''' object is refreshed before the page is left.
    ''' </summary>
    Public boolRefreshMainObject As Boolean = False


#Region "Core"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The page opens on the first tab, index 0, each time it is initialized.
        MTC.SelectedIndex = 0
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Try
            If boolRefreshMainObject = True Then
                SetLoading(True)
                ' Runs only if a tab set boolRefreshMainObject; the overlay and the lock screen
                ' are released even if this throws.
                Try
                    DicMainPages(lngActDBObjectID).getUC_Planer.RefreshGrid()
                Finally
                    SetLoading(False)
                End Try
            End If
        Finally
            SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        End Try
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub SetLoading(Show As Boolean)
        If Show = True Then
            brdLoading.Visibility = Visibility.Visible
            ' Four rounds of a 5 ms sleep and DoEvents, about 20 ms in all, let pending window
            ' messages run so the overlay is drawn before the caller blocks the thread.
            For i = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

End Class
