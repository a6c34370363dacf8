' Marks long stops on the map, loads sensor data on demand and fills a POI table description.
' ShowStandzeiten reads qualifying GPS points for the current user's filter, then finds matching
' point graphics in the "Karteninfo_" overlays, restyles them and adds a label graphic for each to
' the "Standzeiten" overlay. CheckAndLoadSensorik_NEW keeps DT_EinsatzSensorik_NEW loaded for the
' current MainPagePropertys.lngActID. Set_clsPOIInformations writes fixed table and field names
' onto a caller-supplied object.
Imports System.Windows.Media.Animation
Imports ValtaRel.CORE
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports Esri.ArcGISRuntime
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Mapping
Imports System.Data.SqlClient
Imports Syncfusion.Data.Extensions
Imports DotSpatial.Data
Imports OsmSharp
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Index.KdTree
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.LinkLabel
Imports System.Windows.Media.Animation.KeyTime
Imports System.Drawing
Imports System.Windows.Forms.ToolStripItem
Imports System.Windows.Markup
Imports System.Data.DataTableExtensions
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports System.Security.Cryptography

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

    Private Sub ShowStandzeiten()
        ' Maps TeleGPSID to the stop duration in rounded minutes.
        Dim Dic_Standzeiten As New Dictionary(Of Long, Long)
        ' Dauer is treated as seconds. With @Standzeit = 10 the threshold is 600, so only
        ' stationary points (speed 0) longer than 10 minutes qualify. A Dauer of 1320 becomes 22
        ' minutes. The join limits rows to the deployments in the user's filter table.
        Dim strSQL As String = "DECLARE @intMinuten AS INTEGER = @Standzeit
        SELECT [tblTeleGPS].[TeleEinsatzID]
        ,[tblTeleGPS].[TeleGPSID]
        ,ROUND(CAST([tblTeleGPS].[Dauer] AS FLOAT) /CAST(60 AS FLOAT),0) AS gerundeteMinuten
        FROM [dbo].[tblTeleGPS]
        INNER JOIN [dbo].[tmptblFlexiFilterIDUser] ON [tmptblFlexiFilterIDUser].[FlexiFilterPK] = [tblTeleGPS].[TeleEinsatzID]
        WHERE [tmptblFlexiFilterIDUser].[UserID] = @UserID
        AND [tblTeleGPS].[Geschwindigkeit] = 0
        AND [tblTeleGPS].[Dauer] > @intMinuten *60
        ORDER BY [tblTeleGPS].[TeleEinsatzID]"
        Using connEUK2 As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)

            Using sqlCmd As New SqlCommand(strSQL, connEUK2)
                sqlCmd.Parameters.AddWithValue("@UserID", Mod_Funktionen.lngActUserID)
                sqlCmd.Parameters.AddWithValue("@Standzeit", lngStandzeit)

                Using readerEUK2 = sqlCmd.ExecuteReader()

                    While readerEUK2.Read()
                        ' Add throws if the query returns the same TeleGPSID twice.
                        Dic_Standzeiten.Add(CLng(readerEUK2("TeleGPSID")), CLng(readerEUK2("gerundeteMinuten")))
                    End While

                End Using

            End Using

        End Using

        Dim PointsOverlay As GraphicsOverlay = UC_Map.myMapView.GraphicsOverlays.FirstOrDefault(Function(o) CStr(o.Id) = "Standzeiten")
        ' Old labels are cleared even when the new query finds nothing, so stale stop labels never
        ' stay visible.
        If Not IsNothing(PointsOverlay) Then PointsOverlay.Graphics.Clear()
        ' With no results, no overlay is created and no graphic is touched.
        If Dic_Standzeiten.Count <> 0 Then
            Dim lngID As Long
            PointsOverlay = UC_Map.myMapView.GraphicsOverlays.FirstOrDefault(Function(o) CStr(o.Id) = "Standzeiten")
            If PointsOverlay Is Nothing Then
                'Graphik erzeugen, falls kein Overlay vorhanden ist
                PointsOverlay = New GraphicsOverlay With {.Id = "Standzeiten", .MinScale = 15000}
                UC_Map.myMapView.GraphicsOverlays.Add(PointsOverlay)
            End If

            ' Only overlays whose Id starts with "Karteninfo_" are scanned for the GPS point
            ' graphics.
            For i = 0 To UC_Map.myMapView.GraphicsOverlays.Count - 1
                If Strings.Left(UC_Map.myMapView.GraphicsOverlays(i).Id, 11) = "Karteninfo_" Then
                    For j = 0 To UC_Map.myMapView.GraphicsOverlays(i).Graphics.Count - 1
                        Dim gr = UC_Map.myMapView.GraphicsOverlays(i).Graphics(j)
                        ' The graphic's first attribute key serves as its TeleGPSID for the
                        ' lookup.
                        If Dic_Standzeiten.ContainsKey(gr.Attributes.Keys(0)) Then
                            lngID = gr.Attributes.Keys(0)

                            gr.IsSelected = True

                            ' Assumes each matched graphic uses a SimpleMarkerSymbol. The marker
                            ' is enlarged and recoloured in place.
                            Dim sym = CType(gr.Symbol, SimpleMarkerSymbol)
                            sym.Color = ColorTranslator.FromHtml(clsThememanager.Default_Yellow.ToString())
                            sym.Size = 22.5
                            ' With the marker size of 22.5, OffsetY is 11.25 + 17.5 = 28.75, so
                            ' the label sits clear of the marker.
                            Dim txt = New TextSymbol With {
                                .Text = "Standzeit: ca. " & Dic_Standzeiten(lngID) & " Minuten",
                                .Color = ColorTranslator.FromHtml(clsThememanager.Default_Black.ToString()),
                                .Size = 9,
                                .BackgroundColor = ColorTranslator.FromHtml(clsThememanager.Default_Yellow.ToString()),
                                .HorizontalAlignment = Esri.ArcGISRuntime.Symbology.HorizontalAlignment.Right,
                                .VerticalAlignment = Esri.ArcGISRuntime.Symbology.VerticalAlignment.Bottom,
                                .OffsetY = (sym.Size / 2) + 17.5,
                                .OutlineColor = ColorTranslator.FromHtml(clsThememanager.Default_Black.ToString()),
                                .OutlineWidth = 0
                            }

                            Dim txtBack = txt
                            ' The label becomes its own graphic at the same geometry in the
                            ' "Standzeiten" overlay, so clearing that overlay removes only the
                            ' labels.
                            Dim graph1 = New Graphic(gr.Geometry, txtBack)
                            PointsOverlay.Graphics.Add(graph1)
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub CheckAndLoadSensorik_NEW()
        ' Nothing means the table has not been loaded yet.
        If IsNothing(DT_EinsatzSensorik_NEW) Then
            Using connEUK2 As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                DT_EinsatzSensorik_NEW = cyneren.base.Telematik.LoadSensorik_NEW("DT_EinsatzSensorik_NEW", Mod_Funktionen.lngActUserID, connEUK2)
            End Using

        ElseIf DT_EinsatzSensorik_NEW.Select("TeleEinsatzID = " & MainPagePropertys.lngActID).Length = 0 Then
            Using connEUK2 As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
                DT_EinsatzSensorik_NEW = cyneren.base.Telematik.LoadSensorik_NEW("DT_EinsatzSensorik_NEW", Mod_Funktionen.lngActUserID, connEUK2)
            End Using

        End If
    End Sub


    ''' <summary>
    ''' The untyped parameter is late-bound. Any object with these members works, and the same
    ''' object is returned after being filled.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos)
        ' The POI table supplies coordinates directly as X/Y fields and a geometry type. It has no
        ' geometry string, and the coordinates need no conversion.
        clsInfos.HasXY = True
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = False
        clsInfos.strMainTable = "tblTelePOI"
        clsInfos.strMainIDField = "TelePOIID"
        clsInfos.strTableField_Y = "LatitudeMax"
        clsInfos.strTableField_X = "LongitudeMax"
        clsInfos.strTableField_Geostring = "geomString"
        clsInfos.strTableField_GeoType = "POIGeography"
        Return clsInfos

    End Function
End Class
