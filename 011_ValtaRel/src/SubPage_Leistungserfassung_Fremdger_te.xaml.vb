' Loads the current client's performance areas for the current year into the ProbNr combo box,
' then closes the shared sub-window with a result. Saving sets ReturnedValue to a list once
' CheckBeforeSave passes, and cancelling sets it to Nothing, so the two outcomes differ by null.
Imports System.Data.SqlClient
Imports cyneren.base.SetValues
Imports cyneren.base.SQL
Imports ValtaRel.Mod_Funktionen

Public Class SubPage_Leistungserfassung_Fremdgeräte
    Public Property ReturnedValue As List(Of String)

    Dim strKFZ As String
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The open argument is read from the shared global and then cleared, so a later page does
        ' not pick it up again.
        strKFZ = strActOpenArgs
        strActOpenArgs = ""

        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)
        End Using
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)
        ' Rows with a blank ProbNr or any Besonderheiten value are left out. For ProbNr "A1" with
        ' Tätigkeit "Paint" the label is "A1 (Paint)", and with an empty Tätigkeit it is just
        ' "A1".
        Dim strSQL As String = "SELECT ProbNr, 
        CASE WHEN Tätigkeit IS NOT NULL AND Tätigkeit <> '' THEN ProbNr + ' (' + Tätigkeit + ')' ELSE ProbNr END AS Leistungsbereich
        FROM [tbl Leistungsbereiche]
        WHERE ClientID= " & lngActClientID & " AND [Year] = " & lngActYear & " AND ProbNr <> '' AND (Besonderheiten IS NULL)
        ORDER BY ProbNr"

        SetComboSource(UC_ProbNr.Content.children(0), strSQL, "Leistungsbereich|Text", "Leistungsbereich", "ProbNr", SQLConn)

    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        MainSubWindow_Global.Close()
    End Sub
    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If

    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        ' A non-empty message from CheckBeforeSave keeps the window open and leaves ReturnedValue
        ' unchanged.
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then Exit Sub

        Dim lstStrValue As New List(Of String)

        ReturnedValue = lstStrValue

        MainSubWindow_Global.Close()

    End Sub

End Class
