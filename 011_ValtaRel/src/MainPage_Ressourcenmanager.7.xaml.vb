Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainPage_Ressourcenmanager
	Inherits Page

	Private Async Sub ShowInfo()
		If strInfoText = "" Then
			Await ShowMessageBox(CurrentWindow, "Hinweis", "Keine zusätzlichen Informationen.", "Ok", "", "", "", 0)
		Else
			Await ShowMessageBox(CurrentWindow, "Hinweis", strInfoText, "Ok", "", "", "", 0)
		End If
	End Sub

	' Klick auf Zurückottom
	Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)
		' Cancelling discards pending edits only after the user answers "Ja"; any other answer
		' leaves the form in edit mode.
		Dim boolAnswer As Boolean = Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)
		If boolAnswer = False Then Exit Sub

		cb_Auftrag.Content.children(0).ItemsSource = dtAuftrID.DefaultView
		cb_Herausgeber.Content.children(0).ItemsSource = dtHerausgeber.DefaultView
		cb_Empfänger.Content.children(0).ItemsSource = dtEmpfänger.DefaultView
		cb_Ressource.Content.children(0).ItemsSource = dtRessource.DefaultView

		Dim IndexBefore As Long = DGFlexi.SelectedIndex
		boolPendingChange = False
		If IndexBefore = -1 Then
			Call ClearFields()
		Else
			If IndexBefore = 0 Then
				' Moving the selection away and back forces the grid's selection change to fire
				' again, so the fields reload from the stored row. Row 0 detours through 1, every
				' other row through 0.
				DGFlexi.SelectedIndex = 1
				DGFlexi.SelectedIndex = IndexBefore
			Else
				DGFlexi.SelectedIndex = 0
				DGFlexi.SelectedIndex = IndexBefore
			End If
		End If
		btnNew.Visibility = Visibility.Visible
		btnAbort.Visibility = Visibility.Collapsed
		btnSave.Visibility = Visibility.Collapsed
		DGFlexi.IsEnabled = True
	End Sub

End Class
