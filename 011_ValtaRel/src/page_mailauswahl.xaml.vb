' Page code-behind that applies field settings with its required-fields list when initialized,
' using an SQL connection that is disposed right afterwards. Its save handler reads and writes no
' data. It shows the loading indicator, releases the lock screen for the current module and page
' source, and hides the indicator again.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren
Imports cyneren.base
Imports cyneren.Language
Imports cyneren.Logging
Imports Esri.ArcGISRuntime.Geometry
Public Class Page_Mailauswahl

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

		' This is the same call Abort makes, so save and cancel leave the page in the same way.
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
