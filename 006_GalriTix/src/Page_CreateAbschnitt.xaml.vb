' Lets the user save a geometry drawn on the map's sketch editor as a new section with a name and
' class, or attach it to an existing NK section. On initialization, two combo boxes are filled
' from SQL for the active client, and the class list also uses the active year. The tab index of
' MTC picks the save path, and each path checks its own inputs before anything is written.
Imports System.Windows.Forms
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports MahApps.Metro.Controls

Public Class Page_CreateAbschnitt

    Private Sub Page_Initialized(sender As Object, e As System.EventArgs)

        Member_Page_CreateAbschnitt = Me

        cyneren.base.SetValues.SetComboSource_Klasse(UC_Klasse.Content.children(0), "Kunde|Text", "Kunde", "Klasse", lngActClientID, conn_SQL, lngActYear)
        cyneren.base.SetValues.SetComboSource_NKAbschnitte(UC_NKAbschnitt.Content.children(0), 
                "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, conn_SQL)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)

        ' NewValue is true only when the page becomes visible, so each opening starts with no
        ' class selected and an empty name, while the NK section choice stays as it was.
        If e.NewValue Then
            UC_Klasse.Content.children(0).selectedindex = -1
            UC_Abschnitt.Content.children(0).text = ""
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        SwitchLockScreen("CreateAbschnitt", "", True)

    End Sub

    Private Sub BtnAbort_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        ' Abort takes the same path as close, and nothing is written.
        SwitchLockScreen("CreateAbschnitt", "", True)

    End Sub

    Private Sub BtnSave_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim bool_New As Boolean = False

        Dim strAbschnitt As String = UC_Abschnitt.Content.children(0).text
        Dim strClass As String = UC_Klasse.Content.children(0).text
        ' Column 1 of the selected row is read as the section ID, and -1 means nothing is
        ' selected.
        Dim lngNKAbschnittID As Long = If(UC_NKAbschnitt.Content.children(0).SelectedItem Is Nothing, -1, UC_NKAbschnitt.Content.children(0).SelectedItem.row.itemarray(1))

        ' Tab 0 creates a new section and needs a name and a class, while tab 1 needs an existing
        ' section. Any other index skips both checks and takes the update branch.
        Select Case MTC.SelectedIndex
            Case 0
                If Len(strAbschnitt) = 0 Or UC_Klasse.Content.children(0).selectedindex < 0 Then Exit Sub
                bool_New = True
            Case 1
                If lngNKAbschnittID < 0 Then Exit Sub
        End Select

        Dim geometry = Member_Page_Gmap.myMapView.SketchEditor.Geometry
        ' Without a sketch, the method returns silently, as it does when inputs are missing.
        If geometry Is Nothing Then Exit Sub
        ' Bounds are rounded outward to whole numbers, so XMin 8.2 becomes 8.1997 and is then stored as 8.
        Dim dblXMin As Long = CLng(Math.Floor(geometry.Extent.XMin - 3 / 10000))
        Dim dblXMax As Long = CLng(Math.Ceiling(geometry.Extent.XMax + 3 / 10000))
        Dim dblYMin As Long = CLng(Math.Floor(geometry.Extent.YMin - 3 / 10000))
        Dim dblYMax As Long = CLng(Math.Ceiling(geometry.Extent.YMax + 3 / 10000))

        Dim strGeometry As String = CreateGeoType(Member_Page_Gmap.myMapView.SketchEditor.Geometry)

        ' An empty geometry string ends the save without writing or closing the page.
        If Len(strGeometry) > 0 Then

            If bool_New = True Then
                ' The bounds passed are the outward-rounded extents, so XMax 12.4 becomes 13.
                cyneren.base.Telematik.WritePOI(strAbschnitt, 1, strGeometry, CInt(dblXMin), CInt(dblXMax), CInt(dblYMin), CInt(dblYMax), strClass, 1, Now.Date, 0, lngActClientID, conn_SQL, True, 0, Nothing, "", "", False)
            Else
                Dim ColValue As New Dictionary(Of String, String)
                ColValue.Add("NKGeography", strGeometry)
                ' Only the NKGeography column is replaced, and extents are not stored for existing
                ' sections.
                cyneren.base.SQL.UpdateTable("tbl NK Abschnitte", "NKAbschnittID", lngNKAbschnittID, "", ColValue, conn_SQL)
            End If

            ' The page is closed and the flags are cleared only after a write.
            SwitchLockScreen("CreateAbschnitt", "", True)

            bool_AddPOI = False
            boolCreateAbschnitt = False

            ShowEditPanel(False, False, True, False, False)

        End If

    End Sub

End Class
