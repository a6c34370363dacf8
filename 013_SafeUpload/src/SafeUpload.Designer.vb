<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SafeUpload
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SafeUpload))
        Me.grpLog = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbGrund = New System.Windows.Forms.TextBox()
        Me.grpboxWeitereDateien = New System.Windows.Forms.GroupBox()
        Me.btnAuswahlLoeschen = New System.Windows.Forms.Button()
        Me.btnDateienHinzufuegen = New System.Windows.Forms.Button()
        Me.lvwDateien = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnDateienUebertragen = New System.Windows.Forms.Button()
        Me.Panel_Options = New System.Windows.Forms.Panel()
        Me.Panel_SQLOptionen = New System.Windows.Forms.Panel()
        Me.lbl_MSG3 = New System.Windows.Forms.Label()
        Me.TB_SQLPW = New System.Windows.Forms.TextBox()
        Me.lbl_PW = New System.Windows.Forms.Label()
        Me.lbl_MSG2 = New System.Windows.Forms.Label()
        Me.lbl_MSG1 = New System.Windows.Forms.Label()
        Me.TB_SQL = New System.Windows.Forms.TextBox()
        Me.TB_DB = New System.Windows.Forms.TextBox()
        Me.TB_Path = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnSQL = New System.Windows.Forms.Button()
        Me.btnFTP = New System.Windows.Forms.Button()
        Me.tb_ProxyPW = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tb_ProxyUser = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cb_Proxy = New System.Windows.Forms.ComboBox()
        Me.tb_ProxyServer = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cb_Protocol = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Panel_Border = New System.Windows.Forms.Panel()
        Me.lbl_MSG4 = New System.Windows.Forms.Label()
        Me.bt_CheckPath = New System.Windows.Forms.Button()
        Me.bt_checkSQL = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.ToolTipGeneral = New System.Windows.Forms.ToolTip(Me.components)
        Me.btInstuctions = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.Timer_Time = New System.Windows.Forms.Timer(Me.components)
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.Timer_ResetMsg = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_Upload = New System.Windows.Forms.Panel()
        Me.lblSpecial1 = New System.Windows.Forms.Label()
        Me.lblSpecial2 = New System.Windows.Forms.Label()
        Me.lblSpecial4 = New System.Windows.Forms.Label()
        Me.lblSpecial3 = New System.Windows.Forms.Label()
        Me.btnStartOver = New System.Windows.Forms.Button()
        Me.lblTrenner = New System.Windows.Forms.Label()
        Me.tbAdmin = New System.Windows.Forms.TextBox()
        Me.lblDecrypt = New System.Windows.Forms.Label()
        Me.Timer_ResetTests = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Abort = New System.Windows.Forms.Timer(Me.components)
        Me.lblEncryptInfo = New System.Windows.Forms.Label()
        Me.BT_makeBackup = New System.Windows.Forms.Button()
        Me.Timer_ResetPathTest = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_ResetSQLTest = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_ResetMessages = New System.Windows.Forms.Timer(Me.components)
        Me.grpLog.SuspendLayout()
        Me.grpboxWeitereDateien.SuspendLayout()
        Me.Panel_Options.SuspendLayout()
        Me.Panel_SQLOptionen.SuspendLayout()
        Me.Panel_Border.SuspendLayout()
        Me.Panel_Upload.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLog
        '
        Me.grpLog.BackColor = System.Drawing.Color.Transparent
        Me.grpLog.Controls.Add(Me.Label3)
        Me.grpLog.Controls.Add(Me.lblDate)
        Me.grpLog.Controls.Add(Me.Label2)
        Me.grpLog.Controls.Add(Me.tbName)
        Me.grpLog.Controls.Add(Me.Label1)
        Me.grpLog.Controls.Add(Me.tbGrund)
        Me.grpLog.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.grpLog.Location = New System.Drawing.Point(24, 30)
        Me.grpLog.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpLog.Name = "grpLog"
        Me.grpLog.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpLog.Size = New System.Drawing.Size(343, 246)
        Me.grpLog.TabIndex = 1
        Me.grpLog.TabStop = False
        Me.grpLog.Text = "Log"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 30)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Datum:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(74, 27)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(167, 30)
        Me.lblDate.TabIndex = 4
        Me.lblDate.Text = "Datum"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(115, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(13, 91)
        Me.tbName.Multiline = True
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(317, 26)
        Me.tbName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Grund:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbGrund
        '
        Me.tbGrund.Location = New System.Drawing.Point(13, 155)
        Me.tbGrund.Multiline = True
        Me.tbGrund.Name = "tbGrund"
        Me.tbGrund.Size = New System.Drawing.Size(317, 68)
        Me.tbGrund.TabIndex = 1
        '
        'grpboxWeitereDateien
        '
        Me.grpboxWeitereDateien.BackColor = System.Drawing.Color.Transparent
        Me.grpboxWeitereDateien.Controls.Add(Me.btnAuswahlLoeschen)
        Me.grpboxWeitereDateien.Controls.Add(Me.btnDateienHinzufuegen)
        Me.grpboxWeitereDateien.Controls.Add(Me.lvwDateien)
        Me.grpboxWeitereDateien.Location = New System.Drawing.Point(24, 314)
        Me.grpboxWeitereDateien.Name = "grpboxWeitereDateien"
        Me.grpboxWeitereDateien.Size = New System.Drawing.Size(343, 203)
        Me.grpboxWeitereDateien.TabIndex = 2
        Me.grpboxWeitereDateien.TabStop = False
        Me.grpboxWeitereDateien.Text = "Daten"
        '
        'btnAuswahlLoeschen
        '
        Me.btnAuswahlLoeschen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAuswahlLoeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAuswahlLoeschen.Location = New System.Drawing.Point(176, 146)
        Me.btnAuswahlLoeschen.Name = "btnAuswahlLoeschen"
        Me.btnAuswahlLoeschen.Size = New System.Drawing.Size(95, 35)
        Me.btnAuswahlLoeschen.TabIndex = 2
        Me.btnAuswahlLoeschen.Text = "Entfernen"
        Me.btnAuswahlLoeschen.UseVisualStyleBackColor = True
        '
        'btnDateienHinzufuegen
        '
        Me.btnDateienHinzufuegen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDateienHinzufuegen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDateienHinzufuegen.Location = New System.Drawing.Point(65, 146)
        Me.btnDateienHinzufuegen.Name = "btnDateienHinzufuegen"
        Me.btnDateienHinzufuegen.Size = New System.Drawing.Size(95, 35)
        Me.btnDateienHinzufuegen.TabIndex = 1
        Me.btnDateienHinzufuegen.Text = "Hinzufügen"
        Me.btnDateienHinzufuegen.UseVisualStyleBackColor = True
        '
        'lvwDateien
        '
        Me.lvwDateien.AllowDrop = True
        Me.lvwDateien.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwDateien.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwDateien.HideSelection = False
        Me.lvwDateien.Location = New System.Drawing.Point(13, 19)
        Me.lvwDateien.Name = "lvwDateien"
        Me.lvwDateien.ShowItemToolTips = True
        Me.lvwDateien.Size = New System.Drawing.Size(317, 120)
        Me.lvwDateien.TabIndex = 0
        Me.lvwDateien.UseCompatibleStateImageBehavior = False
        Me.lvwDateien.View = System.Windows.Forms.View.List
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Dateien zum Hochladen"
        Me.ColumnHeader1.Width = 376
        '
        'btnDateienUebertragen
        '
        Me.btnDateienUebertragen.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.btnDateienUebertragen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDateienUebertragen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnDateienUebertragen.Location = New System.Drawing.Point(207, 530)
        Me.btnDateienUebertragen.Name = "btnDateienUebertragen"
        Me.btnDateienUebertragen.Size = New System.Drawing.Size(160, 35)
        Me.btnDateienUebertragen.TabIndex = 0
        Me.btnDateienUebertragen.Text = "Hochladen"
        Me.btnDateienUebertragen.UseVisualStyleBackColor = False
        '
        'Panel_Options
        '
        Me.Panel_Options.Controls.Add(Me.Panel_SQLOptionen)
        Me.Panel_Options.Controls.Add(Me.btnSQL)
        Me.Panel_Options.Controls.Add(Me.btnFTP)
        Me.Panel_Options.Controls.Add(Me.tb_ProxyPW)
        Me.Panel_Options.Controls.Add(Me.Label5)
        Me.Panel_Options.Controls.Add(Me.tb_ProxyUser)
        Me.Panel_Options.Controls.Add(Me.Label4)
        Me.Panel_Options.Controls.Add(Me.cb_Proxy)
        Me.Panel_Options.Controls.Add(Me.tb_ProxyServer)
        Me.Panel_Options.Controls.Add(Me.Label7)
        Me.Panel_Options.Controls.Add(Me.Label8)
        Me.Panel_Options.Controls.Add(Me.cb_Protocol)
        Me.Panel_Options.Controls.Add(Me.Label34)
        Me.Panel_Options.Controls.Add(Me.Panel_Border)
        Me.Panel_Options.Location = New System.Drawing.Point(1, 5)
        Me.Panel_Options.Name = "Panel_Options"
        Me.Panel_Options.Size = New System.Drawing.Size(1, 1)
        Me.Panel_Options.TabIndex = 3
        Me.Panel_Options.Visible = False
        '
        'Panel_SQLOptionen
        '
        Me.Panel_SQLOptionen.Controls.Add(Me.lbl_MSG3)
        Me.Panel_SQLOptionen.Controls.Add(Me.TB_SQLPW)
        Me.Panel_SQLOptionen.Controls.Add(Me.lbl_PW)
        Me.Panel_SQLOptionen.Controls.Add(Me.lbl_MSG2)
        Me.Panel_SQLOptionen.Controls.Add(Me.lbl_MSG1)
        Me.Panel_SQLOptionen.Controls.Add(Me.TB_SQL)
        Me.Panel_SQLOptionen.Controls.Add(Me.TB_DB)
        Me.Panel_SQLOptionen.Controls.Add(Me.TB_Path)
        Me.Panel_SQLOptionen.Controls.Add(Me.Label10)
        Me.Panel_SQLOptionen.Controls.Add(Me.Label11)
        Me.Panel_SQLOptionen.Controls.Add(Me.Label12)
        Me.Panel_SQLOptionen.Location = New System.Drawing.Point(35, 74)
        Me.Panel_SQLOptionen.Name = "Panel_SQLOptionen"
        Me.Panel_SQLOptionen.Size = New System.Drawing.Size(1, 1)
        Me.Panel_SQLOptionen.TabIndex = 16
        Me.Panel_SQLOptionen.Visible = False
        '
        'lbl_MSG3
        '
        Me.lbl_MSG3.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lbl_MSG3.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lbl_MSG3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lbl_MSG3.Location = New System.Drawing.Point(1, 358)
        Me.lbl_MSG3.Name = "lbl_MSG3"
        Me.lbl_MSG3.Size = New System.Drawing.Size(317, 30)
        Me.lbl_MSG3.TabIndex = 15
        Me.lbl_MSG3.Text = "Message"
        Me.lbl_MSG3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_MSG3.Visible = False
        '
        'TB_SQLPW
        '
        Me.TB_SQLPW.Location = New System.Drawing.Point(1, 225)
        Me.TB_SQLPW.Name = "TB_SQLPW"
        Me.TB_SQLPW.Size = New System.Drawing.Size(317, 26)
        Me.TB_SQLPW.TabIndex = 16
        Me.TB_SQLPW.UseSystemPasswordChar = True
        Me.TB_SQLPW.Visible = False
        '
        'lbl_PW
        '
        Me.lbl_PW.Location = New System.Drawing.Point(0, 202)
        Me.lbl_PW.Name = "lbl_PW"
        Me.lbl_PW.Size = New System.Drawing.Size(115, 20)
        Me.lbl_PW.TabIndex = 17
        Me.lbl_PW.Text = "Passwort"
        Me.lbl_PW.Visible = False
        '
        'lbl_MSG2
        '
        Me.lbl_MSG2.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lbl_MSG2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lbl_MSG2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lbl_MSG2.Location = New System.Drawing.Point(1, 306)
        Me.lbl_MSG2.Name = "lbl_MSG2"
        Me.lbl_MSG2.Size = New System.Drawing.Size(317, 30)
        Me.lbl_MSG2.TabIndex = 14
        Me.lbl_MSG2.Text = "Message"
        Me.lbl_MSG2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_MSG2.Visible = False
        '
        'lbl_MSG1
        '
        Me.lbl_MSG1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lbl_MSG1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lbl_MSG1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lbl_MSG1.Location = New System.Drawing.Point(1, 254)
        Me.lbl_MSG1.Name = "lbl_MSG1"
        Me.lbl_MSG1.Size = New System.Drawing.Size(317, 30)
        Me.lbl_MSG1.TabIndex = 13
        Me.lbl_MSG1.Text = "Message"
        Me.lbl_MSG1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_MSG1.Visible = False
        '
        'TB_SQL
        '
        Me.TB_SQL.Location = New System.Drawing.Point(1, 34)
        Me.TB_SQL.Name = "TB_SQL"
        Me.TB_SQL.Size = New System.Drawing.Size(317, 26)
        Me.TB_SQL.TabIndex = 1
        Me.ToolTipGeneral.SetToolTip(Me.TB_SQL, "'Adresse:Port' des Proxyservers.")
        '
        'TB_DB
        '
        Me.TB_DB.Location = New System.Drawing.Point(1, 98)
        Me.TB_DB.Name = "TB_DB"
        Me.TB_DB.Size = New System.Drawing.Size(317, 26)
        Me.TB_DB.TabIndex = 2
        Me.ToolTipGeneral.SetToolTip(Me.TB_DB, "'Adresse:Port' des Proxyservers.")
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(1, 161)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.Size = New System.Drawing.Size(317, 26)
        Me.TB_Path.TabIndex = 3
        Me.ToolTipGeneral.SetToolTip(Me.TB_Path, "'Adresse:Port' des Proxyservers.")
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(0, 139)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(115, 20)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "BackupPfad"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(0, 75)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(115, 20)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Datenbank"
        Me.ToolTipGeneral.SetToolTip(Me.Label11, "Name der Datenbank, die gesichert werden soll.")
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(0, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(115, 20)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "SQL Server"
        Me.ToolTipGeneral.SetToolTip(Me.Label12, "Name oder Adresse des SQL Servers.")
        '
        'btnSQL
        '
        Me.btnSQL.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnSQL.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnSQL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSQL.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSQL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnSQL.Location = New System.Drawing.Point(149, 36)
        Me.btnSQL.Name = "btnSQL"
        Me.btnSQL.Size = New System.Drawing.Size(128, 35)
        Me.btnSQL.TabIndex = 15
        Me.btnSQL.Text = "SQL Optionen"
        Me.btnSQL.UseVisualStyleBackColor = False
        '
        'btnFTP
        '
        Me.btnFTP.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.btnFTP.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnFTP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFTP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFTP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnFTP.Location = New System.Drawing.Point(23, 36)
        Me.btnFTP.Name = "btnFTP"
        Me.btnFTP.Size = New System.Drawing.Size(128, 35)
        Me.btnFTP.TabIndex = 14
        Me.btnFTP.Text = "FTP Optionen"
        Me.btnFTP.UseVisualStyleBackColor = False
        '
        'tb_ProxyPW
        '
        Me.tb_ProxyPW.Location = New System.Drawing.Point(37, 363)
        Me.tb_ProxyPW.Name = "tb_ProxyPW"
        Me.tb_ProxyPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tb_ProxyPW.Size = New System.Drawing.Size(317, 26)
        Me.tb_ProxyPW.TabIndex = 13
        Me.ToolTipGeneral.SetToolTip(Me.tb_ProxyPW, "Anmeldedaten für Proxy (Optional)")
        Me.tb_ProxyPW.UseSystemPasswordChar = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(38, 340)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 20)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Proxy-Passwort"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTipGeneral.SetToolTip(Me.Label5, "Anmeldedaten für Proxy (Optional)")
        '
        'tb_ProxyUser
        '
        Me.tb_ProxyUser.Location = New System.Drawing.Point(37, 299)
        Me.tb_ProxyUser.Name = "tb_ProxyUser"
        Me.tb_ProxyUser.Size = New System.Drawing.Size(317, 26)
        Me.tb_ProxyUser.TabIndex = 11
        Me.ToolTipGeneral.SetToolTip(Me.tb_ProxyUser, "Anmeldedaten für Proxy (Optional)")
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(38, 276)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(115, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Proxy-Nutzer"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTipGeneral.SetToolTip(Me.Label4, "Anmeldedaten für Proxy (Optional)")
        '
        'cb_Proxy
        '
        Me.cb_Proxy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Proxy.FormattingEnabled = True
        Me.cb_Proxy.Items.AddRange(New Object() {"Direkte Verbindung", "Proxy eintragen"})
        Me.cb_Proxy.Location = New System.Drawing.Point(36, 171)
        Me.cb_Proxy.Name = "cb_Proxy"
        Me.cb_Proxy.Size = New System.Drawing.Size(317, 27)
        Me.cb_Proxy.TabIndex = 8
        '
        'tb_ProxyServer
        '
        Me.tb_ProxyServer.Location = New System.Drawing.Point(36, 235)
        Me.tb_ProxyServer.Name = "tb_ProxyServer"
        Me.tb_ProxyServer.Size = New System.Drawing.Size(317, 26)
        Me.tb_ProxyServer.TabIndex = 7
        Me.ToolTipGeneral.SetToolTip(Me.tb_ProxyServer, "'Adresse:Port' des Proxyservers.")
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(37, 212)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(115, 20)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Proxyserver"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTipGeneral.SetToolTip(Me.Label7, "'Adresse:Port' des Proxyservers.")
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(36, 148)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(115, 20)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Proxy"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cb_Protocol
        '
        Me.cb_Protocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Protocol.FormattingEnabled = True
        Me.cb_Protocol.Items.AddRange(New Object() {"FTP", "FTPS", "SFTP"})
        Me.cb_Protocol.Location = New System.Drawing.Point(36, 107)
        Me.cb_Protocol.Name = "cb_Protocol"
        Me.cb_Protocol.Size = New System.Drawing.Size(317, 27)
        Me.cb_Protocol.TabIndex = 2
        Me.ToolTipGeneral.SetToolTip(Me.cb_Protocol, "Übertragungsprotokoll auswählen.")
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(36, 84)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(115, 20)
        Me.Label34.TabIndex = 1
        Me.Label34.Text = "Protokoll"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTipGeneral.SetToolTip(Me.Label34, "Übertragungsprotokoll auswählen.")
        '
        'Panel_Border
        '
        Me.Panel_Border.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Border.Controls.Add(Me.lbl_MSG4)
        Me.Panel_Border.ForeColor = System.Drawing.Color.Black
        Me.Panel_Border.Location = New System.Drawing.Point(23, 36)
        Me.Panel_Border.Name = "Panel_Border"
        Me.Panel_Border.Size = New System.Drawing.Size(343, 476)
        Me.Panel_Border.TabIndex = 17
        '
        'lbl_MSG4
        '
        Me.lbl_MSG4.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.lbl_MSG4.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lbl_MSG4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lbl_MSG4.Location = New System.Drawing.Point(12, 395)
        Me.lbl_MSG4.Name = "lbl_MSG4"
        Me.lbl_MSG4.Size = New System.Drawing.Size(317, 30)
        Me.lbl_MSG4.TabIndex = 16
        Me.lbl_MSG4.Text = "Message"
        Me.lbl_MSG4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_MSG4.Visible = False
        '
        'bt_CheckPath
        '
        Me.bt_CheckPath.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.bt_CheckPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bt_CheckPath.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_CheckPath.Location = New System.Drawing.Point(70, 351)
        Me.bt_CheckPath.Name = "bt_CheckPath"
        Me.bt_CheckPath.Size = New System.Drawing.Size(160, 35)
        Me.bt_CheckPath.TabIndex = 10
        Me.bt_CheckPath.Text = "Pfad testen"
        Me.bt_CheckPath.UseVisualStyleBackColor = False
        Me.bt_CheckPath.Visible = False
        '
        'bt_checkSQL
        '
        Me.bt_checkSQL.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.bt_checkSQL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bt_checkSQL.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.bt_checkSQL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.bt_checkSQL.Location = New System.Drawing.Point(70, 296)
        Me.bt_checkSQL.Name = "bt_checkSQL"
        Me.bt_checkSQL.Size = New System.Drawing.Size(160, 35)
        Me.bt_checkSQL.TabIndex = 9
        Me.bt_checkSQL.Text = "SQL Verbindung testen"
        Me.bt_checkSQL.UseVisualStyleBackColor = False
        Me.bt_checkSQL.Visible = False
        '
        'btnTest
        '
        Me.btnTest.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.btnTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTest.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnTest.Location = New System.Drawing.Point(118, 529)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(160, 35)
        Me.btnTest.TabIndex = 9
        Me.btnTest.Text = "Verbindung testen"
        Me.btnTest.UseVisualStyleBackColor = False
        Me.btnTest.Visible = False
        '
        'ToolTipGeneral
        '
        Me.ToolTipGeneral.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        '
        'btInstuctions
        '
        Me.btInstuctions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btInstuctions.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btInstuctions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btInstuctions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btInstuctions.Image = CType(resources.GetObject("btInstuctions.Image"), System.Drawing.Image)
        Me.btInstuctions.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btInstuctions.Location = New System.Drawing.Point(303, 3)
        Me.btInstuctions.Name = "btInstuctions"
        Me.btInstuctions.Size = New System.Drawing.Size(31, 33)
        Me.btInstuctions.TabIndex = 101
        Me.ToolTipGeneral.SetToolTip(Me.btInstuctions, "Hilfe / Anleitung")
        Me.btInstuctions.UseVisualStyleBackColor = False
        '
        'btnOptions
        '
        Me.btnOptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnOptions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnOptions.Image = CType(resources.GetObject("btnOptions.Image"), System.Drawing.Image)
        Me.btnOptions.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnOptions.Location = New System.Drawing.Point(337, 3)
        Me.btnOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOptions.Size = New System.Drawing.Size(31, 33)
        Me.btnOptions.TabIndex = 4
        Me.ToolTipGeneral.SetToolTip(Me.btnOptions, "Einstellungen")
        Me.btnOptions.UseVisualStyleBackColor = False
        '
        'Timer_Time
        '
        Me.Timer_Time.Interval = 400
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.SlateGray
        Me.lblMsg.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblMsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblMsg.Location = New System.Drawing.Point(0, 281)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(392, 30)
        Me.lblMsg.TabIndex = 7
        Me.lblMsg.Text = "Message"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer_ResetMsg
        '
        Me.Timer_ResetMsg.Interval = 3000
        '
        'Panel_Upload
        '
        Me.Panel_Upload.Controls.Add(Me.lblSpecial1)
        Me.Panel_Upload.Controls.Add(Me.lblSpecial2)
        Me.Panel_Upload.Controls.Add(Me.lblSpecial4)
        Me.Panel_Upload.Controls.Add(Me.lblSpecial3)
        Me.Panel_Upload.Location = New System.Drawing.Point(0, 280)
        Me.Panel_Upload.Name = "Panel_Upload"
        Me.Panel_Upload.Size = New System.Drawing.Size(392, 2)
        Me.Panel_Upload.TabIndex = 8
        Me.Panel_Upload.Visible = False
        '
        'lblSpecial1
        '
        Me.lblSpecial1.BackColor = System.Drawing.Color.Transparent
        Me.lblSpecial1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSpecial1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSpecial1.Location = New System.Drawing.Point(0, 6)
        Me.lblSpecial1.Name = "lblSpecial1"
        Me.lblSpecial1.Size = New System.Drawing.Size(392, 30)
        Me.lblSpecial1.TabIndex = 0
        Me.lblSpecial1.Text = "Protokoll erstellt"
        Me.lblSpecial1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSpecial2
        '
        Me.lblSpecial2.BackColor = System.Drawing.Color.Transparent
        Me.lblSpecial2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSpecial2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSpecial2.Location = New System.Drawing.Point(0, 51)
        Me.lblSpecial2.Name = "lblSpecial2"
        Me.lblSpecial2.Size = New System.Drawing.Size(392, 30)
        Me.lblSpecial2.TabIndex = 1
        Me.lblSpecial2.Text = "Dateien verschlüsselt"
        Me.lblSpecial2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSpecial4
        '
        Me.lblSpecial4.BackColor = System.Drawing.Color.Transparent
        Me.lblSpecial4.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSpecial4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSpecial4.Location = New System.Drawing.Point(0, 98)
        Me.lblSpecial4.Name = "lblSpecial4"
        Me.lblSpecial4.Size = New System.Drawing.Size(392, 30)
        Me.lblSpecial4.TabIndex = 3
        Me.lblSpecial4.Text = "Dateien hochgeladen"
        Me.lblSpecial4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSpecial3
        '
        Me.lblSpecial3.BackColor = System.Drawing.Color.Transparent
        Me.lblSpecial3.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSpecial3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSpecial3.Location = New System.Drawing.Point(0, 143)
        Me.lblSpecial3.Name = "lblSpecial3"
        Me.lblSpecial3.Size = New System.Drawing.Size(392, 30)
        Me.lblSpecial3.TabIndex = 2
        Me.lblSpecial3.Text = "Fertig!"
        Me.lblSpecial3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSpecial3.Visible = False
        '
        'btnStartOver
        '
        Me.btnStartOver.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.btnStartOver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartOver.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnStartOver.Location = New System.Drawing.Point(118, 530)
        Me.btnStartOver.Name = "btnStartOver"
        Me.btnStartOver.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.btnStartOver.Size = New System.Drawing.Size(160, 35)
        Me.btnStartOver.TabIndex = 9
        Me.btnStartOver.Text = "Weitere Daten hochladen"
        Me.btnStartOver.UseVisualStyleBackColor = False
        Me.btnStartOver.Visible = False
        '
        'lblTrenner
        '
        Me.lblTrenner.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTrenner.Location = New System.Drawing.Point(87, 499)
        Me.lblTrenner.Name = "lblTrenner"
        Me.lblTrenner.Size = New System.Drawing.Size(217, 1)
        Me.lblTrenner.TabIndex = 10
        Me.lblTrenner.Visible = False
        '
        'tbAdmin
        '
        Me.tbAdmin.Location = New System.Drawing.Point(127, 3)
        Me.tbAdmin.Name = "tbAdmin"
        Me.tbAdmin.Size = New System.Drawing.Size(1, 26)
        Me.tbAdmin.TabIndex = 99
        Me.tbAdmin.TabStop = False
        '
        'lblDecrypt
        '
        Me.lblDecrypt.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDecrypt.Location = New System.Drawing.Point(338, 95)
        Me.lblDecrypt.Name = "lblDecrypt"
        Me.lblDecrypt.Size = New System.Drawing.Size(39, 13)
        Me.lblDecrypt.TabIndex = 100
        Me.lblDecrypt.Text = "Dateien Entschlüsseln"
        Me.lblDecrypt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDecrypt.Visible = False
        '
        'Timer_ResetTests
        '
        Me.Timer_ResetTests.Interval = 3000
        '
        'Timer_Abort
        '
        Me.Timer_Abort.Interval = 2000
        '
        'lblEncryptInfo
        '
        Me.lblEncryptInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblEncryptInfo.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEncryptInfo.Location = New System.Drawing.Point(338, 56)
        Me.lblEncryptInfo.Name = "lblEncryptInfo"
        Me.lblEncryptInfo.Size = New System.Drawing.Size(39, 10)
        Me.lblEncryptInfo.TabIndex = 103
        Me.lblEncryptInfo.Text = "Dateien Entschlüsseln"
        Me.lblEncryptInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblEncryptInfo.Visible = False
        '
        'BT_makeBackup
        '
        Me.BT_makeBackup.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.BT_makeBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BT_makeBackup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BT_makeBackup.Location = New System.Drawing.Point(24, 530)
        Me.BT_makeBackup.Name = "BT_makeBackup"
        Me.BT_makeBackup.Size = New System.Drawing.Size(160, 35)
        Me.BT_makeBackup.TabIndex = 104
        Me.BT_makeBackup.Text = "Backup erstellen"
        Me.BT_makeBackup.UseVisualStyleBackColor = False
        '
        'Timer_ResetPathTest
        '
        Me.Timer_ResetPathTest.Interval = 3000
        '
        'Timer_ResetSQLTest
        '
        Me.Timer_ResetSQLTest.Interval = 3000
        '
        'Timer_ResetMessages
        '
        Me.Timer_ResetMessages.Interval = 4500
        '
        'SafeUpload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(392, 576)
        Me.Controls.Add(Me.btnStartOver)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.bt_checkSQL)
        Me.Controls.Add(Me.bt_CheckPath)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.btInstuctions)
        Me.Controls.Add(Me.Panel_Options)
        Me.Controls.Add(Me.lblTrenner)
        Me.Controls.Add(Me.tbAdmin)
        Me.Controls.Add(Me.lblEncryptInfo)
        Me.Controls.Add(Me.lblDecrypt)
        Me.Controls.Add(Me.Panel_Upload)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.grpLog)
        Me.Controls.Add(Me.btnDateienUebertragen)
        Me.Controls.Add(Me.grpboxWeitereDateien)
        Me.Controls.Add(Me.BT_makeBackup)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.25!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(408, 573)
        Me.Name = "SafeUpload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CYNEREN | SafeUpload (2.24.07)"
        Me.grpLog.ResumeLayout(False)
        Me.grpLog.PerformLayout()
        Me.grpboxWeitereDateien.ResumeLayout(False)
        Me.Panel_Options.ResumeLayout(False)
        Me.Panel_Options.PerformLayout()
        Me.Panel_SQLOptionen.ResumeLayout(False)
        Me.Panel_SQLOptionen.PerformLayout()
        Me.Panel_Border.ResumeLayout(False)
        Me.Panel_Upload.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpLog As GroupBox
    Friend WithEvents grpboxWeitereDateien As GroupBox
    Friend WithEvents btnDateienUebertragen As Button
    Friend WithEvents btnAuswahlLoeschen As Button
    Friend WithEvents btnDateienHinzufuegen As Button
    Friend WithEvents lvwDateien As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents Panel_Options As Panel
    Friend WithEvents cb_Proxy As ComboBox
    Friend WithEvents tb_ProxyServer As TextBox
    Friend WithEvents ToolTipGeneral As ToolTip
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents cb_Protocol As ComboBox
    Friend WithEvents Label34 As Label
    Friend WithEvents lblDate As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents tbName As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tbGrund As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Timer_Time As System.Windows.Forms.Timer
    Friend WithEvents btnOptions As Button
    Friend WithEvents lblMsg As Label
    Friend WithEvents Timer_ResetMsg As System.Windows.Forms.Timer
    Friend WithEvents Panel_Upload As Panel
    Friend WithEvents lblSpecial4 As Label
    Friend WithEvents lblSpecial3 As Label
    Friend WithEvents lblSpecial2 As Label
    Friend WithEvents lblSpecial1 As Label
    Friend WithEvents btnStartOver As Button
    Friend WithEvents lblTrenner As Label
    Friend WithEvents tbAdmin As TextBox
    Friend WithEvents lblDecrypt As Label
    Friend WithEvents btnTest As Button
    Friend WithEvents Timer_ResetTests As System.Windows.Forms.Timer
    Friend WithEvents btInstuctions As Button
    Friend WithEvents Timer_Abort As System.Windows.Forms.Timer
    Friend WithEvents lblEncryptInfo As Label
    Friend WithEvents tb_ProxyPW As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents tb_ProxyUser As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents btnSQL As Button
    Friend WithEvents btnFTP As Button
    Friend WithEvents Panel_SQLOptionen As Panel
    Friend WithEvents bt_checkSQL As Button
    Friend WithEvents TB_Path As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents bt_CheckPath As Button
    Friend WithEvents TB_SQL As TextBox
    Friend WithEvents TB_DB As TextBox
    Friend WithEvents BT_makeBackup As Button
    Friend WithEvents Panel_Border As Panel
    Friend WithEvents lbl_MSG3 As Label
    Friend WithEvents lbl_MSG2 As Label
    Friend WithEvents lbl_MSG1 As Label
    Friend WithEvents Timer_ResetPathTest As System.Windows.Forms.Timer
    Friend WithEvents Timer_ResetSQLTest As System.Windows.Forms.Timer
    Friend WithEvents Timer_ResetMessages As System.Windows.Forms.Timer
    Friend WithEvents TB_SQLPW As TextBox
    Friend WithEvents lbl_PW As Label
    Friend WithEvents lbl_MSG4 As Label
End Class
