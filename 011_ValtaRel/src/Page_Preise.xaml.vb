' Backs a price page. On initialization it applies field settings and fills combo boxes over a
' short-lived SQL connection. Saving writes the record through a shared save routine, using the
' state held for the current page in the global page dictionary, which is keyed by the active
' object ID, and then reports the result. Another handler asks for a new price and checks that the
' input is numeric and above zero.
Imports System.Data.SqlClient
Imports cyneren.base.SQL
Imports MahApps.Metro.Controls.Dialogs

Class Page_Preise
    ''' <summary>
    ''' Handed to the field-settings call during initialization; no other code on this page reads
    ''' it.
    ''' </summary>
    Dim lstPflichtfelder As New List(Of Object)

    ''' <summary>
    ''' Modul Settings
    ''' </summary>
    ''' <remarks></remarks>
    Dim strModulname As String = "Material"
    ''' <summary>
    ''' Target table and key column that btnSave_Click passes to SaveData.
    ''' </summary>
    Dim strTablename As String = "tblMaterial"
    Dim strTableIDField As String = "TBID" 'Primary Key Field

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The connection lives only for this Using block, so any setup that needs it must finish
        ' before the block ends.
        Using SQLConnection1 = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me) 'Feldeigenschaften setzen
            SetComboboxen(SQLConnection1)
        End Using
    End Sub

    ''' <summary>
    ''' Receives the open connection from Page_Initialized, which disposes it right after this call,
    ''' so it must not be kept.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub


    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The loading overlay is shown before the connection opens and hidden only after the Using
        ' block ends, so it covers the whole save for both outcomes.
        ShowLoading_Page(True, brdLoading)
        Using SQLConnection1 = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Daten Speichern
            Dim lngReturnID = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConnection1, True) 'TBID-Wert dieses IDs wird zurückgegeben
            ' Only a returned ID above zero counts as saved. Zero or less reports failure. The change list
            ' and the new flag are reset after a successful save, so saving again is not treated as a new
            ' record.
            If lngReturnID > 0 Then
                DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
                DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
                ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If

        End Using
        ' Runs after the connection is disposed, whether or not the save succeeded.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        ShowLoading_Page(False, brdLoading)

    End Sub

    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        ' Passes another page's path with True, while the save and abort handlers pass the current
        ' source with False.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Gueltigkeiten.xaml", True)

    End Sub

    Private Async Sub Button_Click_1(sender As Object, e As RoutedEventArgs)

        Dim Setting As New LoginDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = 0,
            .NegativeButtonVisibility = True
            }

        Dim strNewPrice = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowInputAsync(MainWindow_Global, "Neuen Preis hinzufügen", "Bitte tragen Sie hier den neuen €-Preis ein.", Setting)
        Select Case strNewPrice
            ' A cancelled dialog returns Nothing, so no checks run.
            Case Nothing

            Case Else
                ' The numeric check runs first, so the comparison with zero only converts numeric
                ' text. For example, "abc" stops here, "0" passes here but fails the next test,
                ' and "5" passes both.
                If Not IsNumeric(strNewPrice) Then
                    Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat", "Ok", "", "", "", 0)
                    Exit Sub
                ElseIf strNewPrice <= 0 Then
                    Await ShowMessageBox(CurrentWindow, "Fehler", "Der Wert muss > 0 sein.", "Ok", "", "", "", 0)
                    Exit Sub
                End If
        End Select

    End Sub
End Class
