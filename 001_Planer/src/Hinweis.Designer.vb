<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Hinweis
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ColorWithAlpha1 = New System.Windows.Forms.ColorWithAlpha()
        Me.Caption4 = New Planer.Caption()
        Me.AlphaGradientPanel6 = New System.Windows.Forms.AlphaGradientPanel()
        Me.lblMessageText = New System.Windows.Forms.Label()
        Me.CustomButton1 = New Planer.Dotnetrix.Samples.VB.CustomButton()
        Me.AlphaGradientPanel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'ColorWithAlpha1
        '
        Me.ColorWithAlpha1.Alpha = 255
        Me.ColorWithAlpha1.Color = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ColorWithAlpha1.Parent = Nothing
        '
        'Caption4
        '
        Me.Caption4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Caption4.BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Location = New System.Drawing.Point(220, -7)
        Me.Caption4.MinimumSize = New System.Drawing.Size(90, 30)
        Me.Caption4.Name = "Caption4"
        Me.Caption4.Size = New System.Drawing.Size(90, 41)
        Me.Caption4.Symbol_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Symbol_font = New System.Drawing.Font("Myriad Pro", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Symbol_ForeColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Caption4.Symbol_text = "»"
        Me.Caption4.TabIndex = 0
        Me.Caption4.Text_BackColor = System.Drawing.Color.Transparent
        Me.Caption4.Text_font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption4.Text_ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Caption4.Text_text = "Hinweis"
        '
        'AlphaGradientPanel6
        '
        Me.AlphaGradientPanel6.BackColor = System.Drawing.SystemColors.Control
        Me.AlphaGradientPanel6.Border = True
        Me.AlphaGradientPanel6.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.AlphaGradientPanel6.ContentPadding = New System.Windows.Forms.Padding(0)
        Me.AlphaGradientPanel6.Controls.Add(Me.CustomButton1)
        Me.AlphaGradientPanel6.Controls.Add(Me.lblMessageText)
        Me.AlphaGradientPanel6.CornerRadius = 20
        Me.AlphaGradientPanel6.Corners = System.Windows.Forms.Corner.None Or System.Windows.Forms.Corner.TopLeft Or System.Windows.Forms.Corner.TopRight Or System.Windows.Forms.Corner.BottomLeft Or System.Windows.Forms.Corner.BottomRight
        Me.AlphaGradientPanel6.ForeColor = System.Drawing.SystemColors.Control
        Me.AlphaGradientPanel6.Gradient = True
        Me.AlphaGradientPanel6.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.AlphaGradientPanel6.GradientOffset = 1.0!
        Me.AlphaGradientPanel6.GradientSize = New System.Drawing.Size(0, 0)
        Me.AlphaGradientPanel6.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.AlphaGradientPanel6.Grayscale = False
        Me.AlphaGradientPanel6.Image = Nothing
        Me.AlphaGradientPanel6.ImageAlpha = 75
        Me.AlphaGradientPanel6.ImagePadding = New System.Windows.Forms.Padding(5)
        Me.AlphaGradientPanel6.ImagePosition = System.Windows.Forms.ImagePosition.Center
        Me.AlphaGradientPanel6.ImageSize = New System.Drawing.Size(48, 48)
        Me.AlphaGradientPanel6.Location = New System.Drawing.Point(0, 16)
        Me.AlphaGradientPanel6.Name = "AlphaGradientPanel6"
        Me.AlphaGradientPanel6.Rounded = True
        Me.AlphaGradientPanel6.Size = New System.Drawing.Size(538, 93)
        Me.AlphaGradientPanel6.TabIndex = 5
        '
        'lblMessageText
        '
        Me.lblMessageText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessageText.BackColor = System.Drawing.SystemColors.Control
        Me.lblMessageText.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessageText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblMessageText.Location = New System.Drawing.Point(3, 15)
        Me.lblMessageText.Name = "lblMessageText"
        Me.lblMessageText.Size = New System.Drawing.Size(532, 53)
        Me.lblMessageText.TabIndex = 2
        Me.lblMessageText.Text = "Der Mitarbeiter xxxxxx xxxxxxx hat keinen Urlaubsanspuch mehr!"
        Me.lblMessageText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomButton1
        '
        Me.CustomButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(147, Byte), Integer))
        Me.CustomButton1.Font = New System.Drawing.Font("Segoe UI", 11.25!)
        Me.CustomButton1.Location = New System.Drawing.Point(217, 63)
        Me.CustomButton1.Name = "CustomButton1"
        Me.CustomButton1.RoundCorners = Planer.Dotnetrix.Samples.VB.Corners.All
        Me.CustomButton1.Size = New System.Drawing.Size(100, 25)
        Me.CustomButton1.TabIndex = 3
        Me.CustomButton1.Text = "OK"
        '
        'Hinweis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(540, 110)
        Me.Controls.Add(Me.Caption4)
        Me.Controls.Add(Me.AlphaGradientPanel6)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximumSize = New System.Drawing.Size(540, 110)
        Me.MinimumSize = New System.Drawing.Size(540, 110)
        Me.Name = "Hinweis"
        Me.Text = "Hinweis"
        Me.AlphaGradientPanel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ColorWithAlpha1 As ColorWithAlpha
    Friend WithEvents Caption4 As Caption
    Friend WithEvents AlphaGradientPanel6 As AlphaGradientPanel
    Friend WithEvents CustomButton1 As Dotnetrix.Samples.VB.CustomButton
    Friend WithEvents lblMessageText As Label
End Class
