Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports ValtaRel.clsMain_Personaldaten_Tabs

Partial Public Class MainPage_Personaldaten
    Inherits Page

#Region "Eigene Funktionen"
#Region "Speichern"
    ''' <summary>
    ''' Asks the dependency procedure whether the pending changes may be saved. It returns True
    ''' unless an error message arrives, a warning is declined, or an exception occurs. A new record
    ''' (lngID 0) skips the check.
    ''' </summary>
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        Dim boolOK As Boolean = True
        If lngID = 0 Then Return boolOK
        Dim strMsgText, strMGType As String
        Dim lngCounter As Long = 0
        strMGType = ""
        Dim lstSaveValues As List(Of String)
        ' Each entry has the form "ID|column|value". The value is split with a limit of 3, so
        ' "12|Name|A|B" yields 12, "Name" and "A|B", keeping pipes inside values.
        lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, "", Date.MinValue, True)
        'Speichern
        Try
            Dim oSQLProc As New clsSQL_Proc
            oSQLProc.ProcName = "dbo.Personaldaten_checkForDependenciesWithValidation"
            oSQLProc.TableTypeName = "dbo.tblt_Personaldaten_Values"
            oSQLProc.ProcParameterName = "@persValuesToValidateAndCheckForDepend"
            'add columns and data types as defined in your type
            oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("PersID", GetType(Integer)))
            oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("persColumnName", GetType(String)))
            oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("persValue", GetType(String)))
            ' One table row per entry, with columns in the order the table type
            ' dbo.tblt_Personaldaten_Values defines.
            For i = 0 To lstSaveValues.Count - 1
                oSQLProc.CreateRow()
                oSQLProc.SetRowValue("PersID", Split(lstSaveValues(i), "|")(0))
                oSQLProc.SetRowValue("persColumnName", Split(lstSaveValues(i), "|")(1))
                oSQLProc.SetRowValue("persValue", Split(lstSaveValues(i), "|", 3)(2))
                oSQLProc.AddRow(oSQLProc.DataRow)
            Next
            Using conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using command As SqlCommand = New SqlCommand(oSQLProc.ProcName, conn)
                    command.CommandType = CommandType.StoredProcedure
                    ' A DataTable is sent as a table-valued parameter only with
                    ' SqlDbType.Structured and the matching TypeName.
                    Dim parameter As SqlParameter = command.Parameters.AddWithValue(oSQLProc.ProcParameterName, oSQLProc.DT)
                    parameter.SqlDbType = SqlDbType.Structured
                    parameter.TypeName = oSQLProc.TableTypeName
                    Using myReader As SqlDataReader = command.ExecuteReader()
                        With myReader
                            ' The first result set (lngCounter 0) holds messages. Every later set
                            ' that has rows holds dependencies, which are sent on to
                            ' Personaldaten_updateDependencies over the same connection.
                            Do
                                If lngCounter = 0 Then
                                    'alle erstes ResultSet (der Countermessages)
                                    If .HasRows Then
                                        While .Read
                                            strMGType = CStr(!msgType)
                                            ' An error shows its text and ends the check at once.
                                            ' For a warning, "Ja" goes on to the next message,
                                            ' while "Nein" ends the check with False.
                                            If strMGType.ToLower = "error" Then
                                                ' hier Fehlermeldung ausgeben und Speicherversuch abbrechen
                                                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", CStr(!msgText), "Ok")
                                                Return False
                                            ElseIf strMGType.ToLower = "warning" Then
                                                Dim res = Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", CStr(!msgText), "Ja", "Nein")
                                                If res = False Then
                                                    ' boolDelete is set only when CheckIsDeleted returns
                                                    ' False for this page.
                                                    If CheckIsDeleted(MainPagePropertys, "löschen|") = False Then
                                                        Me.MainPagePropertys.boolDelete = True
                                                    End If
                                                    Return False
                                                End If
                                            End If
                                        End While
                                    End If
                                Else
                                    'alle nächsten Meldungen
                                    If lngCounter > 0 AndAlso .HasRows = True Then
                                        'Hier Warnungen updaten
                                        oSQLProc = New clsSQL_Proc
                                        ' A fresh clsSQL_Proc is built per dependency result set,
                                        ' so each set goes out in its own call.
                                        oSQLProc.ProcName = "dbo.Personaldaten_updateDependencies"
                                        oSQLProc.TableTypeName = "dbo.tblt_Personaldaten_checkForDependenciesResult"
                                        oSQLProc.ProcParameterName = "@dependenciesToUpdate"
                                        'add columns and data types as defined in your type
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("persId", GetType(Integer)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("tableName", GetType(String)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("ColumnName", GetType(String)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("dependentTableName", GetType(String)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("dependentColumnName", GetType(String)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("currentValue", GetType(String)))
                                        oSQLProc.DT.Columns.Add(oSQLProc.CreateColumn("newValue", GetType(String)))

                                        ' CStr on a NULL column throws, and the Catch below then
                                        ' turns the whole check into False.
                                        While myReader.Read
                                            oSQLProc.CreateRow()
                                            oSQLProc.SetRowValue("persId", CStr(!persId))
                                            oSQLProc.SetRowValue("tableName", CStr(!tableName))
                                            oSQLProc.SetRowValue("ColumnName", CStr(!ColumnName))
                                            oSQLProc.SetRowValue("dependentTableName", CStr(!dependentTableName))
                                            oSQLProc.SetRowValue("dependentColumnName", CStr(!dependentColumnName))
                                            oSQLProc.SetRowValue("currentValue", CStr(!currentValue))
                                            oSQLProc.SetRowValue("newValue", CStr(!newValue))
                                            oSQLProc.AddRow(oSQLProc.DataRow)
                                        End While
                                        Using command2 As SqlCommand = New SqlCommand(oSQLProc.ProcName, conn)
                                            command2.CommandType = CommandType.StoredProcedure
                                            Dim parameter2 As SqlParameter = command2.Parameters.AddWithValue(oSQLProc.ProcParameterName, oSQLProc.DT)
                                            parameter2.SqlDbType = SqlDbType.Structured
                                            parameter2.TypeName = oSQLProc.TableTypeName
                                            command2.ExecuteNonQuery()
                                        End Using
                                    End If
                                End If
                                lngCounter = lngCounter + 1
                            Loop While .NextResult
                        End With
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any exception, including one from the update call, is shown in a message box and
            ' makes the result False.
            MsgBox(ex.Message)
            boolOK = False
        End Try
        Return boolOK
    End Function
    ''' <summary>
    ''' Treibt das Speichern voran
    ''' </summary>
    ''' <returns>ID des Datensatzes/Fehler (negative Zahl enthält Fehler)</returns>
    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim strMsg, strMGType, strMsgCollect, strMsgText As String
        Dim lngIntID As Long  'ID aus MSG
        strMsg = ""
        strMGType = ""
        strMsgCollect = ""

        'Save Part
        Dim lstSaveValues As List(Of String)
        ' A new record gets the client, year, user and current time. An update passes zeros and
        ' empty values for these.
        If lngID = 0 Then
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, Year, strActUsername, Now, False)
        Else
            lstSaveValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Date.MinValue, False)
        End If

        Dim strSQLValues As String = ""
        ' Entries are joined as they are and only the last character is cut, so the separator
        ' between VALUES rows comes from the entries themselves. An empty list leaves strSQLValues
        ' empty.
        For i = 0 To lstSaveValues.Count - 1
            strSQLValues = strSQLValues & lstSaveValues(i)
        Next
        If Len(strSQLValues) > 0 Then strSQLValues = Left(strSQLValues, Len(strSQLValues) - 1)
        'lngID = 0 = neuen Datensatz anlegen, sonst Datensatz updaten
        Dim strSQL As String = ""
        ' The batch declares a table variable of the procedure's type, fills it from strSQLValues,
        ' and runs the insert or update procedure with the current user ID.
        If lngID = 0 Then
            strSQL = "DECLARE @persValuesToInsert dbo.tblt_Personaldaten_ValuesToInsert
            INSERT INTO  @persValuesToInsert(persColumnName, persValue)
            VALUES " & strSQLValues & "
	        EXEC dbo.Personaldaten_Insert 
		    @persValuesToInsert  = @persValuesToInsert, @userID  = " & lngActUserID & ""
        Else
            strSQL = "DECLARE @persValuesToUpdate dbo.tblt_Personaldaten_Values
            INSERT INTO  @persValuesToUpdate(persId, persColumnName, persValue)
            VALUES " & strSQLValues & "
            EXEC dbo.Personaldaten_Update 
	        @persValuesToUpdate = @persValuesToUpdate, @userID  = " & lngActUserID & ""
        End If
        Dim lngNewID As Long
        Using connection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' The whole batch runs in one transaction. It commits only after every message row is
            ' read, and any exception rolls it back and is turned into an Error message.
            Dim transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Using command As SqlCommand = New SqlCommand(strSQL, connection, transaction)
                Try
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim msgNumber As String = CStr(reader.Item("msgNumber"))
                            strMGType = CStr(reader.Item("msgType"))
                            ' strMGType keeps only the last row's type after the loop, and that
                            ' type decides the outcome below. Error texts from all rows are joined
                            ' with line breaks.
                            Select Case strMGType.ToLower
                                Case "ok"
                                    'ID des neuen Datensatzes in lngNewID schreiben
                                    If IsNumeric(reader.Item("msgText")) = True Then
                                        lngNewID = CLng(reader.Item("msgText"))
                                    End If
                                Case "warning"
                                Case "error"
                                    If Len(strMsgCollect) = 0 Then
                                        strMsgCollect = CStr(reader.Item("msgText"))
                                    Else
                                        strMsgCollect = CStr(strMsgCollect & vbNewLine & reader.Item("msgText"))
                                    End If
                                Case Else
                            End Select
                        End While
                    End Using
                    transaction.Commit()
                Catch ex As Exception
                    strMGType = "Error"
                    strMsgCollect = ex.Message()
                    transaction.Rollback()
                End Try
            End Using
        End Using
        'Meldungen auswerten
        Select Case strMGType.ToLower
            ' "ok" returns the ID from msgText, or 0 if msgText was not numeric. "Error" from the
            ' Catch matches "error" after ToLower. Every path other than "ok" returns 0.
            Case "ok"
                Return lngNewID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgCollect, "Ok", "")
            Case "warning"
            Case Else
        End Select
        Return 0
    End Function
    Private Async Sub btnAutoHochzählen_Click(sender As Object, e As RoutedEventArgs)
        Dim res = Await ShowMessageBox(CurrentWindow, "Telematik-Nr. hochzählen", "Soll die Telematik-Nr. automatisch hochgezählt werden?", "Ja", "Nein")
        If res = False Then
            Exit Sub
        End If
        ' The user's "Ja" is needed before anything happens. The number is only written into the
        ' field and is stored later with the record.
        Using oSQLConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim lngCounter As Long = 0
            ' The next number is the highest RessourceNr plus one, e.g. 41 gives 42. With no rows,
            ' ISNULL makes it 0 + 1 = 1. The query has no client filter, so the maximum covers
            ' every row with a matching client.
            Dim strSQl = "SELECT 
            ISNULL(MAX(RessourceNr), 0) + 1 AS NächsteVerfügbareRessourceNr 
            FROM tblPersonaldetails PersID
            INNER JOIN dbo.tblClient clients ON clients.ClientID = PersID.ClientID"
            Using oCommand As New SqlCommand(strSQl, oSQLConnection)
                ' ExecuteReader runs on a pool thread through Task.Run, so the UI thread is not
                ' blocked while the query runs.
                Using reader = Await Task.Run(Function() oCommand.ExecuteReader)
                    While reader.Read
                        lngCounter = CLng(cyneren.base.Functions.Nz(reader.Item("NächsteVerfügbareRessourceNr"), 0))
                    End While
                End Using


            End Using
            ' The aggregate always returns one row, so the value is at least 1. The field keeps
            ' its content only if no row arrives.
            If lngCounter > 0 Then
                UC_RessourceNr.Content.children(0).text = lngCounter
            End If
        End Using
    End Sub

#End Region

#End Region

End Class
