Partial Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        '
        'XrTableCell140
        '
        Me.XrTableCell140.Name = "XrTableCell140"
        Me.XrTableCell140.StylePriority.UseBackColor = False
        Me.XrTableCell140.StylePriority.UseBorders = False
        Me.XrTableCell140.StylePriority.UseFont = False
        Me.XrTableCell140.StylePriority.UseForeColor = False
        Me.XrTableCell140.StylePriority.UseTextAlignment = False
        Me.XrTableCell140.Text = "XrTableCell88"
        Me.XrTableCell140.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell140.Weight = 1.1008908207178214R
        '
        'XrTableCell141
        '
        Me.XrTableCell141.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell141.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell141.Dpi = 25.4!
        Me.XrTableCell141.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell141.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell141.Multiline = True
        Me.XrTableCell141.Name = "XrTableCell141"
        Me.XrTableCell141.StylePriority.UseBackColor = False
        Me.XrTableCell141.StylePriority.UseBorders = False
        Me.XrTableCell141.StylePriority.UseFont = False
        Me.XrTableCell141.StylePriority.UseForeColor = False
        Me.XrTableCell141.StylePriority.UseTextAlignment = False
        Me.XrTableCell141.Text = "XrTableCell89"
        Me.XrTableCell141.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell141.Weight = 1.1008908207178214R
        '
        'XrTableCell142
        '
        Me.XrTableCell142.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell142.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell142.Dpi = 25.4!
        Me.XrTableCell142.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell142.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell142.Multiline = True
        Me.XrTableCell142.Name = "XrTableCell142"
        Me.XrTableCell142.StylePriority.UseBackColor = False
        Me.XrTableCell142.StylePriority.UseBorders = False
        Me.XrTableCell142.StylePriority.UseFont = False
        Me.XrTableCell142.StylePriority.UseForeColor = False
        Me.XrTableCell142.StylePriority.UseTextAlignment = False
        Me.XrTableCell142.Text = "XrTableCell90"
        Me.XrTableCell142.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell142.Weight = 1.1008908207178214R
        '
        'XrTableCell143
        '
        Me.XrTableCell143.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell143.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell143.Dpi = 25.4!
        Me.XrTableCell143.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell143.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell143.Multiline = True
        Me.XrTableCell143.Name = "XrTableCell143"
        Me.XrTableCell143.StylePriority.UseBackColor = False
        Me.XrTableCell143.StylePriority.UseBorders = False
        Me.XrTableCell143.StylePriority.UseFont = False
        Me.XrTableCell143.StylePriority.UseForeColor = False
        Me.XrTableCell143.StylePriority.UseTextAlignment = False
        Me.XrTableCell143.Text = "XrTableCell91"
        Me.XrTableCell143.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell143.Weight = 1.1008908207178214R
        '
        'XrTableCell144
        '
        Me.XrTableCell144.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell144.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell144.Dpi = 25.4!
        Me.XrTableCell144.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell144.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell144.Multiline = True
        Me.XrTableCell144.Name = "XrTableCell144"
        Me.XrTableCell144.StylePriority.UseBackColor = False
        Me.XrTableCell144.StylePriority.UseBorders = False
        Me.XrTableCell144.StylePriority.UseFont = False
        Me.XrTableCell144.StylePriority.UseForeColor = False
        Me.XrTableCell144.StylePriority.UseTextAlignment = False
        Me.XrTableCell144.Text = "XrTableCell92"
        Me.XrTableCell144.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell144.Weight = 1.1008908207178214R
        '
        'XrTableCell145
        '
        Me.XrTableCell145.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell145.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell145.Dpi = 25.4!
        Me.XrTableCell145.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell145.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell145.Multiline = True
        Me.XrTableCell145.Name = "XrTableCell145"
        Me.XrTableCell145.StylePriority.UseBackColor = False
        Me.XrTableCell145.StylePriority.UseBorders = False
        Me.XrTableCell145.StylePriority.UseFont = False
        Me.XrTableCell145.StylePriority.UseForeColor = False
        Me.XrTableCell145.StylePriority.UseTextAlignment = False
        Me.XrTableCell145.Text = "XrTableCell93"
        Me.XrTableCell145.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell145.Weight = 1.1008908207178214R
        '
        'XrTableCell146
        '
        Me.XrTableCell146.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell146.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell146.Dpi = 25.4!
        Me.XrTableCell146.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell146.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell146.Multiline = True
        Me.XrTableCell146.Name = "XrTableCell146"
        Me.XrTableCell146.StylePriority.UseBackColor = False
        Me.XrTableCell146.StylePriority.UseBorders = False
        Me.XrTableCell146.StylePriority.UseFont = False
        Me.XrTableCell146.StylePriority.UseForeColor = False
        Me.XrTableCell146.StylePriority.UseTextAlignment = False
        Me.XrTableCell146.Text = "XrTableCell94"
        Me.XrTableCell146.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell146.Weight = 1.1008908207178214R
        '
        'XrTableCell147
        '
        Me.XrTableCell147.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell147.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell147.Dpi = 25.4!
        Me.XrTableCell147.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell147.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell147.Multiline = True
        Me.XrTableCell147.Name = "XrTableCell147"
        Me.XrTableCell147.StylePriority.UseBackColor = False
        Me.XrTableCell147.StylePriority.UseBorders = False
        Me.XrTableCell147.StylePriority.UseFont = False
        Me.XrTableCell147.StylePriority.UseForeColor = False
        Me.XrTableCell147.StylePriority.UseTextAlignment = False
        Me.XrTableCell147.Text = "XrTableCell95"
        Me.XrTableCell147.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell147.Weight = 1.1008908207178214R
        '
        'XrTableCell148
        '
        Me.XrTableCell148.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell148.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell148.Dpi = 25.4!
        Me.XrTableCell148.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell148.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell148.Multiline = True
        Me.XrTableCell148.Name = "XrTableCell148"
        Me.XrTableCell148.StylePriority.UseBackColor = False
        Me.XrTableCell148.StylePriority.UseBorders = False
        Me.XrTableCell148.StylePriority.UseFont = False
        Me.XrTableCell148.StylePriority.UseForeColor = False
        Me.XrTableCell148.StylePriority.UseTextAlignment = False
        Me.XrTableCell148.Text = "XrTableCell96"
        Me.XrTableCell148.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell148.Visible = False
        Me.XrTableCell148.Weight = 0.048106058077378666R
        '
        'XrTableCell149
        '
        Me.XrTableCell149.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell149.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell149.Dpi = 25.4!
        Me.XrTableCell149.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell149.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell149.Multiline = True
        Me.XrTableCell149.Name = "XrTableCell149"
        Me.XrTableCell149.StylePriority.UseBackColor = False
        Me.XrTableCell149.StylePriority.UseBorders = False
        Me.XrTableCell149.StylePriority.UseFont = False
        Me.XrTableCell149.StylePriority.UseForeColor = False
        Me.XrTableCell149.StylePriority.UseTextAlignment = False
        Me.XrTableCell149.Text = "XrTableCell97"
        Me.XrTableCell149.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell149.Visible = False
        Me.XrTableCell149.Weight = 0.048106679648073136R
        '
        'XrTableCell150
        '
        Me.XrTableCell150.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell150.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell150.Dpi = 25.4!
        Me.XrTableCell150.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell150.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell150.Multiline = True
        Me.XrTableCell150.Name = "XrTableCell150"
        Me.XrTableCell150.StylePriority.UseBackColor = False
        Me.XrTableCell150.StylePriority.UseBorders = False
        Me.XrTableCell150.StylePriority.UseFont = False
        Me.XrTableCell150.StylePriority.UseForeColor = False
        Me.XrTableCell150.StylePriority.UseTextAlignment = False
        Me.XrTableCell150.Text = "XrTableCell98"
        Me.XrTableCell150.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell150.Visible = False
        Me.XrTableCell150.Weight = 0.04810685304651141R
        '
        'XrTableCell151
        '
        Me.XrTableCell151.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell151.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell151.Dpi = 25.4!
        Me.XrTableCell151.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell151.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell151.Multiline = True
        Me.XrTableCell151.Name = "XrTableCell151"
        Me.XrTableCell151.StylePriority.UseBackColor = False
        Me.XrTableCell151.StylePriority.UseBorders = False
        Me.XrTableCell151.StylePriority.UseFont = False
        Me.XrTableCell151.StylePriority.UseForeColor = False
        Me.XrTableCell151.StylePriority.UseTextAlignment = False
        Me.XrTableCell151.Text = "XrTableCell99"
        Me.XrTableCell151.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell151.Visible = False
        Me.XrTableCell151.Weight = 0.0481068280024759R
        '
        'XrTableCell152
        '
        Me.XrTableCell152.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell152.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell152.Dpi = 25.4!
        Me.XrTableCell152.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell152.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell152.Multiline = True
        Me.XrTableCell152.Name = "XrTableCell152"
        Me.XrTableCell152.StylePriority.UseBackColor = False
        Me.XrTableCell152.StylePriority.UseBorders = False
        Me.XrTableCell152.StylePriority.UseFont = False
        Me.XrTableCell152.StylePriority.UseForeColor = False
        Me.XrTableCell152.StylePriority.UseTextAlignment = False
        Me.XrTableCell152.Text = "XrTableCell100"
        Me.XrTableCell152.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell152.Visible = False
        Me.XrTableCell152.Weight = 0.048106058077378666R
        '
        'XrTable4Summary
        '
        Me.XrTable4Summary.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrTable4Summary.Dpi = 25.4!
        Me.XrTable4Summary.ForeColor = System.Drawing.Color.Black
        Me.XrTable4Summary.LocationFloat = New DevExpress.Utils.PointFloat(9.689331E-05!, 5.0!)
        Me.XrTable4Summary.Name = "XrTable4Summary"
        Me.XrTable4Summary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTable4Summary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow8})
        Me.XrTable4Summary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTable4Summary.StylePriority.UseBackColor = False
        Me.XrTable4Summary.StylePriority.UseForeColor = False
        '
        'XrTableRow8
        '
        Me.XrTableRow8.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrTableRow8.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell153, Me.XrTableCell154, Me.XrTableCell155, Me.XrTableCell156, Me.XrTableCell157, Me.XrTableCell158, Me.XrTableCell159, Me.XrTableCell160, Me.XrTableCell161, Me.XrTableCell162, Me.XrTableCell163, Me.XrTableCell164, Me.XrTableCell165, Me.XrTableCell166, Me.XrTableCell167, Me.XrTableCell168, Me.XrTableCell169, Me.XrTableCell170, Me.XrTableCell171, Me.XrTableCell172, Me.XrTableCell173, Me.XrTableCell174, Me.XrTableCell175, Me.XrTableCell176, Me.XrTableCell177, Me.XrTableCell178})
        Me.XrTableRow8.Dpi = 25.4!
        Me.XrTableRow8.ForeColor = System.Drawing.Color.Black
        Me.XrTableRow8.Name = "XrTableRow8"
        Me.XrTableRow8.StylePriority.UseBackColor = False
        Me.XrTableRow8.StylePriority.UseForeColor = False
        Me.XrTableRow8.Weight = 1.0R
        '
        'XrTableCell153
        '
        Me.XrTableCell153.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell153.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell153.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell153.Dpi = 25.4!
        Me.XrTableCell153.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell153.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell153.Multiline = True
        Me.XrTableCell153.Name = "XrTableCell153"
        Me.XrTableCell153.StylePriority.UseBackColor = False
        Me.XrTableCell153.StylePriority.UseBorderColor = False
        Me.XrTableCell153.StylePriority.UseBorders = False
        Me.XrTableCell153.StylePriority.UseFont = False
        Me.XrTableCell153.StylePriority.UseForeColor = False
        Me.XrTableCell153.StylePriority.UseTextAlignment = False
        Me.XrTableCell153.Text = "hh:mm:ss"
        Me.XrTableCell153.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell153.Weight = 1.2251308833949437R
        '
        'XrTableCell154
        '
        Me.XrTableCell154.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell154.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell154.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell154.Dpi = 25.4!
        Me.XrTableCell154.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell154.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell154.Multiline = True
        Me.XrTableCell154.Name = "XrTableCell154"
        Me.XrTableCell154.StylePriority.UseBackColor = False
        Me.XrTableCell154.StylePriority.UseBorderColor = False
        Me.XrTableCell154.StylePriority.UseBorders = False
        Me.XrTableCell154.StylePriority.UseFont = False
        Me.XrTableCell154.StylePriority.UseForeColor = False
        Me.XrTableCell154.StylePriority.UseTextAlignment = False
        Me.XrTableCell154.Text = "hh:mm:ss"
        Me.XrTableCell154.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell154.Weight = 1.2705061015450307R
        '
        'XrTableCell155
        '
        Me.XrTableCell155.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell155.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell155.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell155.Dpi = 25.4!
        Me.XrTableCell155.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell155.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell155.Multiline = True
        Me.XrTableCell155.Name = "XrTableCell155"
        Me.XrTableCell155.StylePriority.UseBackColor = False
        Me.XrTableCell155.StylePriority.UseBorderColor = False
        Me.XrTableCell155.StylePriority.UseBorders = False
        Me.XrTableCell155.StylePriority.UseFont = False
        Me.XrTableCell155.StylePriority.UseForeColor = False
        Me.XrTableCell155.StylePriority.UseTextAlignment = False
        Me.XrTableCell155.Text = "hh:mm:ss"
        Me.XrTableCell155.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell155.Weight = 1.1108048487595494R
        '
        'XrTableCell156
        '
        Me.XrTableCell156.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell156.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell156.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell156.Dpi = 25.4!
        Me.XrTableCell156.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell156.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell156.Multiline = True
        Me.XrTableCell156.Name = "XrTableCell156"
        Me.XrTableCell156.StylePriority.UseBackColor = False
        Me.XrTableCell156.StylePriority.UseBorderColor = False
        Me.XrTableCell156.StylePriority.UseBorders = False
        Me.XrTableCell156.StylePriority.UseFont = False
        Me.XrTableCell156.StylePriority.UseForeColor = False
        Me.XrTableCell156.StylePriority.UseTextAlignment = False
        Me.XrTableCell156.Text = "XrTableCell24"
        Me.XrTableCell156.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell156.Weight = 1.1142121376038054R
        '
        'XrTableCell157
        '
        Me.XrTableCell157.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell157.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell157.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell157.Dpi = 25.4!
        Me.XrTableCell157.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell157.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell157.Multiline = True
        Me.XrTableCell157.Name = "XrTableCell157"
        Me.XrTableCell157.StylePriority.UseBackColor = False
        Me.XrTableCell157.StylePriority.UseBorderColor = False
        Me.XrTableCell157.StylePriority.UseBorders = False
        Me.XrTableCell157.StylePriority.UseFont = False
        Me.XrTableCell157.StylePriority.UseForeColor = False
        Me.XrTableCell157.StylePriority.UseTextAlignment = False
        Me.XrTableCell157.Text = "XrTableCell25"
        Me.XrTableCell157.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell157.Weight = 0.9312673516632759R
        '
        'XrTableCell158
        '
        Me.XrTableCell158.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell158.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell158.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell158.Dpi = 25.4!
        Me.XrTableCell158.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell158.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell158.Multiline = True
        Me.XrTableCell158.Name = "XrTableCell158"
        Me.XrTableCell158.StylePriority.UseBackColor = False
        Me.XrTableCell158.StylePriority.UseBorderColor = False
        Me.XrTableCell158.StylePriority.UseBorders = False
        Me.XrTableCell158.StylePriority.UseFont = False
        Me.XrTableCell158.StylePriority.UseForeColor = False
        Me.XrTableCell158.StylePriority.UseTextAlignment = False
        Me.XrTableCell158.Text = "XrTableCell26"
        Me.XrTableCell158.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell158.Weight = 3.038590570265602R
        '
        'XrTableCell159
        '
        Me.XrTableCell159.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell159.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell159.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell159.Dpi = 25.4!
        Me.XrTableCell159.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell159.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell159.Multiline = True
        Me.XrTableCell159.Name = "XrTableCell159"
        Me.XrTableCell159.StylePriority.UseBackColor = False
        Me.XrTableCell159.StylePriority.UseBorderColor = False
        Me.XrTableCell159.StylePriority.UseBorders = False
        Me.XrTableCell159.StylePriority.UseFont = False
        Me.XrTableCell159.StylePriority.UseForeColor = False
        Me.XrTableCell159.StylePriority.UseTextAlignment = False
        Me.XrTableCell159.Text = "XrTableCell27"
        Me.XrTableCell159.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell159.Weight = 1.0347393641503688R
        '
        'XrTableCell160
        '
        Me.XrTableCell160.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell160.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell160.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell160.Dpi = 25.4!
        Me.XrTableCell160.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell160.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell160.Multiline = True
        Me.XrTableCell160.Name = "XrTableCell160"
        Me.XrTableCell160.StylePriority.UseBackColor = False
        Me.XrTableCell160.StylePriority.UseBorderColor = False
        Me.XrTableCell160.StylePriority.UseBorders = False
        Me.XrTableCell160.StylePriority.UseFont = False
        Me.XrTableCell160.StylePriority.UseForeColor = False
        Me.XrTableCell160.StylePriority.UseTextAlignment = False
        Me.XrTableCell160.Text = "XrTableCell28"
        Me.XrTableCell160.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell160.Weight = 1.0347393641503688R
        '
        'XrTableCell161
        '
        Me.XrTableCell161.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell161.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell161.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell161.Dpi = 25.4!
        Me.XrTableCell161.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell161.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell161.Multiline = True
        Me.XrTableCell161.Name = "XrTableCell161"
        Me.XrTableCell161.StylePriority.UseBackColor = False
        Me.XrTableCell161.StylePriority.UseBorderColor = False
        Me.XrTableCell161.StylePriority.UseBorders = False
        Me.XrTableCell161.StylePriority.UseFont = False
        Me.XrTableCell161.StylePriority.UseForeColor = False
        Me.XrTableCell161.StylePriority.UseTextAlignment = False
        Me.XrTableCell161.Text = "XrTableCell29"
        Me.XrTableCell161.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell161.Weight = 1.0347393641503688R
        '
        'XrTableCell162
        '
        Me.XrTableCell162.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell162.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell162.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell162.Dpi = 25.4!
        Me.XrTableCell162.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell162.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell162.Multiline = True
        Me.XrTableCell162.Name = "XrTableCell162"
        Me.XrTableCell162.StylePriority.UseBackColor = False
        Me.XrTableCell162.StylePriority.UseBorderColor = False
        Me.XrTableCell162.StylePriority.UseBorders = False
        Me.XrTableCell162.StylePriority.UseFont = False
        Me.XrTableCell162.StylePriority.UseForeColor = False
        Me.XrTableCell162.StylePriority.UseTextAlignment = False
        Me.XrTableCell162.Text = "XrTableCell30"
        Me.XrTableCell162.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell162.Weight = 1.0347393641503688R
        '
        'XrTableCell163
        '
        Me.XrTableCell163.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell163.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell163.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell163.Dpi = 25.4!
        Me.XrTableCell163.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell163.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell163.Multiline = True
        Me.XrTableCell163.Name = "XrTableCell163"
        Me.XrTableCell163.StylePriority.UseBackColor = False
        Me.XrTableCell163.StylePriority.UseBorderColor = False
        Me.XrTableCell163.StylePriority.UseBorders = False
        Me.XrTableCell163.StylePriority.UseFont = False
        Me.XrTableCell163.StylePriority.UseForeColor = False
        Me.XrTableCell163.StylePriority.UseTextAlignment = False
        Me.XrTableCell163.Text = "XrTableCell31"
        Me.XrTableCell163.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell163.Weight = 1.0347393641503688R
        '
        'XrTableCell164
        '
        Me.XrTableCell164.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell164.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell164.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell164.Dpi = 25.4!
        Me.XrTableCell164.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell164.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell164.Multiline = True
        Me.XrTableCell164.Name = "XrTableCell164"
        Me.XrTableCell164.StylePriority.UseBackColor = False
        Me.XrTableCell164.StylePriority.UseBorderColor = False
        Me.XrTableCell164.StylePriority.UseBorders = False
        Me.XrTableCell164.StylePriority.UseFont = False
        Me.XrTableCell164.StylePriority.UseForeColor = False
        Me.XrTableCell164.StylePriority.UseTextAlignment = False
        Me.XrTableCell164.Text = "XrTableCell32"
        Me.XrTableCell164.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell164.Weight = 1.0347393641503688R
        '
        'XrTableCell165
        '
        Me.XrTableCell165.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell165.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell165.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell165.Dpi = 25.4!
        Me.XrTableCell165.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell165.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell165.Multiline = True
        Me.XrTableCell165.Name = "XrTableCell165"
        Me.XrTableCell165.StylePriority.UseBackColor = False
        Me.XrTableCell165.StylePriority.UseBorderColor = False
        Me.XrTableCell165.StylePriority.UseBorders = False
        Me.XrTableCell165.StylePriority.UseFont = False
        Me.XrTableCell165.StylePriority.UseForeColor = False
        Me.XrTableCell165.StylePriority.UseTextAlignment = False
        Me.XrTableCell165.Text = "XrTableCell33"
        Me.XrTableCell165.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell165.Weight = 1.0347393641503688R
        '
        'XrTableCell166
        '
        Me.XrTableCell166.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell166.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell166.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell166.Dpi = 25.4!
        Me.XrTableCell166.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell166.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell166.Multiline = True
        Me.XrTableCell166.Name = "XrTableCell166"
        Me.XrTableCell166.StylePriority.UseBackColor = False
        Me.XrTableCell166.StylePriority.UseBorderColor = False
        Me.XrTableCell166.StylePriority.UseBorders = False
        Me.XrTableCell166.StylePriority.UseFont = False
        Me.XrTableCell166.StylePriority.UseForeColor = False
        Me.XrTableCell166.StylePriority.UseTextAlignment = False
        Me.XrTableCell166.Text = "XrTableCell34"
        Me.XrTableCell166.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell166.Weight = 1.0347393641503688R
        '
        'XrTableCell167
        '
        Me.XrTableCell167.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell167.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell167.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell167.Dpi = 25.4!
        Me.XrTableCell167.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell167.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell167.Multiline = True
        Me.XrTableCell167.Name = "XrTableCell167"
        Me.XrTableCell167.StylePriority.UseBackColor = False
        Me.XrTableCell167.StylePriority.UseBorderColor = False
        Me.XrTableCell167.StylePriority.UseBorders = False
        Me.XrTableCell167.StylePriority.UseFont = False
        Me.XrTableCell167.StylePriority.UseForeColor = False
        Me.XrTableCell167.StylePriority.UseTextAlignment = False
        Me.XrTableCell167.Text = "XrTableCell35"
        Me.XrTableCell167.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell167.Weight = 1.0347393641503688R
        '
        'XrTableCell168
        '
        Me.XrTableCell168.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell168.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell168.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell168.Dpi = 25.4!
        Me.XrTableCell168.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell168.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell168.Multiline = True
        Me.XrTableCell168.Name = "XrTableCell168"
        Me.XrTableCell168.StylePriority.UseBackColor = False
        Me.XrTableCell168.StylePriority.UseBorderColor = False
        Me.XrTableCell168.StylePriority.UseBorders = False
        Me.XrTableCell168.StylePriority.UseFont = False
        Me.XrTableCell168.StylePriority.UseForeColor = False
        Me.XrTableCell168.StylePriority.UseTextAlignment = False
        Me.XrTableCell168.Text = "XrTableCell36"
        Me.XrTableCell168.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell168.Weight = 1.0347393641503688R
        '
        'XrTableCell169
        '
        Me.XrTableCell169.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell169.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell169.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell169.Dpi = 25.4!
        Me.XrTableCell169.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell169.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell169.Multiline = True
        Me.XrTableCell169.Name = "XrTableCell169"
        Me.XrTableCell169.StylePriority.UseBackColor = False
        Me.XrTableCell169.StylePriority.UseBorderColor = False
        Me.XrTableCell169.StylePriority.UseBorders = False
        Me.XrTableCell169.StylePriority.UseFont = False
        Me.XrTableCell169.StylePriority.UseForeColor = False
        Me.XrTableCell169.StylePriority.UseTextAlignment = False
        Me.XrTableCell169.Text = "XrTableCell37"
        Me.XrTableCell169.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell169.Weight = 1.0347393641503688R
        '
        'XrTableCell170
        '
        Me.XrTableCell170.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell170.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell170.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell170.Dpi = 25.4!
        Me.XrTableCell170.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell170.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell170.Multiline = True
        Me.XrTableCell170.Name = "XrTableCell170"
        Me.XrTableCell170.StylePriority.UseBackColor = False
        Me.XrTableCell170.StylePriority.UseBorderColor = False
        Me.XrTableCell170.StylePriority.UseBorders = False
        Me.XrTableCell170.StylePriority.UseFont = False
        Me.XrTableCell170.StylePriority.UseForeColor = False
        Me.XrTableCell170.StylePriority.UseTextAlignment = False
        Me.XrTableCell170.Text = "XrTableCell38"
        Me.XrTableCell170.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell170.Weight = 1.0347393641503688R
        '
        'XrTableCell171
        '
        Me.XrTableCell171.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell171.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell171.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell171.Dpi = 25.4!
        Me.XrTableCell171.Font = New DevExpress.Drawing.DXFont("Arial", 6.5!)
        Me.XrTableCell171.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell171.Multiline = True
        Me.XrTableCell171.Name = "XrTableCell171"
        Me.XrTableCell171.StylePriority.UseBackColor = False
        Me.XrTableCell171.StylePriority.UseBorderColor = False
        Me.XrTableCell171.StylePriority.UseBorders = False
        Me.XrTableCell171.StylePriority.UseFont = False
        Me.XrTableCell171.StylePriority.UseForeColor = False
        Me.XrTableCell171.StylePriority.UseTextAlignment = False
        Me.XrTableCell171.Text = "XrTableCell39"
        Me.XrTableCell171.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell171.Weight = 1.0347393641503688R
        '
        'XrTableCell172
        '
        Me.XrTableCell172.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell172.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell172.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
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
        Me.XrTableCell173.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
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
    End Sub

End Class
