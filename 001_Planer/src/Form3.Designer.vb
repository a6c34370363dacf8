<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form3
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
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
        Me.ButtonSep = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonOct = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonNov = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonDez = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonYearAhead = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.ButtonYearBack = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btAction = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btSlide = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Caption = New Planer.Caption()
        Me.Panel_EditFehlzeiten = New System.Windows.Forms.Panel()
        Me.Caption_EditFehlzeiten = New Planer.Caption()
        Me.AlphaGradientPanel1 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblTrennerE2 = New System.Windows.Forms.Label()
        Me.lblTrennerE1 = New System.Windows.Forms.Label()
        Me.btEditClose = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btEditRename = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.lblKurzbez = New System.Windows.Forms.Label()
        Me.tbShort = New System.Windows.Forms.TextBox()
        Me.btChangeColor = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btShowColor = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.FlowLayoutPanel_EditFehlzeiten = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel_Fortschreiben = New System.Windows.Forms.Panel()
        Me.CaptionFort = New Planer.Caption()
        Me.BorderFort = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblFort2 = New System.Windows.Forms.Label()
        Me.lblFort1 = New System.Windows.Forms.Label()
        Me.lblFort3 = New System.Windows.Forms.Label()
        Me.tbFortbis = New System.Windows.Forms.TextBox()
        Me.DataGridView_FortschreibenPreview = New System.Windows.Forms.DataGridView()
        Me.btFortCancel = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btFortAccept = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel_Krankheitstage = New System.Windows.Forms.Panel()
        Me.bt_Krankheitstage_Nein = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.bt_Krankheitstage_Ja = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label_Krankheitstage = New System.Windows.Forms.Label()
        Me.Caption_Krankheitstage = New Planer.Caption()
        Me.Panel_Export = New System.Windows.Forms.Panel()
        Me.CaptionExport = New Planer.Caption()
        Me.AlphaGradientPanel2 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblExportMonate = New System.Windows.Forms.Label()
        Me.lblExportTrenner2 = New System.Windows.Forms.Label()
        Me.lblExportTrenner1 = New System.Windows.Forms.Label()
        Me.lblExportQ4 = New System.Windows.Forms.Label()
        Me.lblExportQ3 = New System.Windows.Forms.Label()
        Me.lblExportQ2 = New System.Windows.Forms.Label()
        Me.lblExportQ1 = New System.Windows.Forms.Label()
        Me.lblExportJahr = New System.Windows.Forms.Label()
        Me.lblExportH2 = New System.Windows.Forms.Label()
        Me.lblExportH1 = New System.Windows.Forms.Label()
        Me.lblExportText = New System.Windows.Forms.Label()
        Me.lblExportQuartal = New System.Windows.Forms.Label()
        Me.btExportAbbrechen = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.btExportEX = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToggleSwitch1 = New JCS.ToggleSwitch()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel = New System.Windows.Forms.Panel()
        Me.lblT2 = New System.Windows.Forms.Label()
        Me.lblT1 = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.PanelCol = New System.Windows.Forms.Panel()
        Me.CaptionCol = New Planer.Caption()
        Me.AlphaGradientPanel3 = New System.Windows.Forms.AlphaGradientPanel()
        Me.btColDelete = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblColText = New System.Windows.Forms.Label()
        Me.btColCancel = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.FlowLayoutPanel_Col = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Caption1 = New Planer.Caption()
        Me.AlphaGradientPanel4 = New System.Windows.Forms.AlphaGradientPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Caption2 = New Planer.Caption()
        Me.AlphaGradientPanel5 = New System.Windows.Forms.AlphaGradientPanel()
        Me.CustomButton3 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CustomButton1 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CustomButton2 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Caption3 = New Planer.Caption()
        Me.AlphaGradientPanel6 = New System.Windows.Forms.AlphaGradientPanel()
        Me.DataGridViewSPW = New System.Windows.Forms.DataGridView()
        Me.CustomButton4 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CustomButton5 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CustomButton6 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Caption4 = New Planer.Caption()
        Me.AlphaGradientPanel7 = New System.Windows.Forms.AlphaGradientPanel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CustomButton9 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.CustomButton8 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.CheckBoxMissingCount = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PanelMonth.SuspendLayout()
        Me.BorderMonth.SuspendLayout()
        Me.FlowLayoutPanel_Month.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel_EditFehlzeiten.SuspendLayout()
        Me.AlphaGradientPanel1.SuspendLayout()
        Me.Panel_Fortschreiben.SuspendLayout()
        Me.BorderFort.SuspendLayout()
        CType(Me.DataGridView_FortschreibenPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Krankheitstage.SuspendLayout()
        Me.Panel_Export.SuspendLayout()
        Me.AlphaGradientPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel.SuspendLayout()
        Me.PanelCol.SuspendLayout()
        Me.AlphaGradientPanel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.AlphaGradientPanel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.AlphaGradientPanel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.AlphaGradientPanel6.SuspendLayout()
        CType(Me.DataGridViewSPW, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.AlphaGradientPanel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelMonth
        '
        Me.PanelMonth.Controls.Add(Me.CaptionMonth)
        Me.PanelMonth.Controls.Add(Me.BorderMonth)
        Me.PanelMonth.Location = New System.Drawing.Point(12, 12)
        Me.PanelMonth.Name = "PanelMonth"
        Me.PanelMonth.Size = New System.Drawing.Size(462, 348)
        Me.PanelMonth.TabIndex = 0
        '
        'CaptionMonth
        '
        Me.CaptionMonth.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionMonth.BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Location = New System.Drawing.Point(161, -1)
        Me.CaptionMonth.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionMonth.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionMonth.Name = "CaptionMonth"
        Me.CaptionMonth.Size = New System.Drawing.Size(161, 40)
        Me.CaptionMonth.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionMonth.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionMonth.Symbol_text = "»"
        Me.CaptionMonth.TabIndex = 0
        Me.CaptionMonth.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionMonth.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionMonth.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionMonth.Text_text = "Monat auswählen"
        '
        'BorderMonth
        '
        Me.BorderMonth.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderMonth.BackColor = System.Drawing.Color.Transparent
        Me.BorderMonth.Border = True
        Me.BorderMonth.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderMonth.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderMonth.Controls.Add(Me.FlowLayoutPanel_Month)
        Me.BorderMonth.Controls.Add(Me.ButtonYearAhead)
        Me.BorderMonth.Controls.Add(Me.ButtonYearBack)
        Me.BorderMonth.Controls.Add(Me.lblYear)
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
        Me.BorderMonth.Name = "BorderMonth"
        Me.BorderMonth.Rounded = True
        Me.BorderMonth.Size = New System.Drawing.Size(422, 311)
        Me.BorderMonth.TabIndex = 0
        '
        'FlowLayoutPanel_Month
        '
        Me.FlowLayoutPanel_Month.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJan)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonFeb)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonMar)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonApr)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonMay)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJune)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonJuly)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonAug)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonSep)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonOct)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonNov)
        Me.FlowLayoutPanel_Month.Controls.Add(Me.ButtonDez)
        Me.FlowLayoutPanel_Month.Location = New System.Drawing.Point(16, 74)
        Me.FlowLayoutPanel_Month.Name = "FlowLayoutPanel_Month"
        Me.FlowLayoutPanel_Month.Size = New System.Drawing.Size(385, 225)
        Me.FlowLayoutPanel_Month.TabIndex = 3
        '
        'ButtonJan
        '
        Me.ButtonJan.BackColor = System.Drawing.Color.Silver
        Me.ButtonJan.Location = New System.Drawing.Point(3, 3)
        Me.ButtonJan.Name = "ButtonJan"
        Me.ButtonJan.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJan.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJan.TabIndex = 4
        Me.ButtonJan.Text = "<<"
        '
        'ButtonFeb
        '
        Me.ButtonFeb.BackColor = System.Drawing.Color.Silver
        Me.ButtonFeb.Location = New System.Drawing.Point(129, 3)
        Me.ButtonFeb.Name = "ButtonFeb"
        Me.ButtonFeb.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonFeb.Size = New System.Drawing.Size(120, 50)
        Me.ButtonFeb.TabIndex = 5
        Me.ButtonFeb.Text = "<<"
        '
        'ButtonMar
        '
        Me.ButtonMar.BackColor = System.Drawing.Color.Silver
        Me.ButtonMar.Location = New System.Drawing.Point(255, 3)
        Me.ButtonMar.Name = "ButtonMar"
        Me.ButtonMar.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonMar.Size = New System.Drawing.Size(120, 50)
        Me.ButtonMar.TabIndex = 6
        Me.ButtonMar.Text = "<<"
        '
        'ButtonApr
        '
        Me.ButtonApr.BackColor = System.Drawing.Color.Silver
        Me.ButtonApr.Location = New System.Drawing.Point(3, 59)
        Me.ButtonApr.Name = "ButtonApr"
        Me.ButtonApr.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonApr.Size = New System.Drawing.Size(120, 50)
        Me.ButtonApr.TabIndex = 7
        Me.ButtonApr.Text = "<<"
        '
        'ButtonMay
        '
        Me.ButtonMay.BackColor = System.Drawing.Color.Silver
        Me.ButtonMay.Location = New System.Drawing.Point(129, 59)
        Me.ButtonMay.Name = "ButtonMay"
        Me.ButtonMay.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonMay.Size = New System.Drawing.Size(120, 50)
        Me.ButtonMay.TabIndex = 8
        Me.ButtonMay.Text = "<<"
        '
        'ButtonJune
        '
        Me.ButtonJune.BackColor = System.Drawing.Color.Silver
        Me.ButtonJune.Location = New System.Drawing.Point(255, 59)
        Me.ButtonJune.Name = "ButtonJune"
        Me.ButtonJune.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJune.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJune.TabIndex = 9
        Me.ButtonJune.Text = "<<"
        '
        'ButtonJuly
        '
        Me.ButtonJuly.BackColor = System.Drawing.Color.Silver
        Me.ButtonJuly.Location = New System.Drawing.Point(3, 115)
        Me.ButtonJuly.Name = "ButtonJuly"
        Me.ButtonJuly.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonJuly.Size = New System.Drawing.Size(120, 50)
        Me.ButtonJuly.TabIndex = 10
        Me.ButtonJuly.Text = "<<"
        '
        'ButtonAug
        '
        Me.ButtonAug.BackColor = System.Drawing.Color.Silver
        Me.ButtonAug.Location = New System.Drawing.Point(129, 115)
        Me.ButtonAug.Name = "ButtonAug"
        Me.ButtonAug.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonAug.Size = New System.Drawing.Size(120, 50)
        Me.ButtonAug.TabIndex = 11
        Me.ButtonAug.Text = "<<"
        '
        'ButtonSep
        '
        Me.ButtonSep.BackColor = System.Drawing.Color.Silver
        Me.ButtonSep.Location = New System.Drawing.Point(255, 115)
        Me.ButtonSep.Name = "ButtonSep"
        Me.ButtonSep.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonSep.Size = New System.Drawing.Size(120, 50)
        Me.ButtonSep.TabIndex = 12
        Me.ButtonSep.Text = "<<"
        '
        'ButtonOct
        '
        Me.ButtonOct.BackColor = System.Drawing.Color.Silver
        Me.ButtonOct.Location = New System.Drawing.Point(3, 171)
        Me.ButtonOct.Name = "ButtonOct"
        Me.ButtonOct.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonOct.Size = New System.Drawing.Size(120, 50)
        Me.ButtonOct.TabIndex = 13
        Me.ButtonOct.Text = "<<"
        '
        'ButtonNov
        '
        Me.ButtonNov.BackColor = System.Drawing.Color.Silver
        Me.ButtonNov.Location = New System.Drawing.Point(129, 171)
        Me.ButtonNov.Name = "ButtonNov"
        Me.ButtonNov.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonNov.Size = New System.Drawing.Size(120, 50)
        Me.ButtonNov.TabIndex = 14
        Me.ButtonNov.Text = "<<"
        '
        'ButtonDez
        '
        Me.ButtonDez.BackColor = System.Drawing.Color.Silver
        Me.ButtonDez.Location = New System.Drawing.Point(255, 171)
        Me.ButtonDez.Name = "ButtonDez"
        Me.ButtonDez.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonDez.Size = New System.Drawing.Size(120, 50)
        Me.ButtonDez.TabIndex = 15
        Me.ButtonDez.Text = "<<"
        '
        'ButtonYearAhead
        '
        Me.ButtonYearAhead.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonYearAhead.BackColor = System.Drawing.Color.Silver
        Me.ButtonYearAhead.Location = New System.Drawing.Point(331, 38)
        Me.ButtonYearAhead.Name = "ButtonYearAhead"
        Me.ButtonYearAhead.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonYearAhead.Size = New System.Drawing.Size(75, 23)
        Me.ButtonYearAhead.TabIndex = 2
        Me.ButtonYearAhead.Text = ">>"
        '
        'ButtonYearBack
        '
        Me.ButtonYearBack.BackColor = System.Drawing.Color.Silver
        Me.ButtonYearBack.Location = New System.Drawing.Point(16, 38)
        Me.ButtonYearBack.Name = "ButtonYearBack"
        Me.ButtonYearBack.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.ButtonYearBack.Size = New System.Drawing.Size(75, 23)
        Me.ButtonYearBack.TabIndex = 1
        Me.ButtonYearBack.Text = "<<"
        '
        'lblYear
        '
        Me.lblYear.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblYear.Location = New System.Drawing.Point(97, 38)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(228, 23)
        Me.lblYear.TabIndex = 0
        Me.lblYear.Text = "Jahr"
        Me.lblYear.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.Controls.Add(Me.btAction)
        Me.Panel5.Controls.Add(Me.lblText)
        Me.Panel5.Controls.Add(Me.btSlide)
        Me.Panel5.Controls.Add(Me.Caption)
        Me.Panel5.Location = New System.Drawing.Point(537, -10)
        Me.Panel5.MinimumSize = New System.Drawing.Size(270, 120)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(270, 120)
        Me.Panel5.TabIndex = 1
        '
        'btAction
        '
        Me.btAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAction.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btAction.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btAction.Location = New System.Drawing.Point(66, 90)
        Me.btAction.Name = "btAction"
        Me.btAction.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btAction.Size = New System.Drawing.Size(166, 30)
        Me.btAction.TabIndex = 3
        Me.btAction.Text = "Button"
        '
        'lblText
        '
        Me.lblText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblText.BackColor = System.Drawing.Color.Transparent
        Me.lblText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblText.Location = New System.Drawing.Point(36, 22)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(231, 65)
        Me.lblText.TabIndex = 2
        Me.lblText.Text = "Text"
        '
        'btSlide
        '
        Me.btSlide.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btSlide.Dock = System.Windows.Forms.DockStyle.Left
        Me.btSlide.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btSlide.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btSlide.Location = New System.Drawing.Point(0, 0)
        Me.btSlide.Name = "btSlide"
        Me.btSlide.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btSlide.Size = New System.Drawing.Size(30, 120)
        Me.btSlide.TabIndex = 1
        Me.btSlide.Text = ">"
        '
        'Caption
        '
        Me.Caption.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption.BackColor = System.Drawing.Color.Transparent
        Me.Caption.Location = New System.Drawing.Point(100, -15)
        Me.Caption.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(90, 30)
        Me.Caption.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption.Symbol_text = "»"
        Me.Caption.TabIndex = 0
        Me.Caption.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption.Text_text = "Hinweis"
        '
        'Panel_EditFehlzeiten
        '
        Me.Panel_EditFehlzeiten.Controls.Add(Me.Caption_EditFehlzeiten)
        Me.Panel_EditFehlzeiten.Controls.Add(Me.AlphaGradientPanel1)
        Me.Panel_EditFehlzeiten.Location = New System.Drawing.Point(12, 390)
        Me.Panel_EditFehlzeiten.Name = "Panel_EditFehlzeiten"
        Me.Panel_EditFehlzeiten.Size = New System.Drawing.Size(462, 348)
        Me.Panel_EditFehlzeiten.TabIndex = 3
        '
        'Caption_EditFehlzeiten
        '
        Me.Caption_EditFehlzeiten.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption_EditFehlzeiten.BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Location = New System.Drawing.Point(142, -1)
        Me.Caption_EditFehlzeiten.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption_EditFehlzeiten.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption_EditFehlzeiten.Name = "Caption_EditFehlzeiten"
        Me.Caption_EditFehlzeiten.Size = New System.Drawing.Size(180, 40)
        Me.Caption_EditFehlzeiten.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_EditFehlzeiten.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption_EditFehlzeiten.Symbol_text = "»"
        Me.Caption_EditFehlzeiten.TabIndex = 0
        Me.Caption_EditFehlzeiten.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption_EditFehlzeiten.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_EditFehlzeiten.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption_EditFehlzeiten.Text_text = "Fehlzeiten bearbeiten"
        '
        'AlphaGradientPanel1
        '
        Me.AlphaGradientPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel1.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel1.Border = True
        Me.AlphaGradientPanel1.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel1.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel1.Controls.Add(Me.lblTrennerE2)
        Me.AlphaGradientPanel1.Controls.Add(Me.lblTrennerE1)
        Me.AlphaGradientPanel1.Controls.Add(Me.btEditClose)
        Me.AlphaGradientPanel1.Controls.Add(Me.btEditRename)
        Me.AlphaGradientPanel1.Controls.Add(Me.tbName)
        Me.AlphaGradientPanel1.Controls.Add(Me.lblKurzbez)
        Me.AlphaGradientPanel1.Controls.Add(Me.tbShort)
        Me.AlphaGradientPanel1.Controls.Add(Me.btChangeColor)
        Me.AlphaGradientPanel1.Controls.Add(Me.btShowColor)
        Me.AlphaGradientPanel1.Controls.Add(Me.FlowLayoutPanel_EditFehlzeiten)
        Me.AlphaGradientPanel1.CornerRadius = 20
        Me.AlphaGradientPanel1.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel1.Gradient = True
        Me.AlphaGradientPanel1.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel1.GradientOffset = 1.0!
        Me.AlphaGradientPanel1.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel1.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel1.Grayscale = False
        Me.AlphaGradientPanel1.Image = Nothing
        Me.AlphaGradientPanel1.ImageAlpha = 75
        Me.AlphaGradientPanel1.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel1.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel1.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel1.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel1.Name = "AlphaGradientPanel1"
        Me.AlphaGradientPanel1.Rounded = True
        Me.AlphaGradientPanel1.Size = New System.Drawing.Size(422, 311)
        Me.AlphaGradientPanel1.TabIndex = 0
        '
        'lblTrennerE2
        '
        Me.lblTrennerE2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrennerE2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblTrennerE2.Location = New System.Drawing.Point(188, 250)
        Me.lblTrennerE2.Name = "lblTrennerE2"
        Me.lblTrennerE2.Size = New System.Drawing.Size(215, 2)
        Me.lblTrennerE2.TabIndex = 10
        '
        'lblTrennerE1
        '
        Me.lblTrennerE1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrennerE1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblTrennerE1.Location = New System.Drawing.Point(188, 114)
        Me.lblTrennerE1.Name = "lblTrennerE1"
        Me.lblTrennerE1.Size = New System.Drawing.Size(215, 2)
        Me.lblTrennerE1.TabIndex = 9
        '
        'btEditClose
        '
        Me.btEditClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEditClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btEditClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btEditClose.Location = New System.Drawing.Point(243, 269)
        Me.btEditClose.Name = "btEditClose"
        Me.btEditClose.Size = New System.Drawing.Size(120, 30)
        Me.btEditClose.TabIndex = 8
        Me.btEditClose.Text = "Schließen"
        '
        'btEditRename
        '
        Me.btEditRename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEditRename.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btEditRename.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btEditRename.Location = New System.Drawing.Point(243, 203)
        Me.btEditRename.Name = "btEditRename"
        Me.btEditRename.Size = New System.Drawing.Size(120, 30)
        Me.btEditRename.TabIndex = 7
        Me.btEditRename.Text = "Umbenennen"
        '
        'tbName
        '
        Me.tbName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbName.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbName.Location = New System.Drawing.Point(214, 170)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(178, 27)
        Me.tbName.TabIndex = 6
        '
        'lblKurzbez
        '
        Me.lblKurzbez.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblKurzbez.BackColor = System.Drawing.Color.Transparent
        Me.lblKurzbez.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKurzbez.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblKurzbez.Location = New System.Drawing.Point(210, 137)
        Me.lblKurzbez.Name = "lblKurzbez"
        Me.lblKurzbez.Size = New System.Drawing.Size(126, 20)
        Me.lblKurzbez.TabIndex = 5
        Me.lblKurzbez.Text = "Kurzbezeichnung:"
        '
        'tbShort
        '
        Me.tbShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbShort.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbShort.Location = New System.Drawing.Point(342, 137)
        Me.tbShort.Name = "tbShort"
        Me.tbShort.Size = New System.Drawing.Size(50, 27)
        Me.tbShort.TabIndex = 4
        '
        'btChangeColor
        '
        Me.btChangeColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btChangeColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btChangeColor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btChangeColor.Location = New System.Drawing.Point(243, 62)
        Me.btChangeColor.Name = "btChangeColor"
        Me.btChangeColor.Size = New System.Drawing.Size(120, 30)
        Me.btChangeColor.TabIndex = 2
        Me.btChangeColor.Text = "Farbe Ändern"
        '
        'btShowColor
        '
        Me.btShowColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btShowColor.BackColor = System.Drawing.Color.Maroon
        Me.btShowColor.Location = New System.Drawing.Point(272, 25)
        Me.btShowColor.Margin = New System.Windows.Forms.Padding(0)
        Me.btShowColor.Name = "btShowColor"
        Me.btShowColor.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btShowColor.Size = New System.Drawing.Size(60, 30)
        Me.btShowColor.TabIndex = 1
        '
        'FlowLayoutPanel_EditFehlzeiten
        '
        Me.FlowLayoutPanel_EditFehlzeiten.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel_EditFehlzeiten.Location = New System.Drawing.Point(11, 25)
        Me.FlowLayoutPanel_EditFehlzeiten.Name = "FlowLayoutPanel_EditFehlzeiten"
        Me.FlowLayoutPanel_EditFehlzeiten.Size = New System.Drawing.Size(161, 274)
        Me.FlowLayoutPanel_EditFehlzeiten.TabIndex = 0
        '
        'Panel_Fortschreiben
        '
        Me.Panel_Fortschreiben.Controls.Add(Me.CaptionFort)
        Me.Panel_Fortschreiben.Controls.Add(Me.BorderFort)
        Me.Panel_Fortschreiben.Location = New System.Drawing.Point(496, 491)
        Me.Panel_Fortschreiben.Name = "Panel_Fortschreiben"
        Me.Panel_Fortschreiben.Size = New System.Drawing.Size(462, 348)
        Me.Panel_Fortschreiben.TabIndex = 4
        '
        'CaptionFort
        '
        Me.CaptionFort.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionFort.BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Location = New System.Drawing.Point(169, -2)
        Me.CaptionFort.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionFort.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionFort.Name = "CaptionFort"
        Me.CaptionFort.Size = New System.Drawing.Size(131, 40)
        Me.CaptionFort.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionFort.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionFort.Symbol_text = "»"
        Me.CaptionFort.TabIndex = 0
        Me.CaptionFort.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionFort.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionFort.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionFort.Text_text = "Fortschreiben"
        '
        'BorderFort
        '
        Me.BorderFort.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderFort.BackColor = System.Drawing.Color.Transparent
        Me.BorderFort.Border = True
        Me.BorderFort.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.BorderFort.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.BorderFort.Controls.Add(Me.lblFort2)
        Me.BorderFort.Controls.Add(Me.lblFort1)
        Me.BorderFort.Controls.Add(Me.lblFort3)
        Me.BorderFort.Controls.Add(Me.tbFortbis)
        Me.BorderFort.Controls.Add(Me.DataGridView_FortschreibenPreview)
        Me.BorderFort.Controls.Add(Me.btFortCancel)
        Me.BorderFort.Controls.Add(Me.btFortAccept)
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
        Me.BorderFort.Name = "BorderFort"
        Me.BorderFort.Rounded = True
        Me.BorderFort.Size = New System.Drawing.Size(422, 311)
        Me.BorderFort.TabIndex = 0
        '
        'lblFort2
        '
        Me.lblFort2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort2.BackColor = System.Drawing.Color.Transparent
        Me.lblFort2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort2.Location = New System.Drawing.Point(-3, 114)
        Me.lblFort2.Name = "lblFort2"
        Me.lblFort2.Size = New System.Drawing.Size(422, 48)
        Me.lblFort2.TabIndex = 17
        Me.lblFort2.Text = "Zeitraum angeben, in dem das Muster fortgeschrieben     werden soll:"
        Me.lblFort2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFort1
        '
        Me.lblFort1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort1.BackColor = System.Drawing.Color.Transparent
        Me.lblFort1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort1.Location = New System.Drawing.Point(15, 31)
        Me.lblFort1.Name = "lblFort1"
        Me.lblFort1.Size = New System.Drawing.Size(149, 20)
        Me.lblFort1.TabIndex = 16
        Me.lblFort1.Text = "Ausgewählte Woche:"
        Me.lblFort1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFort3
        '
        Me.lblFort3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFort3.BackColor = System.Drawing.Color.Transparent
        Me.lblFort3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFort3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblFort3.Location = New System.Drawing.Point(30, 180)
        Me.lblFort3.Name = "lblFort3"
        Me.lblFort3.Size = New System.Drawing.Size(126, 20)
        Me.lblFort3.TabIndex = 15
        Me.lblFort3.Text = "Bis"
        Me.lblFort3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbFortbis
        '
        Me.tbFortbis.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.tbFortbis.Location = New System.Drawing.Point(42, 203)
        Me.tbFortbis.Name = "tbFortbis"
        Me.tbFortbis.Size = New System.Drawing.Size(100, 27)
        Me.tbFortbis.TabIndex = 13
        '
        'DataGridView_FortschreibenPreview
        '
        Me.DataGridView_FortschreibenPreview.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_FortschreibenPreview.Location = New System.Drawing.Point(15, 54)
        Me.DataGridView_FortschreibenPreview.Name = "DataGridView_FortschreibenPreview"
        Me.DataGridView_FortschreibenPreview.Size = New System.Drawing.Size(393, 38)
        Me.DataGridView_FortschreibenPreview.TabIndex = 11
        '
        'btFortCancel
        '
        Me.btFortCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFortCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFortCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFortCancel.Location = New System.Drawing.Point(257, 269)
        Me.btFortCancel.Name = "btFortCancel"
        Me.btFortCancel.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFortCancel.Size = New System.Drawing.Size(120, 30)
        Me.btFortCancel.TabIndex = 10
        Me.btFortCancel.Text = "Abbrechen"
        '
        'btFortAccept
        '
        Me.btFortAccept.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btFortAccept.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btFortAccept.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btFortAccept.Location = New System.Drawing.Point(31, 269)
        Me.btFortAccept.Name = "btFortAccept"
        Me.btFortAccept.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btFortAccept.Size = New System.Drawing.Size(120, 30)
        Me.btFortAccept.TabIndex = 9
        Me.btFortAccept.Text = "Fortschreiben"
        '
        'Panel_Krankheitstage
        '
        Me.Panel_Krankheitstage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel_Krankheitstage.Controls.Add(Me.bt_Krankheitstage_Nein)
        Me.Panel_Krankheitstage.Controls.Add(Me.bt_Krankheitstage_Ja)
        Me.Panel_Krankheitstage.Controls.Add(Me.Label_Krankheitstage)
        Me.Panel_Krankheitstage.Controls.Add(Me.Caption_Krankheitstage)
        Me.Panel_Krankheitstage.Location = New System.Drawing.Point(516, 244)
        Me.Panel_Krankheitstage.MinimumSize = New System.Drawing.Size(355, 140)
        Me.Panel_Krankheitstage.Name = "Panel_Krankheitstage"
        Me.Panel_Krankheitstage.Size = New System.Drawing.Size(355, 140)
        Me.Panel_Krankheitstage.TabIndex = 5
        '
        'bt_Krankheitstage_Nein
        '
        Me.bt_Krankheitstage_Nein.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Krankheitstage_Nein.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_Krankheitstage_Nein.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_Krankheitstage_Nein.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_Krankheitstage_Nein.Location = New System.Drawing.Point(184, 83)
        Me.bt_Krankheitstage_Nein.Name = "bt_Krankheitstage_Nein"
        Me.bt_Krankheitstage_Nein.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_Krankheitstage_Nein.Size = New System.Drawing.Size(115, 36)
        Me.bt_Krankheitstage_Nein.TabIndex = 4
        Me.bt_Krankheitstage_Nein.Text = "Nein"
        '
        'bt_Krankheitstage_Ja
        '
        Me.bt_Krankheitstage_Ja.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bt_Krankheitstage_Ja.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bt_Krankheitstage_Ja.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_Krankheitstage_Ja.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_Krankheitstage_Ja.Location = New System.Drawing.Point(52, 84)
        Me.bt_Krankheitstage_Ja.Name = "bt_Krankheitstage_Ja"
        Me.bt_Krankheitstage_Ja.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.bt_Krankheitstage_Ja.Size = New System.Drawing.Size(115, 36)
        Me.bt_Krankheitstage_Ja.TabIndex = 3
        Me.bt_Krankheitstage_Ja.Text = "Ja"
        '
        'Label_Krankheitstage
        '
        Me.Label_Krankheitstage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Krankheitstage.BackColor = System.Drawing.Color.Transparent
        Me.Label_Krankheitstage.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Krankheitstage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label_Krankheitstage.Location = New System.Drawing.Point(0, 30)
        Me.Label_Krankheitstage.Name = "Label_Krankheitstage"
        Me.Label_Krankheitstage.Size = New System.Drawing.Size(355, 51)
        Me.Label_Krankheitstage.TabIndex = 2
        Me.Label_Krankheitstage.Text = "42 Krankheitstage (6Wochen) werden überschritten. Sollen mehr als 42 Krankheitsta" & _
    "ge gebucht werden?"
        Me.Label_Krankheitstage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Caption_Krankheitstage
        '
        Me.Caption_Krankheitstage.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption_Krankheitstage.BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Location = New System.Drawing.Point(127, -11)
        Me.Caption_Krankheitstage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption_Krankheitstage.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption_Krankheitstage.Name = "Caption_Krankheitstage"
        Me.Caption_Krankheitstage.Size = New System.Drawing.Size(93, 38)
        Me.Caption_Krankheitstage.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_Krankheitstage.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption_Krankheitstage.Symbol_text = "»"
        Me.Caption_Krankheitstage.TabIndex = 0
        Me.Caption_Krankheitstage.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption_Krankheitstage.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_Krankheitstage.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption_Krankheitstage.Text_text = "Achtung"
        '
        'Panel_Export
        '
        Me.Panel_Export.Controls.Add(Me.CaptionExport)
        Me.Panel_Export.Controls.Add(Me.AlphaGradientPanel2)
        Me.Panel_Export.Location = New System.Drawing.Point(1062, 98)
        Me.Panel_Export.Name = "Panel_Export"
        Me.Panel_Export.Size = New System.Drawing.Size(460, 348)
        Me.Panel_Export.TabIndex = 6
        '
        'CaptionExport
        '
        Me.CaptionExport.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionExport.BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Location = New System.Drawing.Point(150, -2)
        Me.CaptionExport.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionExport.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionExport.Name = "CaptionExport"
        Me.CaptionExport.Size = New System.Drawing.Size(160, 40)
        Me.CaptionExport.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionExport.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionExport.Symbol_text = "»"
        Me.CaptionExport.TabIndex = 0
        Me.CaptionExport.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionExport.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionExport.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionExport.Text_text = "Planer exportieren"
        '
        'AlphaGradientPanel2
        '
        Me.AlphaGradientPanel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel2.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel2.Border = True
        Me.AlphaGradientPanel2.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel2.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportMonate)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportTrenner2)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportTrenner1)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportQ4)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportQ3)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportQ2)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportQ1)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportJahr)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportH2)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportH1)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportText)
        Me.AlphaGradientPanel2.Controls.Add(Me.lblExportQuartal)
        Me.AlphaGradientPanel2.Controls.Add(Me.btExportAbbrechen)
        Me.AlphaGradientPanel2.Controls.Add(Me.btExportEX)
        Me.AlphaGradientPanel2.CornerRadius = 20
        Me.AlphaGradientPanel2.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel2.Gradient = True
        Me.AlphaGradientPanel2.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel2.GradientOffset = 1.0!
        Me.AlphaGradientPanel2.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel2.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel2.Grayscale = False
        Me.AlphaGradientPanel2.Image = Nothing
        Me.AlphaGradientPanel2.ImageAlpha = 75
        Me.AlphaGradientPanel2.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel2.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel2.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel2.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel2.Name = "AlphaGradientPanel2"
        Me.AlphaGradientPanel2.Rounded = True
        Me.AlphaGradientPanel2.Size = New System.Drawing.Size(420, 311)
        Me.AlphaGradientPanel2.TabIndex = 0
        '
        'lblExportMonate
        '
        Me.lblExportMonate.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportMonate.BackColor = System.Drawing.Color.Transparent
        Me.lblExportMonate.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportMonate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportMonate.Location = New System.Drawing.Point(228, 205)
        Me.lblExportMonate.Name = "lblExportMonate"
        Me.lblExportMonate.Size = New System.Drawing.Size(147, 20)
        Me.lblExportMonate.TabIndex = 27
        Me.lblExportMonate.Text = "Aktuelle Monate"
        Me.lblExportMonate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportTrenner2
        '
        Me.lblExportTrenner2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportTrenner2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportTrenner2.Location = New System.Drawing.Point(30, 190)
        Me.lblExportTrenner2.Name = "lblExportTrenner2"
        Me.lblExportTrenner2.Size = New System.Drawing.Size(360, 1)
        Me.lblExportTrenner2.TabIndex = 26
        '
        'lblExportTrenner1
        '
        Me.lblExportTrenner1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportTrenner1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportTrenner1.Location = New System.Drawing.Point(30, 140)
        Me.lblExportTrenner1.Name = "lblExportTrenner1"
        Me.lblExportTrenner1.Size = New System.Drawing.Size(360, 1)
        Me.lblExportTrenner1.TabIndex = 25
        '
        'lblExportQ4
        '
        Me.lblExportQ4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQ4.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQ4.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQ4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQ4.Location = New System.Drawing.Point(311, 103)
        Me.lblExportQ4.Name = "lblExportQ4"
        Me.lblExportQ4.Size = New System.Drawing.Size(30, 20)
        Me.lblExportQ4.TabIndex = 24
        Me.lblExportQ4.Text = "4"
        Me.lblExportQ4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportQ3
        '
        Me.lblExportQ3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQ3.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQ3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQ3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQ3.Location = New System.Drawing.Point(253, 103)
        Me.lblExportQ3.Name = "lblExportQ3"
        Me.lblExportQ3.Size = New System.Drawing.Size(30, 20)
        Me.lblExportQ3.TabIndex = 23
        Me.lblExportQ3.Text = "3"
        Me.lblExportQ3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportQ2
        '
        Me.lblExportQ2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQ2.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQ2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQ2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQ2.Location = New System.Drawing.Point(198, 103)
        Me.lblExportQ2.Name = "lblExportQ2"
        Me.lblExportQ2.Size = New System.Drawing.Size(30, 20)
        Me.lblExportQ2.TabIndex = 22
        Me.lblExportQ2.Text = "2"
        Me.lblExportQ2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportQ1
        '
        Me.lblExportQ1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQ1.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQ1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQ1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQ1.Location = New System.Drawing.Point(143, 103)
        Me.lblExportQ1.Name = "lblExportQ1"
        Me.lblExportQ1.Size = New System.Drawing.Size(30, 20)
        Me.lblExportQ1.TabIndex = 21
        Me.lblExportQ1.Text = "1"
        Me.lblExportQ1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportJahr
        '
        Me.lblExportJahr.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportJahr.BackColor = System.Drawing.Color.Transparent
        Me.lblExportJahr.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportJahr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportJahr.Location = New System.Drawing.Point(27, 205)
        Me.lblExportJahr.Name = "lblExportJahr"
        Me.lblExportJahr.Size = New System.Drawing.Size(147, 20)
        Me.lblExportJahr.TabIndex = 20
        Me.lblExportJahr.Text = "Gesamtes jahr"
        Me.lblExportJahr.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportH2
        '
        Me.lblExportH2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportH2.BackColor = System.Drawing.Color.Transparent
        Me.lblExportH2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportH2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportH2.Location = New System.Drawing.Point(228, 159)
        Me.lblExportH2.Name = "lblExportH2"
        Me.lblExportH2.Size = New System.Drawing.Size(147, 20)
        Me.lblExportH2.TabIndex = 19
        Me.lblExportH2.Text = "2. Halbjahr"
        Me.lblExportH2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportH1
        '
        Me.lblExportH1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportH1.BackColor = System.Drawing.Color.Transparent
        Me.lblExportH1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportH1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportH1.Location = New System.Drawing.Point(27, 159)
        Me.lblExportH1.Name = "lblExportH1"
        Me.lblExportH1.Size = New System.Drawing.Size(147, 20)
        Me.lblExportH1.TabIndex = 18
        Me.lblExportH1.Text = "1. Halbjahr"
        Me.lblExportH1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportText
        '
        Me.lblExportText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExportText.BackColor = System.Drawing.Color.Transparent
        Me.lblExportText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportText.Location = New System.Drawing.Point(0, 25)
        Me.lblExportText.Name = "lblExportText"
        Me.lblExportText.Size = New System.Drawing.Size(420, 48)
        Me.lblExportText.TabIndex = 17
        Me.lblExportText.Text = "Zeitraum angeben, der Exportiert werden soll"
        Me.lblExportText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExportQuartal
        '
        Me.lblExportQuartal.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblExportQuartal.BackColor = System.Drawing.Color.Transparent
        Me.lblExportQuartal.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportQuartal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExportQuartal.Location = New System.Drawing.Point(27, 103)
        Me.lblExportQuartal.Name = "lblExportQuartal"
        Me.lblExportQuartal.Size = New System.Drawing.Size(147, 20)
        Me.lblExportQuartal.TabIndex = 16
        Me.lblExportQuartal.Text = "Quartal:"
        Me.lblExportQuartal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btExportAbbrechen
        '
        Me.btExportAbbrechen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExportAbbrechen.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btExportAbbrechen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportAbbrechen.Location = New System.Drawing.Point(257, 260)
        Me.btExportAbbrechen.Name = "btExportAbbrechen"
        Me.btExportAbbrechen.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportAbbrechen.Size = New System.Drawing.Size(118, 36)
        Me.btExportAbbrechen.TabIndex = 10
        Me.btExportAbbrechen.Text = "Abbrechen"
        '
        'btExportEX
        '
        Me.btExportEX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExportEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btExportEX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btExportEX.Location = New System.Drawing.Point(31, 260)
        Me.btExportEX.Name = "btExportEX"
        Me.btExportEX.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btExportEX.Size = New System.Drawing.Size(118, 36)
        Me.btExportEX.TabIndex = 9
        Me.btExportEX.Text = "Exportieren"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.ToggleSwitch1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(1115, 880)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(257, 36)
        Me.Panel1.TabIndex = 7
        '
        'ToggleSwitch1
        '
        Me.ToggleSwitch1.Location = New System.Drawing.Point(110, 8)
        Me.ToggleSwitch1.Name = "ToggleSwitch1"
        Me.ToggleSwitch1.OffFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToggleSwitch1.OnFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToggleSwitch1.Size = New System.Drawing.Size(50, 19)
        Me.ToggleSwitch1.TabIndex = 23
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(152, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 36)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "3 Monate"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 36)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Gesamtes jahr"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel
        '
        Me.Panel.Controls.Add(Me.lblT2)
        Me.Panel.Controls.Add(Me.lblT1)
        Me.Panel.Controls.Add(Me.lblDate)
        Me.Panel.Controls.Add(Me.lblCount)
        Me.Panel.Controls.Add(Me.lblName)
        Me.Panel.Location = New System.Drawing.Point(94, 875)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(300, 36)
        Me.Panel.TabIndex = 8
        '
        'lblT2
        '
        Me.lblT2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblT2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblT2.Location = New System.Drawing.Point(211, 0)
        Me.lblT2.Name = "lblT2"
        Me.lblT2.Size = New System.Drawing.Size(1, 36)
        Me.lblT2.TabIndex = 10
        '
        'lblT1
        '
        Me.lblT1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblT1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lblT1.Location = New System.Drawing.Point(164, 0)
        Me.lblT1.Name = "lblT1"
        Me.lblT1.Size = New System.Drawing.Size(1, 36)
        Me.lblT1.TabIndex = 11
        '
        'lblDate
        '
        Me.lblDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDate.BackColor = System.Drawing.Color.Transparent
        Me.lblDate.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(210, 0)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(90, 36)
        Me.lblDate.TabIndex = 8
        Me.lblDate.Text = "Jan, 2014"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCount.BackColor = System.Drawing.Color.Transparent
        Me.lblCount.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCount.Location = New System.Drawing.Point(162, 0)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(50, 36)
        Me.lblCount.TabIndex = 7
        Me.lblCount.Text = "12"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblName
        '
        Me.lblName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblName.Location = New System.Drawing.Point(0, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(164, 36)
        Me.lblName.TabIndex = 6
        Me.lblName.Text = "Max Muster"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelCol
        '
        Me.PanelCol.Controls.Add(Me.CaptionCol)
        Me.PanelCol.Controls.Add(Me.AlphaGradientPanel3)
        Me.PanelCol.Location = New System.Drawing.Point(1040, 491)
        Me.PanelCol.Name = "PanelCol"
        Me.PanelCol.Size = New System.Drawing.Size(432, 331)
        Me.PanelCol.TabIndex = 9
        '
        'CaptionCol
        '
        Me.CaptionCol.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CaptionCol.BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Location = New System.Drawing.Point(127, -1)
        Me.CaptionCol.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CaptionCol.MinimumSize = New System.Drawing.Size(0, 40)
        Me.CaptionCol.Name = "CaptionCol"
        Me.CaptionCol.Size = New System.Drawing.Size(180, 40)
        Me.CaptionCol.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionCol.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CaptionCol.Symbol_text = "»"
        Me.CaptionCol.TabIndex = 0
        Me.CaptionCol.Text_BackColor = System.Drawing.Color.Transparent
        Me.CaptionCol.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionCol.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CaptionCol.Text_text = "Spaltenweise löschen"
        '
        'AlphaGradientPanel3
        '
        Me.AlphaGradientPanel3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel3.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel3.Border = True
        Me.AlphaGradientPanel3.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel3.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel3.Controls.Add(Me.btColDelete)
        Me.AlphaGradientPanel3.Controls.Add(Me.lblColText)
        Me.AlphaGradientPanel3.Controls.Add(Me.btColCancel)
        Me.AlphaGradientPanel3.Controls.Add(Me.FlowLayoutPanel_Col)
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
        Me.AlphaGradientPanel3.Name = "AlphaGradientPanel3"
        Me.AlphaGradientPanel3.Rounded = True
        Me.AlphaGradientPanel3.Size = New System.Drawing.Size(392, 294)
        Me.AlphaGradientPanel3.TabIndex = 0
        '
        'btColDelete
        '
        Me.btColDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btColDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btColDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btColDelete.Location = New System.Drawing.Point(215, 197)
        Me.btColDelete.Name = "btColDelete"
        Me.btColDelete.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btColDelete.Size = New System.Drawing.Size(133, 30)
        Me.btColDelete.TabIndex = 19
        Me.btColDelete.Text = "Löschen"
        '
        'lblColText
        '
        Me.lblColText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColText.BackColor = System.Drawing.Color.Transparent
        Me.lblColText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblColText.Location = New System.Drawing.Point(178, 25)
        Me.lblColText.Name = "lblColText"
        Me.lblColText.Size = New System.Drawing.Size(200, 67)
        Me.lblColText.TabIndex = 18
        Me.lblColText.Text = "Bitte wählen sie die Fehlzeiten aus, die gelöscht werden sollen"
        Me.lblColText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btColCancel
        '
        Me.btColCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btColCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btColCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btColCancel.Location = New System.Drawing.Point(215, 252)
        Me.btColCancel.Name = "btColCancel"
        Me.btColCancel.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btColCancel.Size = New System.Drawing.Size(133, 30)
        Me.btColCancel.TabIndex = 8
        Me.btColCancel.Text = "Abbrechen"
        '
        'FlowLayoutPanel_Col
        '
        Me.FlowLayoutPanel_Col.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel_Col.Location = New System.Drawing.Point(11, 25)
        Me.FlowLayoutPanel_Col.Name = "FlowLayoutPanel_Col"
        Me.FlowLayoutPanel_Col.Size = New System.Drawing.Size(161, 257)
        Me.FlowLayoutPanel_Col.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.Caption1)
        Me.Panel2.Controls.Add(Me.AlphaGradientPanel4)
        Me.Panel2.Location = New System.Drawing.Point(349, 116)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(540, 75)
        Me.Panel2.TabIndex = 49
        Me.Panel2.Visible = False
        '
        'Caption1
        '
        Me.Caption1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption1.BackColor = System.Drawing.Color.Transparent
        Me.Caption1.Location = New System.Drawing.Point(228, -13)
        Me.Caption1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption1.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption1.Name = "Caption1"
        Me.Caption1.Size = New System.Drawing.Size(90, 41)
        Me.Caption1.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption1.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption1.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption1.Symbol_text = "»"
        Me.Caption1.TabIndex = 0
        Me.Caption1.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption1.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption1.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption1.Text_text = "Hinweis"
        '
        'AlphaGradientPanel4
        '
        Me.AlphaGradientPanel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel4.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel4.Border = True
        Me.AlphaGradientPanel4.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel4.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel4.Controls.Add(Me.Label3)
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
        Me.AlphaGradientPanel4.Location = New System.Drawing.Point(3, 10)
        Me.AlphaGradientPanel4.Name = "AlphaGradientPanel4"
        Me.AlphaGradientPanel4.Rounded = True
        Me.AlphaGradientPanel4.Size = New System.Drawing.Size(532, 59)
        Me.AlphaGradientPanel4.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(3, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(526, 34)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tagesbericht wird geöffnet."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Caption2)
        Me.Panel3.Controls.Add(Me.AlphaGradientPanel5)
        Me.Panel3.Location = New System.Drawing.Point(1869, 143)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(373, 331)
        Me.Panel3.TabIndex = 50
        '
        'Caption2
        '
        Me.Caption2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption2.BackColor = System.Drawing.Color.Transparent
        Me.Caption2.Location = New System.Drawing.Point(148, -1)
        Me.Caption2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption2.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption2.Name = "Caption2"
        Me.Caption2.Size = New System.Drawing.Size(77, 40)
        Me.Caption2.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption2.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption2.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption2.Symbol_text = "»"
        Me.Caption2.TabIndex = 0
        Me.Caption2.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption2.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption2.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption2.Text_text = "Achtung!"
        '
        'AlphaGradientPanel5
        '
        Me.AlphaGradientPanel5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel5.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel5.Border = True
        Me.AlphaGradientPanel5.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel5.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel5.Controls.Add(Me.CustomButton3)
        Me.AlphaGradientPanel5.Controls.Add(Me.Label5)
        Me.AlphaGradientPanel5.Controls.Add(Me.CustomButton1)
        Me.AlphaGradientPanel5.Controls.Add(Me.Label4)
        Me.AlphaGradientPanel5.Controls.Add(Me.CustomButton2)
        Me.AlphaGradientPanel5.Controls.Add(Me.FlowLayoutPanel1)
        Me.AlphaGradientPanel5.CornerRadius = 20
        Me.AlphaGradientPanel5.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel5.Gradient = True
        Me.AlphaGradientPanel5.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel5.GradientOffset = 1.0!
        Me.AlphaGradientPanel5.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel5.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel5.Grayscale = False
        Me.AlphaGradientPanel5.Image = Nothing
        Me.AlphaGradientPanel5.ImageAlpha = 75
        Me.AlphaGradientPanel5.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel5.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel5.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel5.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel5.Name = "AlphaGradientPanel5"
        Me.AlphaGradientPanel5.Rounded = True
        Me.AlphaGradientPanel5.Size = New System.Drawing.Size(333, 294)
        Me.AlphaGradientPanel5.TabIndex = 0
        '
        'CustomButton3
        '
        Me.CustomButton3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton3.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CustomButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CustomButton3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton3.Location = New System.Drawing.Point(54, 183)
        Me.CustomButton3.Name = "CustomButton3"
        Me.CustomButton3.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton3.Size = New System.Drawing.Size(225, 30)
        Me.CustomButton3.TabIndex = 21
        Me.CustomButton3.Text = "Schichttypen löschen und Fehlzeit buchen?"
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(1, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(330, 34)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Welche Funktion möchten Sie ausführen?"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton1
        '
        Me.CustomButton1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CustomButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CustomButton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton1.Location = New System.Drawing.Point(54, 220)
        Me.CustomButton1.Name = "CustomButton1"
        Me.CustomButton1.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton1.Size = New System.Drawing.Size(225, 30)
        Me.CustomButton1.TabIndex = 19
        Me.CustomButton1.Text = "Schichttypen beibehalten und Fehlzeit buchen?"
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(1, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(330, 34)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Die Person wurde im Schichtplaner an folgenden Tagen gebucht:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton2
        '
        Me.CustomButton2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.CustomButton2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton2.Location = New System.Drawing.Point(106, 257)
        Me.CustomButton2.Name = "CustomButton2"
        Me.CustomButton2.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton2.Size = New System.Drawing.Size(121, 30)
        Me.CustomButton2.TabIndex = 8
        Me.CustomButton2.Text = "Abbrechen"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(90, 53)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(161, 93)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Caption3)
        Me.Panel4.Controls.Add(Me.AlphaGradientPanel6)
        Me.Panel4.Location = New System.Drawing.Point(652, 29)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(373, 331)
        Me.Panel4.TabIndex = 51
        '
        'Caption3
        '
        Me.Caption3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption3.BackColor = System.Drawing.Color.Transparent
        Me.Caption3.Location = New System.Drawing.Point(148, -1)
        Me.Caption3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption3.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption3.Name = "Caption3"
        Me.Caption3.Size = New System.Drawing.Size(77, 40)
        Me.Caption3.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption3.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption3.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption3.Symbol_text = "»"
        Me.Caption3.TabIndex = 0
        Me.Caption3.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption3.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption3.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption3.Text_text = "Achtung!"
        '
        'AlphaGradientPanel6
        '
        Me.AlphaGradientPanel6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel6.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel6.Border = True
        Me.AlphaGradientPanel6.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel6.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel6.Controls.Add(Me.DataGridViewSPW)
        Me.AlphaGradientPanel6.Controls.Add(Me.CustomButton4)
        Me.AlphaGradientPanel6.Controls.Add(Me.Label6)
        Me.AlphaGradientPanel6.Controls.Add(Me.CustomButton5)
        Me.AlphaGradientPanel6.Controls.Add(Me.Label7)
        Me.AlphaGradientPanel6.Controls.Add(Me.CustomButton6)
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
        Me.AlphaGradientPanel6.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel6.Name = "AlphaGradientPanel6"
        Me.AlphaGradientPanel6.Rounded = True
        Me.AlphaGradientPanel6.Size = New System.Drawing.Size(333, 298)
        Me.AlphaGradientPanel6.TabIndex = 0
        '
        'DataGridViewSPW
        '
        Me.DataGridViewSPW.AllowUserToAddRows = False
        Me.DataGridViewSPW.AllowUserToDeleteRows = False
        Me.DataGridViewSPW.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewSPW.Location = New System.Drawing.Point(54, 55)
        Me.DataGridViewSPW.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.DataGridViewSPW.Name = "DataGridViewSPW"
        Me.DataGridViewSPW.ReadOnly = True
        Me.DataGridViewSPW.RowTemplate.Height = 28
        Me.DataGridViewSPW.Size = New System.Drawing.Size(227, 97)
        Me.DataGridViewSPW.TabIndex = 22
        '
        'CustomButton4
        '
        Me.CustomButton4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton4.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CustomButton4.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton4.Location = New System.Drawing.Point(55, 183)
        Me.CustomButton4.Name = "CustomButton4"
        Me.CustomButton4.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton4.Size = New System.Drawing.Size(227, 30)
        Me.CustomButton4.TabIndex = 21
        Me.CustomButton4.Text = "Schichttypen löschen und Fehlzeit buchen?"
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(1, 149)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(329, 34)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Welche Funktion möchten Sie ausführen?"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton5
        '
        Me.CustomButton5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton5.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CustomButton5.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton5.Location = New System.Drawing.Point(55, 220)
        Me.CustomButton5.Name = "CustomButton5"
        Me.CustomButton5.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton5.Size = New System.Drawing.Size(227, 30)
        Me.CustomButton5.TabIndex = 19
        Me.CustomButton5.Text = "Schichttypen beibehalten und Fehlzeit buchen?"
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(1, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(329, 34)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Die Person wurde im Schichtplaner an folgenden Tagen gebucht:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton6
        '
        Me.CustomButton6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton6.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.CustomButton6.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton6.Location = New System.Drawing.Point(115, 257)
        Me.CustomButton6.Name = "CustomButton6"
        Me.CustomButton6.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton6.Size = New System.Drawing.Size(106, 30)
        Me.CustomButton6.TabIndex = 8
        Me.CustomButton6.Text = "Abbrechen"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Caption4)
        Me.Panel6.Controls.Add(Me.AlphaGradientPanel7)
        Me.Panel6.Location = New System.Drawing.Point(509, 180)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(373, 331)
        Me.Panel6.TabIndex = 52
        '
        'Caption4
        '
        Me.Caption4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption4.BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Location = New System.Drawing.Point(148, -1)
        Me.Caption4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Caption4.MinimumSize = New System.Drawing.Size(0, 40)
        Me.Caption4.Name = "Caption4"
        Me.Caption4.Size = New System.Drawing.Size(77, 40)
        Me.Caption4.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Symbol_font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption4.Symbol_text = "»"
        Me.Caption4.TabIndex = 0
        Me.Caption4.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption4.Text_text = "Design"
        '
        'AlphaGradientPanel7
        '
        Me.AlphaGradientPanel7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlphaGradientPanel7.BackColor = System.Drawing.Color.Transparent
        Me.AlphaGradientPanel7.Border = True
        Me.AlphaGradientPanel7.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel7.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel7.Controls.Add(Me.Label10)
        Me.AlphaGradientPanel7.Controls.Add(Me.Label8)
        Me.AlphaGradientPanel7.Controls.Add(Me.CheckBoxMissingCount)
        Me.AlphaGradientPanel7.Controls.Add(Me.CustomButton8)
        Me.AlphaGradientPanel7.Controls.Add(Me.Label9)
        Me.AlphaGradientPanel7.Controls.Add(Me.CustomButton9)
        Me.AlphaGradientPanel7.CornerRadius = 20
        Me.AlphaGradientPanel7.Corners = CType(15, System.Windows.Forms.Corner)
        Me.AlphaGradientPanel7.Gradient = True
        Me.AlphaGradientPanel7.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel7.GradientOffset = 1.0!
        Me.AlphaGradientPanel7.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel7.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel7.Grayscale = False
        Me.AlphaGradientPanel7.Image = Nothing
        Me.AlphaGradientPanel7.ImageAlpha = 75
        Me.AlphaGradientPanel7.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel7.ImagePosition = CType(4, System.Windows.Forms.ImagePosition)
        Me.AlphaGradientPanel7.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel7.Location = New System.Drawing.Point(20, 20)
        Me.AlphaGradientPanel7.Name = "AlphaGradientPanel7"
        Me.AlphaGradientPanel7.Rounded = True
        Me.AlphaGradientPanel7.Size = New System.Drawing.Size(333, 298)
        Me.AlphaGradientPanel7.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(1, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(329, 53)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton9
        '
        Me.CustomButton9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton9.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.CustomButton9.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton9.Location = New System.Drawing.Point(115, 257)
        Me.CustomButton9.Name = "CustomButton9"
        Me.CustomButton9.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton9.Size = New System.Drawing.Size(106, 30)
        Me.CustomButton9.TabIndex = 8
        Me.CustomButton9.Text = "Schließen"
        '
        'CustomButton8
        '
        Me.CustomButton8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomButton8.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CustomButton8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CustomButton8.Location = New System.Drawing.Point(105, 92)
        Me.CustomButton8.Name = "CustomButton8"
        Me.CustomButton8.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton8.Size = New System.Drawing.Size(118, 36)
        Me.CustomButton8.TabIndex = 22
        Me.CustomButton8.Text = "Farbwahl"
        '
        'CheckBoxMissingCount
        '
        Me.CheckBoxMissingCount.AutoSize = True
        Me.CheckBoxMissingCount.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CheckBoxMissingCount.Location = New System.Drawing.Point(18, 158)
        Me.CheckBoxMissingCount.Name = "CheckBoxMissingCount"
        Me.CheckBoxMissingCount.Size = New System.Drawing.Size(300, 24)
        Me.CheckBoxMissingCount.TabIndex = 24
        Me.CheckBoxMissingCount.Text = "Anazhl der Fehlenden Personen Anzeigen"
        Me.CheckBoxMissingCount.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(2, 137)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(329, 1)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(2, 196)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(329, 1)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Optionen bearbeiten, die das Aussehen des Planers beeinflussen"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1390, 690)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.PanelCol)
        Me.Controls.Add(Me.Panel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel_Export)
        Me.Controls.Add(Me.Panel_Krankheitstage)
        Me.Controls.Add(Me.Panel_Fortschreiben)
        Me.Controls.Add(Me.Panel_EditFehlzeiten)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.PanelMonth)
        Me.Name = "Form3"
        Me.Text = "Form3"
        Me.PanelMonth.ResumeLayout(False)
        Me.BorderMonth.ResumeLayout(False)
        Me.FlowLayoutPanel_Month.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel_EditFehlzeiten.ResumeLayout(False)
        Me.AlphaGradientPanel1.ResumeLayout(False)
        Me.AlphaGradientPanel1.PerformLayout()
        Me.Panel_Fortschreiben.ResumeLayout(False)
        Me.BorderFort.ResumeLayout(False)
        Me.BorderFort.PerformLayout()
        CType(Me.DataGridView_FortschreibenPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Krankheitstage.ResumeLayout(False)
        Me.Panel_Export.ResumeLayout(False)
        Me.AlphaGradientPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel.ResumeLayout(False)
        Me.PanelCol.ResumeLayout(False)
        Me.AlphaGradientPanel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.AlphaGradientPanel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.AlphaGradientPanel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.AlphaGradientPanel6.ResumeLayout(False)
        CType(Me.DataGridViewSPW, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.AlphaGradientPanel7.ResumeLayout(False)
        Me.AlphaGradientPanel7.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelMonth As Panel
    Friend WithEvents BorderMonth As AlphaGradientPanel
    Friend WithEvents CaptionMonth As Caption
    Friend WithEvents FlowLayoutPanel_Month As FlowLayoutPanel
    Friend WithEvents ButtonJan As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonFeb As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonMar As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonApr As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonMay As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonJune As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonJuly As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonAug As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonSep As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonOct As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonNov As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonDez As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonYearAhead As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents ButtonYearBack As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents lblYear As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents btAction As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents lblText As Label
    Friend WithEvents btSlide As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Caption As Caption
    Friend WithEvents Panel_EditFehlzeiten As Panel
    Friend WithEvents Caption_EditFehlzeiten As Caption
    Friend WithEvents AlphaGradientPanel1 As AlphaGradientPanel
    Friend WithEvents btShowColor As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents FlowLayoutPanel_EditFehlzeiten As FlowLayoutPanel
    Friend WithEvents btChangeColor As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents btEditClose As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents btEditRename As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents tbName As TextBox
    Friend WithEvents lblKurzbez As Label
    Friend WithEvents tbShort As TextBox
    Friend WithEvents lblTrennerE2 As Label
    Friend WithEvents lblTrennerE1 As Label
    Friend WithEvents Panel_Fortschreiben As Panel
    Friend WithEvents CaptionFort As Caption
    Friend WithEvents BorderFort As AlphaGradientPanel
    Friend WithEvents lblFort2 As Label
    Friend WithEvents lblFort1 As Label
    Friend WithEvents lblFort3 As Label
    Friend WithEvents tbFortbis As TextBox
    Friend WithEvents DataGridView_FortschreibenPreview As DataGridView
    Friend WithEvents btFortCancel As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents btFortAccept As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Panel_Krankheitstage As Panel
    Friend WithEvents bt_Krankheitstage_Nein As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents bt_Krankheitstage_Ja As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label_Krankheitstage As Label
    Friend WithEvents Caption_Krankheitstage As Caption
    Friend WithEvents Panel_Export As Panel
    Friend WithEvents CaptionExport As Caption
    Friend WithEvents AlphaGradientPanel2 As AlphaGradientPanel
    Friend WithEvents lblExportMonate As Label
    Friend WithEvents lblExportTrenner2 As Label
    Friend WithEvents lblExportTrenner1 As Label
    Friend WithEvents lblExportQ4 As Label
    Friend WithEvents lblExportQ3 As Label
    Friend WithEvents lblExportQ2 As Label
    Friend WithEvents lblExportQ1 As Label
    Friend WithEvents lblExportJahr As Label
    Friend WithEvents lblExportH2 As Label
    Friend WithEvents lblExportH1 As Label
    Friend WithEvents lblExportText As Label
    Friend WithEvents lblExportQuartal As Label
    Friend WithEvents btExportAbbrechen As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents btExportEX As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ToggleSwitch1 As JCS.ToggleSwitch
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel As Panel
    Friend WithEvents lblDate As Label
    Friend WithEvents lblCount As Label
    Friend WithEvents lblName As Label
    Friend WithEvents lblT2 As Label
    Friend WithEvents lblT1 As Label
    Friend WithEvents PanelCol As Panel
    Friend WithEvents CaptionCol As Caption
    Friend WithEvents AlphaGradientPanel3 As AlphaGradientPanel
    Friend WithEvents btColDelete As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents lblColText As Label
    Friend WithEvents btColCancel As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents FlowLayoutPanel_Col As FlowLayoutPanel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Caption1 As Caption
    Friend WithEvents AlphaGradientPanel4 As AlphaGradientPanel
    Friend WithEvents Label3 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Caption2 As Caption
    Friend WithEvents AlphaGradientPanel5 As AlphaGradientPanel
    Friend WithEvents CustomButton3 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label5 As Label
    Friend WithEvents CustomButton1 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label4 As Label
    Friend WithEvents CustomButton2 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Caption3 As Caption
    Friend WithEvents AlphaGradientPanel6 As AlphaGradientPanel
    Friend WithEvents CustomButton4 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label6 As Label
    Friend WithEvents CustomButton5 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label7 As Label
    Friend WithEvents CustomButton6 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents DataGridViewSPW As DataGridView
    Friend WithEvents Panel6 As Panel
    Friend WithEvents Caption4 As Caption
    Friend WithEvents AlphaGradientPanel7 As AlphaGradientPanel
    Friend WithEvents Label9 As Label
    Friend WithEvents CustomButton9 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Label10 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents CheckBoxMissingCount As CheckBox
    Friend WithEvents CustomButton8 As Dotnetrix.Samples.VB.CustomButton
End Class
