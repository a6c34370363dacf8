' Edits one row of dbo.tblÜberstundenVorjahr for a person from a sub-window. Page_Initialized
' takes the person number and row ID from the active main page. A nonzero ID switches the page to
' edit mode and fills the three inputs from UTage, ÜStd and Bemerkung. BtnSave_Click, reached by
' the button or the Return key, validates the inputs, then inserts or updates according to that
' mode and closes the window. ReturnedValue tells the caller the outcome: Nothing after Abort, an
' empty list after a save.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class SubPage_UrlaubÜberstunden

    ''' <summary>
    ''' Result read by the opener after the window closes; it stays Nothing until a successful save
    ''' sets it, and Abort sets it back to Nothing.
    ''' </summary>
    Private _returnValue As List(Of String)
    Private strPersNr As String
    Private lngÜID As Long
    ''' <summary>
    ''' True until Page_Initialized finds a nonzero ÜID; BtnSave_Click uses it to choose between
    ''' INSERT and UPDATE.
    ''' </summary>
    Private boolNew As Boolean = True

    Public Property ReturnedValue As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(ReturnedValue As List(Of String))
            _returnValue = ReturnedValue
        End Set
    End Property

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        strPersNr = DicMainPages(lngActDBObjectID).MainPagePropertys.strActID
        lngÜID = DicMainPages(lngActDBObjectID).GetÜID
        ' ÜID 0 means there is no existing row, so the page stays in insert mode with empty
        ' inputs.
        If lngÜID <> 0 Then
            boolNew = False
            Dim strSQL As String
            strSQL = "SELECT ÜID, ÜStd,UTage,Bemerkung FROM dbo.tblÜberstundenVorjahr WHERE ÜID=@ÜID"
            Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using sqlcmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                    sqlcmd.Parameters.AddWithValue("@ÜID", lngÜID)
                    Using reader = sqlcmd.ExecuteReader
                        If reader.Read = True Then
                            ' Each input is the first child inside the Content of its user
                            ' control; only Bemerkung passes an explicit empty-string fallback to
                            ' Functions.Nz.
                            UC_Urlaub.Content.children(0).text = Functions.Nz(reader("UTage"))
                            UC_Überstunden.Content.children(0).text = Functions.Nz(reader("ÜStd"))
                            UC_Bemerkungen.Content.children(0).text = Functions.Nz(reader("Bemerkung"), "")
                        End If
                    End Using
                End Using
            End Using
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Nothing, unlike the empty list set after saving, marks a cancelled edit for the caller.
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs)
        ' Return runs the same handler as the save button, so the same validation applies.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' A non-empty string from CheckBeforeSave means validation failed; the window stays open
        ' and nothing is written.
        If Len(Mod_PageSettings.CheckBeforeSave(Me, False, True)) > 0 Then
            Exit Sub
        End If
        If boolNew = True Then
            Dim strSQL As String
            ' A new row also gets the person number as Name, the active year and client, and
            ' isAutoUebernahme 0; the UPDATE branch leaves those columns untouched.
            strSQL = "INSERT INTO dbo.tblÜberstundenVorjahr ([Name],[UTage],[ÜStd],[Bemerkung],[Year],[ClientID],[isAutoUebernahme],[User],[Timestamp]) " &
                     "VALUES (@Name,@UTage,@ÜStd,@Bemerkung,@Year,@ClientID,@isAutoUebernahme,@User,@Timestamp)"
            Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using sqlcmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                    sqlcmd.Parameters.AddWithValue("@Name", strPersNr)
                    ' Input texts go through Functions.Nz with 0 as its second argument and are
                    ' sent as strings.
                    sqlcmd.Parameters.AddWithValue("@UTage", CStr(Functions.Nz(UC_Urlaub.Content.children(0).text, 0)))
                    sqlcmd.Parameters.AddWithValue("@ÜStd", CStr(Functions.Nz(UC_Überstunden.Content.children(0).text, 0)))
                    sqlcmd.Parameters.AddWithValue("@Bemerkung", CStr(Functions.Nz(UC_Bemerkungen.Content.children(0).text, "")))
                    sqlcmd.Parameters.AddWithValue("@Year", lngActYear)
                    sqlcmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                    sqlcmd.Parameters.AddWithValue("@isAutoUebernahme", 0)
                    sqlcmd.Parameters.AddWithValue("@User", strActUsername)
                    sqlcmd.Parameters.AddWithValue("@Timestamp", Functions.FormatDateToSQLDateTime(Now))
                    sqlcmd.ExecuteNonQuery()
                End Using
            End Using


        Else
            Dim strSQL As String
            strSQL = "UPDATE dbo.tblÜberstundenVorjahr SET [UTage]=@UTage, [ÜStd]=@ÜStd, [Bemerkung]=@Bemerkung, [User]=@User, [Timestamp]=@Timestamp WHERE ÜID=@ÜID"
            Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using sqlcmd = New SqlClient.SqlCommand(strSQL, SQLConnection)
                    sqlcmd.Parameters.AddWithValue("@UTage", CStr(Functions.Nz(UC_Urlaub.Content.children(0).text, 0)))
                    sqlcmd.Parameters.AddWithValue("@ÜStd", CStr(Functions.Nz(UC_Überstunden.Content.children(0).text, 0)))
                    sqlcmd.Parameters.AddWithValue("@Bemerkung", CStr(Functions.Nz(UC_Bemerkungen.Content.children(0).text, "")))
                    sqlcmd.Parameters.AddWithValue("@User", strActUsername)
                    sqlcmd.Parameters.AddWithValue("@Timestamp", Functions.FormatDateToSQLDateTime(Now))
                    sqlcmd.Parameters.AddWithValue("@ÜID", lngÜID)
                    sqlcmd.ExecuteNonQuery()
                End Using
            End Using

        End If

            ' Set before closing so the opener can tell that a save has completed.
            Dim list = New List(Of String)
        ReturnedValue = list

        MainSubWindow_Global.Close()
    End Sub
End Class
