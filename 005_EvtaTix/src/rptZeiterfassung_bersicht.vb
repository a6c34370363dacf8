' Builds a monthly report for the current user. The constructor first gives every SQL data source
' the shared connection parameters and a longer timeout. It then sets the month and year
' parameters from the semicolon-separated open arguments, or from today's date. Finally it looks
' up the user's personnel number for that year and client and passes it in as a parameter. If the
' lookup fails or finds nothing, the whole application exits; after printing, the loading screen
' is hidden.
Option Compare Text

Imports DevExpress.XtraReports.UI
Imports cyneren.base

Public Class rptZeiterfassungÜbersicht

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            ' Only SQL data sources get the shared connection and a 600-second command timeout,
            ' since long-running queries would otherwise time out sooner.
            If TypeOf ds Is DevExpress.DataAccess.Sql.SqlDataSource Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        ScriptsSource = String.Empty

        If Not String.IsNullOrEmpty(strOpenArgs) Then
            Try
                ' Fields 1 and 2 hold month and year, so "x;3;2024" gives month 3 and year 2024;
                ' with fewer than three fields the index throws and the catch falls back to the
                ' current date.
                Me.Parameters("pIntMonth").Value = Split(strOpenArgs, ";")(1)
                Me.Parameters("pIntYear").Value = Split(strOpenArgs, ";")(2)
            Catch ex As Exception
                Me.Parameters("pIntMonth").Value = Date.Now.Month
                Me.Parameters("pIntYear").Value = Date.Now.Year
            End Try
        Else
            Me.Parameters("pIntMonth").Value = Date.Now.Month
            Me.Parameters("pIntYear").Value = Date.Now.Year
        End If

        Try
            Using sqlConMaster As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer,
                                                                        strActDatabase,
                                                                        strActSQLUser,
                                                                        strActSQLPassword,
                                                                        5L, True, True, Nothing, -1)

                ' The query reads pIntYear, so the year must be set above before this runs.
                Dim actPersNr As String = SQL.GetSingleStringFromSQL("SELECT vw_Personaldaten.PersNr" &
                    " FROM vw_Personaldaten INNER JOIN tblUser ON vw_Personaldaten.UserID = tblUser.UserID" &
                    " WHERE (((vw_Personaldaten.Year)=" & CInt(Me.Parameters("pIntYear").Value) & ") And ((vw_Personaldaten.ClientID)=" & intPARClientID & ") And ((tblUser.UserID)=" & lngActUserID & "))", sqlConMaster, 0)

                ' An empty result ends the whole process, not just the report.
                If String.IsNullOrEmpty(actPersNr) Then
                    MsgBox("NT-User wurde in den Personaldaten nicht hinterlegt.")
                    Environment.Exit(0)
                Else
                    Me.Parameters("pPersNr").Value = actPersNr
                End If
            End Using
        Catch ex As Exception
            MsgBox("Fehler beim Finden der Personalnummer. " + ex.Message)
            Environment.Exit(0)
        End Try

    End Sub

    Private Sub rptZeiterfassungÜbersicht_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        Functions.SetLoadingScreen(False)
    End Sub
End Class
