' Builds an order sheet report for a list of order IDs and can pad it with blank pages for duplex
' printing. The constructor points every SQL data source at the shared connection settings.
' DataSourceDemanded then rewrites the single query from the global ID list, year and client, and
' fills it. While the report prints, each page that shows the heading label is recorded in
' lstReportBreaks. After printing, AfterPrint uses those page numbers to insert blank pages, then
' hides the loading screen.
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports DevExpress.DataAccess.Sql

Partial Public Class rptAuftragsblatt
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private WithEvents txtBeschreibung As DevExpress.XtraReports.UI.XRLabel
    Private WithEvents lblBeschreibung As DevExpress.XtraReports.UI.XRLabel

    Public Sub New()
        InitializeComponent()

        ' DbCommandTimeout is in seconds, so each SQL source found here may run for up to ten
        ' minutes.
        Dim objSource = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
        For Each source In objSource
            If TypeOf (source) Is SqlDataSource Then
                source.ConnectionParameters = ReportconnectionParameters
                source.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        ' Starts empty for each report instance; PrintOnPage fills it and AfterPrint reads it.
        lstReportBreaks = New List(Of Integer)
    End Sub
    Private Sub lblÜberschrift_PrintOnPage(sender As Object, e As DevExpress.XtraReports.UI.PrintOnPageEventArgs) Handles lblÜberschrift.PrintOnPage
        ' PageIndex is zero-based, so this stores 1-based page numbers; repeated entries are
        ' removed in AfterPrint.
        lstReportBreaks.Add(e.PageIndex + 1)
    End Sub

    Private Sub rptAuftragsblatt_AfterPrint(sender As Object, e As System.EventArgs) Handles Me.AfterPrint
        ' Counts the blank pages already inserted, because each insertion moves every later page
        ' back by one.
        Dim intDublexdruckShift As Integer
        If (bolDuplexdruck = True) Then
            intDublexdruckShift = 0
            lstReportBreaks = lstReportBreaks.Distinct.ToList()
            For Each li As Integer In lstReportBreaks
                ' Page 1 is already odd and needs no padding.
                If li <> 1 Then
                    ' A heading on an even page would print on a back side. Example: with breaks 3
                    ' and 4, page 3 stays, and page 4 gets a blank before it. A later break at 6
                    ' becomes 7 and is left alone.
                    If (li + intDublexdruckShift) Mod 2 = 0 Then
                        Dim leerSeite As New rptBlankPage
                        leerSeite.CreateDocument(False)
                        ' li - 1 + shift is the heading page's current zero-based index, so the
                        ' blank page lands directly before it.
                        Me.Pages.Insert(li - 1 + intDublexdruckShift, leerSeite.Pages(0))
                        intDublexdruckShift = intDublexdruckShift + 1
                    End If
                End If
            Next
        End If

        SetLoadingScreen(False)
    End Sub

    Private Sub rptAuftragsblatt_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded

        DataSource.ConnectionParameters = ReportconnectionParameters

        Dim command As String

        Dim lstIDs As New List(Of String)
        ' Each comma-separated piece is trimmed and kept only if it parses as Long. Its
        ' reformatted number, not the raw text, goes into the IN list; for example, "12, x,7"
        ' yields 12,7.
        For Each strID As String In Split(strOpenArgs, ",")
            Dim lngID As Long
            If Long.TryParse(Trim(strID), lngID) Then lstIDs.Add(lngID.ToString())
        Next
        ' With no valid ID, IN (NULL) keeps the statement valid and matches no rows.
        If lstIDs.Count = 0 Then lstIDs.Add("NULL")

        command = "Select vw_Aufträge_ohne_Prüftermine.AuftragsErinnID, vw_Aufträge_ohne_Prüftermine.Auftrag As Auftragstext, "
        command = command & " vw_Aufträge_ohne_Prüftermine.MerkDatum, vw_Aufträge_ohne_Prüftermine.ErstelltVon, vw_Aufträge_ohne_Prüftermine.ErstelltName, vw_Aufträge_ohne_Prüftermine.AuftragsDatum, "
        command = command & " vw_Aufträge_ohne_Prüftermine.FreiAuftNr, vw_Aufträge_ohne_Prüftermine.Auftragsart, vw_Aufträge_ohne_Prüftermine.AuftrKategorie, "
        command = command & " vw_Aufträge_ohne_Prüftermine.Auftragsstatus, vw_Aufträge_ohne_Prüftermine.SachbAnrede, vw_Aufträge_ohne_Prüftermine.SachbName, "
        command = command & " vw_Aufträge_ohne_Prüftermine.ProbNr, vw_Aufträge_ohne_Prüftermine.Tätigkeit, vw_Aufträge_ohne_Prüftermine.Abschnitt, "
        command = command & " vw_Aufträge_ohne_Prüftermine.Y, vw_Aufträge_ohne_Prüftermine.X, vw_Aufträge_ohne_Prüftermine.Ortsbeschr, vw_Aufträge_ohne_Prüftermine.Sonstiges, "
        command = command & " vw_Aufträge_ohne_Prüftermine.Ausführer, vw_Aufträge_ohne_Prüftermine.BuchGerät, vw_Aufträge_ohne_Prüftermine.BuchPers, vw_Aufträge_ohne_Prüftermine.PrioText, "
        command = command & " vw_Aufträge_ohne_Prüftermine.ErledigungsTermin, vw_Aufträge_ohne_Prüftermine.AuftragFuer, vw_Aufträge_ohne_Prüftermine.KundeKomplettName, "
        command = command & " vw_Aufträge_ohne_Prüftermine.AnsprechAnrede, vw_Aufträge_ohne_Prüftermine.AnsprechPartner, vw_Aufträge_ohne_Prüftermine.KTR_Code, "
        command = command & " vw_Aufträge_ohne_Prüftermine.KTR_Beschreib, vw_Aufträge_ohne_Prüftermine.VerwKST, vw_Aufträge_ohne_Prüftermine.VerwKSTBeschreib, "
        command = command & " vw_Aufträge_ohne_Prüftermine.Sachk, vw_Aufträge_ohne_Prüftermine.SachkBeschreib, vw_Aufträge_ohne_Prüftermine.MWSt, "
        command = command & " vw_Aufträge_ohne_Prüftermine.Vorkkosten, vw_Aufträge_ohne_Prüftermine.ErledigtAm, Kosten.BruttoKosten"
        ' The outer join keeps orders that have no cost row for intPARYear; BruttoKosten is then
        ' NULL for them.
        command = command & " From vw_Aufträge_ohne_Prüftermine LEFT OUTER Join (Select AuftragsErinnID, BruttoKosten From vw_Auftragskosten "
        command = command & " Where (vw_Auftragskosten.Year = " & intPARYear & ")) As Kosten On vw_Aufträge_ohne_Prüftermine.AuftragsErinnID = Kosten.AuftragsErinnID "
        command = command & " WHERE(vw_Aufträge_ohne_Prüftermine.InterneAuftrArt = 0) And (vw_Aufträge_ohne_Prüftermine.ClientID = " & intPARClientID & ") And (vw_Aufträge_ohne_Prüftermine.AuftragsErinnID In (" & String.Join(",", lstIDs) & "))"

        ' Requires the first query to be a CustomSqlQuery, or DirectCast throws.
        ' RebuildResultSchema runs after Fill so the fields match the new statement.
        DirectCast(Me.DataSource.Queries(0), CustomSqlQuery).Sql = command
        Me.DataSource.Fill()
        Me.DataSource.RebuildResultSchema()

    End Sub

    Private Sub rptAuftragsblatt_BeforePrint(sender As Object, e As CancelEventArgs) Handles MyBase.BeforePrint

        ' One flag decides whether all four drill-down detail reports start expanded or collapsed.
        DetailReport1.DrillDownExpanded = bolDetailsbands
        DetailReport3.DrillDownExpanded = bolDetailsbands
        DetailReport5.DrillDownExpanded = bolDetailsbands
        DetailReport7.DrillDownExpanded = bolDetailsbands
    End Sub


    Private Sub lblFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' CompareMethod.Text makes the match case-insensitive, and every occurrence of the token
        ' is replaced.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "DINOB", strApplicationTitle, , , CompareMethod.Text)
    End Sub
End Class
