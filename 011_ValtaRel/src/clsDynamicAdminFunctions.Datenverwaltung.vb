' Holds admin actions for data maintenance, each started from a confirmation dialog. An action
' runs only if the user answers "Ja" in ShowMessageBox, then does its database work and ends with
' a completion dialog. The SQL actions open their own connection from the current server, database
' and login fields, and the Using block closes it. A failed SQL step is shown with MsgBox and does
' not stop the action, so the completion dialog also appears after an error.
Imports System.Net.Mail
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Geometry
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports Syncfusion.Data
Imports cyneren.base.SQL

Partial Public Class clsDynamicAdminFunctions

#Region "Datenverwaltung"

    ''' <summary>
    ''' Hands the whole transfer to Mod_DBTransfer.BaseDBtoMSSQL; that call is not awaited, so the
    ''' completion dialog opens once it returns.
    ''' </summary>
    Public Async Sub AdminBaseDBtoMSSQL()
        If Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) Then

            Mod_DBTransfer.BaseDBtoMSSQL(True)
            Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)
        End If
    End Sub
    ''' <summary>
    ''' Removes every row of tblBUVersion in one statement; there is no filter, so all stored
    ''' versions are gone once the user confirms.
    ''' </summary>
    Public Async Sub SQL_DeleteBUVersion()
        If Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) Then

            Using connMP As SqlConnection = MakeNewSQLConnection(strActServer,
                                            strActDatabase,
                                            strActSQLUser,
                                            strActSQLPassword,
                                            5L,
                                            True,
                                            True,
                                            Nothing,
                                            -1)
                Try
                    ExecuteSQLString("DELETE FROM tblBUVersion",
                                     connMP,
                                     0,
                                     Nothing)
                Catch ex As Exception
                    ' A failed delete is reported here, but the completion message below still
                    ' follows.
                    MsgBox(ex.Message)
                End Try
            End Using
            Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds calendar details: empties tblKalenderdetails, then runs dbo.checkKalender for each
    ''' year listed in tblYear and finally for the year after the current one.
    ''' </summary>
    Public Async Sub SQL_RecalcKalenderdetails()
        If Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?", "Ja", "Nein", "", "", 0) Then
            Dim strSQL As String

            Using connMP As SqlConnection = MakeNewSQLConnection(strActServer,
                                            strActDatabase,
                                            strActSQLUser,
                                            strActSQLPassword,
                                            5L,
                                            True,
                                            True,
                                            Nothing,
                                            -1)
                Try
                    ' Truncating first means the procedure calls below refill the table from
                    ' empty; if truncation fails, the calls still run against the existing rows.
                    strSQL = "TRUNCATE TABLE tblKalenderdetails"
                    ExecuteSQLString(strSQL,
                                     connMP,
                                     0,
                                     Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                strSQL = "SELECT * FROM tblYear"
                Using cmdD = New SqlCommand(strSQL, connMP)
                    Using readerD As SqlDataReader = cmdD.ExecuteReader()
                        Do While readerD.Read()
                            ' The Year value of the current row is joined into the statement text,
                            ' so a row whose Year is N gives "EXECUTE dbo.checkKalender @intyear =
                            ' N".
                            strSQL = "EXECUTE dbo.checkKalender @intyear = " & readerD("Year") & ""
                            Try
                                ExecuteSQLString(strSQL,
                                         connMP,
                                         0,
                                         Nothing)
                            Catch ex As Exception
                                ' A failure for one year is shown, and the loop continues with the
                                ' next year.
                                MsgBox(ex.Message)
                            End Try
                        Loop

                    End Using
                End Using
                'eventuelle Kalenderdaten für nächstes Jahr
                strSQL = "EXECUTE dbo.checkKalender @intyear = " & Year(Now()) + 1 & ""
                ' If next year is already listed in tblYear, the procedure runs for it a second
                ' time here.
                Try
                    ExecuteSQLString(strSQL,
                                         connMP,
                                         0,
                                         Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End Using
            Await ShowMessageBox(ValtaRel.Mod_Funktionen.CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)
        End If
    End Sub
#End Region

End Class
