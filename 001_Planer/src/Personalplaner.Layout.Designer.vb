Partial Class Personalplaner
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gridPlaner = New System.Windows.Forms.DataGridView()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.lblWaitMSG = New System.Windows.Forms.Label()
        Me.Timer_refreshUI = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Scroll = New System.Windows.Forms.Timer(Me.components)
        Me.lblTrenner2 = New System.Windows.Forms.Label()
        Me.lblTrenner1 = New System.Windows.Forms.Label()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.Timer_ResetInfo = New System.Windows.Forms.Timer(Me.components)
        Me.lblCover = New System.Windows.Forms.Label()
        Me.PanelTransScreen = New Planer.TransparentPanel()
        Me.Timer_CheckForChange = New System.Windows.Forms.Timer(Me.components)
        Me.Legendpoint2 = New Planer.Caption()
        Me.Caption2 = New Planer.Caption()
        Me.Caption1 = New Planer.Caption()
        Me.LegendPoint1 = New Planer.Caption()
        Me.FlowLayoutPanel_Legende = New System.Windows.Forms.FlowLayoutPanel()
        Me.Legendpoint3 = New Planer.Caption()
        Me.Legendpoint4 = New Planer.Caption()
        Me.Legendpoint5 = New Planer.Caption()
        Me.btShowHide = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Timer_Slide = New System.Windows.Forms.Timer(Me.components)
        Me.PB_btScrollLeft = New System.Windows.Forms.PictureBox()
        Me.PB_btScrollRight = New System.Windows.Forms.PictureBox()
        Me.BorderLeft = New System.Windows.Forms.AlphaGradientPanel()
        Me.BorderCenter = New System.Windows.Forms.AlphaGradientPanel()
        Me.Caption3 = New Planer.Caption()
        Me.BorderRight = New System.Windows.Forms.AlphaGradientPanel()
        Me.btDatePicker = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btDesignOptions = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btRefresh = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btZoomMax = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btZoomMin = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.PanelMonth = New System.Windows.Forms.Panel()
        Me.CaptionMonth = New Planer.Caption()
        Me.BorderMonth = New System.Windows.Forms.AlphaGradientPanel()
        Me.FlowLayoutPanel_Month = New System.Windows.Forms.FlowLayoutPanel()
        Me.ButtonJan = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonFeb = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonMar = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonApr = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonMay = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonJune = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonJuly = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonAug = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonSept = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonOct = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonNov = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonDec = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonYearAhead = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonYearBack = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel_Modes = New System.Windows.Forms.FlowLayoutPanel()
        Me.Timer_refreshPanel = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Events = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_EditFehlzeiten = New System.Windows.Forms.Panel()
        Me.Caption_EditFehlzeiten = New Planer.Caption()
        Me.BorderEdit = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblTrennerE2 = New System.Windows.Forms.Label()
        Me.lblTrennerE1 = New System.Windows.Forms.Label()
        Me.btEditClose = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btEditRename = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.lblKurzbez = New System.Windows.Forms.Label()
        Me.tbShort = New System.Windows.Forms.TextBox()
        Me.btChangeColor = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btShowColor = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.BorderEditList = New System.Windows.Forms.AlphaGradientPanel()
        Me.gridFarbwahl = New System.Windows.Forms.DataGridView()
        Me.ImageListArrow = New System.Windows.Forms.ImageList(Me.components)
        Me.CaptionFort = New Planer.Caption()
        Me.BorderFort = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblFort2 = New System.Windows.Forms.Label()
        Me.lblFort1 = New System.Windows.Forms.Label()
        Me.lblFort3 = New System.Windows.Forms.Label()
        Me.tbFortbis = New System.Windows.Forms.TextBox()
        Me.gridPreview = New System.Windows.Forms.DataGridView()
        Me.btFortCancel = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btFortAccept = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btDatePicker2 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel_Krankheitstage = New System.Windows.Forms.Panel()
        Me.bt_Krankheitstage_Nein = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.bt_Krankheitstage_Ja = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label_Krankheitstage = New System.Windows.Forms.Label()
        Me.Caption_Krankheitstage = New Planer.Caption()
        Me.AlphaGradientPanel1 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblWaitMSG2 = New System.Windows.Forms.Label()
        Me.PB_Logo = New System.Windows.Forms.PictureBox()
        Me.btExport = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel_Export = New System.Windows.Forms.Panel()
        Me.CaptionExport = New Planer.Caption()
        Me.BorderExport = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblExportTrenner2 = New System.Windows.Forms.Label()
        Me.lblExportTrenner1 = New System.Windows.Forms.Label()
        Me.lblExportText = New System.Windows.Forms.Label()
        Me.lblExportQuartal = New System.Windows.Forms.Label()
        Me.btExportAbbrechen = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportEX = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportQ4 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportQ3 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportQ2 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportQ1 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportH2 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportH1 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportMonth = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportYear = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.BorderOptions = New System.Windows.Forms.AlphaGradientPanel()
        Me.btFunctions = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btOptions = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel_Timeframe = New System.Windows.Forms.Panel()
        Me.Switch_TimeFrame = New JCS.ToggleSwitch()
        Me.lblTimeframeMonth1 = New System.Windows.Forms.Label()
        Me.lblTimeframeYear = New System.Windows.Forms.Label()
        Me.btFortschreiben = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.PictureBox_WaitIcon = New System.Windows.Forms.PictureBox()
        Me.lblProgressBack = New System.Windows.Forms.Label()
        Me.lblProgressFront = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel_Antrag = New System.Windows.Forms.FlowLayoutPanel()
        Me.Timer_RemoveHighlight = New System.Windows.Forms.Timer(Me.components)
        Me.PanelCol = New System.Windows.Forms.Panel()
        Me.CaptionCol = New Planer.Caption()
        Me.AlphaGradientPanel3 = New System.Windows.Forms.AlphaGradientPanel()
        Me.btColDelete = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblColText = New System.Windows.Forms.Label()
        Me.btColCancel = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.AlphaGradientPanel2 = New System.Windows.Forms.AlphaGradientPanel()
        Me.DataGridViewColDelete = New System.Windows.Forms.DataGridView()
        Me.MyToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer_RetryReload = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_DelayedRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.lbl_RowHighlight = New System.Windows.Forms.Label()
        Me.btFehlmodus = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblBlendeRight = New System.Windows.Forms.Label()
        Me.lblBlendeLeft = New System.Windows.Forms.Label()
        Me.btBackgroundHighlight = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.PanelStellvertreter = New System.Windows.Forms.Panel()
        Me.CaptionStellv = New Planer.Caption()
        Me.AlphaGradientPanel4 = New System.Windows.Forms.AlphaGradientPanel()
        Me.AlphaGradientPanel5 = New System.Windows.Forms.AlphaGradientPanel()
        Me.DataGridViewStellv = New System.Windows.Forms.DataGridView()
        Me.btStellvOK = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblStellv = New System.Windows.Forms.Label()
        Me.btStellvCancel = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Timer_UnblockAction = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_Message = New System.Windows.Forms.Panel()
        Me.Caption4 = New Planer.Caption()
        Me.AlphaGradientPanel6 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblMessageText = New System.Windows.Forms.Label()
        Me.Timer_HideMessage = New System.Windows.Forms.Timer(Me.components)
        Me.PB_CollapseOptionals = New System.Windows.Forms.PictureBox()
        Me.Panel_ButtonMessage = New System.Windows.Forms.Panel()
        Me.Caption5 = New Planer.Caption()
        Me.AlphaGradientPanel7 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblButtonMessageText = New System.Windows.Forms.Label()
        Me.CustomButton1 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Timer_refreshLeft = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_SchichtplanerCheck = New System.Windows.Forms.Panel()
        Me.Caption6 = New Planer.Caption()
        Me.AlphaGradientPanel8 = New System.Windows.Forms.AlphaGradientPanel()
        Me.DataGridViewSPW = New System.Windows.Forms.DataGridView()
        Me.bt_SchichtplanerCheck_Delete = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.bt_SchichtplanerCheck_Keep = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.bt_SchichtplanerCheck_Abort = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.bt_AntrBeenden = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Timer_AntragsPlanerClose = New System.Windows.Forms.Timer(Me.components)
        Me.Label_RefreshInfo = New System.Windows.Forms.Label()
        Me.PanelDesignOptions = New System.Windows.Forms.Panel()
        Me.Caption7 = New Planer.Caption()
        Me.AlphaGradientPanel9 = New System.Windows.Forms.AlphaGradientPanel()
        Me.btCloseDesignOptions = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxMissingCount = New System.Windows.Forms.CheckBox()
        Me.btFarbwahl = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel_LoadingFehl = New System.Windows.Forms.Panel()
        Me.LabelLoadingFehl = New System.Windows.Forms.Label()
        Me.PictureBox_LoadingFehl = New System.Windows.Forms.PictureBox()
        Me.Panel_Login = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tb_pw = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tb_username = New System.Windows.Forms.TextBox()
        Me.bt_login = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel_Blank = New System.Windows.Forms.Panel()
        Me.Panel_PW = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tb_PW_PW = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tb_PW_User = New System.Windows.Forms.TextBox()
        Me.bt_changePW = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.bt_changePW_Abort = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tb_PW_newConfirm = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tb_PW_new = New System.Windows.Forms.TextBox()
        Me.bt_showChangePW = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.InfoBlock = New Planer.Info()
        Me.InfoReload = New Planer.Info()
        Me.InfoFlex1 = New Planer.Info()
        Me.InfoFlex2 = New Planer.Info()
        Me.InfoFlex3 = New Planer.Info()
        Me.InfoFlex4 = New Planer.Info()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridPlaner
        '
        Me.gridPlaner.AllowUserToAddRows = False
        Me.gridPlaner.AllowUserToDeleteRows = False
        Me.gridPlaner.RowHeadersVisible = False
        Me.gridPlaner.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.gridPlaner.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.gridPlaner.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridPlaner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPlaner.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.gridPlaner.Name = "gridPlaner"
        '
        'SplitContainer
        '
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer.Size = New System.Drawing.Size(1390, 690)
        Me.SplitContainer.SplitterDistance = 400
        Me.SplitContainer.Panel2MinSize = 70
        Me.SplitContainer.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.SplitContainer.Name = "SplitContainer"
        '
        'lblWaitMSG
        '
        Me.lblWaitMSG.BackColor = System.Drawing.Color.Transparent
        Me.lblWaitMSG.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaitMSG.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWaitMSG.AutoSize = False
        Me.lblWaitMSG.Size = New System.Drawing.Size(200, 25)
        Me.lblWaitMSG.Visible = False
        Me.lblWaitMSG.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblWaitMSG.Text = ""
        Me.lblWaitMSG.Size = New System.Drawing.Size(1390, 690)
        Me.lblWaitMSG.Name = "lblWaitMSG"
        '
        'Timer_refreshUI
        '
        Me.Timer_refreshUI.Interval = 100
        '
        'Timer_Scroll
        '
        Me.Timer_Scroll.Interval = 300
        '
        'lblTrenner2
        '
        Me.lblTrenner2.BackColor = System.Drawing.Color.Transparent
        Me.lblTrenner2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrenner2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTrenner2.AutoSize = False
        Me.lblTrenner2.Size = New System.Drawing.Size(200, 25)
        Me.lblTrenner2.BackColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblTrenner2.Size = New System.Drawing.Size(300, 3)
        Me.lblTrenner2.Text = ""
        Me.lblTrenner2.Name = "lblTrenner2"
        '
        'lblTrenner1
        '
        Me.lblTrenner1.BackColor = System.Drawing.Color.Transparent
        Me.lblTrenner1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrenner1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTrenner1.AutoSize = False
        Me.lblTrenner1.Size = New System.Drawing.Size(200, 25)
        Me.lblTrenner1.BackColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblTrenner1.Size = New System.Drawing.Size(3, 300)
        Me.lblTrenner1.Text = ""
        Me.lblTrenner1.Name = "lblTrenner1"
        '
        'ColorDialog1
        '
        '
        'Timer_ResetInfo
        '
        Me.Timer_ResetInfo.Interval = 3000
        '
        'lblCover
        '
        Me.lblCover.BackColor = System.Drawing.Color.Transparent
        Me.lblCover.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCover.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCover.AutoSize = False
        Me.lblCover.Size = New System.Drawing.Size(200, 25)
        Me.lblCover.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblCover.Text = ""
        Me.lblCover.Location = New System.Drawing.Point(2, 1)
        Me.lblCover.Name = "lblCover"
        '
        'PanelTransScreen
        '
        Me.PanelTransScreen.Visible = False
        Me.PanelTransScreen.Location = New System.Drawing.Point(0, 0)
        Me.PanelTransScreen.Size = New System.Drawing.Size(1390, 690)
        Me.PanelTransScreen.Name = "PanelTransScreen"
        '
        'Timer_CheckForChange
        '
        Me.Timer_CheckForChange.Interval = 10000
        '
        'Legendpoint2
        '
        Me.Legendpoint2.BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint2.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Legendpoint2.Size = New System.Drawing.Size(90, 40)
        Me.Legendpoint2.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint2.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint2.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Legendpoint2.Symbol_text = "»"
        Me.Legendpoint2.Text_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint2.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint2.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Legendpoint2.Name = "Legendpoint2"
        '
        'Caption2
        '
        Me.Caption2.BackColor = System.Drawing.Color.Transparent
        Me.Caption2.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption2.Size = New System.Drawing.Size(90, 40)
        Me.Caption2.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption2.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption2.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption2.Symbol_text = "»"
        Me.Caption2.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption2.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption2.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption2.Text_text = "Funktionen"
        Me.Caption2.Name = "Caption2"
        '
        'Caption1
        '
        Me.Caption1.BackColor = System.Drawing.Color.Transparent
        Me.Caption1.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption1.Size = New System.Drawing.Size(90, 40)
        Me.Caption1.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption1.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption1.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption1.Symbol_text = "»"
        Me.Caption1.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption1.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption1.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption1.Text_text = "Fehlzeiten"
        Me.Caption1.Name = "Caption1"
        '
        'LegendPoint1
        '
        Me.LegendPoint1.BackColor = System.Drawing.Color.Transparent
        Me.LegendPoint1.MinimumSize = New System.Drawing.Size(90, 30)
        Me.LegendPoint1.Size = New System.Drawing.Size(90, 40)
        Me.LegendPoint1.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.LegendPoint1.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LegendPoint1.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LegendPoint1.Symbol_text = "»"
        Me.LegendPoint1.Text_BackColor = System.Drawing.Color.Transparent
        Me.LegendPoint1.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LegendPoint1.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LegendPoint1.Name = "LegendPoint1"
        '
        'FlowLayoutPanel_Legende
        '
        Me.FlowLayoutPanel_Legende.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanel_Legende.AutoScroll = True
        Me.FlowLayoutPanel_Legende.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel_Legende.WrapContents = False
        Me.FlowLayoutPanel_Legende.Size = New System.Drawing.Size(250, 150)
        Me.FlowLayoutPanel_Legende.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.FlowLayoutPanel_Legende.WrapContents = False
        Me.FlowLayoutPanel_Legende.AutoScroll = False
        Me.FlowLayoutPanel_Legende.Size = New System.Drawing.Size(500, 35)
        Me.FlowLayoutPanel_Legende.Controls.Add(Me.LegendPoint1)
        Me.FlowLayoutPanel_Legende.Controls.Add(Me.Legendpoint2)
        Me.FlowLayoutPanel_Legende.Controls.Add(Me.Legendpoint3)
        Me.FlowLayoutPanel_Legende.Controls.Add(Me.Legendpoint4)
        Me.FlowLayoutPanel_Legende.Controls.Add(Me.Legendpoint5)
        Me.FlowLayoutPanel_Legende.Name = "FlowLayoutPanel_Legende"
        '
        'Legendpoint3
        '
        Me.Legendpoint3.BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint3.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Legendpoint3.Size = New System.Drawing.Size(90, 40)
        Me.Legendpoint3.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint3.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint3.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Legendpoint3.Symbol_text = "»"
        Me.Legendpoint3.Text_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint3.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint3.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Legendpoint3.Name = "Legendpoint3"
        '
        'Legendpoint4
        '
        Me.Legendpoint4.BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint4.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Legendpoint4.Size = New System.Drawing.Size(90, 40)
        Me.Legendpoint4.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint4.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint4.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Legendpoint4.Symbol_text = "»"
        Me.Legendpoint4.Text_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint4.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint4.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Legendpoint4.Name = "Legendpoint4"
        '
        'Legendpoint5
        '
        Me.Legendpoint5.BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint5.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Legendpoint5.Size = New System.Drawing.Size(90, 40)
        Me.Legendpoint5.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint5.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint5.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Legendpoint5.Symbol_text = "»"
        Me.Legendpoint5.Text_BackColor = System.Drawing.Color.Transparent
        Me.Legendpoint5.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Legendpoint5.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Legendpoint5.Name = "Legendpoint5"
        '
        'btShowHide
        '
        Me.btShowHide.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btShowHide.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btShowHide.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btShowHide.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btShowHide.Size = New System.Drawing.Size(140, 30)
        Me.btShowHide.ImageList = Me.ImageListArrow
        Me.btShowHide.ImageIndex = 0
        Me.btShowHide.Text = ""
        Me.btShowHide.Name = "btShowHide"
        '
        'Timer_Slide
        '
        Me.Timer_Slide.Interval = 10
        '
        'PB_btScrollLeft
        '
        Me.PB_btScrollLeft.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_btScrollLeft.BackColor = System.Drawing.Color.Transparent
        Me.PB_btScrollLeft.Size = New System.Drawing.Size(48, 48)
        Me.PB_btScrollLeft.Image = Global.Planer.My.Resources.leftBlue
        Me.PB_btScrollLeft.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_btScrollLeft.Name = "PB_btScrollLeft"
        '
        'PB_btScrollRight
        '
        Me.PB_btScrollRight.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_btScrollRight.BackColor = System.Drawing.Color.Transparent
        Me.PB_btScrollRight.Size = New System.Drawing.Size(48, 48)
        Me.PB_btScrollRight.Image = Global.Planer.My.Resources.rightBlue
        Me.PB_btScrollRight.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_btScrollRight.Name = "PB_btScrollRight"
        '
        'BorderLeft
        '
        Me.BorderLeft.BackColor = System.Drawing.Color.Transparent
        Me.BorderLeft.Border = True
        Me.BorderLeft.BorderColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.BorderLeft.CornerRadius = 20
        Me.BorderLeft.Rounded = True
        Me.BorderLeft.Gradient = True
        Me.BorderLeft.Size = New System.Drawing.Size(300, 200)
        Me.BorderLeft.Controls.Add(Me.FlowLayoutPanel_Modes)
        Me.BorderLeft.Name = "BorderLeft"
        '
        'BorderCenter
        '
        Me.BorderCenter.BackColor = System.Drawing.Color.Transparent
        Me.BorderCenter.Border = True
        Me.BorderCenter.BorderColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.BorderCenter.CornerRadius = 20
        Me.BorderCenter.Rounded = True
        Me.BorderCenter.Gradient = True
        Me.BorderCenter.Size = New System.Drawing.Size(300, 200)
        Me.BorderCenter.Controls.Add(Me.btDatePicker)
        Me.BorderCenter.Controls.Add(Me.btRefresh)
        Me.BorderCenter.Controls.Add(Me.btDesignOptions)
        Me.BorderCenter.Controls.Add(Me.btZoomMin)
        Me.BorderCenter.Controls.Add(Me.btZoomMax)
        Me.BorderCenter.Controls.Add(Me.btOptions)
        Me.BorderCenter.Name = "BorderCenter"
        '
        'Caption3
        '
        Me.Caption3.BackColor = System.Drawing.Color.Transparent
        Me.Caption3.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption3.Size = New System.Drawing.Size(90, 40)
        Me.Caption3.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption3.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption3.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption3.Symbol_text = "»"
        Me.Caption3.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption3.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption3.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption3.Text_text = "Anträge"
        Me.Caption3.Name = "Caption3"
        '
        'BorderRight
        '
        Me.BorderRight.BackColor = System.Drawing.Color.Transparent
        Me.BorderRight.Border = True
        Me.BorderRight.BorderColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.BorderRight.CornerRadius = 20
        Me.BorderRight.Rounded = True
        Me.BorderRight.Gradient = True
        Me.BorderRight.Size = New System.Drawing.Size(300, 200)
        Me.BorderRight.Controls.Add(Me.FlowLayoutPanel_Antrag)
        Me.BorderRight.Name = "BorderRight"
        '
        'btDatePicker
        '
        Me.btDatePicker.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btDatePicker.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btDatePicker.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDatePicker.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btDatePicker.Size = New System.Drawing.Size(140, 30)
        Me.btDatePicker.Name = "btDatePicker"
        '
        'btDesignOptions
        '
        Me.btDesignOptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btDesignOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btDesignOptions.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDesignOptions.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btDesignOptions.Size = New System.Drawing.Size(140, 30)
        Me.btDesignOptions.Name = "btDesignOptions"
        '
        'btRefresh
        '
        Me.btRefresh.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btRefresh.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btRefresh.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btRefresh.Size = New System.Drawing.Size(140, 30)
        Me.btRefresh.Name = "btRefresh"
        '
        'btZoomMax
        '
        Me.btZoomMax.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btZoomMax.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btZoomMax.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btZoomMax.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btZoomMax.Size = New System.Drawing.Size(140, 30)
        Me.btZoomMax.Name = "btZoomMax"
        '
        'btZoomMin
        '
        Me.btZoomMin.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btZoomMin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btZoomMin.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btZoomMin.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btZoomMin.Size = New System.Drawing.Size(140, 30)
        Me.btZoomMin.Name = "btZoomMin"
        '
        'PanelMonth
        '
        Me.PanelMonth.Location = New System.Drawing.Point(12, 12)
        Me.PanelMonth.Size = New System.Drawing.Size(462, 348)
        Me.PanelMonth.Visible = False
        Me.PanelMonth.Controls.Add(Me.CaptionMonth)
        Me.PanelMonth.Controls.Add(Me.BorderMonth)
        Me.PanelMonth.Name = "PanelMonth"
        '
        'CaptionMonth
        '
        Me.CaptionMonth.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionMonth.BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Location = New System.Drawing.Point(161, -1)
        Me.CaptionMonth.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionMonth.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionMonth.Size = New System.Drawing.Size(161, 40)
        Me.CaptionMonth.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionMonth.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionMonth.Symbol_text = "»"
        Me.CaptionMonth.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionMonth.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionMonth.Text_text = "Monat auswählen"
        Me.CaptionMonth.Name = "CaptionMonth"
        '
        'BorderMonth
        '
        Me.BorderMonth.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderMonth.BackColor = System.Drawing.Color.Transparent
        Me.BorderMonth.Border = True
        Me.BorderMonth.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderMonth.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderMonth.CornerRadius = 20
        Me.BorderMonth.Corners = CType(15, System.Windows.Forms.Corner)
        Me.BorderMonth.Gradient = True
        Me.BorderMonth.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.BorderMonth.GradientOffset = 1.0!
        Me.BorderMonth.GradientSize = New System.Drawing.Size(0, 0)
        Me.BorderMonth.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.BorderMonth.Grayscale = False
        Me.BorderMonth.Image = Nothing
        Me.BorderMonth.ImageAlpha = 75
        Me.BorderMonth.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.BorderMonth.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.BorderMonth.ImageSize = New System.Drawing.Size(48, 48)
        Me.BorderMonth.Location = New System.Drawing.Point(20, 20)
        Me.BorderMonth.Rounded = True
        Me.BorderMonth.Size = New System.Drawing.Size(422, 311)
        Me.BorderMonth.Controls.Add(Me.FlowLayoutPanel_Month)
        Me.BorderMonth.Controls.Add(Me.ButtonYearAhead)
        Me.BorderMonth.Controls.Add(Me.ButtonYearBack)
        Me.BorderMonth.Controls.Add(Me.lblYear)
        Me.BorderMonth.Name = "BorderMonth"
        '
        'FlowLayoutPanel_Month
        '
        Me.FlowLayoutPanel_Month.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel_Month.Location = New System.Drawing.Point(16, 74)
        Me.FlowLayoutPanel_Month.Size = New System.Drawing.Size(385, 225)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJan)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonFeb)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonMar)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonApr)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonMay)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJune)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJuly)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonAug)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonSept)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonOct)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonNov)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonDec)
        Me.FlowLayoutPanel_Month.Name = "FlowLayoutPanel_Month"
        '
        'ButtonJan
        '
        Me.ButtonJan.BackColor = System.Drawing.Color.Silver
        Me.ButtonJan.Location = New System.Drawing.Point(3, 3)
        Me.ButtonJan.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJan.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJan.Text = "Januar"
        Me.ButtonJan.Name = "ButtonJan"
        '
        'ButtonFeb
        '
        Me.ButtonFeb.BackColor = System.Drawing.Color.Silver
        Me.ButtonFeb.Location = New System.Drawing.Point(129, 3)
        Me.ButtonFeb.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonFeb.Size = New System.Drawing.Size(120, 50)
        Me.ButtonFeb.Text = "Februar"
        Me.ButtonFeb.Name = "ButtonFeb"
        '
        'ButtonMar
        '
        Me.ButtonMar.BackColor = System.Drawing.Color.Silver
        Me.ButtonMar.Location = New System.Drawing.Point(255, 3)
        Me.ButtonMar.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonMar.Size = New System.Drawing.Size(120, 50)
        Me.ButtonMar.Text = "März"
        Me.ButtonMar.Name = "ButtonMar"
        '
        'ButtonApr
        '
        Me.ButtonApr.BackColor = System.Drawing.Color.Silver
        Me.ButtonApr.Location = New System.Drawing.Point(3, 59)
        Me.ButtonApr.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonApr.Size = New System.Drawing.Size(120, 50)
        Me.ButtonApr.Text = "April"
        Me.ButtonApr.Name = "ButtonApr"
        '
        'ButtonMay
        '
        Me.ButtonMay.BackColor = System.Drawing.Color.Silver
        Me.ButtonMay.Location = New System.Drawing.Point(129, 59)
        Me.ButtonMay.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonMay.Size = New System.Drawing.Size(120, 50)
        Me.ButtonMay.Text = "Mai"
        Me.ButtonMay.Name = "ButtonMay"
        '
        'ButtonJune
        '
        Me.ButtonJune.BackColor = System.Drawing.Color.Silver
        Me.ButtonJune.Location = New System.Drawing.Point(255, 59)
        Me.ButtonJune.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJune.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJune.Text = "Juni"
        Me.ButtonJune.Name = "ButtonJune"
        '
        'ButtonJuly
        '
        Me.ButtonJuly.BackColor = System.Drawing.Color.Silver
        Me.ButtonJuly.Location = New System.Drawing.Point(3, 115)
        Me.ButtonJuly.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJuly.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJuly.Text = "Juli"
        Me.ButtonJuly.Name = "ButtonJuly"
        '
        'ButtonAug
        '
        Me.ButtonAug.BackColor = System.Drawing.Color.Silver
        Me.ButtonAug.Location = New System.Drawing.Point(129, 115)
        Me.ButtonAug.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonAug.Size = New System.Drawing.Size(120, 50)
        Me.ButtonAug.Text = "August"
        Me.ButtonAug.Name = "ButtonAug"
        '
        'ButtonSept
        '
        Me.ButtonSept.BackColor = System.Drawing.Color.Silver
        Me.ButtonSept.Location = New System.Drawing.Point(255, 115)
        Me.ButtonSept.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonSept.Size = New System.Drawing.Size(120, 50)
        Me.ButtonSept.Text = "September"
        Me.ButtonSept.Name = "ButtonSept"
        '
        'ButtonOct
        '
        Me.ButtonOct.BackColor = System.Drawing.Color.Silver
        Me.ButtonOct.Location = New System.Drawing.Point(3, 171)
        Me.ButtonOct.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonOct.Size = New System.Drawing.Size(120, 50)
        Me.ButtonOct.Text = "Oktober"
        Me.ButtonOct.Name = "ButtonOct"
        '
        'ButtonNov
        '
        Me.ButtonNov.BackColor = System.Drawing.Color.Silver
        Me.ButtonNov.Location = New System.Drawing.Point(129, 171)
        Me.ButtonNov.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonNov.Size = New System.Drawing.Size(120, 50)
        Me.ButtonNov.Text = "November"
        Me.ButtonNov.Name = "ButtonNov"
        '
        'ButtonDec
        '
        Me.ButtonDec.BackColor = System.Drawing.Color.Silver
        Me.ButtonDec.Location = New System.Drawing.Point(255, 171)
        Me.ButtonDec.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonDec.Size = New System.Drawing.Size(120, 50)
        Me.ButtonDec.Text = "Dezember"
        Me.ButtonDec.Name = "ButtonDec"
        '
        'ButtonYearAhead
        '
        Me.ButtonYearAhead.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonYearAhead.BackColor = System.Drawing.Color.Silver
        Me.ButtonYearAhead.Location = New System.Drawing.Point(331, 38)
        Me.ButtonYearAhead.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonYearAhead.Size = New System.Drawing.Size(75, 23)
        Me.ButtonYearAhead.Text = ">>"
        Me.ButtonYearAhead.Name = "ButtonYearAhead"
        '
        'ButtonYearBack
        '
        Me.ButtonYearBack.BackColor = System.Drawing.Color.Silver
        Me.ButtonYearBack.Location = New System.Drawing.Point(16, 38)
        Me.ButtonYearBack.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonYearBack.Size = New System.Drawing.Size(75, 23)
        Me.ButtonYearBack.Text = "<<"
        Me.ButtonYearBack.Name = "ButtonYearBack"
        '
        'lblYear
        '
        Me.lblYear.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblYear.Location = New System.Drawing.Point(97, 38)
        Me.lblYear.Size = New System.Drawing.Size(228, 23)
        Me.lblYear.Text = "Jahr"
        Me.lblYear.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblYear.Name = "lblYear"
        '
        'FlowLayoutPanel_Modes
        '
        Me.FlowLayoutPanel_Modes.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanel_Modes.AutoScroll = True
        Me.FlowLayoutPanel_Modes.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel_Modes.WrapContents = False
        Me.FlowLayoutPanel_Modes.Size = New System.Drawing.Size(250, 150)
        Me.FlowLayoutPanel_Modes.Location = New System.Drawing.Point(10, 30)
        Me.FlowLayoutPanel_Modes.Name = "FlowLayoutPanel_Modes"
        '
        'Timer_refreshPanel
        '
        Me.Timer_refreshPanel.Interval = 100
        '
        'Timer_Events
        '
        Me.Timer_Events.Interval = 500
        '
        'Panel_EditFehlzeiten
        '
        Me.Panel_EditFehlzeiten.Location = New System.Drawing.Point(12, 390)
        Me.Panel_EditFehlzeiten.Size = New System.Drawing.Size(462, 348)
        Me.Panel_EditFehlzeiten.Visible = False
        Me.Panel_EditFehlzeiten.Controls.Add(Me.Caption_EditFehlzeiten)
        Me.Panel_EditFehlzeiten.Controls.Add(Me.BorderEdit)
        Me.Panel_EditFehlzeiten.Name = "Panel_EditFehlzeiten"
        '
        'Caption_EditFehlzeiten
        '
        Me.Caption_EditFehlzeiten.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption_EditFehlzeiten.BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Location = New System.Drawing.Point(142, -1)
        Me.Caption_EditFehlzeiten.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption_EditFehlzeiten.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption_EditFehlzeiten.Size = New System.Drawing.Size(180, 40)
        Me.Caption_EditFehlzeiten.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_EditFehlzeiten.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption_EditFehlzeiten.Symbol_text = "»"
        Me.Caption_EditFehlzeiten.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_EditFehlzeiten.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption_EditFehlzeiten.Text_text = "Fehlzeiten bearbeiten"
        Me.Caption_EditFehlzeiten.Name = "Caption_EditFehlzeiten"
        '
        'BorderEdit
        '
        Me.BorderEdit.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderEdit.BackColor = System.Drawing.Color.Transparent
        Me.BorderEdit.Border = True
        Me.BorderEdit.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderEdit.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderEdit.CornerRadius = 20
        Me.BorderEdit.Corners = CType(15, System.Windows.Forms.Corner)
        Me.BorderEdit.Gradient = True
        Me.BorderEdit.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.BorderEdit.GradientOffset = 1.0!
        Me.BorderEdit.GradientSize = New System.Drawing.Size(0, 0)
        Me.BorderEdit.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.BorderEdit.Grayscale = False
        Me.BorderEdit.Image = Nothing
        Me.BorderEdit.ImageAlpha = 75
        Me.BorderEdit.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.BorderEdit.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.BorderEdit.ImageSize = New System.Drawing.Size(48, 48)
        Me.BorderEdit.Location = New System.Drawing.Point(20, 20)
        Me.BorderEdit.Rounded = True
        Me.BorderEdit.Size = New System.Drawing.Size(422, 311)
        Me.BorderEdit.Controls.Add(Me.lblTrennerE2)
        Me.BorderEdit.Controls.Add(Me.lblTrennerE1)
        Me.BorderEdit.Controls.Add(Me.btEditClose)
        Me.BorderEdit.Controls.Add(Me.btEditRename)
        Me.BorderEdit.Controls.Add(Me.tbName)
        Me.BorderEdit.Controls.Add(Me.lblKurzbez)
        Me.BorderEdit.Controls.Add(Me.tbShort)
        Me.BorderEdit.Controls.Add(Me.btChangeColor)
        Me.BorderEdit.Controls.Add(Me.btShowColor)
        Me.BorderEdit.Controls.Add(Me.BorderEditList)
        Me.BorderEdit.Name = "BorderEdit"
        '
        'lblTrennerE2
        '
        Me.lblTrennerE2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrennerE2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblTrennerE2.Location = New System.Drawing.Point(188, 250)
        Me.lblTrennerE2.Size = New System.Drawing.Size(215, 2)
        Me.lblTrennerE2.Name = "lblTrennerE2"
        '
        'lblTrennerE1
        '
        Me.lblTrennerE1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrennerE1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblTrennerE1.Location = New System.Drawing.Point(188, 114)
        Me.lblTrennerE1.Size = New System.Drawing.Size(215, 2)
        Me.lblTrennerE1.Name = "lblTrennerE1"
        '
        'btEditClose
        '
        Me.btEditClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEditClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btEditClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btEditClose.Location = New System.Drawing.Point(243, 269)
        Me.btEditClose.Size = New System.Drawing.Size(120, 30)
        Me.btEditClose.Text = "Schließen"
        Me.btEditClose.Name = "btEditClose"
        '
        'btEditRename
        '
        Me.btEditRename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEditRename.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btEditRename.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btEditRename.Location = New System.Drawing.Point(243, 203)
        Me.btEditRename.Size = New System.Drawing.Size(120, 30)
        Me.btEditRename.Text = "Umbenennen"
        Me.btEditRename.Name = "btEditRename"
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbName.Location = New System.Drawing.Point(214, 170)
        Me.tbName.Size = New System.Drawing.Size(178, 27)
        Me.tbName.Name = "tbName"
        '
        'lblKurzbez
        '
        Me.lblKurzbez.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblKurzbez.BackColor = System.Drawing.Color.Transparent
        Me.lblKurzbez.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKurzbez.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblKurzbez.Location = New System.Drawing.Point(210, 137)
        Me.lblKurzbez.Size = New System.Drawing.Size(126, 20)
        Me.lblKurzbez.Text = "Kurzbezeichnung:"
        Me.lblKurzbez.Name = "lblKurzbez"
        '
        'tbShort
        '
        Me.tbShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbShort.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbShort.Location = New System.Drawing.Point(342, 137)
        Me.tbShort.Size = New System.Drawing.Size(50, 27)
        Me.tbShort.Name = "tbShort"
        '
        'btChangeColor
        '
        Me.btChangeColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btChangeColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btChangeColor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btChangeColor.Location = New System.Drawing.Point(243, 62)
        Me.btChangeColor.Size = New System.Drawing.Size(120, 30)
        Me.btChangeColor.Text = "Farbe Ändern"
        Me.btChangeColor.Name = "btChangeColor"
        '
        'btShowColor
        '
        Me.btShowColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btShowColor.BackColor = System.Drawing.Color.Maroon
        Me.btShowColor.Location = New System.Drawing.Point(272, 25)
        Me.btShowColor.Margin = New System.Windows.Forms.Padding(0)
        Me.btShowColor.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btShowColor.Size = New System.Drawing.Size(60, 30)
        Me.btShowColor.Name = "btShowColor"
        '
        'BorderEditList
        '
        Me.BorderEditList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BorderEditList.Location = New System.Drawing.Point(11, 25)
        Me.BorderEditList.Size = New System.Drawing.Size(161, 274)
        Me.BorderEditList.Controls.Add(Me.gridFarbwahl)
        Me.BorderEditList.Name = "BorderEditList"
        '
        'gridFarbwahl
        '
        Me.gridFarbwahl.AllowUserToAddRows = False
        Me.gridFarbwahl.AllowUserToDeleteRows = False
        Me.gridFarbwahl.RowHeadersVisible = False
        Me.gridFarbwahl.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.gridFarbwahl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.gridFarbwahl.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridFarbwahl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridFarbwahl.Name = "gridFarbwahl"
        '
        'ImageListArrow
        '
        Me.ImageListArrow.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListArrow.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.ImageListArrow.Images.Add(New System.Drawing.Bitmap(16, 16))
        '
        'CaptionFort
        '
        Me.CaptionFort.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionFort.BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Location = New System.Drawing.Point(169, -2)
        Me.CaptionFort.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionFort.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionFort.Size = New System.Drawing.Size(131, 40)
        Me.CaptionFort.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionFort.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionFort.Symbol_text = "»"
        Me.CaptionFort.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionFort.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionFort.Text_text = "Fortschreiben"
        Me.CaptionFort.Visible = False
        Me.CaptionFort.Name = "CaptionFort"
        '
        'BorderFort
        '
        Me.BorderFort.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderFort.BackColor = System.Drawing.Color.Transparent
        Me.BorderFort.Border = True
        Me.BorderFort.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderFort.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderFort.CornerRadius = 20
        Me.BorderFort.Corners = CType(15, System.Windows.Forms.Corner)
        Me.BorderFort.Gradient = True
        Me.BorderFort.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.BorderFort.GradientOffset = 1.0!
        Me.BorderFort.GradientSize = New System.Drawing.Size(0, 0)
        Me.BorderFort.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.BorderFort.Grayscale = False
        Me.BorderFort.Image = Nothing
        Me.BorderFort.ImageAlpha = 75
        Me.BorderFort.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.BorderFort.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.BorderFort.ImageSize = New System.Drawing.Size(48, 48)
        Me.BorderFort.Location = New System.Drawing.Point(20, 20)
        Me.BorderFort.Rounded = True
        Me.BorderFort.Size = New System.Drawing.Size(422, 311)
        Me.BorderFort.Visible = False
        Me.BorderFort.Controls.Add(Me.lblFort2)
        Me.BorderFort.Controls.Add(Me.lblFort1)
        Me.BorderFort.Controls.Add(Me.lblFort3)
        Me.BorderFort.Controls.Add(Me.tbFortbis)
        Me.BorderFort.Controls.Add(Me.gridPreview)
        Me.BorderFort.Controls.Add(Me.btFortCancel)
        Me.BorderFort.Controls.Add(Me.btFortAccept)
        Me.BorderFort.Name = "BorderFort"
        '
        'lblFort2
        '
        Me.lblFort2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort2.BackColor = System.Drawing.Color.Transparent
        Me.lblFort2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort2.Location = New System.Drawing.Point(-3, 114)
        Me.lblFort2.Size = New System.Drawing.Size(422, 48)
        Me.lblFort2.Text = "Zeitraum angeben, in dem das Muster fortgeschrieben     werden soll:"
        Me.lblFort2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFort2.Name = "lblFort2"
        '
        'lblFort1
        '
        Me.lblFort1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort1.BackColor = System.Drawing.Color.Transparent
        Me.lblFort1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort1.Location = New System.Drawing.Point(15, 31)
        Me.lblFort1.Size = New System.Drawing.Size(149, 20)
        Me.lblFort1.Text = "Ausgewählte Woche:"
        Me.lblFort1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFort1.Name = "lblFort1"
        '
        'lblFort3
        '
        Me.lblFort3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort3.BackColor = System.Drawing.Color.Transparent
        Me.lblFort3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort3.Location = New System.Drawing.Point(30, 180)
        Me.lblFort3.Size = New System.Drawing.Size(126, 20)
        Me.lblFort3.Text = "Bis"
        Me.lblFort3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFort3.Name = "lblFort3"
        '
        'tbFortbis
        '
        Me.tbFortbis.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.tbFortbis.Location = New System.Drawing.Point(42, 203)
        Me.tbFortbis.Size = New System.Drawing.Size(100, 27)
        Me.tbFortbis.Name = "tbFortbis"
        '
        'gridPreview
        '
        Me.gridPreview.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridPreview.Location = New System.Drawing.Point(15, 54)
        Me.gridPreview.Size = New System.Drawing.Size(280, 60)
        Me.gridPreview.Name = "gridPreview"
        '
        'btFortCancel
        '
        Me.btFortCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFortCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFortCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFortCancel.Location = New System.Drawing.Point(257, 269)
        Me.btFortCancel.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFortCancel.Size = New System.Drawing.Size(120, 30)
        Me.btFortCancel.Text = "Abbrechen"
        Me.btFortCancel.Name = "btFortCancel"
        '
        'btFortAccept
        '
        Me.btFortAccept.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFortAccept.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFortAccept.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFortAccept.Location = New System.Drawing.Point(31, 269)
        Me.btFortAccept.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFortAccept.Size = New System.Drawing.Size(120, 30)
        Me.btFortAccept.Text = "Fortschreiben"
        Me.btFortAccept.Name = "btFortAccept"
        '
        'btDatePicker2
        '
        Me.btDatePicker2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btDatePicker2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btDatePicker2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btDatePicker2.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btDatePicker2.Size = New System.Drawing.Size(140, 30)
        Me.btDatePicker2.Visible = False
        Me.btDatePicker2.Name = "btDatePicker2"
        '
        'Panel_Krankheitstage
        '
        Me.Panel_Krankheitstage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel_Krankheitstage.Location = New System.Drawing.Point(516, 244)
        Me.Panel_Krankheitstage.MinimumSize = New System.Drawing.Size(355, 140)
        Me.Panel_Krankheitstage.Size = New System.Drawing.Size(355, 140)
        Me.Panel_Krankheitstage.Visible = False
        Me.Panel_Krankheitstage.Controls.Add(Me.bt_Krankheitstage_Nein)
        Me.Panel_Krankheitstage.Controls.Add(Me.bt_Krankheitstage_Ja)
        Me.Panel_Krankheitstage.Controls.Add(Me.Label_Krankheitstage)
        Me.Panel_Krankheitstage.Controls.Add(Me.Caption_Krankheitstage)
        Me.Panel_Krankheitstage.Controls.Add(Me.AlphaGradientPanel1)
        Me.Panel_Krankheitstage.Name = "Panel_Krankheitstage"
        '
        'bt_Krankheitstage_Nein
        '
        Me.bt_Krankheitstage_Nein.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Krankheitstage_Nein.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_Krankheitstage_Nein.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_Krankheitstage_Nein.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_Krankheitstage_Nein.Location = New System.Drawing.Point(184, 83)
        Me.bt_Krankheitstage_Nein.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_Krankheitstage_Nein.Size = New System.Drawing.Size(115, 36)
        Me.bt_Krankheitstage_Nein.Text = "Nein"
        Me.bt_Krankheitstage_Nein.Name = "bt_Krankheitstage_Nein"
        '
        'bt_Krankheitstage_Ja
        '
        Me.bt_Krankheitstage_Ja.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bt_Krankheitstage_Ja.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_Krankheitstage_Ja.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_Krankheitstage_Ja.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_Krankheitstage_Ja.Location = New System.Drawing.Point(52, 84)
        Me.bt_Krankheitstage_Ja.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_Krankheitstage_Ja.Size = New System.Drawing.Size(115, 36)
        Me.bt_Krankheitstage_Ja.Text = "Ja"
        Me.bt_Krankheitstage_Ja.Name = "bt_Krankheitstage_Ja"
        '
        'Label_Krankheitstage
        '
        Me.Label_Krankheitstage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Krankheitstage.BackColor = System.Drawing.Color.Transparent
        Me.Label_Krankheitstage.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Krankheitstage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label_Krankheitstage.Location = New System.Drawing.Point(0, 30)
        Me.Label_Krankheitstage.Size = New System.Drawing.Size(355, 51)
        Me.Label_Krankheitstage.Text = "42 Krankheitstage (6Wochen) werden überschritten. Sollen mehr als 42 Krankheitsta" & "ge gebucht werden?"
        Me.Label_Krankheitstage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label_Krankheitstage.Name = "Label_Krankheitstage"
        '
        'Caption_Krankheitstage
        '
        Me.Caption_Krankheitstage.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption_Krankheitstage.BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Location = New System.Drawing.Point(127, -11)
        Me.Caption_Krankheitstage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption_Krankheitstage.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption_Krankheitstage.Size = New System.Drawing.Size(93, 38)
        Me.Caption_Krankheitstage.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_Krankheitstage.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption_Krankheitstage.Symbol_text = "»"
        Me.Caption_Krankheitstage.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_Krankheitstage.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption_Krankheitstage.Text_text = "Achtung"
        Me.Caption_Krankheitstage.Name = "Caption_Krankheitstage"
        '
        'AlphaGradientPanel1
        '
        Me.AlphaGradientPanel1.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel1.Border = True
        Me.AlphaGradientPanel1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.AlphaGradientPanel1.CornerRadius = 20
        Me.AlphaGradientPanel1.Rounded = True
        Me.AlphaGradientPanel1.Gradient = True
        Me.AlphaGradientPanel1.Size = New System.Drawing.Size(300, 200)
        Me.AlphaGradientPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlphaGradientPanel1.Name = "AlphaGradientPanel1"
        '
        'lblWaitMSG2
        '
        Me.lblWaitMSG2.BackColor = System.Drawing.Color.Transparent
        Me.lblWaitMSG2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaitMSG2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWaitMSG2.AutoSize = False
        Me.lblWaitMSG2.Size = New System.Drawing.Size(200, 25)
        Me.lblWaitMSG2.Visible = False
        Me.lblWaitMSG2.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblWaitMSG2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblWaitMSG2.Text = "Bitte warten..."
        Me.lblWaitMSG2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblWaitMSG2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWaitMSG2.Name = "lblWaitMSG2"
        '
        'PB_Logo
        '
        Me.PB_Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_Logo.BackColor = System.Drawing.Color.Transparent
        Me.PB_Logo.Size = New System.Drawing.Size(48, 48)
        Me.PB_Logo.Size = New System.Drawing.Size(150, 40)
        Me.PB_Logo.Name = "PB_Logo"
        '
        'btExport
        '
        Me.btExport.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btExport.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExport.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExport.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExport.Size = New System.Drawing.Size(140, 30)
        Me.btExport.Name = "btExport"
        '
        'Panel_Export
        '
        Me.Panel_Export.Location = New System.Drawing.Point(1062, 98)
        Me.Panel_Export.Size = New System.Drawing.Size(460, 348)
        Me.Panel_Export.Visible = False
        Me.Panel_Export.Controls.Add(Me.CaptionExport)
        Me.Panel_Export.Controls.Add(Me.BorderExport)
        Me.Panel_Export.Name = "Panel_Export"
        '
        'CaptionExport
        '
        Me.CaptionExport.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionExport.BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Location = New System.Drawing.Point(150, -2)
        Me.CaptionExport.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionExport.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionExport.Size = New System.Drawing.Size(160, 40)
        Me.CaptionExport.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionExport.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionExport.Symbol_text = "»"
        Me.CaptionExport.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionExport.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionExport.Text_text = "Planer exportieren"
        Me.CaptionExport.Name = "CaptionExport"
        '
        'BorderExport
        '
        Me.BorderExport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderExport.BackColor = System.Drawing.Color.Transparent
        Me.BorderExport.Border = True
        Me.BorderExport.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderExport.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderExport.CornerRadius = 20
        Me.BorderExport.Corners = CType(15, System.Windows.Forms.Corner)
        Me.BorderExport.Gradient = True
        Me.BorderExport.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.BorderExport.GradientOffset = 1.0!
        Me.BorderExport.GradientSize = New System.Drawing.Size(0, 0)
        Me.BorderExport.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.BorderExport.Grayscale = False
        Me.BorderExport.Image = Nothing
        Me.BorderExport.ImageAlpha = 75
        Me.BorderExport.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.BorderExport.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.BorderExport.ImageSize = New System.Drawing.Size(48, 48)
        Me.BorderExport.Location = New System.Drawing.Point(20, 20)
        Me.BorderExport.Rounded = True
        Me.BorderExport.Size = New System.Drawing.Size(420, 311)
        Me.BorderExport.Controls.Add(Me.btExportMonth)
        Me.BorderExport.Controls.Add(Me.lblExportTrenner2)
        Me.BorderExport.Controls.Add(Me.lblExportTrenner1)
        Me.BorderExport.Controls.Add(Me.btExportQ4)
        Me.BorderExport.Controls.Add(Me.btExportQ3)
        Me.BorderExport.Controls.Add(Me.btExportQ2)
        Me.BorderExport.Controls.Add(Me.btExportQ1)
        Me.BorderExport.Controls.Add(Me.btExportYear)
        Me.BorderExport.Controls.Add(Me.btExportH2)
        Me.BorderExport.Controls.Add(Me.btExportH1)
        Me.BorderExport.Controls.Add(Me.lblExportText)
        Me.BorderExport.Controls.Add(Me.lblExportQuartal)
        Me.BorderExport.Controls.Add(Me.btExportAbbrechen)
        Me.BorderExport.Controls.Add(Me.btExportEX)
        Me.BorderExport.Name = "BorderExport"
        '
        'lblExportTrenner2
        '
        Me.lblExportTrenner2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportTrenner2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportTrenner2.Location = New System.Drawing.Point(30, 190)
        Me.lblExportTrenner2.Size = New System.Drawing.Size(360, 1)
        Me.lblExportTrenner2.Name = "lblExportTrenner2"
        '
        'lblExportTrenner1
        '
        Me.lblExportTrenner1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportTrenner1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportTrenner1.Location = New System.Drawing.Point(30, 140)
        Me.lblExportTrenner1.Size = New System.Drawing.Size(360, 1)
        Me.lblExportTrenner1.Name = "lblExportTrenner1"
        '
        'lblExportText
        '
        Me.lblExportText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportText.BackColor = System.Drawing.Color.Transparent
        Me.lblExportText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportText.Location = New System.Drawing.Point(0, 25)
        Me.lblExportText.Size = New System.Drawing.Size(420, 48)
        Me.lblExportText.Text = "Zeitraum angeben, der Exportiert werden soll"
        Me.lblExportText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblExportText.Name = "lblExportText"
        '
        'lblExportQuartal
        '
        Me.lblExportQuartal.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQuartal.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQuartal.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQuartal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQuartal.Location = New System.Drawing.Point(27, 103)
        Me.lblExportQuartal.Size = New System.Drawing.Size(147, 20)
        Me.lblExportQuartal.Text = "Quartal:"
        Me.lblExportQuartal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblExportQuartal.Name = "lblExportQuartal"
        '
        'btExportAbbrechen
        '
        Me.btExportAbbrechen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExportAbbrechen.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btExportAbbrechen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportAbbrechen.Location = New System.Drawing.Point(257, 260)
        Me.btExportAbbrechen.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportAbbrechen.Size = New System.Drawing.Size(118, 36)
        Me.btExportAbbrechen.Text = "Abbrechen"
        Me.btExportAbbrechen.Name = "btExportAbbrechen"
        '
        'btExportEX
        '
        Me.btExportEX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExportEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btExportEX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportEX.Location = New System.Drawing.Point(31, 260)
        Me.btExportEX.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportEX.Size = New System.Drawing.Size(118, 36)
        Me.btExportEX.Text = "Exportieren"
        Me.btExportEX.Name = "btExportEX"
        '
        'btExportQ4
        '
        Me.btExportQ4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportQ4.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportQ4.Location = New System.Drawing.Point(311, 103)
        Me.btExportQ4.Size = New System.Drawing.Size(30, 20)
        Me.btExportQ4.Text = "4."
        Me.btExportQ4.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportQ4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportQ4.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportQ4.Name = "btExportQ4"
        '
        'btExportQ3
        '
        Me.btExportQ3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportQ3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportQ3.Location = New System.Drawing.Point(253, 103)
        Me.btExportQ3.Size = New System.Drawing.Size(30, 20)
        Me.btExportQ3.Text = "3."
        Me.btExportQ3.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportQ3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportQ3.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportQ3.Name = "btExportQ3"
        '
        'btExportQ2
        '
        Me.btExportQ2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportQ2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportQ2.Location = New System.Drawing.Point(198, 103)
        Me.btExportQ2.Size = New System.Drawing.Size(30, 20)
        Me.btExportQ2.Text = "2."
        Me.btExportQ2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportQ2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportQ2.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportQ2.Name = "btExportQ2"
        '
        'btExportQ1
        '
        Me.btExportQ1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportQ1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportQ1.Location = New System.Drawing.Point(143, 103)
        Me.btExportQ1.Size = New System.Drawing.Size(30, 20)
        Me.btExportQ1.Text = "1."
        Me.btExportQ1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportQ1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportQ1.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportQ1.Name = "btExportQ1"
        '
        'btExportH2
        '
        Me.btExportH2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportH2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportH2.Location = New System.Drawing.Point(228, 159)
        Me.btExportH2.Size = New System.Drawing.Size(147, 20)
        Me.btExportH2.Text = "2. Halbjahr"
        Me.btExportH2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportH2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportH2.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportH2.Name = "btExportH2"
        '
        'btExportH1
        '
        Me.btExportH1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportH1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportH1.Location = New System.Drawing.Point(27, 159)
        Me.btExportH1.Size = New System.Drawing.Size(147, 20)
        Me.btExportH1.Text = "1. Halbjahr"
        Me.btExportH1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportH1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportH1.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportH1.Name = "btExportH1"
        '
        'btExportMonth
        '
        Me.btExportMonth.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportMonth.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportMonth.Location = New System.Drawing.Point(228, 205)
        Me.btExportMonth.Size = New System.Drawing.Size(147, 20)
        Me.btExportMonth.Text = "Aktuelle Monate"
        Me.btExportMonth.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportMonth.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportMonth.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportMonth.Name = "btExportMonth"
        '
        'btExportYear
        '
        Me.btExportYear.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btExportYear.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btExportYear.Location = New System.Drawing.Point(27, 205)
        Me.btExportYear.Size = New System.Drawing.Size(147, 20)
        Me.btExportYear.Text = "Gesamtes Jahr"
        Me.btExportYear.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btExportYear.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportYear.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportYear.Name = "btExportYear"
        '
        'BorderOptions
        '
        Me.BorderOptions.BackColor = System.Drawing.Color.Transparent
        Me.BorderOptions.Border = True
        Me.BorderOptions.BorderColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.BorderOptions.CornerRadius = 20
        Me.BorderOptions.Rounded = True
        Me.BorderOptions.Gradient = True
        Me.BorderOptions.Size = New System.Drawing.Size(300, 200)
        Me.BorderOptions.Visible = False
        Me.BorderOptions.Visible = False
        Me.BorderOptions.Controls.Add(Me.Panel_Timeframe)
        Me.BorderOptions.Controls.Add(Me.btDatePicker2)
        Me.BorderOptions.Controls.Add(Me.btExport)
        Me.BorderOptions.Controls.Add(Me.btFortschreiben)
        Me.BorderOptions.Controls.Add(Me.btFehlmodus)
        Me.BorderOptions.Controls.Add(Me.btFunctions)
        Me.BorderOptions.Name = "BorderOptions"
        '
        'btFunctions
        '
        Me.btFunctions.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFunctions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFunctions.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btFunctions.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFunctions.Size = New System.Drawing.Size(140, 30)
        Me.btFunctions.Text = "Funktionen"
        Me.btFunctions.Name = "btFunctions"
        '
        'btOptions
        '
        Me.btOptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btOptions.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btOptions.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btOptions.Size = New System.Drawing.Size(140, 30)
        Me.btOptions.Text = "Optionen"
        Me.btOptions.Name = "btOptions"
        '
        'Panel_Timeframe
        '
        Me.Panel_Timeframe.BackColor = System.Drawing.Color.Transparent
        Me.Panel_Timeframe.Location = New System.Drawing.Point(1115, 880)
        Me.Panel_Timeframe.Size = New System.Drawing.Size(257, 36)
        Me.Panel_Timeframe.Controls.Add(Me.Switch_TimeFrame)
        Me.Panel_Timeframe.Controls.Add(Me.lblTimeframeMonth1)
        Me.Panel_Timeframe.Controls.Add(Me.lblTimeframeYear)
        Me.Panel_Timeframe.Name = "Panel_Timeframe"
        '
        'Switch_TimeFrame
        '
        Me.Switch_TimeFrame.Location = New System.Drawing.Point(110, 8)
        Me.Switch_TimeFrame.OffFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Switch_TimeFrame.OnFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Switch_TimeFrame.Size = New System.Drawing.Size(50, 19)
        Me.Switch_TimeFrame.Name = "Switch_TimeFrame"
        '
        'lblTimeframeMonth1
        '
        Me.lblTimeframeMonth1.BackColor = System.Drawing.Color.Transparent
        Me.lblTimeframeMonth1.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblTimeframeMonth1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimeframeMonth1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTimeframeMonth1.Location = New System.Drawing.Point(152, 0)
        Me.lblTimeframeMonth1.Size = New System.Drawing.Size(105, 36)
        Me.lblTimeframeMonth1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTimeframeMonth1.Text = "3 Monate"
        Me.lblTimeframeMonth1.Name = "lblTimeframeMonth1"
        '
        'lblTimeframeYear
        '
        Me.lblTimeframeYear.BackColor = System.Drawing.Color.Transparent
        Me.lblTimeframeYear.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblTimeframeYear.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimeframeYear.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTimeframeYear.Location = New System.Drawing.Point(0, 0)
        Me.lblTimeframeYear.Size = New System.Drawing.Size(105, 36)
        Me.lblTimeframeYear.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTimeframeYear.Text = "Gesamtes Jahr"
        Me.lblTimeframeYear.Name = "lblTimeframeYear"
        '
        'btFortschreiben
        '
        Me.btFortschreiben.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFortschreiben.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFortschreiben.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btFortschreiben.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFortschreiben.Size = New System.Drawing.Size(140, 30)
        Me.btFortschreiben.Name = "btFortschreiben"
        '
        'PictureBox_WaitIcon
        '
        Me.PictureBox_WaitIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_WaitIcon.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_WaitIcon.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox_WaitIcon.Visible = False
        Me.PictureBox_WaitIcon.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox_WaitIcon.Name = "PictureBox_WaitIcon"
        '
        'lblProgressBack
        '
        Me.lblProgressBack.BackColor = System.Drawing.Color.Transparent
        Me.lblProgressBack.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgressBack.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblProgressBack.AutoSize = False
        Me.lblProgressBack.Size = New System.Drawing.Size(200, 25)
        Me.lblProgressBack.Visible = False
        Me.lblProgressBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblProgressBack.Size = New System.Drawing.Size(300, 2)
        Me.lblProgressBack.Name = "lblProgressBack"
        '
        'lblProgressFront
        '
        Me.lblProgressFront.BackColor = System.Drawing.Color.Transparent
        Me.lblProgressFront.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgressFront.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblProgressFront.AutoSize = False
        Me.lblProgressFront.Size = New System.Drawing.Size(200, 25)
        Me.lblProgressFront.Visible = False
        Me.lblProgressFront.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblProgressFront.Size = New System.Drawing.Size(30, 2)
        Me.lblProgressFront.Name = "lblProgressFront"
        '
        'FlowLayoutPanel_Antrag
        '
        Me.FlowLayoutPanel_Antrag.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanel_Antrag.AutoScroll = True
        Me.FlowLayoutPanel_Antrag.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel_Antrag.WrapContents = False
        Me.FlowLayoutPanel_Antrag.Size = New System.Drawing.Size(250, 150)
        Me.FlowLayoutPanel_Antrag.Location = New System.Drawing.Point(10, 30)
        Me.FlowLayoutPanel_Antrag.Name = "FlowLayoutPanel_Antrag"
        '
        'Timer_RemoveHighlight
        '
        Me.Timer_RemoveHighlight.Interval = 500
        '
        'PanelCol
        '
        Me.PanelCol.Location = New System.Drawing.Point(1040, 491)
        Me.PanelCol.Size = New System.Drawing.Size(432, 331)
        Me.PanelCol.Visible = False
        Me.PanelCol.Controls.Add(Me.CaptionCol)
        Me.PanelCol.Controls.Add(Me.AlphaGradientPanel3)
        Me.PanelCol.Name = "PanelCol"
        '
        'CaptionCol
        '
        Me.CaptionCol.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionCol.BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Location = New System.Drawing.Point(127, -1)
        Me.CaptionCol.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionCol.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionCol.Size = New System.Drawing.Size(180, 40)
        Me.CaptionCol.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionCol.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionCol.Symbol_text = "»"
        Me.CaptionCol.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionCol.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionCol.Text_text = "Spaltenweise löschen"
        Me.CaptionCol.Name = "CaptionCol"
        '
        'AlphaGradientPanel3
        '
        Me.AlphaGradientPanel3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel3.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel3.Border = True
        Me.AlphaGradientPanel3.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel3.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel3.CornerRadius = 20
        Me.AlphaGradientPanel3.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel3.Gradient = True
        Me.AlphaGradientPanel3.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel3.GradientOffset = 1.0!
        Me.AlphaGradientPanel3.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel3.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel3.Grayscale = False
        Me.AlphaGradientPanel3.Image = Nothing
        Me.AlphaGradientPanel3.ImageAlpha = 75
        Me.AlphaGradientPanel3.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel3.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel3.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel3.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel3.Rounded = True
        Me.AlphaGradientPanel3.Size = New System.Drawing.Size(392, 294)
        Me.AlphaGradientPanel3.Controls.Add(Me.btColDelete)
        Me.AlphaGradientPanel3.Controls.Add(Me.lblColText)
        Me.AlphaGradientPanel3.Controls.Add(Me.btColCancel)
        Me.AlphaGradientPanel3.Controls.Add(Me.AlphaGradientPanel2)
        Me.AlphaGradientPanel3.Name = "AlphaGradientPanel3"
        '
        'btColDelete
        '
        Me.btColDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btColDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btColDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btColDelete.Location = New System.Drawing.Point(215, 197)
        Me.btColDelete.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btColDelete.Size = New System.Drawing.Size(133, 30)
        Me.btColDelete.Text = "Löschen"
        Me.btColDelete.Name = "btColDelete"
        '
        'lblColText
        '
        Me.lblColText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColText.BackColor = System.Drawing.Color.Transparent
        Me.lblColText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblColText.Location = New System.Drawing.Point(178, 25)
        Me.lblColText.Size = New System.Drawing.Size(200, 67)
        Me.lblColText.Text = "Bitte wählen sie die Fehlzeiten aus, die gelöscht werden sollen"
        Me.lblColText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblColText.Name = "lblColText"
        '
        'btColCancel
        '
        Me.btColCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btColCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btColCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btColCancel.Location = New System.Drawing.Point(215, 252)
        Me.btColCancel.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btColCancel.Size = New System.Drawing.Size(133, 30)
        Me.btColCancel.Text = "Abbrechen"
        Me.btColCancel.Name = "btColCancel"
        '
        'AlphaGradientPanel2
        '
        Me.AlphaGradientPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel2.Location = New System.Drawing.Point(11, 25)
        Me.AlphaGradientPanel2.Size = New System.Drawing.Size(161, 257)
        Me.AlphaGradientPanel2.Controls.Add(Me.DataGridViewColDelete)
        Me.AlphaGradientPanel2.Name = "AlphaGradientPanel2"
        '
        'DataGridViewColDelete
        '
        Me.DataGridViewColDelete.AllowUserToAddRows = False
        Me.DataGridViewColDelete.AllowUserToDeleteRows = False
        Me.DataGridViewColDelete.RowHeadersVisible = False
        Me.DataGridViewColDelete.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.DataGridViewColDelete.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridViewColDelete.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewColDelete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewColDelete.Name = "DataGridViewColDelete"
        '
        'MyToolTip
        '
        '
        'Timer_RetryReload
        '
        Me.Timer_RetryReload.Interval = 1000
        '
        'Timer_DelayedRefresh
        '
        Me.Timer_DelayedRefresh.Interval = 1000
        '
        'lbl_RowHighlight
        '
        Me.lbl_RowHighlight.BackColor = System.Drawing.Color.Transparent
        Me.lbl_RowHighlight.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_RowHighlight.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbl_RowHighlight.AutoSize = False
        Me.lbl_RowHighlight.Size = New System.Drawing.Size(200, 25)
        Me.lbl_RowHighlight.Visible = False
        Me.lbl_RowHighlight.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lbl_RowHighlight.Size = New System.Drawing.Size(300, 2)
        Me.lbl_RowHighlight.Text = ""
        Me.lbl_RowHighlight.Name = "lbl_RowHighlight"
        '
        'btFehlmodus
        '
        Me.btFehlmodus.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFehlmodus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFehlmodus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btFehlmodus.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFehlmodus.Size = New System.Drawing.Size(140, 30)
        Me.btFehlmodus.Name = "btFehlmodus"
        '
        'lblBlendeRight
        '
        Me.lblBlendeRight.BackColor = System.Drawing.Color.Transparent
        Me.lblBlendeRight.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBlendeRight.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblBlendeRight.AutoSize = False
        Me.lblBlendeRight.Size = New System.Drawing.Size(200, 25)
        Me.lblBlendeRight.Visible = False
        Me.lblBlendeRight.Text = ""
        Me.lblBlendeRight.Name = "lblBlendeRight"
        '
        'lblBlendeLeft
        '
        Me.lblBlendeLeft.BackColor = System.Drawing.Color.Transparent
        Me.lblBlendeLeft.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBlendeLeft.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblBlendeLeft.AutoSize = False
        Me.lblBlendeLeft.Size = New System.Drawing.Size(200, 25)
        Me.lblBlendeLeft.Visible = False
        Me.lblBlendeLeft.Text = ""
        Me.lblBlendeLeft.Name = "lblBlendeLeft"
        '
        'btBackgroundHighlight
        '
        Me.btBackgroundHighlight.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btBackgroundHighlight.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btBackgroundHighlight.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btBackgroundHighlight.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btBackgroundHighlight.Size = New System.Drawing.Size(140, 30)
        Me.btBackgroundHighlight.Visible = False
        Me.btBackgroundHighlight.Text = ""
        Me.btBackgroundHighlight.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btBackgroundHighlight.Name = "btBackgroundHighlight"
        '
        'PanelStellvertreter
        '
        Me.PanelStellvertreter.Location = New System.Drawing.Point(1869, 143)
        Me.PanelStellvertreter.Size = New System.Drawing.Size(373, 331)
        Me.PanelStellvertreter.Visible = False
        Me.PanelStellvertreter.Controls.Add(Me.CaptionStellv)
        Me.PanelStellvertreter.Controls.Add(Me.AlphaGradientPanel4)
        Me.PanelStellvertreter.Name = "PanelStellvertreter"
        '
        'CaptionStellv
        '
        Me.CaptionStellv.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionStellv.BackColor = System.Drawing.Color.Transparent
        Me.CaptionStellv.Location = New System.Drawing.Point(148, -1)
        Me.CaptionStellv.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionStellv.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionStellv.Size = New System.Drawing.Size(77, 40)
        Me.CaptionStellv.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionStellv.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionStellv.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionStellv.Symbol_text = "»"
        Me.CaptionStellv.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionStellv.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionStellv.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionStellv.Text_text = "Stellvertreter"
        Me.CaptionStellv.Name = "CaptionStellv"
        '
        'AlphaGradientPanel4
        '
        Me.AlphaGradientPanel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel4.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel4.Border = True
        Me.AlphaGradientPanel4.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel4.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel4.CornerRadius = 20
        Me.AlphaGradientPanel4.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel4.Gradient = True
        Me.AlphaGradientPanel4.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel4.GradientOffset = 1.0!
        Me.AlphaGradientPanel4.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel4.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel4.Grayscale = False
        Me.AlphaGradientPanel4.Image = Nothing
        Me.AlphaGradientPanel4.ImageAlpha = 75
        Me.AlphaGradientPanel4.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel4.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel4.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel4.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel4.Rounded = True
        Me.AlphaGradientPanel4.Size = New System.Drawing.Size(333, 294)
        Me.AlphaGradientPanel4.Controls.Add(Me.btStellvOK)
        Me.AlphaGradientPanel4.Controls.Add(Me.lblStellv)
        Me.AlphaGradientPanel4.Controls.Add(Me.btStellvCancel)
        Me.AlphaGradientPanel4.Controls.Add(Me.AlphaGradientPanel5)
        Me.AlphaGradientPanel4.Name = "AlphaGradientPanel4"
        '
        'AlphaGradientPanel5
        '
        Me.AlphaGradientPanel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel5.Location = New System.Drawing.Point(90, 53)
        Me.AlphaGradientPanel5.Size = New System.Drawing.Size(161, 93)
        Me.AlphaGradientPanel5.Controls.Add(Me.DataGridViewStellv)
        Me.AlphaGradientPanel5.Name = "AlphaGradientPanel5"
        '
        'DataGridViewStellv
        '
        Me.DataGridViewStellv.AllowUserToAddRows = False
        Me.DataGridViewStellv.AllowUserToDeleteRows = False
        Me.DataGridViewStellv.RowHeadersVisible = False
        Me.DataGridViewStellv.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.DataGridViewStellv.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridViewStellv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewStellv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewStellv.Name = "DataGridViewStellv"
        '
        'btStellvOK
        '
        Me.btStellvOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btStellvOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btStellvOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btStellvOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btStellvOK.Location = New System.Drawing.Point(54, 183)
        Me.btStellvOK.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btStellvOK.Size = New System.Drawing.Size(225, 30)
        Me.btStellvOK.Text = "OK"
        Me.btStellvOK.Name = "btStellvOK"
        '
        'lblStellv
        '
        Me.lblStellv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStellv.BackColor = System.Drawing.Color.Transparent
        Me.lblStellv.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStellv.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStellv.Location = New System.Drawing.Point(1, 149)
        Me.lblStellv.Size = New System.Drawing.Size(330, 34)
        Me.lblStellv.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStellv.Text = "Bitte wählen Sie eine Vertretung aus:"
        Me.lblStellv.Name = "lblStellv"
        '
        'btStellvCancel
        '
        Me.btStellvCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btStellvCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btStellvCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btStellvCancel.Location = New System.Drawing.Point(106, 257)
        Me.btStellvCancel.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btStellvCancel.Size = New System.Drawing.Size(121, 30)
        Me.btStellvCancel.Text = "Abbrechen"
        Me.btStellvCancel.Name = "btStellvCancel"
        '
        'Timer_UnblockAction
        '
        Me.Timer_UnblockAction.Interval = 1000
        '
        'Panel_Message
        '
        Me.Panel_Message.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel_Message.Location = New System.Drawing.Point(349, 116)
        Me.Panel_Message.Visible = False
        Me.Panel_Message.Size = New System.Drawing.Size(540, 110)
        Me.Panel_Message.Controls.Add(Me.Caption4)
        Me.Panel_Message.Controls.Add(Me.AlphaGradientPanel6)
        Me.Panel_Message.Name = "Panel_Message"
        '
        'Caption4
        '
        Me.Caption4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption4.BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Location = New System.Drawing.Point(228, -13)
        Me.Caption4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption4.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption4.Size = New System.Drawing.Size(90, 41)
        Me.Caption4.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption4.Symbol_text = "»"
        Me.Caption4.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption4.Text_text = "Hinweis"
        Me.Caption4.Name = "Caption4"
        '
        'AlphaGradientPanel6
        '
        Me.AlphaGradientPanel6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel6.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel6.Border = True
        Me.AlphaGradientPanel6.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel6.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel6.CornerRadius = 20
        Me.AlphaGradientPanel6.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel6.Gradient = True
        Me.AlphaGradientPanel6.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel6.GradientOffset = 1.0!
        Me.AlphaGradientPanel6.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel6.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel6.Grayscale = False
        Me.AlphaGradientPanel6.Image = Nothing
        Me.AlphaGradientPanel6.ImageAlpha = 75
        Me.AlphaGradientPanel6.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel6.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel6.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel6.Location = New System.Drawing.Point(3, 10)
        Me.AlphaGradientPanel6.Rounded = True
        Me.AlphaGradientPanel6.Size = New System.Drawing.Size(532, 59)
        Me.AlphaGradientPanel6.Controls.Add(Me.lblMessageText)
        Me.AlphaGradientPanel6.Name = "AlphaGradientPanel6"
        '
        'lblMessageText
        '
        Me.lblMessageText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessageText.BackColor = System.Drawing.Color.Transparent
        Me.lblMessageText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblMessageText.Location = New System.Drawing.Point(3, 15)
        Me.lblMessageText.Size = New System.Drawing.Size(526, 34)
        Me.lblMessageText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMessageText.Text = ""
        Me.lblMessageText.Name = "lblMessageText"
        '
        'Timer_HideMessage
        '
        Me.Timer_HideMessage.Interval = 3000
        '
        'PB_CollapseOptionals
        '
        Me.PB_CollapseOptionals.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_CollapseOptionals.BackColor = System.Drawing.Color.Transparent
        Me.PB_CollapseOptionals.Size = New System.Drawing.Size(48, 48)
        Me.PB_CollapseOptionals.Size = New System.Drawing.Size(20, 20)
        Me.PB_CollapseOptionals.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PB_CollapseOptionals.Name = "PB_CollapseOptionals"
        '
        'Panel_ButtonMessage
        '
        Me.Panel_ButtonMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_ButtonMessage.Size = New System.Drawing.Size(400, 300)
        Me.Panel_ButtonMessage.Visible = False
        Me.Panel_ButtonMessage.Size = New System.Drawing.Size(540, 120)
        Me.Panel_ButtonMessage.BackColor = System.Drawing.Color.Transparent
        Me.Panel_ButtonMessage.Controls.Add(Me.Caption5)
        Me.Panel_ButtonMessage.Controls.Add(Me.AlphaGradientPanel7)
        Me.Panel_ButtonMessage.Name = "Panel_ButtonMessage"
        '
        'Caption5
        '
        Me.Caption5.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption5.BackColor = System.Drawing.Color.Transparent
        Me.Caption5.Location = New System.Drawing.Point(220, -7)
        Me.Caption5.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption5.Size = New System.Drawing.Size(90, 41)
        Me.Caption5.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption5.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption5.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption5.Symbol_text = "»"
        Me.Caption5.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption5.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption5.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption5.Text_text = "Hinweis"
        Me.Caption5.Name = "Caption5"
        '
        'AlphaGradientPanel7
        '
        Me.AlphaGradientPanel7.BackColor = System.Drawing.SystemColors.Control
        Me.AlphaGradientPanel7.Border = True
        Me.AlphaGradientPanel7.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel7.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel7.CornerRadius = 20
        Me.AlphaGradientPanel7.Corners = System.Windows.Forms.Corner.None Or System.Windows.Forms.Corner.TopLeft Or System.Windows.Forms.Corner.TopRight Or System.Windows.Forms.Corner.BottomLeft Or System.Windows.Forms.Corner.BottomRight
        Me.AlphaGradientPanel7.ForeColor = System.Drawing.SystemColors.Control
        Me.AlphaGradientPanel7.Gradient = True
        Me.AlphaGradientPanel7.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel7.GradientOffset = 1.0!
        Me.AlphaGradientPanel7.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel7.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel7.Grayscale = False
        Me.AlphaGradientPanel7.Image = Nothing
        Me.AlphaGradientPanel7.ImageAlpha = 75
        Me.AlphaGradientPanel7.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel7.ImagePosition = System.Windows.Forms.ImagePosition.Center
        Me.AlphaGradientPanel7.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel7.Rounded = True
        Me.AlphaGradientPanel7.Size = New System.Drawing.Size(538, 93)
        Me.AlphaGradientPanel7.Location = New System.Drawing.Point(0, 16)
        Me.AlphaGradientPanel7.Controls.Add(Me.CustomButton1)
        Me.AlphaGradientPanel7.Controls.Add(Me.lblButtonMessageText)
        Me.AlphaGradientPanel7.Name = "AlphaGradientPanel7"
        '
        'lblButtonMessageText
        '
        Me.lblButtonMessageText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblButtonMessageText.BackColor = System.Drawing.SystemColors.Control
        Me.lblButtonMessageText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblButtonMessageText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblButtonMessageText.Location = New System.Drawing.Point(3, 15)
        Me.lblButtonMessageText.Size = New System.Drawing.Size(532, 53)
        Me.lblButtonMessageText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblButtonMessageText.Text = ""
        Me.lblButtonMessageText.Name = "lblButtonMessageText"
        '
        'CustomButton1
        '
        Me.CustomButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.CustomButton1.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton1.Location = New System.Drawing.Point(217, 63)
        Me.CustomButton1.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton1.Size = New System.Drawing.Size(100, 25)
        Me.CustomButton1.Text = "OK"
        Me.CustomButton1.Name = "CustomButton1"
        '
        'Timer_refreshLeft
        '
        Me.Timer_refreshLeft.Interval = 1000
        '
        'Panel_SchichtplanerCheck
        '
        Me.Panel_SchichtplanerCheck.Location = New System.Drawing.Point(652, 29)
        Me.Panel_SchichtplanerCheck.Size = New System.Drawing.Size(373, 331)
        Me.Panel_SchichtplanerCheck.Visible = False
        Me.Panel_SchichtplanerCheck.Controls.Add(Me.Caption6)
        Me.Panel_SchichtplanerCheck.Controls.Add(Me.AlphaGradientPanel8)
        Me.Panel_SchichtplanerCheck.Name = "Panel_SchichtplanerCheck"
        '
        'Caption6
        '
        Me.Caption6.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption6.BackColor = System.Drawing.Color.Transparent
        Me.Caption6.Location = New System.Drawing.Point(148, -1)
        Me.Caption6.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption6.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption6.Size = New System.Drawing.Size(77, 40)
        Me.Caption6.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption6.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption6.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption6.Symbol_text = "»"
        Me.Caption6.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption6.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption6.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption6.Text_text = "Achtung!"
        Me.Caption6.Name = "Caption6"
        '
        'AlphaGradientPanel8
        '
        Me.AlphaGradientPanel8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel8.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel8.Border = True
        Me.AlphaGradientPanel8.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel8.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel8.CornerRadius = 20
        Me.AlphaGradientPanel8.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel8.Gradient = True
        Me.AlphaGradientPanel8.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel8.GradientOffset = 1.0!
        Me.AlphaGradientPanel8.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel8.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel8.Grayscale = False
        Me.AlphaGradientPanel8.Image = Nothing
        Me.AlphaGradientPanel8.ImageAlpha = 75
        Me.AlphaGradientPanel8.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel8.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel8.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel8.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel8.Rounded = True
        Me.AlphaGradientPanel8.Size = New System.Drawing.Size(333, 298)
        Me.AlphaGradientPanel8.Controls.Add(Me.DataGridViewSPW)
        Me.AlphaGradientPanel8.Controls.Add(Me.bt_SchichtplanerCheck_Delete)
        Me.AlphaGradientPanel8.Controls.Add(Me.Label6)
        Me.AlphaGradientPanel8.Controls.Add(Me.bt_SchichtplanerCheck_Keep)
        Me.AlphaGradientPanel8.Controls.Add(Me.Label7)
        Me.AlphaGradientPanel8.Controls.Add(Me.bt_SchichtplanerCheck_Abort)
        Me.AlphaGradientPanel8.Name = "AlphaGradientPanel8"
        '
        'DataGridViewSPW
        '
        Me.DataGridViewSPW.AllowUserToAddRows = False
        Me.DataGridViewSPW.AllowUserToDeleteRows = False
        Me.DataGridViewSPW.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewSPW.Location = New System.Drawing.Point(54, 55)
        Me.DataGridViewSPW.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.DataGridViewSPW.ReadOnly = True
        Me.DataGridViewSPW.RowTemplate.Height = 28
        Me.DataGridViewSPW.Size = New System.Drawing.Size(227, 97)
        Me.DataGridViewSPW.Name = "DataGridViewSPW"
        '
        'bt_SchichtplanerCheck_Delete
        '
        Me.bt_SchichtplanerCheck_Delete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_SchichtplanerCheck_Delete.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_SchichtplanerCheck_Delete.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.bt_SchichtplanerCheck_Delete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_SchichtplanerCheck_Delete.Location = New System.Drawing.Point(55, 183)
        Me.bt_SchichtplanerCheck_Delete.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_SchichtplanerCheck_Delete.Size = New System.Drawing.Size(227, 30)
        Me.bt_SchichtplanerCheck_Delete.Text = "Schichttypen löschen und Fehlzeit buchen?"
        Me.bt_SchichtplanerCheck_Delete.Name = "bt_SchichtplanerCheck_Delete"
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(1, 149)
        Me.Label6.Size = New System.Drawing.Size(329, 34)
        Me.Label6.Text = "Welche Funktion möchten Sie ausführen?"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label6.Name = "Label6"
        '
        'bt_SchichtplanerCheck_Keep
        '
        Me.bt_SchichtplanerCheck_Keep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_SchichtplanerCheck_Keep.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_SchichtplanerCheck_Keep.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.bt_SchichtplanerCheck_Keep.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_SchichtplanerCheck_Keep.Location = New System.Drawing.Point(55, 220)
        Me.bt_SchichtplanerCheck_Keep.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_SchichtplanerCheck_Keep.Size = New System.Drawing.Size(227, 30)
        Me.bt_SchichtplanerCheck_Keep.Text = "Schichttypen beibehalten und Fehlzeit buchen?"
        Me.bt_SchichtplanerCheck_Keep.Name = "bt_SchichtplanerCheck_Keep"
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(1, 18)
        Me.Label7.Size = New System.Drawing.Size(329, 34)
        Me.Label7.Text = "Die Person wurde im Schichtplaner an folgenden Tagen gebucht:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label7.Name = "Label7"
        '
        'bt_SchichtplanerCheck_Abort
        '
        Me.bt_SchichtplanerCheck_Abort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_SchichtplanerCheck_Abort.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.bt_SchichtplanerCheck_Abort.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.bt_SchichtplanerCheck_Abort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_SchichtplanerCheck_Abort.Location = New System.Drawing.Point(115, 257)
        Me.bt_SchichtplanerCheck_Abort.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_SchichtplanerCheck_Abort.Size = New System.Drawing.Size(106, 30)
        Me.bt_SchichtplanerCheck_Abort.Text = "Abbrechen"
        Me.bt_SchichtplanerCheck_Abort.Name = "bt_SchichtplanerCheck_Abort"
        '
        'bt_AntrBeenden
        '
        Me.bt_AntrBeenden.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_AntrBeenden.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_AntrBeenden.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_AntrBeenden.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_AntrBeenden.Size = New System.Drawing.Size(140, 30)
        Me.bt_AntrBeenden.Visible = False
        Me.bt_AntrBeenden.Text = "Antragsplaner beenden"
        Me.bt_AntrBeenden.Size = New System.Drawing.Size(200, 30)
        Me.bt_AntrBeenden.Name = "bt_AntrBeenden"
        '
        'Timer_AntragsPlanerClose
        '
        Me.Timer_AntragsPlanerClose.Interval = 1000
        '
        'Label_RefreshInfo
        '
        Me.Label_RefreshInfo.BackColor = System.Drawing.Color.Transparent
        Me.Label_RefreshInfo.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_RefreshInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label_RefreshInfo.AutoSize = False
        Me.Label_RefreshInfo.Size = New System.Drawing.Size(200, 25)
        Me.Label_RefreshInfo.Visible = False
        Me.Label_RefreshInfo.Text = "Daten werden aktualisiert..."
        Me.Label_RefreshInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Label_RefreshInfo.Size = New System.Drawing.Size(260, 25)
        Me.Label_RefreshInfo.Location = New System.Drawing.Point(10, 10)
        Me.Label_RefreshInfo.Name = "Label_RefreshInfo"
        '
        'PanelDesignOptions
        '
        Me.PanelDesignOptions.Location = New System.Drawing.Point(509, 180)
        Me.PanelDesignOptions.Size = New System.Drawing.Size(373, 331)
        Me.PanelDesignOptions.Visible = False
        Me.PanelDesignOptions.Controls.Add(Me.Caption7)
        Me.PanelDesignOptions.Controls.Add(Me.AlphaGradientPanel9)
        Me.PanelDesignOptions.Controls.Add(Me.Label1)
        Me.PanelDesignOptions.Name = "PanelDesignOptions"
        '
        'Caption7
        '
        Me.Caption7.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption7.BackColor = System.Drawing.Color.Transparent
        Me.Caption7.Location = New System.Drawing.Point(148, -1)
        Me.Caption7.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption7.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption7.Size = New System.Drawing.Size(77, 40)
        Me.Caption7.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption7.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption7.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption7.Symbol_text = "»"
        Me.Caption7.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption7.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption7.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption7.Text_text = "Design"
        Me.Caption7.Name = "Caption7"
        '
        'AlphaGradientPanel9
        '
        Me.AlphaGradientPanel9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel9.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel9.Border = True
        Me.AlphaGradientPanel9.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel9.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel9.CornerRadius = 20
        Me.AlphaGradientPanel9.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel9.Gradient = True
        Me.AlphaGradientPanel9.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel9.GradientOffset = 1.0!
        Me.AlphaGradientPanel9.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel9.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel9.Grayscale = False
        Me.AlphaGradientPanel9.Image = Nothing
        Me.AlphaGradientPanel9.ImageAlpha = 75
        Me.AlphaGradientPanel9.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel9.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel9.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel9.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel9.Rounded = True
        Me.AlphaGradientPanel9.Size = New System.Drawing.Size(333, 298)
        Me.AlphaGradientPanel9.Controls.Add(Me.Label10)
        Me.AlphaGradientPanel9.Controls.Add(Me.Label8)
        Me.AlphaGradientPanel9.Controls.Add(Me.CheckBoxMissingCount)
        Me.AlphaGradientPanel9.Controls.Add(Me.btFarbwahl)
        Me.AlphaGradientPanel9.Controls.Add(Me.Label9)
        Me.AlphaGradientPanel9.Controls.Add(Me.btCloseDesignOptions)
        Me.AlphaGradientPanel9.Name = "AlphaGradientPanel9"
        '
        'btCloseDesignOptions
        '
        Me.btCloseDesignOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCloseDesignOptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btCloseDesignOptions.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.btCloseDesignOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btCloseDesignOptions.Location = New System.Drawing.Point(115, 257)
        Me.btCloseDesignOptions.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btCloseDesignOptions.Size = New System.Drawing.Size(106, 30)
        Me.btCloseDesignOptions.Text = "Schließen"
        Me.btCloseDesignOptions.Name = "btCloseDesignOptions"
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(2, 196)
        Me.Label10.Size = New System.Drawing.Size(329, 1)
        Me.Label10.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label10.Name = "Label10"
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(2, 137)
        Me.Label8.Size = New System.Drawing.Size(329, 1)
        Me.Label8.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label8.Name = "Label8"
        '
        'CheckBoxMissingCount
        '
        Me.CheckBoxMissingCount.AutoSize = True
        Me.CheckBoxMissingCount.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CheckBoxMissingCount.Location = New System.Drawing.Point(18, 158)
        Me.CheckBoxMissingCount.Size = New System.Drawing.Size(300, 24)
        Me.CheckBoxMissingCount.Text = "Anazhl der Fehlenden Personen Anzeigen"
        Me.CheckBoxMissingCount.UseVisualStyleBackColor = True
        Me.CheckBoxMissingCount.Name = "CheckBoxMissingCount"
        '
        'btFarbwahl
        '
        Me.btFarbwahl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFarbwahl.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFarbwahl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFarbwahl.Location = New System.Drawing.Point(105, 92)
        Me.btFarbwahl.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFarbwahl.Size = New System.Drawing.Size(118, 36)
        Me.btFarbwahl.Text = "Farbwahl"
        Me.btFarbwahl.Name = "btFarbwahl"
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(1, 18)
        Me.Label9.Size = New System.Drawing.Size(329, 53)
        Me.Label9.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label9.Name = "Label9"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.AutoSize = False
        Me.Label1.Size = New System.Drawing.Size(200, 25)
        Me.Label1.Text = "Anzeige"
        Me.Label1.Location = New System.Drawing.Point(20, 40)
        Me.Label1.Name = "Label1"
        '
        'Panel_LoadingFehl
        '
        Me.Panel_LoadingFehl.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_LoadingFehl.Size = New System.Drawing.Size(400, 300)
        Me.Panel_LoadingFehl.Visible = False
        Me.Panel_LoadingFehl.BackColor = System.Drawing.Color.Transparent
        Me.Panel_LoadingFehl.Size = New System.Drawing.Size(300, 48)
        Me.Panel_LoadingFehl.Controls.Add(Me.LabelLoadingFehl)
        Me.Panel_LoadingFehl.Controls.Add(Me.PictureBox_LoadingFehl)
        Me.Panel_LoadingFehl.Name = "Panel_LoadingFehl"
        '
        'LabelLoadingFehl
        '
        Me.LabelLoadingFehl.BackColor = System.Drawing.Color.Transparent
        Me.LabelLoadingFehl.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLoadingFehl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelLoadingFehl.AutoSize = False
        Me.LabelLoadingFehl.Size = New System.Drawing.Size(200, 25)
        Me.LabelLoadingFehl.Text = "Salden werden berechnet..."
        Me.LabelLoadingFehl.Location = New System.Drawing.Point(40, 12)
        Me.LabelLoadingFehl.Size = New System.Drawing.Size(260, 25)
        Me.LabelLoadingFehl.Name = "LabelLoadingFehl"
        '
        'PictureBox_LoadingFehl
        '
        Me.PictureBox_LoadingFehl.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_LoadingFehl.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_LoadingFehl.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox_LoadingFehl.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox_LoadingFehl.Location = New System.Drawing.Point(0, 8)
        Me.PictureBox_LoadingFehl.Name = "PictureBox_LoadingFehl"
        '
        'Panel_Login
        '
        Me.Panel_Login.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_Login.Size = New System.Drawing.Size(400, 300)
        Me.Panel_Login.Visible = False
        Me.Panel_Login.Size = New System.Drawing.Size(360, 320)
        Me.Panel_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Login.Controls.Add(Me.PictureBox1)
        Me.Panel_Login.Controls.Add(Me.Label4)
        Me.Panel_Login.Controls.Add(Me.Label2)
        Me.Panel_Login.Controls.Add(Me.tb_username)
        Me.Panel_Login.Controls.Add(Me.Label3)
        Me.Panel_Login.Controls.Add(Me.tb_pw)
        Me.Panel_Login.Controls.Add(Me.bt_login)
        Me.Panel_Login.Controls.Add(Me.bt_showChangePW)
        Me.Panel_Login.Name = "Panel_Login"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.AutoSize = False
        Me.Label3.Size = New System.Drawing.Size(200, 25)
        Me.Label3.Text = "Passwort"
        Me.Label3.Location = New System.Drawing.Point(20, 175)
        Me.Label3.Name = "Label3"
        '
        'tb_pw
        '
        Me.tb_pw.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_pw.Size = New System.Drawing.Size(220, 27)
        Me.tb_pw.Location = New System.Drawing.Point(20, 200)
        Me.tb_pw.Size = New System.Drawing.Size(320, 27)
        Me.tb_pw.UseSystemPasswordChar = True
        Me.tb_pw.Name = "tb_pw"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.AutoSize = False
        Me.Label2.Size = New System.Drawing.Size(200, 25)
        Me.Label2.Text = "Benutzername"
        Me.Label2.Location = New System.Drawing.Point(20, 115)
        Me.Label2.Name = "Label2"
        '
        'tb_username
        '
        Me.tb_username.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_username.Size = New System.Drawing.Size(220, 27)
        Me.tb_username.Location = New System.Drawing.Point(20, 140)
        Me.tb_username.Size = New System.Drawing.Size(320, 27)
        Me.tb_username.Name = "tb_username"
        '
        'bt_login
        '
        Me.bt_login.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_login.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_login.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_login.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_login.Size = New System.Drawing.Size(140, 30)
        Me.bt_login.Text = "Anmelden"
        Me.bt_login.Location = New System.Drawing.Point(20, 250)
        Me.bt_login.Size = New System.Drawing.Size(150, 35)
        Me.bt_login.Name = "bt_login"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.AutoSize = False
        Me.Label4.Size = New System.Drawing.Size(200, 25)
        Me.Label4.Text = "Anmeldung Antragsplaner"
        Me.Label4.Location = New System.Drawing.Point(20, 80)
        Me.Label4.Size = New System.Drawing.Size(320, 25)
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Name = "Label4"
        '
        'PictureBox1
        '
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.Location = New System.Drawing.Point(148, 10)
        Me.PictureBox1.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox1.Name = "PictureBox1"
        '
        'Panel_Blank
        '
        Me.Panel_Blank.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_Blank.Size = New System.Drawing.Size(400, 300)
        Me.Panel_Blank.Visible = False
        Me.Panel_Blank.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_Blank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Blank.Name = "Panel_Blank"
        '
        'Panel_PW
        '
        Me.Panel_PW.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel_PW.Size = New System.Drawing.Size(400, 300)
        Me.Panel_PW.Visible = False
        Me.Panel_PW.Size = New System.Drawing.Size(360, 420)
        Me.Panel_PW.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_PW.Controls.Add(Me.PictureBox2)
        Me.Panel_PW.Controls.Add(Me.Label12)
        Me.Panel_PW.Controls.Add(Me.Label11)
        Me.Panel_PW.Controls.Add(Me.tb_PW_User)
        Me.Panel_PW.Controls.Add(Me.Label5)
        Me.Panel_PW.Controls.Add(Me.tb_PW_PW)
        Me.Panel_PW.Controls.Add(Me.Label14)
        Me.Panel_PW.Controls.Add(Me.tb_PW_new)
        Me.Panel_PW.Controls.Add(Me.Label13)
        Me.Panel_PW.Controls.Add(Me.tb_PW_newConfirm)
        Me.Panel_PW.Controls.Add(Me.bt_changePW)
        Me.Panel_PW.Controls.Add(Me.bt_changePW_Abort)
        Me.Panel_PW.Name = "Panel_PW"
        '
        'PictureBox2
        '
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.Location = New System.Drawing.Point(148, 10)
        Me.PictureBox2.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox2.Name = "PictureBox2"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.AutoSize = False
        Me.Label5.Size = New System.Drawing.Size(200, 25)
        Me.Label5.Text = "Altes Passwort"
        Me.Label5.Location = New System.Drawing.Point(20, 165)
        Me.Label5.Name = "Label5"
        '
        'tb_PW_PW
        '
        Me.tb_PW_PW.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_PW_PW.Size = New System.Drawing.Size(220, 27)
        Me.tb_PW_PW.Location = New System.Drawing.Point(20, 190)
        Me.tb_PW_PW.Size = New System.Drawing.Size(320, 27)
        Me.tb_PW_PW.UseSystemPasswordChar = True
        Me.tb_PW_PW.Name = "tb_PW_PW"
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label11.AutoSize = False
        Me.Label11.Size = New System.Drawing.Size(200, 25)
        Me.Label11.Text = "Benutzername"
        Me.Label11.Location = New System.Drawing.Point(20, 110)
        Me.Label11.Name = "Label11"
        '
        'tb_PW_User
        '
        Me.tb_PW_User.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_PW_User.Size = New System.Drawing.Size(220, 27)
        Me.tb_PW_User.Location = New System.Drawing.Point(20, 135)
        Me.tb_PW_User.Size = New System.Drawing.Size(320, 27)
        Me.tb_PW_User.Name = "tb_PW_User"
        '
        'bt_changePW
        '
        Me.bt_changePW.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_changePW.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_changePW.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_changePW.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_changePW.Size = New System.Drawing.Size(140, 30)
        Me.bt_changePW.Text = "Ändern"
        Me.bt_changePW.Location = New System.Drawing.Point(20, 360)
        Me.bt_changePW.Size = New System.Drawing.Size(150, 35)
        Me.bt_changePW.Name = "bt_changePW"
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label12.AutoSize = False
        Me.Label12.Size = New System.Drawing.Size(200, 25)
        Me.Label12.Text = "Passwort ändern"
        Me.Label12.Location = New System.Drawing.Point(20, 80)
        Me.Label12.Size = New System.Drawing.Size(320, 25)
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Name = "Label12"
        '
        'bt_changePW_Abort
        '
        Me.bt_changePW_Abort.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_changePW_Abort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_changePW_Abort.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_changePW_Abort.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_changePW_Abort.Size = New System.Drawing.Size(140, 30)
        Me.bt_changePW_Abort.Text = "Abbrechen"
        Me.bt_changePW_Abort.Location = New System.Drawing.Point(190, 360)
        Me.bt_changePW_Abort.Size = New System.Drawing.Size(150, 35)
        Me.bt_changePW_Abort.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.bt_changePW_Abort.Name = "bt_changePW_Abort"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label13.AutoSize = False
        Me.Label13.Size = New System.Drawing.Size(200, 25)
        Me.Label13.Text = "Neues Passwort bestätigen"
        Me.Label13.Location = New System.Drawing.Point(20, 275)
        Me.Label13.Size = New System.Drawing.Size(320, 25)
        Me.Label13.Name = "Label13"
        '
        'tb_PW_newConfirm
        '
        Me.tb_PW_newConfirm.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_PW_newConfirm.Size = New System.Drawing.Size(220, 27)
        Me.tb_PW_newConfirm.Location = New System.Drawing.Point(20, 300)
        Me.tb_PW_newConfirm.Size = New System.Drawing.Size(320, 27)
        Me.tb_PW_newConfirm.UseSystemPasswordChar = True
        Me.tb_PW_newConfirm.Name = "tb_PW_newConfirm"
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label14.AutoSize = False
        Me.Label14.Size = New System.Drawing.Size(200, 25)
        Me.Label14.Text = "Neues Passwort"
        Me.Label14.Location = New System.Drawing.Point(20, 220)
        Me.Label14.Name = "Label14"
        '
        'tb_PW_new
        '
        Me.tb_PW_new.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_PW_new.Size = New System.Drawing.Size(220, 27)
        Me.tb_PW_new.Location = New System.Drawing.Point(20, 245)
        Me.tb_PW_new.Size = New System.Drawing.Size(320, 27)
        Me.tb_PW_new.UseSystemPasswordChar = True
        Me.tb_PW_new.Name = "tb_PW_new"
        '
        'bt_showChangePW
        '
        Me.bt_showChangePW.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_showChangePW.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_showChangePW.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_showChangePW.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_showChangePW.Size = New System.Drawing.Size(140, 30)
        Me.bt_showChangePW.Text = "Passwort ändern"
        Me.bt_showChangePW.Location = New System.Drawing.Point(190, 250)
        Me.bt_showChangePW.Size = New System.Drawing.Size(150, 35)
        Me.bt_showChangePW.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.bt_showChangePW.Name = "bt_showChangePW"
        '
        'InfoBlock
        '
        Me.InfoBlock.Size = New System.Drawing.Size(270, 120)
        Me.InfoBlock.Tag = 0
        Me.InfoBlock.Visible = False
        Me.InfoBlock.Label_Text = "Es werden nicht alle Fehlzeiten angezeigt."
        Me.InfoBlock.Button_Text = "Alle anzeigen"
        Me.InfoBlock.Name = "InfoBlock"
        '
        'InfoReload
        '
        Me.InfoReload.Size = New System.Drawing.Size(270, 120)
        Me.InfoReload.Tag = 0
        Me.InfoReload.Visible = False
        Me.InfoReload.Label_Text = "Die Daten wurden geändert."
        Me.InfoReload.Button_Text = "Neu laden"
        Me.InfoReload.Name = "InfoReload"
        '
        'InfoFlex1
        '
        Me.InfoFlex1.Size = New System.Drawing.Size(270, 120)
        Me.InfoFlex1.Tag = 0
        Me.InfoFlex1.Visible = False
        Me.InfoFlex1.Button_Text = "OK"
        Me.InfoFlex1.Name = "InfoFlex1"
        '
        'InfoFlex2
        '
        Me.InfoFlex2.Size = New System.Drawing.Size(270, 120)
        Me.InfoFlex2.Tag = 0
        Me.InfoFlex2.Visible = False
        Me.InfoFlex2.Button_Text = "OK"
        Me.InfoFlex2.Name = "InfoFlex2"
        '
        'InfoFlex3
        '
        Me.InfoFlex3.Size = New System.Drawing.Size(270, 120)
        Me.InfoFlex3.Tag = 0
        Me.InfoFlex3.Visible = False
        Me.InfoFlex3.Button_Text = "OK"
        Me.InfoFlex3.Name = "InfoFlex3"
        '
        'InfoFlex4
        '
        Me.InfoFlex4.Size = New System.Drawing.Size(270, 120)
        Me.InfoFlex4.Tag = 0
        Me.InfoFlex4.Visible = False
        Me.InfoFlex4.Button_Text = "Schließen"
        Me.InfoFlex4.Name = "InfoFlex4"
        Me.SplitContainer.Panel1.Controls.Add(Me.bt_AntrBeenden)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoBlock)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoReload)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoFlex1)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoFlex2)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoFlex3)
        Me.SplitContainer.Panel1.Controls.Add(Me.InfoFlex4)
        Me.SplitContainer.Panel1.Controls.Add(Me.Label_RefreshInfo)
        Me.SplitContainer.Panel1.Controls.Add(Me.lbl_RowHighlight)
        Me.SplitContainer.Panel1.Controls.Add(Me.btBackgroundHighlight)
        Me.SplitContainer.Panel1.Controls.Add(Me.lblBlendeLeft)
        Me.SplitContainer.Panel1.Controls.Add(Me.lblBlendeRight)
        Me.SplitContainer.Panel1.Controls.Add(Me.PB_CollapseOptionals)
        Me.SplitContainer.Panel1.Controls.Add(Me.PB_Logo)
        Me.SplitContainer.Panel1.Controls.Add(Me.lblCover)
        Me.SplitContainer.Panel1.Controls.Add(Me.lblTrenner1)
        Me.SplitContainer.Panel1.Controls.Add(Me.lblTrenner2)
        Me.SplitContainer.Panel1.Controls.Add(Me.gridPlaner)
        Me.SplitContainer.Panel2.Controls.Add(Me.Panel_LoadingFehl)
        Me.SplitContainer.Panel2.Controls.Add(Me.btShowHide)
        Me.SplitContainer.Panel2.Controls.Add(Me.FlowLayoutPanel_Legende)
        Me.SplitContainer.Panel2.Controls.Add(Me.PB_btScrollLeft)
        Me.SplitContainer.Panel2.Controls.Add(Me.PB_btScrollRight)
        Me.SplitContainer.Panel2.Controls.Add(Me.Caption1)
        Me.SplitContainer.Panel2.Controls.Add(Me.Caption2)
        Me.SplitContainer.Panel2.Controls.Add(Me.Caption3)
        Me.SplitContainer.Panel2.Controls.Add(Me.CaptionFort)
        Me.SplitContainer.Panel2.Controls.Add(Me.BorderFort)
        Me.SplitContainer.Panel2.Controls.Add(Me.BorderLeft)
        Me.SplitContainer.Panel2.Controls.Add(Me.BorderCenter)
        Me.SplitContainer.Panel2.Controls.Add(Me.BorderOptions)
        Me.SplitContainer.Panel2.Controls.Add(Me.BorderRight)
        '
        'Personalplaner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1390, 690)
        Me.Controls.Add(Me.PictureBox_WaitIcon)
        Me.Controls.Add(Me.lblProgressFront)
        Me.Controls.Add(Me.lblProgressBack)
        Me.Controls.Add(Me.lblWaitMSG)
        Me.Controls.Add(Me.lblWaitMSG2)
        Me.Controls.Add(Me.Panel_PW)
        Me.Controls.Add(Me.Panel_Login)
        Me.Controls.Add(Me.Panel_Blank)
        Me.Controls.Add(Me.PanelMonth)
        Me.Controls.Add(Me.Panel_EditFehlzeiten)
        Me.Controls.Add(Me.Panel_Export)
        Me.Controls.Add(Me.PanelCol)
        Me.Controls.Add(Me.PanelStellvertreter)
        Me.Controls.Add(Me.Panel_Krankheitstage)
        Me.Controls.Add(Me.Panel_SchichtplanerCheck)
        Me.Controls.Add(Me.PanelDesignOptions)
        Me.Controls.Add(Me.Panel_Message)
        Me.Controls.Add(Me.Panel_ButtonMessage)
        Me.Controls.Add(Me.PanelTransScreen)
        Me.Controls.Add(Me.SplitContainer)
        Me.Name = "Personalplaner"
        Me.Text = "CYNEREN | Personalplaner"
        AddHandler Me.SplitContainer.Panel2.Paint, AddressOf Me.SplitContainer_Panel2_Paint
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        Me.SplitContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
