' Handles the shift-plan check panel, the login and password-change panels, and opening reports
' and forms in a Microsoft Access front end. Deleting removes unplanned shift entries for a held
' person and date range from SQL Server, then asks Access to delete each matching daily report
' sheet by a procedure call. Login checks credentials through a stored procedure, reads the person
' number and client of the newest year, starts a new instance of the executable with these as
' arguments and ends the current process. Access is reached in two ways: GetAccessObject binds a
' front-end file by moniker, while OpenCynerenTB picks a file from a candidate list and attaches
' to a running Access instance when that instance has exactly this file open. The code shares form
' state such as strSavedFirstDate, strSavedLastDate, strSavedPersNr, intSavedIndex, intSavedMode
' and strFrontendpath.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even when disposing the component list
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "Krankmeldung"
    ''' <summary>
    ''' Works on the person number and date range held in strSavedPersNr, strSavedFirstDate and
    ''' strSavedLastDate, and on success refreshes the grid and closes the check panel.
    ''' </summary>
    Private Sub Bt_SchichtplanerCheck_Delete_Click(sender As Object, e As EventArgs) Handles bt_SchichtplanerCheck_Delete.Click
        Dim SQL As String

        Dim conSchicht As SqlConnection = DiverseAbfragen.MakeNewConnection
        Dim cmdSchicht As SqlCommand

        ' Entries whose PlanArt is 0 or NULL are deleted; entries with any other PlanArt in the
        ' range stay. BETWEEN includes both end dates.
        SQL = "DELETE dbo.tblSchichtTermine
                    WHERE (
                              ((tblSchichtTermine.Tag)
                          BETWEEN @FirstDate AND @LastDate
                              )
                              AND ((tblSchichtTermine.Name) = @PersNr)
                          )
                          AND
                          (
                              (tblSchichtTermine.PlanArt) = 0
                              OR (tblSchichtTermine.PlanArt) IS NULL
                          );"

        ' AddWithValue sends the held strings, so SQL Server converts them to the column types of
        ' Tag and Name.
        cmdSchicht = New SqlCommand(SQL, conSchicht)
        cmdSchicht.Parameters.AddWithValue("@FirstDate", strSavedFirstDate)
        cmdSchicht.Parameters.AddWithValue("@LastDate", strSavedLastDate)
        cmdSchicht.Parameters.AddWithValue("@PersNr", strSavedPersNr)
        Try
            ' The delete runs on its own, with no transaction, so it stays in effect even if the
            ' Access step below fails.
            conSchicht.Open()
            cmdSchicht.ExecuteNonQuery()

            'Nach Daten suchen, die im Tagesbericht-Blatt vorhanden sind, aber nicht im Schichtplaner, muss überprozessiert werden!
            SQL = "SELECT [tbl Nachkalkulation].[Blatt Nr] AS BlattNr
                        FROM [tbl Nachkalkulation]
                            INNER JOIN [tbl Nachk Personal]
                                ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]
                        WHERE (
                                  (([tbl Nachk Personal].SchichtID) > 0)
                                  AND (([tbl Nachk Personal].Name) = @PersNr)
                                  AND (([tbl Nachkalkulation].Datum)
                              BETWEEN @FirstDate AND @LastDate
                                      )
                              );"

            cmdSchicht = New SqlCommand(SQL, conSchicht)
            cmdSchicht.Parameters.AddWithValue("@FirstDate", strSavedFirstDate)
            cmdSchicht.Parameters.AddWithValue("@LastDate", strSavedLastDate)
            cmdSchicht.Parameters.AddWithValue("@PersNr", strSavedPersNr)
            ' The reader stays open on the connection while the Access calls below run.
            Dim drSchicht As SqlDataReader = cmdSchicht.ExecuteReader()

            ' Access is fetched only when sheets remain to process. If it cannot be fetched, the
            ' sub returns with the deletion done but the grid not refreshed and the panel still
            ' shown.
            If drSchicht.HasRows Then
                Dim objAccess = GetAccessObject()
                If objAccess Is Nothing Then
                    MsgBox("Fehler beim löschen der Schichtplaner-Daten. (Access interop)")
                    Exit Sub
                End If
                While drSchicht.Read

                    Try
                        ' Each sheet number goes to the Access procedure DeleteTagesberichte. A
                        ' failure for one sheet is swallowed so the remaining sheets are still
                        ' processed.
                        objAccess.Run("DeleteTagesberichte", drSchicht.GetValue(0))
                    Catch ex As Exception

                    End Try

                End While
                drSchicht.Close()
                objAccess = Nothing
            End If
        Catch ex As Exception
            ' Exit Sub here skips the grid refresh and panel reset, but the Finally block still
            ' disposes the connection.
            MsgBox("Fehler beim löschen der Schichtplaner-Daten. " & ex.Message)
            Exit Sub
        Finally
            ' Disposing the connection also ends the reader's use of it, on every exit path from
            ' the Try.
            conSchicht.Dispose()
        End Try

        ' Reloads the grid using the index and mode that were held, then unlocks the split
        ' container and hides the check panel.
        changeGrid.FillSelected(intSavedIndex, intSavedMode)

        SplitContainer.Enabled = True
        Panel_SchichtplanerCheck.Visible = False
        boolSchichtplanerChecked = False


    End Sub

    ''' <summary>
    ''' Refreshes the grid like the delete button but leaves the shift entries untouched.
    ''' </summary>
    Private Sub Bt_SchichtplanerCheck_Keep_Click(sender As Object, e As EventArgs) Handles bt_SchichtplanerCheck_Keep.Click
        changeGrid.FillSelected(intSavedIndex, intSavedMode)

        SplitContainer.Enabled = True
        Panel_SchichtplanerCheck.Visible = False
        boolSchichtplanerChecked = False
    End Sub

    ''' <summary>
    ''' Closes the check panel without refreshing the grid and without deleting anything.
    ''' </summary>
    Private Sub Bt_SchichtplanerCheck_Abort_Click(sender As Object, e As EventArgs) Handles bt_SchichtplanerCheck_Abort.Click
        SplitContainer.Enabled = True
        Panel_SchichtplanerCheck.Visible = False
        boolSchichtplanerChecked = False
    End Sub

    Private Sub bt_AntrBeenden_Click(sender As Object, e As EventArgs) Handles bt_AntrBeenden.Click
        'Antragsplaner schließen
        Me.Close()
    End Sub

    Private Sub Timer_AntragsPlanerClose_Tick(sender As Object, e As EventArgs) Handles Timer_AntragsPlanerClose.Tick


    End Sub

    Private Sub Personalplaner_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Errors from starting the help page, such as a missing file, are swallowed, so F1
            ' does nothing.
            If e.KeyCode = Keys.F1 Then
                Process.Start(Application.StartupPath & "\Helpcenter\genially.html", 3)
                'Helpcenter in App öffnen
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Login / Password handling"

    ''' <summary>
    ''' Every check must pass before the restart; a failed step shows a message and keeps the login
    ''' form open.
    ''' </summary>
    Private Sub bt_login_Click(sender As Object, e As EventArgs) Handles bt_login.Click
        Dim strSQL As String, strAnswer As String, strPersNr As String

        'Check the credentials and get the UserID
        strSQL = "EXECUTE [dbo].[PW_login_adv] @strNTUser = N'" & tb_username.Text.Replace("'", "''") & "', @strPassword = N'" & tb_pw.Text.Replace("'", "''") & "'"

        ' PW_login_adv is expected to return the UserID as text. An empty answer is treated as a
        ' rejected login.
        strAnswer = GetSingleStringFromSQL(strSQL)

        If strAnswer = "" Then
            MsgBox("Benutzername oder Passwort ist nicht korrekt.")
            Exit Sub
        End If

        ' TOP(1) with ORDER BY [Year] DESC picks the newest year's row when the user has rows for
        ' several years. The UserID is inserted unquoted, so it is used as a number.
        strSQL = "SELECT TOP(1) [PersNr] FROM [dbo].[vw_Personaldaten] WHERE [UserID] = " & strAnswer & " ORDER BY [Year] DESC"

        strPersNr = GetSingleStringFromSQL(strSQL)

        If strPersNr = "" Then
            MsgBox("Fehler. Der Benutzer ist in den Personaldaten nicht zugewiesen.")
            Exit Sub
        End If

        'Get the ClientID from [dbo].[vw_Personaldaten]


        strSQL = "SELECT TOP(1) [ClientID] FROM [dbo].[vw_Personaldaten] WHERE [UserID] = " & strAnswer & " ORDER BY [Year] DESC"
        Dim strReturn As String
        strReturn = GetSingleStringFromSQL(strSQL)
        ' When no ClientID is found, a fixed default is passed on instead of stopping.
        If strReturn = "" Then
            strReturn = "1001001"
        End If

        'Restart App with params
        Dim proz As New Process
        proz.StartInfo.FileName = IO.Path.Combine(Application.StartupPath, "Planer.exe")
        ' The first argument is intStandAloneMode, except that the value 999 is replaced by 8. For
        ' example, mode 999 gives "8 <today as dd.MM.yyyy> <current year> <ClientID> <PersNr>".
        If intStandAloneMode <> 999 Then
            proz.StartInfo.Arguments = intStandAloneMode & " "
        Else
            proz.StartInfo.Arguments = "8" & " "
        End If
        proz.StartInfo.Arguments &= Format(Date.Now, "dd.MM.yyyy") & " " & Date.Now.Year & " " & strReturn & " " & strPersNr
        proz.Start()
        ' Environment.Exit ends this process at once after the new instance has been started, so
        ' the new instance carries on with the login data.
        Environment.Exit(0)

    End Sub

    ''' <summary>
    ''' Clears every password box, including the login form's, and places the password panel over
    ''' the login panel.
    ''' </summary>
    Private Sub bt_showChangePW_Click(sender As Object, e As EventArgs) Handles bt_showChangePW.Click
        tb_PW_new.Text = ""
        tb_PW_newConfirm.Text = ""
        tb_PW_User.Text = ""
        tb_PW_PW.Text = ""
        tb_pw.Text = ""
        Panel_PW.Location = Panel_Login.Location
        Panel_PW.Visible = True
        Panel_PW.BringToFront()

    End Sub

    Private Sub bt_changePW_Abort_Click(sender As Object, e As EventArgs) Handles bt_changePW_Abort.Click
        Panel_PW.Visible = False
    End Sub

    Private Sub bt_changePW_Click(sender As Object, e As EventArgs) Handles bt_changePW.Click
        Dim strAnswer As String, strSQL As String

        'Check new password & confirm
        If tb_PW_new.Text <> tb_PW_newConfirm.Text Or String.IsNullOrEmpty(tb_PW_new.Text) Or String.IsNullOrEmpty(tb_PW_newConfirm.Text) Then
            MsgBox("Das neue Passwort und die Bestätigung stimmen nicht überein.")
            tb_PW_new.Text = ""
            tb_PW_newConfirm.Text = ""
            tb_PW_new.Focus()
            Exit Sub
        End If

        'Check old credentials
        strSQL = "EXECUTE [dbo].[PW_login_adv] @strNTUser = N'" & tb_PW_User.Text.Replace("'", "''") & "', @strPassword = N'" & tb_PW_PW.Text.Replace("'", "''") & "'"

        strAnswer = GetSingleStringFromSQL(strSQL)
        If strAnswer = "" Then
            MsgBox("Ihre alten Benutzerdaten sind nicht korrekt. Achten Sie bitte auf Groß-/Kleinschreibung und versuchen Sie es erneut. Ansonsten wenden sich an Ihren Administrator.")
            Exit Sub
        End If

        'Set new password
        strSQL = "EXECUTE [dbo].[PW_set] @strNTUser = N'" & tb_PW_User.Text.Replace("'", "''") & "', @strPassword = N'" & tb_PW_new.Text.Replace("'", "''") & "';"
        ' PW_set answers with a status text. For any answer other than "bad_user" or "Success", no
        ' message is shown and the panel stays open.
        strAnswer = GetSingleStringFromSQL(strSQL)

        If strAnswer = "bad_user" Then
            MsgBox("Fehler beim Ändern des Passworts.")
        ElseIf strAnswer = "Success" Then
            MsgBox("Passwort wurde geändert!")
            Panel_PW.Visible = False
        End If
    End Sub

