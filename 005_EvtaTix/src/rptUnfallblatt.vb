' A DevExpress report that fills itself from a SQL query built from a year, a client and a list of
' order IDs, and adds blank pages for duplex printing. The constructor points every SQL data
' source at the shared connection settings. DataSourceDemanded then builds and runs the query.
' While pages print, the heading's PrintOnPage handler records the page numbers where it appears.
' AfterPrint uses those numbers to insert blank pages so that each section after the first starts
' on an odd page.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.XtraReports.UI

Partial Public Class rptUnfallblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        InitializeComponent()
        ' ds is typed Object, so the property sets below are late-bound; each SqlDataSource gets
        ' the shared connection and a 600-second command timeout.
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = Functions.ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
        ' Shared between the heading's PrintOnPage handler, which fills it, and AfterPrint, which
        ' reads it; it holds 1-based page numbers.
        lstReportBreaks = New List(Of Integer)
    End Sub

    Private Sub lblÜberschrift_PrintOnPage(sender As Object, e As PrintOnPageEventArgs) Handles lblÜberschrift.PrintOnPage
        ' PageIndex is zero-based, so the +1 gives a page number. The heading can print on the
        ' same page more than once, so duplicates occur here.
        lstReportBreaks.Add(e.PageIndex + 1)
    End Sub

    Private Sub rptUnfallblatt_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint

        If Functions.bolDuplexdruck Then

            Dim iOffset As Integer = 0

            ' Duplicates are removed so that one page never gets two blank pages in front of it.
            lstReportBreaks = lstReportBreaks.Distinct.ToList()

            For Each intBreak As Integer In lstReportBreaks

                ' iOffset counts the blank pages already inserted, which pushes every later break
                ' back. For example, breaks 1, 4, 7: page 1 is skipped; 4+0 is even, so a blank
                ' goes in at index 3 and that section starts on page 5; 7+1=8 is even, so a blank
                ' goes in at index 7 and that section moves to page 9.
                If intBreak <> 1 AndAlso (intBreak + iOffset) Mod 2 = 0 Then

                    '--- Create a blank page
                    Dim rptBlankPage As New rptBlankPage
                    ' The pages are built in the foreground, so Pages(0) exists before it is
                    ' taken.
                    rptBlankPage.CreateDocument(False)

                    '--- Insert the blank page
                    Me.Pages.Insert(intBreak - 1 + iOffset, rptBlankPage.Pages(0))
                    iOffset += 1

                End If
            Next

        End If

        ' The loading screen is hidden after every print, whether or not duplex is on.
        SetLoadingScreen(False)

    End Sub

    Private Sub rptUnfallblatt_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded

        ' The connection is set again here because the query below is replaced each time data is
        ' demanded.
        Me.DataSource.ConnectionParameters = Functions.ReportconnectionParameters

        ' The LEFT join keeps orders that have no cost row for intPARYear; their BruttoKosten is
        ' then null.
        Dim strSQL As String = "Select vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag, vw_Aufträge_ohne_Prüftermine.MerkDatum, vw_Aufträge_ohne_Prüftermine.ErstelltVon, vw_Aufträge_ohne_Prüftermine.ErstelltName,  vw_Aufträge_ohne_Prüftermine.AuftragsDatum,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.FreiAuftNr, vw_Aufträge_ohne_Prüftermine.Auftragsart, vw_Aufträge_ohne_Prüftermine.AuftrKategorie, vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.SachbAnrede,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.SachbName, vw_Aufträge_ohne_Prüftermine.ProbNr, vw_Aufträge_ohne_Prüftermine.Tätigkeit, vw_Aufträge_ohne_Prüftermine.Abschnitt, vw_Aufträge_ohne_Prüftermine.Y,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.X, vw_Aufträge_ohne_Prüftermine.Ortsbeschr, vw_Aufträge_ohne_Prüftermine.Sonstiges, vw_Aufträge_ohne_Prüftermine.Ausführer, vw_Aufträge_ohne_Prüftermine.BuchGerät,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.BuchPers, vw_Aufträge_ohne_Prüftermine.PrioText, vw_Aufträge_ohne_Prüftermine.ErledigungsTermin, vw_Aufträge_ohne_Prüftermine.AuftragFuer,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.KundeKomplettName, vw_Aufträge_ohne_Prüftermine.AnsprechAnrede, vw_Aufträge_ohne_Prüftermine.AnsprechPartner, vw_Aufträge_ohne_Prüftermine.KTR_Code,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.KTR_Beschreib, vw_Aufträge_ohne_Prüftermine.VerwKST, vw_Aufträge_ohne_Prüftermine.VerwKSTBeschreib, vw_Aufträge_ohne_Prüftermine.Sachk,"
        strSQL += " vw_Aufträge_ohne_Prüftermine.SachkBeschreib, vw_Aufträge_ohne_Prüftermine.MWSt, vw_Aufträge_ohne_Prüftermine.Vorkkosten, vw_Aufträge_ohne_Prüftermine.ErledigtAm, vw_Aufträge_ohne_Prüftermine.Kostenträger, vw_Aufträge_ohne_Prüftermine.UnfallKM, vw_Aufträge_ohne_Prüftermine.BuchMat, vw_Aufträge_ohne_Prüftermine.strErledigt, Kosten.BruttoKosten"
        strSQL += " From vw_Aufträge_ohne_Prüftermine LEFT OUTER Join"
        strSQL += " (Select AuftragsErinnID, BruttoKosten"
        strSQL += " From vw_Auftragskosten"
        strSQL += " Where (vw_Auftragskosten.Year = " & intPARYear & ")) As Kosten On vw_Aufträge_ohne_Prüftermine.AuftragsErinnID = Kosten.AuftragsErinnID"
        ' The ID list goes through IdListToSql, so only parsed integers reach the SQL text.
        strSQL += " WHERE(vw_Aufträge_ohne_Prüftermine.InterneAuftrArt = 1) And (vw_Aufträge_ohne_Prüftermine.ClientID = " & intPARClientID & ") And (vw_Aufträge_ohne_Prüftermine.AuftragsErinnID In (" & IdListToSql(strOpenArgs) & "))"

        ' Only the first query's text is replaced. Fill runs it, and RebuildResultSchema updates
        ' the field list to match the new columns.
        CType(Me.DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = strSQL
        Me.DataSource.Fill()
        Me.DataSource.RebuildResultSchema()

    End Sub

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes, and keeps only parts that parse as
    ''' integers. For example, "12, '7',abc" gives "12,7". An empty or null input gives "NULL", so
    ''' IN (NULL) matches no rows while the SQL stays valid.
    ''' </summary>
    Private Shared Function IdListToSql(strIds As String) As String
        Dim lstIds As New List(Of String)
        For Each strPart As String In If(strIds, String.Empty).Split(","c)
            Dim lngId As Long
            If Long.TryParse(strPart.Trim().Trim("'"c), NumberStyles.Integer, CultureInfo.InvariantCulture, lngId) Then
                lstIds.Add(lngId.ToString(CultureInfo.InvariantCulture))
            End If
        Next
        If lstIds.Count = 0 Then Return "NULL"
        Return String.Join(",", lstIds)
    End Function

    ''' <summary>
    ''' All four detail reports open or collapse together, following the one shared setting.
    ''' </summary>
    Private Sub rptUnfallblatt_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        Me.DetailReport1.DrillDownExpanded = Functions.bolDetailsbands
        Me.DetailReport3.DrillDownExpanded = Functions.bolDetailsbands
        Me.DetailReport5.DrillDownExpanded = Functions.bolDetailsbands
        Me.DetailReport7.DrillDownExpanded = Functions.bolDetailsbands
    End Sub


    Private Sub lblFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' Start 1 and count -1 replace every occurrence of the token, ignoring case, with the
        ' application title.
        CType(Me.lblFußzeile, DevExpress.XtraReports.UI.XRFieldEmbeddableControl).Text = Replace(CType(Me.lblFußzeile, DevExpress.XtraReports.UI.XRFieldEmbeddableControl).Text, "CYNEREN", Functions.strApplicationTitle, 1, -1, CompareMethod.Text)
    End Sub

End Class
