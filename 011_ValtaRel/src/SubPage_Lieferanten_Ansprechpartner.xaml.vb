' Edits one supplier contact record. On initialization the page either loads an existing row by
' the ID passed in the shared open-argument string, or prepares a new record under the current
' main page's ID, then fills the salutation combo box. Saving runs the shared plausibility check,
' then gathers the input controls into lstCheckChanges, which both database functions read, so it
' must be filled before either is called. Existing records must pass a dependency-check stored
' procedure before the update runs; new records go straight to the insert. Both procedures receive
' pipe-separated ID|column|value strings as a table-valued parameter.
Imports cyneren.base
Imports MahApps.Metro.Controls

Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Threading.Tasks

Public Class SubPage_Lieferanten_Ansprechpartner
    ''' <summary>
    ''' Table and key column used only to build the SELECT that loads an existing record into the
    ''' page's fields.
    ''' </summary>
    Private strSaveTablename As String = "tblLieferantenAnsprech"
    Private strTableIDField As String = "AnsprechJD"

    Private lngActID As Long
    Private lngActParentID As Long
    ''' <summary>
    ''' Starts as True and is set again in Page_Initialized; it chooses between the insert path and
    ''' the dependency-check plus update path in btnSave_Click.
    ''' </summary>
    Private boolNew As Boolean = True
    ''' <summary>
    ''' Filled by btnSave_Click and read by GetSaveValues in both SQL functions; it is cleared at
    ''' the start of each save so controls from an earlier attempt are not sent twice.
    ''' </summary>
    Private lstCheckChanges As New List(Of Object)
    Private cbo_Anrede As ComboBox
    ''' <summary>
    ''' Form Initializing
    ''' </summary>
    Private Sub Page_Initialized(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A non-empty open-argument string means an existing record is being edited; its text is
        ' converted implicitly to Long, so a non-numeric value would throw here.
        If Len(strActOpenArgs) > 0 Then
            lngActID = strActOpenArgs
            ' Cleared after use so a page opened later does not pick up the same ID and open in
            ' edit mode.
            strActOpenArgs = ""

            SetFields_SubPage("SELECT * FROM " & strSaveTablename & " WHERE " & strTableIDField & " = " & lngActID, Me)

            boolNew = False
        Else
            ' For a new record, the parent ID comes from the currently active main page and is
            ' written into the text box inside UC_ID so it is saved with the other fields.
            lngActParentID = DicMainPages(lngActDBObjectID).getactid
            UC_ID.Content.children(0).text = lngActParentID
            boolNew = True
        End If

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            SetComboboxen(SQLConn)
        End Using
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)
        cbo_Anrede = UC_Anrede.Content.children(0)
        ' Writes to the shared strSQL variable. It lists each distinct trimmed salutation already
        ' used by contacts with a non-zero, non-null supplier key, skipping blank salutations, so
        ' the combo offers existing values.
        strSQL = "SELECT DISTINCT LTRIM(RTRIM(AnsprechAnrede)) AS AnsprechAnrede
        FROM dbo.tblLieferantenAnsprech
        WHERE NULLIF(LieferantJD, 0) IS NOT NULL AND NULLIF(LTRIM(RTRIM(AnsprechAnrede)), '') IS NOT NULL
        ORDER BY AnsprechAnrede"

        SetValues.SetComboSource(cbo_Anrede, strSQL, "AnsprechAnrede|Text", "AnsprechAnrede", "AnsprechAnrede", SQLConn)
    End Sub

    ''' <summary>
    ''' Kill Form
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)
    End Sub


    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' CheckBeforeSave returns an empty string when all checks pass; otherwise the text is
        ' shown, nothing is saved, and the page stays as it is.
        Dim strOut As String = CheckBeforeSave(Me)

        If Len(strOut) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strOut, "Ok", "", "", "")
        Else

            lstCheckChanges.Clear()
            For Each Child In FindLogicalChildren(Of UserControl)(Me)
                If lstUC.Contains(Child.GetType.Name) Then
                    ' For a new record only controls holding text are collected, so empty fields
                    ' are not inserted; for an existing record every control is collected and
                    ' passed to GetSaveValues.
                    If boolNew Then
                        If Len(Child.content.children(0).text) > 0 Then
                            lstCheckChanges.Add(Child.Content.children(0))
                        End If
                    Else
                        lstCheckChanges.Add(Child.Content.children(0))
                    End If
                End If
            Next

            If boolNew Then
                Dim lngTemp = Await SQL_SaveOrUpdate(If(boolNew, 0, lngActID), lngActYear)
            Else
                ' A False result from the dependency check skips the update, but the column
                ' refresh and Abort below still run.
                If Await SQL_CheckAbhaengigkeiten(If(boolNew, 0, lngActID), lngActYear) Then
                    Dim lngTemp = Await SQL_SaveOrUpdate(If(boolNew, 0, lngActID), lngActYear)
                End If
            End If

            RefreshSingleFlexiColumn()
            Abort(Nothing, Nothing)

        End If
    End Sub

    Private Async Function SQL_CheckAbhaengigkeiten(ByVal lngID As Long,
                                                    ByVal Year As Long) As Task(Of Boolean)
        Dim boolAns As Boolean = True

        ' A new record has no dependencies to check, so the ID 0 case returns True without calling
        ' the database.
        If lngID = 0 Then
            Return boolAns
        End If

        Dim lstChanges As List(Of String)

        If lngID = 0 Then
            lstChanges = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        Else
            lstChanges = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        End If

        Try
            Dim objSQLProc As New clsSQL_Proc

            objSQLProc.ProcName = "dbo.Lieferanten_checkForDependenciesAnsprech"
            objSQLProc.TableTypeName = "dbo.tblt_Lieferanten_ValuesAnsprech"
            objSQLProc.ProcParameterName = "@lieferAnsprechValuesToCheckForDepend"

            objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("AnsprechJD", GetType(Integer)))
            objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("lieferAnsprechColumnName", GetType(String)))
            objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("lieferAnsprechValue", GetType(String)))

            For i As Integer = 0 To lstChanges.Count - 1
                objSQLProc.CreateRow()
                objSQLProc.SetRowValue("AnsprechJD", Split(lstChanges(i), "|")(0))
                objSQLProc.SetRowValue("lieferAnsprechColumnName", Split(lstChanges(i), "|")(1))
                ' The limit of 3 keeps any pipes inside the value; for example "5|Col|x|y" yields
                ' ID "5", column "Col" and value "x|y".
                objSQLProc.SetRowValue("lieferAnsprechValue", Split(lstChanges(i), "|", 3)(2))
                objSQLProc.AddRow(objSQLProc.DataRow)
            Next

            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True),
            cmd As SqlCommand = New SqlCommand(objSQLProc.ProcName, conn)
                cmd.CommandType = System.Data.CommandType.StoredProcedure
                Dim param = cmd.Parameters.AddWithValue(objSQLProc.ProcParameterName, objSQLProc.DT)
                param.SqlDbType = SqlDbType.Structured
                param.TypeName = objSQLProc.TableTypeName

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Dim lngResults As Long

                    ' Only the first result set is inspected; later sets are stepped over by
                    ' NextResult until none remain.
                    Do
                        If lngResults = 0 Then
                            If reader.HasRows Then
                                Do While reader.Read()
                                    ' The first row whose msgType is "error", in any letter case,
                                    ' ends the check with False; with no such row the check
                                    ' returns True.
                                    If CStr(reader.Item("msgType")).ToLower = "error" Then
                                        Return False
                                    End If
                                Loop
                            End If
                        End If
                        lngResults += 1
                    Loop While reader.NextResult
                End Using
            End Using

        Catch ex As Exception
            ' A failure while building or running the check is shown to the user and counted as a
            ' failed check, so the update is not run.
            MsgBox(ex.Message)
            boolAns = False
        End Try

        Return boolAns
    End Function
    Private Async Function SQL_SaveOrUpdate(ByVal lngID As Long,
                                          ByVal Year As Long) As Task(Of Long)

        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim lngRes As Long

        Dim lstChanges As List(Of String)

        If lngID = 0 Then
            lstChanges = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        Else
            lstChanges = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        End If

        Dim objSQLProc As New clsSQL_Proc

        ' ID 0 selects the insert procedure, whose table type has no AnsprechJD column; the update
        ' procedure gets that column added so each row names the record it changes.
        If lngID = 0 Then
            objSQLProc.ProcName = "dbo.Lieferanten_InsertAnsprech"
            objSQLProc.TableTypeName = "dbo.tblt_Lieferanten_ValuesToInsertAnsprech"
            objSQLProc.ProcParameterName = "@lieferAnsprechValuesToInsert"
        Else
            objSQLProc.ProcName = "dbo.Lieferanten_UpdateAnsprech"
            objSQLProc.TableTypeName = "dbo.tblt_Lieferanten_ValuesAnsprech"
            objSQLProc.ProcParameterName = "@lieferAnsprechValuesToUpdate"
            objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("AnsprechJD", GetType(Integer)))
        End If

        objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("lieferAnsprechColumnName", GetType(String)))
        objSQLProc.DT.Columns.Add(objSQLProc.CreateColumn("lieferAnsprechValue", GetType(String)))

        For i As Integer = 0 To lstChanges.Count - 1
            objSQLProc.CreateRow()
            If lngID <> 0 Then
                objSQLProc.SetRowValue("AnsprechJD", Split(lstChanges(i), "|")(0))
            End If
            objSQLProc.SetRowValue("lieferAnsprechColumnName", Split(lstChanges(i), "|")(1))
            objSQLProc.SetRowValue("lieferAnsprechValue", Split(lstChanges(i), "|", 3)(2))
            objSQLProc.AddRow(objSQLProc.DataRow)
        Next

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' The procedure runs inside a ReadCommitted transaction, which is committed only after
            ' every result row has been read and rolled back if anything throws.
            Dim SQLTrans = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            ' Create objComm
            Using SQLcmd = New SqlClient.SqlCommand(objSQLProc.ProcName, SQLConn, SQLTrans)
                SQLcmd.CommandType = System.Data.CommandType.StoredProcedure
                Dim param = SQLcmd.Parameters.AddWithValue(objSQLProc.ProcParameterName, objSQLProc.DT)
                param.SqlDbType = SqlDbType.Structured
                param.TypeName = objSQLProc.TableTypeName
                SQLcmd.Parameters.AddWithValue("@userID", lngActUserID)

                Try
                    Using reader = SQLcmd.ExecuteReader()

                        ' strMsgType keeps the type of the last row read, so the outcome below
                        ' follows the final row: rows "ok" then "error" give 0 with the error text
                        ' shown, while "error" then "ok" return the ID.
                        While reader.Read
                            Dim TempNr As String = reader.Item("msgNumber")
                            strMsgType = reader.Item("msgType")

                            Select Case strMsgType.ToLower
                                Case "ok"
                                    ' An "ok" row whose text is numeric carries the record ID; if
                                    ' several do, the last one wins.
                                    If IsNumeric(reader.Item("msgText")) Then
                                        lngRes = reader.Item("msgText")
                                    End If

                                Case "warning"

                                Case "error"
                                    ' Error texts are joined line by line so all messages appear
                                    ' in one message box.
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = reader.Item("msgText")
                                    Else
                                        strMsgText &= vbNewLine & reader.Item("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    SQLTrans.Commit()
                Catch ex As Exception
                    ' An exception is reported through the same path as an "error" row returned by
                    ' the procedure.
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using

        'Rückmeldung
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngRes
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "")
                Return 0
            ' Warnings, an empty result or any other message type return 0 without showing a
            ' message.
            Case Else
                Return 0
        End Select

    End Function

End Class
