' Layout of rptTeleReportFilterByStreet: header from sqlHeader, the
' catalogue/unit header rebuilt by ReportHelpers.BuildHeader from sqlColumns, the street rows
' (sqlResults), the product sums (sqlProduktsummen) and the grand total (sqlGesamt).
Partial Class rptTeleReportFilterByStreet
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer
    Friend WithEvents GroupHeaderBand2 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrTableResults As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowResults As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableProdukte As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowProdukte As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents DetailReport2 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail3 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrTableGesamt As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowGesamt As DevExpress.XtraReports.UI.XRTableRow

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery2 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery3 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery4 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery5 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.lblDatumFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.txtFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSeiteFußzeile = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.lblÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail2 = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupHeaderBand2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupFooterBand2 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTable4 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowHeader1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableGroups = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow4 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableResults = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowResults = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableProdukte = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowProdukte = New DevExpress.XtraReports.UI.XRTableRow()
        Me.DetailReport2 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail3 = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableGesamt = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowGesamt = New DevExpress.XtraReports.UI.XRTableRow()
        '
        'SqlDataSource1: die Abfragen werden in DataSourceDemanded auf die Tabellen des Benutzers gesetzt
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "sqlHeader"
        CustomSqlQuery1.Sql = "SELECT * FROM " & strTableName1 & ";"
        CustomSqlQuery2.Name = "sqlColumns"
        CustomSqlQuery2.Sql = "SELECT * FROM " & strTableName2 & ";"
        CustomSqlQuery3.Name = "sqlResults"
        CustomSqlQuery3.Sql = "SELECT * FROM " & strTableName3 & ";"
        CustomSqlQuery4.Name = "sqlProduktsummen"
        CustomSqlQuery4.Sql = "SELECT * FROM " & strTableName4 & ";"
        CustomSqlQuery5.Name = "sqlGesamt"
        CustomSqlQuery5.Sql = "SELECT * FROM " & strTableName4 & ";"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1, CustomSqlQuery2, CustomSqlQuery3, CustomSqlQuery4, CustomSqlQuery5})
        '
        'TopMargin / BottomMargin
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 8.2!
        NeuerSeitenfuss(Me.BottomMargin, Me.lblDatumFußzeile, Me.txtFußzeile, Me.lblSeiteFußzeile)
        '
        'Detail: Kopf aus sqlHeader
        '
        NeuesLabel(Me.lblÜberschrift, "lblÜberschrift", "Einsatzbericht gefiltert nach Straßen", 0.0!, 0.0!, LayoutBreite, 8.0!, 14.0!, True)
        NeueTabelle(Me.XrTable1, "XrTable1", Me.XrTableRow1, "XrTableRow1", New DevExpress.XtraReports.UI.XRTableCell() {
            NeueZelle(Me.XrTableCell1, "XrTableCell1", "Datum:"),
            NeueZelle(Me.XrTableCell2, "XrTableCell2", "", "startDatum"),
            NeueZelle(Me.XrTableCell3, "XrTableCell3", "Stelle:"),
            NeueZelle(Me.XrTableCell4, "XrTableCell4", "", "Stelle")}, 0.0!, 10.0!)
        NeueTabelle(Me.XrTable2, "XrTable2", Me.XrTableRow2, "XrTableRow2", New DevExpress.XtraReports.UI.XRTableCell() {
            NeueZelle(Me.XrTableCell5, "XrTableCell5", "Produkte:"),
            NeueZelle(Me.XrTableCell6, "XrTableCell6", "", "Produkte"),
            NeueZelle(Me.XrTableCell7, "XrTableCell7", "Fahrzeug:"),
            NeueZelle(Me.XrTableCell8, "XrTableCell8", "", "Fahrzeugname")}, 0.0!, 15.0!)
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 22.0!
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblÜberschrift, Me.XrTable1, Me.XrTable2})
        '
        'DetailReport1: Kopf (Kataloge/Einheiten, neu aufgebaut in GroupHeaderBand2_BeforePrint) und Straßenzeilen
        '
        Dim zellenGruppen As New List(Of DevExpress.XtraReports.UI.XRTableCell)
        Me.XrTableCell9 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell9") : zellenGruppen.Add(Me.XrTableCell9)
        Me.XrTableCell10 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell10") : zellenGruppen.Add(Me.XrTableCell10)
        Me.XrTableCell11 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell11") : zellenGruppen.Add(Me.XrTableCell11)
        Me.XrTableCell12 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell12") : zellenGruppen.Add(Me.XrTableCell12)
        Me.XrTableCell13 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell13") : zellenGruppen.Add(Me.XrTableCell13)
        Me.XrTableCell14 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell14") : zellenGruppen.Add(Me.XrTableCell14)
        Me.XrTableCell15 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell15") : zellenGruppen.Add(Me.XrTableCell15)
        Me.XrTableCell16 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell16") : zellenGruppen.Add(Me.XrTableCell16)
        Me.XrTableCell17 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell17") : zellenGruppen.Add(Me.XrTableCell17)
        Me.XrTableCell18 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell18") : zellenGruppen.Add(Me.XrTableCell18)
        Me.XrTableCell19 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell19") : zellenGruppen.Add(Me.XrTableCell19)
        Me.XrTableCell20 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell20") : zellenGruppen.Add(Me.XrTableCell20)
        Me.XrTableCell87 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell87") : zellenGruppen.Add(Me.XrTableCell87)
        Me.XrTableCell88 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell88") : zellenGruppen.Add(Me.XrTableCell88)
        NeueTabelle(Me.XrTableGroups, "XrTableGroups", Me.XrTableRow4, "XrTableRow4", zellenGruppen.ToArray, 0.0!, 0.0!)
        Dim zellenEinheiten As New List(Of DevExpress.XtraReports.UI.XRTableCell)
        Me.XrTableCell21 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell21") : zellenEinheiten.Add(Me.XrTableCell21)
        Me.XrTableCell22 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell22") : zellenEinheiten.Add(Me.XrTableCell22)
        Me.XrTableCell23 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell23") : zellenEinheiten.Add(Me.XrTableCell23)
        Me.XrTableCell24 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell24") : zellenEinheiten.Add(Me.XrTableCell24)
        Me.XrTableCell25 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell25") : zellenEinheiten.Add(Me.XrTableCell25)
        Me.XrTableCell26 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell26") : zellenEinheiten.Add(Me.XrTableCell26)
        Me.XrTableCell27 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell27") : zellenEinheiten.Add(Me.XrTableCell27)
        Me.XrTableCell28 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell28") : zellenEinheiten.Add(Me.XrTableCell28)
        Me.XrTableCell29 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell29") : zellenEinheiten.Add(Me.XrTableCell29)
        Me.XrTableCell30 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell30") : zellenEinheiten.Add(Me.XrTableCell30)
        Me.XrTableCell31 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell31") : zellenEinheiten.Add(Me.XrTableCell31)
        Me.XrTableCell32 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell32") : zellenEinheiten.Add(Me.XrTableCell32)
        Me.XrTableCell33 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell33") : zellenEinheiten.Add(Me.XrTableCell33)
        Me.XrTableCell34 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell34") : zellenEinheiten.Add(Me.XrTableCell34)
        Me.XrTableCell35 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell35") : zellenEinheiten.Add(Me.XrTableCell35)
        Me.XrTableCell36 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell36") : zellenEinheiten.Add(Me.XrTableCell36)
        Me.XrTableCell37 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell37") : zellenEinheiten.Add(Me.XrTableCell37)
        Me.XrTableCell38 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell38") : zellenEinheiten.Add(Me.XrTableCell38)
        Me.XrTableCell39 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell39") : zellenEinheiten.Add(Me.XrTableCell39)
        Me.XrTableCell40 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell40") : zellenEinheiten.Add(Me.XrTableCell40)
        Me.XrTableCell41 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell41") : zellenEinheiten.Add(Me.XrTableCell41)
        Me.XrTableCell42 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell42") : zellenEinheiten.Add(Me.XrTableCell42)
        Me.XrTableCell43 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell43") : zellenEinheiten.Add(Me.XrTableCell43)
        Me.XrTableCell44 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell44") : zellenEinheiten.Add(Me.XrTableCell44)
        Me.XrTableCell45 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell45") : zellenEinheiten.Add(Me.XrTableCell45)
        Me.XrTableCell46 = NeueZelle(New DevExpress.XtraReports.UI.XRTableCell(), "XrTableCell46") : zellenEinheiten.Add(Me.XrTableCell46)
        NeueTabelle(Me.XrTable4, "XrTable4", Me.XrTableRowHeader1, "XrTableRowHeader1", zellenEinheiten.ToArray, 0.0!, 5.0!)
        Me.XrTable4.BackColor = HeaderFarbe
        Me.XrTable4.ForeColor = Color.White
        Me.GroupHeaderBand2.Name = "GroupHeaderBand2"
        Me.GroupHeaderBand2.Dpi = LayoutDpi
        Me.GroupHeaderBand2.HeightF = 10.0!
        Me.GroupHeaderBand2.RepeatEveryPage = True
        Me.GroupHeaderBand2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableGroups, Me.XrTable4})
        NeueTabelle(Me.XrTableResults, "XrTableResults", Me.XrTableRowResults, "XrTableRowResults", NummerierteZellen("XrTableCellResult", 1, zellenEinheiten.Count), 0.0!, 0.0!)
        Me.Detail2.Name = "Detail2"
        Me.Detail2.Dpi = LayoutDpi
        Me.Detail2.HeightF = 5.0!
        Me.Detail2.Controls.Add(Me.XrTableResults)
        NeuesLabel(Me.XrLabel2, "XrLabel2", "", 0.0!, 0.0!, LayoutBreite, 3.0!)
        Me.GroupFooterBand2.Name = "GroupFooterBand2"
        Me.GroupFooterBand2.Dpi = LayoutDpi
        Me.GroupFooterBand2.HeightF = 3.0!
        Me.GroupFooterBand2.Controls.Add(Me.XrLabel2)
        Me.DetailReport1.Name = "DetailReport1"
        Me.DetailReport1.Dpi = LayoutDpi
        Me.DetailReport1.DataSource = Me.SqlDataSource1
        Me.DetailReport1.DataMember = "sqlResults"
        Me.DetailReport1.Level = 0
        Me.DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderBand2, Me.Detail2, Me.GroupFooterBand2})
        '
        'DetailReport: Produktsummen ([0] = Baulast, [1] = "Produktsummen")
        '
        NeuesLabel(Me.XrLabel1, "XrLabel1", "Produktsummen", 0.0!, 0.0!, LayoutBreite, 6.0!, 9.0!, True)
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.Dpi = LayoutDpi
        Me.GroupHeaderBand1.HeightF = 6.0!
        Me.GroupHeaderBand1.Controls.Add(Me.XrLabel1)
        Dim zellenProdukte As New List(Of DevExpress.XtraReports.UI.XRTableCell) From {NeueZelle(Nothing, "XrTableCellProdukt0", "", "0")}
        zellenProdukte.AddRange(NummerierteZellen("XrTableCellProdukt", 2, zellenEinheiten.Count - 1))
        NeueTabelle(Me.XrTableProdukte, "XrTableProdukte", Me.XrTableRowProdukte, "XrTableRowProdukte", zellenProdukte.ToArray, 0.0!, 0.0!)
        Me.Detail1.Name = "Detail1"
        Me.Detail1.Dpi = LayoutDpi
        Me.Detail1.HeightF = 5.0!
        Me.Detail1.Controls.Add(Me.XrTableProdukte)
        Me.DetailReport.Name = "DetailReport"
        Me.DetailReport.Dpi = LayoutDpi
        Me.DetailReport.DataSource = Me.SqlDataSource1
        Me.DetailReport.DataMember = "sqlProduktsummen"
        Me.DetailReport.Level = 1
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderBand1, Me.Detail1})
        '
        'DetailReport2: Gesamtzeile
        '
        NeueTabelle(Me.XrTableGesamt, "XrTableGesamt", Me.XrTableRowGesamt, "XrTableRowGesamt", NummerierteZellen("XrTableCellGesamt", 1, zellenEinheiten.Count), 0.0!, 0.0!)
        Me.XrTableGesamt.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Detail3.Name = "Detail3"
        Me.Detail3.Dpi = LayoutDpi
        Me.Detail3.HeightF = 5.0!
        Me.Detail3.Controls.Add(Me.XrTableGesamt)
        Me.DetailReport2.Name = "DetailReport2"
        Me.DetailReport2.Dpi = LayoutDpi
        Me.DetailReport2.DataSource = Me.SqlDataSource1
        Me.DetailReport2.DataMember = "sqlGesamt"
        Me.DetailReport2.Level = 2
        Me.DetailReport2.Bands.Add(Me.Detail3)
        '
        'rptTeleReportFilterByStreet
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.DetailReport1, Me.DetailReport, Me.DetailReport2})
        SeiteEinrichten(Me, Me.SqlDataSource1, "sqlHeader")
    End Sub

End Class
