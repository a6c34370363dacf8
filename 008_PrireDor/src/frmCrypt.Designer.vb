<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCrypt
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCrypt))
        Me.grpboxDateienVer = New System.Windows.Forms.GroupBox()
        Me.btnClearVer = New System.Windows.Forms.Button()
        Me.btnAuswahlLoeschenVer = New System.Windows.Forms.Button()
        Me.btnDateienHinzufuegenVer = New System.Windows.Forms.Button()
        Me.lvwDateien = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnCrypt = New System.Windows.Forms.Button()
        Me.Panel_Password = New System.Windows.Forms.Panel()
        Me.Label_PWInfo = New System.Windows.Forms.Label()
        Me.Button_PWOK = New System.Windows.Forms.Button()
        Me.Button_PWAbort = New System.Windows.Forms.Button()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LabelInfoLeft = New System.Windows.Forms.Label()
        Me.TimerResetHighlight = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWorking = New System.Windows.Forms.Timer(Me.components)
        Me.grpboxDateienVer.SuspendLayout()
        Me.Panel_Password.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpboxDateienVer
        '
        Me.grpboxDateienVer.BackColor = System.Drawing.Color.Transparent
        Me.grpboxDateienVer.Controls.Add(Me.btnClearVer)
        Me.grpboxDateienVer.Controls.Add(Me.btnAuswahlLoeschenVer)
        Me.grpboxDateienVer.Controls.Add(Me.btnDateienHinzufuegenVer)
        Me.grpboxDateienVer.Controls.Add(Me.lvwDateien)
        Me.grpboxDateienVer.Location = New System.Drawing.Point(12, 15)
        Me.grpboxDateienVer.Name = "grpboxDateienVer"
        Me.grpboxDateienVer.Size = New System.Drawing.Size(343, 203)
        Me.grpboxDateienVer.TabIndex = 3
        Me.grpboxDateienVer.TabStop = False
        Me.grpboxDateienVer.Text = "Daten"
        '
        'btnClearVer
        '
        Me.btnClearVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClearVer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClearVer.Location = New System.Drawing.Point(291, 146)
        Me.btnClearVer.Name = "btnClearVer"
        Me.btnClearVer.Size = New System.Drawing.Size(38, 35)
        Me.btnClearVer.TabIndex = 3
        Me.btnClearVer.Text = "X"
        Me.ToolTip1.SetToolTip(Me.btnClearVer, "Liste leeren")
        Me.btnClearVer.UseVisualStyleBackColor = True
        '
        'btnAuswahlLoeschenVer
        '
        Me.btnAuswahlLoeschenVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAuswahlLoeschenVer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAuswahlLoeschenVer.Location = New System.Drawing.Point(176, 146)
        Me.btnAuswahlLoeschenVer.Name = "btnAuswahlLoeschenVer"
        Me.btnAuswahlLoeschenVer.Size = New System.Drawing.Size(95, 35)
        Me.btnAuswahlLoeschenVer.TabIndex = 2
        Me.btnAuswahlLoeschenVer.Text = "Entfernen"
        Me.btnAuswahlLoeschenVer.UseVisualStyleBackColor = True
        '
        'btnDateienHinzufuegenVer
        '
        Me.btnDateienHinzufuegenVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDateienHinzufuegenVer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDateienHinzufuegenVer.Location = New System.Drawing.Point(65, 146)
        Me.btnDateienHinzufuegenVer.Name = "btnDateienHinzufuegenVer"
        Me.btnDateienHinzufuegenVer.Size = New System.Drawing.Size(95, 35)
        Me.btnDateienHinzufuegenVer.TabIndex = 1
        Me.btnDateienHinzufuegenVer.Text = "Hinzufügen"
        Me.btnDateienHinzufuegenVer.UseVisualStyleBackColor = True
        '
        'lvwDateien
        '
        Me.lvwDateien.AllowDrop = True
        Me.lvwDateien.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwDateien.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwDateien.HideSelection = False
        Me.lvwDateien.Location = New System.Drawing.Point(12, 19)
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
        'btnCrypt
        '
        Me.btnCrypt.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.btnCrypt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCrypt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnCrypt.Location = New System.Drawing.Point(88, 224)
        Me.btnCrypt.Name = "btnCrypt"
        Me.btnCrypt.Size = New System.Drawing.Size(182, 35)
        Me.btnCrypt.TabIndex = 5
        Me.btnCrypt.Text = "Dateien verarbeiten"
        Me.ToolTip1.SetToolTip(Me.btnCrypt, "Alle Daten in der Liste verarbeiten")
        Me.btnCrypt.UseVisualStyleBackColor = False
        '
        'Panel_Password
        '
        Me.Panel_Password.Controls.Add(Me.Label_PWInfo)
        Me.Panel_Password.Controls.Add(Me.Button_PWOK)
        Me.Panel_Password.Controls.Add(Me.Button_PWAbort)
        Me.Panel_Password.Controls.Add(Me.LabelPassword)
        Me.Panel_Password.Controls.Add(Me.TextBoxPassword)
        Me.Panel_Password.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Password.Name = "Panel_Password"
        Me.Panel_Password.Size = New System.Drawing.Size(1, 1)
        Me.Panel_Password.TabIndex = 12
        Me.Panel_Password.Visible = False
        '
        'Label_PWInfo
        '
        Me.Label_PWInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Label_PWInfo.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_PWInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Label_PWInfo.Location = New System.Drawing.Point(13, 89)
        Me.Label_PWInfo.Name = "Label_PWInfo"
        Me.Label_PWInfo.Size = New System.Drawing.Size(340, 35)
        Me.Label_PWInfo.TabIndex = 15
        Me.Label_PWInfo.Text = "Kennwort nicht korrekt!"
        Me.Label_PWInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label_PWInfo.Visible = False
        '
        'Button_PWOK
        '
        Me.Button_PWOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_PWOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Button_PWOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_PWOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Button_PWOK.Location = New System.Drawing.Point(15, 32)
        Me.Button_PWOK.Name = "Button_PWOK"
        Me.Button_PWOK.Size = New System.Drawing.Size(135, 35)
        Me.Button_PWOK.TabIndex = 99
        Me.Button_PWOK.Text = "OK"
        Me.Button_PWOK.UseVisualStyleBackColor = False
        '
        'Button_PWAbort
        '
        Me.Button_PWAbort.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_PWAbort.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Button_PWAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_PWAbort.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_PWAbort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Button_PWAbort.Location = New System.Drawing.Point(-149, 32)
        Me.Button_PWAbort.Name = "Button_PWAbort"
        Me.Button_PWAbort.Size = New System.Drawing.Size(135, 35)
        Me.Button_PWAbort.TabIndex = 97
        Me.Button_PWAbort.Text = "Abbrechen"
        Me.Button_PWAbort.UseVisualStyleBackColor = False
        '
        'LabelPassword
        '
        Me.LabelPassword.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(-162, -50)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(328, 19)
        Me.LabelPassword.TabIndex = 1
        Me.LabelPassword.Text = "Bitte geben Sie das vorher festgelegte Kennwort ein."
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TextBoxPassword.Location = New System.Drawing.Point(-97, -22)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(198, 26)
        Me.TextBoxPassword.TabIndex = 98
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ToolTip1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        '
        'LabelInfoLeft
        '
        Me.LabelInfoLeft.BackColor = System.Drawing.Color.Green
        Me.LabelInfoLeft.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInfoLeft.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.LabelInfoLeft.Location = New System.Drawing.Point(0, 266)
        Me.LabelInfoLeft.Name = "LabelInfoLeft"
        Me.LabelInfoLeft.Size = New System.Drawing.Size(1, 35)
        Me.LabelInfoLeft.TabIndex = 13
        Me.LabelInfoLeft.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelInfoLeft.Visible = False
        '
        'TimerResetHighlight
        '
        Me.TimerResetHighlight.Interval = 2500
        '
        'TimerWorking
        '
        Me.TimerWorking.Interval = 350
        '
        'frmCrypt
        '
        Me.AcceptButton = Me.Button_PWOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.CancelButton = Me.Button_PWAbort
        Me.ClientSize = New System.Drawing.Size(367, 265)
        Me.Controls.Add(Me.LabelInfoLeft)
        Me.Controls.Add(Me.Panel_Password)
        Me.Controls.Add(Me.btnCrypt)
        Me.Controls.Add(Me.grpboxDateienVer)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.25!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmCrypt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CYNEREN | DataCrypt"
        Me.grpboxDateienVer.ResumeLayout(False)
        Me.Panel_Password.ResumeLayout(False)
        Me.Panel_Password.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpboxDateienVer As GroupBox
    Friend WithEvents btnAuswahlLoeschenVer As Button
    Friend WithEvents btnDateienHinzufuegenVer As Button
    Friend WithEvents lvwDateien As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents btnCrypt As Button
    Friend WithEvents Panel_Password As Panel
    Friend WithEvents Button_PWOK As Button
    Friend WithEvents Button_PWAbort As Button
    Friend WithEvents LabelPassword As Label
    Friend WithEvents TextBoxPassword As TextBox
    Friend WithEvents btnClearVer As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents LabelInfoLeft As Label
    Friend WithEvents TimerResetHighlight As Timer
    Friend WithEvents Label_PWInfo As Label
    Friend WithEvents TimerWorking As Timer
End Class
