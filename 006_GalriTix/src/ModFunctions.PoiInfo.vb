' Fills the main window's POI info panel from a clicked map graphic. The graphic's first attribute
' value is a pipe-separated string, and its fields are read by position. LoadPoiInfo first resets
' shared state: the active tele IDs, the media badge and the panel's children. It then picks
' header lines and the edit-button state from the type tag in field 6, renders those lines and a
' divider, and appends detail for that type: a field-settings query for Kataster, labelled blocks
' for Aufträge and Tracking, or a call to LoadTelePoiInfo for Telematik. Telematik graphics
' flagged in field 2 also drive the timeline through Drive and ShowTimeSpan. Nz supplies fallbacks
' for empty values, and GetLastSensorikTeleGPSID reads a TeleGPSID through the shared connection
' conn_SQL.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Colors = cyneren.base.Colors
Imports MediaColor = System.Windows.Media.Color
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls

Partial Module ModFunctions
#Region "Memebers"


#End Region
#Region "Functions"
    ''' <summary>
    ''' Runs only when the split gives more than one field. Fields 6 and 2 are then read for every
    ''' type, so callers must supply at least seven fields, and Kataster reads up to field 15. Every
    ''' case adds at least one header line, so the panel is never left with only the divider.
    ''' </summary>
    Private Sub LoadPoiInfo(idGraphic As Graphic)
        ' Values(0) is the first value in the graphic's attribute collection, converted with CStr
        ' and split on "|". Every later index refers to this array.
        Dim Attr() As String = Split(CStr(idGraphic.Attributes.Values(0)), "|")
        If Attr.Length > 1 Then
            Dim strSQL As String
            Dim cmd As SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader = Nothing

            Dim strAttr As String = Attr(6)
            ' CByte raises an error unless field 2 converts to a number from 0 to 255. The value
            ' is only tested for Telematik graphics.
            Dim boolIsTelePOI As Byte = CByte(Attr(2))
            Dim lstInfos As New List(Of String)

            ' Both IDs are cleared first, so Kataster, Aufträge, TelePOI and other graphics never
            ' keep IDs left over from an earlier Tracking or Telematik selection.
            lngActTeleGPSID = 0
            lngActTeleEinsatzID = 0

            ' The panel is emptied before anything is added, so it shows only the graphic that was
            ' just clicked.
            Member_MainWindows.SP_PoiInfo.Children.Clear()
            Dim stcpFotoInfo As New StackPanel
            stcpFotoInfo.Orientation = Orientation.Horizontal
            ' The badge is hidden and zeroed for every graphic. Only the Kataster case sets a
            ' count, and the check after the Select shows the badge when that count is above zero.
            Member_MainWindows.BadgeMedia.Visibility = Visibility.Hidden
            Member_MainWindows.BadgeMedia.Badge = 0

            Select Case strAttr
                Case "Tracking"
                    ' For Tracking, both IDs take field 0 through implicit string-to-Long
                    ' conversion, and field 1 is the date.
                    lngActTeleGPSID = Attr(0)
                    lngActTeleEinsatzID = Attr(0)

                    lstInfos.Add("Tracking-Einsatz")
                    ' CDate parses the field with the current culture, so the text must be a date
                    ' in that culture's format.
                    lstInfos.Add("vom: " & CDate(Attr(1)).ToShortDateString)
                    lstInfos.Add("KFZ: " & Attr(8))

                    Member_MainWindows.btnEditPOI.IsEnabled = False

                Case "Telematik"
                    ' For Telematik, the GPS ID comes from field 0 and the Einsatz ID from field
                    ' 1, while the date is in field 7 rather than field 1.
                    lngActTeleGPSID = Attr(0)
                    lngActTeleEinsatzID = Attr(1)

                    lstInfos.Add("Einsatz " & Attr(1))
                    lstInfos.Add("vom: " & CDate(Attr(7)).ToShortDateString)
                    lstInfos.Add("KFZ: " & Attr(8))

                    Member_MainWindows.btnEditPOI.IsEnabled = False

                Case "Kataster"
                    lstInfos.Add(CStr(Attr(1))) 'Objektinfo - Namen des Objekts
                    lstInfos.Add("Objektnummer: " & CStr(Attr(0))) 'ObjektID
                    lstInfos.Add("Abschnitt: " & CStr(Attr(15))) 'Standort des Objekts
                    lstInfos.Add("Generation: " & CStr(Attr(8))) 'Aktuelle Generation
                    lstInfos.Add("Kontrolleur: " & CStr(Attr(4))) 'Kontrolleur

                    lstInfos.Add("letzte Kontrolle: " & CStr(Attr(10))) 'Vorläufige Kontrolle, aktuelle Kontrolle
                    lstInfos.Add("nächste Kontrolle: " & CStr(Attr(7))) 'nächsten Kontrolle

                    lstInfos.Add("Km: " & CStr(Attr(14))) 'Km

                    ' Kataster, Aufträge, TelePOI and other types remove the drive overlay from
                    ' both the map view and the scene view. Tracking and Telematik leave it in
                    ' place.
                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_MainWindows.btnEditPOI.IsEnabled = False

                    strSQL = "SELECT COUNT(tblObjectPhoto.ObjectPhotoID) AS Expr1
                FROM tblObject INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID INNER JOIN tblObjectPhoto ON tblObjectKontrolle.ObjectKontrollID = tblObjectPhoto.ObjectKontrollID
                WHERE (tblObject.ObjectID = @ObjectID)"

                    ' ExecuteScalar returns the photo count over all controls of the object, which
                    ' becomes the badge value. conn_SQL must already be open.
                    cmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
                    cmd.Parameters.AddWithValue("@ObjectID", Attr(0))
                    Member_MainWindows.BadgeMedia.Badge = cmd.ExecuteScalar

                Case "Aufträge"
                    lstInfos.Add("Auftrag (" & Attr(0) & ")") 'Auftragsinfo

                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_MainWindows.btnEditPOI.IsEnabled = False


                ' TelePOI and the Case Else branch are the only ones that enable the edit button;
                ' the other cases disable it.
                Case "TelePOI"
                    lstInfos.Add(CStr(Attr(10)))

                    lstInfos.Add("Straßenklasse: " & CStr(Attr(3)))
                    lstInfos.Add("Gültig ab: " & CStr(Attr(4)))
                    lstInfos.Add("TelePOIID: " & CStr(Attr(1)))

                    ' The section is looked up by field 1. Only rows with Zugewiesen = 1 count,
                    ' and the first column of the first row is used.
                    Dim strSQLPos As String = "SELECT Abschnitt
                FROM vw_TeleAbschnitt
                WHERE (Schnitt = " & Attr(1) & ") AND (Zugewiesen = 1)"

                    ' The lookup result is passed through cyneren.base.Functions.Nz with "-" as
                    ' the fallback text.
                    lstInfos.Add("Zugewiesener Ort: " & cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL(strSQLPos, conn_SQL, 0), "-"))

                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_MainWindows.btnEditPOI.IsEnabled = True


                ' Other types show fields 1, 10, 3 and 4 in that order, so field 1 becomes the
                ' bold first line.
                Case Else
                    lstInfos.Add(CStr(Attr(1)))
                    lstInfos.Add(CStr(Attr(10)))
                    lstInfos.Add(CStr(Attr(3)))
                    lstInfos.Add(CStr(Attr(4)))

                    Member_Page_Gmap.myMapView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_Page_Gmap.MySceneView.GraphicsOverlays.Remove(GraphicTimeSpanOverlay_Drive)
                    Member_MainWindows.btnEditPOI.IsEnabled = True


            End Select

            ' A Kataster object with no photos keeps a count of 0, so its badge stays hidden.
            If Member_MainWindows.BadgeMedia.Badge > 0 Then
                Member_MainWindows.BadgeMedia.Visibility = Visibility.Visible
            End If


            Dim txtBlck As New TextBlock()
            txtBlck.TextWrapping = TextWrapping.Wrap

            For i As Integer = 0 To lstInfos.Count - 1
                txtBlck = New TextBlock()
                If i = 0 Then

                    txtBlck.FontWeight = FontWeights.SemiBold
                End If
                txtBlck.Text = lstInfos.Item(i)
                txtBlck.TextWrapping = TextWrapping.Wrap

                txtBlck.FontSize = 14
                txtBlck.Foreground = Colors.Default_Black
                txtBlck.HorizontalAlignment = HorizontalAlignment.Left

                If i >= lstInfos.Count - 1 Then
                    txtBlck.Margin = New Thickness(0, 0, 0, 10)
                End If

                Member_MainWindows.SP_PoiInfo.Children.Add(txtBlck)
            Next

            ' A 1-unit gray rule separates the header lines from the type-specific detail added
            ' below it.
            Dim bdrSpacer As New Border With {
            .Height = 1,
            .Background = Colors.Default_Gray,
            .VerticalAlignment = VerticalAlignment.Center,
            .CornerRadius = New CornerRadius(50),
            .Margin = New Thickness(0, 0, 100, 15)
            }

            Member_MainWindows.SP_PoiInfo.Children.Add(bdrSpacer)
            ' The edit button's Tag keeps the whole raw attribute value for its click handler.
            Member_MainWindows.btnEditPOI.Tag = idGraphic.Attributes.Values(0)

            ' The timeline path runs only for Telematik graphics whose field 2 is 1. All other
            ' cases fall through to closing the drive flyout.
            If strAttr = "Telematik" And boolIsTelePOI = 1 Then
                boolShowTimeline = True

                ' Start_Drive.Tag is set before Drive runs. UpdateTimeSpan is False for the length
                ' of the Drive call and is set back to True right after it.
                Member_MainWindows.Start_Drive.Tag = idGraphic.Attributes.Values(0)
                UpdateTimeSpan = False

                Drive(Member_MainWindows.btnEditPOI, Nothing)

                UpdateTimeSpan = True

                ' The drive flyout is disabled when ByteVersion is below 2.
                If ByteVersion < 2 Then
                    Member_MainWindows.FlyoutDrive.IsEnabled = False
                End If

                ' The drive graphic and its overlay are set to Nothing, so ShowTimeSpan does not
                ' see the previous drive graphic or overlay.
                GraphicTimeSpan_Drive = Nothing
                GraphicTimeSpanOverlay_Drive = Nothing
                ShowTimeSpan()

                Dim myImageBrush As New System.Windows.Media.ImageBrush
                ' The play image is applied only when TimerDrive exists and is stopped, so a
                ' running drive keeps its current button look.
                If Not IsNothing(TimerDrive) Then
                    If TimerDrive.IsEnabled = False Then
                        myImageBrush.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/Drive_Play (4).png"))
                        Member_MainWindows.Start_Drive.Background = myImageBrush
                    End If

                End If

            Else
                ' Selecting a graphic that does not use the timeline closes an open drive flyout.
                If Member_MainWindows.FlyoutDrive.IsOpen = True Then
                    Member_MainWindows.FlyoutDrive.IsOpen = False
                End If

            End If

            If strAttr = "Kataster" Then
                ' Field 9 gives the standard ID and lngActClientID gives the client. The LEFT JOIN
                ' keeps field settings that have no recorded value, with Value coming back as
                ' DBNull. Column 1 is Type, 2 is LabelCaption and 5 is Value, limited to control
                ' relations with isActual = 1.
                strSQL = "SELECT tblFieldSettings.ObjectKontrollFieldID, tblFieldSettings.Type, tblFieldSettings.LabelCaption, tblFieldSettings.FieldName, Schaden.Generation, Schaden.Value, Schaden.isActual, tblFieldSettings.KatasterKategorie, tblFieldSettings.DefaultValue, Schaden.ActualGeneration, tblFieldSettings.ObjectGroup     FROM tblFieldSettings LEFT JOIN (SELECT tblObjectKontrolle.Generation, tblObject.ActualGeneration, SchadFields.Value, SchadFields.isActual, SchadFields.ObjectKontrollFieldID     
            FROM tblObject INNER JOIN (tblObjectKontrolle LEFT JOIN (SELECT tblObjectKontrollRelation.isActual, tblObjectKontrollDetail.Value, tblObjectKontrollDetail.ObjectKontrollFieldID, tblObjectKontrolle.ObjectKontrollID
            FROM (tblObjectKontrollRelation INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID) INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID 
            WHERE (((tblObjectKontrolle.ObjectID)=@ObjectID AND ((tblObjectKontrollRelation.isActual)=1)))) AS SchadFields ON tblObjectKontrolle.ObjectKontrollID = SchadFields.ObjectKontrollID) ON tblObject.ObjectID = tblObjectKontrolle.ObjectID
            WHERE (((tblObjectKontrolle.ObjectID)=@ObjectID) AND ((tblObject.ObjectID)=@ObjectID)))  AS Schaden ON tblFieldSettings.ObjectKontrollFieldID = Schaden.ObjectKontrollFieldID   
            WHERE (((tblFieldSettings.ObjectKatasterStandardID)=@StandardID) AND ((tblFieldSettings.ClientID)=" & CStr(lngActClientID) & "))
            ORDER BY tblFieldSettings.TabIndex, tblFieldSettings.ObjectKontrollFieldID, Schaden.Generation DESC , tblFieldSettings.KatasterKategorie"

                cmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
                cmd.Parameters.AddWithValue("@ObjectID", Attr(0))
                cmd.Parameters.AddWithValue("@StandardID", Attr(9))
                reader = cmd.ExecuteReader

                ' Each row becomes one horizontal panel, added in the query's TabIndex order.
                Do While reader.Read
                    Dim stcpSchaden As New StackPanel()
                    stcpSchaden.Orientation = Orientation.Horizontal
                    Dim txtSchaden As New TextBlock

                    txtSchaden.Text = CStr(reader.GetValue(2))
                    txtSchaden.Foreground = Colors.Default_Black
                    txtSchaden.FontSize = 12

                    ' Type 2 rows show an icon before the caption. A value of "Falsch", or an
                    ' empty or DBNull value (which the & operator turns into ""), gets the
                    ' loeschen icon; any other non-empty value gets the speichern icon.
                    If reader.GetValue(1) = 2 Then
                        Dim brushImage As New ImageBrush
                        Dim lblSchaden As New Label

                        If Len(reader.GetValue(5) & Nothing) > 0 Then
                            If reader.GetValue(5) = "Falsch" Then
                                brushImage.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/loeschen_24px.png"))
                            Else
                                brushImage.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/speichern_24px.png"))
                            End If

                        Else
                            brushImage.ImageSource = New BitmapImage(New Uri("pack://application:,,,/GalriTix;component/Images/loeschen_24px.png"))
                        End If

                        brushImage.Stretch = Stretch.Uniform
                        lblSchaden.Background = brushImage
                        lblSchaden.Margin = New Thickness(0, 0, 5, 0)

                        stcpSchaden.Children.Add(lblSchaden)
                        stcpSchaden.Children.Add(txtSchaden)

                    Else
                        ' Other types show the caption, then the value in SemiBold 5 units to the
                        ' right. Rows with a DBNull value show only the caption.
                        stcpSchaden.Children.Add(txtSchaden)
                        If IsDBNull(reader.GetValue(5)) = False Then
                            txtSchaden = New TextBlock()
                            txtSchaden.Text = CStr(reader.GetValue(5))
                            txtSchaden.Margin = New Thickness(5, 0, 0, 0)
                            txtSchaden.Foreground = Colors.Default_Black
                            txtSchaden.FontWeight = FontWeights.SemiBold
                            txtSchaden.FontSize = 12

                            stcpSchaden.Children.Add(txtSchaden)
                        End If
                    End If

                    Member_MainWindows.SP_PoiInfo.Children.Add(stcpSchaden)
                Loop

                ' The reader must be closed before another command runs on conn_SQL, because a
                ' connection without multiple active result sets allows only one open reader.
                reader.Close()

            ElseIf strAttr = "Aufträge" Then
                ' Each block holds a caption, a line break and a value. FirstInline is the caption
                ' run, which is why it is made SemiBold.
                Dim tblBlck As TextBlock

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Auftragsdatum")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(3))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Erfasser")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(1))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.TextWrapping = TextWrapping.Wrap
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Auftragsbeschreibung")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(4))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Status")
                tblBlck.Inlines.Add(New LineBreak())
                ' The completion suffix appears only when field 10 is non-empty and field 7 equals
                ' "erledigt" in any letter case. For example, field 7 "Erledigt" with field 10 "X"
                ' gives "Erledigt (am X)".
                If Len(Attr(10) & "") > 0 Then
                    If Attr(7).ToLower = "erledigt" Then
                        tblBlck.Inlines.Add(Attr(7) & " (am " & Attr(10) & ")")
                    Else
                        tblBlck.Inlines.Add(Attr(7))
                    End If
                Else
                    tblBlck.Inlines.Add(Attr(7))
                End If

                tblBlck.Inlines.Add(" ■")

                ' Field 5 is parsed as an HTML color; for example, "#FF0000" gives R 255, G 0, B
                ' 0. The alpha channel is dropped when the WPF brush is built from RGB.
                Dim intcolor As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(Attr(5))

                tblBlck.Inlines.LastInline.Foreground = New SolidColorBrush(MediaColor.FromRgb(intcolor.R, intcolor.G, intcolor.B))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Termin")
                tblBlck.Inlines.Add(New LineBreak())
                ' The module's own Nz turns an empty field 11 into "-".
                tblBlck.Inlines.Add(Nz(Attr(11), "-"))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Kategorie")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(8))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

            ElseIf strAttr = "Telematik" Then
                ' Telematik detail is left entirely to LoadTelePoiInfo, which receives field 0
                ' converted to Long.
                LoadTelePoiInfo(CLng(Attr(0)), True)

            ElseIf strAttr = "Tracking" Then
                Dim tblBlck As TextBlock

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Zeitstempel")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(1))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.Foreground = Colors.Default_Black
                tblBlck.Inlines.Add("Einsatztyp")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(13))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Inlines.Add(" ■")
                ' The colored square takes its brush from DicTeleEinsatzTypColors, keyed by the
                ' text in field 13.
                tblBlck.Inlines.LastInline.Foreground = DicTeleEinsatzTypColors(Attr(13))
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.TextWrapping = TextWrapping.Wrap
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Geschwindigkeit")
                tblBlck.Inlines.Add(New LineBreak())
                ' Field 5 is divided by 100 and rounded to two decimals; for example, "12345"
                ' gives 123.45 km/h. CStr uses the current culture's decimal separator.
                tblBlck.Inlines.Add(CStr(Math.Round(CDbl(Attr(5)) / 100, 2)) + " km/h")
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)

                tblBlck = New TextBlock
                tblBlck.TextWrapping = TextWrapping.Wrap
                tblBlck.Foreground = Colors.Default_Black

                tblBlck.Inlines.Add("Zusatzinfo")
                tblBlck.Inlines.Add(New LineBreak())
                tblBlck.Inlines.Add(Attr(12))
                tblBlck.Inlines.FirstInline.FontWeight = FontWeights.SemiBold
                tblBlck.Margin = New Thickness(0, 0, 0, 5)

                Member_MainWindows.SP_PoiInfo.Children.Add(tblBlck)
            End If

            ' boolFoundPOI is set only on this path, so a value that splits into a single field
            ' leaves it unchanged.
            boolFoundPOI = True
        End If
    End Sub
    ''' <summary>
    ''' Returns DefaultValue when Value is Nothing, DBNull or has length 0, and returns Value
    ''' otherwise. For example, Nz("", "-") gives "-" and Nz("A", "-") gives "A". With no default
    ''' given, the result is Nothing.
    ''' </summary>
    Public Function Nz(Value As Object, Optional DefaultValue As Object = Nothing) As Object
        If Value Is Nothing OrElse IsDBNull(Value) OrElse Len(Value) = 0 Then
            Nz = DefaultValue
        Else
            Nz = Value
        End If

    End Function
    ''' <summary>
    ''' Returns the highest TeleGPSID at or below lngTeleGPSID within the Einsatz that has
    ''' TeleEinsatzTypID 2 or 3 and a sensor value from any sensor other than 171. When no row
    ''' matches, it returns 0.
    ''' </summary>
    Private Function GetLastSensorikTeleGPSID(lngEinsatzID As Long, lngTeleGPSID As Long) As Long
        Dim strSQL As String
        Dim cmd As SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader
        Dim lngLastTeleGPSID As Long = 0

        strSQL = "SELECT TOP (1) tblTeleGPS.TeleGPSID
        FROM tblTeleGPS INNER JOIN tblTeleGPSGeraet ON tblTeleGPS.TeleGPSID = tblTeleGPSGeraet.TeleGPSID INNER JOIN tblTeleSensorWert ON tblTeleGPSGeraet.TeleGPSGeraetID = tblTeleSensorWert.TeleGPSGeraetID
        WHERE (tblTeleGPS.TeleGPSID <= " & lngTeleGPSID & ") AND (tblTeleGPS.TeleEinsatzID = " & CStr(lngEinsatzID) & ") AND (tblTeleGPS.TeleEinsatzTypID IN (2, 3)) and tblTeleSensorWert.TeleSensorID <> 171
        ORDER BY tblTeleGPS.TeleGPSID DESC"

        cmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        reader = cmd.ExecuteReader

        ' Because of TOP (1), the loop runs at most once, so lngLastTeleGPSID is either the single
        ' match or stays 0.
        Do While reader.Read
            lngLastTeleGPSID = CLng(reader.GetValue(0))
        Loop

        reader.Close()
        Return lngLastTeleGPSID

    End Function

#End Region

End Module
