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

	' Klick auf Speichern: the booking shown goes into tblfreieLagerausgabe in the columns FillFields and the grid's
	' temp table read (the resource in the column of its type), as a new row after "Neu" (SubPage_Ressourcenmanager_Neu
	' hands it over through FillPageWithNew), else over the selected one; the grid is then built again and shows it.
	Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
		Dim strRessource As String = Nz(cb_Ressource.Content.children(0).SelectedValue, cb_Ressource.Content.children(0).Text)
		Dim strTyp As String = GetstrType()
		' An article is offered as "Artikel (Einheit | EPreis €)"; its own column holds the name.
		If strTyp = "A" AndAlso InStr(strRessource, " (") > 0 Then strRessource = Left(strRessource, InStr(strRessource, " (") - 1)
		Dim Wert = Function(o As Object) If(o Is Nothing OrElse CStr(o) = "", DBNull.Value, o)
		' Quantity and price go as numbers, read in the user's number format as the page reads the quantity.
		Dim Zahl = Function(s As String) If(s = "", DBNull.Value, CObj(Convert.ToDouble(s)))
		' The booking takes its order's Kostenträger and Kostenstelle (GetAuftrDetails), none without an order.
		If IsDBNull(Wert(cb_Auftrag.Content.children(0).SelectedValue)) Then strKostenträgerID = "" : strKostenstelleID = "" Else GetAuftrDetails(cb_Auftrag.Content.children(0).SelectedValue)
		If boolFromNew Then
			strSQL = "INSERT INTO dbo.tblfreieLagerausgabe (ClientID, [Year], Datum, Material, Kennzeichen, Artikel, Menge, Einheit, EPreis, Herausgeber, Empfänger, AuftragserinnID, VerwHausID, VerwKostenstID, SollZurück, geplRückgabeTermin, geplRückgabeDatum, Rückgabe, [User], [Timestamp])" &
				" VALUES (@ClientID, @Year, @Datum, @Material, @Kennzeichen, @Artikel, @Menge, @Einheit, @EPreis, @Herausgeber, @Empfaenger, @Auftrag, @VerwHausID, @VerwKostenstID, @SollZurueck, @geplRueckgabe, @geplRueckgabeDatum, @Rueckgabe, @User, GETDATE()); SELECT SCOPE_IDENTITY()"
		Else
			strSQL = "UPDATE dbo.tblfreieLagerausgabe SET [Year] = @Year, Datum = @Datum, Material = @Material, Kennzeichen = @Kennzeichen, Artikel = @Artikel, Menge = @Menge, Einheit = @Einheit, EPreis = @EPreis," &
				" Herausgeber = @Herausgeber, Empfänger = @Empfaenger, AuftragserinnID = @Auftrag, VerwHausID = @VerwHausID, VerwKostenstID = @VerwKostenstID, SollZurück = @SollZurueck, geplRückgabeTermin = @geplRueckgabe, geplRückgabeDatum = @geplRueckgabeDatum, Rückgabe = @Rueckgabe," &
				" [User] = @User, [Timestamp] = GETDATE() WHERE FreieLagerID = @FreieLagerID; SELECT @FreieLagerID"
		End If
		Using sqlConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
			sqlCmd As New SqlClient.SqlCommand(strSQL, sqlConn)
			With sqlCmd.Parameters
				.AddWithValue("@ClientID", lngActClientID)
				.AddWithValue("@Year", intYear)
				.AddWithValue("@Datum", Wert(UC_Date.Content.children(0).SelectedDate))
				.AddWithValue("@Material", If(strTyp = "M", Wert(strRessource), DBNull.Value))
				.AddWithValue("@Kennzeichen", If(strTyp = "F", Wert(strRessource), DBNull.Value))
				.AddWithValue("@Artikel", If(strTyp = "A", Wert(strRessource), DBNull.Value))
				.AddWithValue("@Menge", Zahl(tb_Menge.Content.children(0).Text))
				.AddWithValue("@Einheit", Wert(tb_Einheit.Content.children(0).Text))
				.AddWithValue("@EPreis", Zahl(tb_EPreis.Content.children(0).Text))
				.AddWithValue("@Herausgeber", Wert(cb_Herausgeber.Content.children(0).SelectedValue))
				.AddWithValue("@Empfaenger", Wert(cb_Empfänger.Content.children(0).SelectedValue))
				.AddWithValue("@Auftrag", Wert(cb_Auftrag.Content.children(0).SelectedValue))
				.AddWithValue("@VerwHausID", Wert(strKostenträgerID))
				.AddWithValue("@VerwKostenstID", Wert(strKostenstelleID))
				.AddWithValue("@SollZurueck", check_SollZurück.IsChecked = True)
				.AddWithValue("@geplRueckgabe", Wert(tb_geplRückgabe.Content.children(0).Text))
				.AddWithValue("@geplRueckgabeDatum", Wert(tb_geplRückgabeDatum.Content.children(0).SelectedDate))
				.AddWithValue("@Rueckgabe", Wert(cb_RückgabeAm.Content.children(0).SelectedDate))
				.AddWithValue("@User", strActUsername)
				.AddWithValue("@FreieLagerID", Wert(strFreieLagerID))
			End With
			strFreieLagerID = CStr(CLng(sqlCmd.ExecuteScalar()))
		End Using
		boolFromNew = False
		FillTempTable()
		UC_Flexi.ReloadTable()
		ClearFields()
		DGFlexi.IsEnabled = True
		SetFocusOnID()
		ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
	End Sub

	' The search box's text is searched as soon as the box is there (PageLoadStartParameter hands the box to the
	' search of the page's fields; a text it already holds is searched now).
	Private Sub UC_Search_Loaded(sender As Object, e As RoutedEventArgs)
		MarkSearchFields(UC_Search.Content.children(0), Me)
	End Sub

End Class
