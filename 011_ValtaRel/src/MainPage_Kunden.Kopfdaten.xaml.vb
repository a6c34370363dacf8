' Handles the header-data actions of the customer page and fills its invoice tab. Deactivating and
' restoring a record does not remove it. Both write a flag into the isDeleted field control and
' then store the record through SaveWithoutLockScreen, the same save path the Save button uses.
' The methods share state held in MainPagePropertys (the grid, the Merkliste and the pending
' change list) and in the active client ID and year. The invoice tab is rebuilt from a SQL query
' each time SetRechnungen runs.
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports Esri.ArcGISRuntime
Imports MahApps.Metro
Imports Syncfusion.UI.Xaml.Grid.ExportToExcel

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

#Region "Kopfdaten"

    ''' <summary>
    ''' Löscht den aktuell selektierten Datensatz
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        ' The IDs of every selected row are collected before saving, because after a successful
        ' save they are needed to clean the Merkliste.
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0) = True Then
            Dim lngDeletedIds As List(Of Long) = New List(Of Long)
            For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                ' Each ID is read from the selected row's column named by strTableIDField. With no
                ' selection the list stays empty and no Merkliste entry is touched.
                lngDeletedIds.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField))
            Next
            ' The text of the first child of the isDeleted field is set to "1" as a soft-delete
            ' flag, and the following save persists it. A result greater than zero counts as
            ' success.
            UC_isDeleted.Content.children(0).text = "1"
            Dim lngResult As Long = Await SaveWithoutLockScreen()
            If (lngResult > 0) Then
                Mod_Funktionen.ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
            Else
                Mod_Funktionen.ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
            End If

            ' Deactivated IDs are taken off the Merkliste, and the Merkliste view is reloaded
            ' after each removal. This runs only when the save succeeded.
            If lngResult <= 0 Then Exit Sub
            For i = 0 To lngDeletedIds.Count - 1
                ' The Contains check means IDs that are not on the Merkliste cause no removal and
                ' no reload.
                If MainPagePropertys.lstMerkliste.Contains(lngDeletedIds.Item(i)) = True Then
                    MainPagePropertys.lstMerkliste.Remove(lngDeletedIds.Item(i))
                    UC_Flexi.ReloadMerkliste()
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Stellt den aktuellen Datensatz wieder her
    ''' </summary>
    Public Async Sub Restore()
        ' Restore ends without a prompt when the main grid has no selected row (SelectedIndex -1).
        If UC_Flexi.GetDGMain.SelectedIndex = -1 Then Exit Sub
        If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein", "", "", 0) = True Then
            ' The flag is cleared to "0", and the client field is set to the active client ID, so
            ' the restored record is saved under the current client.
            UC_isDeleted.Content.children(0).text = "0"
            UC_ClientID.Content.children(0).text = lngActClientID
            Dim lngResult As Long = Await SaveWithoutLockScreen()
            If (lngResult > 0) Then
                Mod_Funktionen.ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
            Else
                Mod_Funktionen.ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red", 1, False)
            End If
            ' After the save, the first grid row is selected whenever the grid has items, whatever
            ' the save result was.
            Dim dg As DataGrid = UC_Flexi.GetDGMain()
            If dg.Items.Count > 0 Then
                dg.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Löscht die geänderten Werte und deaktiviert den Änderungsmodus
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' A confirmation is asked for only when lstCheckChanges holds entries. Without pending
        ' changes, edit mode is left at once through the same two calls.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) = True Then
                ' Hides the save controls, passing lngOldID along, and then collapses the field
                ' lock indicators.
                Mod_Fields.ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
                Mod_Fields.SetFields_LockVisibility(Visibility.Collapsed, Me)
            End If
        Else
            Mod_Fields.ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
            Mod_Fields.SetFields_LockVisibility(Visibility.Collapsed, Me)
        End If
    End Sub

    ''' <summary>
    ''' Speichert den aktuellen Datensatz
    ''' </summary>
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The status message shows the outcome. The failure message passes 2 instead of 1 as its
        ' third argument.
        Dim lngResult As Long = Await SaveWithoutLockScreen()
        If lngResult > 0 Then
            Mod_Funktionen.ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            Mod_Funktionen.ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2, False)
        End If
    End Sub


