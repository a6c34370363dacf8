' Option Compare Text makes string comparisons in this file case-insensitive. The report fills
' four per-user tables through a stored procedure chosen by the database object ID, points its
' four SQL queries at those tables, and drops the tables once printing ends. The constructor fixes
' the table names and the procedure. DataSourceDemanded runs FillTempTables, rewrites the queries
' and fills the data source, and AfterPrint removes the tables. The print handlers set the
' headline and footer from the same object ID and copy column weights from header tables to data
' tables. They also highlight the last summary row by counting detail prints against the row count
' taken at fill time.
Option Compare Text

Imports cyneren.base.SQL
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports DevExpress.XtraReports.UI
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.Sql.DataApi

Partial Public Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    ' Class-level variable to store the temp table name


    Public Sub New()
        ' Each table name joins the object ID and the user ID, so each user and each report
        ' variant gets its own set. For example, object 173 and user 12 give
        ' tmptblTeleReportBy1_173_12. Filling, selecting and dropping all reuse these four names.
        MyBase.New()

        strTableName1 = "tmptblTeleReportBy1_" & Functions.lngDBObjectID & "_" & Functions.lngActUserID
        strTableName2 = "tmptblTeleReportBy2_" & Functions.lngDBObjectID & "_" & Functions.lngActUserID
        strTableName3 = "tmptblTeleReportBy3_" & Functions.lngDBObjectID & "_" & Functions.lngActUserID
        strTableName4 = "tmptblTeleReportBy4_" & Functions.lngDBObjectID & "_" & Functions.lngActUserID

        ' An object ID other than 142, 173, 174, 175 or 183 leaves strStoredProcedure unassigned
        ' by this block, and FillTempTables then runs with whatever value the field holds.
        Select Case Functions.lngDBObjectID
            Case 142
                strStoredProcedure = "tele_Report_getData_detailReportByBaulastZwischenAndNkAbschnitt" 'total details: Zwischenwerte und Baulast und Nebenkategorie und Abschnitt
            Case 173 'baulast
                strStoredProcedure = "tele_Report_getData_detailReportByBaulast"
            Case 174 'baulast and zwischenwert
                strStoredProcedure = "tele_Report_getData_detailReportByBaulastAndZwischen"
            Case 175 'baulast, zwischenwert and OD
                strStoredProcedure = "tele_Report_getData_detailReportByBaulastZwischenAndOD"
            Case 183 'baulast and street
                strStoredProcedure = "tele_Report_getData_detailReportGroupByBaulastAndStreet"
        End Select

        ' This call is required by the designer.
        InitializeComponent()

        ' Ensure that all SqlDataSource objects use report connection parameters
        Dim dataSources = DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
        ' Only SqlDataSource instances get the report connection parameters and the 600-second
        ' command timeout. Other data source types keep their designer settings.
        For Each ds In dataSources
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then

                DirectCast(ds, DevExpress.DataAccess.Sql.SqlDataSource).ConnectionParameters = Functions.ReportconnectionParameters
                DirectCast(ds, DevExpress.DataAccess.Sql.SqlDataSource).ConnectionOptions.DbCommandTimeout = 600
            End If
        Next
    End Sub


    ' The procedure runs at the start of DataSourceDemanded so the tables exist before it
    ' selects from them, also when a rebuilt document asks again after AfterPrint dropped them.
    ' On failure the error is written to the console and thrown again.
    Private Sub FillTempTables()
        Try
            Using sqlConnection As SqlConnection = MakeNewSQLConnection(Functions.strActServer,
                                                            Functions.strActDatabase,
                                                            Functions.strActSQLUser,
                                                            Functions.strActSQLPassword,
                                                            5, False, True, Nothing, -1)
                sqlConnection.Open()

                ' The procedure receives the user ID and the same four names that the SELECTs in
                ' DataSourceDemanded and the DROPs in AfterPrint use afterwards. The 120-second
                ' limit applies to this call only.
                Using command1 As SqlClient.SqlCommand = New SqlClient.SqlCommand(strStoredProcedure, sqlConnection)
                    command1.CommandType = CommandType.StoredProcedure
                    command1.CommandTimeout = 120 ' 2 minutes

                    command1.Parameters.AddWithValue("@userId", Functions.lngActUserID)
                    command1.Parameters.AddWithValue("@tmpTableResultSetOne", strTableName1)
                    command1.Parameters.AddWithValue("@tmpTableResultSetTwo", strTableName2)
                    command1.Parameters.AddWithValue("@tmpTableResultSetThree", strTableName3)
                    command1.Parameters.AddWithValue("@tmpTableResultSetFour", strTableName4)

                    command1.ExecuteReader()
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine(String.Format("Error: {0}", ex.Message))
            ' Rethrowing stops DataSourceDemanded before the queries are rewritten and filled
            ' against tables that may not exist.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' The headline follows the same object IDs as the procedure choice. For any other ID the
    ''' method exits and the label keeps its designer text.
    ''' </summary>
    Private Sub lblÜberschrift_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles lblÜberschrift.BeforePrint

        Dim strTmp As String

        Select Case Functions.lngDBObjectID
            Case 142
                strTmp = "Einsatzbericht im Detail"
            Case 173
                strTmp = "Einsatzbericht Zusammenfassung nach Baulastträgern"
            Case 174
                strTmp = "Einsatzbericht Zusammenfassung nach Straßen"
            Case 175
                strTmp = "Einsatzbericht Zusammenfassung nach Straßen und OD"
            Case 183
                strTmp = "Kumulierter Einsatznachweis nach Straßen"
            Case Else
                Exit Sub
        End Select

        Me.lblÜberschrift.Text = strTmp

    End Sub


    Private Sub txtFußzeile_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtFußzeile.BeforePrint

        Dim strTmp As String

        Select Case Functions.lngDBObjectID
            Case 142
                strTmp = "Einsatz im Detail"
            Case 173
                strTmp = "Einsatz nach Baulastträgern"
            Case 174
                strTmp = "Einsatz nach Straßen"
            Case 175
                strTmp = "Einsatz nach Staßen und OD"
            Case 183
                strTmp = "Kumulierter Einsatznachweis nach Straßen"
            Case Else
                Exit Sub
        End Select

        ' The designer text must contain the placeholder strFuß, which becomes the title, " | "
        ' and the variant text, for example "Title | Einsatz nach Baulastträgern" for 173. Without
        ' the placeholder the text is unchanged.
        Me.txtFußzeile.Text = Replace(Me.txtFußzeile.Text, "strFuß", Functions.strApplicationTitle & " | " & strTmp)

    End Sub


    Private Sub rptTeleReportBy_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        ' The loading screen is hidden before the drop is attempted, so it is cleared even when
        ' the drop fails.
        Functions.SetLoadingScreen(False)

        ' Drop the temporary tables after printing is complete
        Try
            Using sqlConnection As SqlConnection = MakeNewSQLConnection(Functions.strActServer,
                                                                 Functions.strActDatabase,
                                                                 Functions.strActSQLUser,
                                                                 Functions.strActSQLPassword,
                                                                 5, False, True, Nothing, -1)
                sqlConnection.Open()
                ' With IF EXISTS, the four statements sent as one batch succeed even when some or
                ' all tables were never created.
                Dim sqlDropTmpTables As String = String.Format("DROP TABLE IF EXISTS {0};", strTableName1) &
                                              String.Format("DROP TABLE IF EXISTS {0};", strTableName2) &
                                              String.Format("DROP TABLE IF EXISTS {0};", strTableName3) &
                                              String.Format("DROP TABLE IF EXISTS {0};", strTableName4)

                Using sqlCmdDrop As New SqlClient.SqlCommand(sqlDropTmpTables, sqlConnection)
                    sqlCmdDrop.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Errors are only logged and not rethrown, so a failed drop does not interrupt the end
            ' of printing, but the tables then stay in the database.
            Console.WriteLine("Error dropping temp tables: " & ex.Message)
        End Try
    End Sub



    ' Handle the DataSourceDemanded event to load the temp tables into the data source
    Private Sub rptTeleReportBy_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded

        FillTempTables()
        Me.DataSource.ConnectionParameters = Functions.ReportconnectionParameters

        ' The connection is handed to BuildNumberedSelect for the third and fourth queries. The
        ' first two queries are plain SELECT * statements that need no connection.
        Dim sqlConnection As SqlConnection = MakeNewSQLConnection(Functions.strActServer,
                                                            Functions.strActDatabase,
                                                            Functions.strActSQLUser,
                                                            Functions.strActSQLPassword,
                                                            5, False, True, Nothing, -1)

        Dim sqlSelectAll1 As String = String.Format("SELECT * FROM {0};", strTableName1)
        Dim sqlSelectAll2 As String = String.Format("SELECT * FROM {0};", strTableName2)
        Dim sqlSelectAll3 As String

        ' Only object 183 passes 3 for the third table. Every other variant, and the fourth table
        ' in all cases, passes 0.
        If Functions.lngDBObjectID = "183" Then
            sqlSelectAll3 = ReportHelpers.BuildNumberedSelect(strTableName3, sqlConnection, 3)
        Else
            sqlSelectAll3 = ReportHelpers.BuildNumberedSelect(strTableName3, sqlConnection, 0)
        End If

        Dim sqlSelectAll4 As String = ReportHelpers.BuildNumberedSelect(strTableName4, sqlConnection, 0)


        ' The queries are replaced by index, so the data source needs at least four queries
        ' ordered to match tables one to four.
        Me.DataSource.Queries(0).sql = sqlSelectAll1
        Me.DataSource.Queries(1).sql = sqlSelectAll2
        Me.DataSource.Queries(2).sql = sqlSelectAll3
        Me.DataSource.Queries(3).sql = sqlSelectAll4


        ' RebuildResultSchema runs before Fill so the result columns follow the new SELECT texts
        ' rather than the schema stored in the designer.
        Me.DataSource.RebuildResultSchema()
        Me.DataSource.Fill()

        ' The row count of the sqlSummary result and the index reset to zero drive the last-row
        ' highlighting in DetailSummary_BeforePrint. Resetting here restarts the count whenever
        ' the data is filled again.
        Dim summaryRows = CType(Me.DataSource, SqlDataSource).Result("sqlSummary").ToList()
        _summaryRowCount = summaryRows.Count
        _summaryRowIndex = 0

    End Sub

    ''' <summary>
    ''' Weights are copied rather than widths, so the data cells take the header's proportions. Only
    ''' row 0 of each table is used, and only as many cells as both rows have. For example, 8 header
    ''' cells and 6 data cells copy the first 6 weights.
    ''' </summary>
    Private Sub rptTeleReportBy_BeforePrint(sender As Object, e As CancelEventArgs) _
     Handles Me.BeforePrint

        ' ========================================================
        '  EN: Sync ALL column widths of Table2 with Table1
        '  DE: Spaltenbreiten NUR anhand Tabelle 1 synchronisieren
        ' ========================================================
        Dim row1 = XrTable4.Rows(0)
        Dim row2 = XrTableData.Rows(0)

        Dim totalCells = Math.Min(row1.Cells.Count, row2.Cells.Count)
        For i = 0 To totalCells - 1
            row2.Cells(i).Weight = row1.Cells(i).Weight
        Next


        ' The helper runs after the weights are copied, so it works on the synchronized layout.
        ReportHelpers.HideLastColumns_HorizontalSingle_NoVertical(XrTableData, 5, False, Nothing)
    End Sub


    Private Sub GroupHeaderSummary_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderSummary.BeforePrint

        ' Header aus Summary_T1 bauen → in Summary_T2 kopieren
        ReportHelpers.BuildHeader(XrTableGroupsSummary, XrTable4Summary, DirectCast(Me.DataSource, SqlDataSource))

        ' EN: Show the sixth column header as "Standzeit"
        ' DE: Die sechste Spaltenüberschrift als "Standzeit" anzeigen
        Dim headerRow = XrTableGroupsSummary.Rows(0)
        ' The guard skips the rename when the built header has fewer than six cells, since index 5
        ' would not exist.
        If (headerRow.Cells.Count >= 6) Then
            headerRow.Cells(5).Text = "Standzeit"
        End If

    End Sub

    Private Sub DetailSummary_BeforePrint(sender As Object, e As CancelEventArgs) Handles DetailSummary.BeforePrint

        ReportHelpers.HideLastColumns_HorizontalSingle_NoVertical(XrTableSummary, 5, False, Nothing)
        ' Always process row 0
        Dim row = XrTableSummary.Rows(0)

        ' Increment for each new summary row
        Dim shouldFormat As Boolean
        ' Each print of the detail band counts as one summary row. With 4 summary rows, the fourth
        ' print gives index 4, which equals the count of 4, so only that row is shaded and bolded.
        ' With zero rows the condition never holds.
        _summaryRowIndex += 1
        shouldFormat = (_summaryRowIndex = _summaryRowCount)

        ' Apply formatting to last summary row
        For Each cell As XRTableCell In row.Cells
            If shouldFormat Then
                cell.BackColor = Color.WhiteSmoke
                ' The Font constructor makes a bold copy of the cell's current font, keeping its
                ' family and size.
                cell.Font = New Font(cell.Font, FontStyle.Bold)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The header is built from XrTable4 and the data source. XrTable4's row 0 is also the source
    ''' of the cell weights copied in rptTeleReportBy_BeforePrint.
    ''' </summary>
    Private Sub GroupHeaderProdukt_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderProdukt.BeforePrint

        ' Detail_T1 erzeugt jetzt alle Spalten → kein Hide-Call mehr
        ReportHelpers.BuildHeader(XrTableGroups, XrTable4, DirectCast(Me.DataSource, SqlDataSource))

    End Sub

End Class
