Imports System.ComponentModel
Imports Esri.ArcGISRuntime.UI.Controls

' Handlers that UC_Map.xaml names and the code lacked, plus the tap selection the tap handler calls.
Partial Public Class UC_Map
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The parent menu items get the press of their sub items (PreviewMouseDown tunnels through the
    ''' parent), so the pressed sub item is looked up and its click handler run.
    ''' </summary>
    Private Sub DrawMenuItem_Click(sender As Object, e As MouseButtonEventArgs)
        Select Case PressedMenuItem(e)
            Case "MI_DrawPoint" : MI_DrawPoint_Click(sender, e)
            Case "MI_DrawLine" : MI_DrawLine_Click(sender, e)
            Case "MI_DrawPolygon" : MI_DrawPolygon_Click(sender, e)
            Case "MI_OpenDrawOwnPoi" : MI_OpenDrawOwnPoi_Click(sender, e)
        End Select
    End Sub

    Private Sub OpenMeasureMenuItem_Click(sender As Object, e As MouseButtonEventArgs)
        Select Case PressedMenuItem(e)
            Case "MI_MeasureLine" : MI_MeasureLine_Click(sender, e)
            Case "MI_MeasureArea" : MI_MeasureArea_Click(sender, e)
        End Select
    End Sub

    Private Sub OpenCutterMenuItem_Click(sender As Object, e As MouseButtonEventArgs)
        If PressedMenuItem(e) = "MI_CutterLine" Then MI_CutterLine_Click(sender, e)
    End Sub

    ' The own-POI entries are filled by LoadOwnPois; an empty menu is filled when it is opened.
    Private Sub OwnPOIMenuItem_Click(sender As Object, e As MouseButtonEventArgs)
        If PressedMenuItem(e) = "MI_OwnPOI" AndAlso MI_OwnPOI.Items.Count = 0 Then LoadOwnPois()
    End Sub

    Private Function PressedMenuItem(e As RoutedEventArgs) As String
        Dim d As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
        While d IsNot Nothing AndAlso TypeOf d IsNot MenuItem
            d = If(TypeOf d Is Visual OrElse TypeOf d Is Media3D.Visual3D, VisualTreeHelper.GetParent(d), LogicalTreeHelper.GetParent(d))
        End While
        Return If(d Is Nothing, "", CType(d, MenuItem).Name)
    End Function

    Private Sub myMapView_LayerViewStateChanged(sender As Object, e As LayerViewStateChangedEventArgs)
        brdLoading.Visibility = If(e.Status = LayerViewStatus.Loading, Visibility.Visible, Visibility.Hidden)
    End Sub

    ' The tooltip shows the attribute text (CreateMarker's strAttribute) of the marker under the mouse.
    Private Async Sub myMapView_MouseHover(sender As Object, e As MouseEventArgs)
        Dim results = Await myMapView.IdentifyGraphicsOverlaysAsync(e.GetPosition(myMapView), 5, False, 1)
        Dim g = results.SelectMany(Function(r) r.Graphics).FirstOrDefault(Function(x) x.Attributes.Count > 0)
        myMapView.ToolTip = If(g Is Nothing, Nothing, CStr(g.Attributes.Values(0) & ""))
    End Sub

    Private Sub ContextMenu_Loaded(sender As Object, e As RoutedEventArgs)
        CType(sender, ContextMenu).IsEnabled = myMapView.SketchEditor IsNot Nothing
    End Sub

    ' "SketchEditor zurücksetzen": stops a running sketch and closes the sketch borders.
    Private Sub ContextMenu_Click(sender As Object, e As RoutedEventArgs)
        If myMapView.SketchEditor.IsEnabled Then myMapView.SketchEditor.Stop()
        myMapView.SketchEditor.ClearGeometry()
        BtnSketch_Abort_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A tap on a marker selects its row in the page's Flexi grid (the marker's attribute key is the
    ''' row ID, see CreateMarker) and shows the count as MI_SearchPOIs_Click does.
    ''' </summary>
    Private Async Function SelectPOIsAsync(e As GeoViewInputEventArgs) As Task
        Dim gv As GeoView = If(bool3D, CType(MySceneView, GeoView), myMapView)
        Dim results = Await gv.IdentifyGraphicsOverlaysAsync(e.Position, 10, False, 10)
        Dim ids As New HashSet(Of String)(results.SelectMany(Function(r) r.Graphics).Where(Function(g) g.Attributes.Count > 0).Select(Function(g) CStr(g.Attributes.Keys(0))))
        If ids.Count = 0 OrElse Not DicMainPages.ContainsKey(lngActDBObjectID) Then Exit Function

        Dim clsResult As SearchPOIInformations = DicMainPages(lngActDBObjectID).Set_clsPOIInformations(New SearchPOIInformations())
        Dim dgFlexi As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi()
        If dgFlexi Is Nothing OrElse TypeOf dgFlexi.ItemsSource IsNot DataView Then Exit Function
        Dim strIDField As String = If(Len(clsResult.strMainIDFieldSpecial) <> 0, clsResult.strMainIDFieldSpecial, clsResult.strMainIDField)

        dgFlexi.SelectedItems.Clear()
        For Each rowView As DataRowView In CType(dgFlexi.ItemsSource, DataView)
            If ids.Contains(rowView(strIDField).ToString()) Then dgFlexi.SelectedItems.Add(rowView)
        Next
        If dgFlexi.SelectedItem IsNot Nothing Then dgFlexi.ScrollIntoView(dgFlexi.SelectedItem)
        TeBlo_MapInfo.Text = dgFlexi.SelectedItems.Count & " Objekte gefunden"
        Flyout_Mapinfo.IsOpen = True
    End Function
End Class
