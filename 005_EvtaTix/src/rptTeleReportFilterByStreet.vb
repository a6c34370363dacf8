' Backs a DevExpress report whose SQL data source reads from four work tables that a stored
' procedure fills for the active user and object. When the report demands data, the tables are
' filled, five queries are pointed at them, and the data source is refilled. After printing, the
' same tables are dropped. The table names are fixed when the report is constructed, so the fill,
' the queries and the drop all address the same four tables.
Imports System.ComponentModel
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraReports
Imports cyneren.base.SQL
Imports System.Data.SqlClient

Partial Public Class rptTeleReportFilterByStreet
    Inherits DevExpress.XtraReports.UI.XtraReport

    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupFooterBand2 As DevExpress.XtraReports.UI.GroupFooterBand

    ''' <summary>
    ''' Each name ends in lngDBObjectID and lngActUserID as they stand at construction, e.g. 7 and
    ''' 42 give the suffix _7_42, so different users get separate tables; the names go into SQL text
    ''' unquoted.
    ''' </summary>
    Private strTableName1 As String = "tmptblTeleReportFilterByStreet1_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName2 As String = "tmptblTeleReportFilterByStreet2_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName3 As String = "tmptblTeleReportFilterByStreet3_" & lngDBObjectID & "_" & lngActUserID
    Private strTableName4 As String = "tmptblTeleReportFilterByStreet4_" & lngDBObjectID & "_" & lngActUserID

    Private Sub txtFußzeile_BeforePrint(sender As Object, e As CancelEventArgs) Handles txtFußzeile.BeforePrint
        ' Replaces the placeholder strFuß with the application title, ignoring case, each time the
        ' footer prints.
        txtFußzeile.Text = Replace(txtFußzeile.Text, "strFuß", strApplicationTitle, , , vbTextCompare)
    End Sub

    Public Sub New()

        InitializeComponent()
        ' Handle data connection parameters
        For Each ds In DataSourceManager.GetDataSources(Me, False)
            ' Only SQL data sources get the shared connection parameters and a 600-second command
            ' timeout; other source types keep their designed settings.
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub

    Private Sub FillTempTables()
        Try
            Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
                sqlConn.Open()
                ' This runs at the start of DataSourceDemanded, because the queries there select
                ' from the tables this procedure fills, also for a rebuilt document after AfterPrint
                ' dropped them.
                Using cmd As New SqlCommand("tele_Report_getData_filterReportBystreet", sqlConn)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' A two-minute limit applies to the fill itself, apart from the 600 seconds
                    ' the report's own queries get.
                    cmd.CommandTimeout = 120
                    cmd.Parameters.AddWithValue("@userId", lngActUserID)
                    ' These names must match the ones later selected from and dropped, which holds
                    ' because all three places read the same fields.
                    cmd.Parameters.AddWithValue("@tmpTableResultSetOne", strTableName1)
                    cmd.Parameters.AddWithValue("@tmpTableResultSetTwo", strTableName2)
                    cmd.Parameters.AddWithValue("@tmpTableResultSetThree", strTableName3)
                    cmd.Parameters.AddWithValue("@tmpTableResultSetFour", strTableName4)
                    ' The returned reader is not read; the call runs the procedure, and the Using
                    ' blocks then dispose the command and connection.
                    cmd.ExecuteReader()
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine($"Error: {ex.Message}")
            ' Rethrows after logging, so a failed fill stops DataSourceDemanded before any query
            ' runs against missing tables.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Hides the loading screen first; errors while dropping are only logged, so printing still
    ''' completes.
    ''' </summary>
    Private Sub rptTeleReportFilterByStreet_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        SetLoadingScreen(False)
        ' Drop the temp tables after data retrieval is complete
        Try
            Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
                sqlConn.Open()

                ' IF EXISTS lets the drop succeed when a table was never created or was already
                ' dropped.
                Dim sql As String =
                $"DROP TABLE IF EXISTS {strTableName1};" &
                $"DROP TABLE IF EXISTS {strTableName2};" &
                $"DROP TABLE IF EXISTS {strTableName3};" &
                $"DROP TABLE IF EXISTS {strTableName4};"

                Using command As New SqlCommand(sql, sqlConn)
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("Error dropping temp tables: " & ex.Message)
        End Try
    End Sub

    Private Sub rptTeleReportFilterByStreet_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        FillTempTables()
        Me.DataSource.ConnectionParameters = ReportconnectionParameters
        Dim sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
        ' Modify the SQL for each query based on strTableName
        'hier bastel ich mir ein select MAX der passenden Spaltenzahl aus der tmp-Tabelle
        Dim sql1 As String = $"SELECT * FROM {strTableName1};"
        Dim sql2 As String = $"SELECT * FROM {strTableName2};"
        Dim sql3 As String = ReportHelpers.BuildNumberedSelect(strTableName3, sqlConn, 0)

        'produktsummen bei 0 statt 2 startet, wert hängt von header config ab
        Dim sql4 As String = "SELECT * FROM (" & ReportHelpers.BuildNumberedSelect(strTableName4, sqlConn, 2) & ") X" & " WHERE X.[1] LIKE 'Produktsummen';"
        Dim sql5 As String = "SELECT * FROM (" & ReportHelpers.BuildNumberedSelect(strTableName4, sqlConn, 0) & ") X" & " WHERE X.[1] LIKE 'Gesamt';"

        ' Populate the data source with SQL queries
        Me.DataSource.Queries(0).Sql = sql1
        Me.DataSource.Queries(1).Sql = sql2
        Me.DataSource.Queries(2).Sql = sql3
        Me.DataSource.Queries(3).Sql = sql4
        Me.DataSource.Queries(4).Sql = sql5


        ' Rebuild the result schema and populate the data source structure
        Me.DataSource.RebuildResultSchema()
        ' Populate the data source structure
        Me.DataSource.Fill()

    End Sub
    ''' <summary>
    ''' Runs before each print of the group header and passes both tables and the filled data source
    ''' to ReportHelpers.BuildHeader.
    ''' </summary>
    Private Sub GroupHeaderBand2_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderBand2.BeforePrint
        ' writes the group field to each table
        ReportHelpers.BuildHeader(XrTableGroups, XrTable4, Me.DataSource)

    End Sub

End Class
