Partial Class rptAuftragsblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
