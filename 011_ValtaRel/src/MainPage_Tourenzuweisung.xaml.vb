Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base
Imports MahApps.Metro.Controls

Public Class MainPage_Tourenzuweisung
    ''' <summary>
    ''' Page state shared by every handler here: the current record ID (lngActID), the ID loaded
    ''' before editing (lngOldID), the new, copy and save-and-next flags, the list of changed
    ''' controls (lstCheckChanges) and the flexi grid; strTableIDField names the key column that is
    ''' read from grid rows and passed to SetFields and SaveData.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(98) With {.lngSourceID = 29, .lngAreaID = 29, .strTableIDField = "TStreckID", .ObjPage = Me}
    ''' <summary>
    ''' SaveWithoutLockScreen writes records to this table; DeleteFlexiRow names the same table
    ''' directly in its SQL.
    ''' </summary>
    Dim strSaveTablename As String = "tblWDTourenStrecken"
    Dim TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Outcome of the last save attempt: it is empty when the save went through, and otherwise
    ''' holds the plausibility message or "save_abort"; btnSaveAndNext_Click reads it after the save
    ''' to decide whether to open the next blank record.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""
    ''' <summary>
    ''' Set from the tour combo each time a grid row is loaded.
    ''' </summary>
    Public lngActTourID As Long

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Mod_PageSettings.PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, , True, , , DDB_Help, True)

        'Set Shortkeys
        'Save Button
        Dim RCcmdSaveButton As New RoutedCommand
        ' Ctrl+S runs the same handler as the Save button; ExecutedRoutedEventArgs derives from
        ' RoutedEventArgs, so one signature serves both the button and the shortcut.
        RCcmdSaveButton.InputGestures.Add(New KeyGesture(Key.S, ModifierKeys.Control))
        Me.CommandBindings.Add(New CommandBinding(RCcmdSaveButton, AddressOf BtnSave_Click))

        'Save and Next Button
        Dim RCcmdSaveAndNextButton As New RoutedCommand
        RCcmdSaveAndNextButton.InputGestures.Add(New KeyGesture(Key.W, ModifierKeys.Control))
        Me.CommandBindings.Add(New CommandBinding(RCcmdSaveAndNextButton, AddressOf btnSaveAndNext_Click))

        'Neu Button
        Dim RCcmdNeuButton As New RoutedCommand
        RCcmdNeuButton.InputGestures.Add(New KeyGesture(Key.N, ModifierKeys.Control))
        ' Ctrl+N goes through btnNew_Click, which checks btnNew's visibility, so the shortcut does
        ' nothing while that button is collapsed.
        Me.CommandBindings.Add(New CommandBinding(RCcmdNeuButton, AddressOf btnNew_Click))

        ' strOpenArgs must hold at least three "|"-separated parts: index 0 is skipped, and parts
        ' 1 and 2 are passed on to the grid.
        If Len(MainPagePropertys.strOpenArgs) > 0 Then UC_Flexi.WorkWithOpenArgs(MainPagePropertys.DGFlexi, UC_Flexi, Split(MainPagePropertys.strOpenArgs, "|")(1), Split(MainPagePropertys.strOpenArgs, "|")(2))

        SetLoadingMainWindow(False, "Daten werden geladen...", 30)
    End Sub

	Public Sub SetPageSettings()
		LoadPageSettings(Mod_Funktionen.strActModul)
	End Sub

	Public Sub SetComboboxen(SQLConn As SqlConnection)

        Dim strSQL As String = "SELECT *
        FROM tblWDTouren
        WHERE ClientID=" & lngActClientID & "
        ORDER BY TourNr"
        ' TourID is the combo's value member, and GetTourColor and the save checks read it back
        ' through SelectedValue.
        SetComboSource(UC_TourID.Content.children(0), strSQL, "TourName|Text", "TourName", "TourID", SQLConn)

        'Tourenabschnitte
		Dim dgCombo As ComboBox = DirectCast(UC_Abschnitt.Content.children(0), ComboBox)
		SetComboSource_NKAbschnitte(UC_Abschnitt.Content.children(0), "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, SQLConn)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        If e.NewValue = False Then
            'Page is not Visible

        Else
            'Page is Visible
            Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)


        End If
    End Sub

    Sub btnNew_Click(sender As Object, e As RoutedEventArgs)

        If btnNew.Visibility <> Visibility.Collapsed Then
            ' boolNew makes SaveData insert a row, and it makes the duplicate check exclude ID 0
            ' instead of the current record.
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, UC_TourID.Content.children(0), MTC)

            ShowPageSaveButton(True, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

            ' Sorting is disabled while a record is being edited; abort and save turn it back on.
            btnTourOrder.IsEnabled = False
        End If

    End Sub

    Public Sub CopyFlexiRow()

        ' Copying is allowed only when there are no unsaved changes; otherwise the call does
        ' nothing.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)

            ' The order matters: btnNew_Click first blanks the form in new mode, then the fields
            ' are refilled from the still-current lngActID, so saving inserts a duplicate of that
            ' record, flagged with boolCopy.
            SetFields(MainPagePropertys.strTableIDField, Me, , MainPagePropertys.lngActID, , True)

            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green")
        End If

    End Sub
	Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

		' The returned Task is not awaited, so the handler returns while the save dialogs may
		' still be open.
		SaveWithoutLockScreen()
	End Sub

	Public Async Sub DeleteFlexiRow() 'Löschkommando ausführen

		Dim dgMain As DataGrid = UC_Flexi.GetDGMain()
		' Only single-row deletes are allowed. The delete uses lngActID, the ID loaded by the last
		' selection change.
		If dgMain.SelectedItems.Count > 1 Then
			Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "")
			Exit Sub
		End If

		If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "") = True Then

			Mod_Ressourcenmanager_Funktionen.strSQL = "DELETE FROM tblWDTourenStrecken
            WHERE ((tblWDTourenStrecken.TStreckID) = " & MainPagePropertys.lngActID & ")"
			ExecuteSQLString(Mod_Ressourcenmanager_Funktionen.strSQL, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 0)

			' After the row is removed the grid is rebuilt, and the open-args filter is applied
			' again, this time using the whole strOpenArgs string.
			UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True)

			If Len(MainPagePropertys.strOpenArgs) > 0 Then
				UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
			End If


			If dgMain.Items.Count > 0 Then
				' Selecting row 0 raises DGrid_Flexi_SelectionChanged, which loads that row into
				' the fields; an empty grid skips this step.
				dgMain.SelectedIndex = 0
			End If

		End If 'Sollen die Daten wirklich gelöscht werden?
	End Sub

	Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

		' boolAllowChanges is True only for the length of this handler, whether or not a row gets
		' loaded.
		MainPagePropertys.boolAllowChanges = True

		If MainPagePropertys.boolDontAllowSelectionChange Then
			'Do Nothing
		ElseIf IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = True Then
			'Do nothing
		Else

			MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
			' lngOldID keeps this record so that BtnAbort_Click can return to it after editing
			' starts.
			MainPagePropertys.lngOldID = MainPagePropertys.lngActID

			UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, , TabControl_More)

			UC_Map.ShowGeodatenWithFlexi("TStreckID", MainPagePropertys.DGFlexi, "Karteninfo_")

			SetFields(MainPagePropertys.strTableIDField, Me, , MainPagePropertys.lngActID, , True)

			' This has to run after SetFields, so that the tour combo already shows the loaded
			' record; GetTourColor reads the same combo.
			lngActTourID = UC_TourID.Content.children(0).selectedvalue
			UC_TourIDTitle.UC_EditColorBackground = GetTourColor()
		End If

		MainPagePropertys.boolAllowChanges = False

	End Sub

	''' <summary>
	''' Resolves the table and column named by UC_EditColorColumnID through tblSQLBuColumn and
	''' tblSQLBuTable, then reads that column for the selected tour and converts the value to a
	''' brush; when a query returns several rows, the last one read wins.
	''' </summary>
	Public Function GetTourColor() As SolidColorBrush
		Dim objBrush As SolidColorBrush = Nothing
		Dim lngTourID As Long = DirectCast(UC_TourID.Content.children(0), ComboBox).SelectedValue
		' An empty selection converts to 0, so no tour gives Nothing rather than a colour.
		If lngTourID = 0 Then Return Nothing

		Dim strTablename As String = ""
		Dim strColumnname As String = ""
		Dim strSQL As String
		'get Tablename
		strSQL = "SELECT tblSQLBuTable.Tablename
        FROM tblSQLBuColumn INNER JOIN tblSQLBuTable ON tblSQLBUColumn.BuTableID = tblSQLBuTable.BuTableID
        WHERE (((tblSQLBuColumn.BuColumnID)=@BuColumnID))"
		Using SQLConnProgram2 As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
			Using SQLCommProgram2 As New SqlCommand(strSQL, SQLConnProgram2)
				SQLCommProgram2.Parameters.AddWithValue("@BuColumnID", UC_TourIDTitle.UC_EditColorColumnID)
				Using SRProgram2 As SqlDataReader = SQLCommProgram2.ExecuteReader()
					While SRProgram2.Read
						strTablename = SRProgram2("Tablename")
					End While
				End Using
			End Using
		End Using 'SQL-Verbindung schließen

		'get Columnname
		strSQL = "SELECT tblSQLBuColumn.ColumnName
        FROM tblSQLBuColumn
        WHERE (((tblSQLBuColumn.BuColumnID)=@BuColumnID))"
		Using SQLConnProgram As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
			Using SQLCommProgram As New SqlCommand(strSQL, SQLConnProgram)
				SQLCommProgram.Parameters.AddWithValue("@BuColumnID", UC_TourIDTitle.UC_EditColorColumnID)
				Using SRProgram As SqlDataReader = SQLCommProgram.ExecuteReader()
					While SRProgram.Read
						strColumnname = SRProgram("ColumnName")
					End While
				End Using
			End Using
		End Using 'SQL-Verbindung schliessen

		' The names are quoted in brackets, and each "]" is doubled so a name cannot close the
		' bracket early; the Long TourID is concatenated as a number.
		strSQL = "SELECT [" & Replace(strColumnname, "]", "]]") & "] FROM [" & Replace(strTablename, "]", "]]") & "]
        WHERE ([TourID] = " & lngTourID & ")"

		Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
			Using SQLComm As New SqlCommand(strSQL, SQLConn)
				SQLComm.Parameters.AddWithValue("@BuColumnID", UC_TourIDTitle.UC_EditColorColumnID)
				Using SR = SQLComm.ExecuteReader
					While SR.Read
						' The default is set before the conversion is tried, so an empty or
						' unconvertible value still gives WhiteSmoke, and "#FF0000" or "Red" gives
						' red; if no row matches, the result stays Nothing.
						objBrush = clsThememanager.Default_WhiteSmoke
						Try
							If Len(SR.GetValue(0) & vbNullString) > 0 Then objBrush = (New System.Windows.Media.BrushConverter).ConvertFromString(SR.GetValue(0))
						Catch ex As Exception

						End Try
					End While
				End Using
			End Using
		End Using 'SQL-Verbindung schließen

		Return objBrush

	End Function

	Public Function GetUC_Flexi() As UC_Flexi
		Return UC_Flexi
	End Function

	Public Function GetUC_Map() As UC_Map
		Return UC_Map
	End Function

	Public Function GetDGFlexi() As DataGrid
		Return MainPagePropertys.DGFlexi
	End Function

	Public Sub RefreshPage() 'Es wurde eine Datei per Drop angehangen

	End Sub

	Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
		MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
	End Sub

	Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
		SetDDB_OwnNotes(sender)
	End Sub

	Private Sub btnEditColor_Click(sender As Object, e As RoutedEventArgs)
        Dim ColorDialog As New Forms.ColorDialog
		If ColorDialog.ShowDialog Then
			' Choosing black leaves the background unchanged, and FromRgb drops the alpha channel,
			' so the brush is always opaque; sender is late-bound and must expose a Content that
			' has a Background.
			If ColorDialog.Color.Name <> "Black" Then
				sender.content.Background = New SolidColorBrush(Windows.Media.Color.FromRgb(ColorDialog.Color.R, ColorDialog.Color.G, ColorDialog.Color.B))
			End If
		End If
	End Sub

    Private Sub btnTourOrder_Click(sender As Object, e As RoutedEventArgs)

        ' Opens the sort sub page (SubPage_Ressourcenmanager_Tourenzuweisung) through the lock
        ' screen.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Tourenzuweisung/SubPage_Tourenzuweisung_Sort.xaml", True)

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
		' Confirmation is asked only when there are unsaved changes; refusing keeps the edit open.
		If MainPagePropertys.lstCheckChanges.Count > 0 Then

			If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "") = False Then
				Exit Sub
			End If
		End If

		' lngOldID is passed here, the record that was loaded before editing began.
		ShowPageSaveButton(False, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
		btnTourOrder.IsEnabled = True
		SetFields_LockVisibility(Visibility.Collapsed, Me)

	End Sub

	Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
		Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "")
	End Sub
	Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' The flag is set before the save so that SaveWithoutLockScreen refills lstCheckChanges
        ' from the locked fields instead of clearing it.
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        ' Also after a refused save, so that a later plain save is no save-and-next.
        MainPagePropertys.boolSaveAndNext = False

		' Any non-empty value ("save_abort" or a plausibility message) means the save was refused,
		' so no new record is opened.
		If Len(strCheckBeforeSave) <= 0 Then
			SetFields_ToNew(Me, True, UC_TourID.Content.children(0), MTC)
			ShowPageSaveButton(True, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

			btnTourOrder.IsEnabled = False
		End If

    End Sub

    ''' <summary>
    ''' Steps in order: the general plausibility check, a duplicate check when Sorting or Abschnitt
    ''' changed, automatic Sorting numbering, the Menge/Einheit rule, SaveData, and finally
    ''' resetting the page state; each refusal leaves the form in edit mode.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task

        strCheckBeforeSave = CheckBeforeSave(Me) '<------- enthält die Plausibilitätsprüfung ------->
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "")
            GoTo abort
        Else
            Dim strSQL As String
            Dim lngRueckgabe As Long
            Dim Fieldfound As Boolean = False
            For i = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                ' Three parents up from a changed control sits a StackPanel whose first child is
                ' the field's title, and its UC_ColumnID identifies the field.
                Dim UCTitle = DirectCast(DirectCast(MainPagePropertys.lstCheckChanges.Item(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle)
                ' IDs are compared as strings; only the two cases labelled Sorting and Abschnitt
                ' trigger the duplicate check.
                Select Case UCTitle.UC_ColumnID
                    Case "-1308071238" 'Sorting
                        Fieldfound = True
                        Exit For
                    Case "345315901" 'Abschnitt
                        Fieldfound = True
                        Exit For
                End Select
            Next

            Using SQLConnProgram As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                If Fieldfound = True Then

                    ' A conflict is another row of the same tour with the same Abschnitt text; for
                    ' example, if row 12 of tour 5 holds "A1", re-saving row 12 passes, but a new
                    ' "A1" row on tour 5 is refused.
                    strSQL = "SELECT tblWDTourenStrecken.TStreckID
                FROM tblWDTourenStrecken
                WHERE (((tblWDTourenStrecken.Abschnitt)=@Abschnitt) AND ((tblWDTourenStrecken.TourID)=@TourID) AND ((tblWDTourenStrecken.TStreckID)<>@TStreckID))"

                    Using SQLCommProgram As New SqlCommand(strSQL, SQLConnProgram)
                        SQLCommProgram.Parameters.AddWithValue("@Abschnitt", Me.UC_Abschnitt.Content.children(0).text)
                        SQLCommProgram.Parameters.AddWithValue("@TourID", Me.UC_TourID.Content.children(0).selectedvalue)
                        SQLCommProgram.Parameters.AddWithValue("@TStreckID", If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID))
                        Using SRProgram As SqlDataReader = SQLCommProgram.ExecuteReader()
                            If SRProgram.HasRows = True Then
                                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Doppelter Wert entdeckt!", "Ok", "", "", "")
                                ' "save_abort" makes the caller skip opening a new record; the
                                ' changes and the edit mode stay as they are.
                                strCheckBeforeSave = "save_abort"
                                Exit Function
                            End If
                        End Using
                    End Using

                End If

                ' Neue laufende Nummer der Reihenfolge ermitteln:
                If Len(Me.UC_Sorting.Content.children(0).text & vbNullString) = 0 Then
                    Dim lngLastNumber As Long
                    strSQL = "SELECT Max(tblWDTourenStrecken.Sorting) AS MaxvonSorting
                FROM tblWDTourenStrecken
                GROUP BY tblWDTourenStrecken.TourID
                HAVING (((tblWDTourenStrecken.TourID)=@TourID))"
                    Using SQLCommProgram As New SqlCommand(strSQL, SQLConnProgram)
                        SQLCommProgram.Parameters.AddWithValue("@TourID", Me.UC_TourID.Content.children(0).selectedvalue)
                        Using SRProgram As SqlDataReader = SQLCommProgram.ExecuteReader()
                            While SRProgram.Read()
                                lngLastNumber = Nz(SRProgram.GetValue(0), 0) + 1
                            End While
                        End Using
                        ' A tour with no rows returns nothing under the HAVING filter, so the
                        ' number stays 0 and becomes 1; all-NULL values go through Nz and also
                        ' give 1.
                        If lngLastNumber = 0 Then lngLastNumber = 1
                        Me.UC_Sorting.Content.children(0).text = lngLastNumber
                    End Using
                End If

                ' This check runs after Sorting may already have been written into the form, so a
                ' refusal here keeps that number.
                If Len(Me.UC_Menge.Content.children(0).text & vbNullString) > 0 _
                        AndAlso Len(Me.UC_Einheit.Content.children(0).text & vbNullString) = 0 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Bitte tragen Sie einen Wert in das Feld 'Einheit' ein.", "Ok", "", "", "")
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                End If

                '<------- Bei Klick wird überprüft ob in den 'must-Feldern' ein Wert steht, wenn nicht wird das try abgebrochen ------->
                lngRueckgabe = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges,
                                   strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConnProgram, True)

            End Using


            If MainPagePropertys.boolSaveAndNext = True Then
                ' With save-and-next, entries for the locked fields are copied back into the
                ' cleared list so that their values carry into the next new record; otherwise
                ' every change is discarded.
                Dim lstTempCheckList = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For i = 0 To lstTempCheckList.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstTempCheckList(i))
                Next i
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            MainPagePropertys.boolNew = False
            SetFields_LockVisibility(Visibility.Collapsed, Me)
            ShowPageSaveButton(False, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

            btnTourOrder.IsEnabled = True

            ' The status line reports the SaveData result, while the form leaves edit mode either
            ' way.
            If lngRueckgabe > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green")
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2)
            End If

            MainPagePropertys.boolSaveAndNext = False

        End If

' Reached only after the first plausibility message, when strCheckBeforeSave is non-empty.
abort:
    End Function

End Class
