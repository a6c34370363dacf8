Partial Class rptUnfallblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
