Imports System.Data.SqlClient
Imports System.Windows
Imports Esri.ArcGISRuntime.Mapping
Imports cyneren.base.SQL

Partial Public Class Page_MapWMS
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue = True Then
            If IsNothing(WMSSender) Then
                'Kein WMS übergeben
                UC_Title.Content.children(0).text = ""
                ' Without a sender the form is blank and deletion is disabled, because there is no
                ' stored entry to remove.
                UC_URL.Content.children(0).text = ""
                UC_User.Content.children(0).text = ""
                UC_Passwort.Content.children(0).password = ""
                TS_Activate.IsOn = False
                btnDeleteWMSServer.IsEnabled = False

            Else
                ' Appending Nothing turns a Nothing Tag into an empty string, so a sender with no
                ' Tag counts as a new entry rather than failing in Split.
                If Len(WMSSender.tag & Nothing) > 0 Then
                    UC_Title.Content.children(0).text = Split(WMSSender.tag, "|")(0)
                    UC_URL.Content.children(0).text = Split(WMSSender.tag, "|")(1)
                    UC_User.Content.children(0).text = Split(WMSSender.tag, "|")(2)
                    UC_Passwort.Content.children(0).password = Split(WMSSender.tag, "|")(3)
                    ' The fifth field is compared numerically with -1, which marks an inactive
                    ' server; any other value, such as 0, switches the toggle on. The save handler
                    ' writes these same two values.
                    If Split(WMSSender.tag, "|")(4) = -1 Then
                        TS_Activate.IsOn = False
                    Else
                        TS_Activate.IsOn = True
                    End If

                    ' Deletion is only offered when an existing entry was loaded.
                    btnDeleteWMSServer.IsEnabled = True


                Else
                    'Neuer WMS
                    UC_Title.Content.children(0).text = ""
                    UC_URL.Content.children(0).text = ""
                    UC_User.Content.children(0).text = ""
                    UC_Passwort.Content.children(0).password = ""

                    TS_Activate.IsOn = False
                    btnDeleteWMSServer.IsEnabled = False

                End If
            End If

        Else
            ' On hiding, the last selected index is set to 3.
            intMTILastSelectedIndex = 3
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)

        ' Close releases the lock screen without writing anything, so edits are discarded.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Async Sub btnSaveWMSServer_Click(sender As Object, e As RoutedEventArgs)
        ' Title and URL are required. If either is empty, the handler jumps to nix and returns
        ' silently without unlocking the screen.
        If Len(UC_Title.Content.children(0).text & Nothing) = 0 Or Len(UC_URL.Content.children(0).text & Nothing) = 0 Then GoTo nix

        Dim strWMSTitle As String = UC_Title.Content.children(0).text
        Dim strWMSUrl As String = UC_URL.Content.children(0).text
        Dim strWMSUser As String = UC_User.Content.children(0).text

        Dim strWMSPwd As String = UC_Passwort.Content.children(0).password
        Dim lngWSMSorting As Long
        ' The activation state is stored in FieldIdentity as 0 for active and -1 for inactive.
        If TS_Activate.IsOn = True Then lngWSMSorting = 0 Else lngWSMSorting = -1

        Using conSystem As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            ' The duplicate-title check always runs for a new entry. For an edited entry it runs
            ' only when the title changed, so saving under the unchanged title does not match its
            ' own row.
            If IsNothing(WMSSender) Then

                'Vorhandene WMS-Server suchen
                Dim strsqlServer As String
                strsqlServer = "SELECT secondFieldValue, FieldValue, thirdFieldValue, fourthFieldValue, FieldIdentity
                FROM tblFieldValue
                WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server') AND (secondFieldValue = @WMSTitle)"

                Dim cmdServer As New SqlCommand(strsqlServer, conSystem)
                cmdServer.Parameters.AddWithValue("@WMSTitle", strWMSTitle)
                Dim rdServer As SqlDataReader = cmdServer.ExecuteReader
                ' Any existing row with this title for the current client blocks the save, shows a
                ' message and leaves through nix.
                If rdServer.HasRows Then
                    'Neu laden erforderlich

                    Await ShowMessageBox(CurrentWindow, "Doppelter WMS-Titel", "Dieser WMS-Titel ist bereits vorhanden.", "Ok")

                    GoTo nix
                End If
                cmdServer.Dispose()

            Else

                'Zuvor werksmäßig hinterlegten oder angemeldeten Dienst suchen
                If Split(WMSSender.tag, "|")(0) <> strWMSTitle Then

                    Dim strsqlServer As String
                    strsqlServer = "SELECT secondFieldValue, FieldValue, thirdFieldValue, fourthFieldValue, FieldIdentity
                    FROM tblFieldValue
                    WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server') AND (secondFieldValue = @WMSTitle)"

                    Dim cmdServer As New SqlCommand(strsqlServer, conSystem)
                    cmdServer.Parameters.AddWithValue("@WMSTitle", strWMSTitle)
                    Dim rdServer As SqlDataReader = cmdServer.ExecuteReader
                    If rdServer.HasRows Then
                        'Neu laden erforderlich
                        Await ShowMessageBox(CurrentWindow, "Doppelter WMS-Titel", "Dieser WMS-Titel ist bereits vorhanden.", "Ok")

                        GoTo nix
                    End If
                    cmdServer.Dispose()


                End If


            End If


            ' Saving is delete-then-insert. The row under the old title is removed (the new title
            ' when no old one exists), then a fresh row is written, so a rename replaces the old
            ' row instead of adding a second one.
            Dim strOldWMSTitle As String = strWMSTitle
            If Not IsNothing(WMSSender) AndAlso Len(WMSSender.tag & Nothing) > 0 Then strOldWMSTitle = Split(WMSSender.tag, "|")(0)
            Call ExecuteSQLString("DELETE FROM tblFieldValue
            WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server') AND (secondFieldValue = N'" & Replace(strOldWMSTitle, "'", "''") & "')", conSystem, )

            ' Text values are passed as ready-made SQL literals with single quotes doubled, so
            ' O'Neil becomes 'O''Neil'. ClientID and FieldIdentity are passed as bare numbers.
            Dim insertValuesDetail As New Dictionary(Of String, String)
            insertValuesDetail.Add("FieldValue", "'" & Replace(strWMSUrl, "'", "''") & "'")
            insertValuesDetail.Add("Group", "'WMS-Server'")
            insertValuesDetail.Add("FieldIdentity", lngWSMSorting)
            insertValuesDetail.Add("ClientID", lngActClientID)
            insertValuesDetail.Add("secondFieldValue", "'" & Replace(strWMSTitle, "'", "''") & "'")
            insertValuesDetail.Add("thirdFieldValue", "'" & Replace(strWMSUser, "'", "''") & "'")
            insertValuesDetail.Add("fourthFieldValue", "'" & Replace(strWMSPwd, "'", "''") & "'")
            Call InsertInto("tblFieldValue", insertValuesDetail, conSystem)
        End Using
        ' The lock screen is released only after a successful save; the validation and duplicate
        ' exits skip this line.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

