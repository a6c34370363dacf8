' Hosts a report viewer that another program starts with one pipe-separated argument, which is
' stored in the shared Functions state. Window_Initialized reads that argument and the ini
' settings, then builds the report connection string. It then starts a one-shot DispatcherTimer,
' so the actual load runs after initialization has returned. LoadReport refills the report
' dictionaries, sets the ribbon buttons, and then takes one of three paths: it shows the report in
' the preview, exports it straight to a desktop PDF, or, for invoice calls in output mode 2,
' exports each pending job as PDF plus XML. Both export paths end the process. Ribbon toggles
' write flags into Functions and reload the report, and boolTimerLoad keeps them from doing so
' before the first load. Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text

Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports DevExpress.Data.DataSourceJsonParser
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.Utils.Html.Internal
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports cyneren.base
Imports MahApps.Metro.Controls


Public Class MainWindow

    ''' <summary>
    ''' Runs only once: TimerTick stops it before doing anything. Its interval is never set, so the
    ''' tick comes as soon as the dispatcher gets to it after initialization.
    ''' </summary>
    Private ReadOnly TimerLoading As New DispatcherTimer
    ''' <summary>
    ''' Set to True only in TimerTick. Toggle handlers check it so that checked states set while the
    ''' ribbon loads, such as btnDuplexdruck_Loaded assigning IsChecked, do not start a reload
    ''' before the first LoadReport.
    ''' </summary>
    Public boolTimerLoad As Boolean = False

    Private Sub Window_Initialized(sender As Object, e As EventArgs)

        ' Registers this window in the shared state ahead of the other Functions calls below.
        Functions.MainWindow_Global = Me

        Functions.SetLoadingScreen(True)


        ' GetCommandLineArgs(0) is the executable itself, so a length above 1 means an argument
        ' was passed. Only the first argument is read; with none, the process shows a message and
        ' exits.
        If System.Environment.GetCommandLineArgs.Length > 1 Then
            If Len(System.Environment.GetCommandLineArgs(1)) > 0 Then
                ' Fields 0 to 5 are read without a guard, so the argument needs at least six
                ' parts. For example, the fields Lohn@@Bericht, Lohn, V, 42, a year, 3, 126 and
                ' 5;x give report "Lohn Bericht", user 42, client 3, object id 126 and open args
                ' "5;x".
                Functions.strPARReport = Split(System.Environment.GetCommandLineArgs(1), "|")(0)
                Functions.strPARModule = Split(System.Environment.GetCommandLineArgs(1), "|")(1)
                Functions.strPARViewName = Split(System.Environment.GetCommandLineArgs(1), "|")(2)

                ' Only the three name fields turn "@@" back into spaces; the user, numeric and
                ' open-argument fields are taken as they are.
                Functions.strPARReport = Functions.strPARReport.Replace("@@", " ")
                Functions.strPARModule = Functions.strPARModule.Replace("@@", " ")
                Functions.strPARViewName = Functions.strPARViewName.Replace("@@", " ")

                Functions.strPARUser = Split(System.Environment.GetCommandLineArgs(1), "|")(3)
                Functions.intPARYear = CInt(Split(System.Environment.GetCommandLineArgs(1), "|")(4))
                Functions.intPARClientID = CInt(Split(System.Environment.GetCommandLineArgs(1), "|")(5))

                ' The object id and open args are optional. If field 6 or 7 is missing, or field 6
                ' is not numeric, the exception is swallowed and the earlier value in Functions
                ' stays.
                Try
                    Functions.lngDBObjectID = CLng(Split(System.Environment.GetCommandLineArgs(1), "|")(6))
                Catch
                End Try

                Try
                    Functions.strOpenArgs = Split(System.Environment.GetCommandLineArgs(1), "|")(7)
                Catch
                End Try

                ' The user field is kept as a string and also parsed here into the numeric id used
                ' by the settings queries. A non-numeric user field fails at this point.
                Functions.lngActUserID = CLng(Functions.strPARUser)
            End If
        Else
            MsgBox("Parameterdaten fehlen. EvtaTix kann nicht direkt gestartet werden!")
            Environment.Exit(0)
        End If

        'entfernt die verbinungszeichenfolge wenn diese angegeben ist in der exe.config
        Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        config.ConnectionStrings.ConnectionStrings.Clear()
        config.Save()

        'Lesen der Backendpfad aus der CYNEREN.ini welche im Anwendungspfad des Clients liegen muss
        Dim dicStrings As Dictionary(Of String, String) = cyneren.base.Functions.ReadIni(AppDomain.CurrentDomain.BaseDirectory)

        ' Each ini key is optional; a missing key leaves the shared value unchanged.
        If dicStrings.ContainsKey("server") = True Then Functions.strActServer = dicStrings("server")
        If dicStrings.ContainsKey("database") = True Then Functions.strActDatabase = dicStrings("database")
        If dicStrings.ContainsKey("backendpfad") = True Then Functions.strActBackendPath = dicStrings("backendpfad")

        ' If the password lookup throws, the error is ignored and strActSQLPassword keeps whatever
        ' it held before.
        Try
            Functions.strActSQLPassword = cyneren.base.SQL.CheckSQLPassword(Functions.strActBackendPath)
        Catch ex As Exception

        End Try

        ' Connectionstring des Reportings vorbereiten
        Functions.strReportConString = "XpoProvider=MSSqlServer;" & cyneren.base.SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser, Functions.strActSQLPassword).ConnectionString
        ' Prefixing the SQL connection string with the XPO provider key lets DevExpress data
        ' access use it through CustomStringConnectionParameters.
        Functions.ReportconnectionParameters = New CustomStringConnectionParameters(Functions.strReportConString)

        Me.WindowState = System.Windows.WindowState.Maximized

        'Start des Timers für das Loadingscreen
        AddHandler TimerLoading.Tick, Sub(a, b) TimerTick()
        ' Loading is deferred to the timer instead of running here, so initialization finishes
        ' before the long report build starts.
        TimerLoading.Start()

    End Sub

    Private Sub TimerTick()

        ' Stopping first makes sure this handler, and with it the initial LoadReport, runs only
        ' once.
        TimerLoading.Stop()

        ' Three passes of DoEvents with 5 ms pauses, about 15 ms in total, pump pending window
        ' messages so the loading screen can update before the blocking load.
        For intCount = 0 To 2
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(5)
        Next

        ' Set before LoadReport, so from now on the ribbon toggles are allowed to reload the
        ' report.
        boolTimerLoad = True

        Functions.SetTitle(Functions.strPARReport)

        LoadReport()

    End Sub

    Public Sub LoadReport()

        Try

            ' The dictionaries are cleared before FillDicReport refills them. Otherwise entries
            ' from an earlier load, for example one started by a ribbon button, would remain.
            Functions.DicMainReportsID.Clear()
            Functions.DicMainPictureReportsID.Clear()
            Functions.DicMainPDFReportsID.Clear()
            Functions.DicMainTimeReportsID.Clear()
            Functions.DicMainDrillDownReportsID.Clear()
            Functions.DicMainDuplexReportsID.Clear()

            ' Dictionarys mit Werten füllen um auf das gedruckte zurückzugreifen
            Functions.FillDicReport()

            ' Report Buttons aktivieren 
            SetReportButtons()

            ' The object id must be a key of DicMainReportsID even for invoice calls (id 999),
            ' because this check runs before IsInvoiceReportCall. A missing key or a Nothing entry
            ' throws and ends the process through the catch below.
            If Not Functions.DicMainReportsID.ContainsKey(Functions.lngDBObjectID) Then
                Throw New Exception($"Der Bericht wurde nicht gefunden.")
            End If

            Dim report As XtraReport = Functions.DicMainReportsID(Functions.lngDBObjectID)
            If report Is Nothing Then
                Throw New ArgumentNullException(NameOf(report))
            End If

            report.DisplayName = Functions.strPARReport

            ' Rechnungsaufträge im E-Rechnungsmodus (OutputMode 2) werden je Auftrag als PDF mit der
            ' XML-Datei exportiert statt in der Vorschau gezeigt.
            If IsInvoiceReportCall() Then
                ' If there are no pending jobs, the count check fails and the code falls through
                ' to the normal preview/PDF path. Because ValidateSameOutputMode rejects mixed
                ' lists, looking at the first job's mode decides for all of them.
                Dim jobs As List(Of InvoiceReportJobInfo) = LoadCurrentInvoiceReportJobs()
                ValidateSameOutputMode(jobs)
                If jobs.Count > 0 AndAlso jobs(0).OutputMode = 2 Then
                    ExportEInvoiceJobs(jobs)
                    Return
                End If
            End If

            ' Reports listed in DicMainPDFReportsID never reach the preview; the export method
            ' ends the process.
            If Functions.DicMainPDFReportsID.ContainsKey(Functions.lngDBObjectID) Then
                ExportReportDirectlyAsPdf(report)
                Return
            End If

            ' The source is assigned first. CreateDocument(True) then builds pages in the
            ' background, so the preview fills while generation continues.
            documentPreview1.DocumentSource = report
            report.CreateDocument(True)

        Catch ex As Exception

            ' Any failure ends the process, including failures during reloads triggered from the
            ' ribbon.
            MsgBox("Fehler beim Öffnen des Berichts. " & ex.Message)
            Environment.Exit(0)

        End Try


    End Sub

#Region "E-Rechnung Export"

    Private Function IsInvoiceReportCall() As Boolean

        ' The invoice path is chosen by this fixed object id alone.
        Return Functions.lngDBObjectID = 999

    End Function

    Private Function LoadCurrentInvoiceReportJobs() As List(Of InvoiceReportJobInfo)

        Dim result As New List(Of InvoiceReportJobInfo)

        ' Only pending jobs of the calling user are read (JobStatus 0 or NULL), in ascending Id
        ' order. ISNULL turns NULL text and numbers into "" and 0, so the CStr and CInt
        ' conversions below do not see DBNull.
        Dim strSQL As String =
        "SELECT    Id,    CreatedByUserId,    ISNULL(OutputMode, 0) AS OutputMode,    ISNULL(InvoiceNumber, '') AS InvoiceNumber,    ISNULL(CustomerNameSnapshot, '') AS CustomerNameSnapshot,    ISNULL(EInvoiceXmlPath, '') AS EInvoiceXmlPath,    ISNULL(OutputPath, '') AS OutputPath,    ISNULL(JobStatus, 0) AS JobStatus FROM dbo.Reporting_InvoiceReportJob WHERE CreatedByUserId = @CreatedByUserId   AND ISNULL(JobStatus, 0) = 0 ORDER BY Id;"

        Dim strConnection As String = cyneren.base.SQL.MakeNewSQLConnection(
        Functions.strActServer,
        Functions.strActDatabase,
        Functions.strActSQLUser,
        Functions.strActSQLPassword
    ).ConnectionString

        Using cn As New SqlConnection(strConnection)
            Using com As New SqlCommand(strSQL, cn)

                ' The user id comes from field 3 of the command-line argument. That field has
                ' already been proven numeric in Window_Initialized.
                com.Parameters.AddWithValue("@CreatedByUserId", CLng(Functions.strPARUser))

                cn.Open()

                Using reader As SqlDataReader = com.ExecuteReader

                    While reader.Read

                        result.Add(New InvoiceReportJobInfo With {
                        .Id = CLng(reader("Id")),
                        .CreatedByUserId = CLng(reader("CreatedByUserId")),
                        .OutputMode = CInt(reader("OutputMode")),
                        .InvoiceNumber = CStr(reader("InvoiceNumber")),
                        .CustomerNameSnapshot = CStr(reader("CustomerNameSnapshot")),
                        .EInvoiceXmlPath = CStr(reader("EInvoiceXmlPath")),
                        .OutputPath = CStr(reader("OutputPath")),
                        .JobStatus = CInt(reader("JobStatus"))
                    })

                    End While

                End Using

            End Using
        End Using

        Return result

    End Function

    Private Sub ValidateSameOutputMode(jobs As List(Of InvoiceReportJobInfo))

        ' Counts the distinct modes. An empty list gives 0 and a uniform list gives 1; modes 2, 2,
        ' 0 give {2, 0}, a count of 2, and the method throws.
        If jobs.Select(Function(j) j.OutputMode).Distinct.ToList.Count > 1 Then
            Throw New Exception("Die geladenen InvoiceReportJobs enthalten unterschiedliche OutputModes.")
        End If

    End Sub

    Private Function GetDesktopInvoiceExportFolder() As String

        Dim strDesktop As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
        ' The seconds-resolution timestamp gives each run its own folder. Two runs within the same
        ' second share one, since CreateDirectory does not fail on an existing folder.
        Dim strFolderName As String = "E-Rechnungen_" & System.DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim strExportFolder As String = System.IO.Path.Combine(strDesktop, strFolderName)

        System.IO.Directory.CreateDirectory(strExportFolder)

        Return strExportFolder

    End Function

    ''' <summary>
    ''' Example: invoice "RE 17/01" and customer " Muster  GmbH " become "RE_17_01_Muster_GmbH.pdf".
    ''' A blank number falls back to "Rechnung_&lt;Id&gt;", and a blank customer drops the suffix.
    ''' Two jobs whose cleaned names match get the same path.
    ''' </summary>
    Private Function BuildEInvoicePdfPath(exportFolder As String, job As InvoiceReportJobInfo) As String

        Dim invoiceNumber As String = SafeFileName(job.InvoiceNumber)
        Dim customerName As String = SafeFileName(job.CustomerNameSnapshot)

        If String.IsNullOrWhiteSpace(invoiceNumber) Then
            invoiceNumber = "Rechnung_" & job.Id.ToString
        End If

        Dim fileName As String

        If String.IsNullOrWhiteSpace(customerName) Then
            fileName = invoiceNumber & ".pdf"
        Else
            fileName = invoiceNumber & "_" & customerName & ".pdf"
        End If

        Return System.IO.Path.Combine(exportFolder, fileName)

    End Function

    Private Function SafeFileName(value As String) As String

        ' Blank input returns "", which BuildEInvoicePdfPath treats as a missing value.
        If String.IsNullOrWhiteSpace(value) Then Return ""

        Dim result As String = value.Trim

        For Each invalidChar In System.IO.Path.GetInvalidFileNameChars

            result = result.Replace(invalidChar, "_"c)

        Next

        result = result.Replace(" "c, "_"c)

        ' Replace handles pairs without overlap, so runs need several passes. For example, "a___b"
        ' becomes "a__b" and then "a_b".
        While result.Contains("__")

            result = result.Replace("__", "_")

        End While

        ' Leading and trailing underscores are removed. A value made only of invalid characters or
        ' spaces therefore ends up as "".
        Return result.Trim("_"c)

    End Function

    ''' <summary>
    ''' The checks run in order, and the first one that fails throws. ExportEInvoiceJobs catches
    ''' that per job and stores the message with status 2. An empty XML file counts as a failure,
    ''' just like a missing one.
    ''' </summary>
    Private Sub ValidateEInvoiceJob(job As InvoiceReportJobInfo)

        If job Is Nothing Then

            Throw New Exception("InvoiceReportJob wurde nicht gefunden.")

        End If

        If job.OutputMode <> 2 Then

            Throw New Exception("InvoiceReportJob " & CStr(job.Id) & " ist nicht für E-Rechnungs-Export vorgesehen.")

        End If

        If String.IsNullOrWhiteSpace(job.EInvoiceXmlPath) Then

            Throw New Exception("Für InvoiceReportJob " & CStr(job.Id) & " fehlt der EInvoiceXmlPath.")

        End If

        If Not System.IO.File.Exists(job.EInvoiceXmlPath) Then

            Throw New System.IO.FileNotFoundException(
            "Die XML-Datei für InvoiceReportJob " & CStr(job.Id) & " wurde nicht gefunden.",
            job.EInvoiceXmlPath)

        End If

        If New System.IO.FileInfo(job.EInvoiceXmlPath).Length = 0 Then

            Throw New Exception("Die XML-Datei für InvoiceReportJob " & CStr(job.Id) & " ist leer.")

        End If

    End Sub

    Private Sub UpdateInvoiceReportJobOutput(jobId As Long, outputPdfPath As String)

        ' Writes only the output path and finish time. The status is stored by a separate call on
        ' its own connection, so on success FinishedAt is set twice. If that second call fails,
        ' the job keeps OutputPath and is then marked 2 by the caller's catch.
        Dim strSQL As String =
        "UPDATE dbo.Reporting_InvoiceReportJob SET OutputPath = @OutputPath,     FinishedAt = GETDATE() WHERE Id = @Id;"

        Dim strConnection As String = cyneren.base.SQL.MakeNewSQLConnection(
        Functions.strActServer,
        Functions.strActDatabase,
        Functions.strActSQLUser,
        Functions.strActSQLPassword
    ).ConnectionString

        Using cn As New SqlConnection(strConnection)
            Using com As New SqlCommand(strSQL, cn)

                com.Parameters.AddWithValue("@Id", jobId)
                com.Parameters.AddWithValue("@OutputPath", outputPdfPath)

                cn.Open()
                com.ExecuteNonQuery()

            End Using
        End Using

    End Sub

    Private Sub UpdateInvoiceReportJobStatus(jobId As Long, jobStatus As Integer, errorMessage As String)

        Dim strSQL As String =
        "UPDATE dbo.Reporting_InvoiceReportJob SET JobStatus = @JobStatus,     ErrorMessage = @ErrorMessage,     FinishedAt = GETDATE() WHERE Id = @Id;"

        Dim strConnection As String = cyneren.base.SQL.MakeNewSQLConnection(
        Functions.strActServer,
        Functions.strActDatabase,
        Functions.strActSQLUser,
        Functions.strActSQLPassword
    ).ConnectionString

        Using cn As New SqlConnection(strConnection)
            Using com As New SqlCommand(strSQL, cn)

                com.Parameters.AddWithValue("@Id", jobId)
                com.Parameters.AddWithValue("@JobStatus", jobStatus)

                ' A blank message is stored as NULL. The success call passes Nothing, which clears
                ' any earlier error text on the row.
                If String.IsNullOrWhiteSpace(errorMessage) Then
                    com.Parameters.AddWithValue("@ErrorMessage", DBNull.Value)
                Else
                    com.Parameters.AddWithValue("@ErrorMessage", errorMessage)
                End If

                cn.Open()
                com.ExecuteNonQuery()

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Exportiert jeden Auftrag einzeln als PDF (rptInvoice für diese InvoiceReportJobId) in den Ordner
    ''' E-Rechnungen_<Zeitstempel> auf dem Desktop, legt die XML-Datei daneben und schreibt OutputPath und
    ''' JobStatus (1 = exportiert, 2 = Fehler mit ErrorMessage) zurück. Ein fehlerhafter Auftrag hält die
    ''' übrigen nicht auf.
    ''' </summary>
    Private Sub ExportEInvoiceJobs(jobs As List(Of InvoiceReportJobInfo))

        Dim strExportFolder As String = GetDesktopInvoiceExportFolder()
        Dim intFehler As Integer = 0

        ' The window is hidden for the whole export, because the method ends the process rather
        ' than returning to the preview.
        Me.Hide()

        For Each job As InvoiceReportJobInfo In jobs
            Try
                ValidateEInvoiceJob(job)

                Dim strPdfPath As String = BuildEInvoicePdfPath(strExportFolder, job)

                ' Each job gets a fresh report instance keyed by its job id. RequestParameters
                ' False suppresses the parameter prompt, and CreateDocument() builds the pages
                ' synchronously before the export.
                Using rpt As New rptInvoice()
                    rpt.Parameters("InvoiceReportJobId").Value = job.Id
                    rpt.RequestParameters = False
                    rpt.DisplayName = Functions.strPARReport
                    rpt.CreateDocument()
                    rpt.ExportToPdf(strPdfPath)
                End Using

                ' The XML file gets the PDF's base name, for example "RE_17_01_Muster_GmbH.xml",
                ' and overwrites an existing file of that name.
                System.IO.File.Copy(job.EInvoiceXmlPath, System.IO.Path.ChangeExtension(strPdfPath, ".xml"), True)

                UpdateInvoiceReportJobOutput(job.Id, strPdfPath)
                ' Status 1 is written only after the PDF, the XML copy and the output path have
                ' all succeeded.
                UpdateInvoiceReportJobStatus(job.Id, 1, Nothing)

            Catch ex As Exception
                intFehler += 1
                ' The failure write is wrapped in its own Try, so a database error here does not
                ' stop the remaining jobs.
                Try
                    If job IsNot Nothing Then UpdateInvoiceReportJobStatus(job.Id, 2, ex.Message)
                Catch
                End Try
            End Try
        Next

        If intFehler > 0 Then
            ' Example: one failure among three jobs shows "1 von 3 …".
            MsgBox(CStr(intFehler) & " von " & CStr(jobs.Count) & " E-Rechnungen konnten nicht exportiert werden.")
        End If

        ' The folder is opened even when every job failed. The process then ends without showing
        ' the preview.
        Process.Start(New ProcessStartInfo(strExportFolder) With {.UseShellExecute = True})
        Environment.Exit(0)

    End Sub

#End Region


#Region "Report"

    Private Sub ExportReportDirectlyAsPdf(report As XtraReport)

        Dim strPdfFile As String

        Try
            Me.Hide()

            ' ShowPrintDialogOnOpen False keeps the PDF viewer from opening a print dialog when
            ' the file is opened.
            Dim options = New PdfExportOptions With {
            .ShowPrintDialogOnOpen = False
        }

            strPdfFile = System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.Desktop),
            BuildPdfFileName
        )

            report.CreateDocument(True)
            report.ExportToPdf(strPdfFile, options)

            ' UseShellExecute makes the shell open the PDF with its associated program. The
            ' process exits afterwards, so the preview is never shown.
            Process.Start(New ProcessStartInfo(strPdfFile) With {.UseShellExecute = True})

            Environment.Exit(0)

        Catch ex As Exception

            ' This catch also covers failures in BuildPdfFileName, such as a non-numeric order
            ' part for id 126.
            MsgBox("Fehler beim Erstellen des PDF-Berichts. " & ex.Message)
            Environment.Exit(0)

        End Try

    End Sub

    Private Function BuildPdfFileName() As String

        Dim result As String
        Dim datString As String = Date.Now.ToString("yyyy-MM-dd")
        Dim reportName As String = MakeSafeFileName(Functions.strPARReport)

        ' Example: report "Lohn: Übersicht" with id 126 and open args "5;x" gives "Lohn_
        ' Übersicht_Auftrag_5_" followed by yyyy-MM-dd and ".pdf". Any other id appends the date
        ' directly to the name, with no separator.
        Select Case Functions.lngDBObjectID
            Case 126
                Dim auftragID As Long = CLng(Split(Functions.strOpenArgs, ";")(0))
                result = reportName & "_Auftrag_" & CStr(auftragID) & "_" & datString & ".pdf"
            Case Else
                result = reportName & datString & ".pdf"
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Unlike SafeFileName, this keeps spaces, does not collapse underscores and returns "Bericht"
    ''' for blank input.
    ''' </summary>
    Private Function MakeSafeFileName(value As String) As String

        If String.IsNullOrWhiteSpace(value) Then Return "Bericht"

        Dim invalidChars = Path.GetInvalidFileNameChars
        Dim result = value

        For Each invalidChar In invalidChars
            result = result.Replace(invalidChar, "_"c)
        Next

        Return result.Trim

    End Function

    Private Sub btnRestoreReport_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnRestoreReport.ItemClick
        ' Resets only bolShowPictures; bolLargePictures keeps its value. Unlike the toggle
        ' handlers, these two buttons reload without checking boolTimerLoad.
        Functions.bolShowPictures = False
        Functions.SetLoadingScreen(True)
        LoadReport()
        Functions.SetLoadingScreen(False)
    End Sub

    Private Sub btnLargePictures_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnLargePictures.ItemClick
        Functions.SetLoadingScreen(True)
        Functions.bolLargePictures = True
        LoadReport()
        Functions.SetLoadingScreen(False)
    End Sub

    ''' <summary>
    ''' Reads the client-wide duplex setting. Any failure to connect or query defaults it to True,
    ''' while a value other than "true", including an empty one, gives False. Assigning IsChecked
    ''' raises CheckedChanged, which reloads only once boolTimerLoad is set.
    ''' </summary>
    Private Sub btnDuplexdruck_Loaded(sender As Object, e As RoutedEventArgs) Handles btnDuplexdruck.Loaded

        Dim bolConnected As Boolean = True

        Try
            Using sqlCon As SqlConnection = SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser, Functions.strActSQLPassword, 5, False)
                Try
                    sqlCon.Open()
                Catch ex As Exception
                    bolConnected = False
                    Functions.bolDuplexdruck = True
                End Try
                If bolConnected = True Then

                    Try

                        Dim strSQL As String = "SELECT [FieldValue] FROM dbo.tblFieldValue" &
                            " WHERE [Group] = 'Lohnschalter' AND [secondFieldValue] = 'boolLohnberichtDuplexDruck' AND ClientID = " & Functions.intPARClientID & " "

                        Select Case cyneren.base.SQL.GetSingleStringFromSQL(strSQL, sqlCon).ToLower
                            Case "true"
                                Functions.bolDuplexdruck = True
                            Case Else
                                Functions.bolDuplexdruck = False
                        End Select

                    Catch ex As Exception
                        Functions.bolDuplexdruck = True
                    End Try
                End If
            End Using
        Catch ex As Exception
            Functions.bolDuplexdruck = True
        End Try
        btnDuplexdruck.IsChecked = Functions.bolDuplexdruck

    End Sub

    Private Sub btnDuplexdruck_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnDuplexdruck.CheckedChanged
        Functions.bolDuplexdruck = btnDuplexdruck.IsChecked.Value
        If boolTimerLoad = True Then
            Functions.SetLoadingScreen(True)
            LoadReport()
            Functions.SetLoadingScreen(False)
        End If
    End Sub

    ''' <summary>
    ''' Reads the time-format setting per user and per client. Unlike duplex, every failure defaults
    ''' it to False.
    ''' </summary>
    Private Sub btnZeitformat_Loaded(sender As Object, e As RoutedEventArgs) Handles btnZeitformat.Loaded

        Dim bolConnected As Boolean = True

        Try

            Using sqlCon As SqlConnection = SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser, Functions.strActSQLPassword, 5, False)
                Try
                    sqlCon.Open()
                Catch ex As Exception
                    bolConnected = False
                    Functions.bolUhrzeitformat = False
                End Try
                If bolConnected = True Then

                    Try

                        Dim strSQL As String = "SELECT [FieldValue] FROM dbo.tblFieldValue"
                        strSQL += " WHERE [Group] = 'Lohnschalter' AND [secondFieldValue] = 'boolUhrzeitformat' AND [thirdFieldValue] = 'Reportschalter' AND [fourthFieldValue] = " & Functions.lngActUserID & " AND ClientID = " & Functions.intPARClientID & " "

                        Select Case cyneren.base.SQL.GetSingleStringFromSQL(strSQL, sqlCon).ToLower
                            Case "true"
                                Functions.bolUhrzeitformat = True
                            Case Else
                                Functions.bolUhrzeitformat = False
                        End Select

                    Catch ex As Exception
                        Functions.bolUhrzeitformat = False
                    End Try
                End If
            End Using

        Catch ex As Exception
            Functions.bolUhrzeitformat = False
        End Try
        btnZeitformat.IsChecked = Functions.bolUhrzeitformat
    End Sub

    Private Sub btnZeitformat_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnZeitformat.CheckedChanged

        Dim bolConnected As Boolean = True

        ' The flag is set before the database work, so the reload below uses the new choice even
        ' if storing it fails.
        Functions.bolUhrzeitformat = btnZeitformat.IsChecked.Value
        Try

            Using sqlCon As SqlConnection = SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser, Functions.strActSQLPassword, 5, False)

                Try
                    sqlCon.Open()
                Catch ex As Exception
                    bolConnected = False
                End Try

                If bolConnected = True Then
                    Try

                        Dim strSQL As String = "SELECT [FieldValue] FROM dbo.tblFieldValue"
                        strSQL += " WHERE [Group] = 'Lohnschalter' AND [secondFieldValue] = 'boolUhrzeitformat' AND [thirdFieldValue] = 'Reportschalter' AND [fourthFieldValue] = " & Functions.lngActUserID & " AND ClientID = " & Functions.intPARClientID & " "

                        Dim activeValue As String = cyneren.base.SQL.GetSingleStringFromSQL(strSQL, sqlCon).ToLower

                        ' No stored value inserts the setting, a different value updates it, and
                        ' an equal value leaves it alone. Errors are ignored, and the report still
                        ' reloads.
                        Select Case activeValue
                            Case Is = ""
                                cyneren.base.Functions.SetFieldValue("boolUhrzeitformat", btnZeitformat.IsChecked, Functions.intPARClientID,,, "Lohnschalter", "Reportschalter", Functions.lngActUserID, sqlCon)
                            Case Is <> btnZeitformat.IsChecked
                                cyneren.base.Functions.UpdateFieldValue(0, "boolUhrzeitformat", "", Functions.intPARClientID,,, "Lohnschalter", "Reportschalter", Functions.lngActUserID, "FieldValue", btnZeitformat.IsChecked, False, sqlCon)
                            Case Is = btnZeitformat.IsChecked
                        End Select

                    Catch ex As Exception

                    End Try
                End If
            End Using

        Catch ex As Exception

        End Try

        If boolTimerLoad = True Then
            Functions.SetLoadingScreen(True)
            LoadReport()
            Functions.SetLoadingScreen(False)
        End If

    End Sub

    ''' <summary>
    ''' Visibility and enablement follow membership of the current object id in the report
    ''' dictionaries. The time format, details, last page and single-PDF buttons all depend on
    ''' DicMainTimeReportsID.
    ''' </summary>
    Public Sub SetReportButtons()

        btnZeitformat.IsEnabled = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnZeitformat.IsVisible = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnDetails.IsEnabled = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnDetails.IsVisible = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnOnlyLastPage.IsEnabled = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnOnlyLastPage.IsVisible = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnLargePictures.IsEnabled = Functions.DicMainPictureReportsID.ContainsKey(Functions.lngDBObjectID)
        btnLargePictures.IsVisible = Functions.DicMainPictureReportsID.ContainsKey(Functions.lngDBObjectID)

        ' This only switches btnShowPictures on and never off, so for other ids it keeps its state
        ' from the XAML.
        If Functions.lngDBObjectID = 89 Or Functions.lngDBObjectID = 160 Or Functions.lngDBObjectID = 161 Then
            btnShowPictures.IsEnabled = True
            btnShowPictures.IsVisible = True
        End If

        btnDetailbands.IsEnabled = Functions.DicMainDrillDownReportsID.ContainsKey(Functions.lngDBObjectID)
        btnDetailbands.IsVisible = Functions.DicMainDrillDownReportsID.ContainsKey(Functions.lngDBObjectID)

        ' Duplexdruck
        btnDuplexdruck.IsEnabled = Functions.DicMainDuplexReportsID.ContainsKey(Functions.lngDBObjectID)
        btnDuplexdruck.IsVisible = Functions.DicMainDuplexReportsID.ContainsKey(Functions.lngDBObjectID)

        btnExportSinglePDF.IsEnabled = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)
        btnExportSinglePDF.IsVisible = Functions.DicMainTimeReportsID.ContainsKey(Functions.lngDBObjectID)

    End Sub

    Private Sub btnDetails_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnDetails.CheckedChanged

        Dim report As DevExpress.XtraReports.UI.XtraReport

        If boolTimerLoad = True Then

            Functions.bolLohnBerechnung = btnDetails.IsChecked.Value
            Functions.SetLoadingScreen(True)

            ' If the preview already holds rptLohndatenzusammenfassung, the same instance only
            ' regenerates its document. Any other report is rebuilt through LoadReport.
            report = TryCast(documentPreview1.DocumentSource, DevExpress.XtraReports.UI.XtraReport)

            If report IsNot Nothing AndAlso TypeOf report Is rptLohndatenzusammenfassung Then
                report.CreateDocument(True)
            Else
                LoadReport()
            End If

            Functions.SetLoadingScreen(False)
        End If

    End Sub

    Private Sub btnShowPictures_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnShowPictures.ItemClick

        If boolTimerLoad = True Then
            Functions.SetLoadingScreen(True)
            Functions.bolShowPictures = True
            LoadReport()
            Functions.SetLoadingScreen(False)
        End If

    End Sub

    Private Sub btnOnlyLastPage_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnOnlyLastPage.CheckedChanged

        If boolTimerLoad = True Then
            Functions.bolOnlyLastPage = btnOnlyLastPage.IsChecked.Value
            Functions.SetLoadingScreen(True)
            LoadReport()
            Functions.SetLoadingScreen(False)
        End If

    End Sub

    Private Sub btnDetailbands_CheckedChanged(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnDetailbands.CheckedChanged

        If boolTimerLoad = True Then
            Functions.bolDetailsbands = btnDetailbands.IsChecked.Value
            Functions.SetLoadingScreen(True)
            LoadReport()
            Functions.SetLoadingScreen(False)
        End If

    End Sub

    Private Sub btnExportSinglePDF_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnExportSinglePDF.ItemClick
        ' A report must be loaded, but the export itself is driven by the user id, a new
        ' connection and the chosen folder, not by the loaded report.
        If Not (TypeOf documentPreview1.DocumentSource Is XtraReport) Then
            DXMessageBox.Show("Kein Report geladen.", "Hinweis") : Exit Sub
        End If

        Dim dlg As New System.Windows.Forms.FolderBrowserDialog With {.Description = "Zielordner für Einzel-PDFs auswählen"}
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Dim dir = dlg.SelectedPath
        Dim conn = cyneren.base.SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser,
                                             Functions.strActSQLPassword, 5, False)
        Try
            ReportHelpers.ExportiereEinzelPdfsProPersId(Functions.lngActUserID, conn, dir)
            DXMessageBox.Show("Einzel-PDFs wurden erzeugt.", "Fertig")
        Catch ex As Exception
            DXMessageBox.Show("Fehler beim Export: " & ex.Message, "Fehler")
        End Try
    End Sub

    Private Sub btnHilfe_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnHilfe.ItemClick
        Dim url As String = "https://www.reporting-help.example/youtube_berichte/"
        Try
            ' UseShellExecute makes the default browser open the address; if that fails, only a
            ' message is shown.
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo With {
                                             .FileName = url,
                                             .UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Link konnte nicht geöffnet werden: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
