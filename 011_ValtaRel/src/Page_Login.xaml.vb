Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base
Imports cyneren.base.Functions
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.Win32

''' <summary>
''' Login dialog page for a WPF window. It lets a user sign in with username and password or with a
''' PIN, change or reset a password, and create a user. It can also list, create, rename, delete,
''' restore and switch the SQL Server databases on the current server. The page talks to its caller
''' only through ReturnedValue and MainSubWindow_Global.Close. MTI_Main tab indices are 0 for login,
''' 1 for change password, 2 for reset, 3 for add user and 4 for database management; MTI_Sub uses 0
''' for password login and 1 for PIN.
''' </summary>
Public Class Page_Login
    ''' <summary>
    ''' UserID found by the last successful password or PIN check. It becomes the single entry of
    ''' ReturnedValue. btnSaveRegister_AddUser_Click declares its own local of the same name, so
    ''' that handler leaves this field untouched.
    ''' </summary>
    Private lngUserID As Long
    Private _returnValue As List(Of String)
    ''' <summary>
    ''' Path of a plain text file in the application folder. It holds one "user=" line and, when the
    ''' login is to be kept, one "pass=" line with an encrypted value. CheckAndReadBaseLogin reads
    ''' it and CreateOrUpdateBaseLogin rewrites it.
    ''' </summary>
    Private strLoginFile As String = AppDomain.CurrentDomain.BaseDirectory & "baselogin"

    ''' <summary>
    ''' Stays True unless the page was opened with "ChangePW". btnSaveRegister_Click and
    ''' btnAbort_Click use it to decide between going back to the login tab and closing the whole
    ''' window.
    ''' </summary>
    Private boolStart As Boolean = True
    ''' <summary>
    ''' Database name picked in the management list. It is set by LoadElements for the active
    ''' database, by RB_Click, by CheckChildElements and after a restore.
    ''' btnSave_Databasemanagement_Click writes it to the ini, and SetDatabaseAfterRecover connects
    ''' to it.
    ''' </summary>
    Private strChoosenDB As String

    ''' <summary>
    ''' Result read by the caller after the window closes. Abort paths and the change-password close
    ''' set it to Nothing. A successful login sets a list whose only element is the UserID,
    ''' converted to a string by the implicit Long-to-String conversion of List(Of String).Add.
    ''' </summary>
    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(value As List(Of String))
            _returnValue = value
        End Set
    End Property

    ''' <summary>
    ''' Sets up the page from global state. strActOpenArgs picks the tab it starts on,
    ''' boolPasswordLogin picks password or PIN mode, and the admin-only menu items appear when
    ''' Shift is held during load or boolAdminMode is set.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Flyout_PIN.IsOpen = False
        ' In single mode the "save login" checkbox is hidden, unless the Windows domain name,
        ' lowercased, matches one fixed value. Hiding it also makes CheckAndReadBaseLogin skip the
        ' saved-login file entirely.
        If IsSingleModus() = True And Environment.UserDomainName.ToLower <> "dinob" Then Chk_SaveLogin.Visibility = Visibility.Hidden

        ' Keeps a typed reference to the PasswordBox inside UC_PIN. Button_Click appends on-screen
        ' keypad digits to it, and a mouse press on it opens the keypad flyout.
        TeBo_PIN = UC_PIN.Content.children(0)
        AddHandler TeBo_PIN.PreviewMouseDown, AddressOf TeBo_ShowKeyboard

        MTI_Main.SelectedIndex = 0
        If boolPasswordLogin Then
            MTI_Sub.SelectedIndex = 0

            ' The open argument is cleared first so that it is acted on only once. With boolStart
            ' False, saving or aborting on the change-password tab closes the window instead of
            ' returning to login. The username is fixed to the current user.
            If strActOpenArgs = "ChangePW" Then
                strActOpenArgs = ""
                boolStart = False
                UC_Username1.Content.children(0).text = strActUsername
                UC_Username1.IsEnabled = False
                UC_Password1.Content.children(0).focus
                MTI_Main.SelectedIndex = 1
            ElseIf strActOpenArgs = "DatabaseManagement" Then
                ' Opens directly on the database list. btnAbort_DatabaseManagement_Click checks
                ' the same argument to close the window instead of going back to login.
                MTI_Main.SelectedIndex = 4

                LoadElements()
            Else
                ' Plain password start: pre-fills the fields from the saved-login file and sets
                ' the initial focus.
                CheckAndReadBaseLogin()
            End If


        Else
            ' PIN mode: shows the PIN sub-tab and focuses the PIN box.
            MTI_Sub.SelectedIndex = 1
            UC_PIN.Content.children(0).focus

        End If

        ' The reset and add-user menu items are shown only here. Their PasswordChanged handlers
        ' are also attached only here, and those handlers are what enable the save buttons on tabs
        ' 2 and 3.
        If My.Computer.Keyboard.ShiftKeyDown = True Or boolAdminMode Then

            MI_PW_Reset.Visibility = Visibility.Visible
            MI_AddUser.Visibility = Visibility.Visible

            ' The database-management menu item is shown only for one fixed domain name. The
            ' "DatabaseManagement" open argument reaches the same tab without it.
            If Environment.UserDomainName.ToLower = "dinob" Then MI_ChangeDB.Visibility = Visibility.Visible

            AddHandler CType(UC_Password_Reset.Content.children(0), PasswordBox).PasswordChanged, AddressOf PWReset_Changed
            AddHandler CType(UC_Password_AddUser.Content.children(0), PasswordBox).PasswordChanged, AddressOf PWAddUser_Changed

        End If

    End Sub

    ''' <summary>
    ''' Assigned in Page_Initialized. Button_Click needs that to have run first.
    ''' </summary>
    Private TeBo_PIN As PasswordBox

    ''' <summary>
    ''' Opens the numeric keypad flyout on a mouse press in the PIN box. Login, tab switches and
    ''' clicks on the grid close it again.
    ''' </summary>
    Private Sub TeBo_ShowKeyboard(sender As Object, e As MouseButtonEventArgs)
        Flyout_PIN.IsOpen = True
    End Sub

    ''' <summary>
    ''' Fills username and password from the saved-login file and places focus. When the checkbox is
    ''' hidden, only the username box gets focus and the file is ignored.
    ''' </summary>
    Private Sub CheckAndReadBaseLogin()
        If Chk_SaveLogin.Visibility = Visibility.Hidden Then
            UC_Username.Content.children(0).focus
            Exit Sub
        End If

        If File.Exists(strLoginFile) Then
            Dim objCrypt As New cyneren.base.clsCrypt
            Using reader As StreamReader = New StreamReader(strLoginFile)

                Dim Data As String = reader.ReadToEnd

                ' The split uses both CR and LF as separators with empty entries removed, so CRLF
                ' line ends do not produce blank lines. Lines that match neither prefix are
                ' ignored.
                Dim T() As String = Data.Split(Environment.NewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                'User holen
                For Each tmp As String In T
                    ' A "user=" line sets the username box. If the file has several such lines,
                    ' the last one wins.
                    If Left(tmp, 5) = "user=" Then UC_Username.Content.children(0).Text = Replace(tmp, "user=", "")
                    If Left(tmp, 5) = "pass=" Then
                        Dim EncryptVal = Replace(tmp, "pass=", "")
                        ' The stored value is passed to clsCrypt.DecryptData before it goes into
                        ' the password box. Finding a "pass=" line ticks the checkbox, so the next
                        ' save writes the password again.
                        UC_Password.Content.Children(0).Password = objCrypt.DecryptData(EncryptVal)
                        Chk_SaveLogin.IsChecked = True
                    End If
                Next

            End Using

        End If

        ' The focus calls run in sequence, and later ones override earlier ones. With both fields
        ' empty, the password box ends up focused. With both filled, the login button gets focus,
        ' so Enter or a click logs in straight away.
        If Len(UC_Username.Content.children(0).text) = 0 Then
            UC_Username.Content.children(0).focus
        End If

        If Len(UC_Password.Content.children(0).password) = 0 Then
            UC_Password.Content.children(0).focus
        End If

        If Len(UC_Username.Content.children(0).text) > 0 And Len(UC_Password.Content.children(0).password) > 0 Then
            btnLogin.Focus
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the saved-login file from scratch: delete, create empty, then append. The password
    ''' is encrypted and written only on the password sub-tab with the checkbox ticked. A PIN login
    ''' therefore leaves only the "user=" line and drops any saved password.
    ''' </summary>
    Private Sub CreateOrUpdateBaseLogin(Username As String, Password As String)
        If File.Exists(strLoginFile) Then
            'Datei existiert bereits, lösche sie
            File.Delete(strLoginFile)
        End If

        ' This check always passes after the delete above. CreateText leaves an empty file that
        ' the append-mode writer then fills.
        If Not File.Exists(strLoginFile) Then
            Using File.CreateText(strLoginFile)

            End Using
        End If

        Dim objCrypt As New cyneren.base.clsCrypt

        Using writer As StreamWriter = New StreamWriter(strLoginFile, True)
            writer.WriteLine("user=" & Username)
            ' The PIN path also calls this method, but MTI_Sub is 1 there, so the PIN itself is
            ' never written to the file.
            If MTI_Sub.SelectedIndex = 0 Then
                If Chk_SaveLogin.IsChecked Then
                    Dim EncryptVal = objCrypt.EncryptData(Password)
                    writer.WriteLine("pass=" & EncryptVal)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Enter acts as the default button for whichever tab is showing: the password or PIN login on
    ''' tab 0, or saving the new password on tab 1. Other tabs ignore Enter.
    ''' </summary>
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs)
        'Login mit Enter
        If e.Key.ToString = "Return" Then
            Flyout_PIN.IsOpen = False
            If MTI_Main.SelectedIndex = 0 Then
                If MTI_Sub.SelectedIndex = 0 Then
                    btnLogin_Click(Nothing, Nothing)
                ElseIf MTI_Sub.SelectedIndex = 1 Then
                    btnLogin_PIN_Click(Nothing, Nothing)
                End If
            ElseIf MTI_Main.SelectedIndex = 1 Then
                btnSaveRegister_Click(Nothing, Nothing)
            End If
        End If
    End Sub

