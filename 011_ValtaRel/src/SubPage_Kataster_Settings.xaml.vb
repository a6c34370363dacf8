' Edits six display flags of the active Kataster main page, which is the DicMainPages entry keyed
' by lngActDBObjectID. Each time the page becomes visible, it copies those flags into the toggle
' switches. On save, it writes back only the flags whose toggle differs, persists each one through
' SavePageSettings and runs the refresh that flag needs. Save and Abort both finish with
' SwitchLockScreen("MapSettings", …, False). DicMainPages, lngActDBObjectID and strActModul must
' already refer to the target page before this page is shown or saved.
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Windows.Threading

Public Class SubPage_Kataster_Settings

    ''' <summary>
    ''' These fields are refreshed on every show and only feed the toggles; BtnSave_Click compares
    ''' against the dictionary entry, not these copies.
    ''' </summary>
    Dim boolShowGroupBoxVertical As Boolean
    Dim boolShowScrollViewerGroupBox As Boolean
    Dim boolShowOnlyActive As Boolean
    Dim boolSaveAuftragsKartenauschnitt As Boolean
    Dim boolShowStation As Boolean
    Dim boolShowVerwaltungspersonal As Boolean

    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        ' This runs only when the page turns visible; becoming hidden does nothing.
        If e.NewValue Then
            Try
                ' If the dictionary has no entry for lngActDBObjectID, Item throws and the empty
                ' Catch swallows it, so the toggles keep whatever they showed before.
                boolShowGroupBoxVertical = DicMainPages.Item(lngActDBObjectID).boolShowGroupBoxVertical
                boolShowScrollViewerGroupBox = DicMainPages.Item(lngActDBObjectID).boolShowScrollViewerGroupBox
                boolShowOnlyActive = DicMainPages.Item(lngActDBObjectID).boolShowOnlyActive
                boolSaveAuftragsKartenauschnitt = DicMainPages.Item(lngActDBObjectID).boolSaveAuftragsKartenauschnitt
                boolShowStation = DicMainPages.Item(lngActDBObjectID).boolShowStation
                boolShowVerwaltungspersonal = DicMainPages.Item(lngActDBObjectID).boolShowVerwaltungspersonal

                TSB_ScrollInsideGB.UC_IsOn = boolShowScrollViewerGroupBox
                TSB_ShowOnlyActive.UC_IsOn = boolShowOnlyActive
                TSB_Vertical.UC_IsOn = boolShowGroupBoxVertical
                TSB_SaveAuftragsKartenauschnitt.UC_IsOn = boolSaveAuftragsKartenauschnitt
                TSB_ShowStation.UC_IsOn = boolShowStation
                TSB_ShowVerwaltungspersonal.UC_IsOn = boolShowVerwaltungspersonal

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Toggle edits are discarded; the next show reloads them from the dictionary.
    ''' </summary>
    Private Sub Abort(sender As Object, e As System.Windows.RoutedEventArgs)
        SwitchLockScreen("MapSettings", NavigationService.Source.ToString, False)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Writes happen only when strActModul starts with "Kataster-"; for any other module,
        ' nothing is saved but the lock screen is still released.
        If Left(strActModul, 9) = "Kataster-" Then
            ' Each block fires only on a real change, so an unchanged setting causes no
            ' persistence and no reload.
            If DicMainPages.Item(lngActDBObjectID).boolShowScrollViewerGroupBox <> TSB_ScrollInsideGB.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolShowScrollViewerGroupBox = TSB_ScrollInsideGB.UC_IsOn
                SavePageSettings(lngActDBObjectID, strActModul, "boolShowScrollViewerGroupBox", TSB_ScrollInsideGB.UC_IsOn)
                ' If this flag and ShowOnlyActive both changed, ReloadKataster runs twice.
                DicMainPages.Item(lngActDBObjectID).ReloadKataster(Nothing, Nothing)
            End If

            If DicMainPages.Item(lngActDBObjectID).boolShowOnlyActive <> TSB_ShowOnlyActive.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolShowOnlyActive = TSB_ShowOnlyActive.UC_IsOn
                SavePageSettings(lngActDBObjectID, strActModul, "boolShowOnlyActive", TSB_ShowOnlyActive.UC_IsOn)
                DicMainPages.Item(lngActDBObjectID).ReloadKataster(Nothing, Nothing)

                ' The page's own lngActGeneration is passed back in, so the same generation is
                ' selected again on the freshly reloaded data.
                DicMainPages.Item(lngActDBObjectID).ChangeGeneration(DicMainPages.Item(lngActDBObjectID).lngActGeneration)
            End If

            If DicMainPages.Item(lngActDBObjectID).boolShowGroupBoxVertical <> TSB_Vertical.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolShowGroupBoxVertical = TSB_Vertical.UC_IsOn
                SavePageSettings(lngActDBObjectID, strActModul, "boolShowGroupBoxVertical", TSB_Vertical.UC_IsOn)
                ' Orientation needs only a layout pass, not a data reload.
                DicMainPages.Item(lngActDBObjectID).UpdateLayout()
            End If

            ' This flag is persisted and stored only; nothing is refreshed here.
            If DicMainPages.Item(lngActDBObjectID).boolSaveAuftragsKartenauschnitt <> TSB_SaveAuftragsKartenauschnitt.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolSaveAuftragsKartenauschnitt = TSB_SaveAuftragsKartenauschnitt.UC_IsOn
                SavePageSettings(lngActDBObjectID, strActModul, "boolSaveAuftragsKartenauschnitt", TSB_SaveAuftragsKartenauschnitt.UC_IsOn)

            End If

            If DicMainPages.Item(lngActDBObjectID).boolShowStation <> TSB_ShowStation.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolShowStation = TSB_ShowStation.UC_IsOn
                SavePageSettings(lngActDBObjectID, strActModul, "boolShowStation", TSB_ShowStation.UC_IsOn)
                ' Station display is refreshed by reloading the station data alone.
                DicMainPages.Item(lngActDBObjectID).LoadKMStation()
            End If

            If DicMainPages.Item(lngActDBObjectID).boolShowVerwaltungspersonal <> TSB_ShowVerwaltungspersonal.UC_IsOn Then
                DicMainPages.Item(lngActDBObjectID).boolShowVerwaltungspersonal = TSB_ShowVerwaltungspersonal.UC_IsOn
                ' This flag is persisted without triggering any refresh.
                SavePageSettings(lngActDBObjectID, strActModul, "boolShowVerwaltungspersonal", TSB_ShowVerwaltungspersonal.UC_IsOn)
            End If


        End If
        ' This runs whether or not the module check passed.
        SwitchLockScreen("MapSettings", NavigationService.Source.ToString, False)
    End Sub
End Class
