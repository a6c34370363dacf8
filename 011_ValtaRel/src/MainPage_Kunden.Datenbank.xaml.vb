Imports System.Windows
Imports cyneren.base

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

#Region "DB-Access"
    ''' <summary>
    ''' Returns True when the save may go ahead, and False when validation fails, the user declines
    ''' or an exception occurs. The procedure's first result set carries messages. Each later result
    ''' set with rows lists dependent data that the user may confirm to update.
    ''' </summary>
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        Dim boolReturn As Boolean = True

        ' A record with ID 0 has no dependencies to check, so it passes at once without reading
        ' the pending changes.
        If lngID = 0 Then
            Return boolReturn
        End If

        Dim iMsgType As String = ""
        Dim strAbhaengigkeiten As List(Of String)
        If lngID = 0 Then
            strAbhaengigkeiten = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now(), True)
        Else
            ' Each returned entry is a pipe-separated string of customer number, column name and
            ' value, built from the pending changes list.
            strAbhaengigkeiten = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Nothing, True)
        End If
        ' With no pending changes there is nothing to validate, so the procedure is not called and
        ' the save may proceed.
        If strAbhaengigkeiten.Count = 0 Then
            Return True
        End If

        Try
            Dim prcSave As New clsSQL_Proc
            With prcSave
                .ProcName = "dbo.Kunden_checkForDependenciesWithValidation"
                .TableTypeName = "dbo.tblt_Kunden_Values"
                .ProcParameterName = "@KundenValuesToValidateAndCheckForDepend"

                .DT.Columns.Add(.CreateColumn("Kundennummer", GetType(Integer)))
                .DT.Columns.Add(.CreateColumn("KundeColumnName", GetType(String)))
                .DT.Columns.Add(.CreateColumn("KundeValue", GetType(String)))

                ' One table row is built per pending change, and the whole table is sent as a
                ' single table-valued parameter.
                For i = 0 To strAbhaengigkeiten.Count - 1
                    .CreateRow()
                    .SetRowValue("Kundennummer", Split(strAbhaengigkeiten(i), "|")(0))
                    .SetRowValue("KundeColumnName", Split(strAbhaengigkeiten(i), "|")(1))
                    ' The split is limited to three parts, so a value that contains pipes stays
                    ' whole: "42|Name|A|B" gives 42, "Name" and "A|B".
                    .SetRowValue("KundeValue", Split(strAbhaengigkeiten(i), "|", 3)(2))
                    .AddRow(.DataRow)
                Next

                Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                    Using cmd As New SqlClient.SqlCommand(prcSave.ProcName, conn)
                        cmd.CommandType = CommandType.StoredProcedure
                        ' Setting the Structured type and TypeName makes ADO.NET pass the
                        ' DataTable as the server table type named in TableTypeName.
                        Dim KundenValuesToValidateAndCheckForDepend = cmd.Parameters.AddWithValue(.ProcParameterName, .DT)
                        KundenValuesToValidateAndCheckForDepend.SqlDbType = SqlDbType.Structured
                        KundenValuesToValidateAndCheckForDepend.TypeName = .TableTypeName

                        Dim intCounter As Long

                        Using errRd As SqlClient.SqlDataReader = cmd.ExecuteReader

                            ' The Do...Loop While visits each result set once. intCounter counts
                            ' them, so 0 means the message set and any higher value a dependency
                            ' set.
                            Do
                                If intCounter = 0 Then
                                    If errRd.HasRows Then
                                        While errRd.Read
                                            ' Rows are handled in order, so an error ends the
                                            ' method at once and later rows are never shown.
                                            ' Message types other than error and warning are
                                            ' ignored.
                                            iMsgType = errRd("msgType")

                                            Select Case iMsgType.ToLower
                                                Case "error"
                                                    Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", errRd("msgText"), "Ok", "", "", "", 0)
                                                    Return False
                                                Case "warning"
                                                    ' Answering Ja moves on to the next row. Nein
                                                    ' cancels the save and, unless the record is already
                                                    ' marked deleted, sets boolDelete.
                                                    Dim boolAnswer As Boolean = Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", errRd("msgText"), "Ja", "Nein", "", "", 0)
                                                    If Not boolAnswer Then
                                                        If Not CheckIsDeleted(MainPagePropertys, "isdeleted|") Then
                                                            MainPagePropertys.boolDelete = True
                                                        End If
                                                        Return False
                                                    End If
                                            End Select
                                        End While
                                    End If
                                Else
                                    If intCounter > 0 Then
                                        If errRd.HasRows Then
                                            ' Any later result set with rows needs explicit
                                            ' confirmation. Declining cancels the whole save, even
                                            ' when earlier warnings were accepted.
                                            Dim boolAnswer As Boolean = Await ShowMessageBox(CurrentWindow, "Kunde ändern", "Soll der Kunde wirklich geändert werden?" & vbNewLine & "Alle erhobenen Daten werden dadurch angepasst!", "Ja", "Nein", "", "", 0)
                                            If boolAnswer = False Then
                                                Return False
                                            Else
                                                ' The outer With block keeps its reference to the
                                                ' first procedure object. This inner With, and the
                                                ' explicit prcSave references below, work on the new
                                                ' object for the update procedure.
                                                prcSave = New clsSQL_Proc
                                                With prcSave
                                                    .ProcName = "dbo.Kunden_updateDependencies"
                                                    .TableTypeName = "dbo.tblt_Kunden_checkForDependenciesResult"
                                                    .ProcParameterName = "@dependenciesToUpdate"

                                                    .DT.Columns.Add(.CreateColumn("Kundennummer", GetType(Integer)))
                                                    .DT.Columns.Add(.CreateColumn("tableName", GetType(String)))
                                                    .DT.Columns.Add(.CreateColumn("ColumnName", GetType(String)))
                                                    .DT.Columns.Add(.CreateColumn("dependentTableName", GetType(String)))
                                                    .DT.Columns.Add(.CreateColumn("dependentColumnName", GetType(String)))
                                                    .DT.Columns.Add(.CreateColumn("currentValue", GetType(String)))
                                                    .DT.Columns.Add(.CreateColumn("newValue", GetType(String)))
                                                    ' This reads the remaining rows of the current
                                                    ' result set, so each dependency row is copied one
                                                    ' to one into the update table.
                                                    While errRd.Read
                                                        .CreateRow()
                                                        .SetRowValue("Kundennummer", CStr(errRd("Kundennummer")))
                                                        .SetRowValue("tableName", CStr(errRd("tableName")))
                                                        .SetRowValue("ColumnName", CStr(errRd("ColumnName")))
                                                        .SetRowValue("dependentTableName", CStr(errRd("dependentTableName")))
                                                        .SetRowValue("dependentColumnName", CStr(errRd("dependentColumnName")))
                                                        .SetRowValue("currentValue", CStr(errRd("currentValue")))
                                                        .SetRowValue("newValue", CStr(errRd("newValue")))
                                                        .AddRow(.DataRow)
                                                    End While

                                                    'update now
                                                    Using cmdUpdate As New SqlClient.SqlCommand(prcSave.ProcName, conn)
                                                        cmdUpdate.CommandType = CommandType.StoredProcedure
                                                        Dim dependenciesToUpdate = cmdUpdate.Parameters.AddWithValue(prcSave.ProcParameterName, prcSave.DT)
                                                        dependenciesToUpdate.SqlDbType = SqlDbType.Structured
                                                        dependenciesToUpdate.TypeName = prcSave.TableTypeName
                                                        ' The update runs on the same connection while the
                                                        ' check reader is still open.
                                                        cmdUpdate.ExecuteNonQuery()
                                                    End Using
                                                End With
                                            End If
                                        End If
                                    End If
                                End If
                                intCounter += 1
                            Loop While errRd.NextResult()

                        End Using
                    End Using
                End Using

            End With
        Catch ex As Exception
            ' Any exception is shown and turns the result to False, so the save stops.
            MsgBox(ex.Message)
            boolReturn = False
        End Try

        Return boolReturn
    End Function
    ''' <summary>
    ''' Sends the pending changes to the insert or update procedure. Returns the ID from an ok
    ''' message, or 0 when the procedure reports an error, returns nothing usable, or an exception
    ''' occurs.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""

        Dim lngError As Long

        Dim strSQL As String = ""
        Dim strSQLValues As String = ""

        'fill For BusinessTerms
        Dim strFromBTValues As List(Of String)
        ' For a new record the client ID and the current time are passed on. For an existing
        ' record they are passed as 0 and Nothing. The entries are concatenated straight into a
        ' SQL VALUES list below.
        If lngID = 0 Then
            strFromBTValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Now(), False)
        Else
            strFromBTValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Nothing, False)
        End If

        Dim intI As Integer

        For intI = 0 To strFromBTValues.Count - 1
            strSQLValues = strSQLValues & strFromBTValues(intI)
        Next

        ' Dropping the last character removes the trailing separator of the final entry, e.g.
        ' "(a)," and "(b)," become "(a),(b)".
        If Len(strSQLValues) > 0 Then strSQLValues = Left(strSQLValues, Len(strSQLValues) - 1)

        ' With nothing to save, the ID passed in is returned unchanged and no connection is
        ' opened.
        If Len(strSQLValues) = 0 Then
            Return lngID
        Else
            ' ID 0 inserts through a two-column table variable. Any other ID updates through a
            ' three-column one that includes Kundennummer, so the entries must match that column
            ' count.
            If lngID = 0 Then
                strSQL = "DECLARE @valToInsert dbo.tblt_Kunden_ValuesToInsert
            INSERT INTO  @valToInsert(kundeColumnName, kundeValue)
            VALUES " & strSQLValues & "
	        EXEC dbo.Kunden_Insert
		    @kundenValuesToInsert  = @valToInsert, @userID  = " & lngActUserID & ""
            Else
                strSQL = "DECLARE @valToUpdate dbo.tblt_Kunden_Values
            INSERT INTO  @valToUpdate(Kundennummer, kundeColumnName, kundeValue)
            VALUES " & strSQLValues & "
            EXEC dbo.Kunden_Update
	        @kundenValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID & ""
            End If
        End If

        Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' The whole batch runs in one ReadCommitted transaction, which is rolled back only
            ' when an exception is thrown.
            Dim tran As SqlClient.SqlTransaction = conn.BeginTransaction(IsolationLevel.ReadCommitted)

            Using cmd As New SqlClient.SqlCommand(strSQL, conn, tran)

                Try

                    Using errRd As SqlClient.SqlDataReader = cmd.ExecuteReader

                        ' Each message row overwrites strMsgType, so the last row's type decides
                        ' the result below.
                        While errRd.Read
                            'get the ID back, if possible
                            Dim iMsgNumber As String = errRd("msgNumber")
                            strMsgType = errRd("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    ' An ok row carries the record's ID in msgText. A non-numeric
                                    ' text leaves lngError at its previous value, which is 0 if no
                                    ' number came.
                                    If IsNumeric(errRd("msgText")) Then
                                        lngError = errRd("msgText")
                                    End If
                                Case "warning"

                                ' Error texts are collected one per line, so all of them appear in
                                ' the single message box.
                                Case "error"
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = errRd("msgText")
                                    Else
                                        strMsgText = strMsgText & vbNewLine & errRd("msgText")
                                    End If
                            End Select
                        End While

                    End Using

                    ' The commit runs whenever reading ends without an exception, whatever message
                    ' types were returned.
                    tran.Commit()
                Catch ex As Exception
                    ' Forcing the type to Error makes the exception text appear in the message box
                    ' below and makes the method return 0.
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    tran.Rollback()
                End Try

            End Using

        End Using

        ' Example: an ok row followed by an error row gives "error", so the collected texts are
        ' shown and 0 is returned. With no rows, strMsgType stays empty and 0 is returned without
        ' a message.
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngError
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "", 0)
                Return 0
            Case Else
                Return 0
        End Select

    End Function
#End Region

#Region "Contexmenu"

    ''' <summary>
    ''' Deleting this client's executed marker makes FillBTsFirstTime run its one-time fill again
    ''' the next time it is called.
    ''' </summary>
    Private Async Sub MI_ResetBTFieldValue_Click(sender As Object, e As RoutedEventArgs)
        Dim answer As Boolean = Await ShowMessageBox(CurrentWindow, "Frage", "Sollen die FieldValues für die Kunden-Businessterms jetzt zurückgesetzt werden?", "Ja", "Nein", "", "", 0)
        If answer = True Then
            Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Functions.DeleteFieldValue(0, "", "executed", CStr(lngActClientID), "", "", "ValtaRel_KundenBTs", "", "", conn)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' After confirmation the salutations are updated first, then the business terms are filled,
    ''' which is skipped if this client's executed marker exists. Finally the grid is rebuilt for
    ''' the current record.
    ''' </summary>
    Private Async Sub MI_NewMask_Click(sender As Object, e As RoutedEventArgs)
        Dim boolAnswer As Boolean = Await ShowMessageBox(CurrentWindow, "Kunden für neue Logik anpassen", "Soll die neue Logik (Anrede, BT's etc. nun angewendet werden?", "Ja", "Nein", "", "", 0)
        If boolAnswer Then
            FillAndUpdateAnrede()
            FillBTsFirstTime()
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, MainPagePropertys.lngActID, -1, 0, False)
        End If

    End Sub
#End Region

End Class
