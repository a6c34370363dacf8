' Handlers for the map page. EditPOI takes a pipe-separated record from the clicked control's Tag,
' fills the edit panel on Member_Page_Gmap with its fields and opens that panel in edit mode. For
' TelePOI records in admin mode, it also reads two values from the database. Each of the three
' Check handlers awaits CheckGIS with the current version and 3. Only on True does it copy the
' sender's checked state into a module-level flag and then call ReadXML(True) and ReloadOverlays,
' in that order.
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Security.Policy


Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Tasks.NetworkAnalysis
Imports System.Windows.Media.Animation
Imports System.Net.Mail

Imports Esri.ArcGISRuntime.Toolkit.Primitives
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.Win32

Imports cyneren.base.Database
Imports System.Data.SqlClient
Imports System.Environment

Imports GalriTix.Member_Page_Gmap
Imports GalriTix.Member_Page_Datensicht
Imports GalriTix.Member_Page_Planauskunft
Imports GalriTix.Member_Page_AnalyseKataster
Imports GalriTix.member_Page_OT23BE01
Imports System.Windows.Forms
Imports Esri.ArcGISRuntime.Toolkit.Internal
Imports DotSpatial.Data
Imports DotSpatial.Topology
Imports System.Drawing.Imaging
Imports System.Data.OleDb
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows.Media
Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing
Imports MahApps.Metro
Imports System.Globalization.CultureInfo
Imports System.Reflection
Imports Esri.ArcGISRuntime.Portal
Imports FileSystem = Microsoft.VisualBasic.FileIO.FileSystem
Imports ControlzEx.Standard
Imports MahApps.Metro.Controls
Imports DotSpatial.Projections
Imports cyneren.base


Partial Module ModFunctions

