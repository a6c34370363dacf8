' Shows records of tblAuftragserinnerung in a grid with an edit form, and handles creating,
' copying, saving and cancelling those records. On initialization the page is wired up through
' PageLoadStartParameter; then, on one SQL connection, missing X/Y coordinates are backfilled from
' two sources and the status drop-down menu is built. Selecting a grid row sets
' MainPagePropertys.lngActID, which media, map, form fields and status display all read. Saving
' goes through SaveWithoutLockScreen, which leaves its outcome in strCheckBeforeSave for the
' caller. The flags boolNew, boolCopy and boolSaveAndNext carry the current edit mode into
' SaveData.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports dinob.Base.Auftraege
Imports dinob.Base.Colors
Imports dinob.Base.SetValues
Imports dinob.Base.SQL
''' <summary>
''' Selbsterklärend
''' </summary>
Public Class MainPage_Unfaelle : Inherits Page

    'Wichtige Deklarationen - Variablen und Controls
    Public MainPagePropertys As New clsMainPagePropertys(94) With {.lngSourceID = 26, .lngAreaID = 3, .strTableIDField = "AuftragsErinnID", .ObjPage = Me}

    ''' <summary>
    ''' Target table of SaveData; it is the same table that the coordinate backfill on page
    ''' initialization updates.
    ''' </summary>
    Private strSaveTablename As String = "tblAuftragserinnerung"
    Public boolShowDelete As Boolean = False
    Private TimerSetData As New DispatcherTimer() With {.Tag = "Start"}
    Dim strCheckBeforeSave As String = ""
    'aus der alten Zeit wahrscheinlich noch notwendig - Werden dazu benötigt, die Daten nur anzuzeigen und keine Veränderung zuzulassen
    Public boolAllowChanges As Boolean
    Public boolDontAllowSelectionChange As Boolean
    Public boolNew As Boolean
    Public boolCopy As Boolean 'für das kopieren -> neu nicht vergessen
    Public boolSaveAndNext As Boolean

    ''' <summary>
    ''' Muss als Public Variable definiert werden, damit der Messagebox der gleiche Grid wie die Page ist
    ''' (the grid the page start hands to MainPagePropertys)
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property DGFlexi As DataGrid
        Get
            ' Delegates to the grid held by MainPagePropertys, so page and message box work on one
            ' grid instance.
            Return MainPagePropertys.DGFlexi
        End Get
    End Property
