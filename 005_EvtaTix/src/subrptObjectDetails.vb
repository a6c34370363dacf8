Imports DevExpress.XtraReports.UI
Imports DevExpress.DataAccess.Sql
Imports System.Data.SqlClient

''' <summary>
''' A DevExpress subreport that prints one row per inspection value, showing a label and its value.
''' Rows are grouped under a category header and sorted within each group by TabIndex. When the
''' report asks for data, DataSourceDemanded replaces the stored query with SQL built from
''' strOpenArgs and lngActUserID, connects through ReportconnectionParameters and fills the source.
''' FilterString then keeps only the rows whose ObjectKontrollID equals the suprptObjectKontrollID
''' parameter.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class subrptObjectDetails
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose; a finalizer call passes False and
        ' skips them.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class must dispose in both paths so that the report's own resources are
        ' released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomSqlQuery1 As DevExpress.DataAccess.Sql.CustomSqlQuery = New DevExpress.DataAccess.Sql.CustomSqlQuery()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(subrptObjectDetails))
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.lblKatasterKategorie = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupFooterBand1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.SqlDataSource1 = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.Gruppierung_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Gruppierung_grau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Standardtext_bold_blau = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.suprptObjectKontrollID = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 96.0!
        Me.TopMargin.HeightF = 96.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 96.0!
        Me.BottomMargin.HeightF = 18.09064!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.XrLabel2, Me.XrLabel1})
        Me.Detail.Dpi = 96.0!
        Me.Detail.HeightF = 25.0!
        Me.Detail.HierarchyPrintOptions.Indent = 19.2!
        Me.Detail.Name = "Detail"
        Me.Detail.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("TabIndex", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrLine1
        '
        Me.XrLine1.BorderColor = System.Drawing.Color.LightGray
        Me.XrLine1.Dpi = 96.0!
        Me.XrLine1.ForeColor = System.Drawing.Color.LightGray
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 18.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(601.7008!, 5.322847!)
        Me.XrLine1.StylePriority.UseBorderColor = False
        Me.XrLine1.StylePriority.UseForeColor = False
        '
        'XrLabel2
        '
        Me.XrLabel2.CanShrink = True
        Me.XrLabel2.Dpi = 96.0!
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Val]")})
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(302.0!, 0.0!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.XrLabel2.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(299.7007!, 18.0!)
        Me.XrLabel2.StyleName = "Standardtext"
        Me.XrLabel2.Text = "txtValue"
        '
        'XrLabel1
        '
        Me.XrLabel1.CanShrink = True
        Me.XrLabel1.Dpi = 96.0!
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LabelBeschriftung]")})
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.XrLabel1.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(300.0!, 18.0!)
        Me.XrLabel1.StyleName = "Standardtext"
        Me.XrLabel1.Text = "txtLabelBeschriftung"
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.BorderColor = System.Drawing.Color.Black
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.lblKatasterKategorie})
        Me.GroupHeaderBand1.Dpi = 96.0!
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SortCategory", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 24.0!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        Me.GroupHeaderBand1.RepeatEveryPage = True
        Me.GroupHeaderBand1.StylePriority.UseBorderColor = False
        '
        'lblKatasterKategorie
        '
        Me.lblKatasterKategorie.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblKatasterKategorie.Dpi = 96.0!
        Me.lblKatasterKategorie.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[KatasterKategorie]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "Iif(IsNullOrEmpty([KatasterKategorie]),False ,True )")})
        Me.lblKatasterKategorie.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.lblKatasterKategorie.ForeColor = System.Drawing.Color.Black
        Me.lblKatasterKategorie.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.lblKatasterKategorie.Multiline = True
        Me.lblKatasterKategorie.Name = "lblKatasterKategorie"
        Me.lblKatasterKategorie.Padding = New DevExpress.XtraPrinting.PaddingInfo(2.0!, 2.0!, 0.0!, 0.0!, 96.0!)
        Me.lblKatasterKategorie.SizeF = New System.Drawing.SizeF(601.7008!, 22.08!)
        Me.lblKatasterKategorie.StyleName = "Standardtext_bold_blau"
        Me.lblKatasterKategorie.StylePriority.UseBackColor = False
        Me.lblKatasterKategorie.StylePriority.UseFont = False
        Me.lblKatasterKategorie.StylePriority.UseForeColor = False
        Me.lblKatasterKategorie.StylePriority.UseTextAlignment = False
        Me.lblKatasterKategorie.Text = "lblKatasterKategorie"
        Me.lblKatasterKategorie.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'GroupFooterBand1
        '
        Me.GroupFooterBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2})
        Me.GroupFooterBand1.Dpi = 96.0!
        Me.GroupFooterBand1.HeightF = 21.2428!
        Me.GroupFooterBand1.Name = "GroupFooterBand1"
        '
        'XrLine2
        '
        Me.XrLine2.BorderColor = System.Drawing.Color.Transparent
        Me.XrLine2.Dpi = 96.0!
        Me.XrLine2.ForeColor = System.Drawing.Color.Transparent
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(601.7007!, 5.440947!)
        Me.XrLine2.StylePriority.UseBorderColor = False
        Me.XrLine2.StylePriority.UseForeColor = False
        '
        'SqlDataSource1
        '
        Me.SqlDataSource1.ConnectionName = "localhost_CynerenTests_Connection"
        Me.SqlDataSource1.Name = "SqlDataSource1"
        CustomSqlQuery1.Name = "Query"
        CustomSqlQuery1.Sql = resources.GetString("CustomSqlQuery1.Sql")
        Me.SqlDataSource1.Queries.AddRange(New DevExpress.DataAccess.Sql.SqlQuery() {CustomSqlQuery1})
        Me.SqlDataSource1.ResultSchemaSerializable = resources.GetString("SqlDataSource1.ResultSchemaSerializable")
        '
        'Gruppierung_blau
        '
        Me.Gruppierung_blau.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Gruppierung_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_blau.ForeColor = System.Drawing.Color.White
        Me.Gruppierung_blau.Name = "Gruppierung_blau"
        Me.Gruppierung_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Standardtext
        '
        Me.Standardtext.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!)
        Me.Standardtext.ForeColor = System.Drawing.Color.Black
        Me.Standardtext.Name = "Standardtext"
        Me.Standardtext.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Standardtext_bold
        '
        Me.Standardtext_bold.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold.ForeColor = System.Drawing.Color.Black
        Me.Standardtext_bold.Name = "Standardtext_bold"
        Me.Standardtext_bold.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Gruppierung_grau
        '
        Me.Gruppierung_grau.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(194, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.Gruppierung_grau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Gruppierung_grau.ForeColor = System.Drawing.Color.Black
        Me.Gruppierung_grau.Name = "Gruppierung_grau"
        Me.Gruppierung_grau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Standardtext_bold_blau
        '
        Me.Standardtext_bold_blau.Font = New DevExpress.Drawing.DXFont("Arial", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Standardtext_bold_blau.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.Standardtext_bold_blau.Name = "Standardtext_bold_blau"
        Me.Standardtext_bold_blau.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'suprptObjectKontrollID
        '
        Me.suprptObjectKontrollID.Description = "suprptObjectKontrollID"
        Me.suprptObjectKontrollID.Name = "suprptObjectKontrollID"
        Me.suprptObjectKontrollID.Type = GetType(Integer)
        Me.suprptObjectKontrollID.ValueInfo = "0"
        Me.suprptObjectKontrollID.Visible = False
        '
        'subrptObjectDetails
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.GroupHeaderBand1, Me.GroupFooterBand1})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.SqlDataSource1})
        Me.DataMember = "Query"
        Me.DataSource = Me.SqlDataSource1
        Me.Dpi = 96.0!
        Me.FilterString = "[ObjectKontrollID] = ?suprptObjectKontrollID"
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(96.0!, 96.0!, 96.0!, 18.09064!)
        Me.PageHeightF = 1122.52!
        Me.PageWidthF = 793.7008!
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.suprptObjectKontrollID})
        Me.ReportPrintOptions.PrintOnEmptyDataSource = False
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.Pixels
        Me.SnapGridSize = 9.448819!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Gruppierung_blau, Me.Standardtext, Me.Standardtext_bold, Me.Gruppierung_grau, Me.Standardtext_bold_blau})
        Me.Version = "25.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Each field is assigned once in InitializeComponent, and WithEvents lets Handles clauses bind
    ''' to them.
    ''' </summary>
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    ''' <summary>
    ''' Bound to Val; when Val is null, SuppressAndShrink hides the label and lets the row collapse.
    ''' </summary>
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    ''' <summary>
    ''' Its Visible expression hides it for a null or empty KatasterKategorie, but the header band
    ''' still prints for each SortCategory group.
    ''' </summary>
    Friend WithEvents lblKatasterKategorie As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupFooterBand1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    ''' <summary>
    ''' The report's DataSource, with DataMember "Query" matching the name of its single query, so
    ''' renaming that query unbinds the report.
    ''' </summary>
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents Gruppierung_blau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Gruppierung_grau As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Standardtext_bold_blau As DevExpress.XtraReports.UI.XRControlStyle
    ''' <summary>
    ''' The parameter is hidden and defaults to 0. The report FilterString compares it against
    ''' ObjectKontrollID on the rows the query has already returned.
    ''' </summary>
    Friend WithEvents suprptObjectKontrollID As DevExpress.XtraReports.Parameters.Parameter

    ''' <summary>
    ''' Runs when the report asks for data. It points the data source at the shared connection,
    ''' replaces the designer query with the built statement, and fills it.
    ''' </summary>
    Private Sub subrptObjectDetails_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        ' The connection is set before Fill, so the query runs against ReportconnectionParameters
        ' and not the designer's named connection.
        DataSource.ConnectionParameters = ReportconnectionParameters
        ' the query needs to be changed before queries are executed
        Dim sqlQuery As String
        '****************************************************************************************************************************************************
        sqlQuery = "SELECT tblObjectKontrolle.ObjectID, vw_ObjectValuesUebersetzt.[LabelCaption] AS LabelBeschriftung, vw_ObjectValuesUebersetzt.Value AS Val, tblObjectKontrolle.Generation, tblFieldValue.FieldValue AS Kontrollart, tblObjectKontrolle.KontrollDatum, tblObjectKontrolle.createDate, tblObjectKontrolle.AuftragsErinnID, tblUser.NTUser AS CreateFrom, tblObjectKontrolle.ObjectKontrollID, vw_ObjectValuesUebersetzt.KatasterKategorie, vw_ObjectValuesUebersetzt.ObjectGroup, vw_ObjectValuesUebersetzt.SortCategory, vw_ObjectValuesUebersetzt.TabIndex"
        ' The report binds and groups by the aliases selected above (LabelBeschriftung, Val,
        ' KatasterKategorie, SortCategory, TabIndex), so renaming one blanks its label or breaks
        ' the grouping.
        sqlQuery = sqlQuery & " FROM((tblUser"
        ' These are inner joins, so an inspection needs at least one relation row and a matching
        ' tblUser creator row to appear.
        sqlQuery = sqlQuery & " INNER JOIN(tblObjectKontrolle"
        sqlQuery = sqlQuery & " INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID=tblObjectKontrollRelation.ObjectKontrollID)ON tblUser.UserID=tblObjectKontrolle.createUserID)"
        ' LEFT JOIN keeps inspections with no matching field value, and Kontrollart is then null.
        sqlQuery = sqlQuery & " LEFT JOIN tblFieldValue ON tblObjectKontrolle.ObjectKontrollArtID=tblFieldValue.FieldValueID)"
        ' Each relation detail row matches its rows in the view, giving one result row per value,
        ' and these become the Detail rows.
        sqlQuery = sqlQuery & " INNER JOIN vw_ObjectValuesUebersetzt ON tblObjectKontrollRelation.ObjectkontrollDetailID=vw_ObjectValuesUebersetzt.ObjectKontrollDetailID"
        ' Only objects listed in the filter table are returned.
        sqlQuery = sqlQuery & " INNER JOIN tmptblFlexiFilterIDUser ON tblObjectKontrolle.ObjectID=tmptblFlexiFilterIDUser.FlexiFilterPK AND tmptblFlexiFilterIDUser.UserID=@UserID"
        ' only numeric category IDs are placed into the statement
        Dim categoryIds As New List(Of String)
        ' Blank and non-numeric parts are dropped, so "3, x,12" becomes "3,12".
        For Each categoryPart As String In Split(strOpenArgs, ",")
            ' TryParse into a Long accepts IDs beyond the Integer range; a failed parse simply
            ' skips that part.
            Dim categoryId As Long
            ' Writing back the parsed Long, not the raw text, keeps anything but digits out of the
            ' SQL.
            If Long.TryParse(Trim(categoryPart), categoryId) Then categoryIds.Add(categoryId.ToString())
        Next
        ' With no valid ID, IN (NULL) keeps the statement valid and matches no rows.
        If categoryIds.Count = 0 Then categoryIds.Add("NULL")
        ' A repeated ID such as "3,3" stays in the list, and IN ignores the repeat, so the result
        ' rows are unchanged.
        sqlQuery = sqlQuery & " WHERE (vw_ObjectValuesUebersetzt.ObjectKontrollCategoryID IN (" & String.Join(",", categoryIds) & "))"

        '****************************************************************************************************************************************************


        CType(DataSource.Queries(0), CustomSqlQuery).Sql = sqlQuery
        ' Only the running user's filter rows, so another user's pick of the same object does not repeat its values.
        DataSource.Queries(0).Parameters.Clear()
        ' Clearing the parameters first stops a repeated DataSourceDemanded from adding a second
        ' UserID parameter.
        DataSource.Queries(0).Parameters.Add(New QueryParameter("UserID", GetType(Long), lngActUserID))
        ' Fill must come after the Sql is replaced, or the query stored in the resources runs
        ' instead.
        DataSource.Fill()
    End Sub
End Class
