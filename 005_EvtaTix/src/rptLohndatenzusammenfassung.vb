' Builds a payroll summary report for the current user: a month and year chosen at startup or in
' the parameter prompt are resolved to a payroll period, written into a per-user staging table,
' and a stored procedure then runs before the report's data sources load. The constructor parses
' the startup arguments and wires the data sources. DataSourceDemanded triggers the preparation.
' BeforePrint and the band handlers toggle sections from client settings and global flags.
' AfterPrint inserts blank pages so that each person's section starts on an odd page when duplex
' printing is on.
Option Compare Text
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports cyneren
Imports cyneren.base
Partial Public Class rptLohndatenzusammenfassung
    ''' <summary>
    ''' One-based page numbers on which a person heading (XrLabel7) printed. AfterPrint reads them
    ''' for duplex padding, and they are cleared whenever the parameters are resubmitted.
    ''' </summary>
    Private lstReportBreaks As New List(Of Integer)
    ''' <summary>
    ''' Set by ParametersRequestSubmit so that the next data request recomputes the period even when
    ''' boolPrepareData is False.
    ''' </summary>
    Private boolNewDates As Boolean
    ''' <summary>
    ''' True means the staging row is deleted and rebuilt from the user's personnel data. False
    ''' means only the period columns of the user's existing row are updated.
    ''' </summary>
    Private boolPrepareData As Boolean

    Public Sub New()
        InitializeComponent()

        ' Each SQL data source in the report gets the shared connection parameters, so the report
        ' reads the same database that prepareData writes to.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600 ' Create Connection with a 10 minute timeout value
            End If
        Next

        ScriptsSource = String.Empty

        ' strOpenArgs is expected as "flag;month;year". If indexing or conversion fails, the month
        ' and year fall back to today's. With the bare value "0", for example, the flag becomes
        ' True and then reading index 1 throws, so the current month and year are used.
        If Not String.IsNullOrEmpty(strOpenArgs) Then
            Try
                If Split(strOpenArgs, ";")(0) = 0 Or strOpenArgs = "0" Then
                    boolPrepareData = True
                Else
                    boolPrepareData = False
                End If
                ' Split returns strings, so the month and year parameters hold the text given in
                ' the arguments.
                Parameters("pIntMonth").Value = Split(strOpenArgs, ";")(1)
                Parameters("pIntYear").Value = Split(strOpenArgs, ";")(2)
            Catch ex As Exception
                Parameters("pIntMonth").Value = Date.Now.Month
                Parameters("pIntYear").Value = Date.Now.Year
            End Try
        Else
            boolPrepareData = True
            Parameters("pIntMonth").Value = Date.Now.Month
            Parameters("pIntYear").Value = Date.Now.Year
        End If

        ' pUserID presumably filters the report's queries to the rows that prepareData writes for
        ' this user in the staging table.
        Parameters("pUserID").Value = lngActUserID

        ' AfterPrint is attached by hand here, while the other handlers use Handles clauses.
        AddHandler Me.AfterPrint, AddressOf rptLohndatenzusammenfassung_AfterPrint
    End Sub

    Private Sub XrLabel7_PrintOnPage(sender As Object, e As PrintOnPageEventArgs) Handles XrLabel7.PrintOnPage
        ' PageIndex is zero-based, so the page number stored is one-based. An entry is added each
        ' time the heading prints, which is why AfterPrint removes duplicates.
        lstReportBreaks.Add(e.PageIndex + 1)
    End Sub

    Private Sub XrSubreport3_BeforePrint(sender As Object, e As CancelEventArgs) Handles XrSubreport3.BeforePrint
        ' The subreport is hidden when its source has no rows.
        If XrSubreport3.ReportSourceRowCount = 0 Then
            XrSubreport3.Visible = False
        Else
            XrSubreport3.Visible = True
        End If
    End Sub

    Private Sub XrPanel1_BeforePrint(sender As Object, e As CancelEventArgs) Handles XrPanel1.BeforePrint
        ' The panel follows the same row count as XrSubreport3, so the panel and the subreport
        ' show or hide together.
        If XrSubreport3.ReportSourceRowCount = 0 Then
            XrPanel1.Visible = False
        Else
            XrPanel1.Visible = True
        End If
    End Sub

    Private Sub rptLohndatenzusammenfassung_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        prepareData()
    End Sub

    Private Sub prepareData()
        ' The loading screen is switched on before the early exit. AfterPrint is where it is
        ' switched off again.
        SetLoadingScreen(True)

        If boolPrepareData = False And boolNewDates = False Then Exit Sub

        ' The flag is reset here, so a parameter resubmit forces exactly one recomputation.
        boolNewDates = False

        Dim strSQL As String

        Dim strPersNr As String
        Dim strPersName As String

        Dim strFromDate As String = ""
        Dim strToDate As String = ""
        Dim strMonth As String = ""
        Dim boolOk As Boolean = True

        Try
            ' Opening the connection and any later exception both end the whole process with
            ' Environment.Exit after a message, so no report is shown with half-prepared data.
            Using theNewConnectionInner As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                Try
                    theNewConnectionInner.Open()
                Catch ex As Exception
                    boolOk = False
                    MsgBox("Fehler beim Öffnen der Lohndatenzusammenfassung. " & ex.Message)
                    Environment.Exit(0)
                End Try

                If boolOk = True Then
                    'Get Datumsanpassung
                    strSQL = "SELECT FORMAT([vonDatum],'yyyyMMdd') AS fromDate,FORMAT([bisDatum],'yyyyMMdd') AS toDate,[AbrechnMonat]"
                    strSQL = strSQL & " FROM [dbo].[getLohnAbrechnMonat] ( @month,  @year,  @clientID)"

                    Using command As SqlCommand = New SqlCommand(strSQL, theNewConnectionInner)
                        command.Parameters.AddWithValue("@month", Parameters("pIntMonth").Value)
                        command.Parameters.AddWithValue("@year", Parameters("pIntYear").Value)
                        command.Parameters.AddWithValue("@clientID", intPARClientID)

                        Using reader As SqlDataReader = command.ExecuteReader
                            If reader.HasRows Then
                                reader.Read()
                                strFromDate = reader.GetString(0)
                                strToDate = reader.GetString(1)
                                strMonth = reader.GetString(2)
                            End If
                        End Using
                    End Using

                    ' The personnel lookups use intPARYear, not the report's pIntYear parameter.
                    If boolPrepareData Then
                        strPersNr = GetPersNr(lngActUserID, intPARClientID, intPARYear, theNewConnectionInner)
                        strPersName = GetPersNameVorname(lngActUserID, intPARClientID, intPARYear, theNewConnectionInner)

                        ' An empty result from either lookup throws, which reaches the outer Catch
                        ' and exits the application.
                        If strPersNr = "" Or strPersName = "" Then
                            Throw New Exception("Benutzer ist nicht in den Personaldaten verknüpft.")
                        End If

                        ' The user's old row is removed first, so the insert leaves one row per
                        ' UserID.
                        SQL.ExecuteSQLString("DELETE FROM tmptblMonatLohnPersNr_A WHERE UserID=" & lngActUserID & "", theNewConnectionInner, 0, Nothing)

                        Dim longParameters As New Dictionary(Of String, String)
                        ' SQL.InsertInto receives the values as ready-made literals: the text
                        ' values are wrapped in single quotes with any embedded quotes doubled,
                        ' while the numeric values are passed bare.
                        longParameters.Add("Nach u Vorname", "'" & Replace(strPersName, "'", "''") & "'")
                        longParameters.Add("Monat", "'" & strMonth & "'")
                        longParameters.Add("Pers Nr", "'" & Replace(strPersNr, "'", "''") & "'")
                        longParameters.Add("UserID", lngActUserID)
                        longParameters.Add("Mon", Parameters("pIntMonth").Value)
                        longParameters.Add("ClientID", intPARClientID)
                        longParameters.Add("Year", Parameters("pIntYear").Value)
                        longParameters.Add("VonDatum", "'" & strFromDate & "'")
                        longParameters.Add("BisDatum", "'" & strToDate & "'")

                        SQL.InsertInto("tmptblMonatLohnPersNr_A", longParameters, theNewConnectionInner)
                    Else
                        ' This path assumes a staging row for the user already exists. If none
                        ' exists, the update changes nothing.
                        strSQL = "UPDATE [dbo].[tmptblMonatLohnPersNr_A]"
                        strSQL = strSQL & " SET [Monat]=@0, [Mon]=@1, [Year]=@2, [VonDatum]=@3, [BisDatum]=@4"
                        strSQL = strSQL & " WHERE [UserID]=@5;"

                        Using command As SqlCommand = New SqlCommand(strSQL, theNewConnectionInner)
                            command.Parameters.AddWithValue("@0", strMonth)
                            command.Parameters.AddWithValue("@1", Parameters("pIntMonth").Value)
                            command.Parameters.AddWithValue("@2", Parameters("pIntYear").Value)
                            command.Parameters.AddWithValue("@3", strFromDate)
                            command.Parameters.AddWithValue("@4", strToDate)
                            command.Parameters.AddWithValue("@5", lngActUserID)
                            command.ExecuteNonQuery()
                        End Using
                    End If

                    ' The stored procedure runs after the staging row is written in either branch,
                    ' because it is given only the client and the user ID.
                    Using command As New SqlCommand("Lohn_Abrechnung", theNewConnectionInner)
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.AddWithValue("@intClientID", intPARClientID)
                        command.Parameters.AddWithValue("@UserID", lngActUserID)
                        command.Parameters.AddWithValue("@bitLohnweitergabe", 0)
                        command.CommandTimeout = 999 ' Set the CommandTimeout to 999 seconds
                        command.ExecuteNonQuery()
                    End Using
                End If
            End Using
        Catch ex As Exception
            MsgBox("Fehler beim Öffnen der Lohndatenzusammenfassung. " & ex.Message)
            Environment.Exit(0)
        End Try
    End Sub

    Private Sub rptLohndatenzusammenfassung_ParametersRequestSubmit(sender As Object, e As DevExpress.XtraReports.Parameters.ParametersRequestEventArgs) Handles Me.ParametersRequestSubmit
        ' New parameters start a new document, so earlier page breaks must not affect the duplex
        ' padding.
        lstReportBreaks = New List(Of Integer)
        boolNewDates = True
    End Sub

    Private Sub rptLohndatenzusammenfassung_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        Dim strResult As String
        Dim boolShowArbeitstage As Boolean
        Dim boolOk As Boolean = True

        Try
            Using theNewConnectionInner As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
                Try
                    theNewConnectionInner.Open()
                Catch ex As Exception
                    boolOk = False
                    XrSubreport6.Visible = False
                    XrLabel6.Visible = False
                    XrLabel12.Visible = False
                End Try

                If boolOk = True Then
                    'Unterbrechungen im Lohnbericht anzeigen
                    Try
                        ' The client's switches are read from tblFieldValue under group
                        ' 'Lohnschalter'. The client ID is appended to the SQL text.
                        strResult = SQL.GetSingleStringFromSQL("SELECT [FieldValue] FROM dbo.tblFieldValue" &
                                                               " WHERE [Group] = 'Lohnschalter' AND [secondFieldValue] = 'boolUnterbrechungPauseimLohnbericht' AND ClientID = " & intPARClientID & " ", theNewConnectionInner, 0)
                        ' CType accepts "True"/"False" or numeric text such as "1". Any other
                        ' value, or a failed query, goes to the Catch and hides the subreport.
                        XrSubreport6.Visible = CType(strResult, Boolean)
                    Catch ex As Exception
                        XrSubreport6.Visible = False
                    End Try

                    'Arbeitstage im Lohnbericht anzeigen
                    Try
                        strResult = SQL.GetSingleStringFromSQL("SELECT [FieldValue] FROM dbo.tblFieldValue" &
                                                               " WHERE [Group] = 'Lohnschalter' AND [secondFieldValue] = 'boolZeigeArbeitstage' AND ClientID = " & intPARClientID & " ", theNewConnectionInner, 0)

                        ' This switch is checked differently: only the text "true", in any case,
                        ' shows the labels, and any other value hides them.
                        If strResult.ToLower = "true" Then
                            boolShowArbeitstage = True
                        Else
                            boolShowArbeitstage = False
                        End If

                        XrLabel6.Visible = boolShowArbeitstage
                        XrLabel12.Visible = boolShowArbeitstage
                    Catch ex As Exception
                        XrLabel6.Visible = False
                        XrLabel12.Visible = False
                    End Try
                End If
            End Using
        Catch ex As Exception
            XrSubreport6.Visible = False
            XrLabel6.Visible = False
            XrLabel12.Visible = False
        End Try

        ' In last-page-only mode the group headers, the detail band, the footers and the
        ' subreports are hidden, overriding the switch results above for XrSubreport6.
        If bolOnlyLastPage Then
            GroupHeaderBand4.Visible = False
            GroupHeader1.Visible = False
            GroupHeaderBand1.Visible = False
            GroupHeaderBand2.Visible = False
            XrSubreport1.Visible = False
            XrSubreport2.Visible = False
            Detail.Visible = False
            GroupFooterBand1.Visible = False
            GroupFooterBand2.Visible = False
            XrSubreport6.Visible = False
        End If
    End Sub

    Private Sub GroupFooterBand3_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupFooterBand3.BeforePrint
        ' The page break and XrSubreport5 print only when bolLohnBerechnung is set.
        XrPageBreak1.Visible = bolLohnBerechnung
        XrSubreport5.Visible = bolLohnBerechnung

        If bolOnlyLastPage Then
            ' In last-page-only mode this footer does not force a page break.
            GroupFooterBand3.PageBreak = PageBreak.None
        End If
    End Sub

    ''' <summary>
    ''' Duplexdruck wie in rptAuftragsblatt: jede Person (Überschrift XrLabel7) beginnt auf einer ungeraden Seite.
    ''' </summary>
    Private Sub rptLohndatenzusammenfassung_AfterPrint(sender As Object, e As EventArgs)
        ' Counts the blank pages inserted so far, because each insertion moves all later recorded
        ' page numbers back by one.
        Dim intDublexdruckShift As Integer = 0
        If bolDuplexdruck = True Then
            lstReportBreaks = lstReportBreaks.Distinct.ToList()
            For Each li As Integer In lstReportBreaks
                ' A heading on an even final page gets a blank page before it. For breaks 1, 4 and
                ' 7: page 4 is even, so a blank is inserted at index 3 and the shift becomes 1;
                ' then 7+1=8 is even, so a blank is inserted at index 7, moving the heading to
                ' page 9. This assumes the pages are listed in ascending order.
                If li <> 1 AndAlso (li + intDublexdruckShift) Mod 2 = 0 Then
                    Dim leerSeite As New rptBlankPage
                    leerSeite.CreateDocument(False)
                    ' A new rptBlankPage is rendered for each insertion, and its first page is
                    ' inserted at the zero-based index of the heading's current page.
                    Me.Pages.Insert(li - 1 + intDublexdruckShift, leerSeite.Pages(0))
                    intDublexdruckShift = intDublexdruckShift + 1
                End If
            Next
        End If

        ' Closes the loading screen opened in prepareData, whether or not duplex padding ran.
        SetLoadingScreen(False)
    End Sub

End Class
