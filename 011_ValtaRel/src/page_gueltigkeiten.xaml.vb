' Page code-behind that applies field settings with a required-fields list when initialized and
' saves the page's record on demand. Saving reads the record's id, new and copy flags, area and
' pending changes from the DicMainPages entry for lngActDBObjectID and passes them to SaveData. On
' success it resets that entry's change state. Both save and abort end by releasing the lock
' screen for the current module and page source.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren
Imports cyneren.base
Imports cyneren.Language
Imports cyneren.Logging
Imports Esri.ArcGISRuntime.Geometry
Public Class Page_Gueltigkeiten

	'--------------MUSS-----------------'
	Dim lstPflichtfelder As New List(Of Object)

	Dim strModulname As String = "Material"
	Dim strTablename As String = "tblMaterial"
	Dim strTableIDField As String = "TBID"


	Private Sub Page_Initialized(sender As Object, e As EventArgs)

		Using Sqlconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
			SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)
			SetComboboxen(Sqlconn)
		End Using
	End Sub

	Public Sub SetComboboxen(ByVal SQLConn As SqlConnection)


	End Sub

	Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
		ShowLoading_Page(True, brdLoading)

		Using Sqlconn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
			' The Long result counts as success only above zero, and the table and ID field passed
			' here come from the fields above.
			Dim lngReturn As Long = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, Sqlconn, True)

			' Only after a save is the change list cleared, the record marked as not new and the
			' save button hidden; otherwise the changes stay for another try.
			If lngReturn > 0 Then
				DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
				DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
				ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
			End If

			' A result of 0 or any negative value shows the red failure message instead.
			If lngReturn > 0 Then
				ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
			Else
				ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
			End If
		End Using

		' This runs after the Using block on either save result, so the lock screen is released
		' and the loading indicator is hidden either way.
		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
		ShowLoading_Page(False, brdLoading)
	End Sub

	Private Sub ResetFields()

		SetFields_Reset(Me)

	End Sub

	Private Sub Abort(sender As Object, e As RoutedEventArgs)
		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
	End Sub


End Class
