Partial Class rptTeleReportBy

    Inherits DevExpress.XtraReports.UI.XtraReport

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart7()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        '
        'XrTableCell172
        '
        Me.XrTableCell172.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell172.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right)), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell172.Dpi = 25.4!
        Me.XrTableCell172.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell172.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell172.Multiline = True
        Me.XrTableCell172.Name = "XrTableCell172"
        Me.XrTableCell172.StylePriority.UseBackColor = False
        Me.XrTableCell172.StylePriority.UseBorderColor = False
        Me.XrTableCell172.StylePriority.UseBorders = False
        Me.XrTableCell172.StylePriority.UseFont = False
        Me.XrTableCell172.StylePriority.UseForeColor = False
        Me.XrTableCell172.StylePriority.UseTextAlignment = False
        Me.XrTableCell172.Text = "XrTableCell40"
        Me.XrTableCell172.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell172.Weight = 1.0347393641503688R
        '
        'XrTableCell173
        '
        Me.XrTableCell173.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell173.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell173.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right)), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell173.Dpi = 25.4!
        Me.XrTableCell173.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell173.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell173.Multiline = True
        Me.XrTableCell173.Name = "XrTableCell173"
        Me.XrTableCell173.StylePriority.UseBackColor = False
        Me.XrTableCell173.StylePriority.UseBorderColor = False
        Me.XrTableCell173.StylePriority.UseBorders = False
        Me.XrTableCell173.StylePriority.UseFont = False
        Me.XrTableCell173.StylePriority.UseForeColor = False
        Me.XrTableCell173.StylePriority.UseTextAlignment = False
        Me.XrTableCell173.Text = "XrTableCell41"
        Me.XrTableCell173.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell173.Weight = 1.0347393641503688R
        '
        'XrTableCell174
        '
        Me.XrTableCell174.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell174.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell174.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell174.Dpi = 25.4!
        Me.XrTableCell174.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell174.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell174.Multiline = True
        Me.XrTableCell174.Name = "XrTableCell174"
        Me.XrTableCell174.StylePriority.UseBackColor = False
        Me.XrTableCell174.StylePriority.UseBorderColor = False
        Me.XrTableCell174.StylePriority.UseBorders = False
        Me.XrTableCell174.StylePriority.UseFont = False
        Me.XrTableCell174.StylePriority.UseForeColor = False
        Me.XrTableCell174.StylePriority.UseTextAlignment = False
        Me.XrTableCell174.Text = "XrTableCell42"
        Me.XrTableCell174.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell174.Visible = False
        Me.XrTableCell174.Weight = 0.04521542855588523R
        '
        'XrTableCell175
        '
        Me.XrTableCell175.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell175.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell175.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell175.Dpi = 25.4!
        Me.XrTableCell175.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell175.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell175.Multiline = True
        Me.XrTableCell175.Name = "XrTableCell175"
        Me.XrTableCell175.StylePriority.UseBackColor = False
        Me.XrTableCell175.StylePriority.UseBorderColor = False
        Me.XrTableCell175.StylePriority.UseBorders = False
        Me.XrTableCell175.StylePriority.UseFont = False
        Me.XrTableCell175.StylePriority.UseForeColor = False
        Me.XrTableCell175.StylePriority.UseTextAlignment = False
        Me.XrTableCell175.Text = "XrTableCell43"
        Me.XrTableCell175.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell175.Visible = False
        Me.XrTableCell175.Weight = 0.04521620154908845R
        '
        'XrTableCell176
        '
        Me.XrTableCell176.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell176.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell176.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell176.Dpi = 25.4!
        Me.XrTableCell176.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell176.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell176.Multiline = True
        Me.XrTableCell176.Name = "XrTableCell176"
        Me.XrTableCell176.StylePriority.UseBackColor = False
        Me.XrTableCell176.StylePriority.UseBorderColor = False
        Me.XrTableCell176.StylePriority.UseBorders = False
        Me.XrTableCell176.StylePriority.UseFont = False
        Me.XrTableCell176.StylePriority.UseForeColor = False
        Me.XrTableCell176.StylePriority.UseTextAlignment = False
        Me.XrTableCell176.Text = "XrTableCell44"
        Me.XrTableCell176.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell176.Visible = False
        Me.XrTableCell176.Weight = 0.0452162015490889R
        '
        'XrTableCell177
        '
        Me.XrTableCell177.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell177.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell177.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell177.Dpi = 25.4!
        Me.XrTableCell177.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell177.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell177.Multiline = True
        Me.XrTableCell177.Name = "XrTableCell177"
        Me.XrTableCell177.StylePriority.UseBackColor = False
        Me.XrTableCell177.StylePriority.UseBorderColor = False
        Me.XrTableCell177.StylePriority.UseBorders = False
        Me.XrTableCell177.StylePriority.UseFont = False
        Me.XrTableCell177.StylePriority.UseForeColor = False
        Me.XrTableCell177.StylePriority.UseTextAlignment = False
        Me.XrTableCell177.Text = "XrTableCell45"
        Me.XrTableCell177.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell177.Visible = False
        Me.XrTableCell177.Weight = 0.045218809168829255R
        '
        'XrTableCell178
        '
        Me.XrTableCell178.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell178.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell178.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell178.Dpi = 25.4!
        Me.XrTableCell178.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell178.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell178.Multiline = True
        Me.XrTableCell178.Name = "XrTableCell178"
        Me.XrTableCell178.StylePriority.UseBackColor = False
        Me.XrTableCell178.StylePriority.UseBorderColor = False
        Me.XrTableCell178.StylePriority.UseBorders = False
        Me.XrTableCell178.StylePriority.UseFont = False
        Me.XrTableCell178.StylePriority.UseForeColor = False
        Me.XrTableCell178.StylePriority.UseTextAlignment = False
        Me.XrTableCell178.Text = "XrTableCell46"
        Me.XrTableCell178.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell178.Visible = False
        Me.XrTableCell178.Weight = 0.04522532821818026R
        '
        'rptTeleReportBy
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.ReportFooter, Me.DetailReport1, Me.DetailReport2, Me.DetailReport3})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 25.4!
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(5.0!, 5.5!, 8.2!, 9.52!)
        Me.PageHeightF = 210.0!
        Me.PageWidthF = 297.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = CType(2, DevExpress.XtraReports.UI.ReportUnit)
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 2.5!
        Me.Version = "25.1"
        ' 
        ' XrWatermark1
        ' 
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableGroupsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable4Summary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
