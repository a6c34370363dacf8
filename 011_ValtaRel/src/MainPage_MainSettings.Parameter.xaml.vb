' Fills the parameter view of the settings page from global application state, database queries,
' the local network and licence records. LoadParameter runs top to bottom. It first copies stored
' values into subtitles and toggle switches, then opens separate SQL connections for the user
' counts, the licensed modules and, in admin mode only, the registered devices. When admin mode is
' off, the device section is skipped by a jump to the label Leer. The method ends by making sure a
' temp folder and a placeholder .pdf exist, so that menu icons can be read from that file, and
' then calls LoadReleaseNotes.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports System.Net.NetworkInformation
Imports System.Net
Imports cyneren.base

Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' Only the device query is awaited, so everything before it, including the other SQL queries,
    ''' runs synchronously on the calling thread before the first await.
    ''' </summary>
    Private Async Sub LoadParameter()
        'Gibt einfach Informationen über die aktuelle Applikation aus.
        txtClientname.UC_SubTitle = strActClientname & " / " & lngActClientID
        txtNTUsername.UC_SubTitle = Environment.UserDomainName + " \ " + Environment.UserName
        txtUsername.UC_SubTitle = strActUsername
        txtUserID.UC_SubTitle = lngActUserID
        txtBackend.UC_SubTitle = strActBackendPath
        ' The dropdown is cleared first so that loading the page again still leaves exactly one
        ' "Ändern" entry, and the handler is attached to that new item at index 0.
        With txtBackend.ObjDDB
            .Items.Clear()
            .Items.Add(New MenuItem With {.Header = "Ändern", .Template = FindResource("Template_DDBMenuItem")})
            AddHandler directCast(.Items(0),MenuItem).Click, AddressOf MI_ChangeBackendPath_Click
        End With

        ' Nz shows "?" when no frontend path is set.
        txtFrontend.UC_SubTitle = Nz(strActFrontendPath, "?")

        'Tablet-Mode
        boolAbortProcedure = True
        ' boolAbortProcedure stays True from here until the dark-mode toggle has been set. Each
        ' switch is reached late-bound as the third child of the content's inner panel, so a
        ' changed XAML layout fails here only at runtime.
        UC_Tabletmode.Content.child.children(2).IsOn = boolTabletMode

        'Maximized Window Öffnen
        UC_OpenMaximized.Content.child.children(2).IsOn = boolOpenMaximized

        'Show Notifications
        UC_ShowNotifications.Content.child.children(2).IsOn = boolShowNotifications

        'Shrink Pics
        UC_ShrinkPics.Content.child.children(2).IsOn = boolShrinkPics

        'Save GridSplitter
        UC_SaveGridSplitters.Content.child.children(2).IsOn = boolSaveGridSplitterPositions

        'Admin Mode
        TSB_AdminMode.Content.child.children(2).IsOn = boolAdminMode

        'Dark Mode
        TSB_DarkMode.Content.child.children(2).IsOn = boolDarkMode
        ' The flag is reset before the proxy toggle, so that toggle is set outside the bracket
        ' above.
        boolAbortProcedure = False
        UC_Proxy.Content.children(0).text = strActProxyServer

        ' The proxy switch is only ever turned on here, never off, so a switch that is already on
        ' stays on even when boolUseProxy is False.
        If boolUseProxy Then
            TSB_Proxy.Content.child.children(2).ison = True
        End If


        SetSliderZoom()

        GetVersion_App()

        'aktuelle Anzahl Anmeldungen Minigrid
        Using SQLconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim lngAnzActUser As Long
            Dim lngAnzActUser_InClient As Long
            ' Grouping by AuftragsUser and keeping only group 0 yields a single count of rows with
            ' AuftragsUser = 0. With no such rows there is no group, ExecuteScalar returns
            ' Nothing, and the conversion to Long gives 0.
            Dim strSQL As String = "SELECT COUNT([User]) AS Expr1" & vbNewLine &
                                   "FROM tblLogUser" & vbNewLine &
                                   "GROUP BY AuftragsUser" & vbNewLine &
                                   "HAVING (AuftragsUser = 0)"

            'Anzahl aktuell angemeldeter Benutzer ermitteln
            Using UserCommand = New SqlClient.SqlCommand(strSQL, SQLconn)
                lngAnzActUser = UserCommand.ExecuteScalar
            End Using

            'Anzahl aktuell bei diesem Mandanten an gemeldeter Benutzer ermitteln
            strSQL = "SELECT Count(tblUser.UserID) AS AnzahlvonUserID" & vbNewLine &
                     "FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID" & vbNewLine &
                     "WHERE (((tblUser.isDeleted)=0))" & vbNewLine &
                     "GROUP BY tblUserClientAccess.ClientID" & vbNewLine &
                     "HAVING (((tblUserClientAccess.ClientID)=@ClientID))"

            Using UserCommand = New SqlClient.SqlCommand(strSQL, SQLconn)
                UserCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                ' This counts non-deleted users with an access row for the current client; it does
                ' not look at login state. No matching rows give Nothing, which converts to 0.
                lngAnzActUser_InClient = UserCommand.ExecuteScalar
            End Using
            ' For example, 12 rows in the first query and 40 users with access show as "12 / 40".
            txtActLoginUsers.UC_SubTitle = lngAnzActUser & " / " & lngAnzActUser_InClient

            '********************Anzahl Mandanten bestimmen************************
            Dim lngAnzMandanten As Long

            ' Counts every client row whose Level is 1.
            strSQL = "SELECT COUNT(*) AS Anz" & vbNewLine &
                     "FROM dbo.tblClient " & vbNewLine &
                     "WHERE Level = 1;"

            'Anzahl aktuell angemeldeter Mandanten ermitteln
            Using UserCommand = New SqlClient.SqlCommand(strSQL, SQLconn)
                lngAnzMandanten = UserCommand.ExecuteScalar
            End Using
            txtAnzahl_Mandanten.UC_SubTitle = lngAnzMandanten
        End Using

        '*****************Meine IP-Adressen**************
        ' SP_Netzwerk also holds the fixed controls of its .xaml; only the IP entries after them
        ' are removed.
        Dim intFirstIP As Integer = SP_Netzwerk.Children.IndexOf(TeBloNetworkPerformane) + 1
        ' If TeBloNetworkPerformane sits at index 3 among 6 children, intFirstIP is 4 and the last
        ' 2 entries are removed. If it is not found, IndexOf returns -1, intFirstIP becomes 0 and
        ' all children are removed.
        SP_Netzwerk.Children.RemoveRange(intFirstIP, SP_Netzwerk.Children.Count - intFirstIP)
        For Each ip As IPAddress In Dns.GetHostAddresses(Dns.GetHostName)
            ' Only IPv4 addresses are listed; IPv6 entries are skipped.
            If ip.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                Dim textblock = New TextBlock With {.Text = ip.ToString, .FontSize = 11, .FontWeight = FontWeights.Normal, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                ' The earlier entries are removed before the loop, so each call lists them anew.
                SP_Netzwerk.Children.Add(textblock)
            End If
        Next
        TeBlo_Domäne.Text = Environment.UserDomainName

        ' The adapter list is rebuilt from scratch each time. Only adapters that are up and are
        ' not loopback get an entry.
        SP_Adapter.Children.Clear()
        For Each adapter As NetworkInformation.NetworkInterface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If adapter.OperationalStatus = OperationalStatus.Up And adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                Dim textblock = New TextBlock With {.Text = adapter.Name, .FontSize = 11, .FontWeight = FontWeights.Normal, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 5, 0, 0)}
                SP_Adapter.Children.Add(textblock)
            End If

        Next

        '*************************************Alle lizenzierten Module abfragen, bei denen die QTY > 0***********************
        'Und anzeigen
        SPLicenses.Children.Clear()
        Dim strSQL_License As String
        Dim TextBlock_License As UC_ElementAssigned
        ' Selects only the current customer's modules whose quantity is above zero, sorted by
        ' module name.
        strSQL_License = "SELECT tblSQLCustomerLicence.CustomerLicenceModulQuantities,tblSQLLicenceModul.DBLicenceModul
        FROM dbo.tblSQLCustomerLicence
        INNER JOIN dbo.tblSQLLicenceModul ON tblSQLLicenceModul.DBLicenceModulID = tblSQLCustomerLicence.DBLicenceModulID
        WHERE tblSQLCustomerLicence.CustomerID = @CustomerID AND tblSQLCustomerLicence.CustomerLicenceModulQuantities>0
        ORDER BY tblSQLLicenceModul.DBLicenceModul"

        'DB-Module ermitteln
        Using LicenceConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using LicenceCommand = New SqlClient.SqlCommand(strSQL_License, LicenceConn)
                LicenceCommand.Parameters.AddWithValue("@CustomerID", lngActCustomerID)
                Using LicenceDatareader As SqlDataReader = LicenceCommand.ExecuteReader
                    While LicenceDatareader.Read
                        ' A null quantity is shown as "Lizenzen: 0".
                        TextBlock_License = New UC_ElementAssigned With {.UC_Title = LicenceDatareader("DBLicenceModul"),
                            .UC_SubTitle = "Lizenzen: " & Nz(LicenceDatareader("CustomerLicenceModulQuantities"), 0),
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .Margin = New Thickness(0, 2.5, 0, 2.5),
                            .UC_ImageSource = "/ValtaRel;component/Medien/Icons/license_gray_24px.png",
                            .UC_ImageHeight = 13,
                            .UC_IsImageVisibility = Visibility.Visible}

                        SPLicenses.Children.Add(TextBlock_License)
                    End While
                End Using
            End Using
        End Using

        'GIS-Module ermitteln
        boolAllowUC_Map = Mod_Authorization.GetActGISVersion
        ' The GIS entry is appended after the database modules, so the header count below includes
        ' it. Replace strips the "GalriTix|" part, e.g. "GalriTix|Pro" shows as "Paket: Pro".
        If boolAllowUC_Map = True Then
            TextBlock_License = New UC_ElementAssigned With {.UC_Title = "GIS",
                        .UC_SubTitle = "Paket: " & Replace(strActGISVersion, "GalriTix|", ""),
                        .UC_IsBorderVisibility = Visibility.Collapsed,
                        .Margin = New Thickness(0, 2.5, 0, 2.5),
                        .UC_ImageSource = "/ValtaRel;component/Medien/Icons/license_gray_24px.png",
                        .UC_ImageHeight = 13,
                        .UC_IsImageVisibility = Visibility.Visible}
            SPLicenses.Children.Add(TextBlock_License)
        End If

        ' The header is set from the number of children, i.e. database modules plus the optional
        ' GIS entry.
        TeBloLicenses.Text = "Lizenzierte Module (" & SPLicenses.Children.Count & ")"

        SPRegisteredDevices.Children.Clear()
        ' The list is cleared before this check, so a non-admin sees an empty device list, and
        ' TeBloRegisteredDevices keeps whatever text it had.
        If Not boolAdminMode Then GoTo Leer

        '*******************Nun noch alle Arbeitsplatzanmeldungen **
        Dim strSQL_sFehler As String
        Dim TextBlock_sFehler As UC_ElementAssigned

        ' Reads every row of tblsFehler, newest timestamp first.
        strSQL_sFehler = "SELECT * FROM tblsFehler
        ORDER by sFehlTimestamp DESC"
        Using sFehlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using sFehlCommand = New SqlClient.SqlCommand(strSQL_sFehler, sFehlConn)
                Using sFehlDatareader As SqlDataReader = Await sFehlCommand.ExecuteReaderAsync
                    While Await sFehlDatareader.ReadAsync
                        Dim strTitle As String = "Lizenz " & Nz(sFehlDatareader("sFehler"), "?")
                        Dim strSubTitle As String = Nz(sFehlDatareader("sFehlBeschreib"), "Unbekannter Gerätename")
                        Dim strTimeStamp As String = "Lizenziert am " & Nz(sFehlDatareader("sFehlTimestamp"), "?")
                        Dim strSource As String = "/Medien/Icons/monitor_24px.png"
                        Dim src As String = "DINOB-Basis"
                        Dim ImageBackgroundColor = clsThememanager.Default_Blue
                        ' The last five characters of the title choose the icon and label. For
                        ' example, "Lizenz AB12300002" gives suffix "00002", the tablet icon and
                        ' "Mobiler Tagesbericht". Any other suffix keeps the monitor icon and
                        ' "DINOB-Basis".
                        Select Case Right(strTitle, 5)
                            Case "00001"
                                'tablet_24px
                                strSource = "/Medien/Icons/tablet_24px.png"
                                ' Replace removes every occurrence of the suffix in the title, not
                                ' only the trailing one, so "Lizenz 0000100001" becomes "Lizenz ".
                                strTitle = Replace(strTitle, Right(strTitle, 5), "")
                                src = "Mobile Streckenkontrolle"
                            Case "00002"
                                strSource = "/Medien/Icons/tablet_24px.png"
                                strTitle = Replace(strTitle, Right(strTitle, 5), "")
                                src = "Mobiler Tagesbericht"
                            Case "00003"
                                strSource = "/Medien/Icons/tablet_24px.png"
                                strTitle = Replace(strTitle, Right(strTitle, 5), "")
                                src = "Mobiles Kataster"
                        End Select
                        ' The subtitle reads as source, then " | ", then the licence date.
                        strTimeStamp = src & " | " & strTimeStamp
                        ' Line breaks in the stored text are removed so that the title stays on
                        ' one line.
                        Dim uc As New UC_ElementAssigned With {.UC_ImageSource = strSource,
                    .UC_IsImageVisibility = Visibility.Visible,
                    .UC_Title = strTitle.Replace(vbNewLine, "") & " (" & strSubTitle.Replace(vbNewLine, "") & ")",
                    .UC_SubTitle = strTimeStamp,
                    .Margin = New Thickness(0, 2.5, 0, 2.5),
                    .UC_ImageHeight = 16,
                    .UC_IsBorderVisibility = Visibility.Collapsed,
                    .UC_IsEditDDBVisibility = FindResource("AdminVisibility")}
                        With uc.ObjDDB
                            Dim mi As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete")}
                            .Items.Add(mi)
                            ' The row's sFehlerID travels with the menu item in a one-element list
                            ' on Tag, so the click handler can tell the rows apart after this
                            ' reader has been closed.
                            Dim SQLDocs As New List(Of String) From {sFehlDatareader("sFehlerID")}
                            mi.Tag = SQLDocs
                            AddHandler mi.Click, AddressOf MI_DeleteLicense_Click
                        End With

                        SPRegisteredDevices.Children.Add(uc)
                    End While
                End Using
            End Using
        End Using
        ' Only updated when the admin branch ran.
        TeBloRegisteredDevices.Text = "Registrierte Geräte (" & SPRegisteredDevices.Children.Count & ")"
' Jump target for non-admin users. Everything from here on runs in both modes, and the temp folder
' is created if it is missing.
Leer:

        'Setzen des Temppath, falls noch nicht vorhanden
        If Not Directory.Exists(strActApplicationTempPath) Then
            'Temp-Verzeichnis erstellen
            Directory.CreateDirectory(strActApplicationTempPath)
        End If

        'Prüfen, ob Temp.pdf vorhanden, sonst kann Icon nicht gesetzt werden
        If Not IO.File.Exists(strActApplicationTempPath & ".pdf") Then
            ' The file is strActApplicationTempPath plus ".pdf", a file beside the folder rather
            ' than inside it, e.g. "C:\Temp\App" gives "C:\Temp\App.pdf". Close releases the
            ' stream that File.Create opens, so the file can then be read for its icon.
            IO.File.Create(strActApplicationTempPath & ".pdf").Close()
        End If
        ' Both menu items show the system icon associated with that .pdf file.
        MI_DSH.Icon = dragandDrop.GetWinIcon(strActApplicationTempPath & ".pdf")
        MI_WB.Icon = MI_DSH.Icon
        LoadReleaseNotes()
    End Sub


End Class
