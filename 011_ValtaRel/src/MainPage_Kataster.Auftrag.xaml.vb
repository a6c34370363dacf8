' Creates an Auftrag from the cadastre record selected in the grid once the user confirms, then
' moves the map to it and reselects the grid row; tab changes go to a colour helper.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports ValtaRel.Mod_Theme
Imports ESRI.ArcGISRuntime.Geometry
Imports ESRI.ArcGISRuntime.Mapping
Imports ESRI.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainPage_Kataster
    Inherits Page

    Private Async Sub MI_CreateAuftrag_Click(sender As Object, e As RoutedEventArgs)
        ' The menu header text decides availability; sender is late-bound, so header is resolved
        ' at run time.
        If sender.header <> "Auftrag erstellen" Then
            ShowStatusInfo("Funktion nicht verfügbar!", "Yellow", 2)
            Return
        Else
            If Await ShowMessageBox(CurrentWindow, "Auftrag erstellen", "Möchten Sie wirklich zu der letzten Kontrolle einen Auftrag erstellen?", "Ja", "Nein") = False Then Exit Sub
        End If

        ' A selection is needed because the ObjectID is read from the grid's SelectedItem.
        If MainPagePropertys.DGFlexi.SelectedItems.Count = 0 Then
            ShowStatusInfo("Kein Datensatz ausgewählt!", "Yellow", 2)
            Exit Sub
        End If

        Dim lngActSelectedIndex As Long
        Dim lngTaskID As Long

        ' The connection exists only for the create call and is disposed before the map and grid
        ' steps.
        Using cn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword,,,,,)

            lngTaskID = Kataster.CreateTaskFromKataster(CLng(MainPagePropertys.DGFlexi.SelectedItem("ObjectID")), strActKatasterShortName, lngActClientID, lngActUserID, strActUsername, strActBackendPath, cn)

        End Using

        SetKartenauschnittToAuftrag(3, lngTaskID)

        lngActSelectedIndex = MainPagePropertys.DGFlexi.SelectedIndex
        ' Clearing and restoring the index raises SelectionChanged twice, so grid-bound handlers
        ' run again for the same row.
        MainPagePropertys.DGFlexi.SelectedIndex = -1
        MainPagePropertys.DGFlexi.SelectedIndex = lngActSelectedIndex

        If lngTaskID > 0 Then
            ShowStatusInfo("Auftrag erfolgreich erstellt", "Green", 1)
        Else
            ShowStatusInfo("Auftrag konnte nicht erstellt werden!", "Red", 1.8)
        End If

    End Sub

    Private Async Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

End Class
