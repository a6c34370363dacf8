' Renames a media record using the pipe-separated strNote_Rename string, where field 5 holds the
' current name and field 2 the record ID. Whenever the page's visibility changes, the name box is
' refilled from field 5, and the text is selected when the page is shown. Save runs
' CheckBeforeSave and stops on any message. It renames only when the text differs from field 5,
' then reloads the flexi grid for object 100. The save button then refreshes the media control and
' closes the lock screen, which Abort also does.
Imports System.Data.SqlClient
Imports ValtaRel.Mod_Funktionen
Imports ValtaRel.clsThememanager
Imports ValtaRel.DataFunctions
Imports System.Windows.Markup
Imports cyneren.base.SQL
Imports System.Windows
Imports System.Windows.Controls

Public Class Page_RenameMedia

    ''' <summary>
    ''' The first child of UC_Dateiname's content is taken to be the name TextBox, the same element
    ''' Save reads.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        CType(UC_Dateiname.Content.children(0), TextBox).Focus()
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' After a failed check the page stays open so the name can be corrected.
        If Not Await Save() Then Exit Sub

        rename_UCMedia_Gobal.UpdateMedia()

        Call SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

#Region "Eigenschaften verarbeiten"
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' This also runs when the page is hidden, so any unsaved edit is replaced by the stored
        ' name.
        UC_Dateiname.Content.children(0).Text = Split(strNote_Rename, "|")(5)
        If e.NewValue Then
            CType(UC_Dateiname.Content.children(0), TextBox).SelectAll()
        End If

    End Sub

#End Region

#Region "Speichern"
    Private Async Function Save() As Task(Of Boolean)
        Dim Msg As String
        Msg = CheckBeforeSave(Me, False, True)
        If Len(Msg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", Msg, "Ok", "", "", "", 0)
            Return False
        End If

        Dim TxtBox As Object = UC_Dateiname.Content.children(0)
        ' An unchanged name skips the rename, but the grid refresh below still runs.
        If TxtBox.Text <> Split(strNote_Rename, "|")(5) Then
            ' The flag is True only when the first nine characters are exactly "Kataster-", so for
            ' example "Kataster-Objekt" gives True and "kataster-Objekt" gives False.
            If Microsoft.VisualBasic.Left(strActModul, 9) = "Kataster-" Then
                cyneren.base.DragAndDrop.RenameMedia(CLng(Split(strNote_Rename, "|")(2)), True, TxtBox.Text, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            Else
                cyneren.base.DragAndDrop.RenameMedia(CLng(Split(strNote_Rename, "|")(2)), False, TxtBox.Text, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            End If
        End If

        If lngActDBObjectID = 100 Then
            Dim DG As DataGrid = DicMainPages.Item(lngActDBObjectID).GetDGFlexi
            Dim FlexiUC As UC_Flexi = DicMainPages.Item(lngActDBObjectID).getuc_flexi
            ' The index is read before BuildGrid and assigned again afterwards, so the same row
            ' position is still selected after the grid is rebuilt.
            Dim lngSelectedDS As Long = CType(DG, DataGrid).SelectedIndex
            FlexiUC.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, False, -1, -1, 0, False)
            DG.SelectedIndex = lngSelectedDS
        End If

        Return True
    End Function

#End Region
End Class
