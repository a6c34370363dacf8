' Rebuilds the legend panel of the main window from the graphics overlays whose IDs (minus the
' "Karteninfo_" prefix) appear in lstCheckedKarteninfos, using the scene view in 3D mode and the
' map view otherwise. Each ordinary overlay gets one row with a colour swatch, its name and its
' count of non-text graphics. Overlays whose ID starts with "Karteninfo_Einsatz " are treated as a
' group: only the first one builds a table. That table sums rows of DataTable_Legende by type,
' across all checked IDs. Each of its rows has an eye button wired to SetOpacityLegende. The
' shared counter myint and the running object total then decide whether the legend flyout is
' shown.
Imports System.Drawing.Imaging.ImageCodecInfo
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime

Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Symbology.PictureMarkerSymbol
Imports Esri.ArcGISRuntime.Tasks.Geoprocessing
Imports MahApps.Metro.Controls
Imports System.Reflection
Imports System.ComponentModel
Imports GalriTix.ModDeclarations
Imports Esri.ArcGISRuntime.Tasks
Imports Esri.ArcGISRuntime.Tasks.Tiling
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO
Imports System.Net.Mail
Imports cyneren.base
Imports Colors = cyneren.base.Colors
Imports Esri.ArcGISRuntime.Toolkit.UI