#Region "Wrapper-Funktionen"

    ''' <summary>
    ''' Shows a coloured notice in a flyout. The time value goes to the MahApps Flyout
    ''' AutoCloseInterval, which is in milliseconds, so 1500 keeps error notices up for 1.5 seconds.
    ''' </summary>
    Private Sub SetHinweis(Text As String, col As SolidColorBrush, time As Long)
        FlyoutHinweise.IsOpen = True
        FlyoutHinweise.Background = col
        FlyoutHinweise.AutoCloseInterval = time
        TeBloHinweise.Text = Text

    End Sub

    ''' <summary>
    ''' Cancelling login returns Nothing to the caller, which tells it apart from a successful
    ''' login.
    ''' </summary>
    Private Sub btnAbortLogin_Click(sender As Object, e As RoutedEventArgs)
        Flyout_PIN.IsOpen = False
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub

    ''' <summary>
    ''' Password login. The order of checks is: credentials through CheckLogin, then the client of
    ''' that user, then that the username exists for that client. Any failure shows a notice and
    ''' leaves the window open. Only after all three pass are the file saved and the window closed.
    ''' </summary>
    Private Sub btnLogin_Click(sender As Object, e As RoutedEventArgs)
        Flyout_PIN.IsOpen = False
        Dim strUsername As String = Nz(UC_Username.Content.children(0).Text, "")

        'Check if Benutzer + Password ok
        Using razidb = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'True -> UserID wurde gefunden
            'False -> UserID wurde nicht gefunden
            lngUserID = clsCheck.CheckLogin(strUsername, UC_Password.Content.children(0).Password, razidb)

            ' CheckLogin signals an unknown user or a wrong password with -1.
            If lngUserID = -1 Then
                SetHinweis("Benutzer oder Passwort falsch!", clsThememanager.Default_Red, 1500)
                Exit Sub
            Else
                'check for ClientID
                lngActClientID = GetValues.GetClientIDByUserID(lngUserID, razidb)

                If lngActClientID <= 0 Then
                    SetHinweis("Client wurde zu diesem Benutzer nicht gefunden!", clsThememanager.Default_Red, 1500)
                    Exit Sub
                End If

                If clsCheck.CheckUsername(strUsername, lngActClientID, razidb) = False Then
                    SetHinweis("Benutzer wurde in der Datenbank nicht gefunden!", clsThememanager.Default_Red, 1500)
                    Exit Sub
                End If

            End If
        End Using 'disposes raziDB obj

        'Return Benutzerdaten
        CreateOrUpdateBaseLogin(strUsername, UC_Password.Content.children(0).password)

        Dim ReturnValue As New List(Of String)
        ReturnValue.Add(lngUserID)
        Me.ReturnedValue = ReturnValue
        ' Errors from closing the host window are swallowed, so the global flags below are set
        ' either way.
        Try
            MainSubWindow_Global.Close()
        Catch : End Try

        ' Marks the session as password-based and shows the change-password menu in the main
        ' window. The PIN path does the opposite.
        boolPasswordLogin = True
        MainWindow_Global.MI_ChangePasswort.Visibility = Visibility.Visible

    End Sub

    ''' <summary>
    ''' PIN login. The client is resolved from the PIN and the current year first, then the user
    ''' from PIN, year and client. Either step failing gives the same notice, so the message does
    ''' not reveal which part was wrong. The NT username is looked up for the saved-login file.
    ''' </summary>
    Private Sub btnLogin_PIN_Click(sender As Object, e As RoutedEventArgs)
        Flyout_PIN.IsOpen = False
        Dim strPIN As String = ""
        Dim strUsername As String = ""

        'Check if Benutzer + Password ok
        Using razidb = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            strPIN = Nz(UC_PIN.Content.children(0).password, "")

            'Session Client
            lngActClientID = cyneren.base.GetValues.GetClientIDByPIN(strPIN, lngActYear, razidb)

            If lngActClientID <= 0 Then
                SetHinweis("PIN ungültig oder Benutzer nicht gefunden!", clsThememanager.Default_Red, 1500)
                Exit Sub
            End If

            lngUserID = clsCheck.CheckPIN(strPIN, lngActYear, lngActClientID, razidb)

            If lngUserID = -1 Then
                SetHinweis("PIN ungültig oder Benutzer nicht gefunden!", clsThememanager.Default_Red, 1500)
                Exit Sub
            End If

            ' The username comes from the database rather than from the screen, because PIN mode
            ' has no username field.
            strUsername = GetValues.GetNTUser(lngUserID, razidb)

        End Using

        ' Only the "user=" line is written here, because MTI_Sub is 1 in PIN mode.
        CreateOrUpdateBaseLogin(strUsername, strPIN)

        Dim ReturnValue As List(Of String) = New List(Of String)
        ReturnValue.Add(lngUserID)
        Me.ReturnedValue = ReturnValue

        Try
            MainSubWindow_Global.Close()
        Catch : End Try

        ' A PIN session hides the change-password menu, because there is no password to change.
        boolPasswordLogin = False
        MainWindow_Global.MI_ChangePasswort.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Changes a password. UC_Password1 holds the current password and UC_Password2 the new one.
    ''' The username must exist for the active client and the old password must pass CheckLogin
    ''' before SetLoginPassword stores the new one. Both fields must be non-empty.
    ''' </summary>
    Private Sub btnSaveRegister_Click(sender As Object, e As RoutedEventArgs)

        If UC_Password1.TeBo.Password.Length = 0 Or UC_Password2.TeBo.Password.Length = 0 Then
            SetHinweis("Passwort fehlt!", clsThememanager.Default_Red, 1500)
            Exit Sub
        End If

        Using razidb = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The username check uses the global lngActClientID. On a fresh start that value comes
            ' from an earlier login in this process or from the caller.
            If clsCheck.CheckUsername(UC_Username1.Content.children(0).Text, lngActClientID, razidb) = True Then
                'UserID holen
                lngActUserID = clsCheck.CheckLogin(UC_Username1.Content.children(0).Text, UC_Password1.Content.children(0).Password, razidb)

                If lngActUserID = -1 Then
                    SetHinweis("Benutzer oder Passwort falsch!", clsThememanager.Default_Red, 1500)
                    Exit Sub
                Else
                    'Passwort ändern
                    If SetValues.SetLoginPassword(UC_Username1.Content.children(0).text, UC_Password2.Content.children(0).password, razidb) = -1 Then
                        SetHinweis("Benutzer oder Passwort falsch!", clsThememanager.Default_Red, 1500)
                        Exit Sub
                    End If

                End If 'wurde eine LoginID gefunden?

            Else
                SetHinweis("Benutzer wurde in der Datenbank nicht gefunden!", clsThememanager.Default_Red, 1500)
                Exit Sub

            End If 'Username checken

        End Using 'DB rausholen

        ' The login fields are pre-filled with the new credentials so that the user can log in at
        ' once after returning to tab 0.
        UC_Username.Content.children(0).text = UC_Username1.Content.children(0).text
        UC_Password.Content.children(0).password = UC_Password2.Content.children(0).password

        ' After a fresh start the page goes back to the login tab. When opened for "ChangePW", the
        ' saved-login file is rewritten with the new password and the window closes with a Nothing
        ' result.
        If boolStart Then
            MTI_Main.SelectedIndex = 0
        Else
            CreateOrUpdateBaseLogin(UC_Username.Content.children(0).text, UC_Password.Content.children(0).password)
            ReturnedValue = Nothing

            MainSubWindow_Global.Close()
        End If

        ' Runs in both branches, including after the window was asked to close.
        SetHinweis("Neues Passwort gesetzt!", clsThememanager.Default_Green, 1000)

    End Sub

#End Region

#Region "Change Password"

    ''' <summary>
    ''' Opens the change-password tab with all fields cleared, then copies in the username typed on
    ''' the login tab.
    ''' </summary>
    Private Sub MI_PW_Change_Click(sender As Object, e As RoutedEventArgs)
        'Password ändern
        UC_Username1.Content.children(0).text = ""
        UC_Password1.Content.children(0).password = ""
        UC_Password2.Content.children(0).password = ""

        UC_Username1.Content.children(0).text = UC_Username.Content.children(0).text

        MTI_Main.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Same branching as the end of btnSaveRegister_Click: back to login on a fresh start,
    ''' otherwise close with a Nothing result.
    ''' </summary>
    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs)
        If boolStart Then
            MTI_Main.SelectedIndex = 0
        Else
            ReturnedValue = Nothing
            MainSubWindow_Global.Close()
        End If
    End Sub

#End Region

#Region "Reset Password setzen"

    ''' <summary>
    ''' Opens the reset tab. The save button starts disabled and PWReset_Changed enables it only
    ''' when the typed admin password equals strActPW_DA.
    ''' </summary>
    Private Async Sub MI_PW_Reset_Click(sender As Object, e As RoutedEventArgs)
        'Passwort zurücksetzen
        UC_Password_Reset.Content.children(0).password = ""
        btnSaveRegister_Reset.IsEnabled = False

        MTI_Main.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Resets the password of the username on the login tab so that it equals the username, using
    ''' the PW_set procedure. The user must exist for the current client. On success the login
    ''' password box is cleared and the login tab is shown.
    ''' </summary>
    Private Sub btnSaveRegister_Reset_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_Username.Content.Children(0).Text) > 0 Then
            Using razidb = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                If clsCheck.CheckUsername(UC_Username.Content.children(0).Text, lngActClientID, razidb) = True Then
                    'Passwort auf Benutzername setzen
                    Mod_Ressourcenmanager_Funktionen.strSQL = "EXEC PW_set @strNTUser = N'" & Replace(UC_Username.Content.children(0).text, "'", "''") & "',"
                    Mod_Ressourcenmanager_Funktionen.strSQL &= "@strPassword = N'" & Replace(UC_Username.Content.children(0).text, "'", "''") & "'"
                    cyneren.base.SQL.ExecuteSQLString(Mod_Ressourcenmanager_Funktionen.strSQL, razidb, 0, Nothing)

                    UC_Password.Content.children(0).password = ""
                    SetHinweis("Passwort wurde zurückgesetzt!", clsThememanager.Default_Green, 1000)
                    MTI_Main.SelectedIndex = 0
                Else
                    SetHinweis("Benutzer wurde in der Datenbank nicht gefunden!", clsThememanager.Default_Red, 1500)
                    Exit Sub
                End If
            End Using
        Else
            SetHinweis("Benutzer darf nicht leer sein!", clsThememanager.Default_Red, 1500)
            Exit Sub
        End If
    End Sub

    Private Sub btnAbort_Reset_Click(sender As Object, e As RoutedEventArgs)
        MTI_Main.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The password is read late-bound from the PasswordBox that raised the event. The save button
    ''' stays enabled only while the text matches exactly.
    ''' </summary>
    Private Sub PWReset_Changed(sender As Object, e As RoutedEventArgs)
        If sender.password = strActPW_DA Then
            btnSaveRegister_Reset.IsEnabled = True
        Else
            btnSaveRegister_Reset.IsEnabled = False
        End If
    End Sub

