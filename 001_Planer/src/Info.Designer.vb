<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Info
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel = New System.Windows.Forms.Panel()
        Me.btAction = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btSlide = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.Caption = New Planer.Caption()
        Me.Panel_Border = New System.Windows.Forms.Panel()
        Me.Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel
        '
        Me.Panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Panel.Controls.Add(Me.btAction)
        Me.Panel.Controls.Add(Me.lblText)
        Me.Panel.Controls.Add(Me.btSlide)
        Me.Panel.Controls.Add(Me.Caption)
        Me.Panel.Location = New System.Drawing.Point(1, 1)
        Me.Panel.MinimumSize = New System.Drawing.Size(268, 118)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(268, 118)
        Me.Panel.TabIndex = 2
        '
        'btAction
        '
        Me.btAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAction.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btAction.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btAction.Location = New System.Drawing.Point(66, 88)
        Me.btAction.Name = "btAction"
        Me.btAction.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btAction.Size = New System.Drawing.Size(164, 30)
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
        Me.lblText.Size = New System.Drawing.Size(229, 63)
        Me.lblText.TabIndex = 2
        Me.lblText.Text = "Text"
        '
        'btSlide
        '
        Me.btSlide.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.btSlide.Dock = System.Windows.Forms.DockStyle.Left
        Me.btSlide.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btSlide.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btSlide.Location = New System.Drawing.Point(0, 0)
        Me.btSlide.Name = "btSlide"
        Me.btSlide.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.btSlide.Size = New System.Drawing.Size(30, 118)
        Me.btSlide.TabIndex = 1
        Me.btSlide.Text = ">"
        '
        'Caption
        '
        Me.Caption.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption.BackColor = System.Drawing.Color.Transparent
        Me.Caption.Location = New System.Drawing.Point(99, -13)
        Me.Caption.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(90, 30)
        Me.Caption.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption.Symbol_text = "»"
        Me.Caption.TabIndex = 0
        Me.Caption.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption.Text_text = "Hinweis"
        '
        'Panel_Border
        '
        Me.Panel_Border.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.Panel_Border.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Border.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Border.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel_Border.Name = "Panel_Border"
        Me.Panel_Border.Size = New System.Drawing.Size(270, 120)
        Me.Panel_Border.TabIndex = 4
        '
        'Info
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Controls.Add(Me.Panel)
        Me.Controls.Add(Me.Panel_Border)
        Me.MinimumSize = New System.Drawing.Size(270, 120)
        Me.Name = "Info"
        Me.Size = New System.Drawing.Size(270, 120)
        Me.Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents btAction As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents lblText As Label
    Friend WithEvents btSlide As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents Caption As Planer.Caption
    Friend WithEvents Panel_Border As System.Windows.Forms.Panel
End Class