' Shared exit target for the empty-field and duplicate-title cases.
nix:
    End Sub

    Private Async Sub btnDeleteWMSServer_Click(sender As Object, e As RoutedEventArgs)
        '********************** Abfrage, ob überhaupt gelöscht werden soll *************************
        Dim boolOK As Boolean = Await ShowMessageBox(CurrentWindow, "WMS-Server löschen", "Möchten Sie den ausgewählten WMS-Server wirklich löschen?", "Ja", "Nein")

        ' Declining the confirmation leaves the database and the map untouched.
        If boolOK = False Then Exit Sub

        Using conSystem As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            ' The row is matched by client, title (the first Tag field) and the WMS-Server group.
            Call ExecuteSQLString("DELETE FROM tblFieldValue
            WHERE tblFieldValue.ClientID = " & lngActClientID & " AND tblFieldValue.secondFieldValue ='" & Replace(Split(WMSSender.tag, "|")(0), "'", "''") & "' AND tblFieldValue.[Group] ='WMS-Server'", conSystem)

        End Using
        ' After the database delete, the server is also removed from the live map of the current
        ' main page, so the view matches storage without reloading.
        Dim myUC_Map As UC_Map
        myUC_Map = DicMainPages(lngActDBObjectID).getUC_Map

        ' Only the first checked entry whose title matches is removed. Exit For stops the loop
        ' before it indexes past the shortened list.
        For i As Integer = 0 To myUC_Map.lstCheckedOwnWMS.Count - 1
            If Split(myUC_Map.lstCheckedOwnWMS.Item(i).Tag, "|")(0) = Split(WMSSender.tag, "|")(0) Then
                myUC_Map.lstCheckedOwnWMS.RemoveAt(i)
                Exit For
            End If
        Next
        For i As Integer = 0 To myUC_Map.myMapView.Map.OperationalLayers.Count - 1
            ' A layer is matched by comparing its source AbsoluteUri with the URL field of the
            ' Tag; the first match is removed.
            If CType(myUC_Map.myMapView.Map.OperationalLayers.Item(i), WmsLayer).Source.AbsoluteUri = Split(WMSSender.tag, "|")(1) Then
                myUC_Map.myMapView.Map.OperationalLayers.Remove(myUC_Map.myMapView.Map.OperationalLayers.Item(i))
                Exit For
            End If
        Next

        ' Releases the lock screen once the database and map have both been updated.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

End Class