Partial Module ModFunctions

    ''' <summary>
    ''' Clears SP_Legende and fills it again from scratch, so calling it repeatedly never stacks
    ''' duplicate rows. It reads the module state lstCheckedKarteninfos, bool3D, DataTable_Legende
    ''' and DicTeleEinsatzTypColors. It also empties lstLegendeInvisibleObjects.
    ''' </summary>
    Public Sub UpdateLegende()
        Member_MainWindows.SP_Legende.Children.Clear()

        ' With nothing checked, the legend, POI-info and drive flyouts are all closed and
        ' RemoveTimeSpanSymbols(False) runs before returning, so none of the code below runs on an
        ' empty selection.
        If lstCheckedKarteninfos.Count = 0 Then
            Member_MainWindows.FlyoutLegende.IsOpen = False
            Member_MainWindows.FlyoutPoiInfo.IsOpen = False
            Member_MainWindows.FlyoutDrive.IsOpen = False
            RemoveTimeSpanSymbols(False)
            Exit Sub
        End If

        ' sp_linebrush and shapemode are overwritten for each non-text graphic, so after an
        ' overlay's loop they hold the colour and symbol kind of its last non-text graphic; they
        ' are not reset between overlays.
        Dim sp_linebrush As New SolidColorBrush
        ' 1 = SimpleMarkerSymbol, 2 = SimpleLineSymbol, 3 = any other non-text symbol; it starts
        ' at 0, which the swatch code treats like 3.
        Dim shapemode As Byte
        Dim Einsatztrue As Boolean = False
        ' Set to False after the first Einsatz overlay has produced the type table, so later
        ' Einsatz overlays are skipped.
        Dim boolFirstEinsatzOverlay As Boolean = True
        Dim strLastOverlayId As String = ""
        ' Holds the distinct symbol kinds (1, 2, 3) found in the current overlay; more than one
        ' entry marks the overlay as mixed and prefixes its name with "*".
        Dim lyrinfoDB As New List(Of Long)
        ' Besides counting processed overlays, myint is reused as the loop index when building
        ' QueryString, so after that loop it equals lstCheckedKarteninfos.Count; the final check
        ' only needs it to be at least 1.
        Dim myint As Integer = 0
        Dim ObjektenCount As Long = 0
        ' Running total over all matched overlays, Einsatz overlays included, shown in
        ' TeBloLegende at the end.
        Dim GesamtObjekteImPaneli As Long = 0

        If bool3D = True Then
            For Each myoverlayitem As GraphicsOverlay In Member_Page_Gmap.MySceneView.GraphicsOverlays
                ' The overlay ID with "Karteninfo_" removed must equal a checked entry exactly,
                ' e.g. overlay "Karteninfo_Einsatz 42" matches the entry "Einsatz 42".
                If lstCheckedKarteninfos.Contains(Replace(myoverlayitem.Id, "Karteninfo_", "")) Then ' it is a Karteninfo

                    ObjektenCount = 0

                    ' An ID such as "Karteninfo_Einsatz 42" splits on the space into
                    ' "Karteninfo_Einsatz" and "42"; only that exact first token flags the overlay
                    ' as Einsatz, and IDs without a space never do.
                    If Split(myoverlayitem.Id, " ").Count > 1 Then
                        If Split(myoverlayitem.Id, " ")(0) = "Karteninfo_Einsatz" Then
                            Dim Info As Long = Split(myoverlayitem.Id, " ")(1) 'nur ID
                            Einsatztrue = True
                        Else
                            Einsatztrue = False
                        End If

                    Else
                        Einsatztrue = False
                    End If

                    For Each GraphicItem As Graphic In myoverlayitem.Graphics
                        ' The symbol kind is tested by runtime type name; text labels are left out
                        ' of the counts and of the swatch.
                        If GraphicItem.Symbol.GetType.Name <> "TextSymbol" Then
                            Dim sp As Symbol = GraphicItem.Symbol

                            ' In the 3D branch lyrinfoDB is reset here, when the first non-text
                            ' graphic of a new overlay ID is reached, rather than at the start of
                            ' each overlay.
                            If strLastOverlayId <> myoverlayitem.Id Then
                                lyrinfoDB.Clear()
                                strLastOverlayId = myoverlayitem.Id
                            End If

                            If GraphicItem.Symbol.GetType.Name = "SimpleMarkerSymbol" Then
                                If lyrinfoDB.Contains(1) = False Then lyrinfoDB.Add(1)
                                shapemode = 1
                                ' Color.FromRgb keeps only red, green and blue, so the swatch is
                                ' always opaque even when the map symbol is semi-transparent.
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleMarkerSymbol).Color.R, CType(sp, SimpleMarkerSymbol).Color.G, CType(sp, SimpleMarkerSymbol).Color.B))
                            ElseIf GraphicItem.Symbol.GetType.Name = "SimpleLineSymbol" Then
                                If lyrinfoDB.Contains(2) = False Then lyrinfoDB.Add(2)
                                shapemode = 2
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleLineSymbol).Color.R, CType(sp, SimpleLineSymbol).Color.G, CType(sp, SimpleLineSymbol).Color.B))
                            Else 'SimpleFillSymbol
                                If lyrinfoDB.Contains(3) = False Then lyrinfoDB.Add(3)
                                shapemode = 3
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleFillSymbol).Color.R, CType(sp, SimpleFillSymbol).Color.G, CType(sp, SimpleFillSymbol).Color.B))
                            End If
                            ' ObjektenCount is per overlay (reset at the top of the overlay),
                            ' while GesamtObjekteImPaneli keeps growing across all overlays.
                            ObjektenCount += 1
                            GesamtObjekteImPaneli += 1
                        End If

                    Next


                    ' Ordinary overlay: one legend row built from the last symbol seen.
                    If Einsatztrue = False Then


                        Dim sp_mync As New StackPanel
                        sp_mync.Orientation = Orientation.Horizontal
                        sp_mync.Margin = New Thickness(0, 5, 0, 0)

                        Dim myborder As New Border
                        ' shapemode is a Byte compared with a string literal; the string is
                        ' converted to a number, so 1 matches a marker and 2 a line. Marker kind
                        ' draws a 12x12 circle filled with the symbol colour.
                        If shapemode = "1" Then
                            myborder.Height = 12
                            myborder.Width = myborder.Height
                            myborder.CornerRadius = New CornerRadius(myborder.Height)
                            myborder.Background = sp_linebrush
                            myborder.BorderThickness = New Thickness(1)
                            myborder.BorderBrush = Colors.Default_Black
                        ElseIf shapemode = "2" Then
                            myborder.Height = 6
                            myborder.Width = 12
                            myborder.Background = sp_linebrush
                            myborder.BorderThickness = New Thickness(1)
                            myborder.BorderBrush = Colors.Default_Black
                        Else
                            myborder.Height = 6
                            myborder.Width = 12
                            myborder.Background = Nothing
                            myborder.BorderThickness = New Thickness(2)
                            myborder.BorderBrush = sp_linebrush
                            myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center

                        End If
                        myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center
                        myborder.Margin = New Thickness(0, 0, 5, 0)
                        myborder.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        sp_mync.Children.Add(myborder)

                        ' The name is shown without its "Karteninfo_" prefix, limited to 190
                        ' pixels and cut with an ellipsis when longer.
                        Dim ta As New Controls.TextBlock
                        ta.Text = Replace(myoverlayitem.Id, "Karteninfo_", "")
                        ta.TextTrimming = TextTrimming.CharacterEllipsis

                        ' E.g. an overlay holding both points and polygons has lyrinfoDB {1, 3}
                        ' and shows "*Name"; the swatch still reflects only the last graphic.
                        If lyrinfoDB.Count > 1 Then ta.Text = "*" + ta.Text
                        ta.FontSize = 12
                        ta.Foreground = Colors.Default_Black
                        ta.Width = 190
                        sp_mync.Children.Add(ta)

                        ' Empty zero-width text block whose only effect is its 5-pixel right
                        ' margin before the count.
                        ta = New Controls.TextBlock
                        ta.Text = ""
                        ta.FontSize = 12

                        ta.Foreground = Colors.Default_Black
                        ta.Width = 0
                        ta.Margin = New Thickness(0, 0, 5, 0)
                        sp_mync.Children.Add(ta)

                        ta = New Controls.TextBlock
                        ' "N0" formats with group separators and no decimals for the current
                        ' culture, e.g. 1234 becomes "1,234 Objekte" in an English culture.
                        ta.Text = ObjektenCount.ToString("N0") & " Objekte"
                        ta.FontSize = 12
                        ta.Foreground = Colors.Default_Black
                        sp_mync.Children.Add(ta)

                        Member_MainWindows.SP_Legende.Children.Add(sp_mync)

                    Else

                        ' All checked Einsatz IDs are summarised together in one table, so it is
                        ' built only once, on the first Einsatz overlay found.
                        If boolFirstEinsatzOverlay = True Then


                            ' Collects the second space-separated token of every checked entry
                            ' that contains a space, not just Einsatz ones, e.g. "Einsatz 42" and
                            ' "Einsatz 43" give "42,43,".
                            Dim QueryString As String = ""
                            For myint = 0 To lstCheckedKarteninfos.Count - 1
                                If Split(lstCheckedKarteninfos(myint), " ").Count > 1 Then
                                    QueryString = QueryString + Split(lstCheckedKarteninfos(myint), " ")(1) + ","
                                End If
                            Next
                            ' Drops the trailing comma, turning "42,43," into "42,43".
                            QueryString = Microsoft.VisualBasic.Left(QueryString, Len(QueryString) - 1)


                            ' Only the keys of mydic are used, as a set of types already seen.
                            ' TypListe, ListKm and ListStd are parallel lists in first-seen
                            ' order.
                            Dim mydic As New Dictionary(Of String, Double)

                            Dim TypListe As New List(Of String)
                            Dim ListKm As New List(Of Double)
                            Dim ListStd As New List(Of Double)


                            Dim myeinsatzcounter As Long = 0
                            ' The IDs are matched as exact strings against column 0 of each row
                            ' converted with CStr, so "42" does not match "042".
                            Dim arrQuery = Split(QueryString, ",")
                            For icount = 0 To DataTable_Legende.Rows.Count - 1

                                ' Column 0 is the ID, column 1 the type, column 2 km and column 3
                                ' hours, as used below.
                                If Array.IndexOf(arrQuery, CStr(DataTable_Legende.Rows(icount)(0))) >= 0 Then

                                    ' Groups by type: a new type is appended to all three lists at
                                    ' the same index, and a repeated type adds its km and hours at
                                    ' the index found by TypListe.IndexOf. E.g. rows
                                    ' (42,A,10,0.5), (42,B,3,0.2), (43,A,5,0.25) give A 15 km 0.75
                                    ' Std and B 3 km 0.2 Std, in that order.
                                    If mydic.ContainsKey(DataTable_Legende.Rows(icount)(1)) Then

                                        Dim icount2 As Long = TypListe.IndexOf(DataTable_Legende.Rows(icount)(1))
                                        ListKm(icount2) += DataTable_Legende.Rows(icount)(2)
                                        ListStd(icount2) += DataTable_Legende.Rows(icount)(3)
                                    Else
                                        mydic.Add(DataTable_Legende.Rows(icount)(1), DataTable_Legende.Rows(icount)(2))
                                        TypListe.Add(DataTable_Legende.Rows(icount)(1))
                                        ListKm.Add(DataTable_Legende.Rows(icount)(2))
                                        ListStd.Add(DataTable_Legende.Rows(icount)(3))
                                        myeinsatzcounter += 1
                                    End If

                                End If
                            Next

                            ' One row per type, in the order in which the types were first seen in
                            ' DataTable_Legende.
                            For icount = 0 To TypListe.Count - 1
                                Dim sp_mync As New StackPanel
                                sp_mync.Orientation = Orientation.Horizontal
                                sp_mync.Margin = New Thickness(0, 5, 0, 0)

                                Dim myborder As New Border
                                myborder.Height = 12
                                myborder.Width = myborder.Height
                                myborder.CornerRadius = New CornerRadius(myborder.Height)
                                myborder.BorderThickness = New Thickness(1)
                                myborder.BorderBrush = Colors.Default_Black

                                myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center

                                myborder.Margin = New Thickness(0, 0, 5, 0)
                                myborder.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                                ' The swatch colour comes from DicTeleEinsatzTypColors looked up
                                ' by type name, so every type in the data needs an entry there.
                                myborder.Background = DicTeleEinsatzTypColors(TypListe(icount))
                                sp_mync.Children.Add(myborder)

                                Dim t2 As New TextBlock
                                t2.Text = TypListe(icount)
                                t2.FontSize = 12
                                t2.Width = 120
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)

                                t2 = New TextBlock
                                ' Rounded to two decimals before the culture-dependent string
                                ' conversion, e.g. 3.14159 shows as "3.14 km".
                                t2.Text = Math.Round(ListKm(icount), 2) & " km"
                                t2.ToolTip = "km ohne Standzeit"
                                t2.FontSize = 12
                                t2.Width = 65
                                t2.Margin = New Thickness(5, 0, 5, 0)
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)

                                t2 = New TextBlock
                                t2.Text = Math.Round(ListStd(icount), 2) & " Std."
                                t2.ToolTip = "Std. ohne Standzeit"
                                t2.FontSize = 12
                                t2.Width = 65
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)


                                ' The type name is stored in the Tag of both the row and its
                                ' button, so the click handler can tell which type was clicked.
                                sp_mync.Tag = TypListe(icount)

                                Dim mybutt As New Controls.Button()

                                Dim mysource1 As New ImageBrush
                                ' The eye icon is loaded from the application's own resources
                                ' through a WPF pack URI.
                                mysource1.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/eye (2).png"))
                                mybutt.Background = mysource1

                                mybutt.Tag = TypListe(icount)
                                mybutt.Width = 18
                                mybutt.Margin = New Thickness(2.5, 0, 0, 0)
                                Dim myresourcestyle As Style
                                ' FindResource throws if the named style cannot be found in the
                                ' application resources.
                                myresourcestyle = Application.Current.FindResource("CynerenStyle_ButtonDefault")
                                mybutt.Style = myresourcestyle
                                ' Each eye button routes its click to SetOpacityLegende, which
                                ' receives the button as sender with the type name in its Tag.
                                AddHandler mybutt.Click, AddressOf SetOpacityLegende
                                sp_mync.Children.Add(mybutt)



                                Member_MainWindows.SP_Legende.Children.Add(sp_mync)

                            Next

                            ' Any further Einsatz overlays in this pass now take the Continue For
                            ' path below.
                            boolFirstEinsatzOverlay = False

                        Else
                            ' Skips the myint increment for later Einsatz overlays, but their
                            ' graphics have already been added to GesamtObjekteImPaneli above.
                            Continue For
                        End If

                    End If
                    ' After the Einsatz branch this adds one to the value left by the QueryString
                    ' loop, e.g. 3 checked entries leave myint at 4.
                    myint += 1
                End If
            Next


        Else
            ' The 2D branch repeats the 3D logic over the map view's overlays.
            For Each myoverlayitem As GraphicsOverlay In Member_Page_Gmap.myMapView.GraphicsOverlays
                If lstCheckedKarteninfos.Contains(Replace(myoverlayitem.Id, "Karteninfo_", "")) Then ' it is a Karteninfo
                    ObjektenCount = 0
                    ' Unlike the 3D branch, lyrinfoDB is reset at the start of every matched
                    ' overlay, even one holding only text graphics.
                    lyrinfoDB.Clear()

                    If Split(myoverlayitem.Id, " ").Count > 1 Then
                        If Split(myoverlayitem.Id, " ")(0) = "Karteninfo_Einsatz" Then
                            Dim Info As Long = Split(myoverlayitem.Id, " ")(1) 'nur ID
                            Einsatztrue = True
                        Else
                            Einsatztrue = False
                        End If

                    Else
                        Einsatztrue = False
                    End If

                    Dim myIt As Graphic
                    For Each GraphicItem As Graphic In myoverlayitem.Graphics
                        myIt = New Graphic
                        ' As in 3D, text symbols are excluded and the remaining kinds decide
                        ' shapemode and the swatch colour.
                        If GraphicItem.Symbol.GetType.Name <> "TextSymbol" Then
                            Dim sp As Symbol = GraphicItem.Symbol

                            If GraphicItem.Symbol.GetType.Name = "SimpleMarkerSymbol" Then
                                If lyrinfoDB.Contains(1) = False Then lyrinfoDB.Add(1)
                                shapemode = 1
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleMarkerSymbol).Color.R, CType(sp, SimpleMarkerSymbol).Color.G, CType(sp, SimpleMarkerSymbol).Color.B))
                            ElseIf GraphicItem.Symbol.GetType.Name = "SimpleLineSymbol" Then
                                If lyrinfoDB.Contains(2) = False Then lyrinfoDB.Add(2)
                                shapemode = 2
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleLineSymbol).Color.R, CType(sp, SimpleLineSymbol).Color.G, CType(sp, SimpleLineSymbol).Color.B))
                            Else 'SimpleFillSymbol
                                If lyrinfoDB.Contains(3) = False Then lyrinfoDB.Add(3)
                                shapemode = 3
                                sp_linebrush = New SolidColorBrush(Color.FromRgb(CType(sp, SimpleFillSymbol).Color.R, CType(sp, SimpleFillSymbol).Color.G, CType(sp, SimpleFillSymbol).Color.B))
                            End If
                            ObjektenCount += 1
                            GesamtObjekteImPaneli += 1
                        End If
                    Next


                    ' Same ordinary-overlay row layout as in the 3D branch.
                    If Einsatztrue = False Then
                        Dim sp_mync As New StackPanel
                        sp_mync.Orientation = Orientation.Horizontal
                        sp_mync.Margin = New Thickness(0, 5, 0, 0)

                        Dim myborder As New Border
                        ' Marker circle, line bar or outlined rectangle, chosen as in the 3D
                        ' branch from the kind of the last non-text graphic.
                        If shapemode = "1" Then
                            myborder.Height = 12
                            myborder.Width = myborder.Height
                            myborder.CornerRadius = New CornerRadius(myborder.Height)
                            myborder.Background = sp_linebrush
                            myborder.BorderThickness = New Thickness(1)
                            myborder.BorderBrush = Colors.Default_Black
                        ElseIf shapemode = "2" Then
                            myborder.Height = 6
                            myborder.Width = 12
                            myborder.Background = sp_linebrush
                            myborder.BorderThickness = New Thickness(1)
                            myborder.BorderBrush = Colors.Default_Black
                        Else
                            myborder.Height = 6
                            myborder.Width = 12
                            myborder.Background = Nothing
                            myborder.BorderThickness = New Thickness(2)
                            myborder.BorderBrush = sp_linebrush
                            myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center

                        End If
                        myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center
                        myborder.Margin = New Thickness(0, 0, 5, 0)
                        myborder.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        sp_mync.Children.Add(myborder)

                        Dim ta As New Controls.TextBlock
                        ta.Text = Replace(myoverlayitem.Id, "Karteninfo_", "")
                        ta.TextTrimming = TextTrimming.CharacterEllipsis
                        ' The asterisk marks an overlay that mixes symbol kinds, as in 3D.
                        If lyrinfoDB.Count > 1 Then ta.Text = "*" + ta.Text
                        ta.FontSize = 12
                        ta.Foreground = Colors.Default_Black
                        ta.Width = 190
                        sp_mync.Children.Add(ta)

                        ta = New Controls.TextBlock
                        ta.Text = ""
                        ta.FontSize = 12
                        ta.Foreground = Colors.Default_Black
                        ta.Width = 0
                        ta.Margin = New Thickness(0, 0, 5, 0)
                        sp_mync.Children.Add(ta)

                        ta = New Controls.TextBlock
                        ta.Text = ObjektenCount.ToString("N0") & " Objekte"
                        ta.FontSize = 12
                        ta.Foreground = Colors.Default_Black
                        sp_mync.Children.Add(ta)

                        Member_MainWindows.SP_Legende.Children.Add(sp_mync)

                    Else

                        ' Only the first Einsatz overlay in the map view builds the type table.
                        If boolFirstEinsatzOverlay = True Then


                            Dim QueryString As String = ""
                            For myint = 0 To lstCheckedKarteninfos.Count - 1
                                If Split(lstCheckedKarteninfos(myint), " ").Count > 1 Then
                                    QueryString = QueryString + Split(lstCheckedKarteninfos(myint), " ")(1) + ","
                                End If
                            Next
                            QueryString = Microsoft.VisualBasic.Left(QueryString, Len(QueryString) - 1)


                            Dim mydic As New Dictionary(Of String, Double)
                            Dim TypListe As New List(Of String)
                            Dim ListKm As New List(Of Double)
                            Dim ListStd As New List(Of Double)


                            Dim myeinsatzcounter As Long = 0
                            Dim arrQuery = Split(QueryString, ",")
                            ' Aggregates DataTable_Legende rows for the collected IDs by type,
                            ' summing km and hours into the parallel lists, as in the 3D branch.
                            For icount = 0 To DataTable_Legende.Rows.Count - 1

                                If Array.IndexOf(arrQuery, CStr(DataTable_Legende.Rows(icount)(0))) >= 0 Then

                                    If mydic.ContainsKey(DataTable_Legende.Rows(icount)(1)) Then

                                        Dim icount2 As Long = TypListe.IndexOf(DataTable_Legende.Rows(icount)(1))
                                        ListKm(icount2) += DataTable_Legende.Rows(icount)(2)
                                        ListStd(icount2) += DataTable_Legende.Rows(icount)(3)
                                    Else
                                        mydic.Add(DataTable_Legende.Rows(icount)(1), DataTable_Legende.Rows(icount)(2))
                                        TypListe.Add(DataTable_Legende.Rows(icount)(1))
                                        ListKm.Add(DataTable_Legende.Rows(icount)(2))
                                        ListStd.Add(DataTable_Legende.Rows(icount)(3))
                                        myeinsatzcounter += 1
                                    End If

                                End If
                            Next

                            ' One row per aggregated type, with swatch, name, km, hours and an eye
                            ' button.
                            For icount = 0 To TypListe.Count - 1
                                Dim sp_mync As New StackPanel
                                sp_mync.Orientation = Orientation.Horizontal
                                sp_mync.Margin = New Thickness(0, 5, 0, 0)

                                Dim myborder As New Border
                                myborder.Height = 12
                                myborder.Width = myborder.Height
                                myborder.CornerRadius = New CornerRadius(myborder.Height)
                                myborder.BorderThickness = New Thickness(1)
                                myborder.BorderBrush = Colors.Default_Black

                                myborder.VerticalAlignment = System.Windows.VerticalAlignment.Center

                                myborder.Margin = New Thickness(0, 0, 5, 0)
                                myborder.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                                ' The type must exist as a key in DicTeleEinsatzTypColors for its
                                ' swatch to be coloured.
                                myborder.Background = DicTeleEinsatzTypColors(TypListe(icount))
                                sp_mync.Children.Add(myborder)

                                Dim t2 As New TextBlock
                                t2.Text = TypListe(icount)
                                t2.FontSize = 12
                                t2.Width = 120
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)

                                t2 = New TextBlock
                                t2.Text = Math.Round(ListKm(icount), 2) & " km"
                                t2.ToolTip = "km ohne Standzeit"
                                t2.FontSize = 12
                                t2.Width = 65
                                t2.Margin = New Thickness(5, 0, 5, 0)
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)

                                t2 = New TextBlock
                                t2.Text = Math.Round(ListStd(icount), 2) & " Std."
                                t2.ToolTip = "Std. ohne Standzeit"
                                t2.FontSize = 12
                                t2.Width = 65
                                t2.Foreground = Colors.Default_Black
                                sp_mync.Children.Add(t2)

                                sp_mync.Tag = TypListe(icount)


                                Dim mybutt As New Controls.Button()

                                Dim mysource1 As New ImageBrush
                                mysource1.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/eye (2).png"))
                                mybutt.Background = mysource1

                                mybutt.Tag = TypListe(icount)
                                mybutt.Width = 18
                                mybutt.Margin = New Thickness(2.5, 0, 0, 0)
                                Dim myresourcestyle As Style
                                myresourcestyle = Application.Current.FindResource("CynerenStyle_ButtonDefault")
                                mybutt.Style = myresourcestyle
                                ' Same click wiring as in 3D; the button's Tag carries the type
                                ' name.
                                AddHandler mybutt.Click, AddressOf SetOpacityLegende
                                sp_mync.Children.Add(mybutt)


                                Member_MainWindows.SP_Legende.Children.Add(sp_mync)

                            Next

                            boolFirstEinsatzOverlay = False

                        Else
                            ' Later Einsatz overlays add no rows and do not change myint.
                            Continue For
                        End If

                    End If
                    ' Counts the processed overlay, on top of whatever the QueryString loop left
                    ' in myint.
                    myint += 1
                End If
            Next
        End If

        ' Emptied once after the rows are rebuilt, in both 2D and 3D mode.
        lstLegendeInvisibleObjects.Clear()

        ' myint is at least 1 whenever any checked overlay was matched, so the flyout opens only
        ' if the panel got content; otherwise it is closed.
        If myint >= 1 Then
            Member_MainWindows.FlyoutLegende.IsOpen = True
            ' The header shows the total number of non-text graphics across all matched overlays,
            ' e.g. "| 1,250 Objekte".
            Member_MainWindows.TeBloLegende.Text = "| " & GesamtObjekteImPaneli.ToString("N0") & " Objekte"
        Else
            Member_MainWindows.FlyoutLegende.IsOpen = False
        End If

    End Sub


End Module
