' Class whose constructor does nothing but call InitializeComponent; it declares no other members.
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Public Class rptBlankPage
    Sub New()
        InitializeComponent()
    End Sub

End Class
