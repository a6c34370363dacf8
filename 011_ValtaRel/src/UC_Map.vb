' Captures the visible 2D map or 3D scene as a JPG file. TakePhotoFromMap first lets pending UI
' messages run and waits for the map view to finish drawing. It then exports from MySceneView when
' bool3D is set, or from myMapView otherwise. When lngAuftragsErinnID is 0, the user picks the
' target file in a save dialog. Any other value writes a timestamped file under
' strActApplicationPath, passes it to SaveMedia with lngAreaID over a new SQL connection, and then
' deletes the local file. File names and connection data come from shared fields such as
' strActModul and strActServer.
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Layers
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Ogc
Imports Esri.ArcGISRuntime.Rasters
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports cyneren.base.ClsAIS.Vessel
Imports cyneren.base.ClsAPRS
Imports cyneren.base.mod_prominent_functions.SortedList
Imports cyneren.base.DragAndDrop
Imports cyneren.base.SQL
Imports LiveChartsCore.Kernel
Imports OsmSharp.Streams
Imports Syncfusion.XlsIO.Parser.Biff_Records
Imports System.ComponentModel
Imports System.Data.Entity.Spatial
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading


Partial Public Class UC_Map : Inherits UserControl : Implements INotifyPropertyChanged

    ''' <summary>
    ''' strIDAllgemein only changes the file name in the dialog branch. lngAreaID is only used when
    ''' lngAuftragsErinnID is nonzero.
    ''' </summary>
    Public Async Function TakePhotoFromMap(Optional lngAreaID As Long = 0, Optional lngAuftragsErinnID As Long = 0, Optional strIDAllgemein As String = "") As Task(Of Boolean)
        'complete waiting

        For intz As Integer = 0 To 3
            ' Four passes of DoEvents with a 10 ms pause each let queued window messages run
            ' before the draw status is checked.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next

        Try
            Dim intMaxWait As Integer = 0
            ' Polls every 100 ms. The loop leaves once intMaxWait passes 100, which is 101 sleeps
            ' or about 10 seconds. The export then runs even if drawing is still in progress.
            While myMapView.DrawStatus.ToString = "InProgress"

                System.Threading.Thread.Sleep(100)
                intMaxWait += 1
                If intMaxWait > 100 Then
                    Exit While
                End If
            End While

            ' Zero means an interactive save to a user-chosen file. Every other value, including
            ' negative ones, stores the picture as media for that ID without asking the user.
            Select Case lngAuftragsErinnID

                Case 0
                    If bool3D Then
                        Dim img = Await MySceneView.ExportImageAsync()
                        Dim wbmsource As ImageSource = Await img.ToImageSourceAsync()
                        ' This implicit narrowing cast throws InvalidCastException if the exported
                        ' source is not a WriteableBitmap. The exception lands in the Catch below.
                        Dim writeableBitmap As WriteableBitmap = wbmsource

                        Dim saveFileDialog As New Forms.SaveFileDialog

                        Dim strDateiName As String
                        ' Appending "" makes a Nothing ID count as empty. Date and time parts are
                        ' not zero-padded, so month 3 and hour 9 give "-3-" and " 9_".
                        If Len(strIDAllgemein & "") > 0 Then
                            strDateiName = strActApplicationTitle & "_" & strActModul & "_(" & strIDAllgemein & ")_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
                        Else
                            strDateiName = strActApplicationTitle & "_" & strActModul & "_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
                        End If

                        saveFileDialog.Filter = "JPG|*.jpg"
                        saveFileDialog.Title = "Foto speichern"

                        saveFileDialog.FileName = strDateiName
                        saveFileDialog.InitialDirectory = System.Environment.GetFolderPath _
                            (System.Environment.SpecialFolder.Desktop)
                        Dim result As Forms.DialogResult = saveFileDialog.ShowDialog()

                        ' The string compare treats only Cancel as an abort. Closing the dialog
                        ' also yields Cancel, so nothing is written.
                        If result.ToString = "Cancel" Then Exit Function

                        ' CreateThumbnail gets the chosen path and the bitmap first, and ShrinkPic
                        ' then gets the same path with 95. The Case Else branch repeats this pair
                        ' in the same order.
                        CreateThumbnail(saveFileDialog.FileName, writeableBitmap)
                        ShrinkPic(saveFileDialog.FileName, 95)
                        ShowStatusInfo("Kartenausschnitt gespeichert", "Green", 1, False)

                        Return True
                    Else
                        ' This branch repeats the 3D branch step for step, differing only in
                        ' exporting from myMapView.
                        Dim img = Await myMapView.ExportImageAsync()
                        Dim wbmsource As ImageSource = Await img.ToImageSourceAsync()
                        Dim writeableBitmap As WriteableBitmap = wbmsource

                        Dim saveFileDialog As New Forms.SaveFileDialog

                        Dim strDateiName As String
                        If Len(strIDAllgemein & "") > 0 Then
                            strDateiName = strActApplicationTitle & "_" & strActModul & "_(" & strIDAllgemein & ")_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
                        Else
                            strDateiName = strActApplicationTitle & "_" & strActModul & "_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"
                        End If

                        saveFileDialog.Filter = "JPG|*.jpg"
                        saveFileDialog.Title = "Foto speichern"

                        saveFileDialog.FileName = strDateiName
                        saveFileDialog.InitialDirectory = System.Environment.GetFolderPath _
                            (System.Environment.SpecialFolder.Desktop)
                        Dim result As Forms.DialogResult = saveFileDialog.ShowDialog()

                        If result.ToString = "Cancel" Then Exit Function

                        CreateThumbnail(saveFileDialog.FileName, writeableBitmap)
                        ShrinkPic(saveFileDialog.FileName, 95)
                        ShowStatusInfo("Kartenausschnitt gespeichert", "Green", 1, False)

                        Return True

                    End If

                Case Else

                    Dim img = Await myMapView.ExportImageAsync()
                    Dim wbmsource As ImageSource = Await img.ToImageSourceAsync()
                    Dim writeableBitmap As WriteableBitmap = wbmsource

                    ' The name has no strIDAllgemein part. Two captures in the same second
                    ' therefore target the same path.
                    Dim strKartenname As String = strActApplicationPath & "ValtaRel_" & strActModul & "_" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".jpg"

                    CreateThumbnail(strKartenname, writeableBitmap)
                    ShrinkPic(strKartenname, 95)

                    ' A new connection is built from the current server, database and SQL login on
                    ' each call.
                    SaveMedia(lngAreaID, lngAuftragsErinnID, "", strKartenname, strActBackendPath, lngActClientID, lngActUserID, strActUsername, MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, 0, -1, 0, True)

                    ' The delete runs only after SaveMedia returns. If SaveMedia throws, the JPG
                    ' stays under the application path.
                    System.IO.File.Delete(strKartenname)

                    Return True


            End Select

        Catch ex As Exception
            ' Every failure ends here. The caller gets False, as on a cancelled save.
            MessageBox.Show(ex.ToString, "Error")
        End Try


    End Function



End Class
