' Runs when the planner grid control is unloaded. Unless a main-window tab whose header matches
' the current module is still open, it stops the refresh timer, saves changed column widths as a
' field value, and starts account checks through stored procedures chosen by the current DB
' object. When the main window is closing, the checks run through ExecuteSQLString inside the
' handler. Otherwise they start as fire-and-forget async commands. Each job opens its own SQL
' connection from the current server, database and login settings.
Option Strict Off
Option Explicit On


Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports DotSpatial.Projections

Imports DotSpatial.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Syncfusion.UI.Xaml.Grid
Imports Path = System.IO.Path
Imports File = System.IO.File
Imports System.Collections.Concurrent
Imports System.IO.Compression
Imports DocumentFormat.OpenXml

Imports System.Runtime.Caching
Imports System.Xml.Serialization
Imports cyneren.base
Imports EInvoiceValidator
Imports Syncfusion.Data
Imports Syncfusion.XlsIO
Imports Syncfusion.Windows.Shared
Imports Syncfusion.Styles
Imports Syncfusion.XlsIO.Implementation

Partial Public Class UC_PlanerGrid
    Inherits UserControl


#Region "Timer"

    Private Async Sub UserControl_Unloaded(sender As Object, e As RoutedEventArgs)
        Dim boolDoAZJobs As Boolean = False

        ' Every tab of the main window is scanned, and any header equal to strActModul sets the
        ' flag. A set flag skips all unload work below, so leaving a module whose tab is still
        ' open does nothing.
        For itemIdx As Integer = 0 To MainWindow_Global.TabControl_Main.Items.Count - 1
            If MainWindow_Global.TabControl_Main.Items(itemIdx).header = strActModul Then
                boolDoAZJobs = True
            End If
        Next

        ' A closing main window overrides the tab match, so the width save and the jobs still run
        ' on shutdown.
        If MainWindow_Global.IsClosed Then
            boolDoAZJobs = False
        End If

        If Not boolDoAZJobs Then

            ' Stopped and cleared so no more refresh ticks reach the unloaded control.
            If refreshTimer IsNot Nothing Then
                refreshTimer.Stop()
                refreshTimer = Nothing
            End If

            Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                If boolChangeColumnWidths Then

                    Dim lstFieldValue As List(Of String) = GetFieldValue("Planer_Spaltenbreiten", "", lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", conNew)
                    Dim strValue As String = ""
                    ' Builds Header=Width pairs joined by pipes. For example, columns Name at 120
                    ' and Datum at 80 give "Name=120|Datum=80|", and the next step cuts the
                    ' trailing pipe.
                    For x As Integer = 0 To lstFixColumns.Count - 1
                        Dim newColumn As GridTextColumn = lstFixColumns(x)
                        strValue &= newColumn.HeaderText & "=" & newColumn.Width & "|"
                    Next
                    strValue = Left(strValue, Len(strValue) - 1)

                    ' If an entry exists, UpdateTable overwrites it, using the second element of
                    ' the lookup result as the FieldValueID and the string in single quotes.
                    ' Otherwise a new Planer_Spaltenbreiten value is stored for this client, user
                    ' and DB object.
                    If lstFieldValue.Count > 0 Then
                        Dim Felder As New Dictionary(Of String, String) From {{"FieldValue", "'" & strValue & "'"}}

                        UpdateTable("tblFieldValue", "FieldValueID", CLng(lstFieldValue.Item(1)), "", Felder, conNew)
                    Else
                        SetFieldValue("Planer_Spaltenbreiten", strValue, lngActClientID, lngActUserID, "", lngActDBObjectID, "", "", conNew)
                    End If
                End If


                ' Only objects 121 and 130 start jobs. Objects 77 and 101 are listed but do
                ' nothing, and other IDs match no case.
                Select Case lngActDBObjectID
                    Case 77, 101
                        ' Abrechnung Planung

                    Case 121
                        'Arbeitszeitkonto AZG
                        If MainWindow_Global.IsClosed Then
                            ' These Async functions contain no Await, so on shutdown each runs to
                            ' completion synchronously before the handler goes on, cleanup first
                            ' and then the check.
                            AZ_Aufräumen()
                            AZ_Check()
                        Else
                            ' Not awaited. The Async Sub returns at its first Await, and the
                            ' handler continues while the procedures run.
                            StartAZJobsAsync()
                        End If

                    Case 130
                        'Bereitschaftszeitkonto RAZG
                        If MainWindow_Global.IsClosed Then
                            RAZ_Check()
                        Else
                            StartRAZJobsAsync()
                        End If
                End Select
            End Using

            ' The memory flush is skipped when the window is closing.
            If Not MainWindow_Global.IsClosed Then
                ' kleiner Garbage Collector
                Thread_FlushMemory()
            End If
        End If

    End Sub

    Private Async Function AZ_Aufräumen() As Task

        Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' Client ID and year are concatenated into the EXECUTE text as named parameters.
            ExecuteSQLString("EXECUTE [dbo].[AZ_Aufraeumen] @intClientID = " & lngActClientID & ",
            @intYear=" & lngYear & "", conNew, 0, Nothing)
        End Using

    End Function

    Private Async Function AZ_Check() As Task

        Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' The year is passed by position as the procedure's first parameter, which the async
            ' path names @intAZYear.
            ExecuteSQLString("EXECUTE [dbo].[AZ_Check] " & lngActYear & "", conNew, 0, Nothing)
        End Using

    End Function

    Private Async Sub StartAZJobsAsync()
        Try
            ' Both procedures share one connection and run strictly in order: AZ_Check starts only
            ' after AZ_Aufraeumen has finished. ConfigureAwait(False) lets the continuations
            ' resume off the UI thread, and no code after the awaits touches controls.
            Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Using cmdAZAufräumen As SqlCommand = New SqlCommand("dbo.AZ_Aufraeumen", conNew)
                    With cmdAZAufräumen
                        .CommandType = CommandType.StoredProcedure
                        ' CInt throws OverflowException for values outside the Int32 range. Like
                        ' any SQL error, it ends in the empty Catch, so a failure is silent and
                        ' skips the remaining procedure.
                        .Parameters.Add("@intClientID", SqlDbType.Int).Value = CInt(lngActClientID)
                        .Parameters.Add("@intYear", SqlDbType.Int).Value = CInt(lngActYear)
                        Await .ExecuteNonQueryAsync().ConfigureAwait(False)
                    End With
                End Using

                Using cmdAZ_Check As SqlCommand = New SqlCommand("dbo.AZ_Check", conNew)
                    With cmdAZ_Check
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Add("@intAZYear", SqlDbType.Int).Value = CInt(lngActYear)
                        Await .ExecuteNonQueryAsync().ConfigureAwait(False)
                    End With
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Async Function RAZ_Check() As Task

        Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ExecuteSQLString("EXECUTE [dbo].[RAZ_Check] " & lngActYear & "", conNew, 0, Nothing)
        End Using

    End Function

    Private Async Sub StartRAZJobsAsync()
        Try
            ' Same pattern as the AZ path, but with a single check procedure and no cleanup step.
            ' Any exception is discarded.
            Using conNew As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Using cmdAZ_Check As SqlCommand = New SqlCommand("dbo.RAZ_Check", conNew)
                    With cmdAZ_Check
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.Add("@intAZYear", SqlDbType.Int).Value = CInt(lngActYear)
                        Await .ExecuteNonQueryAsync().ConfigureAwait(False)
                    End With
                End Using
            End Using
        Catch
        End Try
    End Sub
#End Region

End Class
