' Hosts an ArcGIS map in a WPF user control, with a 2D map view and a 3D scene view. When the map
' grid initializes, the control fills the list of allowed drawing modules and sets the selection
' colour. It checks whether the map may be shown, then hides or shows menu items by terminal mode,
' admin mode and the current object ID. It then builds a 2D, 3D or offline map from the strBaseMap
' key. On Loaded it may start loading the Kataster dictionary. The control is its own DataContext
' and raises PropertyChanged so XAML bindings such as the settings button visibility update.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports MahApps.Metro.Controls
Imports System.Threading
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Symbology.Renderer
Imports System.Windows.Forms.Integration
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports MahApps.Metro

Partial Public Class UC_Map
    Inherits System.Windows.Controls.UserControl
    Implements INotifyPropertyChanged

    'Brauch ich um Trimm-Funktion auf Floating-Window aufzurufen
    Private _floatingWin As MetroWindow
    Private _floatingRoot As Grid
    Private SetGrenze As Boolean = False

    Private NotchOutWindow_UCMap As Windows.Window
    ''' <summary>
    ''' Raised only through NotifyPropertyChanged; because the constructor sets DataContext to Me,
    ''' bindings in the control's own XAML listen to this event.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Stays empty until GridMap_Initialized adds six module names, so any lookup made before that
    ''' finds no match.
    ''' </summary>
    Private lstAllowDrawingModuls As List(Of String) = New List(Of String)

#Region "Public Properties"

    Public lngEditOwnPois_ID As String
    Private boolDrawOwnPois As Boolean
    Public boolEditOwnPois As Boolean
    Public strEditOwnPois_Title As String
    Public ActSketchGeo As Esri.ArcGISRuntime.Geometry.Geometry
    Public bool3D As Boolean 'Nur bei terminal ohnehin standardisiert und wird hier gesetzt.
    Public DicKatasterGeoDaten As New Dictionary(Of Long, String)
    Public DicKatasterObjektArten As New Dictionary(Of Long, String)

    Public boolDontMakeView As Boolean
    Public boolShowAllObjects As Boolean
    Public boolShowLabels As Boolean
    Public boolLoadDynamic As Boolean
    Public boolShowLabelsByOwnPoi As Boolean
    ''' <summary>
    ''' Read only in GridMap_Initialized. The listed keys pick an online basemap. Any other
    ''' non-empty value goes to CreateOfflineMap, and Nothing or "" falls back to the 2D topographic
    ''' map.
    ''' </summary>
    Public strBaseMap As String = "openstreetmap"
    Public boolUseSketchEditor As Boolean
    Public lstCheckedOwnPois As New List(Of CheckBox)
    Public lstCheckedOwnWMS As New List(Of CheckBox)
    Public boolShowGeodatenWithFlexi As Boolean
    Private strCreationMode As String

#End Region

#Region "Private Properties"
    Private TimerSketch As New DispatcherTimer
    Private ThreadFillKatasterGeodaten As Thread
    Private FirstAndSecondPoint As New List(Of MapPoint)
    Private MP_Richtungspfeile As New List(Of MapPoint)

    'Füllfarben müssen hex Codes sein!
    Private Default_SelectionColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(Application.Current.FindResource("Color_Map_SelectedPOI").ToString())
    Private Default_Outline As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#727272")
#End Region

    Private UC_IsSettingsButtonVisibility_Value As Visibility = Visibility.Visible
    Private UC_AllowTapped_Value As Boolean = True
    Private ReadOnly _colorCache As New Dictionary(Of String, System.Drawing.Color)
    Private boolCreateNewMap As Boolean


    ''' <summary>
    ''' Walks up to the hosting window and returns Nothing while the control is not yet part of a
    ''' window.
    ''' </summary>
    Private ReadOnly Property MainWin As Window
        Get
            Return Window.GetWindow(Me)
        End Get
    End Property

    Public Sub New()
        ' In the designer the constructor returns before InitializeComponent, so no XAML is loaded
        ' and DataContext stays unset.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then Return

        InitializeComponent()
        Me.DataContext = Me

    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))

    End Sub

    Private Function IsDesigner() As Boolean
        ' Two checks are combined because LicenseManager.UsageMode and the WPF design-mode flag do
        ' not always agree about design time.
        Return LicenseManager.UsageMode = LicenseUsageMode.Designtime OrElse DesignerProperties.GetIsInDesignMode(New DependencyObject())
    End Function


