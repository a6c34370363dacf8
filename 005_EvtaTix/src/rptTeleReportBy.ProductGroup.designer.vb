Imports DevExpress.XtraReports.UI

Partial Public Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Diese Anforderung gilt für den Windows Form-Designer.
    'Hinweis: Die folgende Prozedur muss für den Windows Form-Designer
    'geändert werden.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        XrTableCell79.Dpi = 25.4!
        XrTableCell79.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell79.ForeColor = System.Drawing.Color.Black
        XrTableCell79.Multiline = True
        XrTableCell79.Name = "XrTableCell79"
        XrTableCell79.StylePriority.UseBackColor = False
        XrTableCell79.StylePriority.UseBorders = False
        XrTableCell79.StylePriority.UseFont = False
        XrTableCell79.StylePriority.UseForeColor = False
        XrTableCell79.StylePriority.UseTextAlignment = False
        XrTableCell79.Text = "XrTableCell79"
        XrTableCell79.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell79.Weight = 0.9908048158305233R
        '
        'XrTableCell80
        '
        XrTableCell80.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell80.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell80.Dpi = 25.4!
        XrTableCell80.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell80.ForeColor = System.Drawing.Color.Black
        XrTableCell80.Multiline = True
        XrTableCell80.Name = "XrTableCell80"
        XrTableCell80.StylePriority.UseBackColor = False
        XrTableCell80.StylePriority.UseBorders = False
        XrTableCell80.StylePriority.UseFont = False
        XrTableCell80.StylePriority.UseForeColor = False
        XrTableCell80.StylePriority.UseTextAlignment = False
        XrTableCell80.Text = "XrTableCell80"
        XrTableCell80.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell80.Weight = 3.2328462994273504R
        '
        'XrTableCell81
        '
        XrTableCell81.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell81.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell81.Dpi = 25.4!
        XrTableCell81.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell81.ForeColor = System.Drawing.Color.Black
        XrTableCell81.Multiline = True
        XrTableCell81.Name = "XrTableCell81"
        XrTableCell81.StylePriority.UseBackColor = False
        XrTableCell81.StylePriority.UseBorders = False
        XrTableCell81.StylePriority.UseFont = False
        XrTableCell81.StylePriority.UseForeColor = False
        XrTableCell81.StylePriority.UseTextAlignment = False
        XrTableCell81.Text = "XrTableCell81"
        XrTableCell81.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell81.Weight = 1.1008908207176733R
        '
        'XrTableCell82
        '
        XrTableCell82.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell82.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell82.Dpi = 25.4!
        XrTableCell82.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell82.ForeColor = System.Drawing.Color.Black
        XrTableCell82.Multiline = True
        XrTableCell82.Name = "XrTableCell82"
        XrTableCell82.StylePriority.UseBackColor = False
        XrTableCell82.StylePriority.UseBorders = False
        XrTableCell82.StylePriority.UseFont = False
        XrTableCell82.StylePriority.UseForeColor = False
        XrTableCell82.StylePriority.UseTextAlignment = False
        XrTableCell82.Text = "XrTableCell82"
        XrTableCell82.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell82.Weight = 1.1008908207176733R
        '
        'XrTableCell83
        '
        XrTableCell83.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell83.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell83.Dpi = 25.4!
        XrTableCell83.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell83.ForeColor = System.Drawing.Color.Black
        XrTableCell83.Multiline = True
        XrTableCell83.Name = "XrTableCell83"
        XrTableCell83.StylePriority.UseBackColor = False
        XrTableCell83.StylePriority.UseBorders = False
        XrTableCell83.StylePriority.UseFont = False
        XrTableCell83.StylePriority.UseForeColor = False
        XrTableCell83.StylePriority.UseTextAlignment = False
        XrTableCell83.Text = "XrTableCell83"
        XrTableCell83.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell83.Weight = 1.1008908207176733R
        '
        'XrTableCell84
        '
        XrTableCell84.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell84.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell84.Dpi = 25.4!
        XrTableCell84.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell84.ForeColor = System.Drawing.Color.Black
        XrTableCell84.Multiline = True
        XrTableCell84.Name = "XrTableCell84"
        XrTableCell84.StylePriority.UseBackColor = False
        XrTableCell84.StylePriority.UseBorders = False
        XrTableCell84.StylePriority.UseFont = False
        XrTableCell84.StylePriority.UseForeColor = False
        XrTableCell84.StylePriority.UseTextAlignment = False
        XrTableCell84.Text = "XrTableCell84"
        XrTableCell84.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell84.Weight = 1.1008908207176733R
        '
        'XrTableCell85
        '
        XrTableCell85.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell85.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell85.Dpi = 25.4!
        XrTableCell85.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell85.ForeColor = System.Drawing.Color.Black
        XrTableCell85.Multiline = True
        XrTableCell85.Name = "XrTableCell85"
        XrTableCell85.StylePriority.UseBackColor = False
        XrTableCell85.StylePriority.UseBorders = False
        XrTableCell85.StylePriority.UseFont = False
        XrTableCell85.StylePriority.UseForeColor = False
        XrTableCell85.StylePriority.UseTextAlignment = False
        XrTableCell85.Text = "XrTableCell85"
        XrTableCell85.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell85.Weight = 1.1008908207176733R
        '
        'XrTableCell86
        '
        XrTableCell86.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell86.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell86.Dpi = 25.4!
        XrTableCell86.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell86.ForeColor = System.Drawing.Color.Black
        XrTableCell86.Multiline = True
        XrTableCell86.Name = "XrTableCell86"
        XrTableCell86.StylePriority.UseBackColor = False
        XrTableCell86.StylePriority.UseBorders = False
        XrTableCell86.StylePriority.UseFont = False
        XrTableCell86.StylePriority.UseForeColor = False
        XrTableCell86.StylePriority.UseTextAlignment = False
        XrTableCell86.Text = "XrTableCell86"
        XrTableCell86.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell86.Weight = 1.1008908207176733R
        '
        'XrTableCell87
        '
        XrTableCell87.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell87.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell87.Dpi = 25.4!
        XrTableCell87.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell87.ForeColor = System.Drawing.Color.Black
        XrTableCell87.Multiline = True
        XrTableCell87.Name = "XrTableCell87"
        XrTableCell87.StylePriority.UseBackColor = False
        XrTableCell87.StylePriority.UseBorders = False
        XrTableCell87.StylePriority.UseFont = False
        XrTableCell87.StylePriority.UseForeColor = False
        XrTableCell87.StylePriority.UseTextAlignment = False
        XrTableCell87.Text = "XrTableCell87"
        XrTableCell87.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell87.Weight = 1.1008908207176733R
        '
        'XrTableCell88
        '
        XrTableCell88.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell88.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell88.Dpi = 25.4!
        XrTableCell88.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell88.ForeColor = System.Drawing.Color.Black
        XrTableCell88.Multiline = True
        XrTableCell88.Name = "XrTableCell88"
        XrTableCell88.StylePriority.UseBackColor = False
        XrTableCell88.StylePriority.UseBorders = False
        XrTableCell88.StylePriority.UseFont = False
        XrTableCell88.StylePriority.UseForeColor = False
        XrTableCell88.StylePriority.UseTextAlignment = False
        XrTableCell88.Text = "XrTableCell88"
        XrTableCell88.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell88.Weight = 1.1008908207176733R
        '
        'XrTableCell89
        '
        XrTableCell89.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell89.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell89.Dpi = 25.4!
        XrTableCell89.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell89.ForeColor = System.Drawing.Color.Black
        XrTableCell89.Multiline = True
        XrTableCell89.Name = "XrTableCell89"
        XrTableCell89.StylePriority.UseBackColor = False
        XrTableCell89.StylePriority.UseBorders = False
        XrTableCell89.StylePriority.UseFont = False
        XrTableCell89.StylePriority.UseForeColor = False
        XrTableCell89.StylePriority.UseTextAlignment = False
        XrTableCell89.Text = "XrTableCell89"
        XrTableCell89.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell89.Weight = 1.1008908207176733R
        '
        'XrTableCell90
        '
        XrTableCell90.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell90.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell90.Dpi = 25.4!
        XrTableCell90.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell90.ForeColor = System.Drawing.Color.Black
        XrTableCell90.Multiline = True
        XrTableCell90.Name = "XrTableCell90"
        XrTableCell90.StylePriority.UseBackColor = False
        XrTableCell90.StylePriority.UseBorders = False
        XrTableCell90.StylePriority.UseFont = False
        XrTableCell90.StylePriority.UseForeColor = False
        XrTableCell90.StylePriority.UseTextAlignment = False
        XrTableCell90.Text = "XrTableCell90"
        XrTableCell90.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell90.Weight = 1.1008908207176733R
        '
        'XrTableCell91
        '
        XrTableCell91.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell91.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell91.Dpi = 25.4!
        XrTableCell91.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell91.ForeColor = System.Drawing.Color.Black
        XrTableCell91.Multiline = True
        XrTableCell91.Name = "XrTableCell91"
        XrTableCell91.StylePriority.UseBackColor = False
        XrTableCell91.StylePriority.UseBorders = False
        XrTableCell91.StylePriority.UseFont = False
        XrTableCell91.StylePriority.UseForeColor = False
        XrTableCell91.StylePriority.UseTextAlignment = False
        XrTableCell91.Text = "XrTableCell91"
        XrTableCell91.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell91.Weight = 1.1008908207176733R
        '
        'XrTableCell92
        '
        XrTableCell92.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell92.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell92.Dpi = 25.4!
        XrTableCell92.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell92.ForeColor = System.Drawing.Color.Black
        XrTableCell92.Multiline = True
        XrTableCell92.Name = "XrTableCell92"
        XrTableCell92.StylePriority.UseBackColor = False
        XrTableCell92.StylePriority.UseBorders = False
        XrTableCell92.StylePriority.UseFont = False
        XrTableCell92.StylePriority.UseForeColor = False
        XrTableCell92.StylePriority.UseTextAlignment = False
        XrTableCell92.Text = "XrTableCell92"
        XrTableCell92.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell92.Weight = 1.1008908207176733R
        '
        'XrTableCell93
        '
        XrTableCell93.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell93.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell93.Dpi = 25.4!
        XrTableCell93.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell93.ForeColor = System.Drawing.Color.Black
        XrTableCell93.Multiline = True
        XrTableCell93.Name = "XrTableCell93"
        XrTableCell93.StylePriority.UseBackColor = False
        XrTableCell93.StylePriority.UseBorders = False
        XrTableCell93.StylePriority.UseFont = False
        XrTableCell93.StylePriority.UseForeColor = False
        XrTableCell93.StylePriority.UseTextAlignment = False
        XrTableCell93.Text = "XrTableCell93"
        XrTableCell93.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell93.Weight = 1.1008908207176733R
        '
        'XrTableCell94
        '
        XrTableCell94.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell94.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell94.Dpi = 25.4!
        XrTableCell94.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell94.ForeColor = System.Drawing.Color.Black
        XrTableCell94.Multiline = True
        XrTableCell94.Name = "XrTableCell94"
        XrTableCell94.StylePriority.UseBackColor = False
        XrTableCell94.StylePriority.UseBorders = False
        XrTableCell94.StylePriority.UseFont = False
        XrTableCell94.StylePriority.UseForeColor = False
        XrTableCell94.StylePriority.UseTextAlignment = False
        XrTableCell94.Text = "XrTableCell94"
        XrTableCell94.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell94.Weight = 1.1008908207176733R
        '
        'XrTableCell95
        '
        XrTableCell95.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell95.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        XrTableCell95.Dpi = 25.4!
        XrTableCell95.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell95.ForeColor = System.Drawing.Color.Black
        XrTableCell95.Multiline = True
        XrTableCell95.Name = "XrTableCell95"
        XrTableCell95.StylePriority.UseBackColor = False
        XrTableCell95.StylePriority.UseBorders = False
        XrTableCell95.StylePriority.UseFont = False
        XrTableCell95.StylePriority.UseForeColor = False
        XrTableCell95.StylePriority.UseTextAlignment = False
        XrTableCell95.Text = "XrTableCell95"
        XrTableCell95.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell95.Weight = 1.1008908207176733R
        '
        'XrTableCell96
        '
        XrTableCell96.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell96.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrTableCell96.Dpi = 25.4!
        XrTableCell96.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell96.ForeColor = System.Drawing.Color.Black
        XrTableCell96.Multiline = True
        XrTableCell96.Name = "XrTableCell96"
        XrTableCell96.StylePriority.UseBackColor = False
        XrTableCell96.StylePriority.UseBorders = False
        XrTableCell96.StylePriority.UseFont = False
        XrTableCell96.StylePriority.UseForeColor = False
        XrTableCell96.StylePriority.UseTextAlignment = False
        XrTableCell96.Text = "XrTableCell96"
        XrTableCell96.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell96.Visible = False
        XrTableCell96.Weight = 0.048106058077378666R
        '
        'XrTableCell97
        '
        XrTableCell97.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell97.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrTableCell97.Dpi = 25.4!
        XrTableCell97.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell97.ForeColor = System.Drawing.Color.Black
        XrTableCell97.Multiline = True
        XrTableCell97.Name = "XrTableCell97"
        XrTableCell97.StylePriority.UseBackColor = False
        XrTableCell97.StylePriority.UseBorders = False
        XrTableCell97.StylePriority.UseFont = False
        XrTableCell97.StylePriority.UseForeColor = False
        XrTableCell97.StylePriority.UseTextAlignment = False
        XrTableCell97.Text = "XrTableCell97"
        XrTableCell97.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell97.Visible = False
        XrTableCell97.Weight = 0.048106766347958185R
        '
        'XrTableCell98
        '
        XrTableCell98.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell98.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrTableCell98.Dpi = 25.4!
        XrTableCell98.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell98.ForeColor = System.Drawing.Color.Black
        XrTableCell98.Multiline = True
        XrTableCell98.Name = "XrTableCell98"
        XrTableCell98.StylePriority.UseBackColor = False
        XrTableCell98.StylePriority.UseBorders = False
        XrTableCell98.StylePriority.UseFont = False
        XrTableCell98.StylePriority.UseForeColor = False
        XrTableCell98.StylePriority.UseTextAlignment = False
        XrTableCell98.Text = "XrTableCell98"
        XrTableCell98.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell98.Visible = False
        XrTableCell98.Weight = 0.048106766348846586R
        '
        'XrTableCell99
        '
        XrTableCell99.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell99.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrTableCell99.Dpi = 25.4!
        XrTableCell99.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell99.ForeColor = System.Drawing.Color.Black
        XrTableCell99.Multiline = True
        XrTableCell99.Name = "XrTableCell99"
        XrTableCell99.StylePriority.UseBackColor = False
        XrTableCell99.StylePriority.UseBorders = False
        XrTableCell99.StylePriority.UseFont = False
        XrTableCell99.StylePriority.UseForeColor = False
        XrTableCell99.StylePriority.UseTextAlignment = False
        XrTableCell99.Text = "XrTableCell99"
        XrTableCell99.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell99.Visible = False
        XrTableCell99.Weight = 0.04810682800247523R
        '
        'XrTableCell100
        '
        XrTableCell100.BackColor = System.Drawing.Color.WhiteSmoke
        XrTableCell100.Borders = DevExpress.XtraPrinting.BorderSide.None
        XrTableCell100.Dpi = 25.4!
        XrTableCell100.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrTableCell100.ForeColor = System.Drawing.Color.Black
        XrTableCell100.Multiline = True
        XrTableCell100.Name = "XrTableCell100"
        XrTableCell100.StylePriority.UseBackColor = False
        XrTableCell100.StylePriority.UseBorders = False
        XrTableCell100.StylePriority.UseFont = False
        XrTableCell100.StylePriority.UseForeColor = False
        XrTableCell100.StylePriority.UseTextAlignment = False
        XrTableCell100.Text = "XrTableCell100"
        XrTableCell100.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell100.Visible = False
        XrTableCell100.Weight = 0.048106058077378666R
        '
        'XrLabel4
        '
        XrLabel4.Dpi = 25.4!
        XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "CONCAT('Produkt: ', [1])")})
        XrLabel4.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        XrLabel4.Multiline = True
        XrLabel4.Name = "XrLabel4"
        XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        XrLabel4.SizeF = New System.Drawing.SizeF(100.41!, 5.0!)
        XrLabel4.StylePriority.UseFont = False
        XrLabel4.StylePriority.UseTextAlignment = False
        XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupFooterBand1
        '
        GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel5})
        GroupFooterBand1.Dpi = 25.4!
        GroupFooterBand1.HeightF = 5.0!
        GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'XrLabel5
        '
        XrLabel5.Dpi = 25.4!
        XrLabel5.ForeColor = System.Drawing.Color.Transparent
        XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(1.058341!, 0.0!)
        XrLabel5.Multiline = True
        XrLabel5.Name = "XrLabel5"
        XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        XrLabel5.SizeF = New System.Drawing.SizeF(25.4!, 5.0!)
        XrLabel5.StylePriority.UseForeColor = False
        XrLabel5.Text = "XrLabel5"
        '
        'DetailReport2
        '
        DetailReport2.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail3, ReportHeader2})
        DetailReport2.DataMember = "sqlHeader"
        DetailReport2.DataSource = Me.SqlDataSource1
        DetailReport2.Dpi = 25.4!
        DetailReport2.Level = 0
        DetailReport2.Name = "DetailReport2"
        '
        'Detail3
        '
        Detail3.Dpi = 25.4!
        Detail3.HeightF = 0.0!
        Detail3.HierarchyPrintOptions.Indent = 5.08!
        Detail3.Name = "Detail3"
        '
        'ReportHeader2
        '
        ReportHeader2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrTable3, XrTable1, XrTable2, lblÜberschrift})
        ReportHeader2.Dpi = 25.4!
        ReportHeader2.HeightF = 30.16667!
        ReportHeader2.Name = "ReportHeader2"
        '
        'DetailReport3
        '
        DetailReport3.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {DetailSummary, ReportHeader1, GroupHeaderSummary})
        DetailReport3.DataMember = "sqlSummary"
        DetailReport3.DataSource = Me.SqlDataSource1
        DetailReport3.Dpi = 25.4!
        DetailReport3.Level = 2
        DetailReport3.Name = "DetailReport3"
        '
        'DetailSummary
        '
        DetailSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrTableSummary})
        DetailSummary.Dpi = 25.4!
        DetailSummary.HeightF = 5.0!
        DetailSummary.HierarchyPrintOptions.Indent = 5.08!
        DetailSummary.KeepTogether = True
        DetailSummary.Name = "DetailSummary"
        '
        'XrTableSummary
        '
        XrTableSummary.BorderColor = System.Drawing.Color.LightGray
        XrTableSummary.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableSummary.Dpi = 25.4!
        XrTableSummary.LocationFloat = New DevExpress.Utils.PointFloat(8.074442E-06!, 0.0!)
        XrTableSummary.Name = "XrTableSummary"
        XrTableSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        XrTableSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {XrTableRow6})
        XrTableSummary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        XrTableSummary.StylePriority.UseBorderColor = False
        XrTableSummary.StylePriority.UseBorders = False
        '
        'XrTableRow6
        '
        XrTableRow6.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {XrTableCell101, XrTableCell102, XrTableCell103, XrTableCell104, XrTableCell105, XrTableCell106, XrTableCell107, XrTableCell108, XrTableCell109, XrTableCell110, XrTableCell111, XrTableCell112, XrTableCell113, XrTableCell114, XrTableCell115, XrTableCell116, XrTableCell117, XrTableCell118, XrTableCell119, XrTableCell120, XrTableCell121, XrTableCell122, XrTableCell123, XrTableCell124, XrTableCell125, XrTableCell126})
        XrTableRow6.Dpi = 25.4!
        XrTableRow6.Name = "XrTableRow6"
        XrTableRow6.Weight = 1.0R
        '
        'XrTableCell101
        '
        XrTableCell101.BackColor = System.Drawing.Color.Transparent
        XrTableCell101.BorderColor = System.Drawing.Color.LightGray
        XrTableCell101.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell101.Dpi = 25.4!
        XrTableCell101.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[2]")})
        XrTableCell101.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell101.Multiline = True
        XrTableCell101.Name = "XrTableCell101"
        XrTableCell101.StylePriority.UseBackColor = False
        XrTableCell101.StylePriority.UseBorderColor = False
        XrTableCell101.StylePriority.UseBorders = False
        XrTableCell101.StylePriority.UseFont = False
        XrTableCell101.StylePriority.UseTextAlignment = False
        XrTableCell101.Text = "XrTableCell21"
        XrTableCell101.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell101.Weight = 1.2251308833949437R
        '
        'XrTableCell102
        '
        XrTableCell102.BackColor = System.Drawing.Color.Transparent
        XrTableCell102.BorderColor = System.Drawing.Color.LightGray
        XrTableCell102.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell102.Dpi = 25.4!
        XrTableCell102.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[3]")})
        XrTableCell102.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell102.Multiline = True
        XrTableCell102.Name = "XrTableCell102"
        XrTableCell102.StylePriority.UseBackColor = False
        XrTableCell102.StylePriority.UseBorderColor = False
        XrTableCell102.StylePriority.UseBorders = False
        XrTableCell102.StylePriority.UseFont = False
        XrTableCell102.StylePriority.UseTextAlignment = False
        XrTableCell102.Text = "XrTableCell22"
        XrTableCell102.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell102.Weight = 1.2705061015450307R
        '
        'XrTableCell103
        '
        XrTableCell103.BackColor = System.Drawing.Color.Transparent
        XrTableCell103.BorderColor = System.Drawing.Color.LightGray
        XrTableCell103.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell103.Dpi = 25.4!
        XrTableCell103.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[4]")})
        XrTableCell103.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell103.Multiline = True
        XrTableCell103.Name = "XrTableCell103"
        XrTableCell103.StylePriority.UseBackColor = False
        XrTableCell103.StylePriority.UseBorderColor = False
        XrTableCell103.StylePriority.UseBorders = False
        XrTableCell103.StylePriority.UseFont = False
        XrTableCell103.StylePriority.UseTextAlignment = False
        XrTableCell103.Text = "XrTableCell23"
        XrTableCell103.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell103.Weight = 1.1108048487595494R
        '
        'XrTableCell104
        '
        XrTableCell104.BackColor = System.Drawing.Color.Transparent
        XrTableCell104.BorderColor = System.Drawing.Color.LightGray
        XrTableCell104.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell104.Dpi = 25.4!
        XrTableCell104.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[5]")})
        XrTableCell104.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell104.Multiline = True
        XrTableCell104.Name = "XrTableCell104"
        XrTableCell104.StylePriority.UseBackColor = False
        XrTableCell104.StylePriority.UseBorderColor = False
        XrTableCell104.StylePriority.UseBorders = False
        XrTableCell104.StylePriority.UseFont = False
        XrTableCell104.StylePriority.UseTextAlignment = False
        XrTableCell104.Text = "XrTableCell24"
        XrTableCell104.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell104.TextFormatString = "{0: #,0.000}"
        XrTableCell104.Weight = 1.1142231124463147R
        '
        'XrTableCell105
        '
        XrTableCell105.BackColor = System.Drawing.Color.Transparent
        XrTableCell105.BorderColor = System.Drawing.Color.LightGray
        XrTableCell105.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell105.Dpi = 25.4!
        XrTableCell105.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[6]")})
        XrTableCell105.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell105.Multiline = True
        XrTableCell105.Name = "XrTableCell105"
        XrTableCell105.StylePriority.UseBackColor = False
        XrTableCell105.StylePriority.UseBorderColor = False
        XrTableCell105.StylePriority.UseBorders = False
        XrTableCell105.StylePriority.UseFont = False
        XrTableCell105.StylePriority.UseTextAlignment = False
        XrTableCell105.Text = "XrTableCell25"
        XrTableCell105.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell105.Weight = 0.9312659827553021R
        '
        'XrTableCell106
        '
        XrTableCell106.BackColor = System.Drawing.Color.Transparent
        XrTableCell106.BorderColor = System.Drawing.Color.LightGray
        XrTableCell106.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell106.Dpi = 25.4!
        XrTableCell106.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[7]")})
        XrTableCell106.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell106.Multiline = True
        XrTableCell106.Name = "XrTableCell106"
        XrTableCell106.Padding = New DevExpress.XtraPrinting.PaddingInfo(1.0!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        XrTableCell106.StylePriority.UseBackColor = False
        XrTableCell106.StylePriority.UseBorderColor = False
        XrTableCell106.StylePriority.UseBorders = False
        XrTableCell106.StylePriority.UseFont = False
        XrTableCell106.StylePriority.UsePadding = False
        XrTableCell106.StylePriority.UseTextAlignment = False
        XrTableCell106.Text = "XrTableCell26"
        XrTableCell106.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell106.Weight = 3.0385884612418197R
        '
        'XrTableCell107
        '
        XrTableCell107.BackColor = System.Drawing.Color.Transparent
        XrTableCell107.BorderColor = System.Drawing.Color.LightGray
        XrTableCell107.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell107.Dpi = 25.4!
        XrTableCell107.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[8]")})
        XrTableCell107.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell107.Multiline = True
        XrTableCell107.Name = "XrTableCell107"
        XrTableCell107.StylePriority.UseBackColor = False
        XrTableCell107.StylePriority.UseBorderColor = False
        XrTableCell107.StylePriority.UseBorders = False
        XrTableCell107.StylePriority.UseFont = False
        XrTableCell107.StylePriority.UseTextAlignment = False
        XrTableCell107.Text = "XrTableCell27"
        XrTableCell107.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell107.Weight = 1.0347398248580066R
        '
        'XrTableCell108
        '
        XrTableCell108.BackColor = System.Drawing.Color.Transparent
        XrTableCell108.BorderColor = System.Drawing.Color.LightGray
        XrTableCell108.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell108.Dpi = 25.4!
        XrTableCell108.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[9]")})
        XrTableCell108.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell108.Multiline = True
        XrTableCell108.Name = "XrTableCell108"
        XrTableCell108.StylePriority.UseBackColor = False
        XrTableCell108.StylePriority.UseBorderColor = False
        XrTableCell108.StylePriority.UseBorders = False
        XrTableCell108.StylePriority.UseFont = False
        XrTableCell108.StylePriority.UseTextAlignment = False
        XrTableCell108.Text = "XrTableCell28"
        XrTableCell108.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrTableCell108.Weight = 1.0347398248580066R
        '
        'XrTableCell109
        '
        XrTableCell109.BackColor = System.Drawing.Color.Transparent
        XrTableCell109.BorderColor = System.Drawing.Color.LightGray
        XrTableCell109.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        XrTableCell109.Dpi = 25.4!
        XrTableCell109.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[10]")})
        XrTableCell109.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        XrTableCell109.Multiline = True
        XrTableCell109.Name = "XrTableCell109"
        XrTableCell109.StylePriority.UseBackColor = False
        XrTableCell109.StylePriority.UseBorderColor = False
        XrTableCell109.StylePriority.UseBorders = False
        XrTableCell109.StylePriority.UseFont = False
    End Sub
End Class
