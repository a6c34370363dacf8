' Code-behind for a WPF page whose save button runs a plausibility check over the page's controls
' and shows any returned error text in an awaited message box. Abort passes the active module and
' this page's navigation source to the lock-screen switch, and reset delegates field clearing to a
' shared helper.
Imports System.Windows
Imports System.Windows.Controls

Public Class SubPage_LohnzuschlägeErhöhen

    '################################################################################################################################################################################
    '########## PAGE SPEZIFISCHE EIGENSCHAFTEN & MEHTODEN
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

    End Sub

    '################################################################################################################################################################################
    '########## PAGE STANDARD EIGENSCHAFTEN & MEHTODEN
    '   GROUP LoadElements

    Private Sub LoadElements()

    End Sub

#Region "GROUP Funktionen (in den Formen Reset, LockScreen, Abort)"

    '   GROUP Funktionen (in den Formen Reset, LockScreen, Abort)

    Private Sub ResetFields()
        ' Passes the whole page, so the helper decides which child controls are reset.
        SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' NavigationService is only set while the page is hosted in a navigation frame; otherwise
        ' this line throws.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

#End Region

    '   GROUP Funktionen (in den Formen Load und Save)

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim strResult = CheckBeforeSave(Me, False, True)

        ' Any non-empty result counts as failure, and the returned text itself becomes the message
        ' body.
        If Len(strResult) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strResult, "Ok", "", "", "", MessageBoxImage.Exclamation)
            Exit Sub
        End If

    End Sub

End Class
