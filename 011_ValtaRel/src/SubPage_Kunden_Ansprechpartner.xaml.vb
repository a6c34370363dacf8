' Provides an edit page for a contact-person record ("Ansprech") in tblLieferantenAnsprech, opened
' either for an existing row or as a new row under the parent ID of the current main page.
' Page_Initialized decides the mode and fills the salutation combo box. btnSave_Click validates,
' collects the input controls into lstCheckChanges, and passes them through GetSaveValues to
' stored procedures as table-valued parameters. Existing rows must first pass a dependency-check
' procedure before the update runs. Every path that gets past validation ends by calling Abort,
' which switches the lock screen off.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports cyneren.base

Public Class SubPage_Kunden_Ansprechpartner
    ''' <summary>
    ''' Table and key column that Page_Initialized uses to build the SELECT that loads an existing
    ''' record.
    ''' </summary>
    Private strSaveTablename As String = "tblLieferantenAnsprech"
    Private strTableIDField As String = "AnsprechJD"
    Private lngActID As Long
    Private lngActParentID As Long
    ''' <summary>
    ''' Starts as True and is set again in Page_Initialized; btnSave_Click uses it to choose between
    ''' the insert path and the check-then-update path.
    ''' </summary>
    Private boolNew As Boolean = True
    ''' <summary>
    ''' Rebuilt on each save and read by GetSaveValues in both SQL functions, so it must be filled
    ''' before either one runs.
    ''' </summary>
    Private lstCheckChanges As New List(Of Object)

#Region "SubPage initialize"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' A non-empty global open argument means edit mode. It is cleared right after parsing so
        ' that the next page opened without an argument starts as a new record.
        If Len(strActOpenArgs) > 0 Then
            lngActID = CLng(strActOpenArgs)
            strActOpenArgs = ""
            SetFields_SubPage("SELECT * FROM " & strSaveTablename & " WHERE " & strTableIDField & " = " & lngActID, Me)
            boolNew = False
        Else
            ' New record: the parent ID comes from the main page registered under lngActDBObjectID
            ' and is written into the ID field. lngActParentID is only set on this branch.
            lngActParentID = DicMainPages.Item(lngActDBObjectID).getactid
            UC_ID.Content.children(0).text = lngActParentID
            boolNew = True
        End If
        'Combobox:
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            SetComboboxen(SQLConn)
        End Using
    End Sub
#End Region

#Region "Combobox einstellen"
    Dim cbo_Anrede As ComboBox
    Public Sub SetComboboxen(SQLConn As SqlConnection)
        'Combo Anrede:
        cbo_Anrede = CType(UC_Anrede.Content.children(0), ComboBox)
        ' NULLIF(KundenID, 0) IS NOT NULL drops rows whose KundenID is either 0 or NULL.
        ' Salutations are trimmed before DISTINCT, so ' Herr' and 'Herr' give one entry, and blank
        ' ones are left out.
        strSQL = "SELECT DISTINCT LTRIM(RTRIM(AnsprechAnrede)) AS AnsprechAnrede
        FROM dbo.tblLieferantenAnsprech
        WHERE NULLIF(KundenID, 0) IS NOT NULL AND NULLIF(LTRIM(RTRIM(AnsprechAnrede)), '') IS NOT NULL
        ORDER BY AnsprechAnrede"
        Call SetValues.SetComboSource(cbo_Anrede, strSQL, "AnsprechAnrede|Text", "AnsprechAnrede", "AnsprechAnrede", SQLConn)
    End Sub
#End Region

#Region "Buttons"
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Passing False switches the lock screen off for this module and page. btnSave_Click also
        ' calls this to leave the page after saving.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
#End Region

#Region "Tabcontrol wechseln"
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
#End Region

