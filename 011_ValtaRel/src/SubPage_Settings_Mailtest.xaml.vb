' Manages the current client's mail sender accounts. It lists the rows of tblMailAbsender with
' their assigned categories shown as coloured tags, filters the list through a delayed search box,
' and lets the user create, edit, delete and test-send each entry through its drop-down menu.
' Every list entry carries a List(Of String) tag holding the sender's row values, and the edit,
' delete and test-mail handlers read it by index. Tab 1 holds one form for both create and edit;
' ByteStatus, set by btnNew_Click or MI_Edit_Click, tells SaveData whether to insert or update.
' The category checkboxes built by SetMailKategorien keep their category ID in Tag and decide
' which rows are written to tblMailZuordnung.
Imports System.Data
Imports System.Data.SqlClient
Imports cyneren.base

Public Class SubPage_Settings_Mailtest
    ''' <summary>
    ''' SaveData branches on this value, so it must be set before tab 1 is saved.
    ''' </summary>
    Dim ByteStatus As Byte = 0 '--> 0=Nichts; 1=Anlegen; 2=Bearbeiten

    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new timer on every keystroke in the search box, so only the last timer started
    ''' is the one that runs the search.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer()

    ''' <summary>
    ''' Remembers the last test recipient for the lifetime of the page, so the next test-mail dialog
    ''' is prefilled with it.
    ''' </summary>
    Dim TestEmpfaenger As String = ""

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Tabcontrols standardmäßig auf Index 0 stellen
        MATC.SelectedIndex = 0

        'Offene Controls festlegen
        SetHandler()

        'SetDefaultMailKategorien
        Call InsertDefaultMailKategorien()
        SetMailKategorien()

        'Daten laden
        LoadElements()
    End Sub

    Private Sub SetHandler()
        ' Assumes the first child of the search control's content is a TextBox; any other type
        ' makes the CType cast throw.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub

    'Elemente laden
    Private Sub LoadElements()
        Dim ielements = 0
        SP_Elements.Children.Clear()
        ' Clearing the search text makes all freshly loaded entries visible again through the
        ' TextChanged handler.
        UC_Search.Content.children(0).text = ""

        ' strSQL is not declared in this file and is reassigned inside the loop below; the outer
        ' command already holds its text, so the running reader is not affected.
        strSQL = "SELECT * FROM tblMailAbsender WHERE (tblMailAbsender.ClientID = @ClientID)"

        Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using mycommand As New SqlClient.SqlCommand(strSQL, cn)
                mycommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using myreader As SqlClient.SqlDataReader = mycommand.ExecuteReader
                    Do While myreader.Read

                        Dim MailAbsenderAdresse As String = myreader("MailAbsenderAdresse")
                        Dim MailBez As String = myreader("MailBezeichnung")

                        Dim VisKategorieWrapPanel = New WrapPanel()

                        strSQL = "SELECT tblMailKategorien.MailKategorie
                        FROM tblMailAbsender INNER JOIN (tblMailKategorien INNER JOIN tblMailZuordnung ON tblMailKategorien.MailKategorieID = tblMailZuordnung.MailKategorieID) ON tblMailAbsender.MailAbsenderID = tblMailZuordnung.MailAbsenderID
                        WHERE (((tblMailAbsender.MailAbsenderID)=@MailAbsenderID))"

                        ' This second command runs on the same connection while the outer reader
                        ' is still open, so the connection must allow more than one active result
                        ' set.
                        Using cmdGetKategorien = New SqlClient.SqlCommand(strSQL, cn)
                            cmdGetKategorien.Parameters.AddWithValue("@ClientID", lngActClientID)
                            cmdGetKategorien.Parameters.AddWithValue("@MailAbsenderID", myreader("MailAbsenderID"))

                            Using readerGetKategorien = cmdGetKategorien.ExecuteReader

                                Do While readerGetKategorien.Read

                                    Dim UseColour As Object

                                    ' Four known category names get fixed theme colours; for any
                                    ' other name no colour is picked here.
                                    Select Case readerGetKategorien("MailKategorie")
                                        Case "Privat"
                                            UseColour = Me.FindResource("Default_Blue_Light2")
                                        Case "Öffentlich"
                                            UseColour = Me.FindResource("Default_Green_Light1")
                                        Case "Auftragsstatuswechsel"
                                            UseColour = clsThememanager.Default_Yellow_Light
                                        Case "Rechnungsversand"
                                            UseColour = clsThememanager.Default_Red_Light1
                                        Case Else

                                    End Select

                                    Dim BoMailKategorie = New Border With {
                                    .CornerRadius = New CornerRadius(2.5),
                                    .Background = UseColour,
                                    .Margin = New Thickness(5, 2.5, 0, 5)}

                                    Dim TeBloKategorie = New TextBlock With {
                                        .Text = readerGetKategorien("MailKategorie"),
                                        .TextAlignment = TextAlignment.Center,
                                        .Padding = New Thickness(5, 2.5, 5, 2.5),
                                        .Foreground = clsThememanager.Default_Black,
                                        .FontSize = 11,
                                        .FontWeight = FontWeights.SemiBold
                                        }

                                    BoMailKategorie.Child = TeBloKategorie
                                    VisKategorieWrapPanel.Children.Add(BoMailKategorie)
                                Loop
                            End Using
                        End Using

                        ' Builds one list entry per sender, with the description as title and the
                        ' address as subtitle; Search matches against these two texts.
                        Dim UC_Absender As New UC_ElementAssigned With {
                        .UC_Title = MailBez,
                        .UC_SubTitle = MailAbsenderAdresse,
                        .Margin = New Thickness(0, 2.5, 0, 2.5),
                        .UC_IsEditDDBVisibility = Visibility.Visible,
                        .UC_DDBEditText = "Bearbeiten",
                        .UC_ShowMouseOverEffect = True,
                        .UC_IsBorderVisibility = Visibility.Collapsed}

                        Dim DDB As ItemsControl = UC_Absender.ObjDDB

                        '--> MenuItems erzeugen:

                        '--> Testmail

                        Dim MI_TestMail = New MenuItem() With {
                            .Header = "Testmail verschicken",
                            .Icon = "Medien\Images\mail_gray_24px.png",
                            .Template = FindResource("Template_DDBMenuItem")}
                        DDB.Items.Add(MI_TestMail)

                        '--> Bearbeiten

                        Dim MI_Edit = New MenuItem() With {
                            .Header = "Editieren",
                            .Template = FindResource("Template_DDBMenuItem_Edit")}
                        DDB.Items.Add(MI_Edit)

                        '--> Löschen

                        Dim MI_Delete = New MenuItem() With {
                            .Header = "Löschen",
                            .Template = FindResource("Template_DDBMenuItem_Delete")}
                        DDB.Items.Add(MI_Delete)

                        ' Tag layout shared by every handler: 0 ID, 1 description, 2 address, 3
                        ' server, 4 username, 5 stored (encrypted) password, 6 port, 7 ClientID, 8
                        ' port passed through Functions.Nz with 587, 9 UserID. MI_Edit_Click reads
                        ' 0–5 and 8, MI_TestMail_Click reads 2–5, and MI_Delete_Click reads only
                        ' 0.
                        Dim SendoutTag As New List(Of String)
                        SendoutTag.Add(myreader("MailAbsenderID"))
                        SendoutTag.Add(myreader("MailBezeichnung"))
                        SendoutTag.Add(myreader("MailAbsenderAdresse"))
                        SendoutTag.Add(myreader("MailServer"))
                        SendoutTag.Add(myreader("MailUsername"))
                        SendoutTag.Add(myreader("MailPassword"))
                        SendoutTag.Add(myreader("MailPort"))
                        SendoutTag.Add(myreader("ClientID"))
                        SendoutTag.Add(Functions.Nz(myreader("MailPort"), 587))
                        SendoutTag.Add(myreader("UserID"))

                        MI_Edit.Tag = SendoutTag
                        MI_Delete.Tag = SendoutTag
                        MI_TestMail.Tag = SendoutTag

                        ' The entry itself gets the same list, because its MouseUp is wired to
                        ' MI_Edit_Click, which reads sender.tag by index.
                        UC_Absender.Tag = SendoutTag

                        AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                        ' Clicking anywhere on an entry opens the same edit form as the Editieren
                        ' menu item.
                        AddHandler UC_Absender.MouseUp, AddressOf MI_Edit_Click

                        AddHandler MI_Delete.Click, AddressOf MI_Delete_Click

                        AddHandler MI_TestMail.Click, AddressOf MI_TestMail_Click

                        'UC dem Stackpanel hinzufügen und Zähler erhöhen
                        SP_Elements.Children.Add(UC_Absender)
                        ielements += 1
                    Loop
                End Using
            End Using
        End Using

        'KeineDaten-Bild anzeigen oder ausblenden, je nachdem ob Daten vorinstand sind
        If SP_Elements.Children.Count = 0 Then
            ' The no-data image relies on Children.Count after the loop, so an empty result for
            ' the client shows it.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

        'Anzahl angezeigter Elemente einpflegen
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub

    Private Sub SetMailKategorien()

        ' Rebuilt from scratch each time, so calling it again does not duplicate checkboxes.
        WP_Kategorien.Children.Clear()

        strSQL = "SELECT * FROM tblMailKategorien WHERE ClientID=@ClientID"

        Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using mycommand As New SqlClient.SqlCommand(strSQL, cn)
                mycommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using myreader As SqlClient.SqlDataReader = mycommand.ExecuteReader
                    Do While myreader.Read

                        Dim CbMailKategorie As New CheckBox With {
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .Tag = myreader("MailKategorieID")}

                        Dim TeBloMailKategorie As New TextBlock With {
                            .Text = myreader("MailKategorie"),
                            .FontSize = 11,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = clsThememanager.Default_SlateGray
                        }

                        ' A category named "Test" with visibility "Test" is pre-checked and hides
                        ' the whole category panel; the panel stays collapsed for all rows read
                        ' after it.
                        If myreader("MailKategorie") = "Test" And myreader("MailSichtbarkeit") = "Test" Then
                            CbMailKategorie.IsChecked = True
                            WP_Kategorien.Visibility = Visibility.Collapsed
                        End If

                        CbMailKategorie.Content = TeBloMailKategorie
                        WP_Kategorien.Children.Add(CbMailKategorie)
                    Loop
                End Using
            End Using
        End Using

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Status 1 sends SaveData into the insert branch.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ' Clears the form so that no values from an earlier edit carry over into the new record.
        ResetFields()
    End Sub

    Private Sub ResetFields()
        'Setzt Entry und Status zurück (UC's)
        SetFields_ResetSubPage(Me.Ansicht_AnlegenEditieren)
    End Sub

