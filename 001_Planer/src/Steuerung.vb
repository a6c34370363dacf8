Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Globale Werte des Planers (Farben, Schriften, Einstellungen, Laufzustand, Verweise auf die
''' Steuerelemente des Formulars) und der Programmstart: Befehlszeile, Einstellungen, Datumsbereich.
''' </summary>
Module Steuerung

#Region "Farben und Schriften"
    ''' <summary>
    ''' Brand colours used across the form; for example, colorCynerenGreyL greys out the year button
    ''' that points past the paging bound, while colorCynerenBlue marks a year button that can still
    ''' be used.
    ''' </summary>
    Public colorCynerenBlue As Color = Color.FromArgb(0, 143, 215)
    Public colorCynerenWhite As Color = Color.FromArgb(248, 247, 250)
    Public colorCynerenBlack As Color = Color.FromArgb(64, 64, 64)
    Public colorCynerenGreyL As Color = Color.FromArgb(142, 142, 147)
    Public colorCynerenGreyD As Color = Color.FromArgb(114, 114, 114)
    Public colorCynerenOrange As Color = Color.FromArgb(242, 142, 0)
    Public colorCynerenOrangeL As Color = Color.FromArgb(249, 176, 0)
    Public colorSASO As Color = Color.FromArgb(211, 211, 211)
    Public colorDefault As Color = Color.FromArgb(248, 247, 250)
    Public colorWeek As Color = Color.White
    Public colorToday As Color = Color.FromArgb(242, 142, 0)
    Public colorBirth As Color = Color.FromArgb(237, 110, 167)
    Public colorWorkYear As Color = Color.FromArgb(28, 176, 126)
    Public colorHoliday As Color = Color.FromArgb(0, 167, 231)
    Public colorMarkSelect As Color = Color.FromArgb(0, 143, 215)
    Public colorExportSelect As Color = Color.FromArgb(242, 142, 0)
    Public colorWait As Color = Color.FromArgb(242, 142, 0)
    Public colorFehlmodusNegative As Color = Color.FromArgb(255, 76, 76)
    Public colorFehlmodusPositive As Color = Color.FromArgb(80, 203, 103)
    ''' <summary>
    ''' The month colours alternate between two greys: odd months (January, March, …) share one
    ''' value and even months share the other, so neighbouring months stand apart in the calendar.
    ''' </summary>
    Public colorJan As Color = Color.FromArgb(194, 194, 199)
    Public colorFeb As Color = Color.FromArgb(211, 211, 211)
    Public colorMae As Color = Color.FromArgb(194, 194, 199)
    Public colorApr As Color = Color.FromArgb(211, 211, 211)
    Public colorMai As Color = Color.FromArgb(194, 194, 199)
    Public colorJun As Color = Color.FromArgb(211, 211, 211)
    Public colorJul As Color = Color.FromArgb(194, 194, 199)
    Public colorAug As Color = Color.FromArgb(211, 211, 211)
    Public colorSep As Color = Color.FromArgb(194, 194, 199)
    Public colorokt As Color = Color.FromArgb(211, 211, 211)
    Public colorNov As Color = Color.FromArgb(194, 194, 199)
    Public colorDez As Color = Color.FromArgb(211, 211, 211)

    ''' <summary>
    ''' CalculateZoom replaces this font with one of 9 points times the zoom, so its initial size
    ''' only holds until the first zoom calculation.
    ''' </summary>
    Public fontStandard As New Font("Segoe UI", 9.0!)
    Public fontUnscaledStandard As New Font("Segoe UI", 9.75!)
    Public fontSmall As New Font("Segoe UI", 8.25!)
    Public fontCaption As New Font("Segoe UI Semibold", 12.0!, FontStyle.Bold)
    ''' <summary>
    ''' InitializePlaner draws a 16x16 check mark into this bitmap with the unscaled font, so the
    ''' symbol does not change with the zoom.
    ''' </summary>
    Public ImgCheckSymbol As Image
#End Region

#Region "Verweise auf Steuerelemente"
    ''' <summary>
    ''' GetDistances and UseSettings skip their grid work while this is still Nothing.
    ''' </summary>
    Public grid As DataGridView
    Public myForm As Personalplaner
    Public PanelModes As FlowLayoutPanel
    Public PanelAntrag As FlowLayoutPanel
    Public InfoBlocked As Info
    Public InfoChange As Info
    Public InfoFlex1 As Info
    Public InfoFlex2 As Info
    Public InfoFlex3 As Info
    Public InfoFlex4 As Info
    Public BorderRight As AlphaGradientPanel
    Public gridPreview As DataGridView
    Public gridFarbwahl As DataGridView
    Public gridColDelete As DataGridView
    Public PanelColDelete As Panel
    Public PanelStellvertreter As Panel
    Public MainSplitcontainer As SplitContainer
    Public lblRowHighlight As Label
    Public PanelTScreen As TransparentPanel
    Public lblLoadInfo As Label
    Public PanelLoadingFehl As Panel
    Public lblFortschreibenHinweis As Label
    Public Switch_Period As JCS.ToggleSwitch
    Public TimerEventReenable As Timer
#End Region

#Region "Einstellungen"
    ' Platzhalter wie in cyneren.base: Schlüssel und Standardpasswort sind nicht im Quelltext.
    Public str3DesPW As String = "<DECODE_KEY>"
    Public strSQLServer As String = ""
    Public strSQLDatabase As String = ""
    Public strSQLUser As String = "Cyneren"
    Public strSQLPassword As String = "<SQL_PASSWORD>"
    Public strBackendpath As String = ""
    Public strFrontendpath As String = ""
    Public strScreenSettings As String = ""
    Public strLogPath As String = ""
    Public intConfiGClientID As Integer = 0
    ''' <summary>
    ''' Stays 999 unless the first command-line argument is numeric; InitializePlaner maps 999 to
    ''' grid mode 8.
    ''' </summary>
    Public intStandAloneMode As Integer = 999
    Public boolAwaitLogin As Boolean = False
    Public boolDevmode As Boolean = False
    Public boolReadOnly As Boolean = False
    Public boolKolonneOnly As Boolean = False
    Public boolAntragKolonne As Boolean = False
    Public boolSplitExcel As Boolean = False
    ''' <summary>
    ''' -1 means no user was found; EnforcePermissions first tries the Windows login and falls back
    ''' to the personnel number only on -1.
    ''' </summary>
    Public intUserID As Integer = -1
    ''' <summary>
    ''' CalculateZoom clamps the zoom to the range 0.6 to 1.2 before deriving sizes from it.
    ''' </summary>
    Public dblZoom As Double = 1.0
    Public intCalendarColWidth As Integer = 25
    Public intCalendarRowHeight As Integer = 22
    Public boolShowPersonCount As Boolean = False
    Public arrayVisibleOptionals As New ArrayList
    Public arrayLeftWidth As New ArrayList
    Public strSortColumn As String = ""
    Public strSortDirection As String = ""
    Public intSortCol As Integer = 0
#End Region

#Region "Laufzustand"
    ''' <summary>
    ''' Mode 8 is the request planner: cell clicks in the grid are ignored, and after a slide the
    ''' grid returns to the current person's row.
    ''' </summary>
    Public intPARGridMode As Integer = 0
    Public intPARClient As Integer = 0
    ''' <summary>
    ''' The year after this one is the upper bound for year paging in the month panel.
    ''' </summary>
    Public intPARBusYear As Integer = 0
    Public strPARPersNr As String = ""
    Public dateStart As Date = Date.Today
    Public dateEnd As Date = Date.Today
    Public dateMid As Date = Date.Today
    Public datePicked As Date = Date.Today
    Public intShownYear As Integer = 0
    Public intFirstYear As Integer = 0
    Public strKunde As String = ""
    Public globKolID As String = ""
    Public globalWindowstate As FormWindowState = FormWindowState.Normal
    Public strExportText As String = ""
    Public strStellvertreter As String = ""
    Public strLastOptionalClick As String = ""
    Public strSavedFirstDate As String = ""
    Public strSavedLastDate As String = ""
    Public strSavedPersNr As String = ""

    ''' <summary>
    ''' Rows from intFirstRowINdex up to intLastRowINdex - 1 are the data rows; a click above the
    ''' first data row in a calendar column selects that column for every visible data row.
    ''' </summary>
    Public intFirstRowINdex As Integer = 0
    Public intLastRowINdex As Integer = 0
    Public intFirstColumnIndex As Integer = 0
    Public intLastColumnIndex As Integer = 0
    Public intHeadlineINdex As Integer = 0
    Public intIndexSearchRow As Integer = 0
    Public intFillerCoutn As Integer = 0
    Public intSchichtCountSize As Integer = 0
    Public intDistanceColumn As Integer = 0
    Public intDistanceRow As Integer = 0
    Public intLastSelected As Integer = 0
    Public intRowIndexAntragsPerson As Integer = 0
    Public intContextDeleteIndex As Integer = 0
    Public intContextHeight As Integer = 0
    Public intKrankheitFortschreiben As Integer = 0
    Public intSavedIndex As Integer = 0
    Public intSavedMode As Integer = 0
    Public intStellvIndex As Integer = 0
    Public intStellvMode As Integer = 0
    Public intSavedPositionColumn As Integer = 0
    Public intSavedPositionRow As Integer = 0
    ''' <summary>
    ''' slideMode stores the scroll row here when a slide starts and restores it when the slide
    ''' ends.
    ''' </summary>
    Public intsavedRow As Integer = 0

    Public arrayRows As New ArrayList
    Public arrayFiller As New ArrayList
    Public arrayFillDATA As New ArrayList
    Public arrayDateINfo As New ArrayList
    Public arrayDateHeadline As New ArrayList
    Public arrayFehlzeiten As New ArrayList
    Public arrayHolidays As New ArrayList
    Public arrayPersonalDays As New ArrayList
    Public arrayMakeExtraFree As New ArrayList
    Public arrayMarkDefaultColor As New ArrayList
    Public arrayMarkedList As New List(Of Marked)
    Public arrayOptColIndex As New ArrayList
    Public arrayOptList As New ArrayList
    Public arrayOptSavedState As New ArrayList
    Public arrayOptVisible As New ArrayList
    Public arraySavedSelection As New ArrayList
    Public arraySelectedCells As New ArrayList
    Public arraySchichtList As New ArrayList
    Public arraySchichtenWhiteList As New ArrayList
    Public arrayShowID As New ArrayList
    Public arrayTMPGrid As New ArrayList
    Public arrayVisibleFehlzeiten As New ArrayList
    Public ListAntragIDs As New List(Of Integer)
    Public ListAntragShort As New List(Of String)
    Public ListSearchTerms As New List(Of String)
    ''' <summary>
    ''' MakeUpdate takes entries without blocking, one per call, so an empty queue simply ends that
    ''' call.
    ''' </summary>
    Public bcUpdateQueue As New BlockingCollection(Of UpdateQueue)

    Public boolActionsBlocked As Boolean = False
    Public boolAllSelect As Boolean = True
    Public boolAllVisible As Boolean = True
    Public boolAscend As Boolean = True
    Public boolCurrentlyWriting As Boolean = False
    Public boolDelete As Boolean = False
    Public boolDiffBuchen As Boolean = False
    Public boolDiffModus As Boolean = False
    Public boolDontHide As Boolean = False
    Public boolEnableEvents As Boolean = True
    Public boolExporting As Boolean = False
    Public boolFinishedLoading As Boolean = False
    Public boolFortschreiben As Boolean = False
    ''' <summary>
    ''' True while the options area is collapsed; Timer_Slide_Tick reads it to pick the direction of
    ''' the next slide.
    ''' </summary>
    Public boolHidden As Boolean = False
    Public boolIgnoreChange As Boolean = False
    Public boolKeepFehlzeitState As Boolean = False
    Public boolLeft As Boolean = False
    Public boolMonthChosen As Boolean = False
    Public boolOptionalsCollapsed As Boolean = False
    Public boolSchichtplanerChecked As Boolean = False
    Public boolScrollLeft As Boolean = False
    Public boolSetBackup As Boolean = False
    Public boolSkipOptionalsUpdate As Boolean = False
    ''' <summary>
    ''' Selects the year view in SetDates and the preselected export period; UseSettings loads it
    ''' with True as the default.
    ''' </summary>
    Public boolTimeframeYear As Boolean = True
    ''' <summary>
    ''' Set when a full reload starts, so startThreadReloadEntireSQL starts no second reload while
    ''' it is set.
    ''' </summary>
    Public boolUpdating As Boolean = False

    ' Stand der Buchungen beim letzten CheckForChanges.
    Private strLastDataState As String = ""
#End Region

    ''' <summary>
    ''' Sperrt (hWnd) oder entsperrt (0) das Neuzeichnen eines Fensters. Ohne user32 (Mono/Linux)
    ''' bleibt es beim Neuzeichnen.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="LockWindowUpdate")>
    Private Function LockWindowUpdateNative(hWndLock As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Type.GetTypeFromProgID ohne COM-Registrierung (Mono): die Klasse eines referenzierten
    ''' Assemblies, deren ProgId-Attribut passt, sonst die Registrierung; Nothing, wenn keine da ist.
    ''' </summary>
    Public Function GetTypeFromProgID(strProgID As String) As Type
        ' A class in a referenced assembly whose ProgId attribute equals the requested ProgID is
        ' used first; the first match in reference order wins.
        For Each asmName In Reflection.Assembly.GetExecutingAssembly().GetReferencedAssemblies()
            ' An assembly that fails to load or list its types is skipped, so one bad reference
            ' does not stop the search.
            Try
                For Each t As Type In Reflection.Assembly.Load(asmName).GetExportedTypes()
                    Dim attr = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                    If attr IsNot Nothing AndAlso attr.Value = strProgID Then Return t
                Next
            Catch ex As Exception
            End Try
        Next
        ' The registry lookup returns Nothing for an unregistered ProgID, and btExport_Click then
        ' shows an info box instead of the export panel.
        Try
            Return Type.GetTypeFromProgID(strProgID)
        Catch ex As NotImplementedException
            ' A runtime that does not implement the registry lookup throws
            ' NotImplementedException, which is treated as "not found".
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Die markierten Zellen von rechts nach links (Windows liefert SelectedCells beim Ziehen so,
    ''' Mono nach Position): Element 0 ist der letzte Tag der Auswahl.
    ''' </summary>
    Public Function SelectedCellsRightToLeft() As List(Of DataGridViewCell)
        ' Sorting by column index descending gives the same order on both platforms: a selection
        ' over columns 5, 6 and 7 comes back as 7, 6, 5, whatever order the grid reported.
        Return grid.SelectedCells.Cast(Of DataGridViewCell).OrderByDescending(Function(c) c.ColumnIndex).ToList()
    End Function

    ''' <summary>
    ''' Pass a window handle to lock repainting and 0 to unlock it; callers must always unlock, or
    ''' the window stops repainting.
    ''' </summary>
    Public Function LockWindowUpdate(hWndLock As IntPtr) As Boolean
        Try
            Return LockWindowUpdateNative(hWndLock)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Start: Befehlszeile "&lt;Modus&gt; &lt;Startdatum&gt; &lt;Jahr&gt; &lt;ClientID&gt; &lt;PersNr&gt;" lesen, Einstellungen
    ''' (Config.ini/cyneren.ini, SQL.ini) laden, Zoom und Datumsbereich setzen.
    ''' Ohne vollständige Befehlszeile wartet der Planer auf die Anmeldung (Antragsplaner).
    ''' </summary>
    Public Sub InitializePlaner(Optional args() As String = Nothing)
        ' The executable path is skipped, so args(0) is the mode.
        If args Is Nothing Then args = Environment.GetCommandLineArgs().Skip(1).ToArray()
        ' A missing settings file yields an empty dictionary, and the defaults of the settings
        ' fields stay in place.
        Dim dictIni As Dictionary(Of String, String) = ReadIni(AppDomain.CurrentDomain.BaseDirectory)

        If dictIni.ContainsKey("server") Then strSQLServer = dictIni("server")
        If dictIni.ContainsKey("database") Then strSQLDatabase = dictIni("database")
        If dictIni.ContainsKey("backendpfad") Then strBackendpath = AddBackslash(dictIni("backendpfad"))
        If dictIni.ContainsKey("frontendpfad") Then strFrontendpath = AddBackslash(dictIni("frontendpfad"))
        ' A non-numeric client id is ignored and leaves intConfiGClientID at 0, which later
        ' selects the built-in client fallback.
        If dictIni.ContainsKey("clientid") AndAlso IsNumeric(dictIni("clientid")) Then intConfiGClientID = CInt(dictIni("clientid"))
        ' Runs after the backend path is known, since that path is passed to it.
        CheckSQLPassword(strBackendpath)

        ' The mode is taken from a numeric first argument even when fewer than five arguments
        ' follow; such a start still waits for the login.
        If args.Length > 0 AndAlso IsNumeric(args(0)) Then intStandAloneMode = CInt(args(0))
        If args.Length >= 5 AndAlso IsNumeric(args(0)) Then
            ' 999 (Start ohne Benutzer) ist der Antragsplaner.
            intPARGridMode = If(intStandAloneMode = 999, 8, intStandAloneMode)
            intPARBusYear = CInt(args(2))
            intPARClient = CInt(args(3))
            strPARPersNr = args(4)
            Dim dateArg As Date
            ' The start date is parsed in German format and kept only if it lies in the business
            ' year; otherwise the view starts on January 1 of that year.
            If Date.TryParse(args(1), CultureInfo.GetCultureInfo("de-DE"), DateTimeStyles.None, dateArg) AndAlso dateArg.Year = intPARBusYear Then
                dateStart = dateArg
            Else
                dateStart = New Date(intPARBusYear, 1, 1)
            End If
            boolAwaitLogin = False
        Else
            boolAwaitLogin = True
            intPARGridMode = 8
            intPARBusYear = Year(Date.Today)
            ' A configured client id wins; 0 means none was configured.
            intPARClient = If(intConfiGClientID <> 0, intConfiGClientID, 1001001)
            dateStart = Date.Today
        End If
        intShownYear = intPARBusYear
        datePicked = dateStart

        ' The order matters: UseSettings loads the zoom and the timeframe, CalculateZoom then
        ' clamps the zoom, and SetDates widens dateStart to the timeframe chosen by the loaded
        ' setting.
        UseSettings(False)
        CalculateZoom()
        SetDates()
        CreateLog()
        ImgCheckSymbol = New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(ImgCheckSymbol)
            TextRenderer.DrawText(g, "✓", fontUnscaledStandard, New Point(0, 0), colorCynerenBlue)
        End Using
    End Sub

    ''' <summary>
    ''' Liest die Einstellungen wie die anderen Module: Config.ini im Programmordner, sonst
    ''' cyneren.ini in einem der drei übergeordneten Ordner. Schlüssel klein geschrieben.
    ''' </summary>
    Public Function ReadIni(strBaseDirectory As String) As Dictionary(Of String, String)
        Dim dictReturn As New Dictionary(Of String, String)
        Dim strFile As String = IO.Path.Combine(strBaseDirectory, "Config.ini")
        ' Trailing slashes are removed first so that GetParent yields the real parent folder and
        ' not the folder itself.
        Dim dirSearch As IO.DirectoryInfo = IO.Directory.GetParent(strBaseDirectory.TrimEnd("\"c, "/"c))
        For i As Integer = 1 To 3
            If IO.File.Exists(strFile) OrElse dirSearch Is Nothing Then Exit For
            strFile = IO.Path.Combine(dirSearch.FullName, "cyneren.ini")
            dirSearch = dirSearch.Parent
        Next
        If Not IO.File.Exists(strFile) Then Return dictReturn
        For Each strLine As String In IO.File.ReadAllLines(strFile)
            Dim intPos As Integer = strLine.IndexOf("="c)
            ' Lines without "=" or starting with "=" are skipped.
            If intPos <= 0 Then Continue For
            ' Keys are trimmed, lowercased and stripped of hyphens, so "Backend-Pfad = x" is
            ' stored as "backendpfad".
            Dim strKey As String = strLine.Substring(0, intPos).Trim.ToLower.Replace("-", "")
            ' Only the first "=" splits the line, so values may contain "="; a repeated key keeps
            ' its last value.
            dictReturn(strKey) = strLine.Substring(intPos + 1).Trim
        Next
        Return dictReturn
    End Function

    ''' <summary>
    ''' Jahresansicht: 1.1. bis 31.12. des Jahres von dateStart. Drei-Monats-Ansicht: der Monat von
    ''' dateStart (dateMid) mit dem Monat davor und danach, im Januar Januar bis März.
    ''' </summary>
    Public Sub SetDates()
        If boolTimeframeYear Then
            dateStart = New Date(dateStart.Year, 1, 1)
            dateMid = dateStart
            dateEnd = New Date(dateStart.Year, 12, 31)
        Else
            ' The view is anchored to the first day of dateStart's month, which becomes dateMid.
            dateMid = New Date(dateStart.Year, dateStart.Month, 1)
            If dateMid.Month = 1 Then
                dateStart = dateMid
            Else
                dateStart = dateMid.AddMonths(-1)
            End If
            ' Three months minus one day ends on the last day of the third month, whatever its
            ' length; a December view runs from November to January 31 of the next year.
            dateEnd = dateStart.AddMonths(3).AddDays(-1)
        End If
    End Sub

    ''' <summary>
    ''' Speichert (True) oder lädt (False) Fensterlage, Zoom, Sortierung, Ansicht, Spaltenbreiten
    ''' und sichtbare optionale Spalten des Benutzers.
    ''' </summary>
    Public Sub UseSettings(boolSave As Boolean)
        Const strApp As String = "Cyneren", strSection As String = "Personalplaner"
        Try
            If boolSave Then
                ' Minimised windows are not saved; a maximised window stores its RestoreBounds, so
                ' the normal size survives, together with state 2 in the "state|x|y|width|height"
                ' string.
                If myForm IsNot Nothing AndAlso myForm.WindowState <> FormWindowState.Minimized Then
                    Dim rect As Rectangle = If(myForm.WindowState = FormWindowState.Normal, myForm.Bounds, myForm.RestoreBounds)
                    strScreenSettings = CInt(myForm.WindowState) & "|" & rect.X & "|" & rect.Y & "|" & rect.Width & "|" & rect.Height
                End If
                arrayVisibleOptionals.Clear()
                For i As Integer = 0 To arrayOptVisible.Count - 1
                    ' Only the indices of optional columns marked 1 are kept.
                    If arrayOptVisible(i) = 1 Then arrayVisibleOptionals.Add(i.ToString)
                Next
                Dim strWidths As String = ""
                ' Widths of the columns before the first calendar column, each followed by ";";
                ' the check ensures those columns exist.
                If grid IsNot Nothing AndAlso grid.ColumnCount >= intFirstColumnIndex Then
                    For i As Integer = 0 To intFirstColumnIndex - 1
                        strWidths &= grid.Columns(i).Width & ";"
                    Next
                End If
                SaveSetting(strApp, strSection, "Screen", strScreenSettings)
                SaveSetting(strApp, strSection, "Zoom", dblZoom.ToString(CultureInfo.InvariantCulture))
                SaveSetting(strApp, strSection, "SortColumn", strSortColumn)
                SaveSetting(strApp, strSection, "SortDirection", strSortDirection)
                SaveSetting(strApp, strSection, "SortCol", intSortCol.ToString)
                SaveSetting(strApp, strSection, "ShowPersonCount", boolShowPersonCount.ToString)
                SaveSetting(strApp, strSection, "TimeframeYear", boolTimeframeYear.ToString)
                SaveSetting(strApp, strSection, "Optionals", String.Join(";", arrayVisibleOptionals.ToArray))
                ' An empty width string is not saved, so earlier saved widths stay.
                If strWidths <> "" Then SaveSetting(strApp, strSection, "LeftWidth", strWidths)
            Else
                strScreenSettings = GetSetting(strApp, strSection, "Screen", "")
                ' The zoom is written and read in the invariant culture, so a decimal comma in the
                ' user's culture cannot corrupt it.
                dblZoom = Double.Parse(GetSetting(strApp, strSection, "Zoom", "1"), CultureInfo.InvariantCulture)
                strSortColumn = GetSetting(strApp, strSection, "SortColumn", "")
                strSortDirection = GetSetting(strApp, strSection, "SortDirection", "")
                intSortCol = CInt(GetSetting(strApp, strSection, "SortCol", "0"))
                boolShowPersonCount = CBool(GetSetting(strApp, strSection, "ShowPersonCount", "False"))
                boolTimeframeYear = CBool(GetSetting(strApp, strSection, "TimeframeYear", "True"))
                ' An empty setting splits into a list holding one empty string, not an empty list.
                arrayVisibleOptionals = New ArrayList(GetSetting(strApp, strSection, "Optionals", "").Split(";"c))
                ' Die Liste endet mit einem leeren Eintrag (abschließendes ";").
                Dim strWidths As String = GetSetting(strApp, strSection, "LeftWidth", "")
                arrayLeftWidth = If(strWidths = "", New ArrayList, New ArrayList(strWidths.Split(";"c)))
            End If
        Catch ex As Exception
            ' A parse failure while loading stops the load at that setting; values read before it
            ' are kept and the rest keep their defaults.
            WriteToLog("UseSettings: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Benutzer ermitteln (Windows-Anmeldung, sonst PersNr) und Rechte setzen: im Personalplaner
    ''' schreibt nur, wer das Recht PlanerSchreiben hat; im Antragsplaner gibt PersSpecialSchalter
    ''' die Anträge der eigenen Kolonne frei.
    ''' </summary>
    Public Sub EnforcePermissions()
        intUserID = GetUserIDByNTUser()
        If intUserID = -1 Then intUserID = GetUserIDByPersNr(strPARPersNr)
        If intPARGridMode = 8 Then
            ' The request planner is never read-only; only its column-wide request permission is
            ' checked.
            boolReadOnly = False
            boolAntragKolonne = CheckAntragPermission()
        Else
            ' Outside mode 8, write access depends on the PlanerSchreiben permission alone.
            boolReadOnly = Not checkPermission("PlanerSchreiben", intUserID)
        End If
    End Sub

    ''' <summary>
    ''' Spaltenbreite, Zeilenhöhe und Schrift des Kalenders zum Zoom (0,6 bis 1,2).
    ''' </summary>
    Public Sub CalculateZoom()
        If dblZoom < 0.6 Then dblZoom = 0.6
        If dblZoom > 1.2 Then dblZoom = 1.2
        ' For example, a zoom of 0.8 gives columns of 20 and rows of CInt(17.6) = 18 pixels, with
        ' a 7.2-point font.
        intCalendarColWidth = CInt(25 * dblZoom)
        intCalendarRowHeight = CInt(22 * dblZoom)
        ' A new Font object replaces fontStandard on every call.
        fontStandard = New Font("Segoe UI", CSng(9 * dblZoom))
    End Sub

    ''' <summary>
    ''' Breite der sichtbaren Personenspalten (intDistanceColumn) und Höhe der Kopfzeilen
    ''' (intDistanceRow) im Grid.
    ''' </summary>
    Public Sub GetDistances()
        intDistanceColumn = 0
        intDistanceRow = 0
        If grid Is Nothing Then Exit Sub
        ' Math.Min keeps the loops inside the grid when it has fewer columns or rows than the
        ' stored indices; hidden columns and rows add nothing, so widths 100, hidden and 60 give
        ' 160.
        For i As Integer = 0 To Math.Min(intFirstColumnIndex, grid.ColumnCount) - 1
            If grid.Columns(i).Visible Then intDistanceColumn += grid.Columns(i).Width
        Next
        For i As Integer = 0 To Math.Min(intFirstRowINdex, grid.RowCount) - 1
            If grid.Rows(i).Visible Then intDistanceRow += grid.Rows(i).Height
        Next
    End Sub

    ''' <summary>
    ''' Vergleicht die Buchungen des angezeigten Zeitraums mit dem Stand der letzten Prüfung. Nach
    ''' eigenen Buchungen (boolIgnoreChange) wird nur der neue Stand gemerkt; sonst zeigt eine
    ''' Änderung die Infobox "Neu laden".
    ''' </summary>
    Public Sub CheckForChanges()
        Dim strState As String
        Try
            Dim sb As New System.Text.StringBuilder
            ' Every value of every inner list is written with a "|" after it and a line break
            ' after each list, so any change in the shown period changes the snapshot text.
            For Each col As ArrayList In getGrid_Data(dateStart, dateEnd, intPARGridMode, intPARClient)
                For Each value In col
                    sb.Append(Convert.ToString(value)).Append("|")
                Next
                sb.Append(vbLf)
            Next
            strState = sb.ToString
        Catch ex As Exception
            ' A failed query leaves the last snapshot unchanged and shows no message.
            Exit Sub
        End Try
        ' The first check only records a snapshot, because there is nothing to compare yet.
        If Not boolIgnoreChange AndAlso strLastDataState <> "" AndAlso strState <> strLastDataState Then
            InfoChange.Label_Text = "Die Daten wurden geändert."
            InfoChange.Button_Text = "Neu laden"
            InfoChange.Tag = 1
            Handle_Infobox()
        End If
        ' boolIgnoreChange covers one check only; the next check compares normally again.
        boolIgnoreChange = False
        strLastDataState = strState
    End Sub

    ''' <summary>
    ''' Nimmt einen Eintrag aus bcUpdateQueue und berechnet die Salden dieser Person und Fehlzeit
    ''' neu (wie ThreadSteuerung.UpdateSelectedOptionals), danach werden die Personenspalten neu
    ''' geladen.
    ''' </summary>
    Public Sub MakeUpdate()
        Dim item As UpdateQueue = Nothing
        ' An empty queue ends the call before any reload is started.
        If Not bcUpdateQueue.TryTake(item) Then Exit Sub
        Dim listIDs As New List(Of Integer) From {item.intFehlId}
        ' For absence id 3, two customers also get id -999 recomputed, and one of them
        ' additionally gets -888.
        If item.intFehlId = 3 AndAlso (strKunde = "Stadt Dradavex" Or strKunde = "Stadt Vallanex") Then listIDs.Add(-999)
        If item.intFehlId = 3 AndAlso strKunde = "Stadt Vallanex" Then listIDs.Add(-888)
        ' One connection serves all ids; the first failing command is logged and the remaining ids
        ' are skipped.
        Using conn As SqlConnection = MakeNewConnection()
            Try
                conn.Open()
                For Each intID As Integer In listIDs
                    Using cmd As New SqlCommand("EXEC Planer_updateTblOptionals @FehlID, @PersNr, @ClientID, @Year", conn)
                        cmd.Parameters.AddWithValue("@FehlID", intID)
                        ' A missing personnel number is sent as an empty string.
                        cmd.Parameters.AddWithValue("@PersNr", If(item.strPersNr, ""))
                        cmd.Parameters.AddWithValue("@ClientID", item.intClientID)
                        cmd.Parameters.AddWithValue("@Year", item.intYear)
                        cmd.CommandTimeout = 120
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            Catch ex As Exception
                WriteToLog("MakeUpdate: " & ex.Message)
            End Try
        End Using
        ' The reload starts even after a failed update; if one is still running,
        ' startThreadReloadEntireSQL restarts the retry timer instead.
        Personalplaner.startThreadReloadEntireSQL()
    End Sub

End Module

''' <summary>
''' Planer-Modi der Befehlszeile; 8 ist der Antragsplaner (Fehlzeiten der eigenen Person).
''' </summary>
Public Enum PARGridModes
    ''' <summary>
    ''' 8 is the value that the form code tests on intPARGridMode.
    ''' </summary>
    PARfehlzeiten = 8
End Enum

Public Enum enumPlanerModi
    Personal = 8
End Enum

''' <summary>
''' Eine Neuberechnung der Salden: Person, Fehlzeit, Jahr, Mandant.
''' </summary>
Public Class UpdateQueue
    ''' <summary>
    ''' MakeUpdate passes these four fields as the parameters of the update procedure.
    ''' </summary>
    Public strPersNr As String
    Public intFehlId As Integer
    Public intYear As Integer
    Public intClientID As Integer
End Class

''' <summary>
''' Eine markierte Zeile (Start- und Endspalte, Zeile, Zähler, vorherige Farbe).
''' </summary>
Public Structure Marked
    ''' <summary>
    ''' intStart and intEnd are column indices within row intRow; colorOld keeps the colour from
    ''' before the marking.
    ''' </summary>
    Public intStart As Integer
    Public intEnd As Integer
    Public intRow As Integer
    Public intCounter As Integer
    Public colorOld As Color
End Structure