#End Region

#Region "Drucken"

    ''' <summary>
    ''' Returns quietly when no Access object is available. GetAccessObject shows its own message
    ''' only when no front-end path is set.
    ''' </summary>
    Sub OpenCynerenUrlaubRpt(ByVal strPersNr As String)
        Dim objAccess = GetAccessObject()

        If objAccess Is Nothing Then
            Exit Sub
        End If

        ShowMessage("Urlaub & Überstunden-Bericht wird geöffnet.")
        Me.UseWaitCursor = True

        Try
            ' AppActivate throws when no window has this title. The Catch then swallows it and the
            ' report is not opened.
            AppActivate("D I N O B  (Der innovative Bauhof)")
            ' The person number is put into a filter string with single quotes doubled, so a quote
            ' inside it does not end the string literal.
            objAccess.Run("OpenReport", "rptUrlaubÜStdGenommenMonat", 2, "", "[Pers] = '" & Replace(strPersNr, "'", "''") & "'", "")
        Catch ex As Exception

        Finally
            objAccess = Nothing
        End Try

        ' Reached on both success and failure, because every exception in the Try is caught.
        Me.UseWaitCursor = False
    End Sub

#End Region

#Region "Classics"

    ''' <summary>
    ''' Builds a sick note from the grid selection. Column 0 of each row holds the person number,
    ''' and each other column's header text is taken as a date.
    ''' </summary>
    Public Sub KrankmeldungWord()
        Dim rngSelCells As DataGridViewSelectedCellCollection

        Dim strPersNr As String
        Dim strFirstDate As String
        Dim strLastDate As String

        Try
            rngSelCells = grid.SelectedCells

            Dim strhelp As String
            ' In Visual Basic an unset String equals "", so the first cell fills strPersNr and
            ' strFirstDate. Each later cell only overwrites strLastDate. Cells in between, and
            ' persons in other rows, are ignored.
            For Each rngSelCell As DataGridViewCell In rngSelCells
                'Also enthält es in der Nullten Spalte jeder Zeile die Persnr
                '           Spalte [0] = Persnr / Spalte [Datum] = Datum )

                If strPersNr = "" Then
                    strPersNr = grid.Item(0, rngSelCell.RowIndex).Value
                End If
                If strFirstDate = "" Then
                    strFirstDate = grid.Columns(rngSelCell.ColumnIndex).HeaderText
                End If
                strLastDate = grid.Columns(rngSelCell.ColumnIndex).HeaderText
            Next

            If strPersNr = "" Or strFirstDate = "" Or strLastDate = "" Then
                MsgBox("Fehler beim Erstellen der Krankmeldung. Es muss mindestens ein Tag markiert werden.")
                Exit Sub
            End If

            ' SelectedCells is not guaranteed to be in visual order, so the two ends are swapped
            ' when the first compares greater. They are compared as strings, not as dates.
            If strFirstDate > strLastDate Then
                strhelp = strFirstDate
                strFirstDate = strLastDate
                strLastDate = strhelp
            End If

            Dim objAccess = GetAccessObject()

            If objAccess Is Nothing Then
                MsgBox("Fehler beim Erstellen der Krankmeldung. Cyneren konnte nicht gefunden werden.")
                Exit Sub
            End If

            ShowMessage("Krankmeldung wird erstellt.")
            Me.UseWaitCursor = True
            Try
                ' If the window is not found, AppActivate throws and docKrankMeldung is not run.
                ' The error is shown by the Catch below.
                AppActivate("D I N O B  (Der innovative Bauhof)")
                objAccess.Run("docKrankMeldung", strPersNr, strFirstDate, strLastDate)
            Catch ex As Exception
                MsgBox("Fehler beim Erstellen der Krankmeldung. " & ex.Message)

            Finally
                objAccess = Nothing
            End Try

            Me.UseWaitCursor = False

        Catch ex As Exception
            MsgBox("Fehler beim Erstellen der Krankmeldung. " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when no front-end path is set or binding fails. Search order: .accdb (only
    ''' for users in the "cyneren" domain), then .accde, then .mdb (only for that domain), then
    ''' .mde. An existing .accdb or .mdb that the user may not open ends the search with Nothing,
    ''' not with a later file.
    ''' </summary>
    Public Function GetAccessObject()
        ' Both variables are untyped and late-bound, so members of the returned object are
        ' resolved at run time.
        Dim objAccess, AccessApp

        Dim strPath As String = strFrontendpath
        If strFrontendpath = "" Then
            MsgBox("Kein FrontendPfad gefunden. Cyneren kann nicht geöffnet werden.")
            Exit Function
        End If

        Dim isCynerenUser As Boolean
        ' ToLower makes the domain check case-insensitive, the same test as IsAdminUser.
        If Environment.UserDomainName.ToLower = "cyneren" Then
            isCynerenUser = True
        End If

        ' strPath is not empty here because of the check above, so Substring cannot fail. One
        ' trailing backslash is removed before the file names are appended.
        If strPath.Substring(strPath.Length - 1, 1) = "\" Then
            strPath = strPath.Substring(0, strPath.Length - 1)
        End If

        Try
            ' One specific user name binds a fixed local front-end file and ignores
            ' strFrontendpath.
            If Environment.UserName = "m.beispiel" Then
                AccessApp = Marshal.BindToMoniker("C:\Cyneren\Basis\cyneren_Fe.accdb")
                objAccess = AccessApp
                ' Exit Try jumps past the Catch to the final assignment below.
                Exit Try
            End If

            If Not (IO.File.Exists(strPath & "\cyneren_Fe.accdb")) Then
                If Not (IO.File.Exists(strPath & "\cyneren_Fe.accde")) Then
                    If Not (IO.File.Exists(strPath & "\cyneren_Fe.mdb")) Then
                        'MDE verwenden
                        AccessApp = Marshal.BindToMoniker(strPath & "\cyneren_Fe.mde")
                    Else
                        ' For users outside the domain, AccessApp stays Nothing here, so the
                        ' function returns Nothing.
                        If isCynerenUser Then
                            AccessApp = Marshal.BindToMoniker(strPath & "\cyneren_Fe.mdb")
                            objAccess = AccessApp
                            Exit Try
                        End If
                    End If
                Else
                    'ACCDE verwenden
                    AccessApp = Marshal.BindToMoniker(strPath & "\cyneren_Fe.accde")
                    objAccess = AccessApp
                    Exit Try
                End If
            Else
                'ACCDB verwenden
                If isCynerenUser Then
                    AccessApp = Marshal.BindToMoniker(strPath & "\cyneren_Fe.accdb")
                    objAccess = AccessApp
                    Exit Try
                End If

            End If
        Catch ex As Exception

        End Try

        ' The result is always whatever AccessApp holds. It is Nothing when a branch skipped
        ' binding or when BindToMoniker threw and the Catch swallowed the error.
        objAccess = AccessApp

        Return objAccess
    End Function

    Public Sub OpenCynerenTB(ByVal lngBlattNr As Integer, Optional ByVal strDate As String = "", Optional ByVal strName As String = "")
        Dim intYear As Integer
        Try
            ' The year setting is stored per user and client in tblFieldValue.
            Dim strSQL As String = "SELECT [FieldValue] FROM [dbo].[tblFieldValue] WHERE [Group] = 'Cyneren_CurrentUserYear' AND [FieldIdentity] = " & intUserID & " AND [ClientID] = " & intPARClient
            ' The text is assigned to an Integer. Non-numeric text throws a cast error, which the
            ' Catch reports before returning.
            intYear = GetSingleStringFromSQL(strSQL)
        Catch ex As Exception
            ShowMessage("Cyneren-Jahr konnte nicht ermittelt werden: " & ex.Message)
            Exit Sub
        End Try


        ' Daily reports are opened only when the grid shows the same year as the stored setting.
        If intShownYear <> intYear Then
            ShowMessage("Es können nur Daten des aktuellen Jahres im Tagesbericht angezeigt werden!")
            Exit Sub
        End If

        Me.UseWaitCursor = True

        Dim objAccess = Nothing

        Try
            ' ResolveCynerenFrontendPath throws when no path is set or no candidate file exists,
            ' and the Catch shows its message.
            Dim accFilePath As String = ResolveCynerenFrontendPath(strFrontendpath, IsAdminUser())
            ' GetAccessApplication returns Nothing when Access is not running or has a different
            ' file open. The late-bound Run call below then throws, and the Catch reports it.
            objAccess = GetAccessApplication(accFilePath)

            ' With -1, the date and name are also passed to openTagesbericht. Any other value
            ' passes only the sheet number.
            If lngBlattNr = -1 Then
                objAccess.Run("openTagesbericht", lngBlattNr, strDate, strName)
                BringAccessToFront(objAccess)
            Else
                objAccess.Run("openTagesbericht", lngBlattNr)
                BringAccessToFront(objAccess)
            End If
        Catch ex As Exception
            MsgBox("Cyneren konnte nicht geöffnet werden: " & ex.Message)
        Finally
            objAccess = Nothing
            ' Resets the wait cursor in Finally, so it is cleared even when opening fails.
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Function IsAdminUser() As Boolean
        Return Environment.UserDomainName.Equals("cyneren", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Admins try the editable .accdb and .mdb files first, others the compiled .accde and .mde
    ''' first. For example, a folder holding both cyneren_Fe.accdb and cyneren_Fe.accde resolves to
    ''' the .accde for a non-admin and to the .accdb for an admin.
    ''' </summary>
    Private Function ResolveCynerenFrontendPath(ByVal baseFolder As String, ByVal isAdmin As Boolean) As String
        If String.IsNullOrWhiteSpace(baseFolder) Then
            Throw New InvalidOperationException("Kein FrontendPfad gefunden. Cyneren kann nicht geöffnet werden.")
        End If

        ' TrimEnd removes every trailing backslash, and Path.Combine then inserts exactly one.
        Dim normalizedPath As String = baseFolder.TrimEnd("\"c)

        Dim candidates As String()
        If isAdmin Then
            candidates = {"cyneren_Fe.accdb", "cyneren_Fe.mdb", "cyneren_Fe.accde", "cyneren_Fe.mde"}
        Else
            candidates = {"cyneren_Fe.accde", "cyneren_Fe.mde", "cyneren_Fe.accdb", "cyneren_Fe.mdb"}
        End If

        For Each candidate As String In candidates
            Dim fullPath As String = IO.Path.Combine(normalizedPath, candidate)
            If IO.File.Exists(fullPath) Then
                Return fullPath
            End If
        Next

        ' The message lists the candidates in the order they were tried for this user.
        Throw New IO.FileNotFoundException("Keine passende Cyneren-Frontend Datei gefunden in: " & normalizedPath & Environment.NewLine &
                                           "Erwartet: " & String.Join(", ", candidates))
    End Function

    ''' <summary>
    ''' Attaches to the Access instance that is already running and never opens the file itself. The
    ''' result is returned only when the open project's full path equals dbPath, ignoring case.
    ''' </summary>
    Private Function GetAccessApplication(ByVal dbPath As String)
        If String.IsNullOrWhiteSpace(dbPath) Then
            Return Nothing
        End If

        Dim accessApp As Object = Nothing

        Try
            ' GetObject with an empty path returns the active Access.Application and throws when
            ' none is running.
            accessApp = GetObject(, "Access.Application")
        Catch
            Return Nothing
        End Try

        Try
            Dim openFile As String = ""

            Try
                ' Both properties are read by late binding. A failure, for example when no project
                ' is open, gives an empty name and then Nothing.
                openFile = CallByName(CallByName(accessApp, "CurrentProject", CallType.Get), "FullName", CallType.Get)
            Catch
                openFile = ""
            End Try

            If String.IsNullOrWhiteSpace(openFile) Then
                Return Nothing
            End If

            ' The paths are compared as strings, so the same file reached through a differently
            ' written path does not match.
            If openFile.Equals(dbPath, StringComparison.OrdinalIgnoreCase) Then
                Return accessApp
            End If

            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Brings the Access main window to the front. Any failure is swallowed, because bringing the
    ''' window forward is not needed for the work already done.
    ''' </summary>
    Private Sub BringAccessToFront(ByVal acc As Object)
        If acc Is Nothing Then
            Return
        End If

        Try
            Dim hwndObj = CallByName(acc, "hWndAccessApp", CallType.Get)
            If hwndObj Is Nothing Then
                Return
            End If

            ' Convert.ToInt64 accepts the handle whether Access returns it as an Integer or a
            ' Long.
            Dim hwnd As IntPtr = New IntPtr(Convert.ToInt64(hwndObj))
            ' Restoring first brings back a minimized window before SetForegroundWindow activates
            ' it.
            ShowWindow(hwnd, SW_RESTORE)
            SetForegroundWindow(hwnd)
        Catch
        End Try

    End Sub


#End Region

End Class
