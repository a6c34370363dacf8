Imports System.Drawing.Printing
Imports DevExpress.XtraReports.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptBlankPage
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Report Designer
    ' It can be modified using the Report Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        XrLabel = New DevExpress.XtraReports.UI.XRLabel()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        TopMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel})
        TopMargin.Name = "TopMargin"
        XrLabel.LocationFloat = New DevExpress.Utils.PointFloat(203.125F, 54.16667F)
        XrLabel.Multiline = True
        XrLabel.Name = "XrLabel"
        XrLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0F, 2.0F, 0.0F, 0.0F, 100.0F)
        XrLabel.SizeF = New System.Drawing.SizeF(140.625F, 26.04167F)
        BottomMargin.HeightF = 65.0F
        BottomMargin.Name = "BottomMargin"
        Detail.Name = "Detail"
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {TopMargin, BottomMargin, Detail})
        Font = New DevExpress.Drawing.DXFont("Arial", 9.75F)
        Margins = New DevExpress.Drawing.DXMargins(100.0F, 100.0F, 100.0F, 65.0F)
        PageHeight = 1169
        PageWidth = 827
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Version = "21.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As TopMarginBand
    Friend WithEvents XrLabel As XRLabel
    Friend WithEvents BottomMargin As BottomMarginBand
    Friend WithEvents Detail As DetailBand
End Class
