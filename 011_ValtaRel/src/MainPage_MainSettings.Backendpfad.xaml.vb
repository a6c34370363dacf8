' Event handlers for a settings page: deleting a registration row, changing the backend path,
' switching tablet mode, showing a pending-update notice and listing release notes. Dialogs are
' MahApps.Metro async dialogs, and each handler awaits the user's answer before touching shared
' globals or the database. SQL Server connections come from the current server credentials, while
' release notes are read from a local SQLite file. Changing the backend path restarts the
' application so the new path is picked up at startup.
Imports System.Data.SQLite
Imports MahApps.Metro.Controls.Dialogs
Imports cyneren.base.SQL

Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' Asks for confirmation, then deletes the tblsFehler row whose sFehlerID is the first element
    ''' of the clicked item's Tag.
    ''' </summary>
    Private Async Sub MI_DeleteLicense_Click(sender As Object, e As RoutedEventArgs)
        Dim confirm As Boolean = Await ShowMessageBox(CurrentWindow, "Registrierung löschen", "Möchten Sie diese Registrierung wirklich löschen?", "Ja", "Nein")
        If confirm Then
            Using Con As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                Dim strSQL As String = "DELETE FROM tblsFehler WHERE sFehlerID=@sFehlerID"
                Using cmd As New SqlClient.SqlCommand(strSQL, Con)
                    ' Concatenating with an empty string turns a Nothing tag element into an empty
                    ' string instead of passing Nothing as the parameter value.
                    cmd.Parameters.AddWithValue("@sFehlerID", sender.tag(0) & "")
                    ' The connection is opened only when it is not already open, so the command
                    ' works whatever state the helper returns it in.
                    If Con.State <> ConnectionState.Open Then Con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Runs only after the delete has executed and the connection has been disposed.
            LoadParameter()
        End If
    End Sub
    Private Async Sub MI_ChangeBackendPath_Click(sender As Object, e As RoutedEventArgs)
        ' Outside admin mode the user must enter the password matching strActPW_DA. A wrong entry
        ' shows an error and loops back to the login dialog, and Cancel returns Nothing, which
        ' leaves the handler without any change.
        If Not boolAdminMode Then
            Dim mySettings = New LoginDialogSettings With {.AffirmativeButtonText = "Weiter", .NegativeButtonText = "Abbrechen", .AnimateHide = False, .AnimateShow = False, .EnablePasswordPreview = False, .ShouldHideUsername = True, .NegativeButtonVisibility = Visibility.Visible, .PasswordWatermark = "Passwort"}
            Dim bo As Boolean = False
            Do While Not bo
                Dim result = Await DialogManager.ShowLoginAsync(MainWindow_Global, "Authentifizierung", "Sie müssen sich authentifizieren um fortfahren zu können!" & vbNewLine & "Bitte tragen Sie ein gültiges Passwort ein.", mySettings)
                If result IsNot Nothing Then
                    If result.Password = strActPW_DA Then
                        bo = True
                    Else
                        Await ShowMessageBox(CurrentWindow, "Falsches Passwort", "Die Passwort-Eingabe war nicht korrekt." & vbNewLine & "Bitte versuchen Sie es erneut", "Ok")
                    End If
                Else
                    Exit Sub
                End If

            Loop
        End If
        Dim settings = New MetroDialogSettings With {
                .AffirmativeButtonText = "Speichern",
                .NegativeButtonText = "Abbrechen",
                .AnimateHide = False,
                .AnimateShow = False,
                .DefaultText = strActBackendPath
                }

        ' The dialog is prefilled with the current path. On Cancel it returns Nothing.
        Dim result2 = Await DialogManager.ShowInputAsync(MainWindow_Global, "Neuer Backendpfad", "Tragen Sie den neuen Backendpfad hier ein.", settings)
        'Falscheingaben überprüfen
        Dim Eintrag = result2
        ' Len of Nothing is 0, so both Cancel and an empty entry abort here.
        If Len(Eintrag) = 0 Then
            Exit Sub
        End If
        ' The old path is kept so it can be restored if the user rejects an unreachable path.
        Dim strBackend As String = strActBackendPath
        strActBackendPath = Eintrag
        ' The telematics path is derived from the backend path, e.g. "\\srv\data" becomes
        ' "\\srv\data\Telematik\".
        strActTelematikPath = strActBackendPath & "\Telematik\"
        If cyneren.base.Functions.CheckBackend(strActBackendPath) Then
            Using Con As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                cyneren.base.SetValues.SetBackendPathInTable(strActBackendPath, Con)
            End Using
            ' Restart launches a new instance first, and Shutdown then ends this one, so the new
            ' path takes effect in the fresh process.
            System.Windows.Forms.Application.Restart()
            System.Windows.Application.Current.Shutdown()
        Else
            Dim confirm As Boolean = Await ShowMessageBox(CurrentWindow, "Backendpfad nicht erreichbar", "Soll dieser dennoch eingetragen werden?", "Ja", "Nein")
            If confirm Then
                Using Con As SqlClient.SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                    Dim dict As New Dictionary(Of String, String)
                    ' Apostrophes are doubled and the whole value is wrapped in quotes, e.g.
                    ' O'Neil\x becomes 'O''Neil\x', so the dictionary entry carries a quoted
                    ' literal.
                    dict.Add("Backendpfad", "'" & strActBackendPath.Replace("'", "''") & "'")
                    UpdateTable("tblDinobClientActual", "DinobKunde", 0, strActKunde, dict, Con)
                End Using
                System.Windows.Forms.Application.Restart()
                System.Windows.Application.Current.Shutdown()
            Else
                ' Declining restores both the backend path and its derived telematics path to
                ' their previous values.
                strActBackendPath = strBackend
                strActTelematikPath = strActBackendPath & "\Telematik\"
            End If

        End If
    End Sub
    Public Async Sub RefreshPage()
        ' When an update has been staged, the update banner is hidden and the user is told it
        ' installs on the next start.
        If boolRestart Then
            MainWindow_Global.brdNewUpdateAvailable.Visibility = Visibility.Collapsed
            Dim confirm As Boolean = Await ShowMessageBox(CurrentWindow, "Update vorbereitet", "Das Update wird beim nächsten Neustart von DINOB automatisch eingespielt.", "Ok")

        End If
    End Sub
    Private Async Sub UC_Tabletmode_Toggled(sender As Object, e As RoutedEventArgs)
        ' Declining the confirmation flips the switch back, and that flip triggers this handler
        ' again. The flag makes that second call exit and clear itself, so no second prompt
        ' appears.
        If boolAbortProcedure Then
            boolAbortProcedure = False
            Exit Sub
        End If
        ' Toggles that happen while the page is loading its values are ignored.
        If boolLoading Then
            Exit Sub
        End If
        Dim confirm As Boolean = Await ShowMessageBox(CurrentWindow, "Tablet-Modus umstellen", "Möchten Sie den Tablet-Modus wirklich umstellen?" & vbNewLine & "Es werden alle noch geöffneten Seiten geschlossen.", "Ja", "Nein")
        If Not confirm Then
            boolAbortProcedure = True
            sender.ison = Not sender.ison
        Else
            ' The new switch state is stored globally and applied, then all open pages are closed
            ' by returning to the start menu.
            boolTabletMode = sender.ison
            SetTabletMode()

            ResetAndGoBackToStartMenu()
        End If
    End Sub
    Private Async Sub LoadReleaseNotes()
        Try
            ' The panel is cleared first so that calling this again does not duplicate the
            ' entries.
            SP_ReleaseNotes.Children.Clear()
            Dim strSql As String = "SELECT ID, Version, Notes, ReleaseDate FROM tblDBReleaseNotes
            ORDER BY Version DESC"
            Using conSqlite As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True),
            cmdSqLite As New SQLiteCommand(strSql, conSqlite),
            dr As SQLiteDataReader = Await cmdSqLite.ExecuteReaderAsync
                While Await dr.ReadAsync
                    ' Each release-note row becomes one card, with the version as its title, the
                    ' release date as its subtitle and the notes text in a TextBlock added to its
                    ' GrObjects grid.
                    Dim newUc As New UC_ElementAssigned With {
                    .UC_Title = dr("Version"),
                    .UC_SubTitle = dr("ReleaseDate"),
                    .Margin = New Thickness(0, 5, 0, 5),
                    .UC_IsBorderVisibility = Visibility.Collapsed,
                    .UC_TitleWrap = TextWrapping.Wrap,
                    .UC_BorderThickness = New Thickness(1),
                    .UC_ShowMouseOverEffect = False,
                    .UC_IsLeftHinweisBorderVisibility = Visibility.Visible,
                    .UC_LeftHinweisBorderBackground = FindResource("Default_Blue_Light")}
                    Dim txt As New TextBlock With {
                    .Text = dr("Notes"),
                    .FontSize = "11",
                    .Foreground = clsThememanager.Default_SlateGray_Subtitle,
                    .FontWeight = FontWeights.SemiBold,
                    .TextTrimming = TextTrimming.CharacterEllipsis,
                    .TextWrapping = TextWrapping.Wrap,
                    .Margin = New Thickness(5, 0, 0, 5)
                    }
                    newUc.GrObjects.Children.Add(txt)
                    SP_ReleaseNotes.Children.Add(newUc)
                    Dim strVersion As String = dr("Version")
                End While
            End Using
        Catch ex As Exception

        End Try
    End Sub
End Class
