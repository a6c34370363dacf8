' Lists the modules as checkable entries and saves the checked ones as autostart settings. On
' initialization, SP_Columns gets one UC_ElementAssigned for each module in lstAllModules that has
' a header. Each entry holds its module object in Tag and starts unchecked. Typing in TxtSearch
' restarts a DispatcherTimer whose tick filters the entries by title or subtitle. Saving walks the
' entries, writes a "BaseAutostart" field for each checked one that lacks it, and then releases
' the lock screen.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Public Class SubPage_Settings_Autostart
    Inherits Page

    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke; the previous one is stopped first, so only the
    ''' latest can tick.
    ''' </summary>
    Private TimerSearchFlexiFields As DispatcherTimer = New DispatcherTimer


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Me.MATC.SelectedIndex = 0
        LoadElements()
    End Sub
    Private Sub LoadElements()

        SP_Columns.Children.Clear()

        For i = 0 To lstAllModules.Count - 1
            ' Modules with an empty header are skipped, so the panel can hold fewer entries than
            ' lstAllModules.
            If Len(lstAllModules(i).Header) > 0 Then
                Dim UC As New UC_ElementAssigned With {
                    .UC_Title = lstAllModules(i).Header,
                    .UC_ElementBackground = clsThememanager.Default_Blue,
                    .UC_IsCheckBoxVisibility = Visibility.Visible,
                    .Margin = New Thickness(0, 0, 0, 5),
                    .UC_ShowMouseOverEffect = True,
                    .Tag = lstAllModules(i)
                }
                SP_Columns.Children.Add(UC)
                ' Every entry starts unchecked, so saving writes only what the user checks on this
                ' visit.
                UC.UC_IsChecked = False

            End If
        Next
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Swaps "_Columns" for "_Settings" in the current source before releasing the lock screen;
        ' if the source has no "_Columns", it is passed unchanged.
        SwitchLockScreen(strActModul, Replace(Me.NavigationService.Source.ToString, "_Columns", "_Settings"), False)
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If


        ' Cleared text gets a zero interval so the list is restored at once; other text waits one
        ' second, so filtering runs only after typing pauses.
        If Len(If(TxtSearch.Text, "")) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New System.TimeSpan(0, 0, 0)
                }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New System.TimeSpan(0, 0, 1)
                }
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping the timer makes each search run once instead of repeating every interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()

    End Sub
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each Uc As UC_ElementAssigned In SP_Columns.Children
                ' The match is a case-insensitive substring test on title or subtitle; InStr
                ' returns 0 only when the text is absent, and empty search text matches every
                ' entry.
                If InStr(Uc.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(Uc.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Uc.Visibility = Visibility.Visible
                Else
                    Uc.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
    Private Sub SP_Columns_Drop(sender As Object, e As DragEventArgs)
        Panel_Drop(sender, e, Me)

        ' The dropped item is read under the "ReOrderData" format. Its background then flashes
        ' from white to light blue and back, 0.4 seconds each way.
        Dim itm As Object = e.Data.GetData("ReOrderData")

        Dim AnimationTimeSpan As Double = 0.4

        Dim scb As New SolidColorBrush

        Dim ScbAnimatio As New ColorAnimation With {
                    .Duration = New System.Windows.Duration(TimeSpan.FromSeconds(AnimationTimeSpan)),
                    .AutoReverse = True,
                    .From = clsThememanager.Color_White,
                    .To = clsThememanager.Color_Default_Blue_Light3
                }
        scb.BeginAnimation(SolidColorBrush.ColorProperty, ScbAnimatio)

        itm.Background = scb

    End Sub
    Private Sub SP_Columns_DragOver(sender As Object, e As DragEventArgs)
        Panel_DragOver(sender, e, Me)

    End Sub
    Private Async Sub SaveData()
        For i = 0 To SP_Columns.Children.Count - 1
            Dim uc As UC_ElementAssigned = SP_Columns.Children(i)
            If uc.UC_IsChecked Then
                Dim mi As MenuItem = uc.Tag
                ' mi.Tag is split on "|"; a tag "a|b|c|42" gives ID 42 and module "b".
                Dim Property_ID As Long = Split(mi.Tag, "|")(3)
                Dim Property_Module As String = Split(mi.Tag, "|")(1)

                ' A separate connection is opened and disposed for each checked entry.
                Using SQL_Connect_Add_Change As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' A write happens only when no field exists yet, so saving twice adds no
                    ' duplicates.
                    If cyneren.base.Functions.GetFieldValue("", Property_ID, lngActClientID, lngActUserID, "", "BaseAutostart", "", "", SQL_Connect_Add_Change).Count = 0 Then
                        cyneren.base.Functions.SetFieldValue("", Property_ID, lngActClientID, lngActUserID, "", "BaseAutostart", "", "", SQL_Connect_Add_Change)
                    End If
                End Using
            End If
        Next

        ' Releases the lock screen for the unchanged source once all checked entries are written.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
End Class
