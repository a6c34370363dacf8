' Gathers the module-wide helpers and the shared state of the resource manager pages.
' GetAccessObject binds to a running Access front end found under strActFrontendPath.
' GetAuftrDetails loads an order's cost fields into the public fields below, which the save
' handler then writes with the booking. The remaining functions are stand-alone utilities: input
' filtering, combo-box checks, a user lookup, grid cleanup, template copying and null-safe
' reading. They share state only through these public fields.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Data
Imports System.Data.Common
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports cyneren.base

Module Mod_Ressourcenmanager_Funktionen

	''' <summary>
	''' Returns Nothing unless the lock file exists next to the front end. Files are then tried in
	''' the order accdb, accde, mdb, mde. If the accdb exists but the user domain does not match,
	''' Exit Try skips every other file and Nothing is returned. The mdb is bound only for a user in
	''' the comma list, whose entries are trimmed before comparison.
	''' </summary>
	Public Function GetAccessObject()

		Dim strPfade As String

		Dim objAccApp As Object = Nothing
		' listUser für Entwicklerzugriff
		Dim listUserEntwickler As String = "Dev-PC,a.muster, Anna, Bernd Beispiel, Carla, Dieter, Eva, Frieda, Gabi, Entwicklung_01, nutzer, Nutzer"
		strPfade = strActFrontendPath
		If Not System.IO.File.Exists(strActFrontendPath + "dinob_Fe.laccdb") Then
			' wenn die lock-Datei nicht existiert soll auch kein Zugriff passieren.
			System.Windows.MessageBox.Show("Der Vorgang kann nicht ausgeführt werden, weil Dinob nicht gestartet ist!", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Error)
			Return Nothing
		End If
		' A failed BindToMoniker is caught here, shown as a message, and Nothing is returned.
		Try
			' Prüfen welche Datei zum Zugriff verwendet wird.
			' Prio 1 accdb
			If System.IO.File.Exists(strPfade + "dinob_Fe.accdb") Then
				If System.Environment.UserDomainName = "DINOB" Then
					objAccApp = Marshal.BindToMoniker(strPfade + "dinob_Fe.accdb")
					Return objAccApp
				End If
				Exit Try
				'Prio 2 accde
			ElseIf System.IO.File.Exists(strPfade + "dinob_Fe.accde") Then
				objAccApp = Marshal.BindToMoniker(strPfade + "dinob_Fe.accde")
				Return objAccApp
				' Prio 3 mdb
			ElseIf System.IO.File.Exists(strPfade + "dinob_Fe.mdb") Then
				' nur wenn Entwicklungsrechner für debug
				If Array.Exists(listUserEntwickler.Split(","c), Function(s) s.Trim() = strActUsername) Then
					objAccApp = Marshal.BindToMoniker(strPfade + "dinob_Fe.mdb")
					Return objAccApp
				End If
				' Prio 4 mde
			Else
				' wenn kein Zugriff durch Entwickler z.b. Lokaler Zugriff
				If strActUsername = "Dieter" Then
					objAccApp = Marshal.BindToMoniker("C:\Program Files (x86)\dinob.de\Dinob_2004\dinob_Fe.accdb")
				Else
					objAccApp = Marshal.BindToMoniker(strPfade + "dinob_Fe.mde")
				End If
			End If
		Catch ex As Exception
			System.Windows.MessageBox.Show("Fehler beim Zugriff auf Dinob (GetAccessObject) " & ex.Message, "Hinweis", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
		Return objAccApp
	End Function
	''' <summary>
	''' Sets strKostenträgerID and strKostenstelleID from the first matching row, with DB null
	''' becoming "". It sets strIntExt to 'extern' when AuftragFür is 1 and to 'intern' otherwise.
	''' If no row matches, or the query fails, only a message is shown and the three fields keep
	''' their previous values. The save handler relies on these fields right after this call.
	''' </summary>
	Public Sub GetAuftrDetails(intAuftrID As Long)
		Dim strSQL As String = "Select VerwHauhsID, VerwKostenstID, IIf(AuftragFür = 1,'extern','intern') FROM dbo.tblAuftragserinnerung" _
				& " WHERE AuftragsErinnID = " & intAuftrID & ""
		Try
			Using cnDinob = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
				Using cmDinob As New SqlCommand(strSQL, cnDinob)
					Using rdDinob As SqlDataReader = cmDinob.ExecuteReader
						If rdDinob.HasRows Then
							rdDinob.Read()
							strKostenträgerID = CStr(IIf(IsDBNull(rdDinob(0)), "", rdDinob(0)))
							strKostenstelleID = CStr(IIf(IsDBNull(rdDinob(1)), "", rdDinob(1)))
							strIntExt = rdDinob(2)
						Else
							MessageBox.Show("Fehler beim Abrufen der Daten.(GetAuftrDetails) Auftragsnummer nicht gefunden.")
						End If
					End Using
				End Using
			End Using
		Catch ex As Exception
			MessageBox.Show("Fehler beim Abrufen der Daten.(GetAuftrDetails) " & ex.Message)
		End Try
	End Sub
	'======================================================================================
	' Text erlauben
	Public ReadOnly _regex As Regex = New Regex("[^0-9,.]+") ' regex that matches disallowed text
	''' <summary>
	''' Returns False as soon as any character outside 0-9, comma and period appears. For example,
	''' "12,5" gives True and "12a" gives False. An empty string gives True, so a cleared field
	''' passes.
	''' </summary>
	Public Function IsTextAllowed(ByVal [text] As String) As Boolean
		Return Not _regex.IsMatch([text])
	End Function
	'======================================================================================
	' Prüft ob das Feld einen Wert hat und dieser in der Quelle drinne ist.
	Function Check_Combobox_input(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) As Boolean
		Dim bool_return As Boolean = False
		For Each x As DataRowView In sender.Items
			If x(0) = sender.selectedvalue Then bool_return = True : Exit For
		Next
		Return bool_return
	End Function
	'======================================================================================

	Public strShowAbgerechnet As String = "ShowAll"
	Public strLastSearchStrings As String = ""
	Public intYear As Integer = Year(Date.Today)
	Public GrMain As Grid
	Public DGMain As DataGrid
	Public lstColDefinitions As List(Of ColumnDefinition)
	Public Color_Dinob_Transparent As SolidColorBrush
	' Rechtezuweisung

	Public listUsers As List(Of String)
	Public imgLastVisibleImage_Permissions As Image
	Public intSelectedUser_Permissions As Integer = -999999
	Public strLastTag_Permissions As String = ""

	'====================================================================================

	Public strNote_Rename As String
	Public objMemo
	Public datNEWDate As Date
	''' <summary>
	''' Flexi grid sorts newest date first by default.
	''' </summary>
	Public strSQLOrderBy_Flexi As String = "CAST(DatDate AS DATETIME) DESC"
	Public strSQLWhere_Flexi As String = ""
	Public boolAssignedOnly As Boolean = False
	Public dtFlexiTable As DataTable
	Public dtRessource As DataTable
	Public dtAuftrID As DataTable
	Public dtHerausgeber As DataTable
	Public dtEmpfänger As DataTable
	Public dtKostenträger As DataTable
	Public dtKostenstelle As DataTable
	Public dtExport As DataTable

	''' <summary>
	''' Holds the key of the selected booking. The save handler replaces it with the key returned by
	''' ExecuteScalar.
	''' </summary>
	Public strFreieLagerID = ""
	Public strNEWHerausgeberID As String
	Public strNEWEmpfängerID As String
	Public strNEWMode As String
	Public strNEWType As String
	Public strNEWAuftrID As String
	Public strKostenstelleID As String
	Public strKostenträgerID As String
	''' <summary>
	''' Resource type code; the save handler routes the resource into the Material, Kennzeichen or
	''' Artikel column by the codes "M", "F" and "A".
	''' </summary>
	Public strType = ("M")
	Public strIntExt = "intern"
	Public tbFlexiCounter As TextBlock
	Public boolReloading As Boolean = False
	Public boolSpecialNewAuftrag As Boolean = False
	Public Rename_UCMedia_Gobal As UC_Media
	Public boolOpenAuftragDirect As Boolean = False
	Public strSQL As String = ""
	''' <summary>
	''' Matches the NT user together with the current calendar year and client, both passed as
	''' strings. It returns -1 when no row matches or any exception occurs. The Finally block sets
	''' the result and disposes the connection on both paths.
	''' </summary>
	Function GetUserIDByNTUser() As Integer
		Dim rdDinob As SqlDataReader
		Dim cmDinob As SqlCommand
		Dim cnDinob As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActUserTemplatepath, strActApplicationPath, 5, False, True, Nothing, -1)
		Dim intUserID As Integer = -1
		Dim strSQL As String = "select UserID from tblUser where NTUser = @NTUser AND LastYear = @LastYear AND LastClientID = @LastClientID"
		cmDinob = New SqlCommand(strSQL, cnDinob)
		cmDinob.Parameters.AddWithValue("@NTUser", "" & strActUsername)
		cmDinob.Parameters.AddWithValue("@LastYear", CStr(Date.Now.Year))
		cmDinob.Parameters.AddWithValue("@LastClientID", CStr(lngActClientID))
		Try
			cnDinob.Open()
			rdDinob = cmDinob.ExecuteReader
			If rdDinob.HasRows Then
				rdDinob.Read()
				intUserID = rdDinob.GetValue(0)
			End If
		Catch ex As Exception
			intUserID = -1
		Finally
			GetUserIDByNTUser = intUserID
			cnDinob.Dispose()
		End Try
	End Function
	''' <summary>
	''' Does nothing if either argument is Nothing. Only columns whose header is present in the grid
	''' are rewritten in the table.
	''' </summary>
	Sub SetDGMainIndividualLayout(ByVal DT As DataTable, ByVal DG As DataGrid)
		If IsNothing(DT) Or IsNothing(DG) Then
			Exit Sub
		End If

		Dim boolKostenträger As Boolean = False
		Dim boolKostenstelle As Boolean = False
		Dim boolblockedFlag As Boolean = False

		'Prüfen, welche Spalten in dem Grid sichtbar sind
		For i As Integer = 0 To DG.Columns.Count - 1
			' Kostenspezifikationen sollen nur angezeigt werden, wenn sie gewollt sind!
			If DG.Columns(i).Header = "Kostenträger" Then
				boolKostenträger = True
			End If
			If DG.Columns(i).Header = "Kostenstelle" Then
				boolKostenstelle = True
			End If
			If DG.Columns(i).Header = "blockedFlag" Then
				boolblockedFlag = True
			End If
		Next

		For Each row As DataRow In DT.Rows
			row.BeginEdit()
			Try
				If boolKostenträger = True Then
					' A value of exactly " | " is shown as an empty cell.
					If row("Kostenträger") = " | " Then
						row("Kostenträger") = ""
					End If
				End If
				If boolKostenstelle = True Then
					If row("Kostenstelle") = " | " Then
						row("Kostenstelle") = ""
					End If
				End If
				'Haken für Sperrung
				If boolblockedFlag = True Then
					' "frei" becomes an empty cell and "gebl" becomes a check mark. Any other
					' value stays as it is.
					If row("blockedFlag") = "frei" Then
						row("blockedFlag") = ""
					End If
					If row("blockedFlag") = "gebl" Then
						row("blockedFlag") = "✔"
					End If
				End If
			Catch ex As Exception
				' Beim Anlegen neuer User ist die Spalte noch nicht vorhanden.
				' Darum alles in Try-Catch
			End Try
			row.EndEdit()
		Next

		' Only the first blockedFlag column gets the centered cell style; Exit Sub ends the method
		' there.
		For i As Integer = 0 To DG.Columns.Count - 1
			If DG.Columns(i).Header = "blockedFlag" Then
				DG.Columns(i).CellStyle = DirectCast(Application.Current.TryFindResource("DataGridCellCentered"), Style)
				Exit Sub
			End If
		Next
	End Sub
	'==============================================================================

	''' <summary>
	''' Bereitet die gewünschte Briefmappe vor
	''' </summary>
	''' <param name="strTemplateName">Template</name></param>
	''' <returns>Dateiname</returns>
	Public Function PrepareTemplate(ByVal strTemplateName As String) As String
		' Vorlage aus boxErinnVorlage abrufen und kopieren
		If System.IO.File.Exists(strActTemplatepath + strTemplateName) = False Then

			Return ("-1")

		Else

			Dim FILE_NAME As String
			Try

				If System.IO.Directory.Exists(strActTemplatepath + "UserTemplates") = False Then
					IO.Directory.CreateDirectory(strActTemplatepath + "UserTemplates")
				End If

				strActUserTemplatepath = strActTemplatepath + "UserTemplates\"

				' Replace swaps every occurrence of the extension text, not only the final one.
				FILE_NAME = strActUserTemplatepath + Replace(strTemplateName, Path.GetExtension(strTemplateName), "_" & lngActUserID & Path.GetExtension(strTemplateName))

				If System.IO.File.Exists(FILE_NAME) = True Then
					System.IO.File.Delete(FILE_NAME)
				End If
				System.IO.File.Copy(strActTemplatepath + strTemplateName, FILE_NAME, True)

			Catch ex As Exception
				Return ("-1")
			End Try

			' Returns the path only if the copy really exists afterwards.
			If System.IO.File.Exists(FILE_NAME) = True Then
				Return (FILE_NAME)
			Else
				Return ("-1")
			End If
		End If
	End Function
	''' <summary>
	''' SQL Reader: Ersetzt IsDBNull um Nothing zurückzugeben
	''' </summary>
	Public Function SafeGetString(reader As SqlDataReader, colName As String) As String
		Dim colIndex As Integer
		colIndex = reader.GetOrdinal(colName)
		If Not reader.IsDBNull(colIndex) Then
			Return reader.GetString(colIndex)
		Else
			Return String.Empty
		End If
	End Function

End Module
