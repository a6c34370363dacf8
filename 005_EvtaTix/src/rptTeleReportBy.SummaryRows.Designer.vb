Partial Public Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Me.XrTableCell109.StylePriority.UseTextAlignment = False
        Me.XrTableCell109.Text = "XrTableCell29"
        Me.XrTableCell109.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell109.Weight = 1.0347398248580066R
        '
        'XrTableCell110
        '
        Me.XrTableCell110.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell110.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell110.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell110.Dpi = 25.4!
        Me.XrTableCell110.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[11]")})
        Me.XrTableCell110.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell110.Multiline = True
        Me.XrTableCell110.Name = "XrTableCell110"
        Me.XrTableCell110.StylePriority.UseBackColor = False
        Me.XrTableCell110.StylePriority.UseBorderColor = False
        Me.XrTableCell110.StylePriority.UseBorders = False
        Me.XrTableCell110.StylePriority.UseFont = False
        Me.XrTableCell110.StylePriority.UseTextAlignment = False
        Me.XrTableCell110.Text = "XrTableCell30"
        Me.XrTableCell110.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell110.Weight = 1.0347398248580066R
        '
        'XrTableCell111
        '
        Me.XrTableCell111.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell111.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell111.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell111.Dpi = 25.4!
        Me.XrTableCell111.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[12]")})
        Me.XrTableCell111.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell111.Multiline = True
        Me.XrTableCell111.Name = "XrTableCell111"
        Me.XrTableCell111.StylePriority.UseBackColor = False
        Me.XrTableCell111.StylePriority.UseBorderColor = False
        Me.XrTableCell111.StylePriority.UseBorders = False
        Me.XrTableCell111.StylePriority.UseFont = False
        Me.XrTableCell111.StylePriority.UseTextAlignment = False
        Me.XrTableCell111.Text = "XrTableCell31"
        Me.XrTableCell111.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell111.Weight = 1.0347398248580066R
        '
        'XrTableCell112
        '
        Me.XrTableCell112.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell112.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell112.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell112.Dpi = 25.4!
        Me.XrTableCell112.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[13]")})
        Me.XrTableCell112.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell112.Multiline = True
        Me.XrTableCell112.Name = "XrTableCell112"
        Me.XrTableCell112.StylePriority.UseBackColor = False
        Me.XrTableCell112.StylePriority.UseBorderColor = False
        Me.XrTableCell112.StylePriority.UseBorders = False
        Me.XrTableCell112.StylePriority.UseFont = False
        Me.XrTableCell112.StylePriority.UseTextAlignment = False
        Me.XrTableCell112.Text = "XrTableCell32"
        Me.XrTableCell112.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell112.Weight = 1.0347398248580066R
        '
        'XrTableCell113
        '
        Me.XrTableCell113.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell113.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell113.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell113.Dpi = 25.4!
        Me.XrTableCell113.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[14]")})
        Me.XrTableCell113.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell113.Multiline = True
        Me.XrTableCell113.Name = "XrTableCell113"
        Me.XrTableCell113.StylePriority.UseBackColor = False
        Me.XrTableCell113.StylePriority.UseBorderColor = False
        Me.XrTableCell113.StylePriority.UseBorders = False
        Me.XrTableCell113.StylePriority.UseFont = False
        Me.XrTableCell113.StylePriority.UseTextAlignment = False
        Me.XrTableCell113.Text = "XrTableCell33"
        Me.XrTableCell113.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell113.Weight = 1.0347398248580066R
        '
        'XrTableCell114
        '
        Me.XrTableCell114.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell114.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell114.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell114.Dpi = 25.4!
        Me.XrTableCell114.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[15]")})
        Me.XrTableCell114.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell114.Multiline = True
        Me.XrTableCell114.Name = "XrTableCell114"
        Me.XrTableCell114.StylePriority.UseBackColor = False
        Me.XrTableCell114.StylePriority.UseBorderColor = False
        Me.XrTableCell114.StylePriority.UseBorders = False
        Me.XrTableCell114.StylePriority.UseFont = False
        Me.XrTableCell114.StylePriority.UseTextAlignment = False
        Me.XrTableCell114.Text = "XrTableCell34"
        Me.XrTableCell114.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell114.Weight = 1.0347398248580066R
        '
        'XrTableCell115
        '
        Me.XrTableCell115.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell115.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell115.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell115.Dpi = 25.4!
        Me.XrTableCell115.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[16]")})
        Me.XrTableCell115.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell115.Multiline = True
        Me.XrTableCell115.Name = "XrTableCell115"
        Me.XrTableCell115.StylePriority.UseBackColor = False
        Me.XrTableCell115.StylePriority.UseBorderColor = False
        Me.XrTableCell115.StylePriority.UseBorders = False
        Me.XrTableCell115.StylePriority.UseFont = False
        Me.XrTableCell115.StylePriority.UseTextAlignment = False
        Me.XrTableCell115.Text = "XrTableCell35"
        Me.XrTableCell115.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell115.Weight = 1.0347398248580066R
        '
        'XrTableCell116
        '
        Me.XrTableCell116.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell116.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell116.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell116.Dpi = 25.4!
        Me.XrTableCell116.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[17]")})
        Me.XrTableCell116.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell116.Multiline = True
        Me.XrTableCell116.Name = "XrTableCell116"
        Me.XrTableCell116.StylePriority.UseBackColor = False
        Me.XrTableCell116.StylePriority.UseBorderColor = False
        Me.XrTableCell116.StylePriority.UseBorders = False
        Me.XrTableCell116.StylePriority.UseFont = False
        Me.XrTableCell116.StylePriority.UseTextAlignment = False
        Me.XrTableCell116.Text = "XrTableCell36"
        Me.XrTableCell116.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell116.Weight = 1.0347398248580066R
        '
        'XrTableCell117
        '
        Me.XrTableCell117.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell117.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell117.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell117.Dpi = 25.4!
        Me.XrTableCell117.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[18]")})
        Me.XrTableCell117.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell117.Multiline = True
        Me.XrTableCell117.Name = "XrTableCell117"
        Me.XrTableCell117.StylePriority.UseBackColor = False
        Me.XrTableCell117.StylePriority.UseBorderColor = False
        Me.XrTableCell117.StylePriority.UseBorders = False
        Me.XrTableCell117.StylePriority.UseFont = False
        Me.XrTableCell117.StylePriority.UseTextAlignment = False
        Me.XrTableCell117.Text = "XrTableCell37"
        Me.XrTableCell117.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell117.Weight = 1.0347398248580066R
        '
        'XrTableCell118
        '
        Me.XrTableCell118.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell118.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell118.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell118.Dpi = 25.4!
        Me.XrTableCell118.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[19]")})
        Me.XrTableCell118.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell118.Multiline = True
        Me.XrTableCell118.Name = "XrTableCell118"
        Me.XrTableCell118.StylePriority.UseBackColor = False
        Me.XrTableCell118.StylePriority.UseBorderColor = False
        Me.XrTableCell118.StylePriority.UseBorders = False
        Me.XrTableCell118.StylePriority.UseFont = False
        Me.XrTableCell118.StylePriority.UseTextAlignment = False
        Me.XrTableCell118.Text = "XrTableCell38"
        Me.XrTableCell118.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell118.Weight = 1.0347398248580066R
        '
        'XrTableCell119
        '
        Me.XrTableCell119.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell119.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell119.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell119.Dpi = 25.4!
        Me.XrTableCell119.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[20]")})
        Me.XrTableCell119.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell119.Multiline = True
        Me.XrTableCell119.Name = "XrTableCell119"
        Me.XrTableCell119.StylePriority.UseBackColor = False
        Me.XrTableCell119.StylePriority.UseBorderColor = False
        Me.XrTableCell119.StylePriority.UseBorders = False
        Me.XrTableCell119.StylePriority.UseFont = False
        Me.XrTableCell119.StylePriority.UseTextAlignment = False
        Me.XrTableCell119.Text = "XrTableCell39"
        Me.XrTableCell119.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell119.Weight = 1.0347398248580066R
        '
        'XrTableCell120
        '
        Me.XrTableCell120.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell120.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell120.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell120.Dpi = 25.4!
        Me.XrTableCell120.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[21]")})
        Me.XrTableCell120.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell120.Multiline = True
        Me.XrTableCell120.Name = "XrTableCell120"
        Me.XrTableCell120.StylePriority.UseBackColor = False
        Me.XrTableCell120.StylePriority.UseBorderColor = False
        Me.XrTableCell120.StylePriority.UseBorders = False
        Me.XrTableCell120.StylePriority.UseFont = False
        Me.XrTableCell120.StylePriority.UseTextAlignment = False
        Me.XrTableCell120.Text = "XrTableCell40"
        Me.XrTableCell120.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell120.Weight = 1.0347398248580066R
        '
        'XrTableCell121
        '
        Me.XrTableCell121.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell121.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell121.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
                    Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell121.Dpi = 25.4!
        Me.XrTableCell121.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[22]")})
        Me.XrTableCell121.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell121.Multiline = True
        Me.XrTableCell121.Name = "XrTableCell121"
        Me.XrTableCell121.StylePriority.UseBackColor = False
        Me.XrTableCell121.StylePriority.UseBorderColor = False
        Me.XrTableCell121.StylePriority.UseBorders = False
        Me.XrTableCell121.StylePriority.UseFont = False
        Me.XrTableCell121.StylePriority.UseTextAlignment = False
        Me.XrTableCell121.Text = "XrTableCell41"
        Me.XrTableCell121.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell121.Weight = 1.0347398248580066R
        '
        'XrTableCell122
        '
        Me.XrTableCell122.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell122.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell122.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell122.Dpi = 25.4!
        Me.XrTableCell122.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[23]")})
        Me.XrTableCell122.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell122.Multiline = True
        Me.XrTableCell122.Name = "XrTableCell122"
        Me.XrTableCell122.StylePriority.UseBackColor = False
        Me.XrTableCell122.StylePriority.UseBorderColor = False
        Me.XrTableCell122.StylePriority.UseBorders = False
        Me.XrTableCell122.StylePriority.UseFont = False
        Me.XrTableCell122.StylePriority.UseTextAlignment = False
        Me.XrTableCell122.Text = "XrTableCell42"
        Me.XrTableCell122.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell122.Visible = False
        Me.XrTableCell122.Weight = 0.04521869580220983R
        '
        'XrTableCell123
        '
        Me.XrTableCell123.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell123.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell123.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell123.Dpi = 25.4!
        Me.XrTableCell123.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[24]")})
        Me.XrTableCell123.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell123.Multiline = True
        Me.XrTableCell123.Name = "XrTableCell123"
        Me.XrTableCell123.StylePriority.UseBackColor = False
        Me.XrTableCell123.StylePriority.UseBorderColor = False
        Me.XrTableCell123.StylePriority.UseBorders = False
        Me.XrTableCell123.StylePriority.UseFont = False
        Me.XrTableCell123.StylePriority.UseTextAlignment = False
        Me.XrTableCell123.Text = "XrTableCell43"
        Me.XrTableCell123.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell123.Visible = False
        Me.XrTableCell123.Weight = 0.04521608817982692R
        '
        'XrTableCell124
        '
        Me.XrTableCell124.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell124.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell124.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell124.Dpi = 25.4!
        Me.XrTableCell124.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[25]")})
        Me.XrTableCell124.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell124.Multiline = True
        Me.XrTableCell124.Name = "XrTableCell124"
        Me.XrTableCell124.StylePriority.UseBackColor = False
        Me.XrTableCell124.StylePriority.UseBorderColor = False
        Me.XrTableCell124.StylePriority.UseBorders = False
        Me.XrTableCell124.StylePriority.UseFont = False
        Me.XrTableCell124.StylePriority.UseTextAlignment = False
        Me.XrTableCell124.Text = "XrTableCell44"
        Me.XrTableCell124.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell124.Visible = False
        Me.XrTableCell124.Weight = 0.04521608818107836R
        '
        'XrTableCell125
        '
        Me.XrTableCell125.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell125.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell125.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell125.Dpi = 25.4!
        Me.XrTableCell125.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[26]")})
        Me.XrTableCell125.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell125.Multiline = True
        Me.XrTableCell125.Name = "XrTableCell125"
        Me.XrTableCell125.StylePriority.UseBackColor = False
        Me.XrTableCell125.StylePriority.UseBorderColor = False
        Me.XrTableCell125.StylePriority.UseBorders = False
        Me.XrTableCell125.StylePriority.UseFont = False
        Me.XrTableCell125.StylePriority.UseTextAlignment = False
        Me.XrTableCell125.Text = "XrTableCell45"
        Me.XrTableCell125.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell125.Visible = False
        Me.XrTableCell125.Weight = 0.04521608817940925R
        '
        'XrTableCell126
        '
        Me.XrTableCell126.BackColor = System.Drawing.Color.Transparent
        Me.XrTableCell126.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableCell126.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableCell126.Dpi = 25.4!
        Me.XrTableCell126.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[27]")})
        Me.XrTableCell126.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        Me.XrTableCell126.Multiline = True
        Me.XrTableCell126.Name = "XrTableCell126"
        Me.XrTableCell126.StylePriority.UseBackColor = False
        Me.XrTableCell126.StylePriority.UseBorderColor = False
        Me.XrTableCell126.StylePriority.UseBorders = False
        Me.XrTableCell126.StylePriority.UseFont = False
        Me.XrTableCell126.StylePriority.UseTextAlignment = False
        Me.XrTableCell126.Text = "XrTableCell46"
        Me.XrTableCell126.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell126.Visible = False
        Me.XrTableCell126.Weight = 0.04521581641549621R
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3})
        Me.ReportHeader1.Dpi = 25.4!
        Me.ReportHeader1.HeightF = 11.64167!
        Me.ReportHeader1.KeepTogether = True
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'XrLabel3
        '
        Me.XrLabel3.Dpi = 25.4!
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(9.689331E-05!, 5.79967!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(25.4!, 5.842!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.Text = "Summen"
        '
        'GroupHeaderSummary
        '
        Me.GroupHeaderSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableGroupsSummary, Me.XrTable4Summary})
        Me.GroupHeaderSummary.Dpi = 25.4!
        Me.GroupHeaderSummary.HeightF = 10.0!
        Me.GroupHeaderSummary.KeepTogether = True
        Me.GroupHeaderSummary.Name = "GroupHeaderSummary"
        '
        'XrTableGroupsSummary
        '
        Me.XrTableGroupsSummary.BorderColor = System.Drawing.Color.LightGray
        Me.XrTableGroupsSummary.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableGroupsSummary.Dpi = 25.4!
        Me.XrTableGroupsSummary.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableGroupsSummary.Name = "XrTableGroupsSummary"
        Me.XrTableGroupsSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(0.5291666!, 0.5291666!, 0.0!, 0.0!, 25.4!)
        Me.XrTableGroupsSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow7})
        Me.XrTableGroupsSummary.SizeF = New System.Drawing.SizeF(286.0!, 5.0!)
        Me.XrTableGroupsSummary.StylePriority.UseBackColor = False
        Me.XrTableGroupsSummary.StylePriority.UseBorderColor = False
        Me.XrTableGroupsSummary.StylePriority.UseBorders = False
        Me.XrTableGroupsSummary.StylePriority.UseForeColor = False
        '
        'XrTableRow7
        '
        Me.XrTableRow7.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell127, Me.XrTableCell128, Me.XrTableCell129, Me.XrTableCell130, Me.XrTableCell131, Me.XrTableCell132, Me.XrTableCell133, Me.XrTableCell134, Me.XrTableCell135, Me.XrTableCell136, Me.XrTableCell137, Me.XrTableCell138, Me.XrTableCell139, Me.XrTableCell140, Me.XrTableCell141, Me.XrTableCell142, Me.XrTableCell143, Me.XrTableCell144, Me.XrTableCell145, Me.XrTableCell146, Me.XrTableCell147, Me.XrTableCell148, Me.XrTableCell149, Me.XrTableCell150, Me.XrTableCell151, Me.XrTableCell152})
        Me.XrTableRow7.Dpi = 25.4!
        Me.XrTableRow7.Name = "XrTableRow7"
        Me.XrTableRow7.StylePriority.UseBackColor = False
        Me.XrTableRow7.StylePriority.UseForeColor = False
        Me.XrTableRow7.Weight = 1.0R
        '
        'XrTableCell127
        '
        Me.XrTableCell127.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell127.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell127.Dpi = 25.4!
        Me.XrTableCell127.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell127.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell127.Multiline = True
        Me.XrTableCell127.Name = "XrTableCell127"
        Me.XrTableCell127.StylePriority.UseBackColor = False
        Me.XrTableCell127.StylePriority.UseBorders = False
        Me.XrTableCell127.StylePriority.UseFont = False
        Me.XrTableCell127.StylePriority.UseForeColor = False
        Me.XrTableCell127.StylePriority.UseTextAlignment = False
        Me.XrTableCell127.Text = "XrTableCell75"
        Me.XrTableCell127.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell127.Weight = 1.303453752480567R
        '
        'XrTableCell128
        '
        Me.XrTableCell128.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell128.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell128.Dpi = 25.4!
        Me.XrTableCell128.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell128.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell128.Multiline = True
        Me.XrTableCell128.Name = "XrTableCell128"
        Me.XrTableCell128.StylePriority.UseBackColor = False
        Me.XrTableCell128.StylePriority.UseBorders = False
        Me.XrTableCell128.StylePriority.UseFont = False
        Me.XrTableCell128.StylePriority.UseForeColor = False
        Me.XrTableCell128.StylePriority.UseTextAlignment = False
        Me.XrTableCell128.Text = "XrTableCell76"
        Me.XrTableCell128.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell128.Weight = 1.3517288392690732R
        '
        'XrTableCell129
        '
        Me.XrTableCell129.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell129.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell129.Dpi = 25.4!
        Me.XrTableCell129.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell129.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell129.Multiline = True
        Me.XrTableCell129.Name = "XrTableCell129"
        Me.XrTableCell129.StylePriority.UseBackColor = False
        Me.XrTableCell129.StylePriority.UseBorders = False
        Me.XrTableCell129.StylePriority.UseFont = False
        Me.XrTableCell129.StylePriority.UseForeColor = False
        Me.XrTableCell129.StylePriority.UseTextAlignment = False
        Me.XrTableCell129.Text = "XrTableCell77"
        Me.XrTableCell129.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell129.Weight = 1.1818185674738513R
        '
        'XrTableCell130
        '
        Me.XrTableCell130.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell130.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell130.Dpi = 25.4!
        Me.XrTableCell130.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell130.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell130.Multiline = True
        Me.XrTableCell130.Name = "XrTableCell130"
        Me.XrTableCell130.StylePriority.UseBackColor = False
        Me.XrTableCell130.StylePriority.UseBorders = False
        Me.XrTableCell130.StylePriority.UseFont = False
        Me.XrTableCell130.StylePriority.UseForeColor = False
        Me.XrTableCell130.StylePriority.UseTextAlignment = False
        Me.XrTableCell130.Text = "Strecke"
        Me.XrTableCell130.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell130.Weight = 1.1854553220852737R
        '
        'XrTableCell131
        '
        Me.XrTableCell131.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell131.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell131.Dpi = 25.4!
        Me.XrTableCell131.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell131.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell131.Multiline = True
        Me.XrTableCell131.Name = "XrTableCell131"
        Me.XrTableCell131.StylePriority.UseBackColor = False
        Me.XrTableCell131.StylePriority.UseBorders = False
        Me.XrTableCell131.StylePriority.UseFont = False
        Me.XrTableCell131.StylePriority.UseForeColor = False
        Me.XrTableCell131.StylePriority.UseTextAlignment = False
        Me.XrTableCell131.Text = "Baulast"
        Me.XrTableCell131.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell131.Weight = 0.9908034720167004R
        '
        'XrTableCell132
        '
        Me.XrTableCell132.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell132.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell132.Dpi = 25.4!
        Me.XrTableCell132.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell132.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell132.Multiline = True
        Me.XrTableCell132.Name = "XrTableCell132"
        Me.XrTableCell132.StylePriority.UseBackColor = False
        Me.XrTableCell132.StylePriority.UseBorders = False
        Me.XrTableCell132.StylePriority.UseFont = False
        Me.XrTableCell132.StylePriority.UseForeColor = False
        Me.XrTableCell132.StylePriority.UseTextAlignment = False
        Me.XrTableCell132.Text = "Standzeit"
        Me.XrTableCell132.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell132.Weight = 3.232845259055395R
        '
        'XrTableCell133
        '
        Me.XrTableCell133.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell133.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell133.Dpi = 25.4!
        Me.XrTableCell133.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell133.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell133.Multiline = True
        Me.XrTableCell133.Name = "XrTableCell133"
        Me.XrTableCell133.StylePriority.UseBackColor = False
        Me.XrTableCell133.StylePriority.UseBorders = False
        Me.XrTableCell133.StylePriority.UseFont = False
        Me.XrTableCell133.StylePriority.UseForeColor = False
        Me.XrTableCell133.StylePriority.UseTextAlignment = False
        Me.XrTableCell133.Text = "XrTableCell81"
        Me.XrTableCell133.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell133.Weight = 1.1008908207178214R
        '
        'XrTableCell134
        '
        Me.XrTableCell134.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell134.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell134.Dpi = 25.4!
        Me.XrTableCell134.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell134.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell134.Multiline = True
        Me.XrTableCell134.Name = "XrTableCell134"
        Me.XrTableCell134.StylePriority.UseBackColor = False
        Me.XrTableCell134.StylePriority.UseBorders = False
        Me.XrTableCell134.StylePriority.UseFont = False
        Me.XrTableCell134.StylePriority.UseForeColor = False
        Me.XrTableCell134.StylePriority.UseTextAlignment = False
        Me.XrTableCell134.Text = "XrTableCell82"
        Me.XrTableCell134.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell134.Weight = 1.1008908207178214R
        '
        'XrTableCell135
        '
        Me.XrTableCell135.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell135.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell135.Dpi = 25.4!
        Me.XrTableCell135.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell135.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell135.Multiline = True
        Me.XrTableCell135.Name = "XrTableCell135"
        Me.XrTableCell135.StylePriority.UseBackColor = False
        Me.XrTableCell135.StylePriority.UseBorders = False
        Me.XrTableCell135.StylePriority.UseFont = False
        Me.XrTableCell135.StylePriority.UseForeColor = False
        Me.XrTableCell135.StylePriority.UseTextAlignment = False
        Me.XrTableCell135.Text = "XrTableCell83"
        Me.XrTableCell135.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell135.Weight = 1.1008908207178214R
        '
        'XrTableCell136
        '
        Me.XrTableCell136.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell136.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell136.Dpi = 25.4!
        Me.XrTableCell136.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell136.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell136.Multiline = True
        Me.XrTableCell136.Name = "XrTableCell136"
        Me.XrTableCell136.StylePriority.UseBackColor = False
        Me.XrTableCell136.StylePriority.UseBorders = False
        Me.XrTableCell136.StylePriority.UseFont = False
        Me.XrTableCell136.StylePriority.UseForeColor = False
        Me.XrTableCell136.StylePriority.UseTextAlignment = False
        Me.XrTableCell136.Text = "XrTableCell84"
        Me.XrTableCell136.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell136.Weight = 1.1008908207178214R
        '
        'XrTableCell137
        '
        Me.XrTableCell137.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell137.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell137.Dpi = 25.4!
        Me.XrTableCell137.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell137.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell137.Multiline = True
        Me.XrTableCell137.Name = "XrTableCell137"
        Me.XrTableCell137.StylePriority.UseBackColor = False
        Me.XrTableCell137.StylePriority.UseBorders = False
        Me.XrTableCell137.StylePriority.UseFont = False
        Me.XrTableCell137.StylePriority.UseForeColor = False
        Me.XrTableCell137.StylePriority.UseTextAlignment = False
        Me.XrTableCell137.Text = "XrTableCell85"
        Me.XrTableCell137.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell137.Weight = 1.1008908207178214R
        '
        'XrTableCell138
        '
        Me.XrTableCell138.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell138.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell138.Dpi = 25.4!
        Me.XrTableCell138.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell138.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell138.Multiline = True
        Me.XrTableCell138.Name = "XrTableCell138"
        Me.XrTableCell138.StylePriority.UseBackColor = False
        Me.XrTableCell138.StylePriority.UseBorders = False
        Me.XrTableCell138.StylePriority.UseFont = False
        Me.XrTableCell138.StylePriority.UseForeColor = False
        Me.XrTableCell138.StylePriority.UseTextAlignment = False
        Me.XrTableCell138.Text = "XrTableCell86"
        Me.XrTableCell138.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell138.Weight = 1.1008908207178214R
        '
        'XrTableCell139
        '
        Me.XrTableCell139.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell139.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell139.Dpi = 25.4!
        Me.XrTableCell139.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell139.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell139.Multiline = True
        Me.XrTableCell139.Name = "XrTableCell139"
        Me.XrTableCell139.StylePriority.UseBackColor = False
        Me.XrTableCell139.StylePriority.UseBorders = False
        Me.XrTableCell139.StylePriority.UseFont = False
        Me.XrTableCell139.StylePriority.UseForeColor = False
        Me.XrTableCell139.StylePriority.UseTextAlignment = False
        Me.XrTableCell139.Text = "XrTableCell87"
        Me.XrTableCell139.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell139.Weight = 1.1008908207178214R
        '
        'XrTableCell140
        '
        Me.XrTableCell140.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableCell140.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
                    Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell140.Dpi = 25.4!
        Me.XrTableCell140.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell140.ForeColor = System.Drawing.Color.Black
        Me.XrTableCell140.Multiline = True
    End Sub

End Class
