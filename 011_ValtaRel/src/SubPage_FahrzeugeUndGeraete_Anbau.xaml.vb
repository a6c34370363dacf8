' A WPF page that links the vehicle whose Kennzeichen arrives in strActOpenArgs to an attachment
' device and a Leistungsbereich (ProbNr). On initialization it keeps that Kennzeichen and fills
' both combo boxes from the current client and year. Saving runs the page check, rejects an
' existing identical row in tblWDFzZuordnung, inserts the new row and closes MainSubWindow_Global.
' ReturnedValue tells the caller the outcome: Nothing after Abort, an empty list after a
' successful save.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports cyneren.base

Class SubPage_FahrzeugeUndGeraete_Anbau
    Private _returnValue As List(Of String)

    Public Property ReturnedValue() As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(ByVal value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private strKFZ As String
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The open argument is copied and then cleared, so a page opened later does not pick up
        ' this Kennzeichen.
        strKFZ = strActOpenArgs
        strActOpenArgs = ""
        Using SQLconn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLconn)
        End Using
    End Sub
    Sub SetComboboxen(ByVal SQLConn As SqlClient.SqlConnection)
        ' Lists only Leistungsbereiche of the active client and year that have a ProbNr and no
        ' Besonderheiten. A row with ProbNr "A1" and Tätigkeit "Mähen" shows as "A1 (Mähen)", one
        ' without Tätigkeit shows just "A1", and ProbNr stays the selected value.
        Dim Sql As String = "SELECT ProbNr, 
        CASE WHEN Tätigkeit IS NOT NULL AND Tätigkeit <> '' THEN ProbNr + ' (' + Tätigkeit + ')' ELSE ProbNr END AS Leistungsbereich
        FROM [tbl Leistungsbereiche]
        WHERE ClientID= " & lngActClientID & " AND [Year] = " & lngActYear & " AND ProbNr <> '' AND (Besonderheiten IS NULL)
        ORDER BY ProbNr"
        SetComboSource(UC_ProbNr.Content.children(0), Sql, "Leistungsbereich|Text", "Leistungsbereich", "ProbNr", SQLConn)

        ' Offers undeleted vehicles of the same client and year but leaves out the current vehicle
        ' itself. Its apostrophes are doubled so the literal stays valid.
        Sql = "SELECT tblFahrzeugeundGeräte.Kennzeichen, tblFahrzeugeundGeräte.Fahrzeugbeschreibung, tblFahrzeugeundGeräte.Kennzeichen + ' (' + tblFahrzeugeundGeräte.Fahrzeugbeschreibung + ')' AS Anzeige
        FROM tblFahrzeugeundGeräte
        WHERE tblFahrzeugeundGeräte.Löschen=0 and Year=" & lngActYear & " AND ClientID=" & lngActClientID & " AND Kennzeichen<>'" & Replace(strKFZ, "'", "''") & "'
        ORDER BY tblFahrzeugeundGeräte.Kennzeichen"
        SetComboSource(UC_Frontgerät.Content.children(0), Sql, "Anzeige|Text", "Anzeige", "Kennzeichen", SQLConn)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        CType(MainSubWindow_Global, Window).Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Pressing Enter anywhere on the page saves, just like the save button.
        If e.Key.ToString = "Return" Then BtnSave_Click(sender, e)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Any text returned by CheckBeforeSave stops the save before the database is touched.
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then Exit Sub

        ' Matches the same four columns that are inserted below, so one vehicle never gets the
        ' same device and ProbNr twice for a client.
        Dim strSQL As String = "SELECT WDZuordID FROM tblWDFzZuordnung
        WHERE Fahrzeug=@Kennzeichen AND ClientID=@ClientID AND ProbNr=@ProbNr AND Geräte=@Geräte"
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLComm.Parameters.AddWithValue("@ProbNr", Nz(UC_ProbNr.Content.children(0).selectedvalue, "''"))
                SQLComm.Parameters.AddWithValue("@Kennzeichen", strKFZ)
                SQLComm.Parameters.AddWithValue("@Geräte", Nz(UC_Frontgerät.Content.children(0).selectedvalue, "''"))
                Using DR = SQLComm.ExecuteReader
                    If DR.HasRows Then
                        MessageBox.Show("Dieses Anbaugerät mit dieser Leistung wurde diesem Fahrzeug bereits zugewiesen!", "Doppeltes Gerät", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                End Using
            End Using
        End Using

        ' The values are written as ready SQL literals: text quoted with doubled apostrophes,
        ' ClientID as a bare number.
        Dim dict As New Dictionary(Of String, String)
        dict.Add("Fahrzeug", "'" & Replace(strKFZ, "'", "''") & "'")
        dict.Add("Geräte", "'" & Replace(CStr(UC_Frontgerät.Content.children(0).selectedvalue), "'", "''") & "'")
        dict.Add("ClientID", lngActClientID)
        dict.Add("ProbNr", "'" & Replace(CStr(Nz(UC_ProbNr.Content.children(0).selectedvalue, "''")), "'", "''") & "'")

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SQL.InsertInto("tblWDFzZuordnung", dict, SQLConn)
        End Using
        ' An empty list rather than Nothing tells the caller that a row was written.
        ReturnedValue = New List(Of String)
        CType(MainSubWindow_Global, Window).Close()

    End Sub

End Class
