' Three menu handlers on the settings page change the current SQL Server database: the growth step
' of its data file, the growth step of its log file, and its owner. Each handler first requires
' boolAdminMode, and the growth handlers also require a known logical file name. They build a
' T-SQL statement from the shared strActServer, strActDatabase and credential fields and run it on
' a new connection from SQL.MakeNewSQLConnection. On an error they show a MsgBox and return
' without refreshing; otherwise they call btnRefresh_Click so the page shows the new values.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Http
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports ClosedXML.Excel
Imports DataTable_to_serverTable
Imports ValtaRel.Mod_Funktionen
Imports cyneren.base
Imports cyneren.base.LocalFiles
Imports cyneren.base.Sonstiges
Imports cyneren.base.SQL
Imports cyneren.base.WPF_UserFunctions
Imports Esri.ArcGISRuntime.Mapping
Imports LiveCharts
Imports Log
Imports Log.Log
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.SqlServer.Server
Imports Microsoft.Win32
Imports saxon.math
Imports Syncfusion.SfSkinManager
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.UI.Xaml.Grid.Helpers
Imports Syncfusion.Windows.Controls.Grid

Imports System.Timers
Imports Esri.ArcGISRuntime.Symbology
Imports System.Windows.Forms

Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

#Region "Menü"
    ''' <summary>
    ''' Anpassen der automatischen Dateivergrößerung
    ''' </summary>
    Private Async Sub MI_DatabaseGrowth_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar")
            Exit Sub
        ElseIf strActLogicalName_Database = "?" Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Die Automatische Dateivergrößerung konnte aufgrund fehlender Berechtigungen nicht angepasst werden.")
            Exit Sub
        End If

        Try
            ' DefaultText pre-fills the input box with 256, so confirming without typing sets a
            ' 256 MB growth step.
            Dim mySettings = New MetroDialogSettings() With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = 256
        }

            Dim strInput = Await DialogManager.ShowInputAsync(CType(MainWindow_Global, MetroWindow), "Neuen Größe setzen", "Tragen Sie die neue Größe hier ein.", mySettings)

            ' ShowInputAsync returns Nothing on cancel, which exits silently. An empty or
            ' non-numeric entry shows the abort message instead. Len(Nothing) is 0, so the
            ' non-short-circuit Or still works for the cancel case.
            If Len(strInput) = 0 Or Not IsNumeric(strInput) Then

                If IsNothing(strInput) Then
                Else
                    Await ShowMessageBox(CurrentWindow, "Abbruch", "Funktion nicht ausgeführt")
                End If

            Else

                ' The implicit string-to-Integer conversion rounds decimals, so "12.7" becomes 13.
                ' A number beyond the Integer range throws here and ends in the Catch below.
                Dim intInput As Integer = strInput
                ' Doubling "]" and "'" keeps the names inside their delimiters, so a database
                ' named a]b becomes [a]]b]. An input of 256 yields "FILEGROWTH = 256MB".
                Dim sqlcmd As String = "ALTER DATABASE [" & Replace(strActDatabase, "]", "]]") & "] MODIFY FILE (NAME = '" & Replace(strActLogicalName_Database, "'", "''") & "', FILEGROWTH = " & intInput & "MB);"

                ' The statement runs from master rather than from the database being altered.
                Using con = SQL.MakeNewSQLConnection(strActServer, "master", strActSQLUser, strActSQLPassword, 5, True)
                    Using Command As New SqlCommand(sqlcmd, con)
                        Command.ExecuteNonQuery()
                    End Using
                End Using

            End If

        Catch ex As Exception
            ' Returning here skips the refresh, so the page keeps its previous values after a
            ' failure.
            MsgBox(ex.Message)

            Exit Sub
        End Try


        ' This line is also reached after a cancel or a rejected input, so the page reloads even
        ' when nothing changed.
        btnRefresh_Click(Nothing, Nothing)


    End Sub

    ''' <summary>
    ''' Anpassen der automatischen Dateivergrößerung
    ''' </summary>
    Private Async Sub MI_LogfileGrowth_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar")
            Exit Sub
        ElseIf strActLogicalName_Logfile = "?" Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Die Automatische Dateivergrößerung konnte aufgrund fehlender Berechtigungen nicht angepasst werden.")
            Exit Sub
        End If

        Try
            Dim mySettings = New MetroDialogSettings() With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = 256
        }

            Dim strInput = Await DialogManager.ShowInputAsync(CType(MainWindow_Global, MetroWindow), "Neuen Größe setzen", "Tragen Sie die neue Größe hier ein.", mySettings)

            If Len(strInput) = 0 Or Not IsNumeric(strInput) Then

                If IsNothing(strInput) Then
                Else
                    Await ShowMessageBox(CurrentWindow, "Abbruch", "Funktion nicht ausgeführt")
                End If

            Else

                Dim intInput As Integer = strInput
                ' This is identical to the data-file handler except for the logical name, which
                ' here selects the log file.
                Dim sqlcmd As String = "ALTER DATABASE [" & Replace(strActDatabase, "]", "]]") & "] MODIFY FILE (NAME = '" & Replace(strActLogicalName_Logfile, "'", "''") & "', FILEGROWTH = " & intInput & "MB);"

                Using con = SQL.MakeNewSQLConnection(strActServer, "master", strActSQLUser, strActSQLPassword, 5, True)
                    Using Command As New SqlCommand(sqlcmd, con)
                        Command.ExecuteNonQuery()
                    End Using
                End Using

            End If

        Catch ex As Exception
            MsgBox(ex.Message)

            Exit Sub
        End Try


        btnRefresh_Click(Nothing, Nothing)


    End Sub

    ''' <summary>
    ''' Anpassen der Besitzer der Datenbank
    ''' </summary>
    Private Async Sub MI_ChangeDBOwner_Click(sender As Object, e As RoutedEventArgs)
        If Not boolAdminMode Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar")
            Exit Sub
        End If

        ' ShowMessageBox returns True only when "Ja" is chosen. Any other answer leaves the owner
        ' unchanged.
        If Await ShowMessageBox(CurrentWindow, "Besitzer auf 'Cyneren' stellen", "Soll das Besitzer der aktuellen Datenbank nun auf 'Cyneren' gestellt werden?", "Ja", "Nein") Then
            ' The database name is bracket-quoted with "]" doubled, the same escaping the growth
            ' handlers use.
            Dim strActDatabaseEsc As String = "[" & strActDatabase.Replace("]", "]]") & "]"
            Dim cynerenEsc As String = "[cyneren]"
            Dim sqlCmd As String = $"ALTER AUTHORIZATION ON DATABASE::{strActDatabaseEsc} TO {cynerenEsc};"

            Try
                ' Unlike the growth handlers, this one connects to the target database itself
                ' instead of master.
                Using con As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using cmd As New SqlCommand(sqlCmd, con)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try

            ' The confirmation and refresh run only when ExecuteNonQuery did not throw.
            Await ShowMessageBox(CurrentWindow, "Funktion ausgeführt", "Funktion wurde erfolgreich ausgeführt.")
            btnRefresh_Click(Nothing, Nothing)
        End If
    End Sub

#End Region


End Class
