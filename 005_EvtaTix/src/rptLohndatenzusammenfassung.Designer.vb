<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptLohndatenzusammenfassung
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim CustomSqlQuery4 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery2 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim CustomSqlQuery3 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim QueryParameter19 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim QueryParameter20 As DevExpress.DataAccess.Sql.QueryParameter = New DevExpress.DataAccess.Sql.QueryParameter()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptLohndatenzusammenfassung))
        Dim DynamicListLookUpSettings1 As DevExpress.XtraReports.Parameters.DynamicListLookUpSettings = New DevExpress.XtraReports.Parameters.DynamicListLookUpSettings()
        Dim DynamicListLookUpSettings2 As DevExpress.XtraReports.Parameters.DynamicListLookUpSettings = New DevExpress.XtraReports.Parameters.DynamicListLookUpSettings()
        Dim DynamicListLookUpSettings3 As DevExpress.XtraReports.Parameters.DynamicListLookUpSettings = New DevExpress.XtraReports.Parameters.DynamicListLookUpSettings()
        Dim Watermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.SqlDataSource2 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.SqlDataSource4 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.SqlDataSource3 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.lblDatum = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.lblFußzeile = New DevExpress.XtraReports.UI.XRLabel()
        Me.lblSeite = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.GroupHeaderBand3 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupHeaderBand2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.Überschrift = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_rot = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_grün = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Fußzeile = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.GroupFooterBand2 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.GroupHeaderBand4 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel30 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel29 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel28 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel27 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel26 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel25 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupFooterBand3 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrPageBreak1 = New DevExpress.XtraReports.UI.XRPageBreak()
        Me.XrPanel2 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine5 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLine6 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrPanel3 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPanel1 = New DevExpress.XtraReports.UI.XRPanel()
        Me.lblWichtigkeit = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.pUserID = New DevExpress.XtraReports.Parameters.Parameter()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.pIntMonth = New DevExpress.XtraReports.Parameters.Parameter()
        Me.pIntYear = New DevExpress.XtraReports.Parameters.Parameter()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.pPersID = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrSubreport2 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrSubreport1 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrSubreport6 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrSubreport5 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrSubreport4 = New DevExpress.XtraReports.UI.XRSubreport()
        Me.XrSubreport3 = New DevExpress.XtraReports.UI.XRSubreport()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SqlDataSource2
        '
        Me.SqlDataSource2.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource2.Name = "SqlDataSource2"
        CustomSqlQuery4.Name = "Query"
        CustomSqlQuery4.Sql = "SELECT [UserID] AS UserID FROM [dbo].[tblUser]"
        Me.SqlDataSource2.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery4})
        Me.SqlDataSource2.ResultSchemaSerializable = "PERhdGFTZXQgTmFtZT0iU3FsRGF0YVNvdXJjZTIiPjxWaWV3IE5hbWU9IlF1ZXJ5Ij48RmllbGQgTmFtZT0iVXNlcklEIiBUeXBlPSJJbnQzMiIgLz48L1ZpZXc+PC9EYXRhU2V0Pg=="
        '
        'SqlDataSource4
        '
        Me.SqlDataSource4.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource4.Name = "SqlDataSource4"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = "SELECT [Month],[MonthName] FROM [dbo].[tblKalenderdetails] GROUP BY [Month]," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "                                                                    [MonthName]ORDER BY [Month] ASC"
        Me.SqlDataSource4.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource4.ResultSchemaSerializable = "PERhdGFTZXQgTmFtZT0iU3FsRGF0YVNvdXJjZTQiPjxWaWV3IE5hbWU9IlF1ZXJ5Ij48RmllbGQgTmFtZT0iTW9udGgiIFR5cGU9IkludDMyIiAvPjxGaWVsZCBOYW1lPSJNb250aE5hbWUiIFR5cGU9IlN0cmluZyIgLz48L1ZpZXc+PC9EYXRhU2V0Pg=="
        '
        'SqlDataSource3
        '
        Me.SqlDataSource3.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource3.Name = "SqlDataSource3"
        CustomSqlQuery2.Name = "Query"
        CustomSqlQuery2.Sql = "SELECT [Year] FROM [dbo].[tblYear]"
        Me.SqlDataSource3.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery2})
        Me.SqlDataSource3.ResultSchemaSerializable = "PERhdGFTZXQgTmFtZT0iU3FsRGF0YVNvdXJjZTMiPjxWaWV3IE5hbWU9IlF1ZXJ5Ij48RmllbGQgTmFtZT0iWWVhciIgVHlwZT0iSW50MzIiIC8+PC9WaWV3PjwvRGF0YVNldD4="
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 254.0!
        Me.TopMargin.HeightF = 150.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 254.0!
        Me.BottomMargin.HeightF = 41.02382!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'lblDatum
        '
        Me.lblDatum.Dpi = 254.0!
        Me.lblDatum.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblDatum.LocationFloat = New DevExpress.Utils.PointFloat(2.145218!, 69.43391!)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.lblDatum.SizeF = New System.Drawing.SizeF(219.6042!, 58.0!)
        Me.lblDatum.StylePriority.UseFont = False
        Me.lblDatum.StylePriority.UseTextAlignment = False
        Me.lblDatum.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.lblDatum.TextFormatString = "{0:dd.MM.yyyy HH:mm}"
        '
        'lblFußzeile
        '
        Me.lblFußzeile.Dpi = 254.0!
        Me.lblFußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblFußzeile.LocationFloat = New DevExpress.Utils.PointFloat(221.7495!, 69.01388!)
        Me.lblFußzeile.Multiline = True
        Me.lblFußzeile.Name = "lblFußzeile"
        Me.lblFußzeile.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.lblFußzeile.SizeF = New System.Drawing.SizeF(1363.936!, 58.42!)
        Me.lblFußzeile.StylePriority.UseFont = False
        Me.lblFußzeile.StylePriority.UseTextAlignment = False
        Me.lblFußzeile.Text = "[Vor_Nachname] | Pers.Nr.: [PersNr] | [Datum!MMMM yyyy]"
        Me.lblFußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'lblSeite
        '
        Me.lblSeite.Dpi = 254.0!
        Me.lblSeite.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.lblSeite.LocationFloat = New DevExpress.Utils.PointFloat(1585.686!, 69.43391!)
        Me.lblSeite.Name = "lblSeite"
        Me.lblSeite.RunningBand = Me.GroupHeaderBand3
        Me.lblSeite.SizeF = New System.Drawing.SizeF(200.7914!, 58.0!)
        Me.lblSeite.StylePriority.UseFont = False
        Me.lblSeite.StylePriority.UseTextAlignment = False
        Me.lblSeite.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.lblSeite.TextFormatString = "Seite {0} von {1}"
        '
        'GroupHeaderBand3
        '
        Me.GroupHeaderBand3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel16, Me.XrLabel15, Me.XrLabel2, Me.XrLabel1, Me.XrLabel9, Me.XrLabel8, Me.XrLabel7})
        Me.GroupHeaderBand3.Dpi = 254.0!
        Me.GroupHeaderBand3.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Vor_Nachname", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending), New DevExpress.XtraReports.UI.GroupField("PersNr", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand3.HeightF = 301.2083!
        Me.GroupHeaderBand3.Level = 4
        Me.GroupHeaderBand3.Name = "GroupHeaderBand3"
        Me.GroupHeaderBand3.PageBreak = DevExpress.XtraReports.UI.PageBreak.AfterBand
        '
        'XrLabel16
        '
        Me.XrLabel16.AllowMarkupText = True
        Me.XrLabel16.CanShrink = True
        Me.XrLabel16.Dpi = 254.0!
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(1448.416!, 172.0849!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(326.5841!, 58.42001!)
        Me.XrLabel16.StyleName = "Fußzeile"
        Me.XrLabel16.Text = "<color=0,145,94>grün:</color> Originalzeit"
        Me.XrLabel16.Visible = False
        '
        'XrLabel15
        '
        Me.XrLabel15.AllowMarkupText = True
        Me.XrLabel15.Dpi = 254.0!
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(1448.416!, 113.6649!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(331.2295!, 58.41999!)
        Me.XrLabel15.StyleName = "Fußzeile"
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.Text = "<color=228,46,73>rote Uhrzeit:</color> Stempelzeit"
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrLabel15.Visible = False
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 254.0!
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PersNr]")})
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(150.8125!, 195.58!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(653.5208!, 58.42!)
        Me.XrLabel2.StyleName = "Standardtext"
        Me.XrLabel2.Text = "XrLabel2"
        '
        'XrLabel1
        '
        Me.XrLabel1.Dpi = 254.0!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Vor_Nachname]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Bookmark", "[Vor_Nachname]" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(116.4167!, 113.665!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(687.9166!, 58.42!)
        Me.XrLabel1.StyleName = "Standardtext"
        Me.XrLabel1.Text = "XrLabel1"
        '
        'XrLabel9
        '
        Me.XrLabel9.Dpi = 254.0!
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(0!, 195.58!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(150.8125!, 58.42!)
        Me.XrLabel9.StyleName = "Standardtext"
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.Text = "Pers.Nr.:"
        '
        'XrLabel8
        '
        Me.XrLabel8.Dpi = 254.0!
        Me.XrLabel8.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(0!, 113.665!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(116.4167!, 58.42!)
        Me.XrLabel8.StyleName = "Standardtext"
        Me.XrLabel8.StylePriority.UseFont = False
        Me.XrLabel8.Text = "Name:"
        '
        'XrLabel7
        '
        Me.XrLabel7.Dpi = 254.0!
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "CONCAT('Arbeitszeitzusammenfassung für ', GetDisplayText(?pIntMonth), ' ', ?pIntYe" &
            "ar)"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Tag", "CONCAT('Arbeitszeitzusammenfassung_', GetDisplayText(?pIntMonth), '_', GetDisp" &
            "layText(?pIntYear))" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(1752.965!, 58.42!)
        Me.XrLabel7.StyleName = "Überschrift"
        Me.XrLabel7.Text = "Arbeitszeitzusammenfassung für [Datum!MMMM yyyy]"
        '
        'Detail
        '
        Me.Detail.Dpi = 254.0!
        Me.Detail.HeightF = 0.0!
        Me.Detail.HierarchyPrintOptions.Indent = 52.91667!
        Me.Detail.Name = "Detail"
        Me.Detail.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("vonUhrzeit", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrLabel23
        '
        Me.XrLabel23.CanGrow = False
        Me.XrLabel23.CanShrink = True
        Me.XrLabel23.Dpi = 254.0!
        Me.XrLabel23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WT]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ForeColor", "IIF([WT] = 'So' Or [WT]='Sa','red','black')" & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrLabel23.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(2.145137!, 0!)
        Me.XrLabel23.Multiline = True
        Me.XrLabel23.Name = "XrLabel23"
        Me.XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel23.ProcessDuplicatesMode = DevExpress.XtraReports.UI.ProcessDuplicatesMode.Suppress
        Me.XrLabel23.SizeF = New System.Drawing.SizeF(55.0!, 58.42!)
        Me.XrLabel23.StylePriority.UseFont = False
        Me.XrLabel23.StylePriority.UseTextAlignment = False
        Me.XrLabel23.Text = "XrLabel23"
        Me.XrLabel23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrLabel4
        '
        Me.XrLabel4.CanGrow = False
        Me.XrLabel4.CanShrink = True
        Me.XrLabel4.Dpi = 254.0!
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Datum]")})
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(57.14517!, 0!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel4.ProcessDuplicatesMode = DevExpress.XtraReports.UI.ProcessDuplicatesMode.Suppress
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(176.5007!, 58.42!)
        Me.XrLabel4.StyleName = "Standardtext"
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.Text = "XrLabel4"
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.XrLabel4.TextFormatString = "{0:d}"
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_Cyneren_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery3.Name = "Query"
        QueryParameter19.Name = "pUserID"
        QueryParameter19.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter19.Value = New DevExpress.DataAccess.Expression("?pUserID", GetType(Integer))
        QueryParameter20.Name = "pPersID"
        QueryParameter20.Type = GetType(DevExpress.DataAccess.Expression)
        QueryParameter20.Value = New DevExpress.DataAccess.Expression("?pPersID", GetType(String))
        CustomSqlQuery3.Parameters.AddRange(New DevExpress.DataAccess.Sql.QueryParameter() {QueryParameter19, QueryParameter20})
        CustomSqlQuery3.Sql = resources.GetString("CustomSqlQuery4.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery3})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Dpi = 254.0!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("KW", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        Me.GroupHeaderBand1.HeightF = 0.0!
        Me.GroupHeaderBand1.Level = 1
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        '
        'GroupHeaderBand2
        '
        Me.GroupHeaderBand2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel6, Me.XrSubreport2, Me.XrSubreport1, Me.XrLabel23, Me.XrLabel4})
        Me.GroupHeaderBand2.Dpi = 254.0!
        Me.GroupHeaderBand2.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Datum", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand2.HeightF = 58.44217!
        Me.GroupHeaderBand2.KeepTogether = True
        Me.GroupHeaderBand2.Name = "GroupHeaderBand2"
        '
        'XrLabel6
        '
        Me.XrLabel6.CanGrow = False
        Me.XrLabel6.Dpi = 254.0!
        Me.XrLabel6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif([isArbeitstag]= True,'*' ,'' )")})
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(233.6459!, 0.0!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(22.43742!, 58.41996!)
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.Text = "*"
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.XrLabel6.Visible = False
        '
        'XrLine1
        '
        Me.XrLine1.BorderColor = System.Drawing.Color.LightGray
        Me.XrLine1.Dpi = 254.0!
        Me.XrLine1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "Iif([WT]<>'So' OR [ReportItems.GroupFooterBand1].[Visible] = False, True, False)")})
        Me.XrLine1.ForeColor = System.Drawing.Color.LightGray
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(2.145218!, 45.19088!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(1785.684!, 5.291667!)
        Me.XrLine1.StylePriority.UseBorderColor = False
        Me.XrLine1.StylePriority.UseForeColor = False
        '
        'Überschrift
        '
        Me.Überschrift.Font = New DevExpress.Drawing.DXFont("Arial", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Überschrift.ForeColor = System.Drawing.Color.Black
        Me.Überschrift.Name = "Überschrift"
        Me.Überschrift.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_rot
        '
        Me.Standardtext_rot.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_rot.ForeColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(73, Byte), Integer))
        Me.Standardtext_rot.Name = "Standardtext_rot"
        Me.Standardtext_rot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_grün
        '
        Me.Standardtext_grün.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext_grün.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.Standardtext_grün.Name = "Standardtext_grün"
        Me.Standardtext_grün.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Fußzeile
        '
        Me.Fußzeile.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.Fußzeile.ForeColor = System.Drawing.Color.Black
        Me.Fußzeile.Name = "Fußzeile"
        Me.Fußzeile.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupFooterBand2
        '
        Me.GroupFooterBand2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSubreport6, Me.XrLine1})
        Me.GroupFooterBand2.Dpi = 254.0!
        Me.GroupFooterBand2.GroupUnion = DevExpress.XtraReports.UI.GroupFooterUnion.WithLastDetail
        Me.GroupFooterBand2.HeightF = 60.5819!
        Me.GroupFooterBand2.Name = "GroupFooterBand2"
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupHeaderBand4
        '
        Me.GroupHeaderBand4.Dpi = 254.0!
        Me.GroupHeaderBand4.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Vor_Nachname", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending), New DevExpress.XtraReports.UI.GroupField("PersNr", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand4.HeightF = 0.0!
        Me.GroupHeaderBand4.Level = 3
        Me.GroupHeaderBand4.Name = "GroupHeaderBand4"
        '
        'XrLine2
        '
        Me.XrLine2.BorderColor = System.Drawing.Color.LightGray
        Me.XrLine2.Dpi = 254.0!
        Me.XrLine2.ForeColor = System.Drawing.Color.LightGray
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(0!, 58.42004!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(1786.477!, 5.291664!)
        Me.XrLine2.StylePriority.UseBorderColor = False
        Me.XrLine2.StylePriority.UseForeColor = False
        '
        'XrLabel30
        '
        Me.XrLabel30.CanShrink = True
        Me.XrLabel30.Dpi = 254.0!
        Me.XrLabel30.LocationFloat = New DevExpress.Utils.PointFloat(1148.845!, 0!)
        Me.XrLabel30.Multiline = True
        Me.XrLabel30.Name = "XrLabel30"
        Me.XrLabel30.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel30.SizeF = New System.Drawing.SizeF(87.60815!, 58.42001!)
        Me.XrLabel30.StyleName = "Standardtext_bold"
        Me.XrLabel30.Text = "Orig."
        '
        'XrLabel29
        '
        Me.XrLabel29.CanShrink = True
        Me.XrLabel29.Dpi = 254.0!
        Me.XrLabel29.LocationFloat = New DevExpress.Utils.PointFloat(1255.13!, 0!)
        Me.XrLabel29.Multiline = True
        Me.XrLabel29.Name = "XrLabel29"
        Me.XrLabel29.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel29.SizeF = New System.Drawing.SizeF(111.8214!, 58.42001!)
        Me.XrLabel29.StyleName = "Standardtext_bold"
        Me.XrLabel29.Text = "Menge"
        '
        'XrLabel28
        '
        Me.XrLabel28.CanShrink = True
        Me.XrLabel28.Dpi = 254.0!
        Me.XrLabel28.LocationFloat = New DevExpress.Utils.PointFloat(1383.308!, 0!)
        Me.XrLabel28.Multiline = True
        Me.XrLabel28.Name = "XrLabel28"
        Me.XrLabel28.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel28.SizeF = New System.Drawing.SizeF(151.5088!, 58.42001!)
        Me.XrLabel28.StyleName = "Standardtext_bold"
        Me.XrLabel28.Text = "Zuschlag"
        '
        'XrLabel27
        '
        Me.XrLabel27.CanShrink = True
        Me.XrLabel27.Dpi = 254.0!
        Me.XrLabel27.LocationFloat = New DevExpress.Utils.PointFloat(639.7593!, 0!)
        Me.XrLabel27.Multiline = True
        Me.XrLabel27.Name = "XrLabel27"
        Me.XrLabel27.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel27.SizeF = New System.Drawing.SizeF(259.7923!, 58.42001!)
        Me.XrLabel27.StyleName = "Standardtext_bold"
        Me.XrLabel27.Text = "Besonderheiten"
        '
        'XrLabel26
        '
        Me.XrLabel26.CanShrink = True
        Me.XrLabel26.Dpi = 254.0!
        Me.XrLabel26.LocationFloat = New DevExpress.Utils.PointFloat(537.129!, 0!)
        Me.XrLabel26.Multiline = True
        Me.XrLabel26.Name = "XrLabel26"
        Me.XrLabel26.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel26.SizeF = New System.Drawing.SizeF(81.46368!, 58.42001!)
        Me.XrLabel26.StyleName = "Standardtext_bold"
        Me.XrLabel26.Text = "Std."
        '
        'XrLabel25
        '
        Me.XrLabel25.CanShrink = True
        Me.XrLabel25.Dpi = 254.0!
        Me.XrLabel25.LocationFloat = New DevExpress.Utils.PointFloat(405.0903!, 0!)
        Me.XrLabel25.Multiline = True
        Me.XrLabel25.Name = "XrLabel25"
        Me.XrLabel25.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel25.SizeF = New System.Drawing.SizeF(78.53943!, 58.42!)
        Me.XrLabel25.StyleName = "Standardtext_bold"
        Me.XrLabel25.Text = "Bis"
        '
        'XrLabel24
        '
        Me.XrLabel24.CanShrink = True
        Me.XrLabel24.Dpi = 254.0!
        Me.XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(274.6092!, 0!)
        Me.XrLabel24.Multiline = True
        Me.XrLabel24.Name = "XrLabel24"
        Me.XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel24.SizeF = New System.Drawing.SizeF(84.10959!, 58.42!)
        Me.XrLabel24.StyleName = "Standardtext_bold"
        Me.XrLabel24.Text = "Von"
        '
        'XrLabel22
        '
        Me.XrLabel22.CanShrink = True
        Me.XrLabel22.Dpi = 254.0!
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(129.6459!, 58.42!)
        Me.XrLabel22.StyleName = "Standardtext_bold"
        Me.XrLabel22.Text = "Datum"
        '
        'GroupFooterBand3
        '
        Me.GroupFooterBand3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageBreak1, Me.XrSubreport5, Me.XrPanel2, Me.XrSubreport4, Me.XrSubreport3, Me.XrPanel3, Me.XrPanel1})
        Me.GroupFooterBand3.Dpi = 254.0!
        Me.GroupFooterBand3.HeightF = 686.6624!
        Me.GroupFooterBand3.Level = 3
        Me.GroupFooterBand3.Name = "GroupFooterBand3"
        Me.GroupFooterBand3.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBand
        '
        'XrPageBreak1
        '
        Me.XrPageBreak1.Dpi = 254.0!
        Me.XrPageBreak1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 664.2464!)
        Me.XrPageBreak1.Name = "XrPageBreak1"
        Me.XrPageBreak1.Visible = False
        '
        'XrPanel2
        '
        Me.XrPanel2.CanShrink = True
        Me.XrPanel2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3, Me.XrLabel5, Me.XrLine5, Me.XrLine6})
        Me.XrPanel2.Dpi = 254.0!
        Me.XrPanel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 509.0956!)
        Me.XrPanel2.Name = "XrPanel2"
        Me.XrPanel2.SizeF = New System.Drawing.SizeF(1783.313!, 88.77075!)
        '
        'XrLabel3
        '
        Me.XrLabel3.Dpi = 254.0!
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(1155.063!, 30.29187!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(603.2501!, 58.41992!)
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.Text = "Mitarbeiter"
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel5
        '
        Me.XrLabel5.Dpi = 254.0!
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(26.45833!, 30.29187!)
        Me.XrLabel5.Multiline = True
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(605.8959!, 58.41992!)
        Me.XrLabel5.StylePriority.UseTextAlignment = False
        Me.XrLabel5.Text = "Arbeitszeitzusammenfassung geprüft"
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine5
        '
        Me.XrLine5.Dpi = 254.0!
        Me.XrLine5.LocationFloat = New DevExpress.Utils.PointFloat(1121.855!, 24.99988!)
        Me.XrLine5.Name = "XrLine5"
        Me.XrLine5.SizeF = New System.Drawing.SizeF(661.4583!, 5.291748!)
        '
        'XrLine6
        '
        Me.XrLine6.Dpi = 254.0!
        Me.XrLine6.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 24.99988!)
        Me.XrLine6.Name = "XrLine6"
        Me.XrLine6.SizeF = New System.Drawing.SizeF(661.4583!, 5.291748!)
        '
        'XrPanel3
        '
        Me.XrPanel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel10})
        Me.XrPanel3.Dpi = 254.0!
        Me.XrPanel3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 197.191!)
        Me.XrPanel3.Name = "XrPanel3"
        Me.XrPanel3.SizeF = New System.Drawing.SizeF(1786.478!, 66.14583!)
        Me.XrPanel3.StylePriority.UseBackColor = False
        '
        'XrLabel10
        '
        Me.XrLabel10.Dpi = 254.0!
        Me.XrLabel10.ForeColor = System.Drawing.Color.White
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(25.00001!, 0!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(855.5302!, 66.14584!)
        Me.XrLabel10.StylePriority.UseForeColor = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.Text = "Zusammenfassung der Arbeits- und Fehlzeiten"
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPanel1
        '
        Me.XrPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.XrPanel1.CanShrink = True
        Me.XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblWichtigkeit})
        Me.XrPanel1.Dpi = 254.0!
        Me.XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(2.145299!, 25.00009!)
        Me.XrPanel1.Name = "XrPanel1"
        Me.XrPanel1.SizeF = New System.Drawing.SizeF(1784.332!, 66.14583!)
        Me.XrPanel1.StylePriority.UseBackColor = False
        '
        'lblWichtigkeit
        '
        Me.lblWichtigkeit.Dpi = 254.0!
        Me.lblWichtigkeit.ForeColor = System.Drawing.Color.White
        Me.lblWichtigkeit.LocationFloat = New DevExpress.Utils.PointFloat(25.0!, 0!)
        Me.lblWichtigkeit.Multiline = True
        Me.lblWichtigkeit.Name = "lblWichtigkeit"
        Me.lblWichtigkeit.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.lblWichtigkeit.SizeF = New System.Drawing.SizeF(577.7177!, 66.14584!)
        Me.lblWichtigkeit.StylePriority.UseForeColor = False
        Me.lblWichtigkeit.StylePriority.UseTextAlignment = False
        Me.lblWichtigkeit.Text = "Zusammenfassung der Zuschläge"
        Me.lblWichtigkeit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblDatum, Me.lblSeite, Me.lblFußzeile, Me.XrLabel12, Me.XrLabel11})
        Me.PageFooter.Dpi = 254.0!
        Me.PageFooter.HeightF = 127.4339!
        Me.PageFooter.Name = "PageFooter"
        '
        'XrLabel12
        '
        Me.XrLabel12.Dpi = 254.0!
        Me.XrLabel12.Font = New DevExpress.Drawing.DXFont("Arial", 7.5!)
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(1310.42!, 0!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(476.0576!, 52.91667!)
        Me.XrLabel12.StylePriority.UseFont = False
        Me.XrLabel12.StylePriority.UseTextAlignment = False
        Me.XrLabel12.Text = "* Tag an dem Arbeitszeit hinterlegt ist."
        Me.XrLabel12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrLabel12.Visible = False
        Me.XrLabel12.WordWrap = False
        '
        'XrLabel11
        '
        Me.XrLabel11.BorderColor = System.Drawing.Color.Transparent
        Me.XrLabel11.Dpi = 254.0!
        Me.XrLabel11.Font = New DevExpress.Drawing.DXFont("Arial", 1.0!)
        Me.XrLabel11.ForeColor = System.Drawing.Color.Transparent
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(2.145218!, 0.0!)
        Me.XrLabel11.Multiline = True
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 0, 0, 254.0!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(254.0!, 58.42!)
        Me.XrLabel11.StylePriority.UseBorderColor = False
        Me.XrLabel11.StylePriority.UseFont = False
        Me.XrLabel11.StylePriority.UseForeColor = False
        Me.XrLabel11.Text = "-"
        '
        'pUserID
        '
        Me.pUserID.Description = "pUserID"
        Me.pUserID.Name = "pUserID"
        Me.pUserID.Type = GetType(Integer)
        Me.pUserID.ValueInfo = "0"
        DynamicListLookUpSettings1.DataMember = "Query"
        DynamicListLookUpSettings1.DataSource = Me.SqlDataSource2
        DynamicListLookUpSettings1.DisplayMember = "UserID"
        DynamicListLookUpSettings1.FilterString = Nothing
        DynamicListLookUpSettings1.SortMember = Nothing
        DynamicListLookUpSettings1.ValueMember = "UserID"
        Me.pUserID.ValueSourceSettings = DynamicListLookUpSettings1
        Me.pUserID.Visible = False
        '
        'GroupFooterBand1
        '
        Me.GroupFooterBand1.Dpi = 254.0!
        Me.GroupFooterBand1.GroupUnion = DevExpress.XtraReports.UI.GroupFooterUnion.WithLastDetail
        Me.GroupFooterBand1.HeightF = 0.0!
        Me.GroupFooterBand1.Level = 1
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        Me.GroupFooterBand1.StyleName = "Standardtext"
        Me.GroupFooterBand1.Visible = False
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'pIntMonth
        '
        Me.pIntMonth.Description = "Monat"
        Me.pIntMonth.Name = "pIntMonth"
        Me.pIntMonth.Type = GetType(Integer)
        Me.pIntMonth.ValueInfo = "0"
        DynamicListLookUpSettings2.DataMember = "Query"
        DynamicListLookUpSettings2.DataSource = Me.SqlDataSource4
        DynamicListLookUpSettings2.DisplayMember = "MonthName"
        DynamicListLookUpSettings2.FilterString = Nothing
        DynamicListLookUpSettings2.SortMember = Nothing
        DynamicListLookUpSettings2.ValueMember = "Month"
        Me.pIntMonth.ValueSourceSettings = DynamicListLookUpSettings2
        '
        'pIntYear
        '
        Me.pIntYear.Description = "Jahr"
        Me.pIntYear.Name = "pIntYear"
        Me.pIntYear.Type = GetType(Integer)
        Me.pIntYear.ValueInfo = "0"
        DynamicListLookUpSettings3.DataMember = "Query"
        DynamicListLookUpSettings3.DataSource = Me.SqlDataSource3
        DynamicListLookUpSettings3.DisplayMember = "Year"
        DynamicListLookUpSettings3.FilterString = Nothing
        DynamicListLookUpSettings3.SortMember = Nothing
        DynamicListLookUpSettings3.SortOrder = DevExpress.Data.ColumnSortOrder.Descending
        DynamicListLookUpSettings3.ValueMember = "Year"
        Me.pIntYear.ValueSourceSettings = DynamicListLookUpSettings3
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.XrLabel30, Me.XrLabel29, Me.XrLabel28, Me.XrLabel27, Me.XrLabel26, Me.XrLabel25, Me.XrLabel24, Me.XrLabel22})
        Me.GroupHeader1.Dpi = 254.0!
        Me.GroupHeader1.HeightF = 67.45761!
        Me.GroupHeader1.Level = 2
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatEveryPage = True
        '
        'pPersID
        '
        Me.pPersID.AllowNull = True
        Me.pPersID.Description = "pPersID"
        Me.pPersID.Name = "pPersID"
        Me.pPersID.Visible = False
        '
        'XrSubreport2
        '
        Me.XrSubreport2.CanShrink = True
        Me.XrSubreport2.Dpi = 254.0!
        Me.XrSubreport2.LocationFloat = New DevExpress.Utils.PointFloat(1120.0!, 0!)
        Me.XrSubreport2.Name = "XrSubreport2"
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parDatum", Nothing, "Query.Datum"))
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parDatum", Nothing, "Query.Datum"))
        Me.XrSubreport2.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport2.ReportSource = New subrptLohndatenZuschläge()
        Me.XrSubreport2.SizeF = New System.Drawing.SizeF(667.8292!, 58.42!)
        '
        'XrSubreport1
        '
        Me.XrSubreport1.CanShrink = True
        Me.XrSubreport1.Dpi = 254.0!
        Me.XrSubreport1.LocationFloat = New DevExpress.Utils.PointFloat(256.0833!, 0.0!)
        Me.XrSubreport1.Name = "XrSubreport1"
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parDatum", Nothing, "Query.Datum"))
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parDatum", Nothing, "Query.Datum"))
        Me.XrSubreport1.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport1.ReportSource = New subrptLohndatenZeiten()
        Me.XrSubreport1.SizeF = New System.Drawing.SizeF(800.0!, 58.42!)
        '
        'XrSubreport6
        '
        Me.XrSubreport6.CanShrink = True
        Me.XrSubreport6.Dpi = 254.0!
        Me.XrSubreport6.LocationFloat = New DevExpress.Utils.PointFloat(2.145218!, 0.0!)
        Me.XrSubreport6.Name = "XrSubreport6"
        Me.XrSubreport6.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport6.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport6.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pDatum", Nothing, "Query.Datum"))
        Me.XrSubreport6.ReportSource = New subrptLohndatenUnterbrechung()
        Me.XrSubreport6.SizeF = New System.Drawing.SizeF(849.3124!, 45.19083!)
        '
        'XrSubreport5
        '
        Me.XrSubreport5.CanShrink = True
        Me.XrSubreport5.Dpi = 254.0!
        Me.XrSubreport5.LocationFloat = New DevExpress.Utils.PointFloat(26.00011!, 632.3907!)
        Me.XrSubreport5.Name = "XrSubreport5"
        Me.XrSubreport5.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport5.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport5.ReportSource = New subrptLohndatenWochenÜStd()
        Me.XrSubreport5.SizeF = New System.Drawing.SizeF(1732.313!, 18.73254!)
        Me.XrSubreport5.Visible = False
        '
        'XrSubreport4
        '
        Me.XrSubreport4.CanShrink = True
        Me.XrSubreport4.Dpi = 254.0!
        Me.XrSubreport4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 263.3368!)
        Me.XrSubreport4.Name = "XrSubreport4"
        Me.XrSubreport4.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport4.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport4.ReportSource = New subrptLohndatenSummen()
        Me.XrSubreport4.SizeF = New System.Drawing.SizeF(1787.829!, 50.30493!)
        '
        'XrSubreport3
        '
        Me.XrSubreport3.CanShrink = True
        Me.XrSubreport3.Dpi = 254.0!
        Me.XrSubreport3.LocationFloat = New DevExpress.Utils.PointFloat(2.145218!, 91.14592!)
        Me.XrSubreport3.Name = "XrSubreport3"
        Me.XrSubreport3.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("parPersNr", Nothing, "Query.PersNr"))
        Me.XrSubreport3.ParameterBindings.Add(New DevExpress.XtraReports.UI.ParameterBinding("pUserID", Nothing, "Query.UserID"))
        Me.XrSubreport3.ReportSource = New subrptLohndatenZusammenfassungZuschläge()
        Me.XrSubreport3.SizeF = New System.Drawing.SizeF(1781.168!, 58.42!)
        '
        'rptLohndatenzusammenfassung
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.GroupHeaderBand2, Me.GroupFooterBand1, Me.GroupHeaderBand3, Me.GroupFooterBand2, Me.GroupHeaderBand4, Me.GroupFooterBand3, Me.PageFooter, Me.GroupHeader1})
        Me.Bookmark = "Mitarbeiter"
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1, Me.SqlDataSource2, Me.SqlDataSource3, Me.SqlDataSource4})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 254.0!
        Me.FilterString = "[UserID] = ?pUserID"
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(150.0!, 150.0!, 150.0!, 41.02382!)
        Me.PageHeightF = 2970
        Me.PageWidthF = 2100
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.pUserID, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.pIntMonth, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.pIntYear, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.pUserID, Me.pIntMonth, Me.pIntYear, Me.pPersID})
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 33.07292!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Überschrift, Me.Standardtext, Me.Standardtext_rot, Me.Standardtext_grün, Me.Fußzeile, Me.Standardtext_bold, Me.Standardtext_bold_blau})
        Me.Version = "25.1"
        Watermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {Watermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents GroupHeaderBand2 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents GroupHeaderBand3 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Überschrift As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblDatum As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents lblFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents lblSeite As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents Standardtext_rot As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_grün As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Fußzeile As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents GroupFooterBand2 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrLabel23 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeaderBand4 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabel30 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel29 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel28 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel27 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel26 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel25 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel24 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrSubreport2 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents XrSubreport1 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents GroupFooterBand3 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents XrPanel3 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPanel1 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents lblWichtigkeit As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents XrSubreport3 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents pUserID As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SqlDataSource2 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSubreport4 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents pIntMonth As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents pIntYear As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SqlDataSource3 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents SqlDataSource4 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents XrSubreport6 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrPanel2 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine5 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine6 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSubreport5 As DevExpress.XtraReports.UI.XRSubreport
    Friend WithEvents XrPageBreak1 As DevExpress.XtraReports.UI.XRPageBreak
    Friend WithEvents pPersID As DevExpress.XtraReports.Parameters.Parameter
End Class