#Region "MainPageFunctions"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim lstStatus As List(Of String) = Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)
            Dim lstAuftraege As List(Of String) = Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)
            ' The GPS backfill runs before the object backfill, so rows already filled from
            ' tblTeleGPS no longer have null X/Y and are skipped by the second update.
            SetGPSFromSKAuftraege(SQLConn)
            SetGPSFromMKAuftraege(SQLConn)
            FillDDBStatus(SQLConn)
        End Using
        ' Assumes the first child of the description control is a TextBox; CType throws if it is
        ' not.
        Dim TxtBox_BSchr As TextBox = CType(UC_Auftragsbeschreibung.Content.children(0), TextBox)
        TxtBox_BSchr.VerticalContentAlignment = VerticalAlignment.Top
        TxtBox_BSchr.Padding = New Thickness(5)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)
        'start comboboxen
        SetComboSource_Auftragsstatus(UC_Auftragsstatus.Content.children(0), "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, SQLConn)
        SetComboSource_Personaldaten(UC_Name.Content.children(0), "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, SQLConn, "Personal", Date.MinValue, Date.MinValue)
    End Sub
    ''' <summary>
    ''' Builds one menu item per status string returned by GetListAuftragsstatus; the items are
    ''' cleared first so that repeated calls do not duplicate entries.
    ''' </summary>
    Private Sub FillDDBStatus(SQLConn As SqlConnection)

        DirectCast(DDB, ItemsControl).Items.Clear()
        Dim lststatus = Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)

        For i As Integer = 0 To lststatus.Count - 1
            ' The full status string is kept in Tag because DDB_Click matches on its first "|"
            ' segment, while the label and the colour use only that segment too.
            Dim mnuItem As New MenuItem() With {.Tag = lststatus(i)}

            Dim spContent As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim brdStatus As New Border() With {
                .Background = cyneren.base.Colors.GetAuftragsColors(Split(lststatus(i), "|")(0), 1001001, Nothing),
                .BorderThickness = New Thickness(1),
                .BorderBrush = clsThememanager.Default_SlateGray,
                .Height = 15,
                .Width = 15,
                .CornerRadius = New CornerRadius(15)
            }
            Dim tbStatus As New TextBlock() With {
                  .Text = Split(lststatus(i), "|")(0),
                  .IsHitTestVisible = False, 'ist notwendig, da sonst der click nicht ausgelöst wird
                  .Margin = New Thickness(10, 0, 0, 0),
                  .FontWeight = FontWeights.SemiBold,
                  .FontSize = 13,
                  .TextAlignment = TextAlignment.Center,
                  .Foreground = clsThememanager.Default_SlateGray
            }
            spContent.Children.Add(brdStatus)
            spContent.Children.Add(tbStatus)

            mnuItem.Header = spContent
            ' Every item shares DDB_Click, which tells the items apart only by their Tag.
            AddHandler mnuItem.Click, New RoutedEventHandler(AddressOf DDB_Click)
            DirectCast(DDB, ItemsControl).Items.Add(mnuItem)

        Next

    End Sub

    ''' <summary>
    ''' Copies X/Y from tblTeleGPS only where the record has neither X nor Y, the GPS row has both,
    ''' and the record's Status matches a field value in group 'Auftragsstatus'; existing
    ''' coordinates are never overwritten.
    ''' </summary>
    Private Sub SetGPSFromSKAuftraege(SQLConn As SqlConnection)

        strSQL = "UPDATE tblAuftragserinnerung
        SET X = tblTeleGPS.X, Y = tblTeleGPS.Y
        FROM tblAuftragserinnerung INNER JOIN tblTeleGPS ON tblAuftragserinnerung.TeleEinsatzID = tblTeleGPS.TeleGPSID INNER JOIN tblFieldValue ON tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity
        WHERE (NOT (tblTeleGPS.X IS NULL)) AND (NOT (tblTeleGPS.Y IS NULL)) AND (tblFieldValue.[Group] = N'Auftragsstatus') AND (NOT (tblTeleGPS.TeleGPSID IS NULL)) AND (tblAuftragserinnerung.X IS NULL) AND (tblAuftragserinnerung.Y IS NULL)"
        Dim SQLCmd As New SqlCommand(strSQL, SQLConn)
        SQLCmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Fills coordinates from the linked object through tblObjectKontrolle only when both are null
    ''' and Laenge and Breite are positive; Laenge goes to Y and Breite to X, each multiplied by
    ''' 6000000, e.g. Breite 47.5 gives X = 285000000.
    ''' </summary>
    Private Sub SetGPSFromMKAuftraege(SQLConn As SqlConnection)

        strSQL = "UPDATE tblAuftragserinnerung
        SET tblAuftragserinnerung.Y = [Laenge]*6000000, tblAuftragserinnerung.X = [Breite]*6000000
        FROM tblAuftragserinnerung INNER JOIN tblObjectKontrolle ON tblAuftragserinnerung.AuftragsErinnID = tblObjectKontrolle.AuftragsErinnID INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID   
        WHERE (((tblAuftragserinnerung.Y) Is Null) AND ((tblAuftragserinnerung.X) Is Null) AND ((tblObject.Laenge)>0) AND ((tblObject.Breite)>0))"
        Dim SQLCmd As New SqlCommand(strSQL, SQLConn)
        SQLCmd.ExecuteNonQuery()
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue is the boxed Boolean; only the change to visible triggers the refresh, while
        ' hiding does nothing.
        If e.NewValue Then PageVisibleChange_ToVisible(MainPagePropertys)
    End Sub
    ''' <summary>
    ''' Runs only with no pending changes, so unsaved edits are never overwritten by the copy.
    ''' </summary>
    Public Sub CopyFlexiRow()

        'macht aus dem aktuell selektierten Datensatz einen Neuen
        'Um diese Funtion nutzen zu können muss die Tabelle (boolShowCopy = true) gesetzt sein
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            ' Fields are refilled from the still-current lngActID after switching to new mode, so
            ' the form shows the source record's values as a new entry.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)

            boolCopy = True  'sonst geht die Speicherfunktion nicht
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Visibility acts as a guard, so this is a no-op when the button is hidden, including when
        ' CopyFlexiRow calls it.
        If btnNew.Visibility <> Visibility.Collapsed Then
            boolNew = True

            SetFields_ToNew(Me, False, Nothing, MTC, DGFlexi)

            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Public Async Sub DeleteFlexiRow()
        ' Only a single selected row is accepted, since the code below works on the one ID held in
        ' lngActID.
        If UC_Flexi.GetDGMain().SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
                Dim lngID As Long = MainPagePropertys.lngActID
                If MainPagePropertys.lstMerkliste.Contains(lngID) Then
                    MainPagePropertys.lstMerkliste.Remove(lngID)
                    UC_Flexi.ReloadMerkliste()
                End If
            End If
        End If
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

#End Region

#Region "Flexi"

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' A save that throws (e.g. no connection to the server) is reported as not saved.
        Try
            Await SaveWithoutLockScreen()
        Catch ex As Exception
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End Try
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' OrElse short-circuits: the confirmation is asked only when changes are pending.
        If MainPagePropertys.lstCheckChanges.Count = 0 OrElse Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) Then
            ' Passing lngOldID, the ID stored at the last selection change, returns the view to
            ' the previously selected record.
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
            SetFields_LockVisibility(Visibility.Collapsed, Me)
        End If
    End Sub

    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Read inside SaveWithoutLockScreen to decide whether the change list is emptied or
        ' refilled.
        boolSaveAndNext = True
        Await SaveWithoutLockScreen()
        ' Also after a refused save, so that a later plain save is no save-and-next.
        boolSaveAndNext = False
        ' An empty check result means the record passed validation and was saved. On failure the
        ' form stays as it is, with the user's input.
        If Len(strCheckBeforeSave) = 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    ''' <summary>
    ''' Validates first, then saves; strCheckBeforeSave ends empty only on a successful save, which
    ''' btnSaveAndNext_Click relies on.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            ' Validation failure stops here without opening a connection; the message text is the
            ' validation result itself.
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
        Else
            Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Dim lngSavedID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, boolNew, boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
                ' Nothing saved: edit mode and the pending changes stay, and save-and-next keeps the input.
                If lngSavedID <= 0 Then
                    ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
                    ' Any non-empty value marks failure for btnSaveAndNext_Click; Exit Function
                    ' inside Using still disposes the connection.
                    strCheckBeforeSave = "save_abort"
                    boolSaveAndNext = False
                    Exit Function
                End If
                If boolSaveAndNext Then
                    ' For save-and-next the change list is refilled with the objects
                    ' SetFields_NoticeLockFields returns instead of being left empty.
                    Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                    MainPagePropertys.lstCheckChanges.Clear()
                    For i As Integer = 0 To lstLockFields.Count - 1
                        MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                    Next
                Else
                    MainPagePropertys.lstCheckChanges.Clear()
                End If
                boolNew = False
                SetFields_LockVisibility(Visibility.Collapsed, Me)
                ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            End Using
            ' Reset after a successful save as well, matching the reset on the failure path.
            boolSaveAndNext = False
        End If
    End Function

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function
    Public Function GetDGFlexi() As DataGrid
        Return DGFlexi
    End Function


#End Region

#Region "Changed"

    ''' <summary>
    ''' MainPagePropertys.boolAllowChanges is True only while this handler runs and is set back to
    ''' False on exit, even when no row is selected or the grid is reloading.
    ''' </summary>
    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True
        If Not MainPagePropertys.boolDontAllowSelectionChange Then 'Grid wird gerade neu geladen, daher keine SelectionChange nötig
            If Not IsNothing(DGFlexi.SelectedItem) Then
                ' The ID is read from the selected row by the column named in strTableIDField;
                ' lngOldID keeps it so that BtnAbort_Click can return to it.
                MainPagePropertys.lngActID = DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True) ' Zeigt die Medienansicht direkt mit den passenden Medien an
                ' The map view is rebuilt only when UC_Map does not block it through
                ' boolDontMakeView.
                If Not UC_Map.boolDontMakeView Then
                    UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, DGFlexi, "Karteninfo_")
                End If

                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
                ' Runs after SetFields, so the status display reflects the combobox text as it
                ' stands after the fields are filled.
                RefreshAuftragsStatus(UC_Auftragsstatus.Content.children(0).text)
            End If
        End If
        MainPagePropertys.boolAllowChanges = False

    End Sub
    Private Sub RefreshAuftragsStatus(Content As String)
        DDB.Content = Content
        ' Concatenating Nothing turns the Object content into a string, so unset content counts as
        ' length 0 and clears the colour.
        If Len(DDB.Content & Nothing) > 0 Then
            brdAuftragsstatus.Background = cyneren.base.Colors.GetAuftragsColors(DDB.Content, 1001001, Nothing)
        Else
            brdAuftragsstatus.Background = Nothing
        End If
    End Sub
#End Region

#Region "Lock"
    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        ' The check on the type name ignores any sender that is not a menu item; sender and its
        ' Tag are used late-bound.
        If sender.GetType().Name = "MenuItem" Then
            Dim UC_Combobox As ComboBox = UC_Auftragsstatus.Content.children(0)
            For i As Integer = 0 To UC_Combobox.Items.Count - 1
                ' Column 1 of the item's data row is compared with the status label, the first "|"
                ' segment of the menu item's Tag.
                If UC_Combobox.Items(i).row.itemarray(1) = Split(sender.tag, "|")(0) Then
                    ' WPF raises no selection change when the index is set to its current value,
                    ' so it is cleared first to force the change through.
                    If UC_Combobox.SelectedIndex = i Then UC_Combobox.SelectedIndex = -1
                    UC_Combobox.SelectedIndex = i
                    Exit For
                End If
            Next
            ' Also runs when no item matched, and then shows the combobox's current text
            ' unchanged.
            RefreshAuftragsStatus(UC_Auftragsstatus.Content.children(0).text)
        End If
    End Sub


#End Region


#Region "Help"

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's DB object ID.
        Mod_Funktionen.MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

#End Region

End Class
