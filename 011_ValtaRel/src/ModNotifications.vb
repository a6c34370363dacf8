' Keeps notification rows in tblNotifications, one set per user and client, and shows them in the
' main window's notification flyout. SetNotifications runs a series of system checks in order on
' one connection that it opens itself. Each check writes or removes its own notification through
' SetNotificationAsync or DeleteNotificationAsync. RebuildNotificationscenter then reads the rows
' again and builds one list entry for each. Each entry gets a delete menu, and entries with an
' action also get a click handler that runs MakeFunction or a method of ClsDynamicFunctions looked
' up by name. The active user and client come from the shared lngActUserID and lngActClientID
' values.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports cyneren.base
Imports cyneren.base.functions

''' <summary>
''' The module-level semaphore has a count of one, so only one SetNotifications pass can be past
''' WaitAsync at a time. That method releases it in its Finally block.
''' </summary>
Module ModNotifications
    ' ===== SemaphoreSlim statt lock: vermeidet UI-Freeze =====
    ' WaitAsync wartet OHNE Thread zu blockieren (kein lock!)
    Private ReadOnly NotificationSemaphore As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Sanitisiert und kürzt einen Eingabewert für DB-Inserts (Notifications).
    ''' Verhindert SqlException "String or binary would be truncated".
    ''' </summary>
    ''' <param name="Value">Der zu prüfende Wert</param>
    ''' <param name="MaxLength">Maximale Länge laut DB-Schema</param>
    ''' <returns>Gekürzter Wert</returns>
    Private Function LimitNotificationValue(Value As String, MaxLength As Integer) As String
        ' Null or empty input is returned as it is, and so is any value already within the limit.
        ' Otherwise only the first MaxLength characters are kept. Example: a 60-character title
        ' with MaxLength 50 comes back as its first 50 characters.
        If String.IsNullOrEmpty(Value) OrElse Value.Length <= MaxLength Then Return Value
        Return Value.Substring(0, MaxLength)
    End Function

    ''' <summary>
    ''' Auffangnetz für unerwartete Fehler in Notification-Prüflogik.
    ''' Schreibt den Fehler ins Error-Log, ohne die gesamte
    ''' Notification-Abarbeitung abzubrechen.
    ''' </summary>
    Private Sub LogNotificationError(CheckName As String, ex As Exception)
        ' The check name is put in front of the full exception text, including the stack trace
        ' from ToString, so the error log shows which Noti_Check method failed.
        Dim msg As String = "Benachrichtigungsprüfung '" & CheckName & "' fehlgeschlagen: " & ex.ToString()
        ' A failure of WriteErrorLog itself is caught and dropped, so this helper never throws
        ' back into a check's Catch block, and the later checks in SetNotifications still run.
        Try
            WriteErrorLog(msg)
        Catch logEx As Exception
            ' Falls selbst Errorlogging scheitert: Nichts tun
        End Try
    End Sub

