' Handles the main window's menu and toolbar actions. Each public method parses its parameter
' string or arguments and then does one of four things: switches or closes a tab in the main
' window, starts an external module executable, runs SQL against the server database, or changes
' the window zoom. Several actions work on the page stored in DicMainPages under lngActDBObjectID.
' For module names without an underscore, OpenPage sets that ID. The shared strActOpenArgs passes
' one-shot arguments from a caller to the page or report opened next, and OpenReport reads it and
' then clears it.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports cyneren.base

Public Class ClsDynamicFunctions


    ''' <summary>
    ''' Holds the parts of the last module name that OpenPage split at underscores, or Nothing when
    ''' that name had no underscore. Only index 1 is read here, so for "a_b_c" the active module
    ''' becomes "b".
    ''' </summary>
    Public Shared lstOpenArgs As Array
    Public Sub OpenPage(strParameter As String)
        Try
            Dim strSoftlink As String = ""
            Dim lngDBObjectID As Long

            ' Softlink and ID are read only when the parameter has exactly one comma. Otherwise
            ' the ID stays 0 and the module lookup is by ID 0. For "Einstellungen,
            ' /ValtaRel;component/Module/Settings/MainPage_Settings.xaml|81" the softlink is the
            ' xaml path and the ID is 81.
            If Split(strParameter, ",").Length = 2 Then
                ' The text after the comma is trimmed and cut at the first "|". The ID comes from
                ' whatever follows the first "|" in the whole parameter, so a non-numeric ID
                ' throws and lands in the message box below.
                strSoftlink = Split(Trim(Split(strParameter, ",")(1)), "|")(0)
                lngDBObjectID = CLng(Split(strParameter, "|")(1))
            End If


            Dim strModulName As String = ""
            ' The module name comes from the local SQLite database, looked up by object ID. The
            ' connection is disposed before any UI work starts.
            Using myConnection As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                strModulName = SQLite.GetModulName(lngDBObjectID, myConnection)
            End Using

            ' If the lookup gives nothing, the text before the first comma is used as the module
            ' name, so "Einstellungen, ...|81" opens "Einstellungen".
            If Len(strModulName) = 0 Then strModulName = Split(strParameter, ",")(0)

            ' The current module is remembered before it is replaced, so other code can still see
            ' which module was active before this switch.
            strLastActModul = strActModul

            If InStr(strModulName, "_") <> 0 Then
                lstOpenArgs = Split(strModulName, "_")
                strActModul = lstOpenArgs(1)

                ' Underscore names are opened with a leading underscore plus the second part:
                ' "X_Y" calls MenuClick("_Y", id). lngActDBObjectID is not changed on this path.
                MainWindow_Global.MenuClick("_" & lstOpenArgs(1), lngDBObjectID)
            Else
                lstOpenArgs = Nothing
                strActModul = strModulName

                ' Only names without an underscore update the active object ID that the report,
                ' invoice and geography actions use to find their page in DicMainPages.
                lngActDBObjectID = lngDBObjectID
                MainWindow_Global.MenuClick(strModulName, lngDBObjectID)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes at most one tab: the first one whose Tag equals DBObjectID when an ID above zero is
    ''' given, otherwise the first one whose header matches strParameter once underscores are
    ''' removed from the header. If nothing matches, nothing is removed.
    ''' </summary>
    Public Sub ClosePage(strParameter As String, Optional DBObjectID As Long = 0)

        Dim tabMetro As MetroTabItem

        If DBObjectID > 0 Then
            For Each Titem In MainWindow_Global.TabControl_Main.Items
                ' Items are late-bound objects. Tabs without a Tag are skipped, so the comparison
                ' is never made against Nothing.
                If Not IsNothing(Titem.tag) AndAlso Titem.tag = DBObjectID Then
                    tabMetro = Titem
                    Exit For
                End If
            Next
        Else
            For Each Titem In MainWindow_Global.TabControl_Main.Items
                ' Removing underscores lets a header such as "_Einstellungen" match the parameter
                ' "Einstellungen".
                If Replace(Titem.header, "_", "") = strParameter Then
                    tabMetro = Titem
                    Exit For
                End If
            Next
        End If

        If Not IsNothing(tabMetro) Then MainWindow_Global.TabControl_Main.Items.Remove(tabMetro)

    End Sub

    Public Sub OpenChildPage(strParameter As String)

        Dim strName As String = Split(strParameter, ",")(0)
        Dim strSoftlink As String = ""
        ' As in OpenPage, the softlink is used only when the parameter has exactly one comma.
        ' Otherwise an empty softlink is passed with the name.
        If Split(strParameter, ",").Length = 2 Then strSoftlink = Split(Trim(Split(strParameter, ",")(1)), "|")(0)

        SwitchLockScreen(strName, strSoftlink, True)

    End Sub

    Public Sub MakeStartup()

        ' The loading overlay is shown while the "StartupCheck" stored procedure runs. It is
        ' hidden only after the connection has been disposed.
        Using myConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetLoadingMainWindow(True, "Daten werden geladen...", 30, False, 0, True)
            SQL.ExecuteStoredProcedure("StartupCheck", myConnection, Nothing, 0, "")
        End Using
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub

    ''' <summary>
    ''' Writes the IDs in the current page's grid into the user's filter table, keyed by the page's
    ''' table ID field. Reports read that table. Any exception is swallowed so the report flow that
    ''' calls this goes on.
    ''' </summary>
    Private Sub CheckFlexiFilterIDUser()

        Try
            Dim strTableField As String = DicMainPages(lngActDBObjectID).MainPagePropertys.strTableIDField
            Dim DGMain As System.Windows.Controls.DataGrid = CType(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi).GetDGMain

            Using myConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                WriteInFlexiFilterIDUser(strTableField, DGMain, myConnection, True)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OpenReportStrassenfilter(strParameter As String)
        CheckFlexiFilterIDUser()
        ' A Nothing result from the input window means it was cancelled, and then no report is
        ' opened.
        Dim lst As List(Of String) = LoadInputWindow(New SubPage_Einsatzmanager_Strassenfilter(), False)
        If Not IsNothing(lst) Then OpenReport(strParameter)
    End Sub

    Public Sub MakeFunctionDynamic(Parameters As String)

        ' "12;Kunden" calls MakeFunction(12, "Kunden"), and "12" alone passes an empty module
        ' name. A non-numeric first part fails in the implicit conversion to Long.
        Dim lngObjectID As Long = Split(Parameters, ";")(0)
        Dim strModulName As String = ""

        If Split(Parameters, ";").Length > 1 Then
            strModulName = Split(Parameters, ";")(1)
        End If

        MakeFunction(lngObjectID, strModulName)

    End Sub

    Public Sub SetWindowZoom()

        ' The existing layout transform is reused when it is a ScaleTransform. Otherwise a new one
        ' is created below, so scaling always goes through one transform on the main grid.
        Dim currentScale As System.Windows.Media.ScaleTransform = TryCast(MainWindow_Global.GridMainWindow.LayoutTransform, System.Windows.Media.ScaleTransform)
        Dim extraSize As Double = 0

        ' The zoom is clamped to 0.7–1.3 and rounded to two decimals before it is shown or saved.
        ' For example, 1.45 becomes 1.3 and the label reads "Zoom 130 %".
        If dblActZoomValue > 1.3 Then dblActZoomValue = 1.3
        If dblActZoomValue < 0.7 Then dblActZoomValue = 0.7

        dblActZoomValue = Math.Round(dblActZoomValue, 2, MidpointRounding.AwayFromZero)

        SetSliderZoom()

        If currentScale Is Nothing Then
            currentScale = New System.Windows.Media.ScaleTransform(1, 1)
            MainWindow_Global.GridMainWindow.LayoutTransform = currentScale
        End If

        currentScale.ScaleX = dblActZoomValue + extraSize
        currentScale.ScaleY = dblActZoomValue + extraSize

        MainWindow_Global.TeBloZoom.Text = "Zoom " & dblActZoomValue * 100 & " %"

        Dim bor As Border = MainWindow_Global.BrdZoom

        ' If the zoom indicator is already visible, it is animated by ShowZoomInfo. Otherwise it
        ' is only made visible, with zero opacity, so the first call shows nothing.
        If bor.Visibility = Visibility.Visible Then
            ShowZoomInfo(bor)
        Else
            bor.Opacity = 0
            bor.Visibility = Visibility.Visible
        End If

        ' The zoom is stored per client and user only while the main window is visible, so zoom
        ' changes during startup are not written back.
        If MainWindow_Global.Visibility = Visibility.Visible Then
            strSQL = "UPDATE tblFieldValue SET FieldValue='" & dblActZoomValue & "'
            WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'DBZoomLevel') AND (FieldIdentity = " & lngActUserID & ")"
            Try
                SQL.ExecuteSQLString(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End If

    End Sub

    Public Sub GetExcelReport(DBObjectID As String)
        ' Only the part before "|" is passed on, so "55|Liste" exports object 55.
        ExportToExcelHelper(Split(DBObjectID, "|")(0))
    End Sub

    Public Sub fctWDRechnung()

        ' This is a late-bound call on the page of the active object ID, so it fails at run time
        ' if that page has no such method.
        DicMainPages(lngActDBObjectID).InteropWDRechnung()

    End Sub

    Public Sub fctFremdunternehmerRechnung()

        DicMainPages(lngActDBObjectID).InteropFremdunternehmerRechnung()

    End Sub

    Public Sub OpenSettings_Dienste()
        ' The marker is set before OpenPage, so the settings page opened with ID 81 can read it
        ' when it loads.
        strActOpenArgs = "OpenSettings_Dienste"
        OpenPage("Einstellungen, /ValtaRel;component/Module/Settings/MainPage_Settings.xaml|81")
        MainWindow_Global.FlyoutNotificationCenter.IsOpen = False
    End Sub

    Public Sub OpenWebseite(Link As String)
        Dim validatedUri As Uri = Nothing
        ' Only absolute http or https addresses start a process. Anything else is silently
        ' ignored.
        If Uri.TryCreate(Link, UriKind.Absolute, validatedUri) Then
            If validatedUri.Scheme = Uri.UriSchemeHttp OrElse validatedUri.Scheme = Uri.UriSchemeHttps Then
                Process.Start(validatedUri.AbsoluteUri)
            End If
        End If
    End Sub
    Public Sub OpenWiki_DiensteUpdate()
        ' Opens a fixed help page through OpenWebseite, which checks its scheme first.
        OpenWebseite("https://wiki.example/technische-informationen/installation-und-einrichtung/readmdi-dienst")
    End Sub

    ''' <summary>
    ''' The parameter has the form "ReportName|ReportID". The report settings decide whether
    ''' multiple selected rows are allowed and whether the page's filter is passed to the report.
    ''' The report module is then started with a pipe-joined argument string. The Finally block
    ''' hides the mini overlay on every exit, including the Exit Sub statements inside the Try.
    ''' </summary>
    Public Async Sub OpenReport(strParameter As String)

        Try
            SetLoadingMainWindowMini(True, "Berichtseigenschaften werden vorbereitet...", 30, True)

            Dim lngReportID As Long = Split(strParameter, "|")(1)
            Dim boolMultiSelection As Boolean
            Dim boolShowFlexiFilter As Boolean

            Using myConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                boolMultiSelection = GetObjectReportSettings_MultiSelection(lngReportID, myConnection)
                boolShowFlexiFilter = GetObjectReportSettings_ShowFlexiFilter(lngReportID, myConnection)
            End Using

            ' A report that does not allow multiple selection is refused when more than one grid
            ' row is selected. The overlay is then hidden by the Finally block.
            If boolMultiSelection = False AndAlso CType(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi).GetDGMain.SelectedItems.Count > 1 Then
                Await ShowMessageBox(CurrentWindow, "Keine Mehrfachauswahl zugelassen",
                                                      "Eine Mehrfachauswahl ist bei diesem Bericht leider nicht erlaubt.", "Ok", "", "", "", 0)
                Exit Sub
            End If

            Dim NewPlausibilitaetsUpdate As clsModuleUpdater = New clsModuleUpdater()
            ' The module updater's CopyUpdateModule runs before the report module is started.
            NewPlausibilitaetsUpdate.CopyUpdateModule()

            SetLoadingMainWindowMini(True, "Berichtsdaten werden vorbereitet...", 30, True)

            CheckFlexiFilterIDUser()

            Dim strOpenArgs As String = ""
            ' Spaces become "@@" so that names such as "Kataster-Strassen Bau" reach the module as
            ' "Kataster-Strassen@@Bau", with a second copy "Strassen@@Bau" that has the prefix
            ' removed. This keeps spaces out of the argument string.
            Dim strReport As String = Replace(Split(strParameter, "|")(0), " ", "@@")
            Dim strActModul1 As String = Replace(strActModul, " ", "@@")
            Dim strActModul2 As String = Replace(Replace(strActModul, "Kataster-", ""), " ", "@@")
            Dim boolFound As Boolean = True

            If lngReportID > 0 Then
                Try
                    ' These page hooks are optional. If the page lacks DataExists, or it throws,
                    ' boolFound stays True and the report goes ahead.
                    If FindPageMethod(DicMainPages(lngActDBObjectID), "DataExists") Then
                        boolFound = DicMainPages(lngActDBObjectID).DataExists(lngReportID)
                    End If
                Catch ex As Exception

                End Try
            End If

            If lngReportID > 0 Then
                Try
                    If FindPageMethod(DicMainPages(lngActDBObjectID), "MakeThingsBeforeReport") Then
                        ' MakeThingsBeforeReport can stop the report by returning False.
                        ' Exceptions from it are ignored.
                        Dim ergebnis = Await DicMainPages(lngActDBObjectID).MakeThingsBeforeReport(lngReportID)
                        If ergebnis = False Then
                            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                            Exit Sub
                        End If

                    End If
                Catch ex As Exception

                End Try
            End If
            If boolFound = False Then
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

                Await ShowMessageBox(CurrentWindow, "Keine Daten gefunden",
                       "Es wurden keine Berichtsdaten gefunden.", "Ok", "", "", "", 0)
                Exit Sub
            End If
            If boolShowFlexiFilter = True Then
                ' The filter text has its spaces replaced with "++++". An empty filter is sent as
                ' "Kein++++Filter", so the argument is never empty when the filter option is set.
                strActOpenArgs = GetUCFlexiFilter_GetFilter(CType(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi))
                If Len(strActOpenArgs) > 0 Then
                    strActOpenArgs = Replace(strActOpenArgs, " ", "++++")
                Else
                    strActOpenArgs = "Kein++++Filter"
                End If
            End If

            ' strActOpenArgs is taken over and cleared, so a value set for this report is not
            ' reused by a later one.
            If Len(strActOpenArgs) > 0 Then
                strOpenArgs = strActOpenArgs
                strActOpenArgs = ""
            End If

            Dim Anwendungskopf As New ProcessStartInfo

            Anwendungskopf.FileName = OpenModulFile("EvtaTix")

            If Not IsNothing(Anwendungskopf.FileName) AndAlso Len(Anwendungskopf.FileName) > 0 Then

                If InStr(strActModul, "Kataster-") > 0 Then
                    ' For Kataster modules the visible categories replace any filter or marker
                    ' argument. For other modules the current record ID is used only when there is
                    ' no argument yet.
                    strOpenArgs = DicMainPages(lngActDBObjectID).GetAllVisibleKategories()
                Else
                    If Len(strOpenArgs) = 0 Then strOpenArgs = DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid

                End If

                ' The fields are joined in this order: report, module, module without the Kataster
                ' prefix, user, year, client, report ID, open arguments.
                Anwendungskopf.Arguments = strReport & "|" & strActModul1 & "|" & strActModul2 & "|" & lngActUserID & "|" & lngActYear & "|" & lngActClientID & "|" & lngReportID & "|" & strOpenArgs
                Anwendungskopf.UseShellExecute = True
                Anwendungskopf.WindowStyle = ProcessWindowStyle.Normal

                Dim newProcess As Process

                Try
                    newProcess = Process.Start(Anwendungskopf)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                If Not IsNothing(newProcess) Then

                    Dim WaitCount As Integer = 0

                    ' The loop waits until the started process has a main window and has not
                    ' exited. It gives up after 201 waits of 150 ms, which is roughly 30 seconds,
                    ' and shows an error message.
                    While newProcess.MainWindowHandle = IntPtr.Zero OrElse newProcess.HasExited
                        If WaitCount > 200 Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt",
                                           "Bericht konnte nicht erzeugt werden", "Ok", "", "", "", 0)
                            Exit Sub
                        End If
                        Thread.Sleep(150)
                        WaitCount += 1
                    End While

                End If
            End If

        Catch ex As Exception
            MsgBox("Fehler beim Öffnen des Berichts. " & ex.Message)
        Finally
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End Try

    End Sub
    Public Async Sub OpenPersonalplaner(Art As String, StartDate As String, Year As String, ClientID As String, PersNr As String)

        Try
            Dim NewPlausibilitaetsUpdate As clsModuleUpdater = New clsModuleUpdater()
            NewPlausibilitaetsUpdate.CopyUpdateModule()

            SetLoadingMainWindowMini(True, "Planerdaten werden geladen...", 30, True)

            ' Any pending one-shot argument is dropped, so the next page that opens does not
            ' receive it.
            If Len(strActOpenArgs) > 0 Then
                strActOpenArgs = ""
            End If

            Dim Anwendungskopf As New ProcessStartInfo

            Anwendungskopf.FileName = OpenModulFile("Planer")

            If Not IsNothing(Anwendungskopf.FileName) AndAlso Len(Anwendungskopf.FileName) > 0 Then


                ' The five values are joined with single spaces in a fixed order: type, start
                ' date, year, client, personnel number.
                Anwendungskopf.Arguments = Art & " " & StartDate & " " & Year & " " & ClientID & " " & PersNr
                Anwendungskopf.UseShellExecute = True
                Anwendungskopf.WindowStyle = ProcessWindowStyle.Normal

                Dim newProcess As Process

                newProcess = Process.Start(Anwendungskopf)

                If Not IsNothing(newProcess) Then

                    Dim WaitCount As Integer = 0

                    ' This uses the same wait as OpenReport: 150 ms steps until the planner shows
                    ' a window, with a message after 201 steps.
                    While newProcess.MainWindowHandle = IntPtr.Zero OrElse newProcess.HasExited
                        If WaitCount > 200 Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt",
                                           "Planer konnte nicht geöffnet werden", "Ok", "", "", "", 0)
                            Exit Sub
                        End If
                        Thread.Sleep(150)
                        WaitCount += 1
                    End While

                End If
            End If

        Catch ex As Exception
            MsgBox("Fehler beim Öffnen des Planers. " & ex.Message)
        Finally
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End Try

    End Sub

    Public Async Sub ShutDown()

        Dim Ergebnis = Await ShowMessageBox(CurrentWindow, "Beenden",
                                                 "Möchten Sie das Programm wirklich beenden?", "Ja", "Nein", "", "", 1)
        ' The application shuts down only when the user confirms.
        If Ergebnis = True Then Application.Current.Shutdown()


    End Sub

    Public Async Sub BackupDatabase()

        Dim Ergebnis = Await ShowMessageBox(CurrentWindow, "Datenbanksicherung",
                                                 "Soll nun eine Datenbanksicherung erstellt werden?", "Ja", "Nein", "", "", 0)

        If Ergebnis = True Then

            Dim strOpenArgs As String
            ' The upload tool is expected in a SafeUpload folder next to the ini file. Backups go
            ' to a Backup folder under the application path, which is created if it is missing.
            Dim strPath As String = Replace(strActIniPath, "dinob.ini", "") & "SafeUpload\SafeUpload.exe"
            Dim strBackupPath As String = strActApplicationPath & "Backup\"
            ' The file name is the client name plus the current time, with dots and colons turned
            ' into underscores and the space into a hyphen. For example, the format "dd.MM.yyyy
            ' HH:mm:ss" becomes "dd_MM_yyyy-HH_mm_ss", followed by ".bak".
            Dim strFileName As String = strActClientname & "_" & Replace(Replace(Replace(Now.ToString, ".", "_"), " ", "-"), ":", "_") & ".bak"

            SetLoadingMainWindow(True, "Daten werden geladen...", 30, False, 0, True)

            If Not System.IO.Directory.Exists(strBackupPath) Then System.IO.Directory.CreateDirectory(strBackupPath)

            Using myConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                strBackupPath = strBackupPath & strFileName
                ' The "DATABASE=" prefix is removed and "]" is doubled for the bracketed name.
                ' Single quotes in the path are doubled for the N'' literal. INIT overwrites any
                ' existing backup set in that file.
                strSQL = "BACKUP DATABASE [" & Replace(Replace(strActDatabase, "DATABASE=", vbNullString), "]", "]]") & "] TO  DISK = N'" & Replace(strBackupPath, "'", "''") & "' WITH  INIT ,  NOUNLOAD ,  NAME = N'Dinob-Vollständig Datenbank Sichern',  NOSKIP ,  STATS = 10,  NOFORMAT"

                Try
                    ' If the backup fails, the error is shown, the overlay is hidden and nothing
                    ' is uploaded.
                    SQL.ExecuteSQLString(strSQL, myConnection, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
                    Exit Sub
                End Try

            End Using

            If System.IO.File.Exists(strPath) = True Then
                ' The upload tool receives "0;client;backup path". If the tool is missing, the
                ' backup file stays on disk.
                strOpenArgs = "0;" & strActClientname & ";" & strBackupPath
            Else
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt",
                                           "SafeUpload.exe nicht gefunden", "Ok", "", "", "", 0)
                SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
                Exit Sub
            End If

            If System.IO.File.Exists(strBackupPath) = False Then
                SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
            Else
                Dim psiUpload As New ProcessStartInfo()
                psiUpload.FileName = System.IO.Path.GetFileName(strPath)
                psiUpload.WorkingDirectory = System.IO.Path.GetDirectoryName(strPath)
                psiUpload.Arguments = strOpenArgs
                ' The upload runs on a worker task until the tool exits, and the local backup file
                ' is deleted only after that.
                Await Task.Run(Sub() Process.Start(psiUpload).WaitForExit())
                Kill(strBackupPath)
                SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Copies each target object's geography from its linked NK Abschnitt. In single mode the given
    ''' ObjectID is used without asking. Otherwise the IDs come from the confirmed grid selection.
    ''' </summary>
    Public Async Sub SetObjectGeographyFromNKAbschnitt(Optional boolSingleMode As Boolean = False, Optional ObjectID As Long = 0)
        ' The method stops when CheckGIS returns False.
        If Await CheckGIS(lngActGISVersion, 3) = False Then Exit Sub

        Dim DGMain As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi
        Dim zielObjectIDs As New List(Of Long)

        If boolSingleMode Then
            zielObjectIDs.Add(ObjectID)
        Else
            Dim ergebnis = Await ShowMessageBox(CurrentWindow, "Standort von Ortsdetails übernehmen",
                               "Sollen bei den selektierten Datensätzen die Standorte von den Ortsdetails übernommen werden?", "Ja", "Nein", "", "", 0)
            If ergebnis = True Then
                If DGMain.GetDGMain.SelectedItems Is Nothing OrElse DGMain.GetDGMain.SelectedItems.Count = 0 Then
                    Await ShowMessageBox(CurrentWindow, "Keine Auswahl",
                                                   "Bitte mindestens einen Datensatz auswählen.", "Ok", "", "", "", 0)
                    Exit Sub
                End If

                For Each item As Object In DGMain.GetDGMain.SelectedItems
                    Dim row As DataRowView = TryCast(item, DataRowView)
                    If row IsNot Nothing Then
                        Dim objId As Long = 0
                        ' Only DataRowView rows that have a non-null, numeric "ObjectID" above
                        ' zero are kept. Other selected items are skipped silently.
                        If row.Row.Table.Columns.Contains("ObjectID") AndAlso Not IsDBNull(row("ObjectID")) Then
                            Long.TryParse(row("ObjectID").ToString(), objId)
                        End If
                        If objId > 0 Then zielObjectIDs.Add(objId)
                    End If
                Next
            Else
                Exit Sub
            End If

        End If

        If zielObjectIDs.Count = 0 Then
            Await ShowMessageBox(CurrentWindow, "Keine gültigen Daten",
                                   "Es wurden keine gültigen ObjectIDs gefunden.", "Ok", "", "", "", 0)
            Exit Sub
        End If


        ' Longitude and latitude are updated only for points. MarkerArt becomes 1, 2 or 3 for
        ' Point, LineString or Polygon. Rows without a linked section or geography are not
        ' changed.
        Dim sqlText As String = "UPDATE o
        SET 
            o.ObjectGeography = nk.NKGeography,
            o.Laenge = CASE 
                           WHEN nk.NKGeography.STGeometryType() = 'Point'
                           THEN nk.NKGeography.Long
                           ELSE o.Laenge
                       END,
            o.Breite = CASE 
                           WHEN nk.NKGeography.STGeometryType() = 'Point'
                           THEN nk.NKGeography.Lat
                           ELSE o.Breite
                       END,
            o.MarkerArt = CASE nk.NKGeography.STGeometryType()
                             WHEN 'Point' THEN 1
                             WHEN 'LineString' THEN 2
                             WHEN 'Polygon' THEN 3
                             ELSE o.MarkerArt
                          END,
            o.GPSString =
                REPLACE(
                    REPLACE(
                        REPLACE(
                            REPLACE(
                                REPLACE(
                                    REPLACE(
                                        REPLACE(
                                            REPLACE(
                                                CAST(nk.NKGeography.STAsText() AS nvarchar(max)),
                                            'POINT (', ''),
                                        'LINESTRING (', ''),
                                    'POLYGON ((', ''),
                                '))', ''),
                            ')', ''),
                        ', ', '|'),
                    ' ', ','),
                '|', ' ')
        FROM dbo.tblObject o
        INNER JOIN dbo.[tbl NK Abschnitte] nk ON nk.NKAbschnittID = o.NKAbschnittID
        WHERE o.ObjectID = @ObjectID AND o.NKAbschnittID IS NOT NULL AND nk.NKGeography IS NOT NULL;"


        Using myConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            ' One parameterized UPDATE runs per ID on the same open connection. An exception stops
            ' the loop, and the grid refresh below is skipped.
            For Each ZielObjectID As Long In zielObjectIDs
                Using cmd As New SqlClient.SqlCommand(sqlText, myConnection)
                    cmd.Parameters.Add("@ObjectID", SqlDbType.BigInt).Value = ZielObjectID
                    cmd.ExecuteNonQuery()
                End Using

            Next
        End Using
        ' The grid is refreshed once, after all updates.
        DGMain.RefreshColumn()
        ShowStatusInfo("Koordinaten gespeichert", "Green", 1, False)

    End Sub

    Public Async Sub SaveAsOwnPOI()
        If Await CheckGIS(lngActGISVersion, 3) = False Then Exit Sub

        Dim lstID As List(Of String)

        Dim ergebnis = Await ShowMessageBox(CurrentWindow, "Als eigener POI speichern",
                        "Sollen die selektierten Datensätze als eigener POI gespeichert werden?", "Ja", "Nein", "", "", 0)
        If ergebnis = True Then

            lstID = New List(Of String)
            ' The marker is set before the input page is created, so Page_MapOwnPOI can read it. A
            ' Nothing result means the input was cancelled, and then no POI is saved.
            strActOpenArgs = "boolInputPage"
            Dim lst As List(Of String) = LoadInputWindow(New Page_MapOwnPOI, False)

            If Not IsNothing(lst) Then
                SetLoadingMainWindowMini(True, "POI's werden erstellt...", 30, True)

                ' The values entered on the input page are passed to Mod_GIS.SaveAsOwnPOI, and the
                ' overlay is hidden afterwards.
                Mod_GIS.SaveAsOwnPOI(lst)

                ShowStatusInfo("POI's gespeichert", "Green", 1, False)
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            End If
        End If
    End Sub

End Class