#End Region

#Region "Add User"

    ''' <summary>
    ''' Same gate as PWReset_Changed, for the add-user save button.
    ''' </summary>
    Private Sub PWAddUser_Changed(sender As Object, e As RoutedEventArgs)
        If sender.password = strActPW_DA Then
            btnSaveRegister_AddUser.IsEnabled = True
        Else
            btnSaveRegister_AddUser.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the add-user tab. It clears the admin password, copies the username from the login
    ''' tab, and fills a default client ID only when that field is empty, so an earlier entry is
    ''' kept.
    ''' </summary>
    Private Sub MI_AddUser_Click(sender As Object, e As RoutedEventArgs)
        'Benutzer anlegen
        UC_Password_AddUser.Content.children(0).password = ""
        UC_Username_AddUser.Content.children(0).text = UC_Username.Content.children(0).text
        If Len(UC_ClientID_AddUser.Content.children(0).text) = 0 Then
            UC_ClientID_AddUser.Content.children(0).text = 1001001
        End If
        btnSaveRegister_AddUser.IsEnabled = False

        MTI_Main.SelectedIndex = 3
    End Sub

    Private Sub btnAbort_AddUser_Click(sender As Object, e As RoutedEventArgs)
        MTI_Main.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Creates a user: it checks the client ID and rejects duplicates, inserts into tblUser, reads
    ''' back the new UserID, and then adds client access, one object access row and an initial
    ''' password equal to the username. The form fields are then copied to the login tab.
    ''' </summary>
    Private Async Sub btnSaveRegister_AddUser_Click(sender As Object, e As RoutedEventArgs)

        Dim lngUserID As Long

        Dim strSQL As String

        Using razidb = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim strNTUser As String = UC_Username_AddUser.Content.children(0).text

            ' Nz turns a missing value into Nothing, which becomes 0 when assigned to a Long, and
            ' a client ID of 0 is rejected just below.
            Dim lngClientID As Long = Nz(UC_ClientID_AddUser.Content.children(0).text, Nothing)
            If lngClientID = 0 Then
                Dim PlausiResult As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "ClientID muss > 0 sein.", "Ok", "", "", "", MessageBoxImage.None)
                Exit Sub
            End If

            ' A user counts as a duplicate when both NTUser and LastClientID match. The same name
            ' under another client is allowed.
            strSQL = "SELECT * FROM tblUser
            WHERE NTUser=@NTUser AND LastClientID=@ClientID"

            Using SQLComm As New SqlClient.SqlCommand(strSQL, razidb)
                SQLComm.Parameters.AddWithValue("@ClientID", lngClientID)
                SQLComm.Parameters.AddWithValue("@NTUser", strNTUser)

                Using reader As SqlClient.SqlDataReader = SQLComm.ExecuteReader
                    If reader.HasRows Then
                        Dim PlausiResult As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "Benutzername existiert bereits", "Ok", "", "", "", MessageBoxImage.None)
                        Exit Sub
                    End If
                End Using 'Dispose SQL-Reader
            End Using 'Dispose SQLComm

            ' The values go in as strings in SQL literal form. NTUser is wrapped in single quotes
            ' with inner quotes doubled, for example ab'c becomes 'ab''c'. The numeric values go
            ' in bare.
            Dim NewUser = New Dictionary(Of String, String) From {
                {"NTUser", "'" & Replace(strNTUser, "'", "''") & "'"},
                {"LastYear", lngActYear},
                {"HideStartup", 0},
                {"LastClientID", lngClientID},
                {"isDeleted", 0},
                {"createFrom", 1}
            }

            cyneren.base.SQL.InsertInto("tblUser", NewUser, razidb)

            ' Reads back the UserID of the row just inserted, using the same NTUser and client
            ' pair. If several rows match, the last one read wins.
            strSQL = "SELECT UserID FROM tblUser
            WHERE NTUser=@NTUser AND LastClientID=@ClientID"

            Using SQLComm2 As New SqlClient.SqlCommand(strSQL, razidb)
                SQLComm2.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClientID
                SQLComm2.Parameters.AddWithValue("@NTUser", strNTUser)
                Using reader As SqlClient.SqlDataReader = SQLComm2.ExecuteReader
                    While (reader.Read())
                        lngUserID = reader.Item("UserID")
                    End While
                End Using 'Dispose reader
            End Using 'Dispose SQLComm2

            ' If no UserID was found, the access rows and the password are skipped. The page still
            ' reports success and switches tabs.
            If lngUserID > 0 Then
                Dim NewUserClientAccess = New Dictionary(Of String, String) From {
            {"UserID", lngUserID},
            {"ClientID", lngClientID}
                    }
                cyneren.base.SQL.InsertInto("tblUserClientAccess", NewUserClientAccess, razidb)

                Dim NewUserObjectAccess = New Dictionary(Of String, String) From {
            {"UserID", lngUserID},
            {"ObjectID", 1212920911}
                    }
                cyneren.base.SQL.InsertInto("tblUserObjectAccess", NewUserObjectAccess, razidb)


                ' Sets the initial password to the username, quoted the same way as in
                ' btnSaveRegister_Reset_Click.
                strSQL = "EXEC PW_set @strNTUser = N'" & Replace(strNTUser, "'", "''") & "' ,@strPassword = N'" & Replace(strNTUser, "'", "''") & "'"
                cyneren.base.SQL.ExecuteSQLString(strSQL, razidb, 0, Nothing)

            End If

        End Using 'disposes razidb obj
        ' The new user's login is pre-filled with the password equal to the name, matching what
        ' PW_set was just given.
        UC_Password.Content.children(0).password = UC_Username_AddUser.Content.children(0).text
        UC_Username.Content.children(0).text = UC_Username_AddUser.Content.children(0).text

        SetHinweis("Benutzer wurde angelegt!", clsThememanager.Default_Green, 1500)
        MTI_Main.SelectedIndex = 0

    End Sub

#End Region


#Region "Database Management"

    ''' <summary>
    ''' Keeps strActUsername filled from the login box, because SetDatabaseAfterRecover uses it to
    ''' find or create the user in a restored database.
    ''' </summary>
    Private Sub MI_ChangeDB_Click(sender As Object, e As RoutedEventArgs)
        If strActUsername = "" Then strActUsername = Nz(UC_Username.Content.children(0).text, "")

        MTI_Main.SelectedIndex = 4

        LoadElements()
    End Sub

    ''' <summary>
    ''' When the page was opened only for database management, cancelling closes the window with a
    ''' Nothing result. Otherwise it returns to login. The open argument is cleared in both cases.
    ''' </summary>
    Private Sub btnAbort_DatabaseManagement_Click(sender As Object, e As RoutedEventArgs)
        If strActOpenArgs = "DatabaseManagement" Then
            ReturnedValue = Nothing
            MainSubWindow_Global.Close()
        Else
            MTI_Main.SelectedIndex = 0

        End If
        strActOpenArgs = ""
    End Sub

    ''' <summary>
    ''' Any answer other than No writes strChoosenDB into the ini through SaveIni. It then starts a
    ''' new process with the Windows Forms restart and shuts down the current WPF application, so
    ''' the new database is used from the next start.
    ''' </summary>
    Private Sub btnSave_Databasemanagement_Click(sender As Object, e As RoutedEventArgs)

        If MsgBox("Datenbank '" & strChoosenDB & "' aktivieren?", MsgBoxStyle.YesNo) <> MsgBoxResult.No Then
            SaveIni(strActBackendPath, strActServer, strChoosenDB)
            System.Windows.Forms.Application.Restart()
            System.Windows.Application.Current.Shutdown()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the database list from sys.databases, leaving out the four system databases. Each
    ''' entry is a bordered grid holding a radio button (name and client description) and a
    ''' drop-down with add, activate, restore, rename and delete actions. The count label and the
    ''' no-data placeholder are updated at the end.
    ''' </summary>
    Private Sub LoadElements()
        'Alle Datenbanken des Servers anzeigen
        SP_Elements.Children.Clear()

        Dim SQL As String = "SELECT name,create_date FROM sys.databases WHERE name NOT IN ('master', 'tempdb', 'model', 'msdb')"

        Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using Cmd As New SqlClient.SqlCommand(SQL, razidb)
                Using reader As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    While reader.Read
                        Dim strDatabaseName As String = reader("name")
                        Dim dtCreateDate As String = reader("create_date")

                        ' Opens a separate connection per database to read its client description.
                        ' A long list therefore costs one extra connection per row.
                        Dim strClientData As String = GetDBClientData(strDatabaseName)

                        Dim GR_Main As New Grid


                        'Spalten definieren
                        Dim CDef1 As New ColumnDefinition With {.Width = New System.Windows.GridLength(1, GridUnitType.Auto)}
                        ' The radio button sits in the auto-width first column. The drop-down gets
                        ' column index 2 below, but only two columns exist, and WPF Grid places an
                        ' out-of-range index in the last, star-width column.
                        Dim CDef2 As New ColumnDefinition With {.Width = New System.Windows.GridLength(1, GridUnitType.Star)}

                        GR_Main.ColumnDefinitions.Add(CDef1)
                        GR_Main.ColumnDefinitions.Add(CDef2)

                        Dim BD As New Border With {
                                    .Child = GR_Main,
                                    .Background = clsThememanager.White,
                                    .BorderThickness = New Thickness(1, 1, 1, 1),
                                    .BorderBrush = clsThememanager.BorderLine_Gray,
                                    .CornerRadius = New CornerRadius(2.5),
                                    .Margin = New Thickness(2.5, 2.5, 2.5, 2.5)
                                }

                        Dim SPTebloText As New StackPanel With {
                                    .Orientation = Orientation.Vertical,
                                    .Margin = New Thickness(2.5, 0, 0, 0)
                                }


                        Dim TeBloTitel As New TextBlock With {
                                        .Text = strDatabaseName,
                                        .FontSize = 13, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_Black
                                        }
                        Dim TeBloText As New TextBlock With {
                                        .Text = "Datenbankinhalt: " & strClientData,
                                        .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray
                                        }

                        SPTebloText.Children.Add(TeBloTitel)
                        SPTebloText.Children.Add(TeBloText)

                        ' The tag holds the lowercased name, which is what RB_Click and
                        ' CheckChildElements compare against. The menu item tags below keep the
                        ' original case.
                        Dim RB As New RadioButton With {
                                    .Content = SPTebloText,
                                    .GroupName = "DatabaseSelectionGroup",
                                    .Margin = New Thickness(5, 5, 5, 5),
                                    .Background = Nothing,
                                    .Tag = strDatabaseName.ToLower
                                }
                        ' The comparison ignores case. The active database is pre-selected, marked
                        ' " (aktiv)", and becomes the default choice for saving.
                        If strActDatabase.ToLower = strDatabaseName.ToLower Then
                            RB.IsChecked = True
                            TeBloTitel.Text = TeBloTitel.Text & " (aktiv)"
                            strChoosenDB = strActDatabase.ToLower
                        End If

                        'Dropdown - MenuItems

                        Dim DDB As New MahApps.Metro.Controls.DropDownButton With {
                            .Content = " . . . ",
                            .Foreground = clsThememanager.Default_SlateGray,
                            .FontWeight = FontWeights.SemiBold, .FontSize = 13,
                            .BorderThickness = New Thickness(0, 0, 0, 0),
                            .Background = Nothing,
                            .ArrowVisibility = Visibility.Collapsed,
                            .ArrowMouseOverBrush = clsThememanager.Default_Blue,
                            .ArrowPressedBrush = clsThememanager.Default_Blue,
                            .ArrowBrush = clsThememanager.Default_SlateGray,
                            .HorizontalAlignment = HorizontalAlignment.Right,
                            .Cursor = Cursors.Hand
                        }
                        ' Grid.ColumnProperty is set through SetValue because the drop-down is
                        ' built in code rather than XAML.
                        DDB.SetValue(Grid.ColumnProperty, 2)
                        'Add Child
                        Dim MI1 As New MenuItem With {
                        .Header = "Neue Datenbank anlegen",
                        .Tag = strDatabaseName,
                        .Icon = "Medien\Icons\add_16px.png",
                        .Template = Me.FindResource("Template_DDBMenuItem")
                        }
                        AddHandler MI1.Click, AddressOf MI_DBAdd_Click
                        DDB.Items.Add(MI1)
                        'Activate Child
                        Dim MI2 As New MenuItem With {
                        .Header = "Datenbank (" & strDatabaseName & ") aktivieren",
                        .Tag = strDatabaseName,
                        .Icon = "Medien\Icons\savedatabase_32px.png",
                        .Template = Me.FindResource("Template_DDBMenuItem")
                        }
                        AddHandler MI2.Click, AddressOf MI_DBActivate_Click
                        DDB.Items.Add(MI2)
                        'Recover Child
                        Dim MI4 As New MenuItem With {
                        .Header = "Datenbank (" & strDatabaseName & ") wiederherstellen",
                        .Tag = strDatabaseName,
                        .Icon = "Medien\Icons\savedatabase_32px.png",
                        .Template = Me.FindResource("Template_DDBMenuItem")
                        }
                        AddHandler MI4.Click, AddressOf MI_DBChange_Click
                        DDB.Items.Add(MI4)
                        'Change Name Child
                        Dim MI3 As New MenuItem With {
                        .Header = "Datenbank (" & strDatabaseName & ") umbenennen",
                        .Tag = strDatabaseName,
                        .Icon = "Medien\Icons\savedatabase_32px.png",
                        .Template = Me.FindResource("Template_DDBMenuItem")
                        }
                        AddHandler MI3.Click, AddressOf MI_DBChangeName_Click
                        DDB.Items.Add(MI3)
                        'Delete Child
                        Dim MI5 As New MenuItem With {
                        .Header = "Datenbank (" & strDatabaseName & ") löschen",
                        .Tag = strDatabaseName,
                        .Icon = "Medien\Icons\notes_32px.png",
                        .Template = Me.FindResource("Template_DDBMenuItem_Delete")
                        }
                        AddHandler MI5.Click, AddressOf MI_DBDelete_Click
                        DDB.Items.Add(MI5)

                        GR_Main.Children.Add(RB)
                        GR_Main.Children.Add(DDB)
                        ' A click on the radio button records its lowercased tag as the chosen
                        ' database.
                        AddHandler RB.Click, AddressOf RB_Click

                        SP_Elements.Children.Add(BD)


                    End While
                End Using 'Dispose sqlReader
            End Using 'Dispose Cmd
        End Using 'disposes razidb obj

        ' The placeholder shows when the query returned no user databases.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    ''' <summary>
    ''' Switches a new connection to the given database with USE and returns the ClientDescription
    ''' of the Level 1 client, the last row if there are several. Any error, such as a database
    ''' without tblClient, is swallowed and Nothing is returned. The caller's concatenation then
    ''' shows an empty description.
    ''' </summary>
    Private Function GetDBClientData(Database As String) As String
        Dim resClientDescription As String

        Try
            Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Datenbank wechseln
                Using switchDbCmd As New SqlClient.SqlCommand("USE [" & Database.Replace("DATABASE=", String.Empty) & "]", razidb)
                    switchDbCmd.ExecuteNonQuery()
                End Using

                ' ClientDescription auslesen
                Using readDataCmd As New SqlClient.SqlCommand("SELECT ClientDescription FROM dbo.tblClient WHERE Level = 1", razidb)
                    Using reader As SqlClient.SqlDataReader = readDataCmd.ExecuteReader()
                        While reader.Read()
                            resClientDescription = reader("ClientDescription")
                        End While
                    End Using
                End Using
            End Using
        Catch

        End Try

        Return resClientDescription
    End Function

    ''' <summary>
    ''' Records the lowercased tag of the clicked radio button. The value is read late-bound from
    ''' the sender.
    ''' </summary>
    Private Sub RB_Click(sender As Object, e As RoutedEventArgs)
        strChoosenDB = sender.tag
    End Sub

    ''' <summary>
    ''' Creates a database from the name typed in an InputBox. The page is hidden while the box is
    ''' open. An empty result, which is what Cancel returns, does nothing. Errors are shown in a
    ''' message box.
    ''' </summary>
    Private Sub MI_DBAdd_Click(sender As Object, e As RoutedEventArgs)
        'Neue Datenbank erstellen
        Me.Visibility = Visibility.Collapsed
        Dim strDBName As String = InputBox("Bitte geben Sie etwas ein:", "Eingabefenster", "Standardtext")
        Me.Visibility = Visibility.Visible

        If Not IsNothing(strDBName) AndAlso Len(strDBName) > 0 Then
            Try
                Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' Any ] in the name is doubled so that it stays inside the bracketed
                    ' identifier. For example, a]b becomes [a]]b].
                    Using cmd As New SqlClient.SqlCommand($"CREATE DATABASE [{strDBName.Replace("]", "]]")}]", razidb)
                        cmd.ExecuteNonQuery()
                        LoadElements()
                    End Using

                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub MI_DBActivate_Click(sender As Object, e As RoutedEventArgs)
        ' Selects the list entry whose radio button matches this menu item's database, the same as
        ' clicking it.
        CheckChildElements(SP_Elements, sender.tag)
    End Sub

    ''' <summary>
    ''' Walks the visual tree below the parent recursively and checks every RadioButton whose tag
    ''' equals the lowercased name, also updating strChoosenDB. The walk goes on after a match, so
    ''' every matching button is checked. Only elements already realized in the visual tree are
    ''' found.
    ''' </summary>
    Private Sub CheckChildElements(parent As DependencyObject, DBName As String)
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)

            If TypeOf child Is RadioButton Then
                Dim textBox As RadioButton = DirectCast(child, RadioButton)
                If DBName.ToLower = textBox.Tag Then
                    textBox.IsChecked = True
                    strChoosenDB = textBox.Tag
                End If
            End If

            CheckChildElements(child, DBName)

        Next
    End Sub

    ''' <summary>
    ''' Restores the database of this entry from a chosen backup file after a Yes/No confirmation.
    ''' On success it seeds the current user into the restored database and reloads the list. Either
    ''' outcome ends with a message box.
    ''' </summary>
    Private Async Sub MI_DBChange_Click(sender As Object, e As RoutedEventArgs)
        'Datenbank aus Backup wiederherstellen
        Dim OFD As New OpenFileDialog With {.Multiselect = False}

        If OFD.ShowDialog() = True AndAlso MsgBox("Datenbank (" & sender.tag & ") wiederherstellen?", MsgBoxStyle.YesNo) <> MsgBoxResult.No Then
            Me.Cursor = Cursors.Wait

            ' Four short sleeps with DoEvents let the window process pending messages so that the
            ' wait cursor appears before the blocking restore starts.
            For i As Integer = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next

            If RecoverDatabase(sender.tag, OFD.FileName) Then
                ' Unlike the radio-button paths, this stores the tag in its original case.
                ' SetDatabaseAfterRecover connects with this name.
                strChoosenDB = sender.tag
                SetDatabaseAfterRecover()
                LoadElements()
                Me.Cursor = Cursors.Arrow
                Dim PlausiResult As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "Datenbank wurde eingespielt.", "Ok", "", "", "", MessageBoxImage.None)
            Else
                Me.Cursor = Cursors.Arrow
                Dim PlausiResult As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "Datenbank konnte nicht eingespielt werden.", "Ok", "", "", "", MessageBoxImage.None)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores strDatabase from strBackupFile. The file is copied into the temp folder, and a
    ''' backup with the checked double extension is decrypted. Sessions from other hosts are killed
    ''' and the database is forced into single-user mode. The logical file names from the backup are
    ''' then moved onto the existing physical files with REPLACE. True means the RESTORE ran without
    ''' error.
    ''' </summary>
    Public Function RecoverDatabase(strDatabase As String, strBackupFile As String) As Boolean
        If Not Directory.Exists(strActApplicationTempPath) Then Directory.CreateDirectory(strActApplicationTempPath)

        Dim directoryInfo As New DirectoryInfo(strActApplicationTempPath)
        Dim directorySecurity As DirectorySecurity = directoryInfo.GetAccessControl()
        ' Adds an inheritable read rule for the account or group named "Jeder" on the temp folder,
        ' applied to subfolders and files.
        Dim accessRule As New FileSystemAccessRule("Jeder", FileSystemRights.Read, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
        directorySecurity.AddAccessRule(accessRule)
        directoryInfo.SetAccessControl(directorySecurity)

        'File nach Temp copy
        Dim strCopiedFile = strActApplicationTempPath & Split(strBackupFile, "\")(Split(strBackupFile, "\").Length - 1)
        File.Copy(strBackupFile, strCopiedFile, True)

        System.Threading.Thread.Sleep(500)
        'Wenn Backupname .bak.dinob, dann entschlüsseln und raus damit
        If Right(strCopiedFile, 10) = ".bak.dinob" Then
            clsCrypt.AES_Decrypt(strCopiedFile)
            strCopiedFile = Replace(strCopiedFile, ".bak.dinob", ".bak")
        End If

        Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Dim strMDFPath As String, strLDFPath As String, strDB As String, strLOG As String

            Try
                'Flush any changes down to disk
                Using razicomm As New SqlClient.SqlCommand("CHECKPOINT", razidb)
                    razicomm.ExecuteNonQuery()
                End Using

                Using sqlcom As New SqlClient.SqlCommand("USE [" & strDatabase.Replace("DATABASE=", String.Empty) & "]", razidb)
                    sqlcom.ExecuteNonQuery()
                End Using

                ' Reads the current physical paths of the target database. A path containing
                ' ".MDF" is taken as the data file and anything else as the log. With more files
                ' of one kind, the last one read wins.
                Using sqlcom As New SqlClient.SqlCommand("SELECT Filename, Name FROM dbo.sysfiles", razidb)
                    Using reader = sqlcom.ExecuteReader

                        While reader.Read()
                            'Daten der DB auslesen
                            If reader.Item("Filename").ToString.ToUpper.Contains(".MDF") Then
                                strMDFPath = reader.Item("Filename").ToString
                            Else
                                strLDFPath = reader.Item("Filename").ToString
                            End If
                        End While
                    End Using
                End Using

                'Datenbank ist Live und es gibt Verbindungen dazu. Alle offenen Verbindungen trennen und als einzig zugelassenen User setzen
                Using sqlcom As New SqlClient.SqlCommand("USE master", razidb)
                    sqlcom.ExecuteNonQuery()
                End Using

                Using sqlcom As New SqlClient.SqlCommand("sp_who", razidb)
                    Using reader = sqlcom.ExecuteReader

                        While reader.Read()
                            ' Kills each session on the target database from another host.
                            ' Sessions from this machine are left open, and a failed KILL is
                            ' ignored.
                            If reader.Item("dbname").ToString = strDatabase.Replace("DATABASE=", String.Empty) AndAlso reader.Item("hostname").ToString <> Environment.MachineName Then
                                Try
                                    Using sqlcom2 As New SqlClient.SqlCommand("KILL " & reader.Item("SPID").ToString, razidb)
                                        sqlcom2.ExecuteNonQuery()
                                    End Using
                                Catch ex As Exception
                                End Try
                            End If
                        End While
                    End Using 'dispose sqlreader
                End Using

                Using sqlcom As New SqlClient.SqlCommand("ALTER DATABASE [" & strDatabase.Replace("DATABASE=", String.Empty) & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", razidb)
                    sqlcom.ExecuteNonQuery()
                End Using

                ' Reads the logical file names from the first backup set. Type "D" is the data
                ' file and any other type is taken as the log.
                Using sqlcom As New SqlClient.SqlCommand("RESTORE FILELISTONLY FROM DISK = N'" & Replace(strCopiedFile, "'", "''") & "' WITH FILE = 1, NOUNLOAD", razidb)
                    Using reader = sqlcom.ExecuteReader

                        While reader.Read()
                            'Daten der DB auslesen
                            If reader.Item("Type").ToString = "D" Then
                                strDB = reader.Item("LogicalName").ToString
                            Else
                                strLOG = reader.Item("LogicalName").ToString
                            End If
                        End While
                    End Using
                End Using

                ' REPLACE lets the restore overwrite the existing database. Each MOVE maps a
                ' logical name from the backup onto the physical path read earlier, so the
                ' restored files land where the old ones were.
                Using sqlcom As New SqlClient.SqlCommand("RESTORE DATABASE [" & strDatabase.Replace("DATABASE=", String.Empty) & "] FROM DISK = N'" & Replace(strCopiedFile, "'", "''") & "' WITH FILE = 1, NOUNLOAD, STATS = 10, RECOVERY, REPLACE, MOVE N'" & strDB & "' TO N'" & strMDFPath & "', MOVE N'" & strLOG & "' TO N'" & strLDFPath & "'", razidb)
                    sqlcom.ExecuteNonQuery()
                End Using
                RecoverDatabase = True
            Catch ex As Exception
                MsgBox(ex.Message)
                RecoverDatabase = False
            End Try

            ' Runs after both success and failure to return the database to multi-user access.
            ' Errors here are ignored.
            Try
                Using sqlcom As New SqlClient.SqlCommand("ALTER DATABASE [" & strDatabase.Replace("DATABASE=", String.Empty) & "] SET MULTI_USER", razidb)
                    sqlcom.ExecuteNonQuery()
                End Using

            Catch ex As Exception

            End Try
        End Using 'SQL

    End Function

    ''' <summary>
    ''' Prepares a freshly restored database for the current user. It ensures a non-deleted tblUser
    ''' row for strActUsername, gives that user access to every Level 1 client not yet granted,
    ''' replaces the favorite menu with a fixed list of twelve entries, and writes the license.
    ''' </summary>
    Private Function SetDatabaseAfterRecover()

        ' Fallbacks for a new user row: the current year and a fixed client ID. They are replaced
        ' by the highest year in tblYear and the lowest Level 1 ClientID when those queries return
        ' non-null values.
        Dim LastO_Year As Long = Now.Year
        Dim O_ClientID As Long = 1001001
        Dim UserID As Long

        Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strChoosenDB, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using cmdY As New SqlClient.SqlCommand("SELECT MAX(Year) AS MaxYear FROM tblYear", razidb)
                Using reader As SqlClient.SqlDataReader = cmdY.ExecuteReader
                    If reader.HasRows Then
                        While reader.Read
                            If Not IsDBNull(reader("MaxYear")) Then LastO_Year = reader("MaxYear")
                        End While
                    End If
                End Using 'Dispose sqlReader
            End Using 'Dispose Bef



            Using cmdY As New SqlClient.SqlCommand("SELECT MIN(ClientID) AS MinClientID FROM tblClient WHERE Level = 1", razidb)
                Using reader As SqlClient.SqlDataReader = cmdY.ExecuteReader
                    If reader.HasRows Then
                        While reader.Read
                            If Not IsDBNull(reader("MinClientID")) Then O_ClientID = reader("MinClientID")
                        End While
                    End If
                End Using 'Dispose sqlReader
            End Using 'Dispose Bef



            Using cmd As New SqlClient.SqlCommand("SELECT * FROM tblUser WHERE NTUser = @NTUser", razidb)
                cmd.Parameters.AddWithValue("@NTUser", strActUsername)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    ' An existing user is un-deleted and keeps its password. A new user is
                    ' inserted with HideStartUp 1 and gets a password equal to the username
                    ' through PW_set.
                    If reader.HasRows Then
                        While reader.Read
                            UserID = reader("UserID")
                        End While

                        Using cmd2 As New SqlClient.SqlCommand("UPDATE tblUser SET isDeleted = 0 WHERE UserID = @UserID", razidb)
                            cmd2.Parameters.AddWithValue("@UserID", UserID)
                            cmd2.ExecuteNonQuery()
                        End Using

                    Else
                        Using cmd2 As New SqlClient.SqlCommand("INSERT INTO tblUser (NTUser, LastYear, LastClientID, isDeleted, HideStartUp) VALUES (@NTUser, @LastYear, @LastClientID, 0, 1)", razidb)
                            cmd2.Parameters.AddWithValue("@NTUser", strActUsername)
                            cmd2.Parameters.AddWithValue("@LastYear", LastO_Year)
                            cmd2.Parameters.AddWithValue("@LastClientID", O_ClientID)
                            cmd2.ExecuteNonQuery()
                        End Using

                        Dim strSQL As String = "EXEC PW_set @strNTUser = N'" & Replace(strActUsername, "'", "''") & "',"
                        strSQL &= "@strPassword = N'" & Replace(strActUsername, "'", "''") & "'"
                        cyneren.base.SQL.ExecuteSQLString(strSQL, razidb, 0, Nothing)
                    End If
                End Using 'Dispose sqlReader
            End Using 'Dispose Bef

            ' The UserID is read again so that a newly inserted user is covered. If several rows
            ' share the name, the last one wins.
            Using cmd As New SqlClient.SqlCommand("SELECT UserID FROM tblUser WHERE NTUser = @NTUser", razidb)
                cmd.Parameters.AddWithValue("@NTUser", strActUsername)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    While reader.Read()
                        UserID = reader("UserID")
                    End While
                End Using 'Dispose reader
            End Using 'dispose cmd

            'Add Userzugang zu allen Mandanten
            Using cmdC As New SqlClient.SqlCommand("SELECT tblClient.ClientID FROM dbo.tblClient LEFT OUTER JOIN (SELECT ClientID FROM dbo.tblUserClientAccess WHERE UserID = @UserID) AS PrepClientID ON dbo.tblClient.ClientID = PrepClientID.ClientID WHERE dbo.tblClient.Level = 1 AND PrepClientID.ClientID IS NULL", razidb)
                cmdC.Parameters.AddWithValue("@UserID", UserID)
                Using readerC As SqlClient.SqlDataReader = cmdC.ExecuteReader
                    While readerC.Read()
                        Using cmd2 As New SqlClient.SqlCommand("INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (@UserID, @ClientID)", razidb)
                            cmd2.Parameters.AddWithValue("@UserID", UserID)
                            cmd2.Parameters.AddWithValue("@ClientID", readerC("ClientID"))
                            cmd2.ExecuteNonQuery()
                        End Using
                    End While
                End Using 'Dispose reader
            End Using 'dispose cmd

            Dim strUserAccessTemp As String
            Using cmd As New SqlClient.SqlCommand("SELECT ObjectID FROM dbo.tblUserObjectAccess WHERE UserID = @UserID", razidb)
                cmd.Parameters.AddWithValue("@UserID", UserID)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    While reader.Read()
                        strUserAccessTemp += "[" & reader("ObjectID") & "]"
                    End While
                End Using 'Dispose reader
            End Using 'dispose cmd

            ' Old favorites are deleted first, so the fixed list below replaces them rather than
            ' adding to them.
            Using cmdX As New SqlClient.SqlCommand("DELETE FROM tblUserFavoriteMenu WHERE UserID = @UserID", razidb)
                cmdX.Parameters.AddWithValue("@UserID", UserID)
                cmdX.ExecuteNonQuery()
            End Using

            Dim lsFavorites As New List(Of Tuple(Of Integer, Integer, Integer))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 1219841403, -1549116090))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 2104357984, 2147359596))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, -1118439277, 1343494139))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 1139908181, -633699327))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 1734307893, 495602337))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 1598145, -84709786))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, -1760517061, 1567864921))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, -482379854, 1199387169))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 358003317, -1272633022))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, 1586738840, -1218515695))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, -441356254, -80980161))
            lsFavorites.Add(New Tuple(Of Integer, Integer, Integer)(UserID, -1490083123, 1228651250))

            For Each itm In lsFavorites
                Using cmdX As New SqlClient.SqlCommand("INSERT INTO tblUserFavoriteMenu (UserID, MenuStructureID, ObjectID, Position) VALUES (@UserID, @MenuStructureID, @ObjectID, @Position)", razidb)
                    cmdX.Parameters.AddWithValue("@UserID", itm.Item1)
                    cmdX.Parameters.AddWithValue("@MenuStructureID", itm.Item2)
                    cmdX.Parameters.AddWithValue("@ObjectID", itm.Item3)
                    ' The position is the list index plus one, so the entries are numbered 1 to 12
                    ' in the order added. For example, the third tuple is stored with Position 3.
                    ' Tuples compare by value and the twelve entries differ, so IndexOf finds each
                    ' one's own place.
                    cmdX.Parameters.AddWithValue("@Position", lsFavorites.IndexOf(itm) + 1)
                    cmdX.ExecuteNonQuery()
                End Using

            Next

            clsLicense.WriteLicense("", strPublicLicenseKey, "00007", razidb)

        End Using 'disposes razidb obj

    End Function

    ''' <summary>
    ''' Renames a database other than the active one. Sessions from other hosts are killed, the
    ''' database is set to single-user mode, renamed, and the new name is set back to multi-user.
    ''' The list is then reloaded. Errors are shown in a message box.
    ''' </summary>
    Private Sub MI_DBChangeName_Click(sender As Object, e As RoutedEventArgs)

        ' The compare is case-sensitive against the tag, which keeps the name as listed by the
        ' server.
        If strActDatabase = sender.tag Then MsgBox("Umbenennen nicht möglich!") : Exit Sub

        'Datenbank-Namen ändern
        Me.Visibility = Visibility.Collapsed
        Dim strDBName As String = InputBox("Bitte geben Sie etwas ein:", "Eingabefenster", "Standardtext")
        Me.Visibility = Visibility.Visible

        If Not IsNothing(strDBName) AndAlso Len(strDBName) > 0 Then
            Try
                Dim strNEWDBName As String = strDBName

                Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                    ' The connection leaves the database being renamed so that single-user mode
                    ' and MODIFY NAME are not blocked by it.
                    Using sqlcom As New SqlClient.SqlCommand("USE master", razidb)
                        sqlcom.ExecuteNonQuery()
                    End Using

                    Using sqlcom As New SqlClient.SqlCommand("sp_who", razidb)
                        Using reader = sqlcom.ExecuteReader

                            While reader.Read()
                                If reader.Item("dbname").ToString = sender.tag.Replace("DATABASE=", String.Empty) AndAlso reader.Item("hostname").ToString <> Environment.MachineName Then
                                    Try
                                        Using sqlcom2 As New SqlClient.SqlCommand("KILL " & reader.Item("SPID").ToString, razidb)
                                            sqlcom2.ExecuteNonQuery()
                                        End Using
                                    Catch ex As Exception
                                    End Try
                                End If
                            End While
                        End Using 'dispose sqlreader
                    End Using

                    Using sqlcom As New SqlClient.SqlCommand("ALTER DATABASE [" & sender.tag & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", razidb)
                        sqlcom.ExecuteNonQuery()
                    End Using


                    Using cmd As New SqlClient.SqlCommand("ALTER DATABASE [" & sender.tag & "] MODIFY NAME = [" & strNEWDBName.Replace("]", "]]") & "]", razidb)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' Multi-user is restored under the new name, because the old one no longer
                    ' exists after MODIFY NAME.
                    Using sqlcom As New SqlClient.SqlCommand("ALTER DATABASE [" & strNEWDBName.Replace("]", "]]") & "] SET MULTI_USER", razidb)
                        sqlcom.ExecuteNonQuery()
                    End Using

                End Using 'disposes razidb obj (reinstantiate later)

                LoadElements()

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops the database of this entry after a Yes/No confirmation and reloads the list. Errors
    ''' such as open connections are shown in a message box.
    ''' </summary>
    Private Sub MI_DBDelete_Click(sender As Object, e As RoutedEventArgs)
        'Datenbank löschen
        If MsgBox("Datenbank '" & sender.tag & "' löschen?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

        Try
            Using razidb = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Using cmd As New SqlClient.SqlCommand($"DROP DATABASE [{sender.tag}]", razidb)
                    cmd.ExecuteNonQuery()
                    LoadElements()
                End Using

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


#End Region

#Region "Buttons"

    ''' <summary>
    ''' Switches to PIN entry. The open keypad flyout is closed first.
    ''' </summary>
    Private Sub btnPINLogin_Click(sender As Object, e As RoutedEventArgs)
        Flyout_PIN.IsOpen = False
        MTI_Sub.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Switches back to username and password entry.
    ''' </summary>
    Private Sub btnPasswortLogin_Click(sender As Object, e As RoutedEventArgs)
        Flyout_PIN.IsOpen = False
        MTI_Sub.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Clicking anywhere on the grid closes the keypad flyout.
    ''' </summary>
    Private Sub Grid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Flyout_PIN.IsOpen = False
    End Sub

    ''' <summary>
    ''' Keypad buttons are named "btn_" followed by a digit. The prefix is stripped, the rest
    ''' converted with CInt and appended to the PIN. For example, btn_7 turns "12" into "127".
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        TeBo_PIN.Password = TeBo_PIN.Password & CInt(Replace(sender.name, "btn_", ""))
    End Sub

#End Region

End Class
