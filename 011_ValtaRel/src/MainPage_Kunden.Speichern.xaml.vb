' Saves the customer page and opens the contact-person subpage. For new records with e-invoicing,
' SaveWithoutLockScreen first fills the billing name. It then validates the fields and asks the
' user about e-invoice differences, mass changes and duplicates. Next it builds the display name
' and writes either one new record or every selected grid row, storing the BTs for each saved ID.
' Finally it resets change tracking and lock fields and rebuilds the grid. The shared field
' strCheckBeforeSave holds either the validation text or "save_abort", so callers can tell why a
' save stopped.
Imports System.Data.SqlClient
Imports Saxon.Api
Imports Newtonsoft.Json
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainPage_Kunden
    Inherits Page

#Region "Save"

    ''' <summary>
    ''' Returns the ID of the last record written, or 0. Every early Exit Function returns the
    ''' default 0 of Long.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of long)
        ' Runs only for new records with e-invoicing, and before CheckBeforeSave, so the check
        ' sees the filled UC_BT_Name. For persons, first name, last name and address addition are
        ' joined by spaces into one line, e.g. "Anna", "Schmidt", "c/o X" gives "Anna Schmidt c/o
        ' X".
        If UseERechnung AndAlso MainPagePropertys.boolNew Then
            Dim bts As New List(Of String)
            Dim nameFields As New List(Of String)
            If Not IsOrganisation(TeBlo_Anrede.Text) Then
                If Not String.IsNullOrWhiteSpace(UC_Vorname.Content.children(0).text) Then nameFields.Add(UC_Vorname.Content.children(0).text)
                If Not String.IsNullOrWhiteSpace(UC_NachName.Content.children(0).text) Then nameFields.Add(UC_NachName.Content.children(0).text)
                If Not String.IsNullOrWhiteSpace(UC_Adresszusatz.Content.children(0).text) Then nameFields.Add(UC_Adresszusatz.Content.children(0).text)
                If nameFields.Count > 0 Then
                    bts.Add(String.Join(" ", nameFields))
                End If
                ' If all three fields are blank, bts is empty and UC_BT_Name is set to an empty
                ' string.
                UC_BT_Name.Content.children(0).text = String.Join(Environment.NewLine, bts)
            Else
                ' For organisations, UC_BT_Name is copied from UC_Name only when UC_Name is not
                ' blank; otherwise the old value stays.
                If Not String.IsNullOrWhiteSpace(UC_Name.Content.children(0).text) Then
                    UC_BT_Name.Content.children(0).text = UC_Name.Content.children(0).text
                End If
            End If
        End If

        'Pflichtfelder überprüfen
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        'bei Plausibilitätsfehler raus
        If Len(strCheckBeforeSave) > 0 Then Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0) : Exit Function

        'Abweichungen in Rechnungsdaten gefunden => rücksprache
        If UseERechnung AndAlso CheckBTDifferences() Then
            Dim sMBRes = Await ShowMessageBox(CurrentWindow, "Abweichungen", "Es wurden Abweichungen in den E-Rechnungsdaten festgestellt." & vbNewLine & "Soll dennoch gespeichert werden?", "Ja", "Nein", "", "", 0)
            ' Answering "Nein" marks the attempt as aborted. The loading overlay is not shown yet,
            ' so nothing needs hiding.
            If Not sMBRes Then strCheckBeforeSave = "save_abort" : Exit Function
        End If

        'Massenänderung?
        If Not MainPagePropertys.boolNew Then If Not CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) Then strCheckBeforeSave = "save_abort" : Exit Function

        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)

        ' UC_Name is built differently from the billing name: the address addition goes on its own
        ' line, e.g. "Anna Schmidt" newline "c/o X". If all fields are blank, UC_Name becomes
        ' empty.
        If Not IsOrganisation(TeBlo_Anrede.Text) Then
            Dim bts As New List(Of String)
            Dim nameFields As New List(Of String)
            If Not String.IsNullOrWhiteSpace(UC_Vorname.Content.children(0).text) Then nameFields.Add(UC_Vorname.Content.children(0).text)
            If Not String.IsNullOrWhiteSpace(UC_NachName.Content.children(0).text) Then nameFields.Add(UC_NachName.Content.children(0).text)
            If nameFields.Count > 0 Then bts.Add(String.Join(" ", nameFields))
            If Not String.IsNullOrWhiteSpace(UC_Adresszusatz.Content.children(0).text) Then bts.Add(UC_Adresszusatz.Content.children(0).text)
            UC_Name.Content.children(0).text = String.Join(Environment.NewLine, bts)
        End If

        ' For organisations, the personal fields are cleared before the save calls below.
        If IsOrganisation(TeBlo_Anrede.Text) Then
            UC_Anrede.Content.children(0).text = ""
            UC_Vorname.Content.children(0).text = ""
            UC_NachName.Content.children(0).text = ""
        End If

        If CheckDublette() Then
            Dim sMBRes = Await ShowMessageBox(CurrentWindow, "Dublette erkannt", "Es existiert bereits ein Kunde mit denselben Werten" & vbNewLine & "Soll dennoch gespeichert werden?", "Ja", "Nein", "", "", 0)
            ' An abort here must also hide the overlay shown above, unlike the earlier aborts.
            If Not sMBRes Then SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True) : strCheckBeforeSave = "save_abort" : Exit Function
        End If

        Dim lngID As Long

        'neu?
        If MainPagePropertys.boolNew Then
            ' boolNew is true in this branch, so the inner If always passes 0 as the ID.
            lngID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, MainPagePropertys.lngActID), lngActYear)
            'Kunden Objekte speichern
            If lngID > 0 Then SaveBTs(lngID)
        Else 'MassenUpdate
            'geht alle selectierten Datensätze durch
            For datarow As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                ' Each selected row's ID comes from the column named by strTableIDField. Every
                ' selected row is saved with the same page values.
                Dim lngActRecordID As Long = MainPagePropertys.DGFlexi.SelectedItems(datarow).row(MainPagePropertys.strTableIDField)

                'Abhängigkeiten überprüfen
                'Objekte speichern
                If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew, 0, lngActRecordID), lngActYear) Then
                    ' boolNew is false here, so lngActRecordID is passed. lngID ends up as the ID
                    ' of the last row that saved, and rows that fail the dependency check are
                    ' skipped.
                    Dim lngRowID As Long = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew, 0, lngActRecordID), lngActYear)
                    'Kunden Objekte speichern
                    If lngRowID > 0 Then lngID = lngRowID : SaveBTs(lngID)
                End If
            Next
        End If

        ' A zero ID ends the save, unless CheckIsDeleted reports the deleted case; then the reset
        ' and grid refresh below still run.
        If lngID = 0 AndAlso Not CheckIsDeleted(MainPagePropertys, "isdeleted|") Then SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True) : Return 0

        'Controls abhängig von Berechtigungen, Parametern etc. einblenden/ausblenden
        If MainPagePropertys.boolSaveAndNext Then
            ' For save-and-next, the list from SetFields_NoticeLockFields becomes the new
            ' change-tracking baseline; otherwise tracking is emptied.
            Dim lstNew = SetFields_NoticeLockFields(Me)
            'alle Werte aus lst in lstCheckChanges übertragen
            MainPagePropertys.lstCheckChanges.Clear()
            For i = 0 To lstNew.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstNew(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If
        'Controls zurücksetzen
        MainPagePropertys.boolNew = False

        'Locks-Felder sichtbarkeit
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        'Speichern-Button ausblenden
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        'Ansicht aktualisieren
        'nur für Datenbankorientierte Ansicht
        If lngID > 0 Then
            ' Rebuilds the grid with the saved ID. Otherwise the current selected index is used,
            ' and the rebuild is skipped after a delete.
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngID, -1, 0, False)
        Else
            If Not MainPagePropertys.boolDelete Then UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
        End If
        ' Both flags are cleared so the next save starts in normal mode.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        Return lngID
    End Function
#End Region

    Private Async Sub btnAddAnsprechpartner_Click(sender As Object, e As RoutedEventArgs)
        ' Stops here while the page shows a new, unsaved record, so the subpage is only opened for
        ' an existing selection.
        If MainPagePropertys.boolNew Then
            Await ShowMessageBox(CurrentWindow, "Kein selektierter Datensatz", "Diese Funktionalität wird blockiert, da kein Datensatz selektiert wurde", "Ok", "", "", "", 0) : Exit Sub
        End If

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Kunden/SubPage_Kunden_Ansprechpartner.xaml", True)


    End Sub

End Class
