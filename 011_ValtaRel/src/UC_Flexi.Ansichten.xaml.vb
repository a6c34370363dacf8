' Switches the main data grid between view modes (normal, deactivated records, bookmark list, all
' generations, and extra sources carried in a menu item's Tag) and applies user-defined filters
' and the bookmark list as DataView row filters over the control's DataTable DT. DDB_Flexi_Click
' is the entry point: it records the mode in FlexiStatus, rebuilds or only restyles the grid, and
' for the bookmark mode hands off to OpenMerkliste. When the bookmark list is empty, the flow
' falls back into DDB_Flexi_Click with a synthetic "Flexi" item. ApplyOwnFilter works only while
' the dropdown caption reads the Flexi view, because it compares that caption text. The bookmark
' list lives in DicMainPages, keyed by strActFlexiModul when strActModul is "Flexi" and by
' lngActDBObjectID otherwise, so both places that read it use the same key rule.
Imports DinoBase.CGlobales
Imports ValtaRel.BaseClasses
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.Data
Imports System.Linq
Imports Dino_Base.LO_Serial_Interop
Imports System.IO.Compression

Partial Public Class UC_Flexi
    Inherits UserControl

    ''' <summary>
    ''' Handles a view menu item. The item's Header text selects the mode, and for any header not
    ''' listed below its Tag supplies the extra source ID. Sums are switched off during the change
    ''' and restored at the end, and DDBFlexiChange stays True from start to end of the switch.
    ''' </summary>
    Public Async Sub DDB_Flexi_Click(sender As Object, e As RoutedEventArgs)
        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
        Me.DDBFlexiChange = True
        ' The mode before the switch decides below whether the grid is rebuilt or only restyled.
        Dim intStatusBefore As Byte = Me.FlexiStatus
        Dim boolShowSumBevoreFlexiChange As Boolean = Me.boolShowSum
        If Me.boolShowSum Then
            Me.boolShowSum = False
        End If


        strActDDBContent = sender.header
        lngActSourceZusatzID = 0
        Try
            ' Lookups in DicMainPages sit in empty Try blocks, so a missing page entry leaves
            ' these flags untouched instead of aborting the switch. The generation and
            ' deleted-records flags are cleared first, and the chosen branch sets them again where
            ' needed.
            If DicMainPages(lngActDBObjectID).boolDifferentGeneration Then
                DicMainPages(lngActDBObjectID).boolDifferentGeneration = False
            End If
        Catch ex As Exception

        End Try

        'Bug_Debug, 200130, Begin
        Try
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete Then DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete = False
        Catch ex As Exception
        End Try
        'Bug_Debug, 200130, End


        Try
            ' Called with True first; the deactivated, all-generations and tag branches call it
            ' again with False after their BuildGrid.
            SetDeletePanel_New(True, DicMainPages(lngActDBObjectID), False, False)
        Catch ex As Exception

        End Try

        Dim currentMenuItem As MenuItem = sender
        Select Case sender.header
            Case "Flexi"
                Me.FlexiStatus = 0
                ' Going from the bookmark list (2) back to Flexi with rows still loaded only
                ' recolours the header and rows, since the bookmark list is a row filter over the
                ' same DT. Any other previous mode, or an empty grid, reloads through BuildGrid.
                If intStatusBefore = 2 AndAlso Me.HasFlexiGridData() Then
                    Me.UpdateFlexiHeaderBackground()
                    Me.RefreshDatagridStylesForCurrentStatus()
                Else
                    BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, 0, False)
                End If
                OpenFlexi()

                ReloadMerkliste()
            Case "Deaktivierte Datensätze"
                Me.FlexiStatus = 1
                'Bug_Debug, 200128, Begin
                DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete = True

                BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, 0, False)

                SetDeletePanel_New(False, DicMainPages(lngActDBObjectID), False, False)
                'Bug_Debug, 200128, End
                ResetFilter()
                ReloadMerkliste()


            Case "Merkliste"
                ' Rebuilds unless coming from Flexi (0) or the bookmark list (2) with data loaded.
                ' For example, coming from deactivated records (1), the grid holds other rows and
                ' is rebuilt.
                Me.FlexiStatus = 2
                ' 41991-BugDebug-bei-der-Fehlerpr-fung-fehlgeschlagen-und-erh-ht-Bei-Daten-aus-den-Stammdaten-Is
                If (intStatusBefore <> 0 AndAlso intStatusBefore <> 2) OrElse Not Me.HasFlexiGridData() Then
                    BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, 0, False)
                Else
                    Me.UpdateFlexiHeaderBackground()
                    Me.RefreshDatagridStylesForCurrentStatus()
                End If

                Dim lstMerklisteDB As List(Of Long)
                ' Same key rule as in OpenMerkliste.
                If strActModul = "Flexi" Then
                    lstMerklisteDB = DicMainPages(strActFlexiModul).MainPagePropertys.lstMerkliste
                Else
                    lstMerklisteDB = DicMainPages(lngActDBObjectID).MainPagePropertys.lstMerkliste
                End If
                ' With an empty list, the handler reruns itself with a synthetic "Flexi" item.
                ' That call is not awaited, but its Flexi branch contains no Await, so it finishes
                ' before this call resumes the common steps below.
                If lstMerklisteDB.Count > 0 Then
                    OpenMerkliste()
                    ReloadMerkliste()
                Else
                    MainWindow_Global.Cursor = Cursors.Arrow
                    Await ShowMessageBox(CurrentWindow, "Merkliste leer", "Es befinden sich keine Datensätze auf der Merkliste.", "Ok", "", "", "", 0)
                    DDB_Flexi_Click(New MenuItem() With {.Header = "Flexi"}, Nothing)
                End If

            Case "Alle Generationen"
                Me.FlexiStatus = 3

                BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, 0, False)

                SetDeletePanel_New(False, DicMainPages(lngActDBObjectID), False, False)

                DicMainPages(lngActDBObjectID).boolDifferentGeneration = True
                'lngActSourceID ist laut Datenbank im Bereich LO_Haupt_ID hinterlegt(RelationAliasID)

                ResetFilter()
                ReloadMerkliste()

            Case Else
                Me.FlexiStatus = 4
                ' A non-standard item's Tag becomes the extra source ID passed to BuildGrid; for
                ' every other mode it stays 0 from the reset at the top.
                lngActSourceZusatzID = sender.tag
                BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, True, -1, -1, lngActSourceZusatzID, False)
                SetDeletePanel_New(False, DicMainPages(lngActDBObjectID), False, False)
                ResetFilter()
                ReloadMerkliste()
        End Select

        ' Selects the first row whenever the new view has any rows.
        If Me.DGMain.Items.Count > 0 Then
            Me.DGMain.SelectedIndex = 0

        End If
        Me.DDB_Flexi.Content = "Aktuelle Ansicht: " & strActDDBContent
        SetDDBContentChecked()
        Me.DDBFlexiChange = False
        ' Restores the sum display saved at entry and recomputes the sums for the new rows.
        Me.boolShowSum = boolShowSumBevoreFlexiChange
        If Me.boolShowSum Then
            Me.SetFlexiSummen()
        End If
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)


    End Sub

    ''' <summary>
    ''' Tag format is "rowfilter|sort". For example, "Status = 1|Name ASC" filters on Status = 1
    ''' sorted by Name. An empty Tag does nothing.
    ''' </summary>
    Public Async Sub ApplyOwnFilter(sender As Object, e As RoutedEventArgs)

        ' Compares the caption text set by DDB_Flexi_Click, so own filters are accepted only in
        ' the Flexi view.
        If IsNothing(Me.DDB_Flexi) = False AndAlso Me.DDB_Flexi.Content <> "Aktuelle Ansicht: Flexi" Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Eigene Filter können in dieser Ansicht nicht aktiviert werden!", "Ok", "", "", "", 0)
            Exit Sub
        End If

        If Len(sender.tag) > 0 Then
            ' "0" is the fallback when no row is selected; the selected row's ID is used to
            ' refocus after the new view is bound.
            Dim strActID As String = 0
            If Not IsNothing(Me.DGMain.SelectedItem) Then
                strActID = Me.GetFlexiIDValue()
            End If
            Dim strarrSplitted() As String = Split(sender.tag, "|")
            Dim dwSortView As DataView = Nothing
            Dim boolFilterFailed As Boolean = False
            ' An invalid filter or sort expression, or a Tag without "|" (so strarrSplitted(1) is
            ' out of range), throws inside this Try and ends in the message below.
            Try
                dwSortView = New DataView With {.Table = Me.DT, .Sort = strarrSplitted(1), .RowFilter = strarrSplitted(0)}
                ' strOwnRowFilter and ViewRowFilter both keep the applied expression.
                Me.strOwnRowFilter = dwSortView.RowFilter
                Me.ViewRowFilter = dwSortView.RowFilter
                Me.DGMain.ItemsSource = dwSortView
                Me.SetFilteredView(dwSortView, False)
            Catch
                boolFilterFailed = True
            End Try
            If boolFilterFailed Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Der eigene Filter konnte nicht angewendet werden!", "Ok", "", "", "", 0)
                Exit Sub
            End If

            Me.SetFocusonID(strActID, 0, "", True)
            Me.SetFlexiLabelAnzahl(dwSortView, Me.DT)
            SetFlexiSummen()

            Me.CreateLabel_Filter(sender.header, "Filter")

        End If

    End Sub

    ''' <summary>
    ''' Shows only bookmarked records by filtering DT on the primary-key column.
    ''' </summary>
    Private Async Sub OpenMerkliste()


        Dim lstMerkliste As List(Of Long)
        If strActModul = "Flexi" Then
            lstMerkliste = DicMainPages(strActFlexiModul).MainPagePropertys.lstMerkliste
        Else
            lstMerkliste = DicMainPages(lngActDBObjectID).MainPagePropertys.lstMerkliste
        End If

        Dim strActFilterFlexiID As String = "" 'Datenbankfeldname, IDs werden bei der Abfrage drangehangen
        Dim strSplitStringID As String = ""

        ' Joins the IDs with commas. For example, 5, 9, 12 gives "5,9,12,", and the trailing comma
        ' is cut below to "5,9,12".
        For i As Integer = 0 To lstMerkliste.Count - 1 Step 1
            If i = 0 Then
                strSplitStringID = lstMerkliste(i) & ","
            Else
                strSplitStringID = strSplitStringID & lstMerkliste(i) & ","
            End If
        Next

        If Not IsNothing(strSplitStringID) Then
            If Len(strSplitStringID) > 0 Then
                strSplitStringID = Left(strSplitStringID, Len(strSplitStringID) - 1)
            End If
        Else
            strSplitStringID = 0
        End If


        ' Clears any active filter before the bookmark filter replaces the view.
        ResetFilter()

        'bis hierhin Aktuellen Filter und ModulContext auslesen

        Dim lngActIndexIDColumn As Long = Nothing 'Variable um Index des PrimaryKey(IDColumn) abzufragen
        ' The first column flagged PrimaryKey in lstClsColSettings names the ID field for the IN
        ' filter.
        For i As Integer = 0 To lstClsColSettings.Count - 1
            If lstClsColSettings(i).PrimaryKey Then
                strActFilterFlexiID = lstClsColSettings(i).ColumnName
                lngActIndexIDColumn = i
                Exit For
            End If
        Next

        ' Only an empty list gives an empty string. In that case the grid is emptied, the list
        ' cleared, the user informed, and the view switched back to Flexi.
        If Len(strSplitStringID) = 0 Then
            DGMain.ItemsSource = Nothing
            Try
                Dim lstMerklisteCheck As List(Of Long)
                If strActModul = "Flexi" Then
                    lstMerklisteCheck = DicMainPages(strActFlexiModul).MainPagePropertys.lstMerkliste
                Else
                    lstMerklisteCheck = DicMainPages(lngActDBObjectID).MainPagePropertys.lstMerkliste
                End If

                lstMerkliste.Clear()

                Await ShowMessageBox(CurrentWindow, "Merkliste leer", "Es befinden sich keine Datensätze auf der Merkliste.", "Ok", "", "", "", 0)
                DDB_Flexi_Click(New MenuItem() With {.Header = "Flexi"}, Nothing)
                Exit Sub

            Catch ex As Exception

            End Try
        Else
            'Abfrage stellen über Dataview Where und Dataview übergeben
            strFilterMerkliste = "[" & strActFilterFlexiID & "]" & " in (" & strSplitStringID & ")"
            ' The filter reads like "[ID] in (5,9,12)" on DT and is kept in strOwnRowFilter.
            ' ViewRowFilter and SetFilteredView are not touched here, unlike in ApplyOwnFilter.
            Dim dwSortView As DataView = New DataView
            dwSortView.Table = Me.DT
            dwSortView.RowFilter = Me.strFilterMerkliste
            Me.strOwnRowFilter = dwSortView.RowFilter
            Me.DGMain.ItemsSource = dwSortView

            SetFlexiLabelAnzahl(dwSortView, Me.DT)
            If Me.DGMain.Items.Count > 0 Then
                Me.DGMain.SelectedIndex = 0
            End If
        End If
    End Sub


End Class
