' Shows the stored "ValtaRel_Settings" rows as toggle switches and writes their on/off states back
' to the database on save. LoadElements first looks for rows belonging to the current user. If
' there are none, it loads the rows stored under user id "0" and records this in
' boolFindUserIDInSettings. BtnSave_Click then either updates the loaded rows by id or inserts new
' rows for the current user. Both Abort and save leave the page through SwitchLockScreen with the
' current navigation source.
Imports System.Data.SqlClient
Imports System.Windows

Public Class SubPage_Settings

    ''' <summary>
    ''' True while the controls hold the current user's own rows, so each Tag is an updatable row
    ''' id. LoadElements sets it to False when it falls back to the user "0" rows.
    ''' </summary>
    Private boolFindUserIDInSettings As Boolean = True

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lst_Sets As List(Of List(Of String)) = cyneren.base.Functions.GetFieldValue_Settings(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", SQLConn)
            If lst_Sets.Count = 0 Then
                boolFindUserIDInSettings = False
                lst_Sets = cyneren.base.Functions.GetFieldValue_Settings("0", "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", SQLConn)
            End If
            For i As Integer = 0 To lst_Sets.Count - 1
                ' Column 7 holds the control type, compared case-insensitively. Rows of any other
                ' type get no control and are never saved.
                If lst_Sets(i)(7).ToLower = "toggleswitch" Then
                    ' Column 8 must read "Title|SubTitle". Without a "|", Split returns one
                    ' element and index 1 throws. Tag keeps column 1, which save reads back as the
                    ' row id.
                    Dim newUC_Toggle As New UC_SettingsToggleSwitch With {.UC_Title = Split(lst_Sets(i)(8), "|")(0), .UC_SubTitle = Split(lst_Sets(i)(8), "|")(1), .Tag = lst_Sets(i)(1), .Margin = New Thickness(0, 2.5, 0, 2.5)}
                    ' Column 0 is the stored value and must be text CBool accepts, such as the
                    ' "True" or "False" that save writes with ToString.
                    newUC_Toggle.UC_IsOn = CBool(lst_Sets(i)(0))
                    SP_Elements.Children.Add(newUC_Toggle)
                End If
            Next
        End Using
    End Sub

    Private Sub Abort(sender As Object, e As Windows.RoutedEventArgs)
        SwitchLockScreen("", NavigationService.Source.ToString, False)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As Windows.RoutedEventArgs)
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            For i As Integer = 0 To SP_Elements.Children.Count - 1
                Dim element As UIElement = SP_Elements.Children(i)

                ' Controls are matched by type name, so only toggle switches are written back.
                If element.GetType.Name = "UC_SettingsToggleSwitch" Then
                    Dim UC_Setting As UC_SettingsToggleSwitch = element
                    Dim lngSetID As Long = UC_Setting.Tag
                    If boolFindUserIDInSettings Then
                        cyneren.base.Functions.UpdateFieldValue(lngSetID, "", "", "", "", "", "", "", "", "FieldValue", UC_Setting.UC_IsOn.ToString, False, SQLConn)
                    Else
                        ' Builds the insert for the current user with the same "Title|SubTitle"
                        ' text, so the next load finds these rows.
                        cyneren.base.Functions.SetFieldValue(lngActUserID, UC_Setting.UC_IsOn.ToString, lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "ToggleSwitch", UC_Setting.UC_Title & "|" & UC_Setting.UC_SubTitle, SQLConn)
                    End If
                End If
            Next
        End Using
        SwitchLockScreen("", NavigationService.Source.ToString, False)
    End Sub

End Class
