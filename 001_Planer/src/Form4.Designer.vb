<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form4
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
        Me.Panel = New System.Windows.Forms.Panel()
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert = New System.Windows.Forms.Label()
        Me.PictureBox = New System.Windows.Forms.PictureBox()
        Me.Panel_Blank = New System.Windows.Forms.Panel()
        Me.Panel.SuspendLayout()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel
        '
        Me.Panel.Controls.Add(Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert)
        Me.Panel.Controls.Add(Me.PictureBox)
        Me.Panel.Location = New System.Drawing.Point(117, 105)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(436, 55)
        Me.Panel.TabIndex = 0
        '
        'LabelUrlaubUberstundenStandeWerdenNochAktualisiert
        '
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.Location = New System.Drawing.Point(109, 0)
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.Name = "LabelUrlaubUberstundenStandeWerdenNochAktualisiert"
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.Size = New System.Drawing.Size(327, 55)
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.TabIndex = 1
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.Text = "Urlaubs und Überstunden Stände werden noch aktualisiert."
        Me.LabelUrlaubUberstundenStandeWerdenNochAktualisiert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox
        '
        Me.PictureBox.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(103, 55)
        Me.PictureBox.TabIndex = 0
        Me.PictureBox.TabStop = False
        '
        'Panel_Blank
        '
        Me.Panel_Blank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Blank.Location = New System.Drawing.Point(0, 0)
        Me.Panel_Blank.Name = "Panel_Blank"
        Me.Panel_Blank.Size = New System.Drawing.Size(1503, 794)
        Me.Panel_Blank.TabIndex = 1
        Me.Panel_Blank.Visible = False
        '
        'Form4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1503, 794)
        Me.Controls.Add(Me.Panel_Blank)
        Me.Controls.Add(Me.Panel)
        Me.Name = "Form4"
        Me.Text = "Form4"
        Me.Panel.ResumeLayout(False)
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents LabelUrlaubUberstundenStandeWerdenNochAktualisiert As System.Windows.Forms.Label
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents Panel_Blank As System.Windows.Forms.Panel
End Class
