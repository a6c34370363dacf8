' Holds settings-page menu handlers and the drive overview for the main settings page. The
' application title is saved per client through the dinob field-value functions and takes effect
' only after a restart. Autostart entries are removed per client and user, and the list is
' reloaded afterwards. Initializing_LoadDrives queues each page section's setup on the dispatcher,
' and SetFestplatte turns the drive list into one horizontal row of usage gauges.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Syncfusion.Windows.Controls.Navigation

Partial Public Class MainPage_MainSettings
    Inherits Page

    Private Async Sub MI_SetApplicationTitle_Click(sender As Object, e As RoutedEventArgs)

        ' The dialog opens prefilled with the current title so the user can edit it rather than
        ' retype it.
        Dim mySetting As New MetroDialogSettings() With {
        .AffirmativeButtonText = "Speichern",
        .NegativeButtonText = "Abbrechen",
        .AnimateHide = False,
        .AnimateShow = False,
        .DefaultText = strActApplicationTitle
    }

        Dim result As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Applikationsname", "Tragen Sie den neuen Applikationsnamen hier ein.", mySetting)
        Dim strNew As String = result

        ' A cancelled dialog gives Nothing, and Len of Nothing or of an empty string is zero, so
        ' in either case nothing is stored and no restart is offered.
        If Len(strNew) Then

            'Vorhandene Definition Prüfen
            Using SQLConn As SqlConnection = dinob.Base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' An existing title entry for the current client is deleted before the new value
                ' is written, so that client ends up with a single title entry.
                If dinob.Base.Functions.GetFieldValue("", "", lngActClientID, "", "", "ValtaRel_ApplicationTitle", "", "", SQLConn).Count > 0 Then

                    dinob.Base.Functions.DeleteFieldValue(0, "", "", lngActClientID, "", "", "ValtaRel_ApplicationTitle", "", "", SQLConn)

                    dinob.Base.Functions.SetFieldValue("", strNew, lngActClientID, "", "", "ValtaRel_ApplicationTitle", "", "", SQLConn)

                Else

                    dinob.Base.Functions.SetFieldValue("", strNew, lngActClientID, "", "", "ValtaRel_ApplicationTitle", "", "", SQLConn)

                End If

            End Using

            'Frage, ob auch neu gestartet werden soll
            If Await ShowMessageBox(CurrentWindow,
                                 "Applikationsname geändert",
                                 "Damit die Änderungen wirksam werden, müssen Sie das Programm neustarten" & vbCrLf &
                                 "Möchten Sie das Programm jetzt neustarten?",
                                 "Ja",
                                 "Nein",
                                 "",
                                 "",
                                 0) = True Then

                ' Restart starts a new instance of the process, and Shutdown then ends this WPF
                ' instance; the new title is read when the program starts again.
                Forms.Application.Restart()
                System.Windows.Application.Current.Shutdown()

            End If

        End If

    End Sub

    Private Async Sub MI_SetMandant_Click(sender As Object, e As RoutedEventArgs)

        ' Function code 166 is passed on to MakeFunction unchanged; this handler adds nothing
        ' else.
        MakeFunction(166, "")

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        If Await ShowMessageBox(CurrentWindow,
                                  "Autostart entfernen",
                                  "Möchten Sie wirklich dieses Modul aus dem Autostart entfernen?",
                                  "Ja",
                                  "Nein",
                                  "",
                                  "",
                                  0) = True Then

            Using SQLConn As SqlConnection = dinob.Base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' The first element of the menu item's Tag identifies the autostart entry, and the
                ' delete is scoped to the current client and user.
                dinob.Base.Functions.DeleteFieldValue(0, "", sender.tag(0), lngActClientID, lngActUserID, "", "BaseAutostart", "", "", SQLConn)
            End Using

            ' Reloading rebuilds the autostart list, so the removed entry disappears from the
            ' page.
            LoadAutostart()

        End If

    End Sub

    ''' <summary>
    ''' Each section is queued on the dispatcher and not awaited, so the sections load independently
    ''' and a failure in one does not stop the others.
    ''' </summary>
    Private Async Sub Initializing_LoadDrives(Optional Refresh As Boolean = False)

        Dispatcher.InvokeAsync(Function() SetFestplatte())
        Dispatcher.InvokeAsync(Sub() BeschleunigerPositionierung())
        ' The SQL server section is reloaded only on a refresh, and only when boolSQLServerLoading
        ' shows no load is already running.
        If Refresh = True Then If boolSQLServerLoading = False Then Dispatcher.InvokeAsync(Sub() SetSQLServer())
        Dispatcher.InvokeAsync(Sub() SetThemes())
        Dispatcher.InvokeAsync(Sub() SetStartupFunctions())


    End Sub

    Private Async Function SetFestplatte() As Task

        Try

            ' The drive read runs off the UI thread. The code after the await continues on the UI
            ' thread, which the control updates need.
            Dim List As List(Of String) = Await Task.Run(Function() LoadDrives())
            Dim SP_Member As New StackPanel With {.Orientation = Orientation.Horizontal}

            ' Clearing first keeps a refresh from stacking a second row of gauges under the first.
            SP_Datenträger.Children.Clear()

            For i As Integer = 0 To List.Count - 1

                ' Each entry is expected as "letter|fullsize|freesize", with sizes in bytes; the
                ' numeric parts convert implicitly to Double.
                Dim strLetter As String = Split(List(i), "|")(0)
                Dim dblFullsize As Double = Split(List(i), "|")(1)
                Dim dblFreesize As Double = Split(List(i), "|")(2)
                ' The gauge shows used space, not free space: with a 500e9-byte drive and 125e9
                ' bytes free, (500e9 − 125e9) / 500e9 × 100 = 75.
                Dim lngPercent As Long = CLng(((dblFullsize - dblFreesize) / dblFullsize) * 100)

                Dim NSV As New ScrollViewer With {.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto, .VerticalScrollBarVisibility = ScrollBarVisibility.Hidden}
                Dim SP As New StackPanel With {.Margin = New Thickness(25, 0, 0, 0), .HorizontalAlignment = HorizontalAlignment.Center}

                ' The gauge runs from 0 to 100 and shifts from green to red as usage grows.
                Dim prgProgressRing As New LiveCharts.Wpf.Gauge With {.Foreground = Nothing, .DisableAnimations = False, .Height = 70, .Width = 70, .From = 0, .To = 100, .Value = lngPercent, .FromColor = clsThememanager.Color_Default_Green, .ToColor = clsThememanager.Color_Default_Red, .Uses360Mode = True, .InnerRadius = 25, .Margin = New Thickness(0, 5, 30, 0)}
                Dim lblCaption As New TextBlock With {.Text = "Laufwerk (" & Replace(strLetter, ":\", "") & ")", .VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Left, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black, .Margin = New Thickness(0, 0, 0, 0)}
                ' Sizes are shown in decimal gigabytes and rounded down: 125e9 bytes divided by
                ' 1e9 gives 125 GB.
                Dim lblText As New TextBlock With {.Text = (dinob.Base.Functions.GetThousandsPoints(Floor(dblFreesize / 1000000000.ToString), False) & " GB / " & dinob.Base.Functions.GetThousandsPoints(Floor(dblFullsize / 1000000000.ToString), False) & " GB"), .VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Center, .FontSize = 9, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(-25, 0, 0, 0)}
                ' The negative top margin lifts the percent text up onto the centre of the gauge
                ' above it.
                Dim lblValue As New TextBlock With {.Text = (lngPercent & "%"), .VerticalAlignment = VerticalAlignment.Center, .TextAlignment = TextAlignment.Center, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black, .Margin = New Thickness(-30, -72.5, 0, 0)}

                SP.ToolTip = "Laufwerk (" & Replace(strLetter, ":\", "") & ") zu " & lngPercent & "% belegt" & vbCrLf & "Noch " & dinob.Base.Functions.GetThousandsPoints(Floor(dblFreesize / 1000000000.ToString), False) & "GB von " & dinob.Base.Functions.GetThousandsPoints(Floor(dblFullsize / 1000000000.ToString), False) & "GB frei"
                ' The tooltip delay comes from the shared resource Main_ToolTipShowDelay, so it
                ' matches other tooltips in the application.
                SP.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
                SP.Children.Add(lblCaption)
                SP.Children.Add(lblText)
                SP.Children.Add(prgProgressRing)
                SP.Children.Add(lblValue)

                SP_Member.Children.Add(SP)

            Next

            'Datenübertragung
            SP_Datenträger.Children.Add(SP_Member)

        Catch ex As Exception

            ' Any failure, such as a malformed entry, shows its message and leaves the panel with
            ' whatever was added before the error.
            MsgBox(ex.Message)

        End Try

    End Function

End Class
