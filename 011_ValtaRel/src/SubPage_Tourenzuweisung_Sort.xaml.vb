Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.ComponentModel
Imports System.Timers
Imports cyneren.base
Imports Newtonsoft.Json
Imports DotSpatial
Imports System.Windows
Imports System.Windows.Controls

Public Class SubPage_Ressourcenmanager_Tourenzuweisung

	''' <summary>
	''' Uses the same source, area and key column (TStreckID) as MainPage_Tourenzuweisung;
	''' lngDBObjectID is passed to BuildGrid.
	''' </summary>
	Public SubPagePropertys As New clsMainPagePropertys(98) With {.lngSourceID = 29, .lngAreaID = 29, .strTableIDField = "TStreckID", .ObjPage = Me}
    Private EditTables As List(Of Long)
    Private strActGeometry, strHintID As String
    Private strSQL, strFilter As String
    ''' <summary>
    ''' Search box filters are built from the columns of this table.
    ''' </summary>
    Private dbCodeTable As New DataTable
    Private dbMainTable As New DataTable
    ''' <summary>
    ''' Section ID taken from the UC_Abschnitte combo; ShowNoticeFlexi filters grid rows by
    ''' RechNKAbschnittID with it.
    ''' </summary>
    Public lngNKAbschnittID As Long

    Private Sub SubPage_Ressourcenmanager_Tourenzuweisung_Loaded(sender As Object, e As RoutedEventArgs)
        ' lngActClientID already holds the client chosen at start (MainWindow sets it).
		GetAndShowTourplanning()
	End Sub

	Private Sub SetComboboxen(SQLConn As SqlConnection)
		Dim strSQL As String
		'Filter Auftraggeber
		strSQL = "SELECT * FROM tblWDTouren WHERE tblWDTouren.ClientID =" & lngActClientID & " ORDER BY tblWDTouren.TourNr ASC"
		SetComboSource(UC_TourFilter.Content.children(0), strSQL, "Tourname|Text", "Tourname", "TourID", SQLConn)

		'Tourenabschnitte
		Dim dgCombo As ComboBox = DirectCast(UC_Abschnitte.Content.children(0), ComboBox)
		SetComboSource_NKAbschnitte(UC_Abschnitte.Content.children(0), "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, SQLConn)

		' A positive Tag on the title preselects that section ID; otherwise the first entry is
		' chosen.
		If Me.txtPageTitle.Tag > 0 Then
			UC_Abschnitte.Content.children(0).selectedvalue = CLng(Me.txtPageTitle.Tag)
		Else
			UC_Abschnitte.Content.children(0).selectedindex = 0
		End If
		lngNKAbschnittID = UC_Abschnitte.Content.children(0).selectedvalue




		strSQL = "SELECT * FROM [tbl NK Abschnitte] WHERE [tbl NK Abschnitte].NKAbschnittID =" & lngNKAbschnittID
		Using SQLComm As New SqlCommand(strSQL, SQLConn)
			Using SR = SQLComm.ExecuteReader
				While SR.Read


				End While
			End Using
		End Using

	End Sub

	Private Sub LoadCodeTables(SQLConn As SqlConnection)

	End Sub

	Private Sub txtSearchBox_TextChanged(sender As Object, e As TextChangedEventArgs)
		' Each non-DateTime column adds "[col] LIKE '%text%' OR "; the trailing "OR " is then cut,
		' so with columns Beginn and Ende and the text "12" the result is "[Beginn] LIKE '%12%' OR
		' [Ende] LIKE '%12%' ".
		strFilter = ""
		If Len(UC_Search.Content.children(0).Text & vbNullString) > 0 Then

			For i = 0 To dbMainTable.Columns.Count - 1
				If Not dbMainTable.Columns.Item(i).DataType.Name = "DateTime" Then
					strFilter = strFilter & "[" & dbMainTable.Columns.Item(i).ColumnName & "] LIKE '%" & UC_Search.Content.children(0).Text & "%' OR "
				ElseIf Not IsNothing(UC_Search.Content.children(0).Text & vbNullString) Then
				End If
			Next
			strFilter = Mid(strFilter, 1, Len(strFilter) - 3)

		End If
		' The predicate is assigned again on every keystroke, which makes the view re-evaluate all
		' items; an empty search leaves strFilter empty, so every row is shown.
		UC_Flexi.GetDGMain().Items.Filter = New Predicate(Of Object)(AddressOf FilterClient)
	End Sub

	Private Function FilterClient(item As Object) As Boolean

		' "New Filter" hides every row and an empty filter shows every row; otherwise a row is
		' kept only if the RowFilter's Select over the whole table contains it.
		If strFilter = "New Filter" Then
			Return False
		Else
			If Len(strFilter) > 0 Then
				Dim myFilter_DataView As DataView = DirectCast(item, DataRowView).DataView
				Dim myFilter_Row As DataRowView = DirectCast(item, DataRowView)
				Dim myFilter_Row_DataItem As DataRow = myFilter_Row.Row
				myFilter_DataView.RowFilter = strFilter
				Dim myFilter_DataRow_List() As DataRow = myFilter_DataView.Table.Select(myFilter_DataView.RowFilter)
				If myFilter_DataRow_List.Contains(myFilter_Row_DataItem) Then
					Return True
				Else
					Return False
				End If
			End If 'If Len(strFilter) > 0 Then
		End If

		Return True

	End Function

	Private Sub ShowSelectedData()

	End Sub


	Private Sub GetAndShowTourplanning()
		Dim dgCombo As ComboBox = DirectCast(UC_Abschnitte.Content.children(0), ComboBox)

		' No selection or a value of 0 leaves the grid as it is.
		If IsNothing(dgCombo.SelectedValue) = True Then Exit Sub
		If dgCombo.SelectedValue = 0 Then Exit Sub

		lngNKAbschnittID = dgCombo.SelectedValue

		'Tourverplanung anzeigen
		ShowNoticeFlexi(dgCombo.SelectedValue)

	End Sub


	''' <summary>
	''' The TourID parameter is not read; both WHERE conditions come from the combo and
	''' lngNKAbschnittID.
	''' </summary>
	Private Sub ShowNoticeFlexi(TourID As Long)
		Dim dgCombo As ComboBox = DirectCast(UC_Abschnitte.Content.children(0), ComboBox)
		If dgCombo.SelectedValue = Nothing Then Exit Sub

		'Flexi Grid Stammdaten einstellen
		UC_Flexi.BuildGrid("Ressourcenmanager_Tourenzuweisung", 29, SubPagePropertys.lngDBObjectID)
		' Removing before adding keeps exactly one subscription, however often the grid is
		' rebuilt; removing a handler that is not attached does nothing.
		RemoveHandler UC_Flexi.GetDGMain().SelectionChanged, AddressOf UC_Flexi_SelectionChanged
		AddHandler UC_Flexi.GetDGMain().SelectionChanged, AddressOf UC_Flexi_SelectionChanged


		' The LEFT JOIN keeps route rows that have no matching tblNK_Haltung row, showing their
		' pipe columns empty; rows come in Sorting order.
		strSQL = "SELECT tblWDTourenStrecken_View.Abschnitt AS Leitung, tblWDTourenStrecken_View.Beginn, tblWDTourenStrecken_View.Ende, tblNK_Haltung.Durchm, tblNK_Haltung.Ansicht, tblNK_Haltung.HoeheG1, tblNK_Haltung.HoeheG2, tblNK_Haltung.Hoehe3, tblNK_Haltung.HoeheG4, tblWDTourenStrecken_View.TStreckID,tblWDTourenStrecken_View.RechNKAbschnittID,tblNK_Haltung.LHZO1, tblNK_Haltung.LHZO2, tblNK_Haltung.LHZO3, tblNK_Haltung.LHZO4, tblNK_Haltung.LHZO5, tblNK_Haltung.LHZO6, tblNK_Haltung.LHZO7, tblNK_Haltung.LHZO8, tblNK_Haltung.LHZO9, tblNK_Haltung.LHZO10
                FROM tblWDTourenStrecken_View LEFT JOIN tblNK_Haltung ON (tblWDTourenStrecken_View.HaltungsID = tblNK_Haltung.HaltungID) AND (tblWDTourenStrecken_View.RechNKAbschnittID = tblNK_Haltung.NKAbschnittID)
                WHERE (((tblWDTourenStrecken_View.TourID)='" & dgCombo.SelectedValue & "') AND ((tblWDTourenStrecken_View.RechNKAbschnittID)='" & lngNKAbschnittID & "'))
                ORDER BY tblWDTourenStrecken_View.Sorting"

        UC_Flexi.BuildSpecialGrid(strActModul, lngActSourceID, strSQL)

    End Sub


    Private Sub btnAutoFill_Click()

        Dim strSQL As String
        Dim lngMaxSort, lngSetSort As Long
        Dim strAbschnitt As String = ""
        Dim dgCombo As ComboBox = DirectCast(UC_Abschnitte.Content.children(0), ComboBox)

        If Not IsNothing(dgCombo.SelectedValue) OrElse Not dgCombo.SelectedValue = 0 Then

            'Eingabemaske für die Sortierungsnummer
            Using SQLConnMain As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                ' Walks the tour's route rows in Sorting order and hands each positive TStreckID
                ' to SaveData, giving each call its own new connection.
                strSQL = "SELECT tblWDTourenStrecken.TStreckID
                    FROM tblWDTourenStrecken
                    WHERE (((tblWDTourenStrecken.TourID)=" & dgCombo.SelectedValue & ")) 
                    ORDER BY tblWDTourenStrecken.Sorting ASC"

                Using SQLCommMain As New SqlCommand(strSQL, SQLConnMain)
                    Using SRMain As SqlDataReader = SQLCommMain.ExecuteReader()
                        While SRMain.Read

                            'ID des gefundenen Datensatzes ermitteln:
                            Dim lngStreckID As Long = SRMain.GetValue(0) & vbNullString

                            If lngStreckID > 0 Then

                                Mod_Save.SaveData("tblWDTourenStrecken", "TStreckID", lngStreckID, False, False, SubPagePropertys.lngAreaID, Nothing, strActModul, lngActSourceID, lngActDBObjectID, False, Me.IsVisible, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword), False)

                            End If 'parameterkontrolle

                        End While 'datensatz einlesen
                    End Using 'Sortierfeld aus tourentabelle auslesen
                End Using 'neuen sortierungswert einsetzen
            End Using 'sortierwert ermitteln SQL close

        End If

    End Sub


    Private Sub SetNK_Haltung()
        Dim SqlConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

    End Sub

    ''' <summary>
    ''' Changing the section reloads the grid.
    ''' </summary>
    Private Sub cmbAbschnitte_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        GetAndShowTourplanning()
    End Sub

    Private Sub btnClosePage_Click(sender As Object, e As RoutedEventArgs)
        ' The grid is disposed before the lock screen is switched back to the page this one was
        ' navigated from.
        UC_Flexi.Dispose()
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

    End Sub

    Private Sub UC_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If IsNothing(UC_Flexi.GetDGMain().SelectedItem) = True Then
            'Do nothing
        Else

		End If
    End Sub

	Private Sub btnTourEdit_Click(sender As Object, e As RoutedEventArgs)
		SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Tourenzuweisung/MainPage_Tourenzuweisung.xaml")
	End Sub


End Class
