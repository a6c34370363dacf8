' Handles clicks in the left mini menu and the shapefile import. The tag of the clicked element
' decides which flyout closes or opens. Before the tracking flyout opens, a GIS check must pass
' and the tracking combo box is filled from DataTable_Tracking. The shapefile import adds the
' chosen file to the map held by Member_Page_Gmap as a new feature layer.
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Mapping
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.Symbology
Imports System.IO
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.UI
Imports System.Windows.Threading
Imports System.Math
Imports Esri.ArcGISRuntime
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits MetroWindow

    '========================================================================================
    ' Button-Level Flyout Öffner
    '========================================================================================

    Private Async Sub SPMiniAndBig_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' The tag is compared as a string; unknown or missing tags fall through to Case Else and
        ' do nothing.
        Select Case e.Source.tag
            Case "Einsatzdarstellung"
                FlyoutMenuLeftMini.IsOpen = False
                FlyoutKarteninfos.IsOpen = True
            Case "Tracking"
                ' The tracking flyout opens only when CheckGIS returns True; otherwise nothing
                ' changes.
                If Await ModFunctions.CheckGIS(ModFunctions.lngActGISVersion, 1) = True Then
                    ' Clears any selection made on an earlier opening.
                    cboTracking.SelectedIndex = -1
                    ' The list is filled only while it is empty, so later openings keep the
                    ' entries already there.
                    If cboTracking.Items.Count = 0 Then
                        If Not IsNothing(DataTable_Tracking) Then
                            ' Walks from the last row to the first, so entries from later rows
                            ' come first. Contains drops repeats, so values "ABCDEFGHIJ-1" and
                            ' "ABCDEFGHIJ-2" give one entry "ABCDEFGHIJ".
                            For i = DataTable_Tracking.Rows.Count - 1 To 0 Step -1
                                Dim str As String = Strings.Left(DataTable_Tracking.Rows(i).Item(1), 10)
                                If cboTracking.Items.Contains(str) = False Then
                                    cboTracking.Items.Add(str)
                                End If
                            Next
                        End If
                    End If

                    FlyoutMenuLeftMini.IsOpen = False
                    FlyoutTracking.IsOpen = True
                End If
            Case "Basemap"
                FlyoutMenuLeftMini.IsOpen = False
            Case "Settings"
                FlyoutMenuLeftMini.IsOpen = False
            Case Else

        End Select
    End Sub

    Private Async Function Sp_ShapeImport_MouseDownAsync(sender As Object, e As MouseButtonEventArgs) As Task
        Try

            Dim openFileDialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog

            ' A cancelled dialog leaves the map unchanged.
            If openFileDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Function

            Dim fiInfoDatei As FileInfo = New FileInfo(openFileDialog.FileName)

            ' ToLower makes ".SHP" pass as well.
            If fiInfoDatei.Extension.ToLower = ".shp" Then
                Dim ShapeDataTable As Esri.ArcGISRuntime.Data.ShapefileFeatureTable = Await Esri.ArcGISRuntime.Data.ShapefileFeatureTable.OpenAsync(openFileDialog.FileName)

                Dim layer1 As Esri.ArcGISRuntime.Mapping.FeatureLayer = New Esri.ArcGISRuntime.Mapping.FeatureLayer(ShapeDataTable)

                ' The layer goes to the end of the operational layers, so it draws above the
                ' existing ones.
                Member_Page_Gmap.myMapView.Map.OperationalLayers.Add(layer1)
            Else
                Dim setting As New MetroDialogSettings With {
                    .AffirmativeButtonText = "Ok",
                    .DefaultButtonFocus = MessageDialogResult.Affirmative,
                    .AnimateHide = False,
                    .AnimateShow = False
                }

                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "falsches Format", "Das Format konnte nicht gelesen werden.", MessageDialogStyle.Affirmative, setting)
            End If
        Catch ex As Exception
            ' Any failure, including a shapefile that cannot be opened, is shown in a message box.
            MsgBox(ex)
        End Try
    End Function

End Class
