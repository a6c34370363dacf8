' Provides startup and settings routines for the main window: it fills the year and client menus
' from SQL Server, loads per-user flags through Functions.GetFieldValue and writes them back
' through SetFieldValue or a direct UPDATE of tblFieldValue, and switches year or client from
' those menus. All routines share module-level globals such as lngActYear, lngActClientID,
' lngActUserID, the connection settings and MainWindow_Global. GetTabletMode sets boolTabletMode,
' which GetSettings_OpenMaximized reads, so tablet mode has to be settled first for the maximize
' setting to be skipped. Each Set routine for a flag follows the same pattern: apply the value to
' the UI, then insert the setting if no entry exists or update it otherwise.
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows
Imports MahApps.Metro.Controls
Imports System.Windows.Media
Imports System.Threading

Module Mod_Startup
    Public appMutex As Mutex
    ''' <summary>
    ''' Rebuilds the year menu from tblYear, newest first; each entry carries the year in both
    ''' Header and Tag, and Menu_Years_Click compares Tags to detect the active year.
    ''' </summary>
    Public Sub SetYears(SQLConn As SqlConnection)
        MainWindow_Global.MainMenuYear.Items.Clear()
        ' Header and Tag are set from lngActYear before reading, so they still show the active
        ' year when tblYear has no matching row.
        MainWindow_Global.MainMenuYear.Header = "Jahr: " & lngActYear
        MainWindow_Global.MainMenuYear.Tag = lngActYear
        Dim strSQL As String = "SELECT [Year] From tblYear
        ORDER BY [Year] DESC"

        Using SQLCmd As New SqlCommand(strSQL, SQLConn)
            Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()
                While SQLReader.Read()
                    ' GetValue returns Object, so this comparison and the ones below rely on
                    ' Visual Basic's late-bound conversion between the stored year and lngActYear.
                    If lngActYear = SQLReader.GetValue(0) Then
                        MainWindow_Global.MainMenuYear.Header = "Jahr: " & SQLReader.GetValue(0)
                        MainWindow_Global.MainMenuYear.Tag = SQLReader.GetValue(0)
                    End If

                    Dim tmiMYear As New MenuItem With {
                .MinWidth = 80,
                .Header = SQLReader.GetValue(0),
                .Template = Application.Current.FindResource("Template_DDBMenuItem"),
                .Tag = SQLReader.GetValue(0)
                }

                    If lngActYear = SQLReader.GetValue(0) Then
                        ' The template must be applied before FindName can locate its named
                        ' "menuLabel" part; until then the item has no visual tree and the lookup
                        ' returns Nothing.
                        tmiMYear.ApplyTemplate()
                        Dim mnuLabel As Label = TryCast(tmiMYear.Template.FindName("menuLabel", tmiMYear), Label)
                        If mnuLabel IsNot Nothing Then
                            mnuLabel.Foreground = clsThememanager.Default_Blue
                        End If
                    End If

                    AddHandler tmiMYear.Click, AddressOf Menu_Years_Click


                    ' Items are added only in single-open mode; otherwise the menu stays empty,
                    ' although its header, tag and click handlers are still set.
                    If MainWindow_Global.boolOpenSingleMode = True Then MainWindow_Global.MainMenuYear.Items.Add(tmiMYear)

                End While
            End Using
        End Using

        ' The year button turns dark yellow whenever the active year differs from the current
        ' calendar year, as a warning that an earlier or later year is in use.
        If lngActYear <> Year(Now) Then
            MainWindow_Global.MenuYear.Background = clsThememanager.Default_Yellow_Dark
        Else
            MainWindow_Global.MenuYear.Background = clsThememanager.Default_Transparent
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the client menu from tblClient rows with Level=1, sorted by name; Header holds the
    ''' client name and Tag holds ClientID.
    ''' </summary>
    Public Sub SetMandanten(SQLConn As SqlConnection)
        MainWindow_Global.MainMenuMandant.Items.Clear()

        Dim strSQL As String = "Select Client, ClientID
        FROM tblClient
        WHERE Level=1
        ORDER BY Client"

        Using SQLCmd As New SqlCommand(strSQL, SQLConn)
            Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()

                While SQLReader.Read()
                    ' Header and Tag change only when a row matches lngActClientID; if none
                    ' matches, the header keeps whatever text it had before the items were
                    ' cleared.
                    If lngActClientID = SQLReader.GetValue(1) Then
                        MainWindow_Global.MainMenuMandant.Header = SQLReader.GetValue(0)
                        MainWindow_Global.MainMenuMandant.Tag = SQLReader.GetValue(1)
                    End If

                    Dim tmiTag As New MenuItem With {
                        .MinWidth = 125,
                        .Header = SQLReader.GetValue(0),
                        .Template = Application.Current.FindResource("Template_DDBMenuItem"),
                        .Tag = SQLReader.GetValue(1)
                    }

                    If lngActClientID = SQLReader.GetValue(1) Then
                        tmiTag.ApplyTemplate()
                        Dim mnuLabel As Label = TryCast(tmiTag.Template.FindName("menuLabel", tmiTag), Label)
                        If mnuLabel IsNot Nothing Then
                            mnuLabel.Foreground = clsThememanager.Default_Blue
                        End If
                    End If

                    AddHandler tmiTag.Click, AddressOf Menu_Mandanten_Click

                    If MainWindow_Global.boolOpenSingleMode = True Then MainWindow_Global.MainMenuMandant.Items.Add(tmiTag)

                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Empties the Reports folder under the application base directory. A file that cannot be
    ''' deleted, for example one still open, is skipped so the rest are still removed; the outer Try
    ''' covers a missing folder. Subfolders are left alone because GetFiles lists only top-level
    ''' files.
    ''' </summary>
    Public Sub DeleteOldReports()
        Try
            For Each sFile As String In System.IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory + "Reports\")
                Try
                    System.IO.File.Delete(sFile)
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills DicTeleEinsatzTypColors with a brush for each type from tblTeleEinsatzTypStatic; types
    ''' with an empty colour get the gray #737373.
    ''' </summary>
    Public Sub FillTeleEinsatzTypColors(SQLConn As SqlConnection)
        Try
            Dim emptyColor As SolidColorBrush = New BrushConverter().ConvertFrom("#737373")

            Dim strSQL As String = "SELECT EinsatzTyp, EinsatzTypColor
            FROM tblTeleEinsatzTypStatic"

            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()
                    While SQLReader.Read()
                        Dim strEinsatzTypColor As String = Functions.Nz(SQLReader.GetValue(1), "")

                        If Len(strEinsatzTypColor) > 0 Then
                            ' An existing key is never overwritten, so the first row for a type
                            ' wins, and a repeated call keeps the brushes from the earlier call.
                            If DicTeleEinsatzTypColors.ContainsKey(SQLReader.GetValue(0)) = False Then
                                DicTeleEinsatzTypColors.Add(SQLReader.GetValue(0), New BrushConverter().ConvertFrom(strEinsatzTypColor))
                            End If
                        Else
                            If DicTeleEinsatzTypColors.ContainsKey(SQLReader.GetValue(0)) = False Then
                                DicTeleEinsatzTypColors.Add(SQLReader.GetValue(0), emptyColor)
                            End If
                        End If
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' Any error, including a colour string BrushConverter cannot parse, ends the loop with
            ' a message; entries added before the error remain.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' boolTabletMode becomes True only when GetFieldValue, asked for value "1" in the DBTabletMode
    ''' group, returns at least one entry. SetTabletMode then applies the mode and stores it, so a
    ''' user without an entry ends up with a stored value of 0.
    ''' </summary>
    Public Sub GetTabletMode()
        Dim SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)

        If Functions.GetFieldValue("", "1", lngActClientID, lngActUserID, "", "DBTabletMode", "", "", SQLConn).Count > 0 Then
            boolTabletMode = True
        Else
            boolTabletMode = False
        End If

        SetTabletMode()
    End Sub

    ''' <summary>
    ''' Applies tablet or desktop sizing and persists the flag as 0 or 1. In tablet mode every size
    ''' is 10 larger (40/45/40/45/40/48 instead of 30/35/30/35/30/38) and the window is maximized;
    ''' leaving tablet mode does not restore the window state.
    ''' </summary>
    Public Sub SetTabletMode()
        Dim bytValue As Byte = 0

        If boolTabletMode = True Then
            bytValue = 1

            MainWindow_Global.WindowState = WindowState.Maximized

            ' Replacing these application resources reaches only elements that reference them as
            ' DynamicResource; StaticResource references keep the old sizes.
            Application.Current.Resources("Sizes_GridRowHeight") = 40.0
            Application.Current.Resources("Sizes_TextMinHeight") = 45.0
            Application.Current.Resources("Sizes_FlexiSearchMinHeight") = 40.0
            Application.Current.Resources("Sizes_ButtonHeight") = 45.0
            Application.Current.Resources("Sizes_MenuHeight") = 40.0
            Application.Current.Resources("Sizes_FavMenuItemHeight") = 48.0
        Else
            Application.Current.Resources("Sizes_GridRowHeight") = 30.0
            Application.Current.Resources("Sizes_TextMinHeight") = 35.0
            Application.Current.Resources("Sizes_FlexiSearchMinHeight") = 30.0
            Application.Current.Resources("Sizes_ButtonHeight") = 35.0
            Application.Current.Resources("Sizes_MenuHeight") = 30.0
            Application.Current.Resources("Sizes_FavMenuItemHeight") = 38.0
        End If


        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            ' GetFieldValue is called with an empty value here, unlike the "1" lookup in
            ' GetTabletMode; a count of zero leads to inserting the setting through SetFieldValue.
            If Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "DBTabletMode", "", "", SQLConn).Count = 0 Then
                Functions.SetFieldValue("", bytValue, lngActClientID, lngActUserID, "", "DBTabletMode", "", "", SQLConn)
            Else
                ' The update targets the entry for the active client, with the user ID in
                ' FieldIdentity and DBTabletMode as Group, and writes '1' or '0'.
                strSQL = "UPDATE tblFieldValue SET FieldValue='" & bytValue & "'
                WHERE (ClientID = " & lngActClientID & ") AND (FieldIdentity = " & lngActUserID & ") AND ([Group]='DBTabletMode')"

                Try
                    SQL.ExecuteSQLString(strSQL, SQLConn)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Maximizes the window when boolOpenMaximized is set; otherwise restores it to Normal, except
    ''' in terminal mode, where the current state is kept. The flag is then stored in the
    ''' DBOpenMaximized group in the same insert-or-update way as the tablet flag.
    ''' </summary>
    Public Sub SetWindowMaximized()
        Dim bytValue As Byte = 0

        If boolOpenMaximized = True Then
            bytValue = 1
            MainWindow_Global.WindowState = WindowState.Maximized
        Else
            If boolTerminal = False Then
                MainWindow_Global.WindowState = WindowState.Normal
            End If
        End If

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            If Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "DBOpenMaximized", "", "", SQLConn).Count = 0 Then
                Functions.SetFieldValue("", bytValue, lngActClientID, lngActUserID, "", "DBOpenMaximized", "", "", SQLConn)
            Else
                strSQL = "UPDATE tblFieldValue SET FieldValue='" & bytValue & "'
                WHERE (ClientID = " & lngActClientID & ") AND (FieldIdentity = " & lngActUserID & ") AND ([Group]='DBOpenMaximized')"

                Try
                    SQL.ExecuteSQLString(strSQL, SQLConn)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Three outcomes: an entry with "1" gives True; no "1" and no "0" entry means the setting was
    ''' never stored, so 1 is written and notifications default to on; a "0" entry gives False.
    ''' </summary>
    Public Sub GetSettings_ShowNotifications(SQLConn As SqlConnection)
        If Functions.GetFieldValue("", "1", lngActClientID, lngActUserID, "", "DBShowNotifications", "", "", SQLConn).Count > 0 Then
            boolShowNotifications = True
        Else
            If Functions.GetFieldValue("", "0", lngActClientID, lngActUserID, "", "DBShowNotifications", "", "", SQLConn).Count = 0 Then
                Functions.SetFieldValue("", 1, lngActClientID, lngActUserID, "", "DBShowNotifications", "", "", SQLConn)
                boolShowNotifications = True
            Else
                boolShowNotifications = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults to True and stores "True" for a user without an entry. An entry that cannot convert
    ''' to Boolean throws before the assignment, so the default is kept because the Catch ignores
    ''' the error.
    ''' </summary>
    Public Sub GetSettings_ShrinkPics(SQLConn As SqlConnection)
        boolShrinkPics = True

        Try
            Dim ColFields As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "ValtaRel_ShrinkPics", "", "", SQLConn)

            If ColFields.Count = 0 Then
                Functions.SetFieldValue("", "True", lngActClientID, lngActUserID, "", "ValtaRel_ShrinkPics", "", "", SQLConn)
            Else
                boolShrinkPics = ColFields(0)
            End If
        Catch ex As Exception

        End Try

        ' lngShrinkPics is set to 85 only when shrinking is on; when it is off, the variable keeps
        ' its previous value.
        If boolShrinkPics = True Then lngShrinkPics = 85
    End Sub

    ''' <summary>
    ''' Works like GetSettings_ShrinkPics, but defaults to False, stores "False" for a new user, and
    ''' keeps False if the stored text cannot be converted.
    ''' </summary>
    Public Sub GetSettings_SaveGridSplitters(SQLConn As SqlConnection)
        boolSaveGridSplitterPositions = False

        Try
            Dim ColFields As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "ValtaRel_SaveGridSplitters", "", "", SQLConn)

            If ColFields.Count = 0 Then
                Functions.SetFieldValue("", "False", lngActClientID, lngActUserID, "", "ValtaRel_SaveGridSplitters", "", "", SQLConn)
            Else
                boolSaveGridSplitterPositions = ColFields(0)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Skipped entirely in tablet mode, where SetTabletMode has already maximized the window.
    ''' Otherwise the flag is read and SetWindowMaximized both applies it and writes it back.
    ''' </summary>
    Public Sub GetSettings_OpenMaximized(SQLConn As SqlConnection)
        If boolTabletMode = False Then
            If Functions.GetFieldValue("", "1", lngActClientID, lngActUserID, "", "DBOpenMaximized", "", "", SQLConn).Count > 0 Then
                boolOpenMaximized = True
            Else
                boolOpenMaximized = False
            End If

            SetWindowMaximized()
        End If
    End Sub

    ''' <summary>
    ''' Stores boolShowNotifications as 0 or 1 and then shows or hides the notification-center
    ''' button to match.
    ''' </summary>
    Public Sub SetShowNotifications()
        Dim bytValue As Byte = 0

        If boolShowNotifications = True Then
            bytValue = 1
        End If

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            If Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "DBShowNotifications", "", "", SQLConn).Count = 0 Then
                Functions.SetFieldValue("", bytValue, lngActClientID, lngActUserID, "", "DBShowNotifications", "", "", SQLConn)
            Else
                strSQL = "UPDATE tblFieldValue SET FieldValue='" & bytValue & "'
                WHERE (ClientID = " & lngActClientID & ") AND (FieldIdentity = " & lngActUserID & ") AND ([Group]='DBShowNotifications')"

                Try
                    SQL.ExecuteSQLString(strSQL, SQLConn)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End Using

        ' The notification center is rebuilt before its button is shown, so it opens with current
        ' content after being switched on.
        If bytValue = 1 Then
            Call ModNotifications.RebuildNotificationscenter()
            MainWindow_Global.btnNotificationcenter.Visibility = Visibility.Visible
        Else
            MainWindow_Global.btnNotificationcenter.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Looks up a customer by exact name in the local SQLite database using a bound parameter. If
    ''' no row matches, the function returns its default value of 0 because the return variable is
    ''' never assigned.
    ''' </summary>
    Public Function GetCustomerID(strKundennamen As String) As Long
        Using SQLiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
            Dim strSQL As String = "SELECT tblDBCustomer.CustomerID
            FROM tblDBCustomer
            WHERE (((tblDBCustomer.Customer)=@Customer))"

            Using SQLiteCmd As New SQLiteCommand(strSQL, SQLiteConn)
                SQLiteCmd.Parameters.AddWithValue("@Customer", strKundennamen)

                Using SQLiteReader As SQLiteDataReader = SQLiteCmd.ExecuteReader
                    If SQLiteReader.Read = True Then
                        GetCustomerID = Functions.Nz(SQLiteReader.GetValue(0), 0)
                    End If
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Removes every customer row except lngActCustomerID from the local SQLite table. When the
    ''' lowercased user domain name equals the fixed value, all rows are kept; ToLower makes that
    ''' comparison case-insensitive.
    ''' </summary>
    Public Sub DeleteOtherCustomers()
        If Environment.UserDomainName.ToLower <> "cyneren" Then
            Using SQLiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
                Dim strSQL As String = "DELETE FROM tblDBCustomer WHERE CustomerID<>@CustomerID"

                Using SQLiteCmd As New SQLiteCommand(strSQL, SQLiteConn)
                    SQLiteCmd.Parameters.AddWithValue("@CustomerID", lngActCustomerID)
                    SQLiteCmd.ExecuteNonQuery()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles a click on a year entry. Clicking the active year does nothing; otherwise, after the
    ''' user confirms, it changes the global year, the button colour, the open tabs, the entry
    ''' colours and the stored last year, in that order.
    ''' </summary>
    Private Async Sub Menu_Years_Click(sender As Object, e As RoutedEventArgs)
        Dim tmi As MenuItem = DirectCast(sender, MenuItem)

        If lngActYear = tmi.Tag Then Exit Sub

        ' Await keeps the UI thread free while the dialog is open; Async Sub is the form an event
        ' handler needs for this.
        Dim bytReturn As Boolean = Await ShowMessageBox(CurrentWindow, "Geschäftsjahr wechseln", "Möchten Sie das Geschäftsjahr wirklich wechseln?
Es werden alle noch geöffneten Seiten geschlossen.", "Ja", "Nein")

        If bytReturn = True Then
            MainWindow_Global.MainMenuYear.Header = "Jahr: " & tmi.Header
            lngActYear = tmi.Tag

            If lngActYear <> Year(Now) Then
                MainWindow_Global.MenuYear.Background = clsThememanager.Default_Yellow_Dark
            Else
                MainWindow_Global.MenuYear.Background = clsThememanager.Default_Transparent
            End If

            ' The start tab is selected and the portal refreshed with the new year, then every tab
            ' except "_Startmenü" is closed.
            ResetAndGoBackToStartMenu()

            ' Items are typed as Object, so ApplyTemplate and Tag are called late-bound. The
            ' chosen year is coloured blue and every other year slate gray, which undoes the blue
            ' that SetYears gave the previous year.
            For Each YearMenuItem As Object In MainWindow_Global.MainMenuYear.Items
                YearMenuItem.ApplyTemplate()
                Dim mnuLabel As Label = TryCast(tmi.Template.FindName("menuLabel", YearMenuItem), Label)
                If mnuLabel IsNot Nothing Then
                    If YearMenuItem.tag = tmi.Tag Then
                        mnuLabel.Foreground = clsThememanager.Default_Blue
                    Else
                        mnuLabel.Foreground = clsThememanager.Default_SlateGray
                    End If
                End If
            Next

            'LastYear in tblFieldValue schreiben
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                ' The new year is stored so it can be restored as the last year used.
                SetActYearInFieldValue(lngActYear, SQLConn)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles a click on a client entry. After confirmation it stores the client as LastClientID
    ''' in the current user's tblUser row and restarts the program instead of reloading the menus.
    ''' </summary>
    Private Async Sub Menu_Mandanten_Click(sender As Object, e As RoutedEventArgs)
        ' sender is used late-bound; its Tag holds the ClientID set in SetMandanten.
        If lngActClientID = sender.tag Then Exit Sub

        Dim bytReturn As Boolean = Await ShowMessageBox(CurrentWindow, "Mandant wechseln", "Möchten Sie den Mandanten wirklich wechseln?
Das Programm wird anschließend neu gestartet.", "Ja", "Nein")

        If bytReturn = True Then
            MainWindow_Global.MainMenuMandant.Header = sender.header
            lngActClientID = sender.tag

            Dim DicUserValues As New Generic.Dictionary(Of String, String)
            DicUserValues.Add("LastClientID", lngActClientID)

            Using SQLConnNeu As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                SQL.UpdateTable("tblUser", "UserID", lngActUserID, "", DicUserValues, SQLConnNeu)
            End Using

            ' Restart launches a new instance of the program, and Shutdown then ends this WPF
            ' application so the new instance runs with the stored client.
            System.Windows.Forms.Application.Restart()
            Application.Current.Shutdown()
        End If
    End Sub
End Module
