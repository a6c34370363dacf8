' Part of the customer page. It copies each client's customer master data into business-term (BT)
' values once, and keeps the BT controls, grid selection, new and copied records, and detail tabs
' in step. FillBTsFirstTime reads the client's tblKunden rows and splits the postal field into
' code and town. It passes each non-empty value with its BT code to
' ValidateCynerenKundeBusinessTermValue. SaveBTs later writes values straight from the BT-tagged
' controls. State is shared through MainPagePropertys: lngActID holds the current record, and
' boolAllowChanges, while True, stops BT_TextChanged from mirroring text.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Text.RegularExpressions
Imports MahApps.Metro.Controls




Partial Public Class MainPage_Kunden
	Inherits Page


	Private Sub FillBTsFirstTime()
		Try
			Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
				' The whole import runs only when no "executed" value exists yet for this client
				' under ValtaRel_KundenBTs. The flag is written only after the loop finishes, so
				' an exception before that leaves it unset and the import runs again on the next
				' call.
				If cyneren.base.Functions.GetFieldValue("", "executed", lngActClientID, "", "", "ValtaRel_KundenBTs", "", "", SQLConn).Count = 0 Then

					Dim gesamt As Integer
					Dim verarbeitet As Integer
					Dim fortschritt As Integer


					'Anzahl Datensätze ermitteln
					Using cmdCount As New SqlClient.SqlCommand("SELECT COUNT(*) FROM tblKunden WHERE ClientID = @ClientID", SQLConn)
						cmdCount.Parameters.AddWithValue("@ClientID", lngActClientID)
						gesamt = CInt(cmdCount.ExecuteScalar())
					End Using

					SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
					SetLoadingMainWindowMini(True, "Für erste Verwendung vorbereiten...", 30, True)

					Dim BT As String = ""
					Dim strValue As String = ""
					' Every value written by this import gets the widest validity period, from
					' 1900 to the end of 9999.
					Dim VTStart As Date = CDate("01.01.1900")
					Dim VTEnde As Date = CDate("31.12.9999")


					Dim SQLSELECTBT As String
					SQLSELECTBT = "SELECT [Name], [PLZ und Ort], Telefon, Mail, Kundennummer, Straße, LeitwegID FROM tblKunden WHERE ClientID=@ClientID"
					Using cmdBT As New SqlClient.SqlCommand(SQLSELECTBT, SQLConn)
						cmdBT.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
						Using rdrBT As SqlClient.SqlDataReader = cmdBT.ExecuteReader()
							Do While rdrBT.Read()

								verarbeitet += 1
								' CInt rounds to the nearest integer, with halves going to the
								' even number. With 200 rows, rows 20 and 21 both give 10 (10.5
								' rounds to 10), so the progress text can refresh on several
								' neighbouring rows.
								fortschritt = CInt((verarbeitet / gesamt) * 100)

								If fortschritt Mod 10 = 0 Then
									SetLoadingMainWindowMini(True, "Für erste Verwendung vorbereiten... (" & fortschritt & "%)", 30, True)
								End If

								' The shared current ID is overwritten for each row, so after the
								' import it holds the last row's Kundennummer.
								MainPagePropertys.lngActID = cyneren.base.Functions.Nz(rdrBT("Kundennummer"), Nothing)

								strValue = cyneren.base.Functions.Nz(rdrBT("PLZ und Ort"), Nothing)

								If Len(strValue) > 0 Then
									' Normalisieren: Leerzeichen vereinheitlichen
									Dim clean As String = Regex.Replace(strValue.Trim(), "\s+", " ")

									' PLZ und Ort trennen
									Dim m = Regex.Match(clean, "^(?<plz>\d{4,5})\s+(?<ort>.+)$", RegexOptions.IgnoreCase)

									' The first pattern expects the code before the town, as in
									' "10115 Berlin". Only if that fails is the code-after-town
									' form tried.
									If Not m.Success Then
										' Alternativ: "Berlin 10115"
										m = Regex.Match(clean, "^(?<ort>.+?)\s+(?<plz>\d{4,5})$", RegexOptions.IgnoreCase)
									End If

									If m.Success Then
										Dim plz As String = m.Groups("plz").Value.Trim()
										Dim ort As String = m.Groups("ort").Value.Trim()

										' ❌ Entferne "DE" oder "Deutschland-Zusatz" im Ort, etwa: "Berlin DE" oder "Berlin, Deutschland"
										ort = Regex.Replace(ort, "\s+", " ")
										' Only a trailing comma followed by DE or Deutschland is
										' removed, for example "Berlin, DE" becomes "Berlin".
										ort = Regex.Replace(ort, "(\s*,\s*(DE|Deutschland))\s*$", "", RegexOptions.IgnoreCase)

										BT = "BT-53"
										If plz.Length > 0 Then
											' The postal code goes to BT-53 whether or not it is
											' German. The town goes to BT-52 below.
											ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, plz, lngActClientID, Now, VTStart, VTEnde, SQLConn)
											' 🧩 Ländercode ableiten
											' BT-55 is written only for codes accepted as German.
											' For all other codes no country term is written.
											If IstPLZInDeutschland(plz) Then
												ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, "BT-55", "DE", lngActClientID, Now, VTStart, VTEnde, SQLConn)
											End If
										End If

										BT = "BT-52"
										If ort.Length > 0 Then
											ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, ort, lngActClientID, Now, VTStart, VTEnde, SQLConn)
										End If
									End If
								End If

								' The remaining columns map one to one: Name to BT-44, Telefon to
								' BT-57, Mail to BT-49, LeitwegID to BT-10 and Straße to BT-50.
								' Empty values are skipped.
								strValue = cyneren.base.Functions.Nz(rdrBT("Name"), Nothing)

								BT = "BT-44"
								If Len(strValue) > 0 Then
									ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, strValue, lngActClientID, Now, VTStart, VTEnde, SQLConn)
								End If

								strValue = cyneren.base.Functions.Nz(rdrBT("Telefon"), Nothing)

								BT = "BT-57"
								If Len(strValue) > 0 Then
									ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, strValue, lngActClientID, Now, VTStart, VTEnde, SQLConn)
								End If

								strValue = cyneren.base.Functions.Nz(rdrBT("Mail"), Nothing)

								BT = "BT-49"
								If Len(strValue) > 0 Then
									ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, strValue, lngActClientID, Now, VTStart, VTEnde, SQLConn)
								End If

								strValue = cyneren.base.Functions.Nz(rdrBT("LeitwegID"), Nothing)

								BT = "BT-10"
								If Len(strValue) > 0 Then
									ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, strValue, lngActClientID, Now, VTStart, VTEnde, SQLConn)
								End If

								strValue = cyneren.base.Functions.Nz(rdrBT("Straße"), Nothing)

								BT = "BT-50"
								If Len(strValue) > 0 Then
									ValidateCynerenKundeBusinessTermValue(MainPagePropertys.lngActID, BT, strValue, lngActClientID, Now, VTStart, VTEnde, SQLConn)
								End If


							Loop
						End Using
					End Using
					' Storing the current time as the flag makes every later call skip the import
					' for this client.
					cyneren.base.Functions.SetFieldValue(Now, "executed", lngActClientID, "", "", "ValtaRel_KundenBTs", "", "", SQLConn)

				End If
			End Using
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		' Runs after both success and a caught error, so the mini loading indicator is always
		' hidden.
		SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
	End Sub

	''' <summary>
	''' Accepts only 5 digits after non-digits are removed. Example: "D-01067" becomes "01067",
	''' which is 1067 and returns True. "10100" returns False because of its "00" ending.
	''' </summary>
	Private Function IstPLZInDeutschland(plz As String) As Boolean
		'- plz: beliebige Zeichenkette, kann Ziffern im Format "10115" enthalten
		'Rückgabewert:
		'Boolean, True, wenn PLZ im Deutschland-Bereich liegt, andernfalls False

		If String.IsNullOrWhiteSpace(plz) Then Return False

		' 1. Nur Ziffern extrahieren (entfernt z. B. „DE-“, „D“, Bindestriche etc.)
		Dim digits As String = Regex.Replace(plz, "[^\d]", "")

		' 2. Deutsche PLZ haben immer 5 Stellen
		If digits.Length <> 5 Then
			Return False ' unvollständig, ausländisch oder falsch (z. B. 1011)
		End If

		' 3. Ausschluss typischer Fake-/Platzhalter-Werte
		If digits = "00000" OrElse digits.EndsWith("00") Then
			Return False ' reine Nullen oder unsinnige Endungen
		End If

		' 4. Numerisch prüfen, ob im PLZ-Bereich für Deutschland liegt
		Dim num As Integer
		' Codes with leading zeros can still fail here. For example, "00999" passes the length and
		' ending checks, but 999 is below 1000, so the function returns False.
		If Integer.TryParse(digits, num) Then
			If num >= 1000 AndAlso num <= 99999 Then Return True
		End If

		Return False
	End Function


	''' <summary>
	''' Fills the salutation list, then the country combobox, which is the first child of
	''' UC_BT_Land, using the caller's open connection.
	''' </summary>
	Public Sub SetComboboxen(SQLConn As SqlConnection)
		SetAnredetypen()
		SetLänderkennung(DirectCast(UC_BT_Land.Content.children(0), ComboBox), SQLConn)
	End Sub

	Private Sub BT_TextChanged(sender As Object, e As TextChangedEventArgs)
		' boolAllowChanges acts as a re-entry guard. Setting it True before copying text means the
		' change raised on the target control does not copy back. Finally clears the guard even
		' after an error.
		If Not MainPagePropertys.boolAllowChanges Then
			Try
				MainPagePropertys.boolAllowChanges = True
				Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
					For Each ctrl As Object In FindLogicalChildren(Of UserControl)(Me)
						If lstUC.Contains(ctrl.GetType.Name) Then
							If Not IsNothing(CStr(ctrl.tag)) Then
								' The sender's grandparent tag, with "main_" removed, must equal
								' the target control's tag. Only the first match receives the
								' text.
								If Replace(sender.parent.parent.tag, "main_", "") = ctrl.tag Then
									ctrl.content.children(0).text = sender.text
									Exit For
								End If
							End If
						End If
					Next
				End Using
			Catch ex As Exception
				' OK
			Finally
				MainPagePropertys.boolAllowChanges = False
			End Try
		End If

	End Sub

	Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
		' Reacts only when the page becomes visible, not when it is hidden.
		If e.NewValue Then
			PageVisibleChange_ToVisible(MainPagePropertys)
		End If
	End Sub


	Private Sub CheckFavImage()
	End Sub

	Public Sub CopyFlexiRow()
		' Copying happens only when no unsaved changes are listed.
		If MainPagePropertys.lstCheckChanges.Count = 0 Then
			btnNew_Click(Nothing, Nothing)
			' Runs after the reset to a new record, so the fields show the source record's values
			' while the page is in new mode. If btnNew is collapsed, no reset happens, but the
			' fields are still refilled and boolCopy is set.
			SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
			MainPagePropertys.boolCopy = True
			ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
		End If
	End Sub

	Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
		If btnNew.Visibility <> Visibility.Collapsed Then
			MainPagePropertys.boolNew = True
			' Sets the new-record flag before clearing the fields, then shows the save and abort
			' buttons.
			SetFields_ToNew(Me, False, UC_Anrede.Content.children(0), MTC, MainPagePropertys.DGFlexi)
			ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
		End If
	End Sub

	Public Sub DGrid_Flexi_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
		' Holding the guard True while SetFields fills the controls stops BT_TextChanged from
		' mirroring those programmatic changes. The guard is cleared at the end.
		MainPagePropertys.boolAllowChanges = True
		If Not MainPagePropertys.boolDontAllowSelectionChange Then
			If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
				' lngOldID keeps the selected ID so it can later be compared with lngActID.
				MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
				MainPagePropertys.lngOldID = MainPagePropertys.lngActID
				SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
				If Not UC_Map.boolDontMakeView Then
					UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
				End If
			End If
			' Starts TimerSetData so the heavier detail loading follows the selection change after
			' a delay.
			SetPagePrecedureTimer(TimerSetData)
		End If
		MainPagePropertys.boolAllowChanges = False
	End Sub

	Public Sub GoSetData(sender As Object, e As EventArgs)
		' Stops TimerSetData first so a running timer does not start this method again.
		If TimerSetData.IsEnabled Then TimerSetData.Stop()
		' If the salutation field has no value, "Firma / Verein / Sonstiges" is shown.
		TeBlo_Anrede.Text = cyneren.base.Functions.Nz(UC_Anrede.Content.children(0).text, "Firma / Verein / Sonstiges")
		SetAnredetyp(GetAnrede)

		' InvokeAsync queues these four refreshes on the UI dispatcher, so they run after this
		' method returns and do not block the selection change.
		Dispatcher.InvokeAsync(Sub() UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True))
		Dispatcher.InvokeAsync(Sub() SetAnsprechpartner())
		Dispatcher.InvokeAsync(Sub() CheckFavImage())
		Dispatcher.InvokeAsync(Sub() SetBTValues())
	End Sub


	'setzen der Statistiken
	Private Sub SetStatistik()

	End Sub

	'Setzen der Aufträge
	Private Sub SetAufträge()
		UC_Aufträge.SearchAuftraege(strActModul, MainPagePropertys.lngActID, MainPagePropertys.DGFlexi, Visibility.Collapsed, Visibility.Collapsed, TabControl_More, False, True)
	End Sub

	Public Function GetUCAufträge() As UC_Aufträge
		Return UC_Aufträge
	End Function

	Public Function GetUC_Flexi() As UC_Flexi
		Return UC_Flexi
	End Function

	Public Function GetUC_Map() As UC_Map
		Return UC_Map
	End Function

	Public Function GetActID() As Long
		Return MainPagePropertys.lngActID
	End Function

	Public Function GetDGFlexi() As DataGrid
		Return MainPagePropertys.DGFlexi
	End Function

	Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
		MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
	End Sub

	Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
		SetDDB_OwnNotes(DirectCast(sender, DropDownButton))

	End Sub

	''' <summary>
	''' Writes one value for each control whose type name is in lstUC and whose tag starts with
	''' "BT-", using the tag as the BT code. Unlike the first-time import, empty values are passed
	''' on too.
	''' </summary>
	Private Sub SaveBTs(lngID As Long)
		Dim VTStart As Date = CDate("01.01.1900")
		Dim VTEnde As Date = CDate("31.12.9999")
		Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
			For Each ctrl As Object In FindLogicalChildren(Of UserControl)(Me)
				If lstUC.Contains(ctrl.GetType.Name) Then
					Dim tagText As String = ctrl.tag
					If Not IsNothing(tagText) Then
						If Left(tagText, 3) = "BT-" Then
							Dim value As String = ""
							' Comboboxes supply their SelectedValue. All other controls supply the
							' Text of their first child.
							If TypeOf ctrl Is UC_Combobox Then
								value = CType(ctrl.content.children(0), ComboBox).SelectedValue
							Else
								value = ctrl.content.children(0).text
							End If
							ValidateCynerenKundeBusinessTermValue(lngID, tagText, value, lngActClientID, Now, VTStart, VTEnde, SQLConn)
						End If
					End If
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Returns True when the BT name no longer matches the name the person or organisation fields
	''' would give. Otherwise result stays at its default, False.
	''' </summary>
	Private Function CheckBTDifferences2() As Boolean
		Dim result As Boolean

		Dim lstNewName = New List(Of String)
		Dim lstToAdd = New List(Of String)

		If Not IsOrganisation(TeBlo_Anrede.Text) Then
			' Aufbau mit Vorname zu erst
			If Not String.IsNullOrWhiteSpace(UC_Vorname.Content.children(0).text) Then
				lstToAdd.Add(UC_Vorname.Content.children(0).text)
			End If
			If Not String.IsNullOrWhiteSpace(UC_NachName.Content.children(0).text) Then
				lstToAdd.Add(UC_NachName.Content.children(0).text)
			End If
			If Not String.IsNullOrWhiteSpace(UC_Adresszusatz.Content.children(0).text) Then
				lstToAdd.Add(UC_Adresszusatz.Content.children(0).text)
			End If
			If lstToAdd.Count > 0 Then
				' Non-blank parts are joined with single spaces. A first name of "X", an empty
				' last name and an address suffix of "Y" give "X Y".
				lstNewName.Add(String.Join(" ", lstToAdd))
			End If
			' lstNewName holds at most one entry, so the join gives that string, or an empty
			' string when every part is blank.
			If String.Join(Environment.NewLine, lstNewName) <> UC_BT_Name.Content.children(0).text Then
				Return True
			End If

		Else
			' For organisations, the BT name must equal the Name field exactly.
			If UC_BT_Name.Content.children(0).text <> UC_Name.Content.children(0).text Then
				Return True
			End If
		End If
		Return result
	End Function

End Class
