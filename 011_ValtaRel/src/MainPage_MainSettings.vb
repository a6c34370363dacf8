' Handlers for developer-only database maintenance menu items on the settings page. They switch
' the current database to the simple recovery model, hand index reorganisation to
' clsDynamicAdminFunctions, and shrink the data or log file to a size the user enters. Each
' handler first checks boolAdminMode. The SQL handlers take the server, database and credentials
' from the shared strAct* values. After a successful SQL change they call btnRefresh_Click so the
' page shows the new state.
Imports System.Windows
Imports System.Windows.Controls
Imports ExcelDataReader
Imports ExcelDataReader.Log
Imports MahApps.Metro.Controls
Imports Syncfusion.Data
Imports Syncfusion.Presentation
Imports System.Net.WebRequestMethods
Imports Syncfusion.XlsIO.Implementation.PivotAnalysis
Imports Syncfusion.XlsIO.Implementation.XmlSerialization
Imports File = System.IO.File

Partial Public Class MainPage_MainSettings
    Inherits Page

    Private Async Sub MI_ChangeRecoveryModel_Click(sender As Object, e As RoutedEventArgs)
        ' Non-developers get a message and nothing runs, which keeps these server-level commands
        ' out of normal use.
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar", "Ok", "", "", "", 0)
            Exit Sub
        End If

        Try

            ' A False result from the dialog means the user declined, so no connection is opened.
            If Await ShowMessageBox(CurrentWindow, "Wiederherstellungsmodell auf 'Einfach' stellen", "Soll das Wiederherstellungsmodell nun auf 'Einfach' gestellt werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
            Using objSqlConnection As SqlClient.SqlConnection = cyneren.base.SQL.makeNewSQLConnection(strActServer, strActDatabase, strActSQLUser,
                            strActSQLPassword, 5, True, True, Nothing, -1)


                ' The database name goes into a bracketed identifier, so any "]" is doubled. For
                ' example, "a]b" becomes [a]]b].
                Dim genCmd As String = "ALTER DATABASE [" & Replace(strActDatabase, "]", "]]") & "] SET RECOVERY SIMPLE WITH NO_WAIT"
                Using objReader As New SqlClient.SqlCommand(genCmd, objSqlConnection)
                    objReader.ExecuteNonQuery()
                End Using

            End Using

        Catch ex As Exception
            ' The catch exits, so the success dialog and refresh run only when the ALTER completes
            ' without an exception.
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Await ShowMessageBox(CurrentWindow, "Funktion ausgeführt", "Funktion wurde erfolgreich ausgeführt.", "Ok", "", "", "", 0)
        btnRefresh_Click(Nothing, Nothing)

    End Sub

    Private Async Sub MI_DatabaseReorganized_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar", "Ok", "", "", "", 0)
            Exit Sub
        End If
        ' Only the admin check happens here; the reorganisation work and any feedback to the user
        ' come from clsDynamicAdminFunctions.
        Dim clsDynamicFunctions As New clsDynamicAdminFunctions
        clsDynamicFunctions.ReorganizeIndizies()

    End Sub

    Private Async Sub MI_DatabaseScale_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar", "Ok", "", "", "", 0)
            Exit Sub
        End If

        ' A value of "?" is treated as "logical file name unknown". The shrink is refused because
        ' DBCC SHRINKFILE needs that name.
        If strActLogicalName_Database = "?" Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Die Datenbankgröße konnte aufgrund fehlender Berechtigungen nicht angepasst werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If

            Try

                Dim settings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {
                    .AffirmativeButtonText = "Speichern",
                    .NegativeButtonText = "Abbrechen",
                    .AnimateHide = False,
                    .AnimateShow = False,
                    .DefaultText = 256
                }

                Dim strValue As String = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(MainWindow_Global, "Neuen Größe setzen", "Tragen Sie die neue Größe hier ein.", settings)
                ' Len(Nothing) is 0, so both cancel and bad input enter this branch. A Nothing
                ' result (the dialog was cancelled) exits silently, while empty or non-numeric
                ' text shows a message.
                If Len(strValue) = 0 Or Not IsNumeric(strValue) Then
                    If IsNothing(strValue) Then

                    Else
                        Await ShowMessageBox(CurrentWindow, "Abbruch", "Funktion nicht ausgeführt", "Ok", "", "", "", 0)
                    End If
                    Exit Sub
                End If

                ' The implicit String-to-Integer conversion rounds a decimal entry such as "12.7"
                ' to 13. A number too large for Integer throws, and the catch below reports it.
                Dim intValue As Integer = strValue

                ' The name sits both inside brackets and inside the outer N'...' literal, so "]"
                ' and "'" are each doubled.
                Dim strDatabase As String = Replace(Replace(strActDatabase, "]", "]]"), "'", "''")
                ' The file name is nested two quoting levels deep, N''...'' inside N'...', so each
                ' quote becomes four. For example, "x'y" becomes x''''y, which the outer literal
                ' reads back as x''y and the inner one as x'y.
                Dim strFile As String = Replace(strActLogicalName_Database, "'", "''''")

                ' The dynamic batch switches to the target database with USE before shrinking,
                ' because the connection below opens on master.
                Dim genCmd As String = ("DECLARE @sql NVARCHAR(MAX);
            SET @sql = N'USE [" & strDatabase & "];
            DBCC SHRINKFILE (N''" & strFile & "'', " & intValue & ");';
            EXEC (@sql);")

                Using objSqlConnection As SqlClient.SqlConnection = cyneren.base.SQL.makeNewSQLConnection(strActServer, "master", strActSQLUser,
                            strActSQLPassword, 5, True, True, Nothing, -1)
                    Using objReader As New SqlClient.SqlCommand(genCmd, objSqlConnection)
                        objReader.ExecuteNonQuery()
                    End Using

                End Using

            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
            ' Refresh runs only after the shrink succeeds; cancel, invalid input and errors all
            ' exit earlier.
            btnRefresh_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Follows the same flow as the data-file handler but shrinks the log file, identified by
    ''' strActLogicalName_Logfile.
    ''' </summary>
    Private Async Sub MI_LogfileScale_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If strActLogicalName_Logfile = "?" Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Die Datenbankgröße konnte aufgrund fehlender Berechtigungen nicht angepasst werden.", "Ok", "", "", "", 0)
            Exit Sub
        End If


            Try

                Dim settings As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {
                    .AffirmativeButtonText = "Speichern",
                    .NegativeButtonText = "Abbrechen",
                    .AnimateHide = False,
                    .AnimateShow = False,
                    .DefaultText = 256
                }

                Dim strValue As String = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(MainWindow_Global, "Neuen Größe setzen", "Tragen Sie die neue Größe hier ein.", settings)
                If Len(strValue) = 0 Or Not IsNumeric(strValue) Then
                    If IsNothing(strValue) Then

                    Else
                        Await ShowMessageBox(CurrentWindow, "Abbruch", "Funktion nicht ausgeführt", "Ok", "", "", "", 0)
                    End If
                    Exit Sub
                End If

                Dim intValue As Integer = strValue

                Dim strDatabase As String = Replace(Replace(strActDatabase, "]", "]]"), "'", "''")
                ' Uses the same four-fold quote escaping as the data-file version, for the same
                ' two levels of nesting.
                Dim strFile As String = Replace(strActLogicalName_Logfile, "'", "''''")

                Dim genCmd As String = ("DECLARE @sql NVARCHAR(MAX);
            SET @sql = N'USE [" & strDatabase & "];
            DBCC SHRINKFILE (N''" & strFile & "'', " & intValue & ");';
            EXEC (@sql);")

                ' Connects to master like the data-file shrink; the USE inside the batch selects
                ' the target database.
                Using objSqlConnection As SqlClient.SqlConnection = cyneren.base.SQL.makeNewSQLConnection(strActServer, "master", strActSQLUser,
                            strActSQLPassword, 5, True, True, Nothing, -1)
                    Using objReader As New SqlClient.SqlCommand(genCmd, objSqlConnection)
                        objReader.ExecuteNonQuery()
                    End Using

                End Using

            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
            btnRefresh_Click(Nothing, Nothing)

    End Sub

End Class