#End Region

#Region "Tab Rabatte"

    ''' <summary>
    ''' Selektiert die aktuellen Rabatte / Artikel
    ''' </summary>
    Private Async Sub SetRabatte()


    End Sub


#End Region

#Region "Tab Rechnungen"

    ''' <summary>
    ''' Selektiert die aktuellen Rechnungen
    ''' </summary>
    Private Async Sub SetRechnungen()
        ' The panel is cleared first so that repeated calls do not stack duplicate invoice
        ' entries.
        SP_Rechnungen.Children.Clear()
        ' Joins customers to order reminders by Kundennummer and those to invoices by
        ' AuftragsErinnID. The result is limited to the current customer, client and year.
        Dim strSQL As String = "SELECT tblAuftragserinnerung.AuftragsErinnID, tblRechnungen.Datum, tblRechnungen.Preis, tblRechnungen.Artikel
        FROM (tblKunden INNER JOIN tblAuftragserinnerung ON tblKunden.Kundennummer = tblAuftragserinnerung.Kundennummer) INNER JOIN tblRechnungen ON tblAuftragserinnerung.AuftragsErinnID = tblRechnungen.AuftragsErinnID
        WHERE (((tblKunden.Kundennummer)=@Kundennummer) AND ((tblRechnungen.ClientID)=@ClientID) AND ((tblRechnungen.Year)=@Year))"
        Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conn)
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                command.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                command.Parameters.AddWithValue("@Kundennummer", MainPagePropertys.lngActID)
                ' The reader runs synchronously and adds one panel entry per invoice row, showing
                ' the date as title and the article as subtitle.
                Using myReader As SqlClient.SqlDataReader = command.ExecuteReader()
                    While myReader.Read()
                        ' Nz turns database nulls into Nothing, so a missing date or article gives
                        ' an empty title instead of an error.
                        Dim strDate As String = Functions.Nz(myReader.Item("Datum"), Nothing)
                        Dim strTitle As String = Functions.Nz(myReader.Item("Artikel"), Nothing)
                        Dim uctEA As UC_ElementAssigned = New UC_ElementAssigned With {.UC_Title = strDate, .UC_SubTitle = strTitle, .Margin = New Thickness(0, 5, 0, 5), .UC_IsEditDDBVisibility = Visibility.Collapsed, .UC_ShowMouseOverEffect = False, .UC_IsBorderVisibility = Visibility.Collapsed}
                        ' The price text gets a euro sign appended and is shown in a red info box
                        ' of width 100.
                        Dim strCount As String = Functions.Nz(myReader.Item("Preis"), Nothing) & " €"
                        Dim infoBorder As New UC_InfoBorder With {.UC_Title = (strCount), .UC_ColorShema = clsThememanager.Default_Red, .Width = 100, .UC_TitleMargin = New Thickness(2.5)}
                        uctEA.GrObjects_Right.Children.Add(infoBorder)

                        Me.SP_Rechnungen.Children.Add(uctEA)
                    End While
                End Using
            End Using
        End Using

        ' The tab header carries the entry count, so three invoices give "Rechnungen (3)". A count
        ' of zero shows the no-data placeholder instead.
        CType(mti_Rechnungen.Header, UC_TabItemHaeder).UC_Title = "Rechnungen (" & SP_Rechnungen.Children.Count & ")"
        If SP_Rechnungen.Children.Count = 0 Then
            UC_NoData_Rechnungen.Visibility = Visibility.Visible
        Else
            UC_NoData_Rechnungen.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

End Class
