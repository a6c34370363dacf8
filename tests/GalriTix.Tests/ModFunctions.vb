' Stands in for 006's ModFunctions module (ModFunctions*.vb), which holds WPF controls and cannot load under Mono (Friend:
' xunit does not look into it for tests, where the WPF-typed handlers of the compiled parts would stop it):
' only the globals and routines ModXML.vb, MainWindow.xaml.vb and MainWindow.VersionDrive.xaml.vb reach; the layer tree's reload counts its calls.
Friend Module ModFunctions
    Public strActApplicationPath, strActBackendPath, strActFrontendPath, strDriver, strServer, strDatabase, strActBasemap, strFlexiSearchText As String
    Public strUser As String = "gis_user"
    Public strPassword, strActGISVersion As String
    Public lngActClientID, lngActGISVersion, ActSelectedID, lngFlightSpeed As Long
    Public ByteVersion As Byte
    Public boolDrawPointOutline, boolDrawTextsymbol, boolLoadDynamicGraphics, boolAutoloadTracking, boolUpdateParameter, bool3D, boolSpeed, boolFollow, boolTimerChangeSource As Boolean
    Public conn_SQL As SqlClient.SqlConnection
    Public TimerDrive, TimerChangeSource As System.Windows.Threading.DispatcherTimer
    Public Member_MainWindows As MainWindow
    Public Member_Page_Gmap As Object = New With {.myMapView = New With {.GraphicsOverlays = New List(Of Object)}, .MySceneView = New With {.GraphicsOverlays = New List(Of Object)}}
    Public ActFoundOverlay, RBOpenMap As Object
    Public ThreadLoadPOIs As Threading.Thread
    Public DicTeleInfo As New Dictionary(Of Long, String)
    Public lstActOverlay As New List(Of Object)
    Public lstCheckedKarteninfos As New List(Of String)
    Public intNeuGeladen As Integer

    Public Sub LoadKarteninfos()
        intNeuGeladen += 1
    End Sub
    Public Sub CloseFlyouts()
    End Sub
    Public Sub RemoveTimeSpanSymbols(Optional RemoveAll As Boolean = False)
    End Sub
    Public Sub ShowTimeSpan()
    End Sub
    Public Sub SearchMap(Mapname As String)
    End Sub
    Public Sub TimerDrive_Tick(Sender As Object, e As EventArgs)
    End Sub
End Module
