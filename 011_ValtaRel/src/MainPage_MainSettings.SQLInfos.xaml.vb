' Shows the server and system status parts of the settings page. SetDienste reads service
' heartbeat rows for the current client and builds four parallel panel columns: name, status icon,
' server and install path. SetRAM fills the RAM gauge and tiles from the local machine's memory
' counters. The Get… helpers each run one query over a connection the caller opens and passes in.
' They read catalog views, server properties and dynamic management views. Errors are swallowed
' and a placeholder is returned instead ("?", "? MB", -1 or an empty list), so one failing query
' never stops the others. The page-wide strAct… connection values and lngActClientID must be set
' before SetDienste or the refresh handler runs.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' The handler reacts only when the page becomes visible. Hiding the page does nothing.
    ''' NewValue arrives as an Object and is converted to Boolean implicitly.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the page synchronously on the UI thread, with the loading overlay shown for the
    ''' whole run. Resetting the three loaded flags marks the backend statistics, SQL Server data
    ''' and user version data as not loaded. The system panel is emptied before the drive, system
    ''' and autostart data are loaded again.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs)
        SetLoadingMainWindow(True, "Daten werden geladen...", 30, False, 0, True)
        boolBackendStatsLoaded = False
        boolSQLServerLoaded = False
        boolCynerenUserVersionsLoaded = False

        SPSystem.Children.Clear()

        Initializing_LoadDrives(True)

        LoadSystem()

        LoadAutostart()

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    ''' <summary>
    ''' Each heartbeat row adds exactly one element to each of the four panels, so row i lines up
    ''' across all columns. The panels are cleared first so that a second call does not stack on the
    ''' old rows.
    ''' </summary>
    Private Sub SetDienste()
        SP_Dienste.Children.Clear()
        SP_Dienste_Status.Children.Clear()
        SP_Dienste_InstallPath.Children.Clear()
        SP_Dienste_InstallServer.Children.Clear()

        ' DISTINCT works on all four columns together. The same service reported from two servers
        ' or paths still gives two rows.
        Dim Query As String = "
        SELECT DISTINCT FieldValue,secondFieldValue, thirdFieldValue,fourthFieldValue 
        FROM dbo.tblFieldValue
        WHERE [group]='service_Heartbeat' AND ClientID=@ClientID"
        ' Uses the page-wide server, database and login values. Any connection or query error is
        ' not caught here and reaches the caller.
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using command As New SqlCommand(Query, SQLConn)
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                Using reader As SqlDataReader = command.ExecuteReader
                    Do While reader.Read

                        Dim FatName As String = reader.Item("FieldValue")

                        Dim FatDateTime As Date = reader.Item("secondFieldValue")
                        Dim FatDateTimeString As String

                        Dim FatStatusValue As Long
                        Dim FatStatusString As String

                        ' Starts as the gray icon. The Select below replaces it for every possible
                        ' hour value.
                        Dim FatStatusImagePath As String = "/ValtaRel;component/Medien/Images/errorlog_gray_24px.png"

                        ' The stored values carry German label prefixes ("Servername: ",
                        ' "Install-Pfad: "). These are stripped so only the bare server name and
                        ' path are shown.
                        Dim FatServer As String = Replace(reader.Item("thirdFieldValue"), "Servername: ", "")
                        Dim FatPath As String = Replace(reader.Item("fourthFieldValue"), "Install-Pfad: ", "")

                        ' Hours since the last heartbeat, rounded to a whole number with banker's
                        ' rounding. For example, 2.6 h gives 3 (green), 3.4 h gives 3 (green), 3.5
                        ' h gives 4 (red) and 3.6 h gives 4 (red). A timestamp in the future gives
                        ' a negative value and counts as green.
                        FatStatusValue = Math.Round((Now - FatDateTime).TotalHours)
                        FatStatusString = "letztes Update vor " & Math.Round(FatStatusValue, 2) & " Stunden"

                        Select Case FatStatusValue
                            Case <= 3
                                FatStatusImagePath = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
                            Case > 3
                                FatStatusImagePath = "/ValtaRel;component/Medien/Icons/warning_red_32px.png"
                        End Select

                        Dim imgStatus As New Image With {.Height = 14, .Width = 14,
                            .ToolTip = FatStatusString,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .Margin = New Thickness(5, 0, 0, 5),
                            .Source = New BitmapImage(New Uri("pack://application:,,," + FatStatusImagePath))}
                        ' The tooltip delay comes from the shared application resource, so it
                        ' matches the rest of the UI. FindResource throws if the key is missing.
                        imgStatus.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))

                        Dim tbxName As New TextBlock With {.Text = FatName, .Tag = FatName, .Height = 14, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 5)}

                        Dim tbxLastDateTime As New TextBlock With {.Text = FatDateTime, .Tag = FatDateTime, .Height = 14, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 5)}
                        Dim tbxServer As New TextBlock With {.Text = FatServer, .Tag = FatServer, .Height = 14, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 5)}
                        ' Tag keeps the full install path for OpenServicePath. The hand cursor
                        ' shows that this column can be clicked.
                        Dim tbxPath As New TextBlock With {.Text = FatPath, .Tag = FatPath, .Height = 14, .FontSize = 11, .Foreground = clsThememanager.Default_SlateGray, .Margin = New Thickness(5, 0, 0, 5), .Cursor = Cursors.Hand}
                        AddHandler tbxPath.MouseDown, AddressOf OpenServicePath

                        SP_Dienste.Children.Add(tbxName)

                        SP_Dienste_Status.Children.Add(imgStatus)

                        SP_Dienste_InstallServer.Children.Add(tbxServer)
                        SP_Dienste_InstallPath.Children.Add(tbxPath)

                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Opens Explorer on the folder that contains the clicked service executable. GetFileName takes
    ''' the last path part from the Tag, and Replace cuts it off. For example, "C:\Svc\app.exe"
    ''' gives "app.exe", and Explorer opens "C:\Svc\". Any failure, such as a missing Tag, is
    ''' ignored silently.
    ''' </summary>
    Private Sub OpenServicePath(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim strServiceEXE As String = IO.Path.GetFileName(sender.tag)
            Process.Start("explorer.exe", Replace(sender.tag, strServiceEXE, ""))
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Reads the local machine's memory, not the SQL Server's, and pushes the values into the RAM
    ''' user controls. Any error is shown in a message box instead of being thrown.
    ''' </summary>
    Private Sub SetRAM()


        Try

            Dim RAMGesamt As ULong = My.Computer.Info.TotalPhysicalMemory
            Dim RAMVerfugbar As ULong = My.Computer.Info.AvailablePhysicalMemory
            ' Both operands are ULong, so this relies on available memory never being larger than
            ' total memory.
            Dim RAMInVerwendung As ULong = RAMGesamt - RAMVerfugbar
            ' Usage percent is 100 minus the free share. With 16 GiB total and 4 GiB available,
            ' this is 100 - 25 = 75. Assigning the Double to Long rounds it to a whole number.
            Dim RAMAuslastung As Long = 100 - CDbl(RAMVerfugbar) / CDbl(RAMGesamt) * 100


            UC_RAM_Auslastung.UC_GaugeValue = RAMAuslastung

            ' Bytes are divided by 1024² to get MiB, then by 1000. For example, 17,179,869,184
            ' bytes gives 16,384 MiB, then 16.384, which CLng rounds to "16 GB". The two lines
            ' below use the same formula.
            UC_RAM_Gesamt.UC_SubTitleRight = CLng(RAMGesamt / (1024 * 1024) / 1000).ToString("N0") & " GB"
            UC_RAM_InVerwendung.UC_SubTitleRight = CLng(RAMInVerwendung / 1024 / 1024 / 1000).ToString("N0") & " GB"
            UC_RAM_Verfügbar.UC_SubTitleRight = CLng(RAMVerfugbar / 1024 / 1024 / 1000).ToString("N0") & " GB"

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Maps a traffic-light level from 1 (best) to 4 (worst) to a German rating plus the
    ''' millisecond value, formatted by the shared thousands-separator helper. For example, level 2
    ''' gives "Gut - &lt;ms&gt; ms". Any other level returns an empty string.
    ''' </summary>
    Private Function SetInfo(Ampel As Integer, ms As Double) As String
        Dim ret As String = ""

        Select Case Ampel
            Case 1
                ret = "Sehr Gut - " & cyneren.base.Functions.GetThousandsPoints(ms, False) & " ms"
            Case 2
                ret = "Gut - " & cyneren.base.Functions.GetThousandsPoints(ms, False) & " ms"
            Case 3
                ret = "Durchschnitt - " & cyneren.base.Functions.GetThousandsPoints(ms, False) & " ms"
            Case 4
                ret = "Schlecht - " & cyneren.base.Functions.GetThousandsPoints(ms, False) & " ms"

        End Select


        Return ret
    End Function

    ''' <summary>
    ''' Returns "version, level (edition)" from SERVERPROPERTY. It stays "?" when the connection is
    ''' not open, the query fails or no row comes back.
    ''' </summary>
    Private Function GetSQLServerInfos(SQLConn As SqlConnection) As String
        Dim ret As String = "?"

        Try

            Dim Query As String = "SELECT SERVERPROPERTY('productversion'),SERVERPROPERTY('productlevel'),SERVERPROPERTY('edition')"

            Using SqlCmd As New SqlCommand(Query, SQLConn)
                Using SqlDReader As SqlDataReader = SqlCmd.ExecuteReader

                    If SqlDReader.Read = True Then
                        ret = SqlDReader.GetValue(0) & ", " & SqlDReader.GetValue(1) & " (" & SqlDReader.GetValue(2) & ")"
                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Counts the requests currently running in the active database (strActDatabase). Only sessions
    ''' with an active request are counted, because of the inner join to dm_exec_requests. The
    ''' column list is never read, only the row count. The count includes this query's own request
    ''' when the connection's current database is that database. Viewing other sessions needs VIEW
    ''' SERVER STATE; without it, only your own requests are visible.
    ''' </summary>
    Private Function GetSessions_Active(SQLConn As SqlConnection) As String

        Dim strSessions As String = "?"

        Try
            Dim strQuery As String = "SELECT 
            s.session_id,
            r.status,
            r.command,
            r.cpu_time,
            r.total_elapsed_time,
            DB_NAME(r.database_id) AS DatabaseName,
            t.text AS SqlText
            FROM sys.dm_exec_sessions s
            JOIN sys.dm_exec_requests r ON s.session_id = r.session_id
            CROSS APPLY sys.dm_exec_sql_text(r.sql_handle) t
            WHERE r.database_id = DB_ID(@DbName)
            ORDER BY r.total_elapsed_time DESC;"


            Using cmd As New SqlCommand(strQuery, SQLConn)

                cmd.Parameters.AddWithValue("@DbName", strActDatabase)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Dim i As Integer
                    While reader.Read()
                        i = i + 1

                    End While

                    ' The count is returned as text. No matching rows give "0". The "?" result
                    ' appears only when an exception occurs.
                    strSessions = i

                End Using
            End Using


        Catch ex As Exception

        End Try

        Return strSessions

    End Function

    ''' <summary>
    ''' Counts the requests in the active database that are waiting on another session.
    ''' blocking_session_id is 0 when a request is not blocked. Like the active count, this gives
    ''' "0" for no rows and "?" only on error.
    ''' </summary>
    Private Function GetSessions_Blocking(SQLConn As SqlConnection) As String

        Dim strSessions As String = "?"

        Try
            Dim strQuery As String = "SELECT 
            r.session_id,
            r.blocking_session_id,
            DB_NAME(r.database_id) AS DatabaseName,
            r.wait_type,
            r.wait_time,
            t.text
            FROM sys.dm_exec_requests r
            CROSS APPLY sys.dm_exec_sql_text(r.sql_handle) t
            WHERE r.database_id = DB_ID(@DbName)
            AND r.blocking_session_id <> 0;"


            Using cmd As New SqlCommand(strQuery, SQLConn)

                cmd.Parameters.AddWithValue("@DbName", strActDatabase)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Dim i As Integer
                    While reader.Read()
                        i = i + 1

                    End While

                    strSessions = i

                End Using
            End Using


        Catch ex As Exception

        End Try

        Return strSessions

    End Function

    ''' <summary>
    ''' Reads SQL Server's own CPU percentage from the newest scheduler-monitor record in the ring
    ''' buffer. The XML path pulls ProcessUtilization from that record.
    ''' </summary>
    Private Function GetUsedSQLCPU(SQLConn As SqlConnection) As Double

        Dim CPU As Double

        Try
            Dim strQuery As String = "SELECT TOP 1
            CAST(
                CAST(record AS XML).value('(Record/SchedulerMonitorEvent/SystemHealth/ProcessUtilization)[1]', 'INT')
            AS INT) AS SqlCPUPercent
            FROM sys.dm_os_ring_buffers
            WHERE ring_buffer_type = 'RING_BUFFER_SCHEDULER_MONITOR'
            ORDER BY timestamp DESC;"

            Using cmd As New SqlCommand(strQuery, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        ' If no record exists, CPU keeps its default of 0. A NULL value cannot
                        ' convert to Double, so it throws and ends up as -1.
                        CPU = reader.GetValue(0)
                    End If

                End Using
            End Using


        Catch ex As Exception
            CPU = -1
        End Try

        Return CPU

    End Function

    ''' <summary>
    ''' When it succeeds, returns three strings in a fixed order: SQL memory in use in MB (with
    ''' decimals), the configured "max server memory" in MB, and the whole-number percent of that
    ''' maximum. For example, 2,048,000 KB in use with a maximum of 8,000 MB gives "2000…", "8000"
    ''' and "25". The list is empty if no row comes back or an error occurs early. A conversion
    ''' failure partway through leaves a shorter list, so callers should check Count.
    ''' </summary>
    Private Function GetUsedSQLRAM(SQLConn As SqlConnection) As List(Of String)

        Dim list As New List(Of String)

        Try

            Dim strQuery As String = "SELECT 
    -- SQL RAM Verbrauch in MB
    physical_memory_in_use_kb / 1024.0 AS SqlUsedMemoryMB,

    -- MAX SERVER MEMORY sauber casten
    CAST(
        (SELECT value_in_use 
         FROM sys.configurations 
         WHERE name = 'max server memory (MB)')
    AS INT) AS SqlMaxMemoryMB,

    -- Prozent ohne Nachkommastellen
    CAST(
        ROUND(
            (physical_memory_in_use_kb / 1024.0) /
            CAST(
                (SELECT value_in_use 
                 FROM sys.configurations 
                 WHERE name = 'max server memory (MB)')
            AS INT) * 100.0
        , 0)
    AS INT) AS SqlUsedPercentOfMax
FROM sys.dm_os_process_memory;
"


            Using cmd As New SqlCommand(strQuery, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        list.Add(reader.GetValue(0))
                        list.Add(reader.GetValue(1))
                        list.Add(reader.GetValue(2))

                    End If

                End Using
            End Using


        Catch ex As Exception

        End Try

        Return list

    End Function

    ''' <summary>
    ''' Counts tempdb data files (type 0) across sys.master_files. The value stays "?" when the
    ''' query fails or returns an empty value.
    ''' </summary>
    Private Function GetTempDBCount(SQLConn As SqlConnection) As String

        Dim strMaxDB As String = "?"

        Try

            Dim strQuery As String = "SELECT SUM(CASE WHEN type = 0 THEN 1 ELSE 0 END) AS Tempdb_Datafiles
            FROM sys.master_files
            WHERE DB_NAME(database_id) = 'tempdb';"

            Using cmd As New SqlCommand(strQuery, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        If Len(reader.GetValue(0)) > 0 Then
                            strMaxDB = reader.GetValue(0)
                        End If


                    End If

                End Using
            End Using


        Catch ex As Exception

        End Try

        Return strMaxDB

    End Function

    ''' <summary>
    ''' Builds one line per tempdb data file in the form "LogicalName (size MB)", in file_id order,
    ''' with lines joined by vbNewLine. size is stored in 8 KB pages and divided as integers in SQL,
    ''' so 131,072 pages become 1,024 MB. The result stays "?" if there are no rows.
    ''' </summary>
    Private Function GetAllTempDBs(SQLConn As SqlConnection) As String

        Dim strAllTempDBs As String = "?"

        Try
            Dim strQuery As String = "SELECT 
            file_id,
            name AS LogicalName,
            physical_name AS PhysicalName,
            type_desc AS FileType,
            size * 8 / 1024 AS SizeMB,
            CASE 
            WHEN is_percent_growth = 1 THEN CAST(growth AS VARCHAR(10)) + '%'
            ELSE CAST(growth * 8 / 1024 AS VARCHAR(10)) + ' MB'
            END AS FileGrowth
            FROM tempdb.sys.database_files
            WHERE type = 0   -- NUR Datafiles (ROWS)
            ORDER BY file_id;"

            Using cmd As New SqlCommand(strQuery, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Dim i As Integer = 0
                    While reader.Read()
                        ' The first row replaces the "?" placeholder, and every later row is
                        ' appended on a new line.
                        If i = 0 Then
                            strAllTempDBs = reader!LogicalName & " (" & cyneren.base.Functions.GetThousandsPoints(reader!SizeMB, False) & " MB)"
                        Else
                            strAllTempDBs += vbNewLine & reader!LogicalName & " (" & cyneren.base.Functions.GetThousandsPoints(reader!SizeMB, False) & " MB)"

                        End If


                        i = i + 1
                    End While
                End Using
            End Using


        Catch ex As Exception

        End Try

        Return strAllTempDBs

    End Function

    ''' <summary>
    ''' Totals the size of all tempdb files, both data and log. FORMAT with 'N0' already returns
    ''' finished text such as "1,024 MB", using the server's formatting. On failure the result stays
    ''' "? MB".
    ''' </summary>
    Private Function GetTempDBSize(SQLConn As SqlConnection) As String

        Dim strDBSize As String = "? MB"

        Try

            Dim strQuery As String = "
            SELECT   
            FORMAT(SUM(size * 8.0 / 1024), 'N0') + ' MB' AS Size_MB
            FROM sys.master_files
            WHERE DB_NAME(database_id) = 'tempdb';"

            Using cmd As New SqlCommand(strQuery, SQLConn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        strDBSize = reader.GetValue(0)

                    End If

                End Using
            End Using


        Catch ex As Exception

        End Try

        Return strDBSize

    End Function

    ''' <summary>
    ''' Returns the logical name of a log file (type 1) of the named database. Only the first row is
    ''' read, so with several log files, which name comes back is not fixed, because the query has
    ''' no ORDER BY. An unknown database gives no row and "?".
    ''' </summary>
    Private Function GetLogicalName_Logfile(Database As String, SQLConn As SqlConnection) As String

        Dim LogicalName As String = "?"

        Try
            Dim strQuery As String = "SELECT mf.name AS LogicalName
            FROM sys.master_files AS mf
            WHERE mf.database_id = DB_ID(@DbName) AND mf.type = 1;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbName", Database)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        LogicalName = reader!LogicalName

                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return LogicalName

    End Function

    ''' <summary>
    ''' Same as the log-file lookup but for data files (type 0). With several data files, only the
    ''' first row returned is used.
    ''' </summary>
    Private Function GetLogicalName_Database(Database As String, SQLConn As SqlConnection) As String

        Dim LogicalName As String = "?"

        Try
            Dim strQuery As String = "SELECT mf.name AS LogicalName
            FROM sys.master_files AS mf
            WHERE mf.database_id = DB_ID(@DbName) AND mf.type = 0;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbName", Database)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        LogicalName = reader!LogicalName

                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return LogicalName

    End Function

    ''' <summary>
    ''' SUSER_SNAME returns NULL when the owner's SID no longer maps to a login. Assigning that
    ''' DBNull to a String throws, and the catch leaves "?".
    ''' </summary>
    Private Function GetDBOwner(Database As String, SQLConn As SqlConnection) As String

        Dim Owner As String = "?"

        Try
            Dim strQuery As String = "SELECT SUSER_SNAME(owner_sid) AS DBOwner
            FROM sys.databases
            WHERE name = @DbName;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbName", Database)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        Owner = reader!DBOwner

                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return Owner

    End Function

    ''' <summary>
    ''' Returns the recovery model text of the named database, such as FULL or SIMPLE. An unknown
    ''' name gives no row and "?".
    ''' </summary>
    Private Function GetRecoveryModel(Database As String, SQLConn As SqlConnection) As String

        Dim ModelDesc As String = "?"

        Try
            Dim strQuery As String = "SELECT recovery_model_desc
            FROM sys.databases
            WHERE [databases].[name] = @DbName;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbName", Database)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        ModelDesc = reader!recovery_model_desc

                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return ModelDesc

    End Function

    ''' <summary>
    ''' Lists the fixed or user-defined server roles the named login is an explicit member of, one
    ''' per line. The implicit public membership is not stored in server_role_members, so a login
    ''' with no other roles returns "?".
    ''' </summary>
    Private Function GetServerRoll(DBUsername As String, SQLConn As SqlConnection) As String

        Dim strReturn As String = "?"

        Try
            Dim strQuery As String = "SELECT 
            sp2.name AS ServerRole
            FROM sys.server_role_members rm JOIN sys.server_principals sp1 ON rm.member_principal_id = sp1.principal_id JOIN sys.server_principals sp2 ON rm.role_principal_id = sp2.principal_id
            WHERE sp1.name = @DbUserName;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbUserName", DBUsername)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Dim i As Integer = 0
                    While reader.Read()
                        If i = 0 Then
                            strReturn = reader!ServerRole

                        Else
                            strReturn += vbNewLine & reader!ServerRole

                        End If

                        i = i + 1
                    End While
                End Using
            End Using

        Catch ex As Exception

        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the database's compatibility level as text, for example "150". The result stays "?"
    ''' when the database is not found or the query fails.
    ''' </summary>
    Private Function GetCompatibilityLevel(Database As String, SQLConn As SqlConnection) As String

        Dim CompatibilityLevel As String = "?"

        Try
            Dim strQuery As String = "SELECT compatibility_level AS 'MaxCompatibility' 
            FROM sys.databases
            WHERE name = @DbName;"

            Using cmd As New SqlCommand(strQuery, SQLConn)

                ' Parameter hinzufügen
                cmd.Parameters.AddWithValue("@DbName", Database)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read Then
                        CompatibilityLevel = reader!MaxCompatibility

                    End If

                End Using
            End Using

        Catch ex As Exception

        End Try

        Return CompatibilityLevel

    End Function

End Class
