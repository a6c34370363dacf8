''' <summary>
''' Report that, in its constructor, points each SQL data source at the shared connection parameters
''' with a longer command timeout. When data is demanded and the hour-format flag is set, it swaps
''' its first query for custom SQL that shows break interruptions as HH:MM and then fills the data
''' source.
''' </summary>
Public Class subrptLohndatenUnterbrechung

    Public Sub New()

        InitializeComponent()

        ' Runs after InitializeComponent so the data sources created in the designer already
        ' exist.
        Dim dataSources As IEnumerable(Of Object) = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
        Dim ds As Object
        For Each ds In dataSources
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ' The timeout is in seconds, so 600 allows ten minutes per command.
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

    End Sub

    Private Sub subrptLohndatenUnterbrechung_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded

        ' When the flag is off, the designed query is left as it is.
        If bolUhrzeitformat = True Then
            Dim lSql As String

            lSql = "SELECT tmptblMonatLohnPersNr_A.[Pers Nr],tmptblMonatLohnPersNr_A.[UserID], vw_TagesPauseUnterbrechung.Datum,[dbo].[ConvertHoursToHHMM](vw_TagesPauseUnterbrechung.UnterbrechPause) AS UnterbrechPause"
            lSql = lSql & " FROM dbo.vw_TagesPauseUnterbrechung"
            lSql = lSql & "  INNER JOIN dbo.tmptblMonatLohnPersNr_A ON tmptblMonatLohnPersNr_A.ClientID = vw_TagesPauseUnterbrechung.ClientID "
            lSql = lSql & " AND tmptblMonatLohnPersNr_A.Year = vw_TagesPauseUnterbrechung.Year"
            ' Rows match on client, year, and the view's Name against the personnel number.
            lSql = lSql & " AND vw_TagesPauseUnterbrechung.Name = tmptblMonatLohnPersNr_A.[Pers Nr]"
            ' Days with no interruption are dropped.
            lSql = lSql & " WHERE vw_TagesPauseUnterbrechung.UnterbrechPause<>0"
            ' The first query must be a CustomSqlQuery for this cast to succeed.
            CType(DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = lSql

            DataSource.Fill()

        End If

    End Sub


End Class
