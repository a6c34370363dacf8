' Same flow as the vehicle page: it loads the ProbNr service areas for the current client and year
' into one combo box. The page closes the shared sub-window with a list on Save and with Nothing
' on Abort.
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Input

Public Class SubPage_Leistungserfassung_Personal

    Public Property ReturnedValue As List(Of String)

    Dim strKFZ As String

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The open argument is copied and reset to an empty string so it does not reach the next
        ' opened page.
        strKFZ = strActOpenArgs
        strActOpenArgs = ""
        ' The connection is disposed right after the combo box is filled.
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)
        End Using
    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)

        ' =============================================================================================

        Dim strExec As String = "SELECT ProbNr, 
        CASE WHEN Tätigkeit IS NOT NULL AND Tätigkeit <> '' THEN ProbNr + ' (' + Tätigkeit + ')' ELSE ProbNr END AS Leistungsbereich
        FROM [tbl Leistungsbereiche]
        WHERE ClientID= " & lngActClientID & " AND [Year] = " & lngActYear & " AND ProbNr <> '' AND (Besonderheiten IS NULL)
        ORDER BY ProbNr"
        ' Rows with empty ProbNr or any Besonderheiten value are left out, and items are sorted by
        ' ProbNr.
        SetComboSource(UC_ProbNr.Content.children(0), strExec, "Leistungsbereich|Text",
                        "Leistungsbereich", "ProbNr", SQLConn)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If e.Key.ToString = "Return" Then
            ' Enter goes through the same validation as the Save button.
            BtnSave_Click(sender, e)
        End If
    End Sub

    ' =================================================================================

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        ' Validation failure exits before ReturnedValue is set, leaving the window open.
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then Exit Sub

        Dim lstArgs As New List(Of String)

        ReturnedValue = lstArgs
        MainSubWindow_Global.Close()

    End Sub

End Class