#Region "Loading"

    ''' <summary>
    ''' Order matters here: the colours and the permission flag are set before any map is created,
    ''' and MinScale is applied last, only if a 2D map exists by then.
    ''' </summary>
    Private Sub GridMap_Initialized(sender As Object, e As EventArgs)

        lstAllowDrawingModuls.Add("Orte")
        lstAllowDrawingModuls.Add("Auftragsmanager")
        lstAllowDrawingModuls.Add("Aufträge")
        lstAllowDrawingModuls.Add("Strassenzuweisung")
        lstAllowDrawingModuls.Add("Kunden")
        lstAllowDrawingModuls.Add("Lieferanten")

        myMapView.SelectionProperties.Color = Default_SelectionColor
        MySceneView.SelectionProperties.Color = Default_SelectionColor

        ' Outside admin mode the permission flag comes from GetActGISVersion, or is forced True in
        ' the designer with fixed version values; in admin mode it keeps whatever value it already
        ' had.
        If boolAdminMode = False Then

            If IsDesigner() Then
                strActGISVersion = "GalriTix|Pro"
                lngActGISVersion = 3

                boolAllowUC_Map = True
            Else
                boolAllowUC_Map = GetActGISVersion()
            End If

        End If

        'Button Allow Edit Sketch anpassen
        If boolTerminal Then
            MI_OpenDraw.Visibility = Visibility.Collapsed
            MI_OpenMeasure.Visibility = Visibility.Collapsed
            MI_OpenCutter.Visibility = Visibility.Collapsed
            MI_OwnPOI.Visibility = Visibility.Collapsed
            MI_MakePhoto.Visibility = Visibility.Collapsed
            MI_Import.Visibility = Visibility.Collapsed
            MI_Ausklinken.Visibility = Visibility.Collapsed
            MI_Separator.Visibility = Visibility.Collapsed
        End If

        If lngActDBObjectID = 159 Then
            MI_Ausklinken.Visibility = Visibility.Collapsed
            LoadOwnPois()
        End If

        ' SetPageSettings runs before the SearchPOIs, SetNewMap and Cutter visibility lines, so
        ' any visibility it gives those items is overwritten below.
        SetPageSettings()

        If lngActDBObjectID = 169 Or lngActDBObjectID = 79 Then 'Touren, Strecken
            MI_SearchPOIs.Visibility = Visibility.Visible
        Else
            MI_SearchPOIs.Visibility = Visibility.Collapsed
        End If

        MI_SetNewMap.Visibility = Visibility.Collapsed
        ' The SetNewMap item shows only when both conditions hold, e.g. object 79 in admin mode;
        ' object 79 outside admin mode keeps it collapsed.
        If lngActDBObjectID = 79 AndAlso boolAdminMode Then MI_SetNewMap.Visibility = Visibility.Visible

        ' Without permission the lock border covers the control, both views are disabled and
        ' collapsed, and no map is built at all.
        If Not boolAllowUC_Map Then
            brdLockMap.Visibility = Visibility.Visible
            myMapView.IsEnabled = False
            myMapView.Visibility = Visibility.Collapsed
            MySceneView.IsEnabled = False
            MySceneView.Visibility = Visibility.Collapsed
        Else
            brdLockMap.Visibility = Visibility.Collapsed

            If Not boolAdminMode Then
                ' The license is applied only outside admin mode, but the API key is set on every
                ' path before a basemap style is requested.
                Esri.ArcGISRuntime.ArcGISRuntimeEnvironment.SetLicense("YOUR_ARCGIS_RUNTIME_LICENSE_KEY")
            End If
            Esri.ArcGISRuntime.ArcGISRuntimeEnvironment.ApiKey = "YOUR_ARCGIS_API_KEY"

            Try

                ' Keys ending in "_3D" go to Create3DMap with False and plain keys to Create2DMap
                ' with True. For example, "hybrid" gives a 2D imagery map and "hybrid_3D" a 3D
                ' imagery scene. Note that "geographic" uses HumanGeographyDetail in 2D but
                ' HumanGeography in 3D.
                Select Case strBaseMap

                    Case "openstreetmap"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.OSMStandard), True)

                    Case "hybrid"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISImagery), True)

                    Case "darkgray"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISDarkGray), True)

                    Case "geographic"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISHumanGeographyDetail), True)

                    Case "topographic"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISTopographic), True)

                    Case "terrain"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISTerrain), True)

                    Case "navigation"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISNavigation), True)

                    Case "streetsday"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISStreets), True)
                    Case "streetsdark"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISStreetsNight), True)

                    Case "lightgray"
                        Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISLightGray), True)


                        '3D
                    Case "openstreetmap_3D"
                        Create3DMap(BasemapStyle.OSMStandard, False)

                    Case "hybrid_3D"
                        Create3DMap(BasemapStyle.ArcGISImagery, False)

                    Case "geographic_3D"
                        Create3DMap(BasemapStyle.ArcGISHumanGeography, False)

                    Case "topographic_3D"
                        Create3DMap(BasemapStyle.ArcGISTopographic, False)

                    Case "streetsday_3D"
                        Create3DMap(BasemapStyle.ArcGISStreets, False)

                    Case Else

                        ' If() turns Nothing into "", so both Nothing and an empty key fall back
                        ' to the 2D topographic map instead of reaching CreateOfflineMap.
                        If Len(If(strBaseMap, "")) > 0 Then
                            CreateOfflineMap(strBaseMap, False)
                        Else
                            Create2DMap(New Esri.ArcGISRuntime.Mapping.Map(BasemapStyle.ArcGISTopographic), True)
                        End If
                End Select

            Catch ex As Exception
                ' A failed map build only shows the message; the method continues and still sets
                ' the Cutter item visibility.
                MsgBox(ex.Message)
            End Try

        End If

        ' This runs after the terminal block, so for admin mode with object 79 the Cutter item is
        ' visible even on a terminal.
        If boolAdminMode And lngActDBObjectID = 79 Then
            MI_OpenCutter.Visibility = Visibility.Visible
        Else
            MI_OpenCutter.Visibility = Visibility.Collapsed
        End If

        'Nur für Testzwecke, dass entzoomen nicht übertrieben wird. Verhindert dass ein neuer Zoom sofort ausgelöst wird.
        If Not IsNothing(myMapView.Map) Then myMapView.Map.MinScale = 50000000

    End Sub

    Private Sub GridMap_Loaded(sender As Object, e As RoutedEventArgs)

        Try

            ' The test is a case-insensitive substring match, so any module name containing
            ' "kataster" starts the dictionary thread. Any exception raised here is discarded and
            ' loading goes on.
            If InStr(strActModul.ToLower, "kataster") > 0 Then
                Thread_LoadKatasterDictionary()
            ElseIf strActModul.ToLower = "telematik" Or strActModul.ToLower = "streckenkontrolle" Then
                'Nicht mit diesem Thread arbeiten. Zu viele Datensätze!
                'Daten werden beim Einsetzen der Route in den Layer geschrieben.
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Events"

#Region "Layout"

    ''' <summary>
    ''' The setter raises PropertyChanged only when the value really changes, so setting the same
    ''' visibility again triggers no binding update.
    ''' </summary>
    Property UC_IsSettingsButtonVisibility As Visibility
        Get
            ' Assigning to the property name sets the getter's return value.
            UC_IsSettingsButtonVisibility = UC_IsSettingsButtonVisibility_Value
        End Get
        Set(value As Visibility)
            If value <> UC_IsSettingsButtonVisibility_Value Then
                UC_IsSettingsButtonVisibility_Value = value
                NotifyPropertyChanged("UC_IsSettingsButtonVisibility")
            End If
        End Set
    End Property

#End Region

#End Region

End Class
