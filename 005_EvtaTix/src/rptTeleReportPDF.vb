' Builds a PDF report from four per-user work tables that a stored procedure fills, then reads
' through the report's SQL data source. DataSourceDemanded runs the procedure, points the four
' data source queries at the tables, fills them and counts the rows of the "sqlSummary" result.
' While the summary band prints, that count lets DetailSummary highlight the final row. AfterPrint
' drops all four tables again, so each build depends on DataSourceDemanded recreating them first.
Option Compare Text

Imports System.ComponentModel
Imports System.Data.Common
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports System.Drawing
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.Sql.DataApi
Imports cyneren.base

Partial Public Class rptTeleReportPDF
    Inherits DevExpress.XtraReports.UI.XtraReport

    Friend WithEvents txtFußzeile As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSummary As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableGroupsSummary As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTable4Summary As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrPictureBox1 As DevExpress.XtraReports.UI.XRPictureBox

    ''' <summary>
    ''' Object ID and user ID go into each name, so parallel users or objects get separate tables.
    ''' For example, object 188 and user 42 give "tmptblTeleReportPDF1_188_42".
    ''' </summary>
    Private strTableName1 As String = "tmptblTeleReportPDF1_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName2 As String = "tmptblTeleReportPDF2_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName3 As String = "tmptblTeleReportPDF3_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName4 As String = "tmptblTeleReportPDF4_" & lngDBObjectID & "_" & lngActUserID
    ''' <summary>
    ''' DataSourceDemanded resets this index and the count below, and DetailSummary advances the
    ''' index as it prints each row.
    ''' </summary>
    Private _summaryRowIndex As Integer
    Private _summaryRowCount As Integer
    Dim strStoredProcedure As String

    Public Sub New()
        ' The procedure name is chosen here, and FillTempTables later runs whatever name this
        ' field holds. Only object ID 188 assigns one in this constructor.
        If lngDBObjectID = CLng("188") Then
            strStoredProcedure = "tele_Report_getData_detailReportByBaulastZwischenAndNkAbschnitt"
        End If
        InitializeComponent()

        ' Apply ConnectionParameters only to SqlDataSource types
        Dim dataSources = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
        For Each ds In dataSources
            If TypeOf ds Is SqlDataSource Then
                ' Every SqlDataSource on the report gets the shared connection parameters and a
                ' 600-second command timeout for reading the filled tables.
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Private Sub FillTempTables()
        Try
            ' The tables must exist before DataSourceDemanded selects from them, so the procedure
            ' runs at its start, also for a rebuilt document after AfterPrint dropped them.
            Using sqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
                sqlConnection.Open()
                Using sqlCommand As New SqlCommand(strStoredProcedure, sqlConnection)
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' This 120-second limit covers only the procedure that fills the tables, not
                    ' the later selects.
                    sqlCommand.CommandTimeout = 120
                    ' Dynamischer Tabellenname wird als Parameter übergeben

                    sqlCommand.Parameters.AddWithValue("@userId", lngActUserID)
                    ' The same four names are read in DataSourceDemanded and dropped in
                    ' AfterPrint, so all three places must stay in step.
                    sqlCommand.Parameters.AddWithValue("@tmpTableResultSetOne", strTableName1)
                    sqlCommand.Parameters.AddWithValue("@tmpTableResultSetTwo", strTableName2)
                    sqlCommand.Parameters.AddWithValue("@tmpTableResultSetThree", strTableName3)
                    sqlCommand.Parameters.AddWithValue("@tmpTableResultSetFour", strTableName4)

                    'Ausführung der Abfrage
                    sqlCommand.ExecuteReader()

                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error: {ex.Message}")
            ' The error is rethrown after logging, which stops DataSourceDemanded before it
            ' selects from tables that may not exist.
            Throw
        End Try
    End Sub

    Private Sub txtFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles txtFußzeile.BeforePrint
        ' The placeholder token "strFuß" is replaced with the application title each time the
        ' label prints.
        txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle)
    End Sub


    Private Sub rptTeleReportPDF_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        ' The loading screen is closed before the cleanup, so it closes even when dropping the
        ' tables fails.
        SetLoadingScreen(False)
        'Aufräumen:
        'Tabellen löschen
        Try
            Using sqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
                sqlConnection.Open()
                Dim sqlQuery As String

                ' IF EXISTS lets the batch succeed even when a table was never created. The catch
                ' only logs errors, so a failed cleanup does not interrupt printing.
                sqlQuery = $"DROP TABLE IF EXISTS {strTableName1};"
                sqlQuery &= $"DROP TABLE IF EXISTS {strTableName2};"
                sqlQuery &= $"DROP TABLE IF EXISTS {strTableName3};"
                sqlQuery &= $"DROP TABLE IF EXISTS {strTableName4};"
                Using sqlCommand As New SqlCommand(sqlQuery, sqlConnection)
                    sqlCommand.ExecuteNonQuery()
                End Using

            End Using
        Catch ex As Exception
            ' Handle or log any errors during cleanup
            Console.WriteLine("Error dropping temp tables: " & ex.Message)
        End Try
    End Sub

    'Methode DataSourceDemanded (stellt die SQL-String zusammen)
    Private Sub rptTeleReportPDF_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        FillTempTables()
        ' Verbindungsparameter festlegen
        DataSource.ConnectionParameters = ReportconnectionParameters
        ' Verbindung aufbauen
        Dim sqlConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
        ' SQL-Abfragen dynamisch konstruieren
        Dim sqlQuery1 As String = $"SELECT * FROM {strTableName1};"
        Dim sqlQuery2 As String = $"SELECT * FROM {strTableName2};"
        ' Tables 3 and 4 get a select built by ReportHelpers from the table name and connection,
        ' rather than a plain SELECT *.
        Dim sqlQuery3 As String = ReportHelpers.BuildNumberedSelect(strTableName3, sqlConnection, 0)
        Dim sqlQuery4 As String = ReportHelpers.BuildNumberedSelect(strTableName4, sqlConnection, 0)

        ' SQL-Abfrage festlegen
        DataSource.Queries(0).sql = sqlQuery1
        ' Query positions 0 to 3 map to tables 1 to 4, so the query order in the data source must
        ' match this order.
        DataSource.Queries(1).sql = sqlQuery2
        DataSource.Queries(2).sql = sqlQuery3
        DataSource.Queries(3).sql = sqlQuery4


        ' Reportdaten aktualisieren
        DataSource.RebuildResultSchema()
        ' The schema is rebuilt before Fill so the columns of the newly assigned SQL are known.
        DataSource.Fill()


        Dim mySummaryList As List(Of IRow) = CType(CType(DataSource, SqlDataSource).Result("sqlSummary"), IEnumerable(Of IRow)).ToList()
        ' The index is reset on every build so the last-row check starts over. For example, with 4
        ' summary rows, only the fourth printed detail row is highlighted.
        _summaryRowCount = mySummaryList.Count
        _summaryRowIndex = 0
    End Sub


    Private Sub GroupHeaderSummary_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderSummary.BeforePrint
        ReportHelpers.BuildHeader(XrTableGroupsSummary, XrTable4Summary, CType(DataSource, SqlDataSource))
        Dim row As XRTableRow = XrTableGroupsSummary.Rows.Item(0)
        ' The header comes from the data source, and the sixth caption is replaced only when the
        ' row has at least six cells.
        If row.Cells.Count >= 6 Then
            row.Cells(5).Text = "Standzeit"
        End If

    End Sub

    Private Sub DetailSummary_BeforePrint(sender As Object, e As CancelEventArgs) Handles DetailSummary.BeforePrint
        ReportHelpers.HideLastColumns_HorizontalSingle_NoVertical(XrTableSummary, 5, False, Nothing)

        Dim row As XRTableRow = XrTableSummary.Rows.Item(0)
        _summaryRowIndex += 1
        ' A row is treated as the last one when its 1-based position equals the summary row count.
        ' That row gets a WhiteSmoke background and bold text.
        Dim isSummaryStyle As Boolean = (_summaryRowIndex = _summaryRowCount)
        For Each cell As XRTableCell In row.Cells
            If isSummaryStyle Then
                cell.BackColor = System.Drawing.Color.WhiteSmoke
                cell.Font = New Font(cell.Font, FontStyle.Bold)
            End If
        Next
    End Sub

    Private Sub XrPictureBox1_BeforePrint(sender As Object, e As CancelEventArgs) Handles XrPictureBox1.BeforePrint
        Dim datID As Long = CType(XrTableCell8.Text, Long)
        ' The image path comes from the numeric ID in XrTableCell8, which CType converts to Long.
        ' For example, user 42 and ID 7 give "Temp\42\7.jpg" under the backend path.
        XrPictureBox1.ImageUrl = $"{strActBackendPath}Temp\{lngActUserID}\{datID}.jpg"
    End Sub

End Class
