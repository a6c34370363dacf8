' Supplies this report's data on demand: it builds one grouped SQL query from values held in
' Functions, puts it into the first query of the data source and fills it. Once printing ends, the
' loading screen is hidden, and the footer label's placeholder text is replaced with the
' application title.
Option Compare Text

Public Class rptLohnartenübersicht

    Private Sub rptLohndatenübersicht_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        DataSource.ConnectionParameters = Functions.ReportconnectionParameters

        Dim strSQL As String
        ' FT is 1 when Feiertag is set or Dayname is Sa or So, otherwise 0; Std adds up
        ' InklUmgZuschläge after each value is rounded to two decimals.
        strSQL = "SELECT IIf(vw_Arbeitszeiten.Feiertag Is Not Null Or vw_Arbeitszeiten.[Dayname]='Sa' Or vw_Arbeitszeiten.Dayname='So',1,0) AS FT, vw_Arbeitszeiten.Date, vw_Arbeitszeiten.PersNr, vw_Arbeitszeiten.Nam, vw_Lohnzuschlagsbuchungen.Ansicht AS Lohnart, vw_Lohnzuschlagsbuchungen.Einheit, Day([Date]) AS Tag, Sum(Round([InklUmgZuschläge],2)) AS Std"
        strSQL = strSQL & " FROM (((SELECT DISTINCT vw_Lohnzuschlagsbuchungen.PersNr"
        strSQL = strSQL & " FROM vw_Lohnzuschlagsbuchungen"
        ' Val then CInt turns strOpenArgs into the month, e.g. "3" gives 3 and non-numeric text
        ' gives 0. The LEFT JOIN keeps days without bookings, with an empty Lohnart.
        strSQL = strSQL & " WHERE (((Month([Datum]))=" & CInt(Val(Functions.strOpenArgs)) & ") AND ((vw_Lohnzuschlagsbuchungen.Lohnzuschlag) Is Not Null) AND ((vw_Lohnzuschlagsbuchungen.Year)=" & Functions.intPARYear & ") AND ((vw_Lohnzuschlagsbuchungen.ClientID)=" & Functions.intPARClientID & ")))  AS Prep INNER JOIN tmptblMonatLohnPersNr_A ON Prep.PersNr = tmptblMonatLohnPersNr_A.[Pers Nr]) INNER JOIN vw_Arbeitszeiten ON (tmptblMonatLohnPersNr_A.Mon = vw_Arbeitszeiten.Month) AND (tmptblMonatLohnPersNr_A.[Pers Nr] = vw_Arbeitszeiten.PersNr)) LEFT JOIN vw_Lohnzuschlagsbuchungen ON (vw_Arbeitszeiten.PersNr = vw_Lohnzuschlagsbuchungen.PersNr) AND (vw_Arbeitszeiten.Year = vw_Lohnzuschlagsbuchungen.Year) AND (vw_Arbeitszeiten.ClientID = vw_Lohnzuschlagsbuchungen.ClientID) AND (vw_Arbeitszeiten.Date = vw_Lohnzuschlagsbuchungen.Datum)"
        strSQL = strSQL & " WHERE (((Year([Date]))=" & Functions.intPARYear & ") AND ((tmptblMonatLohnPersNr_A.UserID)=" & Functions.lngActUserID & "))"
        ' Schlüssel and Lohnzuschlag are grouped too, so the ORDER BY may use Schlüssel.
        strSQL = strSQL & " GROUP BY IIf(vw_Arbeitszeiten.Feiertag Is Not Null Or vw_Arbeitszeiten.[Dayname]='Sa' Or vw_Arbeitszeiten.Dayname='So',1,0), vw_Arbeitszeiten.Date, vw_Arbeitszeiten.PersNr, vw_Arbeitszeiten.Nam, vw_Lohnzuschlagsbuchungen.Ansicht, vw_Lohnzuschlagsbuchungen.Einheit, Day([Date]), vw_Lohnzuschlagsbuchungen.Schlüssel, vw_Lohnzuschlagsbuchungen.Lohnzuschlag"
        strSQL = strSQL & " ORDER BY vw_Arbeitszeiten.Nam, vw_Lohnzuschlagsbuchungen.Schlüssel, Day([Date]);"
        ' The SQL must be set before Fill runs.
        CType(DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = strSQL
        ' Timeout in seconds.
        DataSource.ConnectionOptions.CommandTimeout = 320
        DataSource.Fill()

    End Sub


    Private Sub rptLohnartenübersicht_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        Functions.SetLoadingScreen(False)
    End Sub

    Private Sub lblFußzeile_BeforePrint(sender As Object, e As ComponentModel.CancelEventArgs) Handles lblFußzeile.BeforePrint
        ' Uses Option Compare Text.
        lblFußzeile.Text = Replace(lblFußzeile.Text, "CYNEREN", Functions.strApplicationTitle)
    End Sub
End Class
