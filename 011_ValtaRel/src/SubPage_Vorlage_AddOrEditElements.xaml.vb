' Provides a page for adding a new record to, or editing an existing record in, the table held in
' strSaveTablename. On initialization the shared strActOpenArgs decides the mode: a value there is
' the ID to load, and no value means a new record under the main page's current ID. Saving first
' validates the page, then collects the child controls whose values go to the database, writes
' them through one SQL connection, and leaves the page through Abort.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports cyneren.base

Public Class SubPage_AddOrEditElements

    Dim strSaveTablename As String = "tblLieferantenAnsprech"
    Dim strTableIDField As String = "AnsprechJD"
    Dim lngActID As Long
    Dim lngActParentID As Long
    Dim boolNew As Boolean = True

    Dim lstCheckChanges As New List(Of Object)

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        If Len(strActOpenArgs) > 0 Then
            lngActID = strActOpenArgs

            ' The shared argument is cleared after use so a later opening of a page does not pick
            ' up this ID again.
            strActOpenArgs = ""
            SetFields_SubPage("SELECT * FROM " & strSaveTablename & " WHERE " & strTableIDField & " = " & lngActID, Me)

            boolNew = False
        Else
            lngActParentID = DicMainPages(lngActDBObjectID).getactid
            ' A new record gets the parent ID written into the text of the first child of UC_ID.
            UC_ID.Content.children(0).text = lngActParentID
            boolNew = True
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Edit mode with an ID of 0 cannot be saved, so the page shows a message and leaves
        ' without writing.
        If boolNew = False And lngActID = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Fehler!", "Ok", "", "", "", 0)
            Abort(Nothing, Nothing)
            Exit Sub
        End If

        Dim strCheckMsg As String = CheckBeforeSave(Me, True, False)
        If Len(strCheckMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckMsg, "Ok", "", "", "", 0)
            Exit Sub
        Else
            ' The list is a field, so it is cleared to drop controls collected by an earlier
            ' click.
            lstCheckChanges.Clear()

            'Alle Objekte identifizieren, deren Eigenschaften als Liste in der Datenbank abgelegt werden müssen
            For Each uc As Object In FindLogicalChildren(Of UserControl)(Me)
                If lstUC.Contains(uc.GetType.Name) Then
                    Select Case uc.GetType
                        Case GetType(UC_Combobox)
                            lstCheckChanges.Add(uc.Content.children(0))
                        Case GetType(UC_ToggleSwitch)
                            lstCheckChanges.Add(uc.Content.children(0))
                        Case Else
                            ' Combo boxes and toggle switches are always collected. Other controls
                            ' are collected only when their text is non-empty, and appending
                            ' vbNullString makes a Nothing text count as empty.
                            If Len(uc.Content.children(0).text & vbNullString) > 0 Then lstCheckChanges.Add(uc.Content.children(0))
                    End Select
                End If
            Next

            Using client As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                SaveData(strSaveTablename, strTableIDField, lngActID, boolNew, False, 0, lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, False, client, True)
            End Using

            RefreshSingleFlexiColumn()

            Abort(Nothing, Nothing)
        End If
    End Sub
End Class