#Region "Tabcontrol und Standardbuttons"
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Passes the current module and this page's URI to SwitchLockScreen with False.
        Call SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        '--> Wechseln zu erster Page
        MATC.SelectedIndex = 0
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Delegates to SetMTCForecolor with the original sender and event arguments.
        Call SetMTCForecolor(sender, e)
    End Sub
#End Region

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Status 2 sends SaveData into the update branch, which uses the ID written into UC_ID
        ' below.
        ByteStatus = 2
        MATC.SelectedIndex = 1
        ' sender is either the menu item or the list entry; both carry the same tag list, so the
        ' indices work for either.
        UC_ID.Content.children(0).text = sender.tag(0)
        UC_Name.Content.children(0).text = sender.tag(1)
        UC_Mail.Content.children(0).text = sender.tag(2)
        UC_Server.Content.children(0).text = sender.tag(3)
        ' Reads index 8, the port value passed through Functions.Nz, not index 6.
        UC_Port.Content.children(0).text = sender.tag(8)
        UC_User.Content.children(0).text = sender.tag(4)

        Dim cry As New clsCrypt
        ' The stored password is decrypted for the password box; SaveData encrypts it again before
        ' writing.
        Dim pw As String = cry.DecryptData(sender.tag(5))
        UC_Passwort.Content.children(0).Password = pw

        '--> Kategorien des Absenders anhaken
        Dim lstKategorien As New List(Of Long)
        Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using cmdKat As New SqlClient.SqlCommand("SELECT MailKategorieID FROM tblMailZuordnung WHERE MailAbsenderID=@MailAbsenderID", cn)
                ' The ID comes straight from the tag list, so the check marks reflect the
                ' database, not the category tags shown in the list.
                cmdKat.Parameters.AddWithValue("@MailAbsenderID", CLng(sender.tag(0)))
                Using readerKat As SqlClient.SqlDataReader = cmdKat.ExecuteReader
                    Do While readerKat.Read
                        lstKategorien.Add(CLng(readerKat("MailKategorieID")))
                    Loop
                End Using
            End Using
        End Using
        ' Every checkbox is set, not only those in the list, so check marks left from an earlier
        ' edit are cleared. CLng on both sides makes the boxed Tag compare equal to the Long
        ' values read.
        For Each CK As CheckBox In WP_Kategorien.Children
            CK.IsChecked = lstKategorien.Contains(CLng(CK.Tag))
        Next

    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)

        ' Stops the pending timer so a search queued by an earlier keystroke never fires.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Appending "" turns a Nothing text into an empty string, so Len is safe. Empty text
        ' searches on the next tick; otherwise the search waits one second after the last
        ' keystroke. Example: typing "abc" quickly runs one search, one second after "c".
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {
                .Tag = sender
            }
            TimerSearchFlexiFields.Interval = New TimeSpan(0, 0, 0)
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {
                .Tag = sender
            }
            TimerSearchFlexiFields.Interval = New TimeSpan(0, 0, 1)
        End If

        TimerSearchFlexiFields.Start()

        ' The Tick handler is attached to the new timer only, so each timer calls SearchFields
        ' once per tick.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)

        ' Stopping here keeps the one-shot behaviour; without it the timer would fire Search again
        ' every interval.
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    Private Sub Search()
        ' TxtSearch is only set by SetHandler, so no search runs before the page has initialised.
        If Not IsNothing(TxtSearch) Then
            ' Casts every child to UC_ElementAssigned; LoadElements adds nothing else to
            ' SP_Elements.
            For Each element As UC_ElementAssigned In SP_Elements.Children
                'Suchkriterium mit Namen abgleichen
                If InStr(element.UC_Title.ToLower(), TxtSearch.Text.ToLower()) > 0 Or InStr(element.UC_SubTitle.ToLower(), TxtSearch.Text.ToLower()) > 0 Then
                    ' Case-insensitive substring match on title or subtitle. Example: "ver"
                    ' matches the title "Versand", since InStr("versand", "ver") returns 1, which
                    ' is greater than 0.
                    element.Visibility = Visibility.Visible
                Else
                    element.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Async Sub SaveData()

        'Daten prüfen
        Dim strEM As String = CheckBeforeSave(Me)

        ' CheckBeforeSave returns an error text; any non-empty text aborts before the database is
        ' touched.
        If Len(strEM) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strEM, "Ok")
            Exit Sub
        End If

        Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim iNewID As Long
            Dim Pw As String
            Dim cry As New clsCrypt

            'Daten zuweisen
            Dim MailBezeichnung As String = UC_Name.Content.children(0).text
            Dim Mail As String = UC_Mail.Content.children(0).text

            ' The port text goes through Functions.Nz with 587 before it is stored as an Integer.
            Dim iPort As Integer = Functions.Nz(UC_Port.Content.children(0).text, 587)
            Dim Server As String = UC_Server.Content.children(0).text
            Dim User As String = UC_User.Content.children(0).text
            Pw = UC_Passwort.Content.children(0).password
            ' Only the encrypted password reaches the database and the tag list.
            Pw = cry.EncryptData(Pw)

            Select Case ByteStatus
                Case 1
                    'Datensatz hinzufügen

                    Dim SQLAdd As New Dictionary(Of String, String) From {
                        {"MailBezeichnung", "'" & Replace(MailBezeichnung, "'", "''") & "'"},
                        {"MailAbsenderAdresse", "'" & Replace(Mail, "'", "''") & "'"},
                        {"ClientID", lngActClientID},
                        {"UserID", lngActUserID},
                        {"MailPort", iPort},
                        {"MailServer", "'" & Replace(Server, "'", "''") & "'"},
                        {"MailUserName", "'" & Replace(User, "'", "''") & "'"},
                        {"MailPassword", "'" & Replace(Pw, "'", "''") & "'"}}
                    SQL.InsertInto("tblMailAbsender", SQLAdd, cn)

                    '--> NewID ermitteln
                    strSQL = "SELECT Max(MailAbsenderID) AS NewID
                    FROM tblMailAbsender
                    WHERE ClientID=@ClientID AND UserID=@UserID AND MailAbsenderAdresse=@Adresse AND MailBezeichnung=@Bezeichnung"

                    '--> Neue AbsenderID ermitteln
                    Using cmd As New SqlClient.SqlCommand(strSQL, cn)
                        cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                        cmd.Parameters.AddWithValue("@Adresse", Mail)
                        cmd.Parameters.AddWithValue("@Bezeichnung", MailBezeichnung)
                        Using readerNewID As SqlClient.SqlDataReader = cmd.ExecuteReader
                            Do While readerNewID.Read
                                iNewID = readerNewID.GetValue(0)
                            Loop
                        End Using
                    End Using

                    '--> Kategorien zuweisen
                    For icount = 0 To WP_Kategorien.Children.Count - 1
                        Dim CK As CheckBox = WP_Kategorien.Children(icount)

                        If CK.IsChecked = True Then
                            Dim iKategorieID As Long = CK.Tag

                            Dim SQLAdd2 As New Dictionary(Of String, String) From {
                            {"MailKategorieID", iKategorieID},
                            {"MailAbsenderID", iNewID}}
                            SQL.InsertInto("tblMailZuordnung", SQLAdd2, cn)
                        End If

                    Next

                Case 2
                    'Datensatz bearbeiten

                    'Update füllen
                    Dim lngID As Long = UC_ID.Content.children(0).text

                    Dim SQLUpdate As New Dictionary(Of String, String) From {
                        {"MailBezeichnung", "'" & Replace(MailBezeichnung, "'", "''") & "'"},
                        {"MailAbsenderAdresse", "'" & Replace(Mail, "'", "''") & "'"},
                        {"MailPort", iPort},
                        {"MailServer", "'" & Replace(Server, "'", "''") & "'"},
                        {"MailUserName", "'" & Replace(User, "'", "''") & "'"},
                        {"MailPassword", "'" & Replace(Pw, "'", "''") & "'"}}
                    SQL.UpdateTable("tblMailAbsender", "MailAbsenderID", lngID, "", SQLUpdate, cn)

                    '--> Zuordnungen löschen
                    SQL.ExecuteSQLString("DELETE FROM tblMailZuordnung WHERE MailAbsenderID=" & lngID & "", cn)

                    '--> Bearbeitetem Datensatz Kategorien neu zuweisen
                    For icount = 0 To WP_Kategorien.Children.Count - 1
                        Dim CK As CheckBox = WP_Kategorien.Children(icount)
                        If CK.IsChecked = True Then
                            Dim iKategorieID As Long = CK.Tag
                            Dim SQLAdd2 As New Dictionary(Of String, String) From {
                            {"MailKategorieID", iKategorieID},
                            {"MailAbsenderID", lngID}}
                            SQL.InsertInto("tblMailZuordnung", SQLAdd2, cn)
                        End If

                    Next

            End Select
        End Using

        'User informieren
        ShowStatusInfo("Absender wurde angelegt", "Green", 1)

        'Daten neu laden
        LoadElements()

        'TabControl-Index setzen
        MATC.SelectedIndex = 0
    End Sub

    Private Async Sub MI_DefaultMail_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Async Sub MI_TestMail_Click(sender As Object, e As RoutedEventArgs)

        Dim dialogset As New MahApps.Metro.Controls.Dialogs.LoginDialogSettings() With {
        .AffirmativeButtonText = "Versenden",
        .NegativeButtonText = "Abbrechen",
        .AnimateHide = False,
        .AnimateShow = False,
        .DefaultText = Me.TestEmpfaenger,
        .NegativeButtonVisibility = Visibility.Visible}

        ' MainWindow_Global hosts the dialog; the result is the entered text, or Nothing when the
        ' user cancels.
        Dim EM = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(MainWindow_Global, "Empfänger eintragen", "Tragen Sie hier die Mailadresse ein, an die ihre Testmail versendet werden soll.", dialogset)

        Select Case EM
            ' In VB an empty string equals Nothing, so both cancel and an empty entry skip
            ' sending.
            Case Nothing
            Case Else

                'Testempfänger zuweisen
                Me.TestEmpfaenger = EM

                'Testmail verschicken
                Try
                    ' Index 2 is the sender address, passed as the first argument of SendEmail.
                    Dim MailAppPath = sender.tag(2)
                    Dim MailServer = sender.tag(3)
                    Dim MailUsername = sender.tag(4)

                    Dim cry As New clsCrypt
                    ' The password in the tag is the stored encrypted value, so it is decrypted
                    ' before it is handed to the mail call.
                    Dim decryPW As String = cry.DecryptData(sender.tag(5))

                    ' Shows the return value of SendEmail in a message box; any exception thrown
                    ' along the way is shown through its message instead.
                    MsgBox(New clsMail(strActApplicationPath, lngActClientID, strActUsername).SendEmail(MailAppPath, Me.TestEmpfaenger, "Testmail", "Hallo,

dies ist eine Testnachricht.
Bitte antworten Sie nicht auf diese E-Mail.", Nothing, MailServer, MailUsername, decryPW))
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
        End Select

    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

        ' Deletion only goes ahead after an explicit "Ja" in the confirmation box.
        Dim AM = Await ShowMessageBox(CurrentWindow, "Absendermail löschen", "Möchten Sie wirklich die gewählte Absendermail löschen?", "Ja", "Nein")

        '--> Wenn gelöscht werden soll:
        If AM = True Then

            'Datensatz aus Datebank entfernen
            Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                ' Removes the sender row and then its category mappings, both keyed by the ID at
                ' tag index 0.
                SQL.ExecuteSQLString("DELETE FROM tblMailAbsender WHERE MailAbsenderID=" & CLng(sender.tag(0)) & "", cn)
                Call SQL.ExecuteSQLString("DELETE FROM tblMailZuordnung WHERE MailAbsenderID=" & CLng(sender.tag(0)) & "", cn)
            End Using

            'Daten neu laden
            LoadElements()

            ' Shown after the list has been rebuilt without the deleted entry.
            ShowStatusInfo("Absender wurde gelöscht", "Green", 1)

        End If
    End Sub
End Class