#Region "Insert_Notification"

    ''' <summary>
    ''' Inserts a notification for the active client unless a row with the same title, subtitle,
    ''' client and user already exists, then optionally rebuilds the flyout. Unlike
    ''' SetNotificationAsync, it never updates an existing row and does not shorten the values.
    ''' </summary>
    Public Sub InsertNotification(
                                Title As String,
                                Subtitle As String,
                                SQLConn As SqlConnection,
                                Optional Imagesource As String = "/ValtaRel;component/Medien/Icons/info_24px.png",
                                Optional DynamicFunction As String = "",
                                Optional Rebuild As Boolean = False,
                                Optional OtherUserID As Long = 0
                                )

        ' Every exception from the lookup or the insert is caught and discarded, so callers get no
        ' sign of failure. The Rebuild step after this block still runs.
        Try
            Dim UserID As Long = lngActUserID
            ' An OtherUserID of 0 sends the notification to the signed-in user; any other value
            ' targets that user. ClientID always stays the active client.
            If OtherUserID <> 0 Then : UserID = OtherUserID : End If
            ' A row counts as a duplicate only when all four columns match exactly. The same title
            ' with a changed subtitle therefore produces a second row.
            Dim SQLSearch = "SELECT 1 FROM tblNotifications WHERE " _
                            & "Title=@Title and" _
                            & " SubTitle=@SubTitle and" _
                            & " ClientID=@ClientID and" _
                            & " UserID=@UserID"

            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = UserID
                SQLCmd.Parameters.Add("@Title", SqlDbType.NVarChar).Value = Title
                SQLCmd.Parameters.Add("@SubTitle", SqlDbType.NVarChar).Value = Subtitle
                Using reader = SQLCmd.ExecuteReader
                    If Not reader.HasRows Then
                        ' InsertInto receives ready-made SQL literals. Strings are wrapped in
                        ' single quotes with inner quotes doubled, so O'Neil becomes 'O''Neil'.
                        ' The timestamp is written as ISO 8601 with milliseconds under the
                        ' invariant culture, so its format does not depend on regional settings.
                        ' Both IDs are passed as plain numbers.
                        Dim dict As New Dictionary(Of String, String) From {
                                {"Title", "'" & Replace(Title, "'", "''") & "'"},
                                {"SubTitle", "'" & Replace(Subtitle, "'", "''") & "'"},
                                {"Timestamp", "'" & Now.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "'"},
                                {"ImageSource", "'" & Replace(Imagesource, "'", "''") & "'"},
                                {"DynamicFunction", "'" & Replace(DynamicFunction, "'", "''") & "'"},
                                {"ClientID", lngActClientID},
                                {"UserID", UserID}
                                }

                        SQL.InsertInto("tblNotifications", dict, SQLConn)
                    End If
                End Using
            End Using

        Catch

        End Try

        ' Rebuild runs even when the insert failed, so the flyout afterwards shows whatever the
        ' table holds.
        If Rebuild Then : RebuildNotificationscenter() : End If

    End Sub

    ''' <summary>
    ''' Removes every notification row of the signed-in user. Only UserID is filtered, so rows of
    ''' all clients go. It then optionally rebuilds the list and opens the flyout. Database errors
    ''' are not caught here and reach the caller.
    ''' </summary>
    Public Sub DeleteAllNotificationsFromUser(Rebuild As Boolean, OpenFlyout As Boolean)
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLSearch = "DELETE FROM tblNotifications
            WHERE UserID=@UserID" 'Nachrichten des Benutzers löschen
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                SQLCmd.ExecuteNonQuery()
            End Using
        End Using

        If Rebuild Then
            RebuildNotificationscenter()
        End If

        ' OpenFlyout is applied after Rebuild, so the flyout opens on the list that was just
        ' refreshed.
        If OpenFlyout Then
            MainWindow_Global.FlyoutNotificationCenter.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes one row by its NotificationsID, the value that each list entry and its first menu
    ''' item carry in Tag. No user or client filter is applied, so the ID alone decides which row
    ''' goes.
    ''' </summary>
    Public Sub DeleteNotificationsFromUser(NotificationID As Long, Rebuild As Boolean, OpenFlyout As Boolean)
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLSearch = "DELETE FROM tblNotifications
            WHERE NotificationsID=@NotificationsID"
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.AddWithValue("@NotificationsID", NotificationID)
                SQLCmd.ExecuteNonQuery()
            End Using
        End Using

        If Rebuild Then
            RebuildNotificationscenter()
        End If

        If OpenFlyout Then
            MainWindow_Global.FlyoutNotificationCenter.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row of the active user and client whose title matches exactly, whatever its
    ''' subtitle or timestamp.
    ''' </summary>
    Public Sub DeleteAllNotificationsWithTitle(Title As String, Rebuild As Boolean, OpenFlyout As Boolean)
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLSearch = "DELETE FROM tblNotifications
            WHERE Title=@Title AND ClientID=@ClientID AND UserID=@UserID" 'Die gleichen Nachrichten löschen
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.AddWithValue("@Title", Title)
                SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                SQLCmd.ExecuteNonQuery()
            End Using
        End Using

        If Rebuild Then
            RebuildNotificationscenter()
        End If

        If OpenFlyout Then
            MainWindow_Global.FlyoutNotificationCenter.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the newest row per title for the active user and client. Example: three rows
    ''' titled Backup at 08:00, 09:00 and 10:00 leave only the 10:00 row. Rows that share the latest
    ''' timestamp all remain, because the comparison is strictly less than.
    ''' </summary>
    Public Sub DeleteLastNotificationsWithTitle(Title As String, Rebuild As Boolean, OpenFlyout As Boolean)
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLSearch = "DELETE FROM tblNotifications
            WHERE Title =@Title AND ClientID = @ClientID AND UserID = @UserID
            AND Timestamp < (SELECT MAX(Timestamp) 
            FROM tblNotifications 
            WHERE Title = @Title AND ClientID = @ClientID AND UserID = @UserID)" 'Ältere Nachrichten mit gleichem Titel löschen -> nur die neueste bleibt stehen
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.AddWithValue("@Title", Title)
                SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                SQLCmd.ExecuteNonQuery()
            End Using
        End Using

        If Rebuild Then
            RebuildNotificationscenter()
        End If

        If OpenFlyout Then
            MainWindow_Global.FlyoutNotificationCenter.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the flyout's StackPanel from tblNotifications for the active user and client. It
    ''' works directly on WPF elements of MainWindow_Global, so it must run on the UI thread. The
    ''' panel is cleared and the badge hidden first. Each row then adds one entry and may turn the
    ''' badge back on.
    ''' </summary>
    Public Sub RebuildNotificationscenter()
        Dim SPNots = MainWindow_Global.SP_Notifications

        SPNots.Children.Clear()
        MainWindow_Global.BadgeNotificationcenter.Visibility = Visibility.Collapsed
        ' Set once any row uses exactly the red warning icon path; after the loop it makes the
        ' flyout open on its own.
        Dim showFlyoutForRed As Boolean = False
        Try
            ' The menu item template is looked up before the query. If the resource is missing,
            ' FindResource throws, the Catch below leaves the panel empty, and the placeholder
            ' entry is shown.
            Dim nDDBMenuItem = CType(Application.Current.FindResource("Template_DDBMenuItem"), ControlTemplate)

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Rows whose ImageSource contains _red_ get 0 from the CASE and sort first, the
                ' rest follow, and each group is newest first. A NULL ImageSource is treated as
                ' empty text and falls into the second group.
                Dim SQLSearch = "SELECT * FROM tblNotifications
                WHERE UserID=@UserID AND ClientID=@ClientID
                ORDER BY CASE WHEN CHARINDEX('_red_', ISNULL(ImageSource, '')) > 0 THEN 0 ELSE 1 END,
                         Timestamp DESC"
                Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                    SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = lngActUserID
                    Using reader = SQLCmd.ExecuteReader
                        If reader.HasRows Then
                            While reader.Read
                                Dim NotificationsID = CLng(reader("NotificationsID"))
                                Dim Title = CStr(reader("Title"))
                                Dim Subtitle = CStr(reader("SubTitle"))
                                Dim Imagesource = CStr(Nz(reader("Imagesource"), Nothing))
                                Dim DynamicFunction = CStr(Nz(reader("DynamicFunction"), Nothing))
                                Dim ActionID = CLng(Nz(reader("ActionID"), Nothing))

                                ' Only this exact red warning path opens the flyout automatically,
                                ' while the badge test below accepts any path containing _red_. A
                                ' different red icon therefore shows the badge without opening the
                                ' flyout.
                                If showFlyoutForRed = False AndAlso Imagesource = "/ValtaRel;component/Medien/Icons/warning_red_24px.png" Then
                                    showFlyoutForRed = True
                                End If

                                ' Tag holds the NotificationsID; UC_MouseDown and the first menu
                                ' item read it back to look up or delete the row.
                                Dim nUC_ElementAssigned = New UC_ElementAssigned With {
                                    .Tag = NotificationsID,
                                    .UC_Title = Title,
                                    .UC_SubTitle = Subtitle,
                                    .UC_TitleWrap = TextWrapping.Wrap,
                                    .UC_IsBorderVisibility = Visibility.Collapsed,
                                    .UC_IsImageVisibility = Visibility.Visible,
                                    .UC_ImageSource = Imagesource,
                                    .UC_ImageHeight = 14,
                                    .Margin = New Thickness(0, 0, 0, 5),
                                    .UC_IsEditDDBVisibility = Visibility.Visible
                                }

                                ' The stored timestamp is read as text and shown as a relative age
                                ' such as Vor 2 Stunden. Text that cannot be parsed as a date is
                                ' shown unchanged.
                                nUC_ElementAssigned.UC_SubTitle2 = SetTimeStringToString(CStr(reader("Timestamp")))
                                nUC_ElementAssigned.UC_SubTitle2Margin = New Thickness(0, 0, 0, 2.5)
                                nUC_ElementAssigned.UC_SubTitle2FontSize = 9

                                ' The click handler and the hover effect are attached only to rows
                                ' that have something to run: a DynamicFunction text or a positive
                                ' ActionID.
                                If Len(DynamicFunction) > 0 Or ActionID > 0 Then
                                    nUC_ElementAssigned.UC_ShowMouseOverEffect = True
                                    AddHandler nUC_ElementAssigned.MouseDown, AddressOf UC_MouseDown
                                End If

                                If Len(nUC_ElementAssigned.UC_ImageSource) > 0 AndAlso InStr(nUC_ElementAssigned.UC_ImageSource, "_red_") > 0 Then
                                    MainWindow_Global.BadgeNotificationcenter.Visibility = Visibility.Visible
                                End If

                                ' Each entry gets its own two-item drop-down. The first item
                                ' deletes this row through the ID copied into its Tag, and the
                                ' second removes all of the user's rows. Both handlers rebuild the
                                ' list and reopen the flyout.
                                With nUC_ElementAssigned.DDB
                                    Dim mi1 As New MenuItem With {.Header = "Benachrichtigung entfernen", .Tag = nUC_ElementAssigned.Tag, .Icon = "Medien\Images\notification_delete2_gray_24px.png", .Template = nDDBMenuItem}
                                    .Items.Add(mi1)

                                    Dim mi2 As New MenuItem With {.Header = "Alle Benachrichtigungen entfernen", .Icon = "Medien\Images\notification_delete_gray_24px.png", .Template = nDDBMenuItem}
                                    .Items.Add(mi2)

                                    AddHandler mi1.Click, AddressOf MI_Delete_Click
                                    AddHandler mi2.Click, AddressOf MI_DeleteAll_Click
                                End With

                                SPNots.Children.Add(nUC_ElementAssigned)
                            End While

                        Else
                            If SPNots.Children.Count > 0 Then
                                SPNots.Children.Clear()
                            End If
                        End If
                    End Using
                End Using
            End Using

        Catch

        End Try

        ' The header count is taken before the placeholder entry is added, so an empty list reads
        ' Benachrichtigungen (0) rather than (1).
        MainWindow_Global.TeBloNotifications.Text = "Benachrichtigungen (" & SPNots.Children.Count & ")"
        If SPNots.Children.Count > 0 Then
            ' With entries present, the toolbar icon switches to the on image only while the
            ' flyout is closed. If the flyout is open, the current image stays.
            If Not MainWindow_Global.FlyoutNotificationCenter.IsOpen Then : MainWindow_Global.ImgNotification.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/notification_on_white_24px.png")) : End If
        Else
            ' When there are no rows, or the query failed, the off icon is shown along with one
            ' placeholder entry that has no Tag, no click handler and no menu.
            MainWindow_Global.ImgNotification.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/notification_off_white_24px.png"))
            Dim nUC_ElementAssigned = New UC_ElementAssigned With {.UC_Title = "Keine Benachrichtigungen gefunden",
                .UC_SubTitle = "Es wurden keine Benachrichtigungen gefunden",
                .UC_IsBorderVisibility = Visibility.Collapsed,
                .UC_IsImageVisibility = Visibility.Visible,
                .UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png",
                .UC_ImageHeight = 14,
                .Margin = New Thickness(0, 0, 0, 5)}

            SPNots.Children.Add(nUC_ElementAssigned)
        End If

        If showFlyoutForRed = True Then
            MainWindow_Global.FlyoutNotificationCenter.IsOpen = True
        End If

        ' Focus is requested on the flyout on every rebuild, whether it is open or not.
        MainWindow_Global.FlyoutNotificationCenter.Focus()

    End Sub

    ''' <summary>
    ''' Turns an absolute timestamp into a German relative age, using only the largest nonzero unit
    ''' of Now minus the value. Examples: 1 day and 5 hours ago gives Vor 1 Tag; 2 hours gives Vor 2
    ''' Stunden; 45 seconds gives Vor 45 Sekunden. Text that IsDate rejects is returned unchanged.
    ''' </summary>
    Private Function SetTimeStringToString(strDateTime As String) As String
        If Not IsDate(strDateTime) Then Return strDateTime

        Dim ReturnValue = ""
        Dim DTSelectedTime As DateTime = CDate(strDateTime)
        ' The difference is taken against local Now, so the stored value is treated as local time.
        Dim DTDifference As TimeSpan = Now - DTSelectedTime

        If DTDifference.Days > 0 Then
            If DTDifference.Days = 1 Then
                ReturnValue = "Vor " & DTDifference.Days & " Tag"
            Else
                ReturnValue = "Vor " & DTDifference.Days & " Tagen"
            End If
        Else
            If DTDifference.Hours > 0 Then
                If DTDifference.Hours = 1 Then
                    ReturnValue = "Vor " & DTDifference.Hours & " Stunde"
                Else
                    ReturnValue = "Vor " & DTDifference.Hours & " Stunden"
                End If
            Else
                If DTDifference.Minutes > 0 Then
                    If DTDifference.Minutes = 1 Then
                        ReturnValue = "Vor " & DTDifference.Minutes & " Minute"
                    Else
                        ReturnValue = "Vor " & DTDifference.Minutes & " Minuten"
                    End If
                Else
                    If DTDifference.Seconds > 0 Then
                        If DTDifference.Seconds = 1 Then
                            ReturnValue = "Vor " & DTDifference.Seconds & " Sekunde"
                        Else
                            ReturnValue = "Vor " & DTDifference.Seconds & " Sekunden"
                        End If
                    Else
                        ' This branch is reached for differences under one second and for future
                        ' timestamps, where every component is zero or negative. Both show Vor 1
                        ' Sekunde.
                        ReturnValue = "Vor 1 Sekunde"
                    End If
                End If
            End If
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Click handler for entries that have an action. It reads DynamicFunction and ActionID again
    ''' from the database, using the NotificationsID in the sender's Tag, rather than the values
    ''' seen at rebuild time. A row deleted in the meantime finds nothing, and the handler exits at
    ''' the check below.
    ''' </summary>
    Private Sub UC_MouseDown(sender As Object, e As RoutedEventArgs)
        Dim DynamicFunctionCall = ""
        Dim Parameter As String
        Dim ActionID As Long

        Dim S_SearchStringSQL = "SELECT DynamicFunction, ActionID FROM tblNotifications WHERE NotificationsID=@NotID"
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(S_SearchStringSQL, SQLConn)
                SQLCmd.Parameters.Add("@NotID", SqlDbType.Int).Value = sender.tag
                Using reader = SQLCmd.ExecuteReader
                    If reader.Read Then
                        DynamicFunctionCall = CStr(Nz(reader("DynamicFunction"), Nothing))
                        ActionID = CLng(Nz(reader("ActionID"), Nothing))
                    End If
                End Using
            End Using
        End Using

        ' The handler returns here only when there is neither a DynamicFunction text nor a
        ' positive ActionID.
        If Len(DynamicFunctionCall) = 0 AndAlso ActionID <= 0 Then Exit Sub

        Dim ClsInstance As New ClsDynamicFunctions()
        Dim MyType As Type = ClsInstance.GetType

        ' A positive ActionID wins: MakeFunction handles it with an empty second argument, and the
        ' DynamicFunction text is ignored.
        If ActionID > 0 Then
            MakeFunction(ActionID, "")

        Else
            ' Splits "Name(arg)" into a method name and a single string argument. Example:
            ' "OpenSettings(Dienste)" gives Parameter "Dienste" and the call "OpenSettings".
            ' Everything after the first "(" is taken, and every ")" is removed. The call is the
            ' text before the first "(".
            If InStr(DynamicFunctionCall, "(") > 0 Then
                Parameter = Replace(Right(DynamicFunctionCall, Len(DynamicFunctionCall) - InStr(DynamicFunctionCall, "(")), ")", "")
                DynamicFunctionCall = Trim(Left(DynamicFunctionCall, InStr(DynamicFunctionCall, "(") - 1))
            End If

            ' GetMethod searches the public methods of ClsDynamicFunctions for the exact name,
            ' with matching case. An unknown name returns Nothing, and the click then does
            ' nothing. Stored names such as OpenSettings_Dienste have no parenthesis and are
            ' invoked without arguments.
            Dim getMethod As System.Reflection.MethodInfo = MyType.GetMethod(DynamicFunctionCall)

            If Not IsNothing(getMethod) Then
                ' With a parsed argument, the method is called with one string; otherwise it is
                ' called with no arguments. A method whose parameter count differs makes Invoke
                ' throw.
                If Len(Parameter & "") > 0 Then
                    getMethod.Invoke(ClsInstance, {Parameter})
                Else
                    getMethod.Invoke(ClsInstance, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu item's Tag is the NotificationsID copied from its list entry.
    ''' </summary>
    Private Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        DeleteNotificationsFromUser(CLng(sender.tag), True, True)
    End Sub

    ''' <summary>
    ''' Deletes every row of the user, including rows of clients other than the one being shown.
    ''' </summary>
    Private Sub MI_DeleteAll_Click(sender As Object, e As RoutedEventArgs)
        DeleteAllNotificationsFromUser(True, True)
    End Sub

    ''' <summary>
    ''' Setzt oder aktualisiert eine Notification (Update wenn vorhanden, sonst Insert).
    ''' ACHTUNG: UI-Operationen am Aufrufer thread-safe machen, falls nötig!
    ''' </summary>
    ''' <param name="Title">Titel der Notification</param>
    ''' <param name="Subtitle">Untertitel der Notification</param>
    ''' <param name="ImageSource">Bild-Quelle</param>
    ''' <param name="DynamicFunction">Dynamische Funktion für Aktion-Button</param>
    ''' <param name="ClientID">Client-ID</param>
    ''' <param name="UserID">Benutzer-ID</param>
    ''' <param name="SQLConn">Offene SQL-Verbindung (nicht schließen/disposen!)</param>
    Private Async Function SetNotificationAsync(
                                                Title As String,
                                                Subtitle As String,
                                                ImageSource As String,
                                                DynamicFunction As String,
                                                ClientID As Long,
                                                UserID As Long,
                                                SQLConn As SqlConnection,
                                                Optional ExistingTitlePrefix As String = ""
                                                ) As Task

        ' Längen sanitisieren GEGEN DB-Spaltengrößen
        ' Verhindert SqlException "String or binary would be truncated"
        Dim safeTitle = LimitNotificationValue(Title, 50)
        Dim safeSubtitle = LimitNotificationValue(Subtitle, 255)
        Dim safeImageSource = LimitNotificationValue(ImageSource, 255)
        Dim safeDynamicFunction = LimitNotificationValue(DynamicFunction, 50)
        ' An empty prefix makes the statements below match the exact title. A non-empty prefix
        ' switches to matching the prefix itself or the prefix followed by a parenthesised suffix.
        ExistingTitlePrefix = LimitNotificationValue(ExistingTitlePrefix, 50)

        ' The UPDATE runs first, and @@ROWCOUNT decides whether the INSERT follows, so a repeated
        ' check changes its row instead of adding one. Example with the prefix Veraltete Dienste:
        ' a row titled Veraltete Dienste (4) matches the pattern Veraltete Dienste (%) and is
        ' renamed to Veraltete Dienste (5). The UPDATE leaves Timestamp alone, so the age shown
        ' stays that of the first insert.
        Dim SQLSearch = "UPDATE tblNotifications
        SET Title=@Title, SubTitle=@SubTitle, ImageSource=@ImageSource, DynamicFunction=@DynamicFunction
        WHERE ClientID=@ClientID AND UserID=@UserID
        AND ((@TitlePrefix='' AND Title=@Title)
             OR (@TitlePrefix<>'' AND (Title=@TitlePrefix OR Title LIKE @TitlePattern)));

        IF @@ROWCOUNT = 0
        BEGIN
            INSERT INTO tblNotifications (Title, SubTitle, [Timestamp], ImageSource, DynamicFunction, ClientID, UserID)
            VALUES (@Title, @SubTitle, @Timestamp, @ImageSource, @DynamicFunction, @ClientID, @UserID)
        END"

        Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
            SQLCmd.Parameters.Add("@Title", SqlDbType.NVarChar, 50).Value = safeTitle
            SQLCmd.Parameters.Add("@TitlePrefix", SqlDbType.NVarChar, 50).Value = ExistingTitlePrefix
            SQLCmd.Parameters.Add("@TitlePattern", SqlDbType.NVarChar, 52).Value = ExistingTitlePrefix & " (%)"
            SQLCmd.Parameters.Add("@SubTitle", SqlDbType.NVarChar, 255).Value = safeSubtitle
            ' Timestamp is used only by the INSERT branch.
            SQLCmd.Parameters.Add("@Timestamp", SqlDbType.DateTime).Value = DateTime.Now
            SQLCmd.Parameters.Add("@ImageSource", SqlDbType.NVarChar, 255).Value = safeImageSource
            SQLCmd.Parameters.Add("@DynamicFunction", SqlDbType.NVarChar, 50).Value = safeDynamicFunction
            SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            SQLCmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = UserID
            ' The caller owns SQLConn; this method uses it but neither opens nor closes it.
            Await SQLCmd.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Löscht eine Notification (falls vorhanden).
    ''' </summary>
    ''' <param name="Title">Titel der Notification</param>
    ''' <param name="ClientID">Client-ID</param>
    ''' <param name="UserID">Benutzer-ID</param>
    ''' <param name="SQLConn">Offene SQL-Verbindung (nicht schließen/disposen!)</param>
    Private Async Function DeleteNotificationAsync(Title As String, ClientID As Long, UserID As Long, SQLConn As SqlConnection, Optional ExistingTitlePrefix As String = "") As Task
        ' Längen sanitisieren gegen DB-Spaltengrößen
        ExistingTitlePrefix = LimitNotificationValue(ExistingTitlePrefix, 50)
        ' Uses the same title-or-prefix filter as SetNotificationAsync, so a check removes exactly
        ' the rows its set call would update. With a non-empty prefix, Title is ignored, and both
        ' the bare prefix and any prefix (n) title are deleted.
        Dim SQLSearch = "DELETE FROM tblNotifications
        WHERE ClientID=@ClientID AND UserID=@UserID
        AND ((@TitlePrefix='' AND Title=@Title)
             OR (@TitlePrefix<>'' AND (Title=@TitlePrefix OR Title LIKE @TitlePattern)))"

        Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
            SQLCmd.Parameters.Add("@Title", SqlDbType.NVarChar, 50).Value = LimitNotificationValue(Title, 50)
            SQLCmd.Parameters.Add("@TitlePrefix", SqlDbType.NVarChar, 50).Value = ExistingTitlePrefix
            SQLCmd.Parameters.Add("@TitlePattern", SqlDbType.NVarChar, 52).Value = ExistingTitlePrefix & " (%)"
            SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
            SQLCmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = UserID
            Await SQLCmd.ExecuteNonQueryAsync()
        End Using
    End Function

    ''' <summary>
    ''' Zählt Dateien mit Endung .mdi (Telematik-Datensätze) im Telematik-Ordner, die älter als 3 Tage sind, und erzeugt eine Notification.
    ''' Die Dateisuche läuft per Task.Run auf dem Threadpool.
    ''' </summary>
    Private Async Function Noti_CheckTelematikAsync(SQLConn As SqlConnection, ClientID As Long, UserID As Long, TelematikPath As String) As Task
        ' Counts .mdi files directly inside TelematikPath whose last write time is more than three
        ' days before the check started, then sets or clears the Telematik-Einsätze notification.
        ' The cutoff is computed once, before the file scan.
        Try
            Dim strText = "Es gibt -99 Einsätze, die noch nicht eingelesen wurden. Bitte veranlassen Sie, dass der Read-MDI-Dienst neugestartet wird"
            Dim dtLimit As DateTime = DateTime.Now.AddDays(-3)

            ' The directory test and the file listing run on a thread-pool thread, so a slow path
            ' does not block the awaiting caller. Subfolders are not searched.
            Dim lngCounter = Await Task.Run(Function()
                                                Dim lngRet As Long = 0
                                                ' When FileExistsWithTimeOut does not confirm the
                                                ' path, the count stays 0, which clears the
                                                ' notification just as an empty folder would.
                                                If FileExistsWithTimeOut("", TelematikPath, 500) Then
                                                    For Each File In System.IO.Directory.EnumerateFiles(TelematikPath, "*.mdi", System.IO.SearchOption.TopDirectoryOnly)
                                                        If System.IO.File.GetLastWriteTime(File) < dtLimit Then lngRet = lngRet + 1
                                                    Next
                                                End If
                                                Return lngRet
                                            End Function)

            If lngCounter > 0 Then
                ' The -99 marker in the text is replaced with the count; for example, 4 old files
                ' give Es gibt 4 Einsätze.
                strText = Replace(strText, "-99", lngCounter)
                Await SetNotificationAsync("Telematik-Einsätze", strText, "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png", "", ClientID, UserID, SQLConn)
            Else
                Await DeleteNotificationAsync("Telematik-Einsätze", ClientID, UserID, SQLConn)
            End If
        Catch ex As Exception
            LogNotificationError("Telematik-Einsätze", ex)
        End Try
    End Function

    ''' <summary>
    ''' Compares the two backend paths with every backslash removed, so C:\Data\ and C:\Data count
    ''' as equal. Any other difference sets the warning, and equal paths remove it.
    ''' </summary>
    Private Async Function Noti_CheckBackend(SQLConn As SqlConnection, ClientID As Long, UserID As Long, BackendPathIni As String, BackendPath As String) As Task
        Try
            If Replace(BackendPathIni, "\", "") <> Replace(BackendPath, "\", "") Then
                Await SetNotificationAsync("Backend-Pfad", "Der Backendpfad aus der ini-Datei ist nicht mit dem aus der Tabelle identisch", "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png", "", ClientID, UserID, SQLConn)
            Else
                Await DeleteNotificationAsync("Backend-Pfad", ClientID, UserID, SQLConn)
            End If
        Catch ex As Exception
            LogNotificationError("Backend-Pfad", ex)
        End Try
    End Function

    ''' <summary>
    ''' Counts the client's open inspection dates whose Warnung text contains überfällig, then sets
    ''' or clears the Prüftermine notification. The count does not filter by user, but the
    ''' notification is stored for the given UserID.
    ''' </summary>
    Private Async Function Noti_CheckPrüftermine(SQLConn As SqlConnection, ClientID As Long, UserID As Long) As Task
        Try
            Dim strText = "Es gibt -99 offene Termine, die bereits überfällig sind"
            Dim SQLSearch = "SELECT COUNT(vw_Prüftermine.PrüfTerminID)
            FROM vw_Prüftermine
            WHERE vw_Prüftermine.ClientID=@ClientID
            AND vw_Prüftermine.Warnung LIKE @Warnung
            AND vw_Prüftermine.Prüfstatus=@Status"
            Dim lngCounter As Long
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                SQLCmd.Parameters.Add("@Warnung", SqlDbType.NVarChar).Value = "%überfällig%"
                SQLCmd.Parameters.Add("@Status", SqlDbType.NVarChar).Value = "offen"
                ' COUNT always returns one row, so the scalar is a number that Convert.ToInt64
                ' turns into a Long.
                lngCounter = Convert.ToInt64(Await SQLCmd.ExecuteScalarAsync())
            End Using

            If lngCounter > 0 Then
                strText = Replace(strText, "-99", lngCounter)
                Await SetNotificationAsync("Prüftermine", strText, "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png", "", ClientID, UserID, SQLConn)
            Else
                Await DeleteNotificationAsync("Prüftermine", ClientID, UserID, SQLConn)
            End If
        Catch ex As Exception
            LogNotificationError("Prüftermine", ex)
        End Try
    End Function

    ''' <summary>
    ''' Holds two independent checks in one Try: services with stale heartbeats, and outdated
    ''' services reported by a stored procedure. An exception in the first part therefore skips the
    ''' second.
    ''' </summary>
    Private Async Function Noti_CheckServices(SQLConn As SqlConnection, ClientID As Long, UserID As Long, Optional HoursBack As Integer = 3) As Task
        Try
            Dim strText = "Es gibt -99 inaktive Dienste"
            ' Counts distinct FieldValue entries in the service_Heartbeat group whose
            ' secondFieldValue, read with date style 120, lies before now minus HoursBack hours.
            ' Values that fail to convert become NULL and are not counted.
            Dim SQLSearch = "SELECT COUNT(DISTINCT FieldValue)
            FROM dbo.tblFieldValue
            WHERE [Group]=@Grouping
            AND ClientID=@ClientID
            AND TRY_CONVERT(datetime, secondFieldValue, 120) < DATEADD(HOUR, @HoursBack, GETDATE())"
            Dim lngCounter As Long
            Using SQLCmd As New SqlCommand(SQLSearch, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                ' HoursBack is negated for DATEADD: the default 3 becomes -3, meaning three hours
                ' ago.
                SQLCmd.Parameters.Add("@HoursBack", SqlDbType.Int).Value = HoursBack * (-1)
                SQLCmd.Parameters.Add("@Grouping", SqlDbType.NVarChar).Value = "service_Heartbeat"
                lngCounter = Convert.ToInt64(Await SQLCmd.ExecuteScalarAsync())
            End Using

            If lngCounter > 0 Then
                strText = Replace(strText, "-99", lngCounter)
                ' The red icon makes RebuildNotificationscenter show the badge and open the flyout
                ' for this entry.
                Await SetNotificationAsync("Dienste", strText, "/ValtaRel;component/Medien/Icons/warning_red_24px.png", "OpenSettings_Dienste", ClientID, UserID, SQLConn)
            Else
                Await DeleteNotificationAsync("Dienste", ClientID, UserID, SQLConn)
            End If

            ' Gesamtanzahl veraltete Dienste laden (ohne Limit) und 3 Namen mit Versionsinfos für den Untertitel sammeln
            Dim lngTotalCount = 0L
            Dim lstDesiredServiceNames As New List(Of String)
            ' Every row the procedure returns is counted, but only the first three become detail
            ' text with name, versions, server and install path. A missing server or path is shown
            ' as unbekannt.
            Using sqlcmdCount = New SqlCommand("EXEC dbo.Dienste_CheckUpdate @ClientID=@ClientID", SQLConn)
                sqlcmdCount.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                Using readerCount = Await sqlcmdCount.ExecuteReaderAsync
                    While Await readerCount.ReadAsync
                        lngTotalCount = lngTotalCount + 1
                        If lstDesiredServiceNames.Count < 3 Then
                            Dim strDienstName = Convert.ToString(readerCount("DienstName"))
                            Dim strIstVersion = Convert.ToString(readerCount("IstVersion"))
                            Dim strSollVersion = Convert.ToString(readerCount("SollVersion"))
                            Dim strServerName = Convert.ToString(readerCount("ServerName"))
                            Dim strInstallpfad = Convert.ToString(readerCount("Installpfad"))

                            If String.IsNullOrWhiteSpace(strServerName) Then strServerName = "unbekannt"
                            If String.IsNullOrWhiteSpace(strInstallpfad) Then strInstallpfad = "unbekannt"

                            Dim strDetail = strDienstName & " (" & strIstVersion & " → " & strSollVersion & ")" & vbCrLf & strServerName & vbCrLf & strInstallpfad
                            lstDesiredServiceNames.Add(strDetail)
                        End If
                    End While
                End Using
            End Using

            If lngTotalCount > 0 Then
                ' The title carries the total. For example, 5 outdated services give Veraltete
                ' Dienste (5), with three details followed by ..., because the total is larger
                ' than the number listed.
                Dim strTitle = "Veraltete Dienste (" & lngTotalCount & ")"
                Dim strSubTitle = String.Join(vbCrLf & vbCrLf, lstDesiredServiceNames)
                If lngTotalCount > lstDesiredServiceNames.Count Then
                    strSubTitle = strSubTitle & vbCrLf & vbCrLf & "..."
                End If
                ' Passing Veraltete Dienste as the prefix lets the changing title update the
                ' existing row instead of adding a new row each time the count changes.
                ' SetNotificationAsync cuts the subtitle to 255 characters.
                Await SetNotificationAsync(strTitle, strSubTitle, "/ValtaRel;component/Medien/Icons/warning_red_24px.png", "OpenWiki_DiensteUpdate", ClientID, UserID, SQLConn, "Veraltete Dienste")
            Else
                Await DeleteNotificationAsync("Veraltete Dienste", ClientID, UserID, SQLConn, "Veraltete Dienste")
            End If
        Catch ex As Exception
            LogNotificationError("Dienste", ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the edition, the major version and the data-file size of the current database in one
    ''' query. Only Express editions are compared with a size limit; every other edition clears the
    ''' notification.
    ''' </summary>
    Private Async Function Noti_CheckDBSize(SQLConn As SqlConnection, ClientID As Long, UserID As Long) As Task
        Try
            Dim strEdition = ""
            Dim intMajorVersion = 0
            Dim dblDatenbankGrößeGB As Double = 0

            ' size in sys.master_files counts 8 KB pages, so pages × 8 / 1024 / 1024 gives GB.
            ' Only ROWS files are summed, not log files. Example: 1,179,648 pages give 9 GB.
            Dim SQLGetDBData = "SELECT
            CONVERT(nvarchar(128), SERVERPROPERTY('Edition')) AS Edition,
            CONVERT(int, SERVERPROPERTY('ProductMajorVersion')) AS MajorVersion,
            (SELECT SUM(CAST(size AS bigint)) * 8.0 / 1024 / 1024
             FROM sys.master_files
             WHERE database_id=DB_ID() AND type_desc='ROWS') AS SizeGB"
            Using SQLCmd As New SqlCommand(SQLGetDBData, SQLConn)
                Using reader = Await SQLCmd.ExecuteReaderAsync
                    ' If no row comes back, the defaults stay: an empty edition, which is not
                    ' Express, so the notification is deleted.
                    If Await reader.ReadAsync Then
                        strEdition = Convert.ToString(reader("Edition"))
                        intMajorVersion = Convert.ToInt32(reader("MajorVersion"))
                        dblDatenbankGrößeGB = Convert.ToDouble(reader("SizeGB"))
                    End If
                End Using
            End Using

            ' SQL Express hat eine Größenbeschränkung des Datenvolumens
            ' Bei Express wird eine Info erzeugt, wenn mehr als 85% des Limits belegt sind
            If strEdition.IndexOf("express", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' Limit abhängig von Version: ab Hauptversion 17 = 50 GB, frühere = 10 GB
                Dim dblLimitGB As Double = If(intMajorVersion >= 17, 50, 10)
                ' Belegung in Prozent berechnen
                Dim dblBelegtProzent As Double = (dblDatenbankGrößeGB / dblLimitGB) * 100

                ' Example: 9 GB against a 10 GB limit is 90 percent, which is above 85, so the
                ' text reports Restvolumen von 10.0%. At exactly 85 percent the notification is
                ' removed.
                If dblBelegtProzent > 85 Then
                    Dim dblFreiProzent As Double = 100 - dblBelegtProzent
                    Dim strText = "Ihre Datenbank hat noch ein Restvolumen von " & dblFreiProzent.ToString("0.0") & "%."
                    Await SetNotificationAsync("Datenbankgröße kritisch", strText, "/ValtaRel;component/Medien/Icons/warning_red_24px.png", "", ClientID, UserID, SQLConn)
                Else
                    Await DeleteNotificationAsync("Datenbankgröße kritisch", ClientID, UserID, SQLConn)
                End If
            Else
                ' Nicht SQLEXPRESS-Version gefunden -> Notification entfernen, falls vorhanden
                Await DeleteNotificationAsync("Datenbankgröße kritisch", ClientID, UserID, SQLConn)
            End If
        Catch ex As Exception
            LogNotificationError("Datenbankgröße", ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the server's major version number; values up to 12 set the red warning, and higher
    ''' values remove it.
    ''' </summary>
    Private Async Function Noti_CheckSQLServerVersion(SQLConn As SqlConnection, ClientID As Long, UserID As Long) As Task
        Try
            Dim SQLGetSQLVersion = "SELECT CONVERT(int, SERVERPROPERTY('ProductMajorVersion'))"
            Dim intResult As Integer
            Using SQLCmd As New SqlCommand(SQLGetSQLVersion, SQLConn)
                intResult = Convert.ToInt32(Await SQLCmd.ExecuteScalarAsync())
            End Using

            If intResult <= 12 Then
                Await SetNotificationAsync("Version des SQL-Servers veraltet", "Die Version ihres SQL-Servers ist veraltet (<=2014)", "/ValtaRel;component/Medien/Icons/warning_red_24px.png", "", ClientID, UserID, SQLConn)
            Else
                Await DeleteNotificationAsync("Version des SQL-Servers veraltet", ClientID, UserID, SQLConn)
            End If
        Catch ex As Exception
            LogNotificationError("SQL-Server-Version", ex)
        End Try
    End Function

    ''' <summary>
    ''' Prüft Systemzustände und schreibt/löscht Notifications.
    ''' Mit SemaphoreSlim gegen parallele Ausführung.
    ''' </summary>
    Public Async Function SetNotifications() As Task

        ' Entry point for all checks. When notifications are disabled or terminal mode is on, the
        ' toolbar button is hidden and nothing else runs, not even the semaphore wait.
        If Not boolShowNotifications Or boolTerminal Then
            MainWindow_Global.btnNotificationcenter.Visibility = Visibility.Collapsed
            Exit Function
        Else
            MainWindow_Global.btnNotificationcenter.Visibility = Visibility.Visible
        End If

        ' A second caller waits here without blocking its thread until the running pass releases
        ' the semaphore, then runs its own full pass. Calls queue up; none are skipped.
        Await NotificationSemaphore.WaitAsync()

        Try
            Try
                ' The client and user IDs are copied once, so every check in this pass writes for
                ' the same pair even if the globals change during an await.
                Dim lngClientID = lngActClientID
                Dim lngUserID = lngActUserID

                Dim TelematikPath = strActTelematikPath & strActClientname
                Dim BackendPathIni = strActBackendPathINI
                Dim BackendPath = strActBackendPath
                ' The other global settings and the module access result are also read before the
                ' first await.
                Dim ModulPrüfung = CheckIsModulAccess(132)

                ' This connection is opened with OpenAsync and handed to every check. The checks
                ' are awaited one after another, so only one command uses it at a time.
                Using WidgetSQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                    Await WidgetSQLConn.OpenAsync()

                    ' === Datenbankgröße (Express-Version) ===
                    Await Noti_CheckDBSize(WidgetSQLConn, lngClientID, lngUserID)

                    ' === SQL-Server-Version prüfen ===
                    Await Noti_CheckSQLServerVersion(WidgetSQLConn, lngClientID, lngUserID)

                    ' === Telematik-Check ===
                    Await Noti_CheckTelematikAsync(WidgetSQLConn, lngClientID, lngUserID, TelematikPath)

                    ' === Backend-Pfad-Check ===
                    Await Noti_CheckBackend(WidgetSQLConn, lngClientID, lngUserID, BackendPathIni, BackendPath)

                    ' === Prüftermine (nur mit Modullizenz) ===
                    If ModulPrüfung Then
                        ' Runs only when the module access check above returned True.
                        Await Noti_CheckPrüftermine(WidgetSQLConn, lngClientID, lngUserID)
                    End If

                    ' === Dienste ===
                    Await Noti_CheckServices(WidgetSQLConn, lngClientID, lngUserID, 3)
                End Using

                ' Notificationcenter nur neu aufbauen, wenn Client und Benutzer inzwischen nicht gewechselt haben
                If lngClientID = lngActClientID AndAlso lngUserID = lngActUserID Then
                    RebuildNotificationscenter()
                End If
            Catch ex As Exception
                ' Each check catches its own errors, so this Catch sees failures in opening the
                ' connection, in reading the globals or in the rebuild.
                LogNotificationError("SetNotifications", ex)
            End Try
        Finally
            ' Released in Finally, so an exception cannot leave the semaphore taken and block
            ' every later call.
            NotificationSemaphore.Release()
        End Try

    End Function

#End Region

End Module
