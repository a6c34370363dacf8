' Lets the user add a supplementary remark to a record. Page_Initialized reads two IDs from the
' shared open-argument string and shows the existing remark stored under the first one. It also
' ties the save button to whether the input box has text. Saving sends only the new text, with the
' second ID and the current user ID, to a stored procedure. It then leaves the page through Abort
' and refreshes the main page of the current object.
Imports cyneren.base

Public Class SubPage_Einsatzmanager_ChangeErgaenzungen

    Private TeBloErgänzung As TextBox
    Private TeBloOldErgänzung As TextBox
    Private TeleGPSID, BisTeleGPSID As Long

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' The open arguments must hold two values separated by a pipe: the first is used to read
        ' the old remark, the second to save. They are cleared afterwards so the next page opened
        ' does not reuse them.
        TeleGPSID = Split(strActOpenArgs, "|")(0)
        BisTeleGPSID = Split(strActOpenArgs, "|")(1)
        strActOpenArgs = ""

        TeBloErgänzung = UC_Textbox.Content.children(0)
        AddHandler TeBloErgänzung.TextChanged, AddressOf SomethingChanged

        TeBloOldErgänzung = TeBloOldErgaenzung.Content.children(0)
        TeBloOldErgänzung.Text = GetOldErgaenzung()

    End Sub

    Private Sub SomethingChanged(sender As Object, e As TextChangedEventArgs)

        ' Save stays disabled while the new remark is empty.
        If Len(TeBloErgänzung.Text) > 0 Then
            btnSave.IsEnabled = True
        Else
            btnSave.IsEnabled = False
        End If

    End Sub

    Private Function GetOldErgaenzung() As String

        Dim strSQL As String = "SELECT TeleBemerkung " & _
                               "FROM vw_TeleSchaeden " & _
                               "where TeleGPSID=@TeleGPSID"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
                Using SQLReader As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    ' With no matching row, the function ends without a value and returns Nothing.
                    If SQLReader.Read Then

                        Return Functions.Nz(SQLReader.Item("TeleBemerkung"), Nothing)

                    End If
                End Using
            End Using
        End Using

    End Function

    Private Sub Abort(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        Dim newText As String = TeBloErgänzung.Text

        ' Old and new text together may not exceed 500 characters. For example, 480 existing plus
        ' 30 new gives 510, so a message is shown and nothing is written.
        If (Len(newText + TeBloOldErgänzung.Text) > 500) Then
            Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Zeichenlänge überschritten", "Die Zeichenlänge wurde überschritten." & vbCrLf & "Es sind maximal 500 Zeichen erlaubt.", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Dim strSQL As String = "EXEC [dbo].[Create_Streck_Bemerkungen] " & vbCrLf &
                                "         @BisTeleGPSID = @BisTeleGPSID, " & vbCrLf &
                                "         @Bemerkung = @Bemerkung," & vbCrLf &
                                "         @intUserID = @intUserID"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@BisTeleGPSID", BisTeleGPSID)
                SQLCmd.Parameters.AddWithValue("@Bemerkung", newText)
                SQLCmd.Parameters.AddWithValue("@intUserID", lngActUserID)
                SQLCmd.ExecuteNonQuery()
            End Using
        End Using

        ' The main page for the current object then reloads its damage info and grid. LoadEinsatz
        ' is skipped for object ID 169.
        Abort(sender, e)
        DicMainPages.Item(lngActDBObjectID).FillSchadenInfo
        DicMainPages.Item(lngActDBObjectID).RefreshFlexi
        If (lngActDBObjectID <> 169) Then DicMainPages.Item(lngActDBObjectID).LoadEinsatz

    End Sub

End Class
