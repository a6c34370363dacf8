' Fills the subreport's data on demand from the category IDs in strOpenArgs. The IDs become an
' integer IN list in SQL that joins control records, their current detail relations, a view named
' from strPARViewName and intPARClientID, translated object values and the user's filter table.
' That SQL replaces the first query's text, UserID is bound from lngActUserID, and Fill runs it.
Option Compare Text

Imports System.Windows.Controls
Imports DevExpress.XtraReports.UI

Public Class subrptObjectCurrent
    Private Sub subrptObjectCurrent_DataSourceDemanded(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DataSourceDemanded
        DataSource.ConnectionParameters = ReportconnectionParameters
        ' Either separator is accepted, and strOpenArgs keeps the rewritten value after this
        ' handler.
        strOpenArgs = Replace(strOpenArgs, ";", ",")

        Dim lstCategoryIDs As New List(Of String)
        For Each strCategoryID As String In Split(strOpenArgs, ",")
            Dim intCategoryID As Integer
            ' Entries that are not integers are dropped, so only numbers (or NULL when none are
            ' valid) reach the IN list; "3;5,x" yields "3,5".
            If Integer.TryParse(Trim(strCategoryID), intCategoryID) Then
                ' Storing the parsed number rather than the raw text normalises entries, so " 05"
                ' becomes "5".
                lstCategoryIDs.Add(intCategoryID.ToString())
            End If
        Next
        ' With no valid ID the clause reads IN (NULL), which is valid SQL but matches no row,
        ' instead of the invalid IN ().
        If lstCategoryIDs.Count = 0 Then
            lstCategoryIDs.Add("NULL")
        End If

        ' The view name is built per view and client: "Abc" with client 7 gives vw_FlexiAbc_7,
        ' which also serves as its own alias.
        Dim strSQL As String = "SELECT tblObjectKontrolle.ObjectID, vw_ObjectValuesUebersetzt.LabelCaption AS LabelBeschriftung, vw_ObjectValuesUebersetzt.Value AS Val, Akt_Generation AS Generation, Kontrolleur, CreateUser, KontrollArt, Letzte_Kontrolle AS KontrollDatum, vw_Flexi" & strPARViewName & "_" & intPARClientID & ".createDate, tblObjectKontrolle.AuftragsErinnID, vw_ObjectValuesUebersetzt.KatasterKategorie, vw_ObjectValuesUebersetzt.ObjectGroup, vw_ObjectValuesUebersetzt.SortCategory, vw_ObjectValuesUebersetzt.TabIndex, tblObjectKontrollRelation.isActual"
        strSQL += " FROM(((dbo.tblObjectKontrolle tblObjectKontrolle"
        strSQL += " INNER JOIN dbo.tblObjectKontrollRelation tblObjectKontrollRelation ON(tblObjectKontrollRelation.ObjectKontrollID=tblObjectKontrolle.ObjectKontrollID))"
        strSQL += " INNER JOIN dbo.vw_Flexi" & strPARViewName & "_" & intPARClientID & " vw_Flexi" & strPARViewName & "_" & intPARClientID & " ON(vw_Flexi" & strPARViewName & "_" & intPARClientID & ".ObjectID=tblObjectKontrolle.ObjectID))"
        strSQL += " INNER JOIN dbo.vw_ObjectValuesUebersetzt vw_ObjectValuesUebersetzt ON(vw_ObjectValuesUebersetzt.ObjectKontrollDetailID=tblObjectKontrollRelation.ObjectkontrollDetailID))"
        strSQL += " INNER JOIN tmptblFlexiFilterIDUser ON tblObjectKontrolle.ObjectID=tmptblFlexiFilterIDUser.FlexiFilterPK AND tmptblFlexiFilterIDUser.UserID=@UserID"
        strSQL += " WHERE((tblObjectKontrollRelation.isActual=1) AND (vw_ObjectValuesUebersetzt.ObjectKontrollCategoryID IN (" & String.Join(",", lstCategoryIDs) & ")));"

        ' DirectCast requires the first query to be a CustomSqlQuery, otherwise an
        ' InvalidCastException is thrown.
        DirectCast(DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = strSQL
        ' Only the running user's filter rows, so another user's pick of the same object does not repeat its values.
        DataSource.Queries(0).Parameters.Clear()
        ' The name matches @UserID in the join, and clearing first keeps a repeated demand from
        ' adding a second parameter.
        DataSource.Queries(0).Parameters.Add(New DevExpress.DataAccess.Sql.QueryParameter("UserID", GetType(Long), lngActUserID))
        DataSource.Fill()


    End Sub
End Class
