Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.WPF
Imports System.Data.SqlClient
Imports System.Windows
Imports cyneren.base

Public Class Page_WMS
    ''' <summary>
    ''' Fills the form only when the page becomes visible (NewValue True). Hiding the page leaves
    ''' the fields unchanged.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CBool(e.NewValue) Then
            ' A non-empty tag on WMSSender holds five pipe-separated fields:
            ' title|url|user|password|activation. For example, "A|B|u|p|-1" loads with the switch
            ' off. An empty tag means a new entry, so the fields are blanked and delete is
            ' disabled.
            If Len(WMSSender.tag & vbNullString) > 0 Then
                UC_Title.Content.children(0).text = Split(WMSSender.tag, "|")(0)
                UC_URL.Content.children(0).text = Split(WMSSender.tag, "|")(1)
                UC_User.Content.children(0).text = Split(WMSSender.tag, "|")(2)
                UC_Passwort.Content.children(0).password = Split(WMSSender.tag, "|")(3)
                ' Activation is stored inverted: -1 means off and any other value means on. This
                ' matches the 0/-1 written by the save handler.
                If Split(WMSSender.tag, "|")(4) = -1 Then
                    TS_Activate.IsOn = False
                Else
                    TS_Activate.IsOn = True
                End If
                btnDeleteWMSServer.IsEnabled = True
            Else
                UC_Title.Content.children(0).text = ""
                UC_URL.Content.children(0).text = ""
                UC_User.Content.children(0).text = ""
                UC_Passwort.Content.children(0).password = ""
                TS_Activate.IsOn = False
                btnDeleteWMSServer.IsEnabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Title and URL are required. The title is the key that decides between update and insert, so
    ''' changing it saves a new row rather than renaming the old one.
    ''' </summary>
    Private Sub btnSaveWMSServer_Click(sender As Object, e As RoutedEventArgs)
        If Len(UC_Title.Content.children(0).text & vbNullString) = 0 Or Len(UC_URL.Content.children(0).text & vbNullString) = 0 Then Exit Sub
        Dim strLastTitle As String = UC_Title.Content.children(0).text
        Dim strURL As String = UC_URL.Content.children(0).text
        Dim strUser As String = UC_User.Content.children(0).text
        Dim strPassword As String = UC_Passwort.Content.children(0).password
        Dim lngActivate As Long
        ' 0 means active and -1 inactive, mirroring the check made when the form is filled.
        If TS_Activate.IsOn Then lngActivate = 0 Else lngActivate = -1

        Dim dt As SqlDataReader
        ' Looks up an existing WMS-Server row for the current client with this title. Single
        ' quotes are doubled so the value stays inside the SQL string literal.
        Dim strSQL As String = "SELECT secondFieldValue, FieldValue, thirdFieldValue, fourthFieldValue, FieldIdentity
        FROM tblFieldValue
        WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server') AND (secondFieldValue = N'" & Replace(strLastTitle, "'", "''") & "')"
        Dim cmd = New SqlCommand(strSQL, conn_SQL)
        dt = cmd.ExecuteReader

        ' When a row matches, its URL, user, password and activation are updated in place.
        ' Otherwise a new row is inserted.
        If dt.HasRows Then
            strSQL = "UPDATE tblFieldValue SET FieldValue='" & Replace(strURL, "'", "''") & "', Fieldidentity=" & lngActivate & ", thirdFieldValue='" & Replace(strUser, "'", "''") & "', fourthFieldValue='" & Replace(strPassword, "'", "''") & "'
            WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'WMS-Server') AND (SecondFieldValue = '" & Replace(strLastTitle, "'", "''") & "')"
            SQL.ExecuteSQLString(strSQL, conn_SQL, 0, Nothing)
        Else
            ' The dictionary values are already SQL literal text. Strings are wrapped in quotes
            ' with inner quotes doubled, so O'Neil becomes 'O''Neil'. Numbers go in bare.
            Dim d As New Dictionary(Of String, String)
            d.Add("FieldValue", "'" & Replace(strURL, "'", "''") & "'")
            d.Add("Group", "'WMS-Server'")
            d.Add("FieldIdentity", lngActivate)
            d.Add("CLientID", lngActClientID)
            d.Add("secondFieldValue", "'" & Replace(strLastTitle, "'", "''") & "'")
            d.Add("thirdFieldValue", "'" & Replace(strUser, "'", "''") & "'")
            d.Add("fourthFieldValue", "'" & Replace(strPassword, "'", "''") & "'")
            SQL.InsertInto("tblFieldValue", d, conn_SQL)
        End If
        dt.Close()

        ' Reloads the map after the stored server list changes. It then calls SwitchLockScreen
        ' with the same arguments as the Close button.
        Member_Page_Gmap.LoadMap()
        SwitchLockScreen("WMS", "", True)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("WMS", "", True)
    End Sub

    ''' <summary>
    ''' Asks for confirmation in a MahApps dialog with no animation and Nein focused by default.
    ''' Deletion proceeds only on a nonzero result, which Ja gives; Nein returns Negative (0) and
    ''' does nothing.
    ''' </summary>
    Private Async Sub btnDeleteWMSServer_Click(sender As Object, e As RoutedEventArgs)

        Dim mySettings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein",
                .DefaultButtonFocus = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Negative,
                .AnimateHide = False, .AnimateShow = False}
        Dim sMsg As MahApps.Metro.Controls.Dialogs.MessageDialogResult = Await _
            MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(
                System.Windows.Application.Current.MainWindow, "WMS-Server löschen", "Möchten Sie den ausgewählten WMS-Server wirklich löschen?", MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
        If sMsg Then


            ' Deletes by the title currently in the text box for the current client. If the title
            ' was edited after loading, a different row is targeted than the one shown on opening.
            SQL.ExecuteSQLString("DELETE FROM tblFieldValue
        WHERE tblFieldValue.ClientID = " & lngActClientID & " AND tblFieldValue.secondFieldValue ='" & Replace(CStr(UC_Title.Content.children(0).text), "'", "''") & "' AND tblFieldValue.[Group] ='WMS-Server'", conn_SQL, 0, Nothing)

            ' Same refresh and close sequence as after saving.
            Member_Page_Gmap.LoadMap()
            SwitchLockScreen("WMS", "", True)

        End If
    End Sub
End Class
