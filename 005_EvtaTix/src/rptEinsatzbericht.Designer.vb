' Layout of rptEinsatzbericht: one detail row per deployment from
' qryEinsatz (7 fixed columns, then up to 9 key-figure columns from XrTableCell27 on, bound in
' EnsureDetailStructure), the two-row column header XrTable5 (rebuilt in BuildHeaderFromDetail) and the
' sum tables of DetailReport1 (GroupHeaderBand2: header copy, GroupHeaderBand3: XrTableCell87 on).
Partial Class rptEinsatzbericht
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupHeaderBand3 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrTableRowDetail As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableRowGruppe As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableRowKategorie As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableSummen As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowSummen As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell20 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell21 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell22 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell23 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell24 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell25 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell26 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell28 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell29 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell30 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell31 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell32 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell33 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell34 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell35 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell80 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell81 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell82 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell83 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell84 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell85 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell86 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell87 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell88 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell89 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell90 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell91 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell92 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell93 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell94 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell95 As DevExpress.XtraReports.UI.XRTableCell

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery2 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery3 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim lblDatumFußzeile As New DevExpress.XtraReports.UI.XRPageInfo()
        Dim lblSeiteFußzeile As New DevExpress.XtraReports.UI.XRPageInfo()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderBand2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupHeaderBand3 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.txtÜberschrift = New DevExpress.XtraReports.UI.XRLabel()
        Me.txtFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTable4 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTable5 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableSummen = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowDetail = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableRowGruppe = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableRowKategorie = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableRowSummen = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        '
        'SqlDataSource1: die Abfragen werden in DataSourceDemanded auf die Tabellen aus teleGetReportData gesetzt
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "qryUebersetzungen"
        CustomSqlQuery1.Sql = "SELECT * FROM tmptblEinsatzbericht1_" & lngDBObjectID & "_" & lngActUserID & ";"
        CustomSqlQuery2.Name = "qryFormate"
        CustomSqlQuery2.Sql = "SELECT * FROM tmptblEinsatzbericht2_" & lngDBObjectID & "_" & lngActUserID & ";"
        CustomSqlQuery3.Name = "qryEinsatz"
        CustomSqlQuery3.Sql = "SELECT * FROM tmptblEinsatzbericht3_" & lngDBObjectID & "_" & lngActUserID & ";"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1, CustomSqlQuery2, CustomSqlQuery3})
        '
        'TopMargin / BottomMargin / ReportHeader
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 8.2!
        NeuerSeitenfuss(Me.BottomMargin, lblDatumFußzeile, Me.txtFußzeile, lblSeiteFußzeile)
        NeuesLabel(Me.txtÜberschrift, "txtÜberschrift", "Einsatzbericht", 0.0!, 0.0!, LayoutBreite, 8.0!, 14.0!, True)
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.Dpi = LayoutDpi
        Me.ReportHeader.HeightF = 10.0!
        Me.ReportHeader.Controls.Add(Me.txtÜberschrift)
        '
        'GroupHeader1: Spaltenkopf (obere Zeile Gerätegruppe, untere Zeile Kategorie/Einheit)
        '
        Dim zellenGruppe As New List(Of DevExpress.XtraReports.UI.XRTableCell)
        Dim zellenKategorie As New List(Of DevExpress.XtraReports.UI.XRTableCell)
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe1", "Einsatz"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie1", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe2", "Beginn"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie2", "hh:mm:ss"))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe3", "Ende"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie3", "hh:mm:ss"))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe4", "Dauer"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie4", "hh:mm:ss"))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe5", "Strecke"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie5", "km"))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe6", "Baulast"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie6", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe7", "Straße"))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie7", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe8", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie8", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe9", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie9", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe10", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie10", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe11", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie11", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe12", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie12", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe13", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie13", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe14", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie14", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe15", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie15", ""))
        zellenGruppe.Add(NeueZelle(Nothing, "XrTableCellGruppe16", ""))
        zellenKategorie.Add(NeueZelle(Nothing, "XrTableCellKategorie16", ""))
        Me.XrTableRowGruppe.Name = "XrTableRowGruppe"
        Me.XrTableRowGruppe.Dpi = LayoutDpi
        Me.XrTableRowGruppe.Weight = 1.0R
        Me.XrTableRowGruppe.HeightF = 5.0!
        Me.XrTableRowGruppe.Cells.AddRange(zellenGruppe.ToArray)
        NeueTabelle(Me.XrTable5, "XrTable5", Me.XrTableRowKategorie, "XrTableRowKategorie", zellenKategorie.ToArray, 0.0!, 0.0!, LayoutBreite, 10.0!)
        Me.XrTableRowKategorie.HeightF = 5.0!
        Me.XrTable5.Rows.Insert(0, Me.XrTableRowGruppe)
        Me.XrTable5.BackColor = HeaderFarbe
        Me.XrTable5.ForeColor = Color.White
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.Dpi = LayoutDpi
        Me.GroupHeader1.HeightF = 10.0!
        Me.GroupHeader1.RepeatEveryPage = True
        Me.GroupHeader1.Controls.Add(Me.XrTable5)
        '
        'Detail: feste Spalten, ab XrTableCell27 die Kennzahlen
        '
        NeueZelle(Me.XrTableCell20, "XrTableCell20", "", "TeleEinsatzID")
        NeueZelle(Me.XrTableCell21, "XrTableCell21", "", "VonZeit")
        NeueZelle(Me.XrTableCell22, "XrTableCell22", "", "BisZeit")
        NeueZelle(Me.XrTableCell23, "XrTableCell23", "", "Dauer")
        NeueZelle(Me.XrTableCell24, "XrTableCell24", "", "Strecke")
        NeueZelle(Me.XrTableCell25, "XrTableCell25", "", "Baulast")
        NeueZelle(Me.XrTableCell26, "XrTableCell26", "", "Straße")
        NeueZelle(Me.XrTableCell27, "XrTableCell27")
        NeueZelle(Me.XrTableCell28, "XrTableCell28")
        NeueZelle(Me.XrTableCell29, "XrTableCell29")
        NeueZelle(Me.XrTableCell30, "XrTableCell30")
        NeueZelle(Me.XrTableCell31, "XrTableCell31")
        NeueZelle(Me.XrTableCell32, "XrTableCell32")
        NeueZelle(Me.XrTableCell33, "XrTableCell33")
        NeueZelle(Me.XrTableCell34, "XrTableCell34")
        NeueZelle(Me.XrTableCell35, "XrTableCell35")
        NeueTabelle(Me.XrTable4, "XrTable4", Me.XrTableRowDetail, "XrTableRowDetail", New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell20, Me.XrTableCell21, Me.XrTableCell22, Me.XrTableCell23, Me.XrTableCell24, Me.XrTableCell25, Me.XrTableCell26, Me.XrTableCell27, Me.XrTableCell28, Me.XrTableCell29, Me.XrTableCell30, Me.XrTableCell31, Me.XrTableCell32, Me.XrTableCell33, Me.XrTableCell34, Me.XrTableCell35}, 0.0!, 0.0!)
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 5.0!
        Me.Detail.Controls.Add(Me.XrTable4)
        '
        'DetailReport1: Summen über alle Einsätze (Kopf in GroupHeaderBand2, Summenformeln in GroupHeaderBand3)
        '
        Me.GroupHeaderBand2.Name = "GroupHeaderBand2"
        Me.GroupHeaderBand2.Dpi = LayoutDpi
        Me.GroupHeaderBand2.Level = 1
        Me.GroupHeaderBand2.HeightF = 10.0!
        NeueZelle(Me.XrTableCell80, "XrTableCell80", "Summe")
        NeueZelle(Me.XrTableCell81, "XrTableCell81", "")
        NeueZelle(Me.XrTableCell82, "XrTableCell82", "")
        NeueZelle(Me.XrTableCell83, "XrTableCell83", "")
        NeueZelle(Me.XrTableCell84, "XrTableCell84", "")
        NeueZelle(Me.XrTableCell85, "XrTableCell85", "")
        NeueZelle(Me.XrTableCell86, "XrTableCell86", "")
        NeueZelle(Me.XrTableCell87, "XrTableCell87")
        NeueZelle(Me.XrTableCell88, "XrTableCell88")
        NeueZelle(Me.XrTableCell89, "XrTableCell89")
        NeueZelle(Me.XrTableCell90, "XrTableCell90")
        NeueZelle(Me.XrTableCell91, "XrTableCell91")
        NeueZelle(Me.XrTableCell92, "XrTableCell92")
        NeueZelle(Me.XrTableCell93, "XrTableCell93")
        NeueZelle(Me.XrTableCell94, "XrTableCell94")
        NeueZelle(Me.XrTableCell95, "XrTableCell95")
        NeueTabelle(Me.XrTableSummen, "XrTableSummenWerte", Me.XrTableRowSummen, "XrTableRowSummen", New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell80, Me.XrTableCell81, Me.XrTableCell82, Me.XrTableCell83, Me.XrTableCell84, Me.XrTableCell85, Me.XrTableCell86, Me.XrTableCell87, Me.XrTableCell88, Me.XrTableCell89, Me.XrTableCell90, Me.XrTableCell91, Me.XrTableCell92, Me.XrTableCell93, Me.XrTableCell94, Me.XrTableCell95}, 0.0!, 0.0!)
        Me.GroupHeaderBand3.Name = "GroupHeaderBand3"
        Me.GroupHeaderBand3.Dpi = LayoutDpi
        Me.GroupHeaderBand3.Level = 0
        Me.GroupHeaderBand3.HeightF = 5.0!
        Me.GroupHeaderBand3.Controls.Add(Me.XrTableSummen)
        Me.Detail1.Name = "Detail1"
        Me.Detail1.Dpi = LayoutDpi
        Me.Detail1.HeightF = 0.0!
        Me.DetailReport1.Name = "DetailReport1"
        Me.DetailReport1.Dpi = LayoutDpi
        Me.DetailReport1.DataSource = Me.SqlDataSource1
        Me.DetailReport1.DataMember = "qryEinsatz"
        Me.DetailReport1.Level = 0
        Me.DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderBand2, Me.GroupHeaderBand3, Me.Detail1})
        '
        'rptEinsatzbericht
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeader1, Me.Detail, Me.DetailReport1})
        SeiteEinrichten(Me, Me.SqlDataSource1, "qryEinsatz")
    End Sub

End Class
