' Deletes all objects and inspection data of one Kataster picked by the user for the current
' client, then rebuilds placeholder entries. A first connection lists the client's Kataster for an
' input dialog, and the entered ID is checked against that list before any confirmation is asked.
' On a second connection the order reminders linked to the Kataster are optionally collected
' first, because they are found through the rows deleted next. Child tables are then cleared
' before their parents, and the field-value groups are optionally emptied and re-seeded. Last,
' each collected order goes through Auftrag_Delete in its own transaction, and the errors are
' gathered into a single summary message.
Imports System.ComponentModel.Composition
Imports System.Data.SqlClient
Imports System.Drawing.Text
Imports System.Net.Mail
Imports System.Reflection.Emit
Imports System.Windows
Imports System.Windows.Threading
Imports DinoSQL.Tables
Imports DocuploadAPI.ApiClient
Imports DocuploadAPI.Model
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.SimpleChildWindow
Imports Microsoft.VisualBasic.FileIO
Imports OsmSharp
Imports Syncfusion.Data.Extensions
Imports Windows.UI.Xaml.Documents

Partial Public Class clsDynamicAdminFunctions
    Inherits PropertyChangedMeldungImpl

    ''' <summary>
    ''' Async Sub, so the caller does not wait for it, and an exception that is not caught inside
    ''' one of the Try blocks ends the method partway through.
    ''' </summary>
    Public Async Sub DeleteKatasterdaten() 'Löschung der Katasterdaten für vorgegebenes Kataster

        ' Text of the selection list, one "ID = name" line per row read, shown in the input
        ' dialog.
        Dim strDBInhalte As String = ""
        Dim dictKataster As New Dictionary(Of Long, String)
        ' Set only while still 0, so it keeps the first ID read, which under the ORDER BY is the
        ' lowest; it prefills the dialog and stays 0 when the client has no Kataster.
        Dim lngLastKatasterID As Long = 0
        Dim lngNumOK As Long = 0
        ' Collects only the failures of the order reset loop; failures in the delete steps are
        ' shown at once through MsgBox instead.
        Dim strFehler As String = ""
        ' This connection only serves the selection list and is disposed before any dialog is
        ' awaited.
        Using connInfo As SqlConnection = dinob.Base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The grouping keeps one row per ID and name, and HAVING restricts the rows to the
            ' current client; one ID can still appear with several names.
            Using cmd As New SqlCommand("SELECT tblObjectKataster.ObjectKatasterID, tblObjectServerKontrollField.KatasterName" & vbCrLf &
            "FROM tblObjectKataster INNER JOIN tblObjectServerKontrollField ON tblObjectKataster.ObjectKatasterStandardID = tblObjectServerKontrollField.ObjectKatasterStandardID" & vbCrLf &
            "GROUP BY tblObjectKataster.ObjectKatasterID, tblObjectServerKontrollField.KatasterName, tblObjectKataster.ClientID" & vbCrLf &
            "HAVING (tblObjectKataster.ClientID = " & lngActClientID & ")" & vbCrLf &
            "ORDER BY tblObjectKataster.ObjectKatasterID", connInfo)
                Using r As SqlDataReader = cmd.ExecuteReader
                    While r.Read
                        strDBInhalte &= r("ObjectKatasterID") & " = " & r("KatasterName") & vbCrLf

                        If lngLastKatasterID = 0 Then lngLastKatasterID = r("ObjectKatasterID")

                        ' Guards against an ID that is returned with more than one name: the first
                        ' name read is kept and the later ones only show up in the list text.
                        If Not dictKataster.ContainsKey(r("ObjectKatasterID")) Then dictKataster.Add(r("ObjectKatasterID"), r("KatasterName"))
                    End While
                End Using
            End Using
        End Using

        ' DefaultText gets the Long converted to text, so the dialog opens with the lowest ID
        ' already filled in.
        Dim SettingsKataster As New LoginDialogSettings With {.AffirmativeButtonText = "Daten löschen", .NegativeButtonText = "Abbrechen", .AnimateHide = False, .AnimateShow = False, .DefaultText = lngLastKatasterID, .NegativeButtonVisibility = Visibility.Visible}
        Dim strResult As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Kataster auswählen", "Tragen Sie die ID des Katasters ein, von welchem Sie die Daten löschen möchten:" & vbCrLf & strDBInhalte, SettingsKataster)

        ' A cancelled input dialog returns Nothing, which ends the method here.
        If strResult = Nothing Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Return
        End If

        ' IsNumeric also accepts decimals, so the conversion below can still round a value.
        If Not IsNumeric(strResult) Then
            Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Return
        End If

        ' Implicit conversion to Long rounds half to even; for example, "12.5" becomes 12, and the
        ' dictionary check then decides whether 12 is a listed Kataster.
        Dim lngKatasterID As Long = strResult
        If Not dictKataster.ContainsKey(lngKatasterID) Then
            Await ShowMessageBox(CurrentWindow, "Kataster nicht gefunden", "Das Kataster konnte nicht gefunden werden." & vbCrLf & "Vorgang wird abgebrochen.", "Ok", "", "", "", 0)
            Return
        End If

        ' Final confirmation; a No here returns before the second connection is opened, so nothing
        ' has been changed yet.
        If Await ShowMessageBox(CurrentWindow, "Daten von Kataster '" & dictKataster(lngKatasterID) & "' löschen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) = False Then Return

        Using connInfo As SqlConnection = dinob.Base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Stays Nothing unless the user also wants the order data removed; the loop after the
            ' deletes tests for that.
            Dim lngAuftList As List(Of Long)

            ' The order IDs must be read now, because the query joins through tblObjectKontrolle
            ' and tblObject, whose rows are deleted further down.
            If Await ShowMessageBox(CurrentWindow, "Auftragsdaten von Kataster '" & dictKataster(lngKatasterID) & "' löschen", "Sollen auch die Auftragsdaten zu dem Kataster gelöscht werden?", "Ja", "Nein", "", "", 0) = True Then
                SetLoadingMainWindowMini(True, "Auftragsdaten sammeln...", 30, True)

                ' Each order ID is kept for the reset loop after the deletes.
                lngAuftList = New List(Of Long)
                Using cmdBackup As New SqlCommand("SELECT DISTINCT tblAuftragserinnerung.AuftragsErinnID, tblAuftragserinnerung.Auftrag" & vbCrLf &
                    "FROM tblAuftragserinnerung" & vbCrLf &
                    "INNER JOIN tblObjectKontrolle ON tblAuftragserinnerung.AuftragsErinnID = tblObjectKontrolle.AuftragsErinnID INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID" & vbCrLf &
                    "WHERE tblObject.ObjectKatasterID = @KatasterID", connInfo)
                    cmdBackup.Parameters.AddWithValue("@KatasterID", lngKatasterID)
                    Using r As SqlDataReader = cmdBackup.ExecuteReader
                        While r.Read
                            Dim lngAuftragserinnerungsID As Long = r("AuftragsErinnID")
                            Dim strAuftrag As String = Nz(r("Auftrag"), Nothing)
                            lngAuftList.Add(r("AuftragsErinnID"))

                            ' Empty or missing order text is left as it is; other text is written
                            ' back shortened.
                            If Len(strAuftrag) > 0 Then
                                ' The value is handed to UpdateTable already wrapped in single
                                ' quotes, so apostrophes are stripped first. In this branch the
                                ' text is cut to 400 characters with no ellipsis.
                                If InStr(strAuftrag, "'") > 0 Then
                                    'Apostroph entfernen
                                    strAuftrag = Replace(strAuftrag, "'", "")
                                    If Len(strAuftrag) >= 400 Then strAuftrag = Left(strAuftrag, 400)
                                    Dim dictxAuftrag As New Dictionary(Of String, String)
                                    dictxAuftrag.Add("Auftrag", "'" & strAuftrag & "'")
                                    dinob.Base.SQL.UpdateTable("tblAuftragserinnerung", "AuftragsErinnID", lngAuftragserinnerungsID, "", dictxAuftrag, connInfo)
                                Else
                                    ' Without an apostrophe, text of 400 or more characters is cut
                                    ' and "..." is added; a 500-character text becomes 403
                                    ' characters, and one of exactly 400 also gets the ellipsis.
                                    If Len(strAuftrag) >= 400 Then
                                        strAuftrag = Left(strAuftrag, 400) & "..."
                                    End If
                                    Dim dictxAuftrag As New Dictionary(Of String, String)
                                    dictxAuftrag.Add("Auftrag", "'" & strAuftrag & "'")
                                    dinob.Base.SQL.UpdateTable("tblAuftragserinnerung", "AuftragsErinnID", lngAuftragserinnerungsID, "", dictxAuftrag, connInfo)
                                End If
                            End If
                        End While
                    End Using
                End Using
            End If

            ' From here on every step runs on the second connection, which stays open until the
            ' order loop has finished.
            SetLoadingMainWindowMini(True, "Kataster wird zurückgesetzt...", 30, True)

            Dim strKataster As String = ""

            'Get Katastername
            Dim strQuery As String = "SELECT tblObjectServerKontrollField.Katastername FROM tblObjectServerKontrollField INNER JOIN tblObjectKataster ON tblObjectKataster.ObjectKatasterStandardID = tblObjectServerKontrollField.ObjectKatasterStandardID WHERE tblObjectKataster.ObjectKatasterID=@ObjectKatasterStandardID AND tblObjectServerKontrollField.ClientID=@ClientID AND tblObjectServerKontrollField.DinobKunde=@DinobKunde"
            Using cmd As New SqlCommand(strQuery, connInfo)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@ObjectKatasterStandardID", lngKatasterID)
                cmd.Parameters.AddWithValue("@DinobKunde", strActKunde)
                Using r As SqlDataReader = cmd.ExecuteReader
                    While r.Read
                        ' This name is the base for every field-value group built below.
                        strKataster = r("Katastername")
                    End While
                End Using
                'Kontrolldetails löschen
                strQuery = "DELETE tblObjectKontrollDetail" & vbCrLf &
                    "FROM dbo.tblObject" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrolle ON tblObjectKontrolle.ObjectID = tblObject.ObjectID" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrollRelation ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrollDetail ON tblObjectKontrollDetail.ObjectKontrollDetailID = tblObjectKontrollRelation.ObjectkontrollDetailID" & vbCrLf &
                    "WHERE tblObject.ObjectKatasterID = " & lngKatasterID & " AND tblObject.deleteDate IS NULL AND tblObject.deleteUserID = 0"
                Try

                    ' Details are reached through tblObjectKontrollRelation, so they have to go
                    ' before the relations; a failure only shows a message, and the next step
                    ' still runs.
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                'KontrollRelation löschen
                strQuery = "DELETE tblObjectKontrollRelation" & vbCrLf &
                    "FROM dbo.tblObject" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrolle ON tblObjectKontrolle.ObjectID = tblObject.ObjectID" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrollRelation ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID" & vbCrLf &
                    "WHERE tblObject.ObjectKatasterID = " & lngKatasterID & " AND tblObject.deleteDate IS NULL AND tblObject.deleteUserID = 0"
                Try
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                'Photos löschen
                strQuery = "DELETE tblObjectPhoto" & vbCrLf &
                    "FROM dbo.tblObject" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrolle ON tblObjectKontrolle.ObjectID = tblObject.ObjectID" & vbCrLf &
                    "INNER JOIN dbo.tblObjectPhoto ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID" & vbCrLf &
                     "WHERE tblObject.ObjectKatasterID = " & lngKatasterID & " AND tblObject.deleteDate IS NULL AND tblObject.deleteUserID = 0"
                Try
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                'Kontrolle löschen
                strQuery = "DELETE tblObjectKontrolle" & vbCrLf &
                    "FROM dbo.tblObject" & vbCrLf &
                    "INNER JOIN dbo.tblObjectKontrolle ON tblObjectKontrolle.ObjectID = tblObject.ObjectID" & vbCrLf &
                    "WHERE tblObject.ObjectKatasterID = " & lngKatasterID & " AND tblObject.deleteDate IS NULL AND tblObject.deleteUserID = 0"
                Try
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                'Objekte löschen
                strQuery = "DELETE " & vbCrLf &
                    "FROM dbo.tblObject" & vbCrLf &
                    "WHERE tblObject.ObjectKatasterID = " & lngKatasterID & ""
                Try
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                ' Run after the object rows are gone and outside any Try, so an error here leaves
                ' the method.
                dinob.Base.SQL.ExecuteStoredProcedure("Kataster_FillFirstGenValues", connInfo, Nothing, 0, "")
                'Fieldvalues löschen

                strQuery = "DELETE FROM tblFieldValue" & vbCrLf &
                           "WHERE [Group] = 'KatasterCheck'"

                Try
                    dinob.Base.SQL.ExecuteSQLString(strQuery, connInfo, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                ' The loading overlay is hidden before the next question dialogs appear.
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

                If Await ShowMessageBox(CurrentWindow, "Kontrollarten löschen", "Möchten Sie die Kontrollarten ebenfalls löschen?", "Ja", "Nein", "", "", 0) = True Then
                    strQuery = "DELETE " & vbCrLf &
                    "FROM tblFieldValue" & vbCrLf &
                    "WHERE ClientID = " & lngActClientID & " AND [Group] = @Group"
                    Try
                        Using cmdKontrollart As New SqlCommand(strQuery, connInfo)
                            ' Group name example: a Kataster named "Strasse" gives
                            ' "Kataster_Straße|Kontrollart"; every "ss" in the name is replaced.
                            cmdKontrollart.Parameters.AddWithValue("@Group", "Kataster_" & Replace(strKataster, "ss", "ß") & "|Kontrollart")
                            cmdKontrollart.ExecuteNonQuery()
                        End Using
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    ' After the group is emptied, an Ersterfassung entry is written back to the
                    ' same group.
                    dinob.Base.Functions.SetFieldValue("", "Ersterfassung", lngActClientID, "0", "", "Kataster_" & Replace(strKataster, "ss", "ß") & "|Kontrollart", "", "", connInfo)
                End If

                If Await ShowMessageBox(CurrentWindow, "Objektarten löschen", "Möchten Sie die Objektarten ebenfalls löschen?", "Ja", "Nein", "", "", 0) = True Then
                    ' The ObjectArt group has no "Kataster_" prefix, unlike the Kontrollart group,
                    ' and this delete sits outside a Try, so a SQL error ends the method.
                    strQuery = "DELETE " & vbCrLf &
                    "FROM tblFieldValue" & vbCrLf &
                    "WHERE ClientID = @ClientID  AND [Group] = @Group"

                    Using cmdObjectArt As New SqlCommand(strQuery, connInfo)
                        cmdObjectArt.Parameters.AddWithValue("@ClientID", lngActClientID)
                        cmdObjectArt.Parameters.AddWithValue("@Group", Replace(strKataster, "ss", "ß") & "|ObjectArt")
                        cmdObjectArt.ExecuteNonQuery()

                    End Using

                    ' Writes a Testobjekt entry back into the emptied ObjectArt group.
                    dinob.Base.Functions.SetFieldValue("#404040", "Testobjekt", lngActClientID, "0", "", Replace(strKataster, "ss", "ß") & "|ObjectArt", "", "", connInfo)
                End If

                ' Runs whatever the answers to the two questions above were.
                dinob.Base.Kataster.AddDummyObject(lngKatasterID, Replace(strKataster, "ss", "ß"), lngActClientID, lngActUserID, False, connInfo)

            End Using

            ' Receives the numeric msgText of every "ok" row returned by Auftrag_Delete.
            Dim lngAuftrList As New List(Of Long)

            If Not IsNothing(lngAuftList) Then
                SetLoadingMainWindowMini(True, "Auftragsdaten werden zurückgesetzt...", 30, True)

                For i = 0 To lngAuftList.Count - 1
                    ' The division is done as a Double and rounded to Long; with 3 orders the
                    ' steps are 33, 67 and 100, so the text is only updated at 100, while with 20
                    ' orders it changes every second order.
                    Dim progress As Long = ((i + 1) / lngAuftList.Count) * 100
                    If progress Mod 10 = 0 Then
                        SetLoadingMainWindowMini(True, "Auftragsdaten werden zurückgesetzt (" & progress & "%)", 30, True)
                    End If

                    ' The batch declares a table variable of the type
                    ' dbo.tblt_Auftrag_AuftragsErinnID, puts a single order ID into it and passes
                    ' it to Auftrag_Delete together with the current user ID.
                    strQuery = "DECLARE @valToInsert dbo.tblt_Auftrag_AuftragsErinnID
                    INSERT INTO  @valToInsert(AuftragsErinnID)
                    VALUES (" & lngAuftList(i) & ")
	                EXEC dbo.Auftrag_Delete
		            @auftIdsToDelete  = @valToInsert, @userID  = " & lngActUserID

                    ' One transaction per order, so a failing order is rolled back alone and the
                    ' loop goes on with the next one; the command has to be given the transaction
                    ' because the connection has one pending.
                    Dim mytrans As SqlTransaction = connInfo.BeginTransaction(IsolationLevel.ReadCommitted)
                    Using mycmd As New SqlCommand(strQuery, connInfo, mytrans)
                        Try
                            Using dr As SqlClient.SqlDataReader = mycmd.ExecuteReader
                                While dr.Read

                                    ' The procedure reports its results as rows; lowering the case
                                    ' makes the match on "ok" and "error" case-insensitive, and
                                    ' other types are skipped.
                                    Dim strNewMessage As String = CStr(dr("msgType")).ToLower

                                    Select Case strNewMessage
                                        Case "ok"
                                            If IsNumeric(dr("msgText")) Then
                                                lngNumOK += 1
                                                lngAuftrList.Add(dr("msgText"))
                                            End If
                                        Case "error"

                                            Dim strOutText As String = dr("msgText")
                                            strFehler &= strOutText & vbCrLf

                                    End Select

                                End While
                            End Using
                            ' Commit comes after the reader's Using block ends, because the
                            ' transaction cannot be committed while a reader is still open on the
                            ' connection.
                            mytrans.Commit()
                        Catch x As System.Exception
                            ' The exception text joins the collected errors so the final message
                            ' lists it along with the procedure's own error rows.
                            mytrans.Rollback()
                            strFehler &= x.Message & vbCrLf
                        End Try
                    End Using
                Next
            End If

        End Using

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

        ' Only errors from the order loop lead to the error summary; the delete steps have already
        ' reported their own.
        If strFehler <> "" Then
            Await ShowMessageBox(CurrentWindow, "Fehler", "Beim Zurücksetzen der Auftragsdaten sind Fehler aufgetreten:" & vbCrLf & strFehler, "Ok", "", "", "", 0)
        Else
            Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)
        End If

    End Sub

End Class
