Imports DevExpress.XtraReports.UI

''' <summary>
''' Fehlzeiten des Abrechnungsmonats: Tage je Leistungsbereich mit Besonderheiten.
''' </summary>
Public Class subrptLohndatenFehlzeitenzusammenfassung
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    ''' <summary>
    ''' Loads distinct dates per Leistungsbereich whose Besonderheiten is set, limited to each
    ''' person's VonDatum–BisDatum span; a NULL counts as 0 and is dropped, and two bookings on one
    ''' date give 1 day.
    ''' </summary>
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents XrTableKopf As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowKopf As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableDaten As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRowDaten As DevExpress.XtraReports.UI.XRTableRow
    ''' <summary>
    ''' Hidden and used only by FilterString, so the query returns every user's and person's rows
    ''' and the report narrows them afterwards.
    ''' </summary>
    Friend WithEvents pUserID As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents pPersNr As DevExpress.XtraReports.Parameters.Parameter

    Public Sub New()
        InitializeComponent()

        ' Points the SQL source at the shared report connection with a 600-second command timeout.
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.XrTableKopf = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowKopf = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableDaten = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRowDaten = New DevExpress.XtraReports.UI.XRTableRow()
        Me.pUserID = New DevExpress.XtraReports.Parameters.Parameter()
        Me.pPersNr = New DevExpress.XtraReports.Parameters.Parameter()
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Dinob_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = "SELECT a.UserID, a.[Pers Nr] AS PersNr, l.Leistungsbereich AS Thema, COUNT(DISTINCT n.Datum) AS Menge" & vbCrLf &
            "FROM dbo.tmptblMonatLohnPersNr_A a INNER JOIN dbo.[tbl Nachk Personal] np ON np.Name = a.[Pers Nr]" & vbCrLf &
            "INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr] AND n.ClientID = a.ClientID AND n.Datum BETWEEN a.VonDatum AND a.BisDatum" & vbCrLf &
            "INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]" & vbCrLf &
            "WHERE ISNULL(l.Besonderheiten, 0) <> 0" & vbCrLf &
            "GROUP BY a.UserID, a.[Pers Nr], l.Leistungsbereich" & vbCrLf &
            "ORDER BY Thema"
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        '
        'pUserID
        '
        Me.pUserID.Name = "pUserID"
        Me.pUserID.Description = "pUserID"
        Me.pUserID.Type = GetType(Integer)
        Me.pUserID.Visible = False
        '
        'pPersNr
        '
        Me.pPersNr.Name = "pPersNr"
        Me.pPersNr.Description = "pPersNr"
        Me.pPersNr.Type = GetType(String)
        Me.pPersNr.Visible = False
        '
        'Kopf- und Datenzeile
        '
        Dim zelleKopf1 = NeueZelle(Nothing, "XrTableCellKopf1", "Fehlzeit")
        zelleKopf1.Weight = 3.0
        Dim zelleDaten1 = NeueZelle(Nothing, "XrTableCellDaten1")
        zelleDaten1.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Thema]"))
        zelleDaten1.Weight = 3.0
        Dim zelleKopf2 = NeueZelle(Nothing, "XrTableCellKopf2", "Tage")
        zelleKopf2.Weight = 1.0
        Dim zelleDaten2 = NeueZelle(Nothing, "XrTableCellDaten2")
        zelleDaten2.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Menge]"))
        zelleDaten2.Weight = 1.0
        zelleDaten2.TextFormatString = "{0:n2}"
        NeueTabelle(Me.XrTableKopf, "XrTableKopf", Me.XrTableRowKopf, "XrTableRowKopf", New XRTableCell() {zelleKopf1, zelleKopf2}, 0.0!, 6.0!, 170.0!)
        Me.XrTableKopf.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        NeueTabelle(Me.XrTableDaten, "XrTableDaten", Me.XrTableRowDaten, "XrTableRowDaten", New XRTableCell() {zelleDaten1, zelleDaten2}, 0.0!, 0.0!, 170.0!)
        Me.XrTableDaten.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Dim lblTitel As New XRLabel()
        NeuesLabel(lblTitel, "lblTitel", "Fehlzeiten", 0.0!, 0.0!, 170.0!, 6.0!, 9.0!, True)
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.Dpi = LayoutDpi
        Me.ReportHeader.HeightF = 11.0!
        Me.ReportHeader.Controls.AddRange(New XRControl() {lblTitel, Me.XrTableKopf})
        Me.Detail.Name = "Detail"
        Me.Detail.Dpi = LayoutDpi
        Me.Detail.HeightF = 5.0!
        Me.Detail.Controls.Add(Me.XrTableDaten)
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Dpi = LayoutDpi
        Me.TopMargin.HeightF = 0.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Dpi = LayoutDpi
        Me.BottomMargin.HeightF = 0.0!
        '
        'subrptLohndatenFehlzeitenzusammenfassung
        '
        Me.Bands.AddRange(New Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail})
        Me.ComponentStorage.Add(Me.SqlDataSource1)
        Me.DataSource = Me.SqlDataSource1
        Me.DataMember = "Query"
        Me.Dpi = LayoutDpi
        Me.FilterString = "[UserID] = ?pUserID And [PersNr] = ?pPersNr"
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageWidthF = 170.0!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.pUserID, Me.pPersNr})
        Me.RequestParameters = False
        Me.Version = "25.1"
    End Sub

End Class
