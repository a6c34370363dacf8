' Produces a summation report whose grouping is picked by lngDBObjectID: the ids 179 to 182 each
' choose a stored procedure, a heading, a footer and a column label. When the report asks for
' data, the procedure fills three temp tables named for this object and user. The report's four
' SQL queries are then pointed at those tables: two plain selects, plus two numbered selects over
' the third table, split on whether the first column starts with "Gesamt". After printing, the
' three tables are dropped.
Option Compare Text
Imports DevExpress.XtraReports.UI
Imports cyneren.base
Partial Public Class rptTeleReportSummationBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    Friend WithEvents XrTableCell104 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell105 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell106 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell107 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell108 As DevExpress.XtraReports.UI.XRTableCell

    ''' <summary>
    ''' Field initializers run when the report is constructed, so these names are fixed then.
    ''' Putting both the object id and the user id in each name keeps the tables of different report
    ''' types and different users apart.
    ''' </summary>
    Private strTableName1 As String = "tmptblTeleReportSummationBy1_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName2 As String = "tmptblTeleReportSummationBy2_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName3 As String = "tmptblTeleReportSummationBy3_" & lngDBObjectID & "_" & lngActUserID
    ''' <summary>
    ''' Set only for ids 179 to 182; for any other id it stays Nothing.
    ''' </summary>
    Private strStoredProcedure As String
    ''' <summary>
    ''' The procedure runs at the start of DataSourceDemanded (FillTempTables), so the tables exist
    ''' before it selects from them, also for a rebuilt document after AfterPrint dropped them.
    ''' </summary>
    Public Sub New()
        Select Case lngDBObjectID
            Case "179"
                strStoredProcedure = "tele_Report_getData_summationReportByBaulast"
            Case "180"
                strStoredProcedure = "tele_Report_getData_summationReportByVehicle"
            Case "181"
                strStoredProcedure = "tele_Report_getData_summationReportByStreet"
            Case "182"
                strStoredProcedure = "tele_Report_getData_summationReportByProduct"
        End Select

        InitializeComponent()

        ' Every SqlDataSource found in the report gets the shared connection parameters and a 600
        ' second command timeout.
        For Each ds As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Private Sub FillTempTables()
        ' Failures are written to the console and passed on, so the report is not built without
        ' its tables.
        Try

            ' Stored procedure call before providing data to the report
            Using cnSQL As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                cnSQL.Open()
                Using command As New SqlClient.SqlCommand(strStoredProcedure, cnSQL)
                    command.CommandType = CommandType.StoredProcedure
                    ' This 120 second limit covers only the procedure call and is separate from
                    ' the 600 seconds given to the report's data sources.
                    command.CommandTimeout = 120 ' Set a suitable timeout value
                    command.Parameters.AddWithValue("@userId", lngActUserID)
                    ' The three names are passed to the procedure so it writes its result sets to
                    ' exactly the tables that DataSourceDemanded later selects from.
                    command.Parameters.AddWithValue("@tmpTableResultSetOne", strTableName1)
                    command.Parameters.AddWithValue("@tmpTableResultSetTwo", strTableName2)
                    command.Parameters.AddWithValue("@tmpTableResultSetThree", strTableName3)
                    ' Execute the stored procedure
                    command.ExecuteReader()
                End Using
            End Using

        Catch ex As Exception
            ' Handle any exceptions that occur during the execution
            Console.WriteLine($"Error: {ex.Message}")
            ' The rethrow keeps the original stack trace and stops DataSourceDemanded before any
            ' query is pointed at a missing table.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Ids outside 179 to 182 keep the heading text set in the designer.
    ''' </summary>
    Private Sub lblÜberschrift_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles lblÜberschrift.BeforePrint
        Select Case lngDBObjectID
            Case "179"
                lblÜberschrift.Text = "Summenauswertung nach Baulast"
            Case "180"
                lblÜberschrift.Text = "Summenauswertung nach Fahrzeugen"
            Case "181"
                lblÜberschrift.Text = "Summenauswertung nach Straßen"
            Case "182"
                lblÜberschrift.Text = "Summenauswertung nach Produkten"
        End Select
    End Sub

    Private Sub txtFußzeile_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtFußzeile.BeforePrint
        Select Case lngDBObjectID
            Case "179"
                txtFußzeile.Text = strApplicationTitle & " | Summenauswertung nach Baulast"
            Case "180"
                txtFußzeile.Text = strApplicationTitle & " | Summenauswertung nach Fahrzeugen"
            Case "181"
                txtFußzeile.Text = strApplicationTitle & " | Summenauswertung nach Straßen"
            Case "182"
                txtFußzeile.Text = strApplicationTitle & " | Summenauswertung nach Produkten"
        End Select
    End Sub

    ''' <summary>
    ''' The loading screen is turned off before the drop is attempted, so it goes away even if the
    ''' drop fails. Errors here are only logged, not rethrown.
    ''' </summary>
    Private Sub rptTeleReportSummationBy_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        SetLoadingScreen(False)
        Try
            Using cnSQL As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                cnSQL.Open()
                ' IF EXISTS lets this run without error when a table was never created, for
                ' example after the procedure failed.
                Dim dropTableSQL As String = $"DROP TABLE IF EXISTS {strTableName1};" &
                    $"DROP TABLE IF EXISTS {strTableName2};" &
                    $"DROP TABLE IF EXISTS {strTableName3};"

                Using dropCmd As New SqlClient.SqlCommand(dropTableSQL, cnSQL)
                    dropCmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("Error dropping temp tables: " & ex.Message)
        End Try
    End Sub

    Private Sub rptTeleReportSummationBy_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        FillTempTables()
        DataSource.ConnectionParameters = ReportconnectionParameters
        Dim cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
        Dim strQueryBasic1 = $"SELECT * FROM {strTableName1};"
        Dim strQueryBasic2 = $"SELECT * FROM {strTableName2};"

        ' The outer WHERE filters on the column named [1] from the numbered select. Rows whose
        ' value starts with "Gesamt" count as totals and go to the sum query; all other rows go to
        ' the grouped query. The match follows the database's LIKE rules, not Option Compare Text.
        Dim strQueryGrouped = "SELECT * FROM (" & BuildNumberedSelect(strTableName3, cn, 1) & ") X WHERE X.[1] NOT LIKE 'Gesamt%';"
        Dim strQuerySumGrouped = "SELECT * FROM (" & BuildNumberedSelect(strTableName3, cn, 1) & ") X WHERE X.[1] LIKE 'Gesamt%';"
        ' Indexes 0 to 3 must match the order of the queries defined on the data source.
        DataSource.Queries(0).sql = strQueryBasic1
        DataSource.Queries(1).sql = strQueryBasic2
        DataSource.Queries(2).sql = strQueryGrouped
        DataSource.Queries(3).sql = strQuerySumGrouped
        ' Rebuild the result schema.
        DataSource.RebuildResultSchema()
        ' Fill runs after the schema rebuild, so the data is loaded with the columns the procedure
        ' produced this time.
        DataSource.Fill()
    End Sub

    Private Sub XrLabel3_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles XrLabel3.BeforePrint
        Select Case lngDBObjectID
            Case "179"
                ' Only the placeholder word is replaced. Once it is gone, later BeforePrint calls
                ' find nothing to replace and leave the text as it is.
                XrLabel3.Text = Replace(XrLabel3.Text, "Gruppierung", "Baulast")
            Case "180"
                XrLabel3.Text = Replace(XrLabel3.Text, "Gruppierung", "Fahrzeug")
            Case "181"
                XrLabel3.Text = Replace(XrLabel3.Text, "Gruppierung", "Straße")
            Case "182"
                XrLabel3.Text = Replace(XrLabel3.Text, "Gruppierung", "Produkt")
        End Select

    End Sub

    ''' <summary>
    ''' The group table header is built again from the data source each time this band prints.
    ''' </summary>
    Private Sub GroupHeaderBand1_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GroupHeaderBand1.BeforePrint
        BuildHeader(Me.XrTableGroups, Me.XrTable4, Me.DataSource)
    End Sub

End Class
