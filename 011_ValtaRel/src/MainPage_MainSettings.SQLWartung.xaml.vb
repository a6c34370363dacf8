' Runs SQL Server maintenance on the currently selected database and reads local hardware figures
' for the settings page, with every SQL connection built from the shared strAct server, database
' and credential fields. Changing the compatibility level needs admin mode: it asks for a number,
' runs ALTER DATABASE on a new connection, then calls the refresh handler. CheckDB runs DBCC
' CHECKDB and shows the rows it returns, or the error text, as a tooltip next to a warning or
' check icon. CPU load is sampled over one second and shown with the core count and clock speed,
' and drive and processor data come from the file system and WMI.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MainPage_MainSettings
    Inherits Page

#Region "MainPage_MainSettings"
#Region "SQL"
    Private Async Sub MI_ChangeCompatibilityLevel_Click(sender As Object, e As RoutedEventArgs)
        'Compatibility Levels
        ' SQL Server 2016 (13.x) 130
        ' SQL Server 2014 (12.x) 120
        ' SQL Server 2012 (11.x) 110
        ' SQL Server 2008 and SQL Server 2008 R2 100
        ' SQL Server 2005 90
        ' SQL Server 2000 80
        If boolAdminMode = False Then
            Await ShowMessageBox(CurrentWindow, "Vorgang abgebrochen", "Dieser Vorgang ist nur im Entwickler-Modus verfügbar", "Ok", "", "", "", 0)
            Exit Sub
        End If
        Try
            Dim mdsSetting As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings()
            mdsSetting.AffirmativeButtonText = "Speichern"
            mdsSetting.NegativeButtonText = "Abbrechen"
            mdsSetting.AnimateHide = False
            mdsSetting.AnimateShow = False
            mdsSetting.DefaultText = strActDatabase_CompatibilityLevel
            Dim strAusgabe As String = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(MainWindow_Global, "Neuen Kompatibilitätslevel setzen", "Tragen Sie den neuen Kompatibilitätslevel hier ein." & vbNewLine & "Der Standardwert ist 130 für SQL-Server 2016.", mdsSetting)
            ' Len(Nothing) is 0, so a cancelled dialog also enters this branch. IsNothing then
            ' separates a silent cancel from empty or non-numeric text, which shows an abort
            ' message.
            If Len(strAusgabe) = 0 Or IsNumeric(strAusgabe) = False Then
                If IsNothing(strAusgabe) Then
                    'vorgang abgebrochen!
                Else
                    Await ShowMessageBox(CurrentWindow, "Abbruch", "Funktion nicht ausgeführt", "Ok", "", "", "", 0)
                End If
                Exit Sub
            Else
                Dim intAusgabe As Integer
                ' The numeric text is converted implicitly to Integer. Text that cannot fit an
                ' Integer throws here, and the Catch below reports it.
                intAusgabe = strAusgabe
                Using NewConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' Closing brackets are doubled so the name stays one quoted identifier, e.g.
                    ' "My]Db" becomes "[My]]Db]".
                    Dim strDatabaseName As String = "[" & strActDatabase.Replace("]", "]]") & "]"
                    Dim paramLevel As New SqlParameter("@Level", SqlDbType.Int) : paramLevel.Value = intAusgabe
                    ' The level reaches the statement text as the value of an Integer, so only a
                    ' whole number is concatenated.
                    Dim strSQL As String = "ALTER DATABASE " & strDatabaseName & " SET COMPATIBILITY_LEVEL = " & paramLevel.Value & ";"

                    Using cmdSQL As New SqlCommand(strSQL, NewConnection)
                        cmdSQL.Parameters.Add("@Level", SqlDbType.Int).Value = intAusgabe

                        cmdSQL.ExecuteNonQuery()
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' After an error the sub exits, so no success message is shown and no refresh runs.
            MsgBox(ex.Message)
            Exit Sub
        End Try
        Await ShowMessageBox(CurrentWindow, "Funktion ausgeführt", "Funktion wurde erfolgreich ausgeführt.", "Ok", "", "", "", 0)
        ' Called with Nothing for sender and arguments, since the handler is reused here as a
        ' plain method.
        btnRefresh_Click(Nothing, Nothing)
    End Sub

    'check actual db
    Private Async Sub CheckDB()

        ' The right-hand icon stays hidden while the check runs and comes back once a result is
        ' known.
        UC_SQL_CheckDB.UC_IsImageRightVisibility = Windows.Visibility.Collapsed
        UC_SQL_CheckDB.UC_SubTitle = "laden..."
        Dim strExceptions As String = ""
        Dim intCount As Integer
        Try
            Using NewDBConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Single quotes in the name are doubled to keep it inside the string literal.
                ' Because NO_INFOMSGS suppresses informational output, any row that comes back is
                ' treated as a finding.
                Dim strSelect As String = "DBCC CHECKDB ('" & Replace(strActDatabase, "'", "''") & "') WITH NO_INFOMSGS;"
                Using cmdSQL As New SqlCommand(strSelect, NewDBConnection)
                    Using rdrSQLData As SqlDataReader = Await cmdSQL.ExecuteReaderAsync()
                        Do While Await rdrSQLData.ReadAsync
                            If intCount = 0 Then
                                strExceptions = rdrSQLData.Item(0)
                            Else
                                strExceptions = strExceptions & vbNewLine & rdrSQLData.Item(0)
                            End If
                            intCount = intCount + 1
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' An exception is added after any rows already read and counts as a finding, so a
            ' failed check still gets the warning icon.
            strExceptions = If(intCount = 0, ex.Message, strExceptions & vbNewLine & ex.Message)
            intCount = intCount + 1
        End Try


        UC_SQL_CheckDB.UC_SubTitle = "durchgeführt um " & Now.ToShortTimeString & " Uhr"
        UC_SQL_CheckDB.UC_IsImageRightVisibility = Windows.Visibility.Visible
        ' The warning icon and tooltip appear only if at least one row was read or the check failed.
        If intCount > 0 Then
            UC_SQL_CheckDB.ToolTip = strExceptions
            UC_SQL_CheckDB.SetValue(ToolTipService.InitialShowDelayProperty, FindResource("Main_ToolTipShowDelay"))
            UC_SQL_CheckDB.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/warning_red_32px.png"
        Else
            UC_SQL_CheckDB.UC_ImageSourceRight = "/ValtaRel;component/Medien/Icons/check_green_32px.png"
        End If

    End Sub
