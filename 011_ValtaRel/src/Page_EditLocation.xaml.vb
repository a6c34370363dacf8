' WPF page for editing a location. Saving runs a plausibility check and, if it passes, reloads the
' elements and marks the data as changed. Cancelling uses that flag to decide whether to refresh
' the page data before releasing the lock screen. Search input is debounced through a
' DispatcherTimer. Delete asks for confirmation first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ValtaRel.Mod_Funktionen

Public Class Page_EditLocation
    Inherits Page

    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Set only after a save passes the check. Abort reads it, so cancelling after a save refreshes
    ''' the page data.
    ''' </summary>
    Dim boolChangeData As Boolean = False


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Zuerst alle Eventhandler definieren
        SetHandler()
        'Elemente laden
        LoadElements()
    End Sub
    Private Sub SetHandler()
    End Sub
    Private Sub LoadElements()
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        'Speichern
        SaveData()
    End Sub
    Private Sub ResetFields()

    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        If boolChangeData = True Then
            RefreshPageData(True, True, False)
        End If
        ' This relies on the page being hosted so that NavigationService and its Source are not
        ' Nothing.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    ''' <summary>
    ''' Each keystroke stops the pending timer and starts a new one. Typing "abc" quickly therefore
    ''' fires one search, one second after "c". Clearing the box uses a zero interval, so the search
    ''' runs on the next dispatcher tick.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer() With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each debounce run the search once, not again every interval.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub
    Private Sub Search()

    End Sub
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim AwBo As Boolean
        ' Sender's Tag is late-bound and indexed, and element 1 is used as the display name.
        AwBo = Await ShowMessageBox(CurrentWindow, "Einheit löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "", "", 0)
        If AwBo = False Then Exit Sub
        AwBo = Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Funktion nicht freigeschaltet", "Ok", "", "", "", 0)
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
    End Sub
#Region "DB Handling"
    Private Async Sub SaveData()
        Dim strError As String
        ' A non-empty string from CheckBeforeSave means the check failed. It is shown, and nothing
        ' is saved.
        strError = CheckBeforeSave(Me, True, False)
        If Len(strError) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strError, "Ok", "", "", "", 0)
            Exit Sub
        End If
        LoadElements()
        boolChangeData = True
    End Sub
#End Region
End Class
