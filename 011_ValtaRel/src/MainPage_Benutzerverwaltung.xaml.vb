Imports System.Windows
Imports System.Windows.Controls

Public Class MainPage_Benutzerverwaltung

    ''' <summary>
    ''' Flag ob das Update der Business Controls durchgeführt wird (während eines NewCapsule Readers)
    ''' </summary>
    Private ByteStatus As Byte = 0

    ''' <summary>
    ''' Such-Textbox
    ''' </summary>
    Dim TxtSearch As TextBox

    ''' <summary>
    ''' DispatcherTimer: Zeit des Timer
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer

    Public boolRefreshUsersDeleted As Boolean = False
    Public boolRefreshUsers As Boolean = False
    Public boolRefreshGroups As Boolean = False

    ''' <summary>
    ''' Entspricht der intUniqueID der MD_Objects für das aktuelle Modul
    ''' </summary>
    Private lngDBObjectID As Int64 = 129
    Private Sub Page_Initialized(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "Benutzerverwaltung", True)
        ' The page always opens on the Benutzer tab.
        MTC.SelectedIndex = 0
        If boolSingleMode Then
            ' A zero-pixel header row hides the title and the cancel button together, while Auto
            ' would size the row to the DockPanel.
            RD_0.Height = New GridLength(0, GridUnitType.Pixel)
        End If

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Setzten des Ladefensters (Border Loading)
    ''' </summary>
    ''' <param name="Show">Boolean-Flag: Border Loading ist sichtbar oder nicht</param>
    Private Sub SetLoading(ByVal Show As Boolean)
        If Show Then
            brdLoading.Visibility = Windows.Visibility.Visible
            ' Four rounds of a 5 ms pause plus message pumping, about 20 ms in all, let the
            ' overlay be drawn before the caller's work blocks the UI thread.
            For i = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
End Class
