' Runs the start-up work of the personnel data page. For one user domain only, it first applies
' three data corrections to tblPersonaldetails over a single connection. It then shows or hides
' the admin buttons, greys out the PZE group when permission is missing, and hooks change handlers
' into the embedded user controls. Finally it reads a client wage switch into
' boolUseRahmenarbeitszeit. Each database step opens its own connection from the shared strAct*
' settings and disposes it in a Using block.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports LiveCharts
Imports LiveCharts.Wpf
Imports Syncfusion
Imports Syncfusion.UI.Xaml.Grid

Partial Class MainPage_Personaldaten
    Inherits Page
#Region "Props"
#End Region


#Region "Main Page"
    Private Async Sub ExecStartUpProcedures()
        If Environment.UserDomainName.ToLower = "cyneren" Then
            Try
                ' The three statements below run in order on this one connection. If one throws,
                ' the later ones are skipped because the whole block sits in one Try.
                Dim DP4Connection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using DP4Connection
                    Dim strSQL As String
                    ' Fills a missing or zero VerwKostenstID from the cost centre with the same
                    ' client, year and code. Only cost centres of Art 0 or 1 qualify. This runs
                    ' across all clients, not just the active one.
                    strSQL = "UPDATE tblPersonaldetails
                    SET tblPersonaldetails.VerwKostenstID = tblVerwKostenstelle.VerwKostenstID
                    FROM dbo.tblPersonaldetails INNER JOIN dbo.tblVerwKostenstelle ON tblVerwKostenstelle.ClientID = tblPersonaldetails.ClientID 
				    AND tblVerwKostenstelle.Year = tblPersonaldetails.Year AND tblVerwKostenstelle.VerwKostenstCode = tblPersonaldetails.Kostenstelle
                    WHERE ISNULL(tblPersonaldetails.VerwKostenstID,0)= 0 And (tblVerwKostenstelle.Art = 0 or tblVerwKostenstelle.Art = 1)"
                    ExecuteSQLString(strSQL, DP4Connection, 0, Nothing)

                    ' Turns stored zeros into NULL in the four processing and buffer columns. The
                    ' WHERE clause limits the update to rows that have at least one zero.
                    strSQL = "UPDATE [dbo].[tblPersonaldetails]
                    SET [tblPersonaldetails].[PZEVerarbeitung] = NULLIF([tblPersonaldetails].[PZEVerarbeitung], 0)
                    ,[tblPersonaldetails].[KommtPuffer] = NULLIF([tblPersonaldetails].[KommtPuffer], 0)
                    ,[tblPersonaldetails].[GehtPuffer] = NULLIF([tblPersonaldetails].[GehtPuffer], 0)
                    ,[tblPersonaldetails].[LohnVerarbeitung] = NULLIF([tblPersonaldetails].[LohnVerarbeitung], 0)
                    FROM [dbo].[tblPersonaldetails]
                    WHERE [tblPersonaldetails].[PZEVerarbeitung] = 0 OR [tblPersonaldetails].[KommtPuffer] = 0 OR [tblPersonaldetails].[GehtPuffer] = 0 OR [tblPersonaldetails].[LohnVerarbeitung] = 0"
                    ExecuteSQLString(strSQL, DP4Connection, 0, Nothing)

                    ' Appends the current cost-centre code to the comment, adding CRLF first if a
                    ' comment already exists. For example, "abc" with code 4711 becomes "abc",
                    ' CRLF, "Alte Kostenstelle: (4711)". The NOT LIKE test stops a second run from
                    ' appending it again. Only the active client is affected.
                    strSQL = "UPDATE p
                    SET Kommentar = CONCAT(
                    COALESCE(Kommentar, ''),
                    CASE WHEN Kommentar IS NULL OR Kommentar = '' THEN '' ELSE CHAR(13) + CHAR(10) END,
                    'Alte Kostenstelle: (', Kostenstelle, ')')
                    FROM tblPersonaldetails AS p
                    WHERE p.ClientID = @ClientID AND p.Kostenstelle IS NOT NULL AND LTRIM(RTRIM(p.Kostenstelle)) <> '' AND (p.Kommentar IS NULL OR p.Kommentar = '' OR p.Kommentar NOT LIKE '%Alte Kostenstelle:%')"
                    Using cmd As New SqlCommand(strSQL, DP4Connection)
                        cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            Catch ex As Exception

            End Try
        End If


        'AdminModus anzeigen. 
        If boolAdminMode Then
            btnEditWegegeld.Visibility = Visibility.Visible
            btn_AdminEditModellID.Visibility = Visibility.Visible
        Else
            btnEditWegegeld.Visibility = Visibility.Collapsed
            btn_AdminEditModellID.Visibility = Visibility.Collapsed
        End If


        'Berechtigung setzen
        Dim DP4Connection2 As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        Using DP4Connection2
            ' Object 145 is the permission checked here. Admin mode bypasses it, so the PZE group
            ' is disabled only for non-admins without that right.
            If cyneren.base.Functions.CheckBenutzerberechtigung(lngActUserID, GetCynerenObjectID(145, DP4Connection2), DP4Connection2) = False And boolAdminMode = False Then 'Laden
                Me.GrPZE.IsEnabled = False
                Me.GrPZE.Opacity = 0.5
            End If
        End Using


        ' Each handler is attached to the first child of the control's content. The DirectCast
        ' throws if that child is not of the expected type.
        AddHandler DirectCast(UC_Geburtstag.Content.children(0), DatePicker).SelectedDateChanged, AddressOf UC_Geburtstag_SelectedDateChanged
        AddHandler DirectCast(UC_Transponder.Content.children(0), TextBox).TextChanged, AddressOf Transponder_TextChanged
        AddHandler DirectCast(UC_PZELogik.Content.children(0), ComboBox).SelectionChanged, AddressOf PZE_Logik_SelectionChanged

        Dim strSQLPZE As String = "Select secondFieldValue ,FieldValue
        FROM tblFieldValue
        WHERE tblFieldValue.[Group] = 'Lohnschalter'
        AND ClientID = @ClientID
        AND secondFieldValue = 'boolArbinRAZBerücksichtigen'
        AND FieldValue = 'False'"
        Dim _DP4Connection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
        Using _DP4Connection

            Using cmd As New SqlClient.SqlCommand(strSQLPZE, _DP4Connection)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Dim _datareader As SqlDataReader = cmd.ExecuteReader
                Using _datareader
                    ' A row exists only when the client has this switch stored with the value
                    ' 'False'.
                    If _datareader.HasRows = True Then 'Wenn am Mandant eingestellt ist das die Rahmenarbeitszeit nicht berücksichtigt werden soll dann diese eistellung anziehen.
                        boolUseRahmenarbeitszeit = True

                    End If
                End Using
            End Using
        End Using
    End Sub
#End Region
End Class
