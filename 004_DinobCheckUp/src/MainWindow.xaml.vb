Imports System.IO.DriveInfo
Imports System.IO.Pipes
Imports System.Net
Imports System.Net.Mail
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media.Animation
Imports Application = System.Windows.Application
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports dinob
Imports System.IO
Imports System.IO.MemoryMappedFiles
Imports System.Text.Encoding
Imports System.Net.FtpWebRequest
Imports System.Diagnostics
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Windows.Input
Imports cyneren.base

''' <summary>
''' Runs a health check of an installation and shows each result as a coloured text and icon pair.
''' Window_Initialized loads settings from the ini into fields and text boxes. The start button then
''' calls SetVariables to copy the edited boxes back into those fields before CheckSQLServer and
''' CheckDatabase read them, so that order matters. The checks run one after another, each wrapped
''' by SetLoading and SetResult. Selecting the second tab fills a system page (machine, OS, SQL
''' version, drives, CPU, RAM), and a separate button sends an SMTP test mail from the mail fields.
''' </summary>
Class MainWindow
    Private strActBackendPath As String
    Private strActServer As String
    ''' <summary>
    ''' Kept when the ini has no "database" key; SetVariables later replaces it with the text box
    ''' value.
    ''' </summary>
    Private strActDatabase As String = "Dinob"
    ''' <summary>
    ''' Not assigned anywhere else in this class, so every SQL login below uses this user name with
    ''' the password from TeBo_ServerPasswort.
    ''' </summary>
    Private strActSQLUser As String = "Dinob"
    Private strActTemplatepath As String
    Private strActFrontendPathBasis As String
    ''' <summary>
    ''' Permissions on this folder are checked separately from the backend path and shown in
    ''' TeBo_Berechtigungen2.
    ''' </summary>
    Private strActApplicationPath As String = AppDomain.CurrentDomain.BaseDirectory
    Private strActFrontendPath As String

#Region "Fenster-Events"
    ''' <summary>
    ''' Each ini key is optional, and a missing key leaves its field at the initializer value or
    ''' Nothing. Only server, database and backend path are copied into text boxes; the other keys
    ''' stay in fields only.
    ''' </summary>
    Private Sub Window_Initialized(sender As Object, e As EventArgs)
        Dim strIniPath As String = AppDomain.CurrentDomain.BaseDirectory
        ' If ReadIni returns Nothing, every key read below and the frontend fallback are skipped.
        Dim dicSettings As Dictionary(Of String, String) = Functions.ReadIni(strIniPath)

        If Not IsNothing(dicSettings) Then
            If dicSettings.ContainsKey("server") Then
                strActServer = dicSettings.Item("server")
                TeBo_Server.Text = strActServer
            End If
            If dicSettings.ContainsKey("database") Then
                strActDatabase = dicSettings.Item("database")
                TeBo_Database.Text = strActDatabase
            End If
            If dicSettings.ContainsKey("backendpfad") Then
                strActBackendPath = dicSettings.Item("backendpfad")
                TeBo_Backendpfad.Text = strActBackendPath
            End If
            If dicSettings.ContainsKey("frontendpfad") Then
                strActFrontendPath = dicSettings.Item("frontendpfad")
            End If
            If dicSettings.ContainsKey("templatepath") Then
                strActTemplatepath = dicSettings.Item("templatepath")
            End If
            If dicSettings.ContainsKey("frontendbasispfad") Then
                strActFrontendPathBasis = dicSettings.Item("frontendbasispfad")
            End If

            ' The fallback runs only inside the branch for a readable ini, so without settings
            ' strActFrontendPath stays Nothing.
            If Len(strActFrontendPath) = 0 Then strActFrontendPath = AppDomain.CurrentDomain.BaseDirectory
        End If

        Me.TeBo_Berechtigungen2.Text = Me.strActApplicationPath

        ' Runs even without settings, in which case strActBackendPath is still Nothing when passed
        ' here.
        Me.TeBo_ServerPasswort.Password = cyneren.base.SQL.CheckSQLPassword(strActBackendPath)
    End Sub

    ''' <summary>
    ''' The password is not copied here; the SQL checks read it straight from the password box on
    ''' every call.
    ''' </summary>
    Private Sub SetVariables()
        Try
            strActBackendPath = TeBo_Backendpfad.Text
            strActServer = TeBo_Server.Text
            strActDatabase = TeBo_Database.Text
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tests only whether a login to the server succeeds, since the connection string names no
    ''' database. Any exception while building or opening the connection jumps to Ende with
    ''' blnOpenConnection still False, so a wrong password or unreachable host yields False after at
    ''' most the 3-second timeout.
    ''' </summary>
    Private Function CheckSQLServer() As Boolean
        ' Len of Nothing is 0, so an unset server returns False before any connection is
        ' attempted.
        If Len(strActServer) = 0 Then Return False

        Dim blnReturn As Boolean = False
        Dim blnOpenConnection As Boolean = False

        On Error GoTo Ende
        Dim connection As New SqlConnection("Data Source= " & strActServer & ";User ID=" & strActSQLUser & ";Password= " & Me.TeBo_ServerPasswort.Password & ";Connection Timeout=3;MultipleActiveResultSets=True")

        connection.Open()
        blnOpenConnection = True
        connection.Close()
        connection.Dispose()
' Reached both after a successful Close and after any error; blnOpenConnection tells the two paths
' apart.
Ende:
        On Error GoTo 0

        If blnOpenConnection = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the connection reports Open and sys.databases has a row matching
    ''' strDatabase. The connection itself opens strActDatabase, while the lookup uses the
    ''' parameter; the callers in this class pass strActDatabase for both. A closed connection or
    ''' any error leads to Ende and returns False.
    ''' </summary>
    Private Function CheckDatabase(strDatabase As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim blnOpenConnection As Boolean = False

        On Error GoTo Ende
        ' LIKE makes % and _ in the name act as wildcards, so a value such as "Din%" would also
        ' count as found.
        Dim strSQL As String = "SELECT database_id FROM sys.databases WHERE [name] Like @name"

        Using connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, Me.TeBo_ServerPasswort.Password, 5, True, False, Nothing, -1)
            If connection.State.ToString = "Open" Then
                Using command As New SqlCommand(strSQL, connection)
                    command.Parameters.AddWithValue("@name", If(strDatabase, ""))

                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' Returning here disposes the reader, command and connection through the
                        ' enclosing Using blocks.
                        If reader.HasRows = False Then
                            blnReturn = False
                            Return blnReturn
                        End If
                    End Using
                End Using
                ' Only reached when the reader had at least one row.
                blnOpenConnection = True

            End If
        End Using
Ende:
        On Error GoTo 0

        If blnOpenConnection = False Then Return False
        Return True
    End Function

    Private Sub TCMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Index 1 is the second tab. LoadTechnik runs again each time that tab is reselected,
        ' which is why it clears the drive list first.
        If Me.TCMain.SelectedIndex = 1 Then
            Call LoadTechnik()
        End If
    End Sub
    Dim CPUItem

    ''' <summary>
    ''' Reads the "~MHz" value of the first processor key and falls back to 0 when the value is
    ''' absent. A missing key makes key Nothing, and the resulting exception is rethrown with a
    ''' German message prefix.
    ''' </summary>
    Private Function GetCurrentClockSpeed() As UInteger
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
                Return System.Convert.ToUInt32(key.GetValue("~MHz", 0))
            End Using
        Catch ex As Exception
            Throw New Exception("Fehler beim Auslesen der CPU-Geschwindigkeit: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Steps-Events"
    ''' <summary>
    ''' Reset clears all rows and SetButtonBorder disables the start border so a second click cannot
    ''' start an overlapping run. Each check then runs synchronously on the UI thread; the short
    ''' awaits inside SetLoading and SetResult are what let the window repaint between checks.
    ''' </summary>
    Private Async Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Await Reset()

        Await SetButtonBorder()

        Try
            ' Must precede the checks so they use the values currently typed into the boxes rather
            ' than the ini values.
            Call SetVariables()

            Await SetLoading(TeBo_Backendpfad_Result)
            Await SetResult(TeBo_Backendpfad_Result, Img_Backendpfad_Result, cyneren.base.Functions.FileExistsWithTimeOut("", strActBackendPath, 5000), "Pfad erreichbar", "Pfad nicht erreichbar", "Prüfen Sie den Pfad")

            Await SetLoading(TeBo_Berechtigungen_Result)
            Await SetResult(TeBo_Berechtigungen_Result, Img_Berechtigungen_Result, cyneren.base.clsCheck.CheckBerechtigungen(strActBackendPath), "Berechtigungen vorhanden", "Berechtigungen nicht vorhanden", "Prüfen Sie die Berechtigungen")

            Await SetLoading(TeBo_Berechtigungen2_Result)
            Await SetResult(TeBo_Berechtigungen2_Result, Img_Berechtigungen2_Result, cyneren.base.clsCheck.CheckBerechtigungen(strActApplicationPath), "Berechtigungen vorhanden", "Berechtigungen nicht vorhanden", "Prüfen Sie die Berechtigungen")


            Await SetLoading(TeBo_Server_Result)
            ' Kept in a variable because the database check and the two database-path checks
            ' depend on it.
            Dim blnServer As Boolean = CheckSQLServer()
            Await SetResult(TeBo_Server_Result, Img_Server_Result, blnServer, "SQL-Server erreichbar", "SQL-Server nicht erreichbar", "Prüfen Sie den SQL-Server")

            Await SetLoading(TeBo_Password_Result)
            Dim blnPasswordIsDefault As Boolean = False
            ' The comparison is case-insensitive. Because SetResult colours by the boolean, a
            ' matching default password takes the green branch and an own password takes the red
            ' branch with its explanatory tooltip.
            If Me.TeBo_ServerPasswort.Password.ToLower = "default_password_placeholder" Then blnPasswordIsDefault = True
            Await SetResult(TeBo_Password_Result, Img_Password_Result, blnPasswordIsDefault, "Standard-Passwort", "Eigenes Passwort", "Es wird ein eigenes Passwort benutzt")

            Await SetLoading(TeBo_Database_Result)
            Dim blnDatabase As Boolean = False
            ' When the server is unreachable the database check is skipped and shown as failed.
            If blnServer = True Then blnDatabase = CheckDatabase(strActDatabase)
            Await SetResult(TeBo_Database_Result, Img_Database_Result, blnDatabase, "Datenbank erreichbar", "Datenbank nicht erreichbar", "Prüfen Sie die Datenbank")

            ' The backend path stored in the database is written to both boxes, and the same path
            ' and permission checks as above are then run on that value.
            If blnServer = True And blnDatabase = True Then
                Using connection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, Me.TeBo_ServerPasswort.Password, 5, True, True, Nothing, -1)
                    Me.TeBo_BerechtigungenAusDB.Text = GetValues.GetBackendPathFromTable("", connection)
                    Me.TeBo_VerfügbarkeitAusDB.Text = Me.TeBo_BerechtigungenAusDB.Text
                End Using

                Await SetLoading(TeBo_VerfügbarkeitAusDB_Result)
                Await SetResult(TeBo_VerfügbarkeitAusDB_Result, Img_VerfügbarkeitAusDB_Result, cyneren.base.Functions.FileExistsWithTimeOut("", Me.TeBo_VerfügbarkeitAusDB.Text, 5000), "Pfad erreichbar", "Pfad nicht erreichbar", "Prüfen Sie den Pfad")

                Await SetLoading(TeBo_BerechtigungenAusDB_Result)
                Await SetResult(TeBo_BerechtigungenAusDB_Result, Img_BerechtigungenAusDB_Result, cyneren.base.clsCheck.CheckBerechtigungen(Me.TeBo_BerechtigungenAusDB.Text), "Berechtigungen vorhanden", "Berechtigungen nicht vorhanden", "Prüfen Sie die Berechtigungen")

            Else
                ' Both database-derived rows are marked red as "Prüfung nicht möglich" without a
                ' loading phase.
                Await SetResult(TeBo_VerfügbarkeitAusDB_Result, Img_VerfügbarkeitAusDB_Result, False, "Pfad erreichbar", "Prüfung nicht möglich", "Prüfen Sie den Pfad")
                Await SetResult(TeBo_BerechtigungenAusDB_Result, Img_BerechtigungenAusDB_Result, False, "Berechtigungen vorhanden", "Prüfung nicht möglich", "Prüfen Sie die Berechtigungen")

            End If
            ' The start border is restored only after every check has finished.
            brd_Start.IsEnabled = True
            brd_Start.Opacity = 1
            TeBlo_Start.Text = "Test starten"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the icon and picks text, tooltip, brush and image by Check. The success tooltip waits
    ''' 1000 ms before appearing, the failure tooltip only 100 ms. The six 10 ms awaits (about 60
    ''' ms) yield to the dispatcher so the row is painted before the next blocking check starts.
    ''' FindResource throws if a brush key is missing, which ends the run in the caller's Catch.
    ''' </summary>
    Private Async Function SetResult(Obj As TextBlock, Img As Image, Check As Boolean, TextOK As String, TextNotOK As String, ToolTipNotOk As String) As Task
        Img.Visibility = Visibility.Visible
        If Check = True Then
            Obj.Text = TextOK
            Obj.ToolTip = "Test erfolgreich"
            Obj.SetValue(ToolTipService.InitialShowDelayProperty, 1000)
            Obj.Foreground = Me.FindResource("Default_Green")
            Img.Source = New BitmapImage(New Uri("pack://application:,,,/DinobCheckUp;component/Medien/statusinfo_green_24px.png"))
        Else
            Obj.Text = TextNotOK
            Obj.ToolTip = ToolTipNotOk
            Obj.SetValue(ToolTipService.InitialShowDelayProperty, 100)
            Obj.Foreground = Me.FindResource("Default_Red")
            Img.Source = New BitmapImage(New Uri("pack://application:,,,/DinobCheckUp;component/Medien/statusinfo_red_24px.png"))
        End If
        For i As Integer = 0 To 5
            Await Task.Delay(10)
        Next
    End Function
    ''' <summary>
    ''' Sets the same text six times with a 10 ms await each, which gives the UI about 60 ms to
    ''' render "Test läuft..." before the following synchronous check blocks the thread.
    ''' </summary>
    Private Async Function SetLoading(Obj As TextBlock) As Task
        For i As Integer = 0 To 5
            Obj.Text = "Test läuft..."
            Await Task.Delay(10)
        Next
    End Function
    ''' <summary>
    ''' Contains no Await, so it finishes before returning. It puts all eight result rows back to
    ''' the placeholder text in slate gray with hidden icons.
    ''' </summary>
    Private Async Function Reset() As Task
        Dim Ergebnis As String = "noch kein Ergebnis"
        Me.TeBo_Backendpfad_Result.Text = Ergebnis
        Me.TeBo_Backendpfad_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Backendpfad_Result.Visibility = Visibility.Hidden

        Me.TeBo_Berechtigungen_Result.Text = Ergebnis
        Me.TeBo_Berechtigungen_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Berechtigungen_Result.Visibility = Visibility.Hidden

        Me.TeBo_Berechtigungen2_Result.Text = Ergebnis
        Me.TeBo_Berechtigungen2_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Berechtigungen2_Result.Visibility = Visibility.Hidden

        Me.TeBo_BerechtigungenAusDB_Result.Text = Ergebnis
        Me.TeBo_BerechtigungenAusDB_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_BerechtigungenAusDB_Result.Visibility = Visibility.Hidden

        Me.TeBo_VerfügbarkeitAusDB_Result.Text = Ergebnis
        Me.TeBo_VerfügbarkeitAusDB_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_VerfügbarkeitAusDB_Result.Visibility = Visibility.Hidden

        Me.TeBo_Server_Result.Text = Ergebnis
        Me.TeBo_Server_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Server_Result.Visibility = Visibility.Hidden

        Me.TeBo_Password_Result.Text = Ergebnis
        Me.TeBo_Password_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Password_Result.Visibility = Visibility.Hidden

        Me.TeBo_Database_Result.Text = Ergebnis
        Me.TeBo_Database_Result.Foreground = cyneren.base.Colors.DefaultSlateGray
        Me.Img_Database_Result.Visibility = Visibility.Hidden
    End Function
    ''' <summary>
    ''' Contains no Await. Disabling the border stops it receiving mouse input, which prevents a new
    ''' run while one is in progress.
    ''' </summary>
    Private Async Function SetButtonBorder() As Task
        brd_Start.IsEnabled = False
        brd_Start.Opacity = 0.5
        TeBlo_Start.Text = "Test läuft..."
    End Function
#End Region
#Region "Technik-Exploarer"

    ''' <summary>
    ''' Each piece of information has its own Try so one failure does not stop the rest. Most blocks
    ''' report errors in a message box, but the SQL version block ignores them silently.
    ''' </summary>
    Private Async Sub LoadTechnik()
        Try
            Me.Technik_PCName.Text = Environment.MachineName
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            Me.Technik_Username.Text = Environment.UserName
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Try
            Me.Technik_UserDomainName.Text = Environment.UserDomainName
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        Try
            Me.Technik_Betriebssystem.Text = GetValues.GetWindowsVersion
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        Try
            Dim strResult As String = "?"

            ' These checks read the fields set at startup or by the last test run, while the
            ' version query below uses the text boxes directly.
            Dim blnServer As Boolean = CheckSQLServer()
            Dim blnDatabase As Boolean = CheckDatabase(strActDatabase)

            If blnServer = True And blnDatabase = True Then
                If Len(Me.TeBo_Server.Text) > 0 Then
                    Using cnn As SqlConnection = SQL.MakeNewSQLConnection(Me.TeBo_Server.Text, Me.TeBo_Database.Text, strActSQLUser, Me.TeBo_ServerPasswort.Password, 5, True, True, Nothing, -1)
                        Dim strSQL As String = "SELECT SERVERPROPERTY('productversion'),SERVERPROPERTY('productlevel'),SERVERPROPERTY('edition')"
                        Using cmd As New SqlCommand(strSQL, cnn)
                            Using reader As SqlDataReader = cmd.ExecuteReader
                                While reader.Read
                                    ' Formats the first three server properties as "version, level
                                    ' (edition)". The loop keeps the last row read, and "?"
                                    ' remains shown if any check fails or the server box is empty.
                                    strResult = reader.GetValue(0) & ", " & reader.GetValue(1) & " (" & reader.GetValue(2) & ")"
                                End While

                            End Using
                        End Using
                    End Using
                End If
            End If
            Me.Technik_SQLVersion.Text = strResult
        Catch ex As Exception

        End Try

        Try
            Me.SP_Drives.Children.Clear()

            ' Reading the drives runs on a pool thread; each entry comes back as "name|total
            ' bytes|free bytes".
            Dim strDrivesWithFreeSpace As List(Of String) = Await Task.Run(Function() LoadDrives())

            For i As Integer = 0 To strDrivesWithFreeSpace.Count - 1
                Dim strName As String = Split(strDrivesWithFreeSpace.Item(i), "|")(0)
                ' The split strings are converted implicitly to Double; they hold whole byte
                ' counts, so there is no decimal separator to misread.
                Dim dblSizeGesamt As Double = Split(strDrivesWithFreeSpace.Item(i), "|")(1)
                Dim dblSizeFree As Double = Split(strDrivesWithFreeSpace.Item(i), "|")(2)
                ' Used share in percent, for example total 500 and free 125 gives (375/500)*100 =
                ' 75. The Double is rounded on assignment to Long.
                Dim dblPercent As Long = ((dblSizeGesamt - dblSizeFree) / dblSizeGesamt) * 100

                Dim tbDriveName As New TextBlock With {
                    .Text = "Laufwerk (" & Replace(strName, ":\", "") & ")",
                    .FontSize = 13,
                    .FontWeight = FontWeights.SemiBold,
                    .Foreground = Me.FindResource("Default_Black"),
                    .Margin = New Thickness(5)
                }
                Dim tbDrivePercentAllocated As New TextBlock With {
                    .Text = dblPercent & "% belegt",
                    .FontSize = 11,
                    .FontWeight = FontWeights.SemiBold,
                    .Foreground = Me.FindResource("Default_SlateGray"),
                    .Margin = New Thickness(5, -2.5, 5, 5)
                }
                Dim sep As New Separator With {
                    .Margin = New Thickness(0, -1, 0, 0),
                    .Background = Me.FindResource("BorderLine_GrayLight")
                }
                Dim pb As New ProgressBar With {
                    .Value = dblPercent,
                    .Maximum = 100,
                    .Minimum = 0,
                    .Height = 2.5,
                    .Margin = New Thickness(125, -20, 10, 0),
                    .Foreground = Me.FindResource("Default_Green"),
                    .BorderThickness = New Thickness(0),
                    .Background = Me.FindResource("Default_SlateGray_Light")
                }
                ' Colour bands: up to 50 stays green, 51 to 90 turns yellow, and above 90 turns
                ' red, for example 75 is yellow and 95 is red.
                If dblPercent > 50 Then
                    pb.Foreground = Me.FindResource("Default_Yellow_Dark")
                    If dblPercent > 90 Then
                        pb.Foreground = Me.FindResource("Default_Red")
                    End If
                End If
                ' Each drive adds four children in this order; the bar's margin of 125 left and
                ' -20 top places it beside the name line rather than below it.
                Me.SP_Drives.Children.Add(tbDriveName)
                Me.SP_Drives.Children.Add(tbDrivePercentAllocated)
                Me.SP_Drives.Children.Add(pb)
                Me.SP_Drives.Children.Add(sep)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            ' GetCPUInfo runs on a pool thread. Since the loop assigns each processor's name in
            ' turn, on a machine with several processors the last name is shown.
            Dim _CpuInfos = Await Task.Run(Function() GetCPUInfo())
            If Err.Number = 0 Then
                For Each CpuInfo In _CpuInfos
                    Me.Technik_CPU.Text = Trim(CpuInfo.Name)
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            Me.Technik_CPUKerne.Text = Environment.ProcessorCount
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            Dim cores As Integer = Environment.ProcessorCount
            Dim clockSpeedMHz As UInteger = GetCurrentClockSpeed()
            ' The display below uses only the registry MHz divided by 1000 and rounded to two
            ' places, for example 2904 MHz shows as 2.9.
            Dim clockSpeedGHz As Double = (cores * clockSpeedMHz) / 1000.0

            Me.Technik_CPUGHz.Text = Math.Round(clockSpeedMHz / 1000, 2)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            ' The sampling wait of about one second runs off the UI thread.
            Dim Nutzung As Single = Await Task.Run(Function() GetCPUUsage())
            ' CLng rounds, so 37.6 shows as 38% while the bar gets the unrounded value.
            Me.Technik_CPUAuslastung.Text = CLng(Nutzung) & "%"
            Me.PB_CPUAuslastung.Value = Nutzung
            If Nutzung > 50 Then
                Me.PB_CPUAuslastung.Foreground = Me.FindResource("Default_Yellow_Dark")
                If Nutzung > 90 Then
                    Me.PB_CPUAuslastung.Foreground = Me.FindResource("Default_Red")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            ' Divides bytes by 1024, 1024 and then 1000; for example 17,179,869,184 bytes gives
            ' 16384 / 1000 = 16.384, shown as 16 GB.
            Me.Technik_RAM.Text = CType(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024 / 1000, Int64).ToString("N0") & " GB"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            Dim totalMemory As ULong = My.Computer.Info.TotalPhysicalMemory
            Dim availableMemory As ULong = My.Computer.Info.AvailablePhysicalMemory
            Dim usedMemory As ULong = totalMemory - availableMemory
            ' For example 16 GB total with 4 GB available gives 100 - 25 = 75. The Double result
            ' is rounded on assignment to Long.
            Dim percentageUsed As Long = 100 - ((availableMemory / totalMemory) * 100)

            Me.Technik_RAMAuslastung.Text = percentageUsed & "%"

            Dim usedMemoryPhysical As Long = CLng(usedMemory / 1024 / 1024 / 1000)
            Dim freeMemoryPhysical As Long = CLng(availableMemory / 1024 / 1024 / 1000)

            Me.Technik_RAMUse.Text = usedMemoryPhysical.ToString("N0") & " GB"
            Me.Technik_RAMNotUse.Text = freeMemoryPhysical.ToString("N0") & " GB"

            Me.PB_RAMAuslastung.Value = percentageUsed
            If percentageUsed > 50 Then
                Me.PB_RAMAuslastung.Foreground = Me.FindResource("Default_Yellow_Dark")
                If percentageUsed > 90 Then
                    Me.PB_RAMAuslastung.Foreground = Me.FindResource("Default_Red")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Contains no Await and is called through Task.Run. DriveInfo throws for drives that are not
    ''' ready, so each drive has its own Try and unreadable drives are simply left out of the list.
    ''' </summary>
    Private Async Function LoadDrives() As Task(Of List(Of String))
        Dim strReturn As New List(Of String)

        For Each drive As IO.DriveInfo In My.Computer.FileSystem.Drives
            Try
                strReturn.Add(drive.Name & "|" & drive.TotalSize & "|" & drive.AvailableFreeSpace)
            Catch ex As Exception
            End Try
        Next

        Return strReturn
    End Function


    Private Async Function GetCPUInfo() As Task(Of Object)
        ' Late-bound WMI query through the "winmgmts:" moniker; it returns the Win32_Processor
        ' collection that the caller enumerates.
        Return GetObject("winmgmts:").InstancesOf("Win32_Processor")
    End Function

    ''' <summary>
    ''' The first NextValue of a processor-time counter returns 0, so the counter is sampled, then
    ''' after one second sampled again to get the average load over that interval.
    ''' </summary>
    Private Async Function GetCPUUsage() As Task(Of Single)
        Using cpuCounter As New PerformanceCounter("Processor", "% Processor Time", "_Total")
            cpuCounter.NextValue()
            Await Task.Delay(1000)

            Return cpuCounter.NextValue()
        End Using
    End Function
#End Region

    Private Sub TextBlock_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Late binding on sender lets any element with a Foreground property use this hover
        ' highlight.
        sender.foreground = Me.FindResource("Default_Blue")
    End Sub

    Private Sub TextBlock_MouseLeave(sender As Object, e As MouseEventArgs)
        sender.foreground = Me.FindResource("Default_SlateGray")
    End Sub

    ''' <summary>
    ''' Requires host, user, password, sender and recipient, and an empty port becomes 0. The mail
    ''' is sent synchronously on the UI thread. Any failure, including a non-numeric port during its
    ''' implicit conversion to Integer, ends in the message box of the Catch.
    ''' </summary>
    Private Sub brd_StartMail_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim host As String = TeBo_Mailserver.Text
            Dim benutzer As String = TeBo_Mailuser.Text
            Dim passwort As String = TeBo_MailPassword.Password
            Dim absender As String = TeBo_MailAbsender.Text
            Dim empfaenger As String = TeBo_MailEmpfänger.Text
            Dim port As String = TeBo_MailPort.Text
            Dim ssl As Boolean = chkMailSSL.IsChecked

            If Len(port) = 0 Then port = 0

            If Len(host) = 0 Or Len(benutzer) = 0 Or Len(passwort) = 0 Or Len(absender) = 0 Or Len(empfaenger) = 0 Then
                MsgBox("Es wurden nicht alle Mail-Relevanten Informationen hinterlegt.", MsgBoxStyle.OkOnly, "Plausibilitätsproblem")
                Exit Sub
            End If


            Dim firstEmpfaenger As String = Split(empfaenger, ";")(0)

            ' Textvariable inkl. der Zeilenumbrüche in den Text einfügen
            Dim body As String = "Sehr geehrte Damen und Herren, " & vbNewLine & vbNewLine
            body &= "Dies ist eine Testmail." & vbNewLine & vbNewLine & vbNewLine
            body &= "Mit freundlichen Grüßen" & vbNewLine
            body &= "Ihr Support-Team"


            Using mailMessage As New MailMessage(absender, firstEmpfaenger)
                mailMessage.Body = $"{body}" ' Text in die Nachricht einfügen
                Using mailClient As New SmtpClient(host, port) With {
                    .Credentials = New Net.NetworkCredential(benutzer, passwort),
                    .DeliveryMethod = SmtpDeliveryMethod.Network,
                    .EnableSsl = ssl
                }
                    mailClient.Send(mailMessage)
                End Using
            End Using

            ' Pauses the UI thread for half a second after Send returns and before the
            ' confirmation box appears.
            System.Threading.Thread.Sleep(500)

            MsgBox("Testmail wurde von " & absender & " an " & firstEmpfaenger & " verschickt.", MsgBoxStyle.OkOnly, "Testmail")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