#End Region

#Region "CPU"
    Private Async Function GetCPUUsage() As Task(Of Single)
        Using PerfomanceCounterCPU As New PerformanceCounter("Processor", "% Processor Time", "_Total")
            ' The first NextValue call only sets a baseline, normally returning 0. The second
            ' call, one second later, gives the average load over that interval.
            PerfomanceCounterCPU.NextValue()
            Await Task.Delay(1000)
            Return PerfomanceCounterCPU.NextValue()
        End Using
    End Function

    Private Async Sub SetCPU()
        Try
            ' The one-second sampling runs on the thread pool. The UI updates after the Await.
            Dim CPUUsage = Await Task.Run(AddressOf GetCPUUsage)
            Dim CPUCores As Integer = Environment.ProcessorCount
            Dim CPUSpeed As UInteger = GetCurrentClockSpeed()
            Dim CPUTotal As Double = CPUCores * CPUSpeed / 1000
            UC_CPU_Auslastung.UC_GaugeValue = CPUUsage
            UC_CPU_Kerne.UC_SubTitleRight = CPUCores
            ' Clock speed is divided by 1000 and rounded to two places, e.g. 3400 becomes 3.4.
            UC_CPU_GHz.UC_SubTitleRight = Math.Round(CPUSpeed / 1000, 2)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "Workdrives"
    Private Async Function LoadDrives() As Task(Of List(Of String))
        Dim lstDrive As New List(Of String)
        For Each drvFile In My.Computer.FileSystem.Drives
            Try
                If Not drvFile.DriveType = IO.DriveType.CDRom Then
                    ' Each entry has the form "Name|TotalSize|AvailableFreeSpace", with sizes in
                    ' bytes. CD drives are left out, and any drive whose properties throw, such as
                    ' one that is not ready, is skipped without notice.
                    lstDrive.Add(drvFile.Name & "|" & drvFile.TotalSize & "|" & drvFile.AvailableFreeSpace)
                End If
            Catch ex As Exception
            End Try
        Next
        Return lstDrive
    End Function
#End Region

#Region "Komponents Info"
    Private Async Function GetCPUInfo() As Task(Of Object)
        ' Returns the late-bound WMI collection of Win32_Processor instances. Callers read its
        ' properties through late binding.
        Return GetObject("winmgmts:").InstancesOf("Win32_Processor")
    End Function
#End Region

#End Region

End Class