#Region "Speichern/Aktualisieren"
    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Edit mode without a record ID cannot be saved. The page is left without writing
        ' anything.
        If boolNew = False And lngActID = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fehler!", "Ok")
            Abort(Nothing, Nothing)
            Exit Sub
        End If
        ' A non-empty message from CheckBeforeSave keeps the page open so the user can correct the
        ' input.
        Dim strErrorMsg As String = CheckBeforeSave(Me)
        If Len(strErrorMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strErrorMsg, "Ok")
            Exit Sub
        End If
        lstCheckChanges.Clear()

        Dim UC As Object
        ' Combo boxes and toggle switches are always collected, so clearing them still sends a
        ' value. Other controls are collected only when their text is non-empty; appending Nothing
        ' turns a null text into an empty string first.
        For Each UC In FindLogicalChildren(Of Controls.UserControl)(Me)
            If lstUC.Contains(UC.GetType.Name) Then
                Select Case UC.GetType
                    Case GetType(UC_Combobox)
                        lstCheckChanges.Add(UC.Content.children(0))
                    Case GetType(UC_ToggleSwitch)
                        lstCheckChanges.Add(UC.Content.children(0))
                    Case Else
                        If Len(UC.Content.children(0).text & Nothing) > 0 Then
                            lstCheckChanges.Add(UC.Content.children(0))
                        End If
                End Select
            End If
        Next

        Dim lngID As Long
        ' New rows are inserted directly. Existing rows are updated only if
        ' SQL_CheckAbhaengigkeiten returns True.
        If boolNew = True Then
            lngID = Await SQL_SaveOrUpdate(If(boolNew = True, 0, lngActID), lngActYear)
        Else
            If Await SQL_CheckAbhaengigkeiten(If(boolNew = True, 0, lngActID), lngActYear) = True Then
                lngID = Await SQL_SaveOrUpdate(If(boolNew = True, 0, lngActID), lngActYear)
            End If
        End If

        ' This and Abort run whatever the save result was, including a failed dependency check.
        RefreshSingleFlexiColumn()
        Abort(Nothing, Nothing)
    End Sub

    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Long, Year As Long) As Task(Of Boolean)
        Dim boolReturn As Boolean = True
        ' New records (ID 0) have nothing to check, so they pass at once.
        If lngID = 0 Then
            Return boolReturn
        End If
        Dim strMessage As String = ""
        Dim strMsgType As String = ""
        Dim strMsgNumber As String = ""
        Dim lngResultSet As Long
        Dim strToCheckList As List(Of String)
        If lngID = 0 Then
            strToCheckList = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        Else
            strToCheckList = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        End If
        Try
            Dim Proc As New clsSQL_Proc
            Proc.ProcName = "dbo.Kunden_checkForDependenciesAnsprech"
            Proc.TableTypeName = "dbo.tblt_Kunden_ValuesAnsprech"
            Proc.ProcParameterName = "@KundenAnsprechValuesToCheckForDepend"

            Proc.DT.Columns.Add(Proc.CreateColumn("AnsprechJD", GetType(Integer)))
            Proc.DT.Columns.Add(Proc.CreateColumn("KundenAnsprechColumnName", GetType(String)))
            Proc.DT.Columns.Add(Proc.CreateColumn("KundenAnsprechValue", GetType(String)))

            For i As Integer = 0 To strToCheckList.Count - 1
                Proc.CreateRow()
                ' Each entry has the form ID|column|value. The value is split with a limit of 3 so
                ' that it may itself contain "|": "17|AnsprechName|A|B" gives 17, AnsprechName and
                ' "A|B".
                Proc.SetRowValue("AnsprechJD", Split(strToCheckList(i), "|")(0))
                Proc.SetRowValue("KundenAnsprechColumnName", Split(strToCheckList(i), "|")(1))
                Proc.SetRowValue("KundenAnsprechValue", Split(strToCheckList(i), "|", 3)(2))
                Proc.AddRow(Proc.DataRow)
            Next

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLComm As New SqlCommand(Proc.ProcName, SQLConn)
                    SQLComm.CommandType = CommandType.StoredProcedure
                    With SQLComm.Parameters.AddWithValue(Proc.ProcParameterName, Proc.DT)
                        .SqlDbType = SqlDbType.Structured
                        .TypeName = Proc.TableTypeName
                    End With
                    Using SQLRead As SqlDataReader = SQLComm.ExecuteReader
                        Do
                            ' Only the first result set is inspected. Any row in it with msgType
                            ' "error" returns False at once, and the Using blocks close the reader
                            ' and connection.
                            If lngResultSet = 0 AndAlso SQLRead.HasRows Then
                                Do While SQLRead.Read
                                    strMsgType = CStr(SQLRead("msgType")).ToLower
                                    Select Case strMsgType
                                        Case "error"
                                            Return False
                                    End Select
                                Loop
                            End If
                            lngResultSet = lngResultSet + 1
                        Loop While SQLRead.NextResult
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            boolReturn = False
        End Try
        Return boolReturn
    End Function

    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)
        Dim strMsgType As String = ""
        Dim strMsgText As String = ""
        Dim strMsgNumber As String = ""
        Dim lngSingleID As Long
        Dim strSQL As String = ""
        Dim strToInsertList As List(Of String)
        If lngID = 0 Then
            strToInsertList = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        Else
            strToInsertList = GetSaveValues(lstCheckChanges, lngID, , , , , True)
        End If

        Dim Proc As New clsSQL_Proc
        ' The insert type has no AnsprechJD column, while the update type carries it first. Rows
        ' must match whichever column set is chosen here.
        If lngID = 0 Then
            'Insert:
            Proc.ProcName = "dbo.Kunden_InsertAnsprech"
            Proc.TableTypeName = "dbo.tblt_Kunden_ValuesToInsertAnsprech"
            Proc.ProcParameterName = "@KundenAnsprechValuesToInsert"
        Else
            'Update:
            Proc.ProcName = "dbo.Kunden_UpdateAnsprech"
            Proc.TableTypeName = "dbo.tblt_Kunden_ValuesAnsprech"
            Proc.ProcParameterName = "@KundenAnsprechValuesToUpdate"
            Proc.DT.Columns.Add(Proc.CreateColumn("AnsprechJD", GetType(Integer)))
        End If
        Proc.DT.Columns.Add(Proc.CreateColumn("KundenAnsprechColumnName", GetType(String)))
        Proc.DT.Columns.Add(Proc.CreateColumn("KundenAnsprechValue", GetType(String)))

        For i As Integer = 0 To strToInsertList.Count - 1
            ' Split with a limit of 3, the same as in the check, so a value containing "|" stays
            ' whole in arrParts(2).
            Dim arrParts() As String = Split(strToInsertList(i), "|", 3)
            Proc.CreateRow()
            If lngID <> 0 Then
                Proc.SetRowValue("AnsprechJD", arrParts(0))
            End If
            Proc.SetRowValue("KundenAnsprechColumnName", arrParts(1))
            Proc.SetRowValue("KundenAnsprechValue", arrParts(2))
            Proc.AddRow(Proc.DataRow)
        Next
        strSQL = Proc.ProcName

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' The procedure runs inside a ReadCommitted transaction on the same connection, and
            ' the command must be bound to it.
            Dim FromRessouceManager As SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLComm As New SqlCommand(strSQL, SQLConn, FromRessouceManager)
                SQLComm.CommandType = CommandType.StoredProcedure
                With SQLComm.Parameters.AddWithValue(Proc.ProcParameterName, Proc.DT)
                    .SqlDbType = SqlDbType.Structured
                    .TypeName = Proc.TableTypeName
                End With
                SQLComm.Parameters.AddWithValue("@userID", lngActUserID)
                Try
                    Using SQLRead As SqlDataReader = SQLComm.ExecuteReader()
                        ' strMsgType keeps the type of the last row read, and that alone decides
                        ' the result below. Error texts from all error rows are joined with line
                        ' breaks.
                        Do While SQLRead.Read
                            strMsgNumber = CStr(SQLRead("msgNumber"))
                            strMsgType = CStr(SQLRead("msgType"))
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    ' On "ok" the new or updated ID comes back in msgText. A
                                    ' non-numeric text leaves lngSingleID at 0.
                                    If IsNumeric(SQLRead("msgText")) Then
                                        lngSingleID = CLng(SQLRead("msgText"))
                                    End If
                                Case "warning"
                                    'do nothing, Insert succeded, but ID is missing
                                Case "error"
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = SQLRead("msgText")
                                    Else
                                        strMsgText = strMsgText & vbNewLine & SQLRead("msgText")
                                    End If
                            End Select
                        Loop
                    End Using
                    ' The transaction is committed once all rows have been read without an
                    ' exception, whatever the message types were. A rollback happens only in the
                    ' Catch.
                    FromRessouceManager.Commit()
                Catch ex As Exception
                    strMsgType = "Error"
                    strMsgText = ex.Message
                    FromRessouceManager.Rollback()
                End Try
            End Using
        End Using

        ' Returns the ID only on "ok". "error" shows the collected texts and returns 0, and any
        ' other type, such as "warning", returns 0 silently.
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngSingleID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok")
                Return 0
            Case Else
                Return 0
        End Select

    End Function
#End Region


End Class
