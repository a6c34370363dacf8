Partial Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Me.XrTableCell49.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[5]")})
        Me.XrTableCell49.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell49.Multiline = True
        Me.XrTableCell49.Name = "XrTableCell49"
        Me.XrTableCell49.StylePriority.UseBackColor = False
        Me.XrTableCell49.StylePriority.UseBorderColor = False
        Me.XrTableCell49.StylePriority.UseBorders = False
        Me.XrTableCell49.StylePriority.UseBorderWidth = False
        Me.XrTableCell49.StylePriority.UseFont = False
        Me.XrTableCell49.StylePriority.UseTextAlignment = False
        Me.XrTableCell49.Text = "XrTableCell23"
        Me.XrTableCell49.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell49.Weight = 1.1108048487595492R
        '
        'XrTableCell50
        '
        Me.XrTableCell50.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell50.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell50.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell50.BorderWidth = 1.0!
        Me.XrTableCell50.Dpi = 25.4!
        Me.XrTableCell50.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[6]")})
        Me.XrTableCell50.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell50.Multiline = True
        Me.XrTableCell50.Name = "XrTableCell50"
        Me.XrTableCell50.StylePriority.UseBackColor = False
        Me.XrTableCell50.StylePriority.UseBorderColor = False
        Me.XrTableCell50.StylePriority.UseBorders = False
        Me.XrTableCell50.StylePriority.UseBorderWidth = False
        Me.XrTableCell50.StylePriority.UseFont = False
        Me.XrTableCell50.StylePriority.UseTextAlignment = False
        Me.XrTableCell50.Text = "XrTableCell24"
        Me.XrTableCell50.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell50.TextFormatString = "{0: #,0.000}"
        Me.XrTableCell50.Weight = 1.1142221362524998R
        '
        'XrTableCell51
        '
        Me.XrTableCell51.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell51.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell51.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell51.BorderWidth = 1.0!
        Me.XrTableCell51.Dpi = 25.4!
        Me.XrTableCell51.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[7]")})
        Me.XrTableCell51.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell51.Multiline = True
        Me.XrTableCell51.Name = "XrTableCell51"
        Me.XrTableCell51.StylePriority.UseBackColor = False
        Me.XrTableCell51.StylePriority.UseBorderColor = False
        Me.XrTableCell51.StylePriority.UseBorders = False
        Me.XrTableCell51.StylePriority.UseBorderWidth = False
        Me.XrTableCell51.StylePriority.UseFont = False
        Me.XrTableCell51.StylePriority.UseTextAlignment = False
        Me.XrTableCell51.Text = "XrTableCell25"
        Me.XrTableCell51.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell51.Weight = 0.93126922612265578R
        '
        'XrTableCell52
        '
        Me.XrTableCell52.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell52.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell52.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell52.BorderWidth = 1.0!
        Me.XrTableCell52.Dpi = 25.4!
        Me.XrTableCell52.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[8]")})
        Me.XrTableCell52.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell52.Multiline = True
        Me.XrTableCell52.Name = "XrTableCell52"
        Me.XrTableCell52.Padding = New DevExpress.XtraPrinting.PaddingInfo(1.0!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableCell52.StylePriority.UseBackColor = False
        Me.XrTableCell52.StylePriority.UseBorderColor = False
        Me.XrTableCell52.StylePriority.UseBorders = False
        Me.XrTableCell52.StylePriority.UseBorderWidth = False
        Me.XrTableCell52.StylePriority.UseFont = False
        Me.XrTableCell52.StylePriority.UsePadding = False
        Me.XrTableCell52.StylePriority.UseTextAlignment = False
        Me.XrTableCell52.Text = "XrTableCell26"
        Me.XrTableCell52.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrTableCell52.Weight = 3.0385852162103566R
        '
        'XrTableCell53
        '
        Me.XrTableCell53.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell53.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell53.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell53.BorderWidth = 1.0!
        Me.XrTableCell53.Dpi = 25.4!
        Me.XrTableCell53.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[9]")})
        Me.XrTableCell53.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell53.Multiline = True
        Me.XrTableCell53.Name = "XrTableCell53"
        Me.XrTableCell53.StylePriority.UseBackColor = False
        Me.XrTableCell53.StylePriority.UseBorderColor = False
        Me.XrTableCell53.StylePriority.UseBorders = False
        Me.XrTableCell53.StylePriority.UseBorderWidth = False
        Me.XrTableCell53.StylePriority.UseFont = False
        Me.XrTableCell53.StylePriority.UseTextAlignment = False
        Me.XrTableCell53.Text = "XrTableCell27"
        Me.XrTableCell53.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell53.Weight = 1.0347401261484648R
        '
        'XrTableCell54
        '
        Me.XrTableCell54.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell54.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell54.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell54.BorderWidth = 1.0!
        Me.XrTableCell54.Dpi = 25.4!
        Me.XrTableCell54.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[10]")})
        Me.XrTableCell54.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell54.Multiline = True
        Me.XrTableCell54.Name = "XrTableCell54"
        Me.XrTableCell54.StylePriority.UseBackColor = False
        Me.XrTableCell54.StylePriority.UseBorderColor = False
        Me.XrTableCell54.StylePriority.UseBorders = False
        Me.XrTableCell54.StylePriority.UseBorderWidth = False
        Me.XrTableCell54.StylePriority.UseFont = False
        Me.XrTableCell54.StylePriority.UseTextAlignment = False
        Me.XrTableCell54.Text = "XrTableCell28"
        Me.XrTableCell54.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell54.Weight = 1.0347401261484648R
        '
        'XrTableCell55
        '
        Me.XrTableCell55.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell55.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell55.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell55.BorderWidth = 1.0!
        Me.XrTableCell55.Dpi = 25.4!
        Me.XrTableCell55.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[11]")})
        Me.XrTableCell55.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell55.Multiline = True
        Me.XrTableCell55.Name = "XrTableCell55"
        Me.XrTableCell55.StylePriority.UseBackColor = False
        Me.XrTableCell55.StylePriority.UseBorderColor = False
        Me.XrTableCell55.StylePriority.UseBorders = False
        Me.XrTableCell55.StylePriority.UseBorderWidth = False
        Me.XrTableCell55.StylePriority.UseFont = False
        Me.XrTableCell55.StylePriority.UseTextAlignment = False
        Me.XrTableCell55.Text = "XrTableCell29"
        Me.XrTableCell55.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell55.Weight = 1.0347401261484648R
        '
        'XrTableCell56
        '
        Me.XrTableCell56.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell56.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell56.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell56.BorderWidth = 1.0!
        Me.XrTableCell56.Dpi = 25.4!
        Me.XrTableCell56.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[12]")})
        Me.XrTableCell56.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell56.Multiline = True
        Me.XrTableCell56.Name = "XrTableCell56"
        Me.XrTableCell56.StylePriority.UseBackColor = False
        Me.XrTableCell56.StylePriority.UseBorderColor = False
        Me.XrTableCell56.StylePriority.UseBorders = False
        Me.XrTableCell56.StylePriority.UseBorderWidth = False
        Me.XrTableCell56.StylePriority.UseFont = False
        Me.XrTableCell56.StylePriority.UseTextAlignment = False
        Me.XrTableCell56.Text = "XrTableCell30"
        Me.XrTableCell56.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell56.Weight = 1.0347401261484648R
        '
        'XrTableCell57
        '
        Me.XrTableCell57.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell57.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell57.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell57.BorderWidth = 1.0!
        Me.XrTableCell57.Dpi = 25.4!
        Me.XrTableCell57.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[13]")})
        Me.XrTableCell57.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell57.Multiline = True
        Me.XrTableCell57.Name = "XrTableCell57"
        Me.XrTableCell57.StylePriority.UseBackColor = False
        Me.XrTableCell57.StylePriority.UseBorderColor = False
        Me.XrTableCell57.StylePriority.UseBorders = False
        Me.XrTableCell57.StylePriority.UseBorderWidth = False
        Me.XrTableCell57.StylePriority.UseFont = False
        Me.XrTableCell57.StylePriority.UseTextAlignment = False
        Me.XrTableCell57.Text = "XrTableCell31"
        Me.XrTableCell57.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell57.Weight = 1.0347401261484648R
        '
        'XrTableCell58
        '
        Me.XrTableCell58.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell58.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell58.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell58.BorderWidth = 1.0!
        Me.XrTableCell58.Dpi = 25.4!
        Me.XrTableCell58.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[14]")})
        Me.XrTableCell58.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell58.Multiline = True
        Me.XrTableCell58.Name = "XrTableCell58"
        Me.XrTableCell58.StylePriority.UseBackColor = False
        Me.XrTableCell58.StylePriority.UseBorderColor = False
        Me.XrTableCell58.StylePriority.UseBorders = False
        Me.XrTableCell58.StylePriority.UseBorderWidth = False
        Me.XrTableCell58.StylePriority.UseFont = False
        Me.XrTableCell58.StylePriority.UseTextAlignment = False
        Me.XrTableCell58.Text = "XrTableCell32"
        Me.XrTableCell58.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell58.Weight = 1.0347401261484648R
        '
        'XrTableCell59
        '
        Me.XrTableCell59.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell59.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell59.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell59.BorderWidth = 1.0!
        Me.XrTableCell59.Dpi = 25.4!
        Me.XrTableCell59.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[15]")})
        Me.XrTableCell59.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell59.Multiline = True
        Me.XrTableCell59.Name = "XrTableCell59"
        Me.XrTableCell59.StylePriority.UseBackColor = False
        Me.XrTableCell59.StylePriority.UseBorderColor = False
        Me.XrTableCell59.StylePriority.UseBorders = False
        Me.XrTableCell59.StylePriority.UseBorderWidth = False
        Me.XrTableCell59.StylePriority.UseFont = False
        Me.XrTableCell59.StylePriority.UseTextAlignment = False
        Me.XrTableCell59.Text = "XrTableCell33"
        Me.XrTableCell59.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell59.Weight = 1.0347401261484648R
        '
        'XrTableCell60
        '
        Me.XrTableCell60.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell60.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell60.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell60.BorderWidth = 1.0!
        Me.XrTableCell60.Dpi = 25.4!
        Me.XrTableCell60.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[16]")})
        Me.XrTableCell60.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell60.Multiline = True
        Me.XrTableCell60.Name = "XrTableCell60"
        Me.XrTableCell60.StylePriority.UseBackColor = False
        Me.XrTableCell60.StylePriority.UseBorderColor = False
        Me.XrTableCell60.StylePriority.UseBorders = False
        Me.XrTableCell60.StylePriority.UseBorderWidth = False
        Me.XrTableCell60.StylePriority.UseFont = False
        Me.XrTableCell60.StylePriority.UseTextAlignment = False
        Me.XrTableCell60.Text = "XrTableCell34"
        Me.XrTableCell60.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell60.Weight = 1.0347401261484648R
        '
        'XrTableCell61
        '
        Me.XrTableCell61.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell61.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell61.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell61.BorderWidth = 1.0!
        Me.XrTableCell61.Dpi = 25.4!
        Me.XrTableCell61.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[17]")})
        Me.XrTableCell61.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell61.Multiline = True
        Me.XrTableCell61.Name = "XrTableCell61"
        Me.XrTableCell61.StylePriority.UseBackColor = False
        Me.XrTableCell61.StylePriority.UseBorderColor = False
        Me.XrTableCell61.StylePriority.UseBorders = False
        Me.XrTableCell61.StylePriority.UseBorderWidth = False
        Me.XrTableCell61.StylePriority.UseFont = False
        Me.XrTableCell61.StylePriority.UseTextAlignment = False
        Me.XrTableCell61.Text = "XrTableCell35"
        Me.XrTableCell61.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell61.Weight = 1.0347401261484648R
        '
        'XrTableCell62
        '
        Me.XrTableCell62.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell62.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell62.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell62.BorderWidth = 1.0!
        Me.XrTableCell62.Dpi = 25.4!
        Me.XrTableCell62.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[18]")})
        Me.XrTableCell62.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell62.Multiline = True
        Me.XrTableCell62.Name = "XrTableCell62"
        Me.XrTableCell62.StylePriority.UseBackColor = False
        Me.XrTableCell62.StylePriority.UseBorderColor = False
        Me.XrTableCell62.StylePriority.UseBorders = False
        Me.XrTableCell62.StylePriority.UseBorderWidth = False
        Me.XrTableCell62.StylePriority.UseFont = False
        Me.XrTableCell62.StylePriority.UseTextAlignment = False
        Me.XrTableCell62.Text = "XrTableCell36"
        Me.XrTableCell62.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell62.Weight = 1.0347401261484648R
        '
        'XrTableCell63
        '
        Me.XrTableCell63.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell63.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell63.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell63.BorderWidth = 1.0!
        Me.XrTableCell63.Dpi = 25.4!
        Me.XrTableCell63.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[19]")})
        Me.XrTableCell63.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell63.Multiline = True
        Me.XrTableCell63.Name = "XrTableCell63"
        Me.XrTableCell63.StylePriority.UseBackColor = False
        Me.XrTableCell63.StylePriority.UseBorderColor = False
        Me.XrTableCell63.StylePriority.UseBorders = False
        Me.XrTableCell63.StylePriority.UseBorderWidth = False
        Me.XrTableCell63.StylePriority.UseFont = False
        Me.XrTableCell63.StylePriority.UseTextAlignment = False
        Me.XrTableCell63.Text = "XrTableCell37"
        Me.XrTableCell63.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell63.Weight = 1.0347401261484648R
        '
        'XrTableCell64
        '
        Me.XrTableCell64.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell64.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell64.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell64.BorderWidth = 1.0!
        Me.XrTableCell64.Dpi = 25.4!
        Me.XrTableCell64.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[20]")})
        Me.XrTableCell64.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell64.Multiline = True
        Me.XrTableCell64.Name = "XrTableCell64"
        Me.XrTableCell64.StylePriority.UseBackColor = False
        Me.XrTableCell64.StylePriority.UseBorderColor = False
        Me.XrTableCell64.StylePriority.UseBorders = False
        Me.XrTableCell64.StylePriority.UseBorderWidth = False
        Me.XrTableCell64.StylePriority.UseFont = False
        Me.XrTableCell64.StylePriority.UseTextAlignment = False
        Me.XrTableCell64.Text = "XrTableCell38"
        Me.XrTableCell64.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell64.Weight = 1.0347401261484648R
        '
        'XrTableCell65
        '
        Me.XrTableCell65.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell65.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell65.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell65.BorderWidth = 1.0!
        Me.XrTableCell65.Dpi = 25.4!
        Me.XrTableCell65.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[21]")})
        Me.XrTableCell65.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell65.Multiline = True
        Me.XrTableCell65.Name = "XrTableCell65"
        Me.XrTableCell65.StylePriority.UseBackColor = False
        Me.XrTableCell65.StylePriority.UseBorderColor = False
        Me.XrTableCell65.StylePriority.UseBorders = False
        Me.XrTableCell65.StylePriority.UseBorderWidth = False
        Me.XrTableCell65.StylePriority.UseFont = False
        Me.XrTableCell65.StylePriority.UseTextAlignment = False
        Me.XrTableCell65.Text = "XrTableCell39"
        Me.XrTableCell65.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell65.Weight = 1.0347401261484648R
        '
        'XrTableCell66
        '
        Me.XrTableCell66.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell66.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell66.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell66.BorderWidth = 1.0!
        Me.XrTableCell66.Dpi = 25.4!
        Me.XrTableCell66.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[22]")})
        Me.XrTableCell66.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell66.Multiline = True
        Me.XrTableCell66.Name = "XrTableCell66"
        Me.XrTableCell66.StylePriority.UseBackColor = False
        Me.XrTableCell66.StylePriority.UseBorderColor = False
        Me.XrTableCell66.StylePriority.UseBorders = False
        Me.XrTableCell66.StylePriority.UseBorderWidth = False
        Me.XrTableCell66.StylePriority.UseFont = False
        Me.XrTableCell66.StylePriority.UseTextAlignment = False
        Me.XrTableCell66.Text = "XrTableCell40"
        Me.XrTableCell66.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell66.Weight = 1.0347401261484648R
        '
        'XrTableCell67
        '
        Me.XrTableCell67.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell67.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell67.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableCell67.BorderWidth = 1.0!
        Me.XrTableCell67.Dpi = 25.4!
        Me.XrTableCell67.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[23]")})
        Me.XrTableCell67.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell67.Multiline = True
        Me.XrTableCell67.Name = "XrTableCell67"
        Me.XrTableCell67.StylePriority.UseBackColor = False
        Me.XrTableCell67.StylePriority.UseBorderColor = False
        Me.XrTableCell67.StylePriority.UseBorders = False
        Me.XrTableCell67.StylePriority.UseBorderWidth = False
        Me.XrTableCell67.StylePriority.UseFont = False
        Me.XrTableCell67.StylePriority.UseTextAlignment = False
        Me.XrTableCell67.Text = "XrTableCell41"
        Me.XrTableCell67.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell67.Weight = 1.0347401261484648R
        '
        'XrTableCell68
        '
        Me.XrTableCell68.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell68.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell68.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell68.Dpi = 25.4!
        Me.XrTableCell68.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[24]")})
        Me.XrTableCell68.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell68.Multiline = True
        Me.XrTableCell68.Name = "XrTableCell68"
        Me.XrTableCell68.StylePriority.UseBackColor = False
        Me.XrTableCell68.StylePriority.UseBorderColor = False
        Me.XrTableCell68.StylePriority.UseBorders = False
        Me.XrTableCell68.StylePriority.UseFont = False
        Me.XrTableCell68.StylePriority.UseTextAlignment = False
        Me.XrTableCell68.Text = "XrTableCell42"
        Me.XrTableCell68.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell68.Visible = False
        Me.XrTableCell68.Weight = 0.04521545267941862R
        '
        'XrTableCell69
        '
        Me.XrTableCell69.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell69.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell69.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell69.Dpi = 25.4!
        Me.XrTableCell69.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[25]")})
        Me.XrTableCell69.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell69.Multiline = True
        Me.XrTableCell69.Name = "XrTableCell69"
        Me.XrTableCell69.StylePriority.UseBackColor = False
        Me.XrTableCell69.StylePriority.UseBorderColor = False
        Me.XrTableCell69.StylePriority.UseBorders = False
        Me.XrTableCell69.StylePriority.UseFont = False
        Me.XrTableCell69.StylePriority.UseTextAlignment = False
        Me.XrTableCell69.Text = "XrTableCell43"
        Me.XrTableCell69.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell69.Visible = False
        Me.XrTableCell69.Weight = 0.04521601358607441R
        '
        'XrTableCell70
        '
        Me.XrTableCell70.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell70.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell70.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell70.Dpi = 25.4!
        Me.XrTableCell70.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[26]")})
        Me.XrTableCell70.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell70.Multiline = True
        Me.XrTableCell70.Name = "XrTableCell70"
        Me.XrTableCell70.StylePriority.UseBackColor = False
        Me.XrTableCell70.StylePriority.UseBorderColor = False
        Me.XrTableCell70.StylePriority.UseBorders = False
        Me.XrTableCell70.StylePriority.UseFont = False
        Me.XrTableCell70.StylePriority.UseTextAlignment = False
        Me.XrTableCell70.Text = "XrTableCell44"
        Me.XrTableCell70.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell70.Visible = False
        Me.XrTableCell70.Weight = 0.045216176562394406R
        '
        'XrTableCell71
        '
        Me.XrTableCell71.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell71.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell71.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell71.Dpi = 25.4!
        Me.XrTableCell71.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[27]")})
        Me.XrTableCell71.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell71.Multiline = True
        Me.XrTableCell71.Name = "XrTableCell71"
        Me.XrTableCell71.StylePriority.UseBackColor = False
        Me.XrTableCell71.StylePriority.UseBorderColor = False
        Me.XrTableCell71.StylePriority.UseBorders = False
        Me.XrTableCell71.StylePriority.UseFont = False
        Me.XrTableCell71.StylePriority.UseTextAlignment = False
        Me.XrTableCell71.Text = "XrTableCell45"
        Me.XrTableCell71.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell71.Visible = False
        Me.XrTableCell71.Weight = 0.04521613975176564R
        '
        'XrTableCell72
        '
        Me.XrTableCell72.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell72.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell72.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell72.Dpi = 25.4!
        Me.XrTableCell72.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[28]")})
        Me.XrTableCell72.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell72.Multiline = True
        Me.XrTableCell72.Name = "XrTableCell72"
        Me.XrTableCell72.StylePriority.UseBackColor = False
        Me.XrTableCell72.StylePriority.UseBorderColor = False
        Me.XrTableCell72.StylePriority.UseBorders = False
        Me.XrTableCell72.StylePriority.UseFont = False
        Me.XrTableCell72.StylePriority.UseTextAlignment = False
        Me.XrTableCell72.Text = "XrTableCell46"
        Me.XrTableCell72.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell72.Visible = False
        Me.XrTableCell72.Weight = 0.0452154526794184R
        '
        'GroupHeaderProdukt
        '
        Me.GroupHeaderProdukt.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable4, Me.XrTableGroups, Me.XrLabel4})
        Me.GroupHeaderProdukt.Dpi = 25.4!
        Me.GroupHeaderProdukt.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("1", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderProdukt.GroupUnion = DevExpress.XtraReports.UI.GroupUnion.WithFirstDetail
        Me.GroupHeaderProdukt.HeightF = 17.5!
        Me.GroupHeaderProdukt.KeepTogether = True
        Me.GroupHeaderProdukt.Name = "GroupHeaderProdukt"
        Me.GroupHeaderProdukt.RepeatEveryPage = True
        '
        'XrTableGroups
        '
        Me.XrTableGroups.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableGroups.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableGroups.Dpi = 25.4!
        Me.XrTableGroups.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 7.5!)
        Me.XrTableGroups.Name = "XrTableGroups"
        Me.XrTableGroups.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableGroups.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow4})
        Me.XrTableGroups.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTableGroups.StylePriority.UseBackColor = False
        Me.XrTableGroups.StylePriority.UseBorderColor = False
        Me.XrTableGroups.StylePriority.UseBorders = False
        Me.XrTableGroups.StylePriority.UseForeColor = False
        '
        'XrTableRow4
        '
        Me.XrTableRow4.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell75, Me.XrTableCell76, Me.XrTableCell77, Me.XrTableCell78, Me.XrTableCell79, Me.XrTableCell80, Me.XrTableCell81, Me.XrTableCell82, Me.XrTableCell83, Me.XrTableCell84, Me.XrTableCell85, Me.XrTableCell86, Me.XrTableCell87, Me.XrTableCell88, Me.XrTableCell89, Me.XrTableCell90, Me.XrTableCell91, Me.XrTableCell92, Me.XrTableCell93, Me.XrTableCell94, Me.XrTableCell95, Me.XrTableCell96, Me.XrTableCell97, Me.XrTableCell98, Me.XrTableCell99, Me.XrTableCell100})
        Me.XrTableRow4.Dpi = 25.4!
        Me.XrTableRow4.Name = "XrTableRow4"
        Me.XrTableRow4.StylePriority.UseForeColor = False
        Me.XrTableRow4.Weight = 1.0R
        '
        'XrTableCell75
        '
        Me.XrTableCell75.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell75.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell75.Dpi = 25.4!
        Me.XrTableCell75.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell75.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell75.Multiline = True
        Me.XrTableCell75.Name = "XrTableCell75"
        Me.XrTableCell75.StylePriority.UseBackColor = False
        Me.XrTableCell75.StylePriority.UseBorders = False
        Me.XrTableCell75.StylePriority.UseFont = False
        Me.XrTableCell75.StylePriority.UseForeColor = False
        Me.XrTableCell75.StylePriority.UseTextAlignment = False
        Me.XrTableCell75.Text = "XrTableCell75"
        Me.XrTableCell75.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell75.Weight = 1.303453752480567R
        '
        'XrTableCell76
        '
        Me.XrTableCell76.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell76.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell76.Dpi = 25.4!
        Me.XrTableCell76.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell76.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell76.Multiline = True
        Me.XrTableCell76.Name = "XrTableCell76"
        Me.XrTableCell76.StylePriority.UseBackColor = False
        Me.XrTableCell76.StylePriority.UseBorders = False
        Me.XrTableCell76.StylePriority.UseFont = False
        Me.XrTableCell76.StylePriority.UseForeColor = False
        Me.XrTableCell76.StylePriority.UseTextAlignment = False
        Me.XrTableCell76.Text = "XrTableCell76"
        Me.XrTableCell76.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell76.Weight = 1.3517288392690732R
        '
        'XrTableCell77
        '
        Me.XrTableCell77.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell77.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell77.Dpi = 25.4!
        Me.XrTableCell77.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell77.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell77.Multiline = True
        Me.XrTableCell77.Name = "XrTableCell77"
        Me.XrTableCell77.StylePriority.UseBackColor = False
        Me.XrTableCell77.StylePriority.UseBorders = False
        Me.XrTableCell77.StylePriority.UseFont = False
        Me.XrTableCell77.StylePriority.UseForeColor = False
        Me.XrTableCell77.StylePriority.UseTextAlignment = False
        Me.XrTableCell77.Text = "XrTableCell77"
        Me.XrTableCell77.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell77.Weight = 1.1818185674738513R
        '
        'XrTableCell78
        '
        Me.XrTableCell78.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell78.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell78.Dpi = 25.4!
        Me.XrTableCell78.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell78.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell78.Multiline = True
        Me.XrTableCell78.Name = "XrTableCell78"
        Me.XrTableCell78.StylePriority.UseBackColor = False
        Me.XrTableCell78.StylePriority.UseBorders = False
        Me.XrTableCell78.StylePriority.UseFont = False
        Me.XrTableCell78.StylePriority.UseForeColor = False
        Me.XrTableCell78.StylePriority.UseTextAlignment = False
        Me.XrTableCell78.Text = "XrTableCell78"
        Me.XrTableCell78.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell78.Weight = 1.1854529378994962R
        '
        'XrTableCell79
        '
        Me.XrTableCell79.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell79.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell79.Dpi = 25.4!
        Me.XrTableCell79.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell79.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell79.Multiline = True
        Me.XrTableCell79.Name = "XrTableCell79"
        Me.XrTableCell79.StylePriority.UseBackColor = False
        Me.XrTableCell79.StylePriority.UseBorders = False
        Me.XrTableCell79.StylePriority.UseFont = False
        Me.XrTableCell79.StylePriority.UseForeColor = False
        Me.XrTableCell79.StylePriority.UseTextAlignment = False
        Me.XrTableCell79.Text = "XrTableCell79"
        Me.XrTableCell79.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
    End Sub

End Class