#Region " POI Options "

    ''' <summary>
    ''' The split Tag is read at indexes 0 to 13, so it needs at least 14 fields. Field 0 is the id,
    ''' 2 the geometry kind, 5 an HTML colour, 6 the source kind, 9 the stroke, 12 the opacity and
    ''' 13 the visibility.
    ''' </summary>
    Public Async Sub EditPOI(sender As Object, e As RoutedEventArgs)

        Dim arrPoiParams() As String = Split(sender.tag, "|")
        ' Records from these three sources get an info dialog and return before any panel control
        ' is changed.
        Select Case arrPoiParams(6)
            Case "Kataster", "Telematik", "Aufträge"
                Dim mySettings = New MetroDialogSettings()
                mySettings.AffirmativeButtonText = "Ok"
                mySettings.DefaultButtonFocus = MessageDialogResult.Affirmative
                mySettings.AnimateHide = False
                mySettings.AnimateShow = False
                Dim result = Await DialogManager.ShowMessageAsync(System.Windows.Application.Current.MainWindow, "Bearbeiten nicht möglich", "Das bearbeiten dieses Objektes ist nicht möglich!", MessageDialogStyle.Affirmative, mySettings)
                Exit Sub
        End Select

        If arrPoiParams(6) = "TelePOI" Then

            ' The delete button's Tag is set to "TelePOI" here and cleared in the other branch, so
            ' it records which kind of record was last opened.
            Member_Page_Gmap.btnDeletePOI.Tag = "TelePOI"
            Member_Page_Gmap.UC_Title.Content.children(0).Text = arrPoiParams(3) & " " & arrPoiParams(10) & "  " & arrPoiParams(7)
            SetKundeAndReferenzOrt()
            Member_Page_Gmap.txtKlasse.Text = arrPoiParams(3)
            Member_Page_Gmap.txtZwischen.Text = arrPoiParams(10)
            Member_Page_Gmap.txtNKAbschnitt.Text = arrPoiParams(7)

            If boolAdminMode = True Then
                Member_Page_Gmap.SP_PufferMeter.Visibility = Windows.Visibility.Visible
                Member_Page_Gmap.SP_PoiTypID.Visibility = Windows.Visibility.Visible
                Dim myCommand As SqlCommand
                Dim mystrsql = "SELECT PufferMeter, POITypID
                From tblTelePOI
                Where TelePOIID=@TelePOIID"
                myCommand = New SqlCommand(mystrsql, conn_SQL)
                ' The id from field 0 is passed as a parameter rather than joined into the SQL
                ' text.
                myCommand.Parameters.AddWithValue("@TelePOIID", arrPoiParams(0))
                Dim reader As SqlDataReader = myCommand.ExecuteReader()
                ' If no row matches, both text boxes keep whatever they showed before. Nz turns a
                ' database null into 0.
                While (reader.Read())
                    Member_Page_Gmap.txtPufferMeter.Text = Nz(reader.GetValue(0), 0)
                    Member_Page_Gmap.txtPoiTypID.Text = Nz(reader.GetValue(1), 0)
                End While
                reader.Close()

            Else

                Member_Page_Gmap.SP_PufferMeter.Visibility = Windows.Visibility.Collapsed
                Member_Page_Gmap.SP_PoiTypID.Visibility = Windows.Visibility.Collapsed

            End If

            ' Appending "" turns Nothing into an empty string before Len is taken. An empty field
            ' leaves the combo selection unchanged, while "42" selects the item whose value is 42.
            If (Len(arrPoiParams(8) & "") > 0) Then
                Member_Page_Gmap.cboKunde.SelectedValue = CLng(arrPoiParams(8))
            End If
            If (Len(arrPoiParams(11) & "") > 0) Then
                Member_Page_Gmap.cboReferenzort.SelectedValue = CLng(arrPoiParams(11))
            End If

        Else

            Member_Page_Gmap.btnDeletePOI.Tag = ""
            Member_Page_Gmap.UC_Title.Content.children(0).Text = arrPoiParams(1)

        End If

        Member_Page_Gmap.UC_TipText.Content.children(0).Text = arrPoiParams(3)
        Member_Page_Gmap.UC_Beschreibung.Content.children(0).Text = arrPoiParams(4)
        Member_Page_Gmap.SliderStroke.Value = arrPoiParams(9)
        Member_Page_Gmap.SliderOpacity.Value = arrPoiParams(12)

        ' FromHtml parses field 5, so "#FF8000" gives R=255, G=128, B=0. Only RGB is copied, so
        ' the swatch is opaque and transparency comes from the opacity slider.
        Member_Page_Gmap.brdColor.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(System.Drawing.ColorTranslator.FromHtml(arrPoiParams(5)).R, System.Drawing.ColorTranslator.FromHtml(arrPoiParams(5)).G, System.Drawing.ColorTranslator.FromHtml(arrPoiParams(5)).B))
        Member_Page_Gmap.TeBlo_ID.Tag = arrPoiParams(0)

        ' "1" marks a point, which allows strokes up to 100. Every other value is treated as a
        ' line, with a limit of 50.
        If arrPoiParams(2) = "1" Then
            'punkt
            Member_Page_Gmap.SliderStroke.Maximum = 100
        Else
            'Polyline
            Member_Page_Gmap.SliderStroke.Maximum = 50
        End If

        ' "private" matches in any case, but "own" must be lowercase. Any other value, including
        ' an empty one, selects public.
        If arrPoiParams(13).ToLower = "private" Then
            Member_Page_Gmap.RB_private.IsChecked = True
        ElseIf arrPoiParams(13) = "own" Then
            Member_Page_Gmap.RB_own.IsChecked = True
        Else
            Member_Page_Gmap.RB_public.IsChecked = True
        End If

        Member_Page_Gmap.RB_SaveOneObject.IsChecked = True

        ' For TelePOI, delete is enabled only in admin mode. For other kinds, IsEnabled is left as
        ' it was.
        If arrPoiParams(6) = "TelePOI" Then
            Member_Page_Gmap.btnDeletePOI.IsEnabled = boolAdminMode
        End If

        ' The edit flag is set before the panel is shown.
        boolEditPOI = True
        ShowEditPanel(False, True, False, False, False)

    End Sub

#End Region


    ''' <summary>
    ''' If CheckGIS does not return True, the flag keeps its old value and no reload happens.
    ''' </summary>
    Public Async Sub CheckLoadDynamicGraphics(sender As Object, e As RoutedEventArgs)
        Dim x = Await CheckGIS(lngActGISVersion, 3)
        If x = True Then
            boolLoadDynamicGraphics = sender.ischecked
            ReadXML(True)
            ReloadOverlays()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as CheckLoadDynamicGraphics, applied to the point-outline flag.
    ''' </summary>
    Public Async Sub CheckDrawPointOutline(sender As Object, e As RoutedEventArgs)
        Dim x = Await CheckGIS(lngActGISVersion, 3)
        If x = True Then
            boolDrawPointOutline = sender.ischecked
            ReadXML(True)
            ReloadOverlays()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence again, applied to the text-symbol flag.
    ''' </summary>
    Public Async Sub CheckDrawTextsymbol(sender As Object, e As RoutedEventArgs)
        Dim x = Await CheckGIS(lngActGISVersion, 3)
        If x = True Then
            boolDrawTextsymbol = sender.ischecked
            ReadXML(True)
            ReloadOverlays()
        End If
    End Sub

End Module
