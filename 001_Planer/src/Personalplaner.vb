Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Office.Interop

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    Private intPanelHeight As Integer = 0
    Private boolIsSliding As Boolean = False
    Private boolSelecting As Boolean = False
    Private boolNumeric As Boolean = True
    Private boolKeepOrder As Boolean = False
    Private boolSkipEvent As Boolean = False
    Private listStellvertreterALL As New List(Of String)
    Private intRefreshCounter As Short = 0

    Public WithEvents InfoBlock As Info
    Public WithEvents InfoReload As Info
    Public WithEvents InfoFlex1 As Info
    Public WithEvents InfoFlex2 As Info

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        KeyPreview = True 'für Shortcuts
        ' These shared fields point at this form's controls. They are assigned before
        ' InitializePlaner and LoadPlaner, so code run from there finds them set.
        myForm = Me 'Form2 Instanz übergeben, für Steuerung
        grid = gridPlaner 'Steuerung up to date mit aktuellem grid
        Steuerung.gridPreview = gridPreview
        PanelModes = FlowLayoutPanel_Modes
        PanelAntrag = FlowLayoutPanel_Antrag
        TimerEventReenable = Timer_Events

        InfoBlocked = InfoBlock
        InfoChange = InfoReload
        Steuerung.BorderRight = BorderRight
        Steuerung.InfoFlex1 = InfoFlex1
        Steuerung.InfoFlex2 = InfoFlex2
        Steuerung.InfoFlex3 = InfoFlex3
        Steuerung.InfoFlex4 = InfoFlex4
        Switch_Period = Switch_TimeFrame
        lblFortschreibenHinweis = lblFort2
        PanelColDelete = PanelCol
        Steuerung.PanelStellvertreter = PanelStellvertreter
        MainSplitcontainer = Me.SplitContainer
        lblRowHighlight = lbl_RowHighlight
        PanelTScreen = PanelTransScreen
        lblLoadInfo = Label_RefreshInfo
        gridColDelete = DataGridViewColDelete
        Steuerung.gridFarbwahl = gridFarbwahl
        PanelLoadingFehl = Panel_LoadingFehl

        ' The form can never grow beyond the primary screen's working area.
        Me.MaximumSize = Screen.PrimaryScreen.WorkingArea.Size

        Steuerung.InitializePlaner()
        myForm.StartPosition = FormStartPosition.Manual 'Form2 Start Position
        Visible = True

        ' Swaps the wait icons before LockAndLoad shows them, so request mode never shows the
        ' default icon.
        If intPARGridMode = 8 Then 'Antragsplaner, WaitIcon ändern
            'WaitIcon austauschen
            PictureBox1.Image = My.Resources.icon_antragsplaner_laden
            PictureBox2.Image = My.Resources.icon_antragsplaner_laden
            PictureBox_WaitIcon.Image = My.Resources.icon_antragsplaner_laden
        End If

        RestoreForm() 'Position RESTORE----------------------------------------------------------------------
        LockAndLoad(True) 'TRUE für Wait Cursor on Start

        If boolAwaitLogin Then 'kein UserName, zeige Login Dialog (Login-Screen für Antragsplaner)
            ' Switches to mode 8 and sets the year fields before SetDates and setTitle, so both
            ' run on today's values.
            intPARGridMode = 8 'BusinessMode ändern
            dateStart = Date.Today
            intPARBusYear = Year(Date.Today)
            intShownYear = intPARBusYear
            ' Falls back to client 1001001 when no client ID is configured (value 0).
            intPARClient = IIf(intConfiGClientID <> 0, intConfiGClientID, 1001001)
            strPARPersNr = ""
            SetDates()
            Call setTitle()
            Panel_Blank.Dock = DockStyle.Fill
            Panel_Blank.Visible = True
            Panel_Blank.BringToFront()
            ' Centres the login panel in the split container, lifted 75 px above the middle. With
            ' a 400 px high container and a 300 px panel, Y = 200 - 150 - 75 = -25.
            Panel_Login.Location = New Point((SplitContainer.Width / 2) - (Panel_Login.Width / 2), (SplitContainer.Height / 2) - (Panel_Login.Height / 2) - 75)
            ' A negative Y is clamped to 0 (Y + (-Y)), so the top of the panel stays visible. X is
            ' not clamped.
            If Panel_Login.Location.Y < 0 Then
                Panel_Login.Location = New Point(Panel_Login.Location.X, Panel_Login.Location.Y + (Panel_Login.Location.Y * -1))
            End If
            Panel_Login.Visible = True
            Panel_Login.BringToFront()

            tb_username.Focus()
        Else 'UserName OK, lade Planer

            EnforcePermissions()
            boolDiffBuchen = CheckDiffBuchen()
            CheckTblOptionals()
            LoadPlaner() 'LOAD Planer
            Fill_ListStellvertreter()
            Call setTitle()         'Planer in TitelLeiste stellen
            tbFortbis.Text = "31.12." & intShownYear.ToString
            getValidYears()
            ' The flag is set only after the grid and year data are loaded. The timers below start
            ' after it, and only on this path, not while the login screen is shown.
            boolFinishedLoading = True

            Timer_refreshUI.Start()
            Timer_Events.Start()
            Timer_CheckForChange.Start()
            Visible = True
        End If

    End Sub
    Public Sub LoadPlaner()
        Dim WriteTiming = ""

        ' The grid stays hidden during the whole load and is shown again near the end.
        SplitContainer.Visible = False
        LockAndLoad(True)
        strKunde = GetKundeFromSQL()
        arrayRows = getGrid_Left(arrayFiller, intPARBusYear, intPARGridMode, intPARClient) 'Beschriftung setzen Zeitabschnitt X{INT} als Jahr für Variable
        arrayFillDATA = getGrid_Data(dateStart, dateEnd, intPARGridMode, intPARClient)

        stepProgressBar()

        arrayMakeExtraFree = getGrid_FreeDays(0, dateStart, dateEnd, intPARClient, intPARBusYear)
        arrayFehlzeiten = Get_Modes(intPARGridMode, intPARClient)
        arrayHolidays = get_Holidays()
        fillAntraege() 'Offene Anträge markieren
        arrayPersonalDays = get_PersonalDays(intPARBusYear, intPARGridMode, intPARClient)
        drawAntraege()

        stepProgressBar()
        arrayDateINfo = getGrid_Top(intSchichtCountSize, dateStart, dateEnd, intPARGridMode, intPARClient) 'Beschriftung setzen, inklusiv SchichtMapping (ArrayMap) 

        ' Columns and rows must exist before free days, data and holidays are written into cells.
        LoadColumns(arrayDateINfo, gridPlaner) 'Spalten eintragen.
        LoadRows(arrayRows, gridPlaner) 'Fehlzeiten eintragen
        If boolSkipOptionalsUpdate = False Then 'kein TableOptionals Update
        End If
        stepProgressBar()
        MarkFreeDays(arrayMakeExtraFree, gridPlaner)
        LoadData(arrayFillDATA, gridPlaner) 'füllen der zellen mit daten aus DB
        MakePersonYear(gridPlaner)
        setNewTopDesign()
        MarkHolidays()
        stepProgressBar()
        blockEdit(gridPlaner)
        MakeHeadline(gridPlaner)
        HideUnusedCells(gridPlaner)
        LoadGridModes(FlowLayoutPanel_Modes)
        LoadGridFehlzeiten(gridFarbwahl)
        ' DoubleBuffered is not public on DataGridView, so it is set through reflection to reduce
        ' flicker on redraw.
        gridPlaner.GetType.InvokeMember("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.SetProperty, Nothing, gridPlaner, New Object() {True})
        FillSchichtenWhiteList()
        FocusGrid(gridPlaner)
        ' Fills the progress bar to full width once loading is done.
        lblProgressFront.Width = lblProgressBack.Width
        Application.DoEvents()
        grid.AllowUserToResizeRows = False 'verhindert Größen ändern der Zeilen
        grid.AllowUserToResizeColumns = True 'erlaubt Größen ändern Spalten, setzt order abhängig von Zuletzt sortiert/gefiltert
        ' The upper bound excludes intLastColumnIndex itself.
        For i As Integer = intFirstColumnIndex To intLastColumnIndex - 1
            grid.Columns(i).Resizable = DataGridViewTriState.True 'erlaubt Größen ändern Spalten, setzt order abhängig von Zuletzt sortiert/gefiltert
        Next
        '1. Spaltenbreite = ohne Scrollbar Breite+Kopf+Name
        '2. Spaltenbreite = Scrollbar Breite+Kopf+Name
        For i As Integer = 0 To arrayLeftWidth.Count - 2
            grid.Columns(i).Width = CInt(arrayLeftWidth(i))
        Next
        AddHandler InfoBlock.btAction.Click, AddressOf Info_Action
        AddHandler InfoReload.btAction.Click, AddressOf Info_Action
        AddHandler InfoFlex1.btAction.Click, AddressOf Info_Action
        AddHandler InfoBlock.btSlide.Click, AddressOf Info_Slide
        AddHandler InfoReload.btSlide.Click, AddressOf Info_Slide
        AddHandler InfoFlex1.btSlide.Click, AddressOf Info_Slide
        AddHandler InfoFlex2.btSlide.Click, AddressOf Info_Slide
        AddHandler InfoFlex3.btSlide.Click, AddressOf Info_Slide
        AddHandler InfoFlex4.btSlide.Click, AddressOf Info_Slide
        AddHandler LegendPoint1.lblText.Click, AddressOf focusToday
        AddHandler LegendPoint1.lblArrow.Click, AddressOf focusToday
        AddHandler Me.Legendpoint3.lblText.DoubleClick, AddressOf HiddenHolidayClick
        AddHandler lblMessageText.Click, AddressOf HideMessage
        AddHandler AlphaGradientPanel6.Click, AddressOf HideMessage
        AddHandler Panel_Message.Click, AddressOf HideMessage
        ' boolDontHide suppresses the show/hide toggle for one load only and resets itself.
        If boolDontHide Then boolDontHide = False Else btShowHide_Click(Me, New EventArgs)
        For i As Int16 = 0 To intFirstRowINdex - 1 'Fixed Rows anlegen als Tag "Fixed", für Check wenn Row entfernt werden soll
            grid.Rows(i).Tag = "Fixed"
        Next
        ' A value of 0 means no sort column to restore.
        If intSortCol <> 0 Then 'Spalte nach welcher zuletzt sortiert wurde
            RestoreOrder() 'Order Restore after loading Grid
        End If
        ' In mode 8 selections and the row highlight follow the applicant's row, as after ReloadAndResize.
        If intPARGridMode = 8 Then intRowIndexAntragsPerson = GetPersonRow(strPARPersNr)
        SplitContainer.Visible = True
        lbl_RowHighlight.Visible = False
        lblLoadInfo.Visible = False 'lbl_RefreshInfo
        CheckBoxMissingCount.Checked = boolShowPersonCount
        ' In mode 0, column 1 gets column 0's value as its tooltip for every data row.
        If intPARGridMode = 0 Then
            For n As Integer = intFirstRowINdex To intLastRowINdex - 1
                grid(1, n).ToolTipText = CStr(grid(0, n).Value)
            Next
        End If
        grid.ShowCellToolTips = True
    End Sub
End Class
