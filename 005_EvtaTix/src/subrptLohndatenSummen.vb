' Sub-report whose SQL data sources get ReportconnectionParameters and a 600-second command
' timeout when it is constructed. When data is demanded and bolUhrzeitformat is set, the first
' query is replaced by a pivot and filled. The pivot turns the Thema/Menge rows of
' tmptblLohnMonatSummen into one row per PersNr and UserID, with most hour columns passed through
' ConvertHoursToHHMM. Result schemas are rebuilt in every case. With the flag off, XrLabel22
' converts its own value through the same database function before printing; with it on, the label
' is hidden.
Imports DevExpress.XtraReports.UI
Imports cyneren.base

Public Class subrptLohndatenSummen

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            ' Only SQL data sources get the connection settings; other source types keep their
            ' own.
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then

                ds.ConnectionParameters = ReportconnectionParameters


                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Private Sub subrptLohndatenSummen_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded

        If bolUhrzeitformat Then
            ' UVormonat, UVerbraucht and URest skip the conversion, so they stay plain numeric
            ' sums.
            Dim query1Sql As String = "SELECT PersNr, UserID, [dbo].[ConvertHoursToHHMM](DiffStd) AS DiffStd, [dbo].[ConvertHoursToHHMM](SollStd) AS SollStd, [dbo].[ConvertHoursToHHMM](IstStd) AS IStStd, [dbo].[ConvertHoursToHHMM](ÜStandFolgemonat) AS ÜStandFolgemonat, [dbo].[ConvertHoursToHHMM](ÜStdausbezahlt) AS ÜStdausbezahlt, [dbo].[ConvertHoursToHHMM](ÜStdgemacht) AS ÜStdgemacht, [dbo].[ConvertHoursToHHMM](ÜStdabgef) AS ÜStdabgef, [dbo].[ConvertHoursToHHMM](ÜStdRest) AS ÜStdRest, URest, UVerbraucht, UVormonat"
            query1Sql += " FROM(SELECT Thema, Menge, PersNr, UserID FROM dbo.tmptblLohnMonatSummen) AS SourceTable"
            ' SUM adds all Menge values that share a Thema, PersNr and UserID; a topic absent for
            ' a person yields NULL in its column.
            query1Sql += " PIVOT(SUM(Menge)"
            query1Sql += " FOR Thema IN([UVormonat], [UVerbraucht], [URest], [ÜStdRest], [ÜStdabgef], [ÜStdgemacht], [ÜStdausbezahlt], [ÜStandFolgemonat], [IstStd], [SollStd], [DiffStd])) AS PivotTable"

            ' The cast assumes the first query is a CustomSqlQuery; any other query type makes it
            ' throw.
            CType(Me.DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = query1Sql
            Me.DataSource.Fill()
        End If

        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            Dim sqlDataSource = DirectCast(ds, DevExpress.DataAccess.Sql.SqlDataSource)
            If TypeOf sqlDataSource Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ' Rebuilding lets the report's fields match the columns of the replaced query
                ' text.
                sqlDataSource.RebuildResultSchema()
            End If
        Next

    End Sub

    Private Sub XrLabel22_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles XrLabel22.BeforePrint
        If bolUhrzeitformat = False Then
            ' Wert aus dem DataSource lesen und Komma durch Punkt ersetzen
            Dim tmp As String = CStr(XrLabel22.Value)
            If Not String.IsNullOrEmpty(tmp) Then
                ' The comma decimal separator becomes a point, so "7,5" is sent as "7.5".
                tmp = tmp.Replace(",", ".")
            End If

            Try
                Dim sSQL As String
                Dim strReturn As String

                Using conCyneren As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                    conCyneren.Open()

                    sSQL = "SELECT dbo.ConvertHoursToHHMM (@Stunden)"
                    Using cmd As New SqlClient.SqlCommand(sSQL, conCyneren)
                        ' A Nothing value is sent as an empty string.
                        cmd.Parameters.AddWithValue("@Stunden", If(tmp, String.Empty))
                        strReturn = Convert.ToString(cmd.ExecuteScalar())
                    End Using

                    ' The label shows the function result followed by " (Std:Min)"; if anything
                    ' throws, the exception is swallowed and the text stays unchanged.
                    XrLabel22.Text = strReturn & " (Std:Min)"
                End Using

            Catch ex As Exception

            End Try
        Else
            XrLabel22.Visible = False
        End If
    End Sub
End Class
