' On initialization the page takes a list of TelePOI IDs from the shared ObjActOpenArgsObject. It
' then shows each POI as a checked element and draws a red marker for it on the map. Clicking an
' element's check box removes its ID and rebuilds both the list and the map from the database.
' Save and abort both only leave through SwitchLockScreen.
Imports Esri.ArcGISRuntime
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Mapping.Labeling
Imports Esri.ArcGISRuntime.Portal
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports System.Windows.Threading
Imports System.Linq
Imports ClosedXML.Excel
Imports Syncfusion.Windows.Shared
Imports Syncfusion.XlsIO.Implementation
Imports System.Web
Imports Syncfusion.Data.Extensions
Imports Syncfusion.Windows.Controls.Grid
Imports cyneren.base

Public Class SubPage_Einsatzmanager_Strassenfilter2

    Private lst As List(Of Long) = New List(Of Long)
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        strActOpenArgs = ""
        lst = ObjActOpenArgsObject
        ' The slot is cleared after the list is taken. The list is held by reference, so later
        ' removals also change that same list object.
        ObjActOpenArgsObject = Nothing
        LoadElements()
    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        Dim grapool As GraphicsOverlay = New GraphicsOverlay()
        grapool.Id = "Karteninfo_Strassenfilter"
        ' This clears every overlay on the map, not only this page's overlay, so each rebuild
        ' starts from an empty map.
        UCMap.myMapView.GraphicsOverlays.Clear()
        Dim params As List(Of String) = New List(Of String)
        ' Each ID gets one named parameter. For example, three IDs give IN (@p0,@p1,@p2), and the
        ' values are bound later instead of being written into the SQL text.
        For i As Integer = 0 To lst.Count - 1
            params.Add("@p" & i)
        Next
        Dim sql As String = "SELECT * FROM dbo.tblTelePOI WHERE TelePOIID IN (" & String.Join(",", params) & ")"
        ' With no IDs the IN list would be empty, so the query is skipped and the panel and map
        ' stay cleared.
        If lst.Count > 0 Then
        Using sqlconn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlcmd = New SqlClient.SqlCommand(sql, sqlconn)
                For i As Integer = 0 To lst.Count - 1
                    sqlcmd.Parameters.AddWithValue("@p" & i, lst(i))
                Next
                Using sqlreader = sqlcmd.ExecuteReader()
                    Do While sqlreader.Read()
                        Dim lng_ObjectNumber = sqlreader("POIGeography")
                            Dim strTitle As String = Nz(sqlreader("POIName"), "?")
                            Dim strID As String = sqlreader("TelePOIID")
                            Dim elem As UC_ElementAssigned = New UC_ElementAssigned() With {.UC_Title = strTitle, .UC_SubTitle = strID, .Tag = strID, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Collapsed, .UC_ShowMouseOverEffect = True, .UC_IsCheckBoxVisibility = Visibility.Visible, .UC_IsChecked = True}
                            ' The check box is reached by its position inside the element's
                            ' content tree, so this depends on that layout of UC_ElementAssigned.
                            Dim cb As CheckBox = elem.Content.child.children(0).children(1)
                            cb.Tag = strID
                            AddHandler cb.Click, AddressOf CB_Click
                            ' The raw POIGeography value is passed unchanged to CreateMarker.
                            UCMap.CreateMarker(strID, "", "", "", lng_ObjectNumber, 1, "red", 5, True, grapool, False, False, "", 0, "", 1)
                            SP_Elements.Children.Add(elem)

                    Loop
                End Using

            End Using
        End Using
        End If
        ' The overlay is added and the map zoomed only when at least one marker was created.
        If grapool.Graphics.Count > 0 Then
            UCMap.myMapView.GraphicsOverlays.Add(grapool)
            UCMap.ZoomIntoView()
        End If

    End Sub
    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

    End Sub


    Private Async Sub CB_Click(sender As Object, e As RoutedEventArgs)
        ' The checked state is not read, so any click removes the ID and triggers a full reload.
        lst.Remove(CLng(sender.tag))
        Me.LoadElements()
    End Sub
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Save takes the same exit as abort.
        Abort(Nothing, Nothing)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("", Me.NavigationService.Source.ToString, False)
    End Sub
End Class
