' Handles a user's own POIs on the map control: it opens sketch mode for drawing them, switches to
' the edit page, deletes a whole group or one entry from tblGISKartenInfos and redraws the group,
' and zooms a MapView to the combined extent of its visible overlay graphics. Every click handler
' first awaits CheckGIS(lngActGISVersion, 3) and stops when that returns False. Both delete
' handlers follow the same order: confirm in a Ja/Nein dialog, run the DELETE on a connection that
' is disposed right away, then call ResetOwnPOIs and ShowOwnPOIs with the button's Tag, and
' finally hide the attributes panel.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls

Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Me.MyExtraWindow"

    ''' <summary>
    ''' Runs only while boolAllowUC_Map is True. The sketch border and the blur go on the UC_Map
    ''' that DicMainPages holds for lngActDBObjectID, while the multipoint button, the
    ''' boolDrawOwnPois flag and the attributes panel change on this instance.
    ''' </summary>
    Private Async Sub MI_OpenDrawOwnPoi_Click(sender As Object, e As RoutedEventArgs)


        If boolAllowUC_Map = True Then
            If Await CheckGIS(lngActGISVersion, 3) = False Then
                Exit Sub
            End If


            Dim mymap As UC_Map = DicMainPages(lngActDBObjectID).getUC_Map

            mymap.brdSketch.Visibility = Visibility.Visible
            ' One BlurEffect with radius 20 is shared by both the map view and TeBloArea, and the
            ' map settings panel is collapsed.
            Dim blur = New BlurEffect With
        {
            .Radius = 20
        }
            mymap.myMapView.Effect = blur
            mymap.brdMapSettings.Visibility = Visibility.Collapsed
            mymap.TeBloArea.Effect = blur
            Me.btnSketch_AddMultiPoint.Visibility = Visibility.Collapsed
            Me.boolDrawOwnPois = True
            Me.brdAttibutes.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

#Region "Yellow POIs"

    Private Async Sub btnEditOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = False Then
            Exit Sub
        End If
        boolEditOwnPois = True
        ' Sets boolEditOwnPois before the lock screen loads the own-POI page.
        SwitchLockScreen("OwnPOI", "/ValtaRel;component/Main/Pages/Page_MapOwnPOI.xaml", True)

    End Sub

#End Region

#Region "DelteOwnPOI"

    Private Async Sub btnDeleteAllOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = False Then
            Exit Sub
        End If

        MI_OwnPOI.Focus()
        ' The button's Tag carries the layer group title, which is used for the dialog text, the
        ' DELETE filter and the redraw.
        Dim cap As String = sender.tag & " löschen"
        Dim txt As String = "Möchten Sie die Layergruppe " & sender.tag & " wirklich löschen?"
        Dim box As Boolean = Await ShowMessageBox(CurrentWindow, cap, txt, "Ja", "Nein", "", "", MessageBoxImage.None)

        If box = True Then
            Using mySQLConnection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Removes every row whose Title matches the group. Single quotes are doubled, so a
                ' Tag of A'B becomes 'A''B' in the SQL.
                strSQL = "DELETE FROM tblGISKartenInfos
                WHERE Title='" & Replace(CStr(sender.tag), "'", "''") & "'"
                cyneren.base.SQL.ExecuteSQLString(strSQL, mySQLConnection, 0, Nothing)
            End Using
            ' The reset and the redraw run after the Using block has closed the connection, with
            ' the Tag passed as the group and the current label setting.
            Me.ResetOwnPOIs(sender.tag, Nothing)
            Me.ShowOwnPOIs(sender.tag, Me.boolShowLabels)
            Me.brdAttibutes.Visibility = Visibility.Collapsed
        End If


    End Sub

    Private Async Sub btnDeleteOwnPOI_Click(sender As Object, e As RoutedEventArgs)
        If Await CheckGIS(lngActGISVersion, 3) = False Then
            Exit Sub
        End If
        Dim cap As String = sender.tag & " löschen"
        Dim txt As String = "Möchten Sie den ausgewählten Layer der Gruppe " & sender.tag & " wirklich löschen?"
        Dim box As Boolean = Await ShowMessageBox(CurrentWindow, cap, txt, "Ja", "Nein", "", "", MessageBoxImage.None)
        If box = True Then
            Using mySQLConnection As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Removes only the row whose KartInfoID equals lngEditOwnPois_ID. The Tag here
                ' serves only the dialog and the group refresh.
                strSQL = "DELETE FROM tblGISKartenInfos
                WHERE KartInfoID=" & Me.lngEditOwnPois_ID & ""
                cyneren.base.SQL.ExecuteSQLString(strSQL, mySQLConnection, 0, Nothing)
            End Using
            ResetOwnPOIs(sender.tag, Nothing)
            Me.ShowOwnPOIs(sender.tag, Me.boolShowLabels)
            Me.brdAttibutes.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

#Region "Zoom Extend to all Features"

    Public Async Function ZoomToAllOverlayGraphicsAsync(myMapView As MapView) As Task
        ' Returns without doing anything when there is no view or no overlay collection. The map
        ' is loaded first if it is not loaded yet.
        If myMapView Is Nothing OrElse myMapView.GraphicsOverlays Is Nothing Then Return

        ' Sicherstellen, dass die Karte im Speicher ist
        If myMapView.Map IsNot Nothing AndAlso myMapView.Map.LoadStatus <> LoadStatus.Loaded Then
            Await myMapView.Map.LoadAsync()
        End If

        Dim centroid As MapPoint = Nothing
        Dim envBuilder As EnvelopeBuilder = Nothing
        Dim hasExtents As Boolean = False

        ' OfType drops any entry that is not a GraphicsOverlay, and hidden overlays are skipped.
        For Each ov As GraphicsOverlay In myMapView.GraphicsOverlays.OfType(Of GraphicsOverlay)()
            If ov Is Nothing OrElse ov.Graphics Is Nothing OrElse Not ov.IsVisible Then Continue For

            For Each g As Graphic In ov.Graphics
                If g Is Nothing OrElse g.Geometry Is Nothing Then Continue For

                Dim geom = g.Geometry
                Dim env = geom.Extent

                ' Extents with NaN bounds, as empty geometries report, are left out of both the
                ' centroid and the union.
                If env Is Nothing OrElse Double.IsNaN(env.XMax) OrElse Double.IsNaN(env.YMax) Then Continue For

                ' Wir merken uns einen repräsentativen Punkt
                If centroid Is Nothing Then
                    If TypeOf geom Is MapPoint Then
                        centroid = CType(geom, MapPoint)
                    Else
                        centroid = env.GetCenter()
                    End If
                End If

                ' The first extent seeds the builder, and each later extent is unioned into it.
                If envBuilder Is Nothing Then
                    envBuilder = New EnvelopeBuilder(env)
                Else
                    envBuilder.UnionOf(env)
                End If

                hasExtents = True
            Next
        Next

        If Not hasExtents Then Return

        Dim finalEnv = envBuilder.ToGeometry()

        ' Wenn die Ausdehnung degeneriert ist (alles liegt direkt übereinander – z.B. nur ein Punkt),
        ' dann nur zentrieren statt Grenzen setzen
        If finalEnv.Width <= 0 OrElse finalEnv.Height <= 0 Then
            Dim center = finalEnv.GetCenter()
            If center IsNot Nothing Then
                Await myMapView.SetViewpointCenterAsync(center, 5000) ' Zoom-Level anpassen falls nötig
            ElseIf centroid IsNot Nothing Then
                Await myMapView.SetViewpointCenterAsync(centroid, 5000)
            End If
        Else
            Await myMapView.SetViewpointGeometryAsync(finalEnv, 25) ' kleiner Rand
        End If
    End Function

#End Region

#Region "DeleteSelectGraphics"

    Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

End Class
