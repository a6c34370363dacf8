' Provides a page for editing the free-text remark of one tele-assignment record. On
' initialization it reads the record and source IDs and the grid control from the shared
' DicMainPages entry of the active object, then loads any stored remark into the text box. Saving
' asks for confirmation and counts existing rows for the ID. An existing row is updated, or
' deleted when the text is empty, and a missing row is inserted. Afterwards it rebuilds the grid
' and calls Abort, which passes False to SwitchLockScreen.
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Microsoft.Win32

Public Class SubPage_Einsatzmanager_TeleBemerkung

    Private lngTeleEinsatzID As Long
    Private lngSourceID As Long
    Private UCFlexi As UC_Flexi
    Private blnLoadFailed As Boolean

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' These IDs must be set before GetTeleBemerkung runs, because lngTeleEinsatzID is its
        ' query parameter and SaveData reuses it.
        lngTeleEinsatzID = DicMainPages(lngActDBObjectID).MainPagePropertys.lngActID
        lngSourceID = DicMainPages(lngActDBObjectID).MainPagePropertys.lngSourceID
        UCFlexi = DicMainPages(lngActDBObjectID).GetUC_Flexi
        GetTeleBemerkung()

        Dim dgFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi
        ' With three rows selected, for example, the banner reads "Die Änderung wird bei 3
        ' Einsätzen angewendet"; with one or none it stays collapsed.
        If dgFlexi.SelectedItems.Count > 1 Then
            UC_infoBorder.UC_Title = "Die Änderung wird bei " & dgFlexi.SelectedItems.Count & " Einsätzen angewendet"
            UC_infoBorder.Visibility = Visibility.Visible
        Else
            UC_infoBorder.Visibility = Visibility.Collapsed
        End If


    End Sub

    Private Sub GetTeleBemerkung()
        Dim strBemerko As String = ""
        Try
            Dim sqlstring As String = "SELECT TeleEinsatzBemerkungen FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID=@EinsatzID"

            Using sqlco As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                                                                    strActDatabase,
                                                                    strActSQLUser,
                                                                    strActSQLPassword,
                                                                    5L,
                                                                    True,
                                                                    True,
                                                                    Nothing,
                                                                    -1)
                Using sqlcmd As New SqlCommand(sqlstring, sqlco)
                    sqlcmd.Parameters.AddWithValue("@EinsatzID", lngTeleEinsatzID)
                    Using dr As SqlDataReader = sqlcmd.ExecuteReader
                        ' When no row exists, strBemerko stays empty, so the box opens blank.
                        If dr.Read Then
                            ' A DBNull value leaves the text empty; other exceptions block saving.
                            If Not IsDBNull(dr("TeleEinsatzBemerkungen")) Then
                                strBemerko = CStr(dr("TeleEinsatzBemerkungen"))
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            blnLoadFailed = True
            MsgBox(ex.Message)
        End Try
        ' This runs after a failed load too, leaving the box empty. The first child of the
        ' control's content is the text element that SaveData also reads.
        UCTeleBemerkung.Content.children(0).text = strBemerko
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' SaveData is an Async Sub and calls Abort itself once the user has answered.
        SaveData()

    End Sub

    ''' <summary>
    ''' e is optional so SaveData can call this directly as well as through Click.
    ''' </summary>
    Private Sub Abort(sender As Object, Optional e As RoutedEventArgs = Nothing)
        ' Passes the module name and this page's navigation source to SwitchLockScreen with False.
        ' The early returns in SaveData and its normal end all finish here.
        SwitchLockScreen(strActModul,
                         NavigationService.Source.ToString,
                         False)
    End Sub

    Private Async Sub SaveData()
        ' The flag keeps a failed load, which showed an empty box, from overwriting or deleting
        ' the stored remark.
        If blnLoadFailed Then
            MsgBox("Die Bemerkung konnte nicht geladen werden.")
            Abort(Nothing)
            Return
        End If
        ' Choosing "Nein" returns False, so nothing is written and the page closes through Abort.
        If Not Await ShowMessageBox(CurrentWindow,
                                     "Bemerkung speichern",
                                     "Soll diese Bemerkung nun gespeichert werden?",
                                     "Ja", "Nein", "", "", 0) Then
            Abort(Nothing)
            Return
        End If
        Using sqlConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                            strActDatabase,
                            strActSQLUser,
                            strActSQLPassword,
                            5L,
                            True,
                            True,
                            Nothing,
                            -1)
            ' The row count decides the branch below: greater than zero means update or delete,
            ' zero means insert.
            Dim checkExistsQuery As String = "SELECT COUNT(*) FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID = @TeleEinsatzID"
            Dim exists As Boolean
            Using checkCmd As New SqlCommand(checkExistsQuery, sqlConn)
                checkCmd.Parameters.AddWithValue("@TeleEinsatzID", lngTeleEinsatzID)
                exists = CInt(checkCmd.ExecuteScalar()) > 0
            End Using

            ' Fills a table-valued variable with one row that names the target column and carries
            ' the new text. The update and insert procedures take this variable.
            Dim sqlStr As String =
                    "DECLARE @values dbo.tblt_tele_ValuesEinsatzBemerkungen;

                INSERT INTO @values (
                    teleEinsatzId,
                    einsatzBemerkungenColumnName,
                    einsatzBemerkungenValue
                )
                VALUES
                (
                    @teleEinsatzId,
                    'TeleEinsatzBemerkungen',
                    @bemerkung
                );"
            If exists Then
                If Len(UCTeleBemerkung.Content.children(0).text) > 0 Then
                    sqlStr = sqlStr & "
                        EXEC dbo.tele_update_EinsatzBemerkungen
                        @bemerkValuesToUpdate = @values,
                        @userId = @userId,
                        @throwError = 1;"
                Else
                    ' Empty text on an existing row replaces the whole batch with a delete. That
                    ' batch never references @bemerkung.
                    sqlStr =
                        "
                        DECLARE @idsToDelete dbo.tblt_teleEinsatzIds;

                        INSERT INTO @idsToDelete (
                            TeleEinsatzID
                        )
                        VALUES (
                            @teleEinsatzId
                        );

                        EXEC dbo.tele_delete_EinsatzBemerkungen
                             @bemerkIdsToDelete = @idsToDelete,
                             @userId = @userId,
                             @throwError = 1;"
                End If
            Else
                ' With no stored row and no text there is nothing to insert, so the user is told
                ' and the page closes.
                If Len(UCTeleBemerkung.Content.children(0).text) = 0 Then
                    Await ShowMessageBox(CurrentWindow,
                                     "Keine Bemerkung",
                                     "Es wurde keine Bemerkung angegeben.",
                                     "Ok", "", "", "", 0)
                    Abort(Nothing)
                    Return
                Else
                    sqlStr = sqlStr & "
                    EXEC dbo.tele_insert_EinsatzBemerkungen
                         @bemerkValuesToInsert = @values,
                         @userId = @userId,
                         @throwError = 1;"
                End If
            End If

            Using sqlcmd As New SqlCommand(sqlStr, sqlConn)
                sqlcmd.Parameters.AddWithValue("@teleEinsatzId", lngTeleEinsatzID)
                ' This condition matches the branches above. @bemerkung is added only when the
                ' batch uses it: for an update with text, or for an insert, since the empty-insert
                ' case has already returned.
                If Not exists OrElse Len(UCTeleBemerkung.Content.children(0).text) > 0 Then
                    sqlcmd.Parameters.AddWithValue("@bemerkung", UCTeleBemerkung.Content.children(0).text)
                End If

                sqlcmd.Parameters.AddWithValue("@userId", lngActUserID)

                ' Errors raised by the procedures (they are called with @throwError = 1) are only
                ' shown. The grid is still rebuilt and Abort still runs afterwards.
                Try
                    sqlcmd.ExecuteNonQuery()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
        End Using

        ' Rebuilds the grid through the shared UC_Flexi with the current module, source and object
        ' IDs and the edited record's ID, so the saved remark shows up.
        UCFlexi.BuildGrid(strActModul, lngSourceID, lngActDBObjectID, True, lngTeleEinsatzID, -1L, 0L, True)
        Abort(Nothing)
    End Sub


    ''' <summary>
    ''' Forwards to SetMTCForecolor with the same arguments.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
End Class
