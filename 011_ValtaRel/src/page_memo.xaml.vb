Imports System.Windows
Imports System.Windows.Controls
Public Class Page_Memo

	Private Sub Abort(sender As Object, e As RoutedEventArgs)
		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

	End Sub


	Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

		objMemo.text = UC_Textbox.Content.children(0).text
		SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

	End Sub

	Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

		If e.NewValue Then

			Try
				UC_Textbox.Content.children(0).text = objMemo.text

				' The title is the first child of the StackPanel three levels above objMemo. If
				' the layout differs, the empty Catch leaves the title as it was.
				Dim UCTextTitle As UC_TextblockTitle = DirectCast(objMemo.parent.parent.parent, StackPanel).Children(0)

				TeBloTitle.Text = UCTextTitle.UC_Text
			Catch ex As Exception

			End Try
		End If


	End Sub

End Class
