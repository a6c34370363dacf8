' Build staging only (issue 13), compile-only placeholders: the shell names these classes and members,
' whose files are still out of the build (ValtaRel.vbproj, OutArea14/15/16). Each placeholder leaves this
' file when its real file comes in (issues 14-16); the file goes when it is empty.
Partial Public Class UC_Map
    ' Named by the master-data pages (issue 14: Lieferanten, Orte, Page_EditFieldValues); the real
    ' members are in UC_Map.xaml.vb, UC_Map.4/.10/.12.xaml.vb (issue 15).
    Public DicKatasterObjektArten As New Dictionary(Of Long, String)
    Public boolDontMakeView As Boolean
    Public Sub ShowGeodatenWithFlexi(FlexiColumn_ID As String, DG As DataGrid, Optional OverlayID As String = "Karteninfo_")
        Throw New NotSupportedException("UC_Map.12.xaml.vb is not yet in the build (issue 15).")
    End Sub
    Public Function GeocodeAddressAsync(address As String) As Task(Of Esri.ArcGISRuntime.Geometry.MapPoint)
        Throw New NotSupportedException("UC_Map.10.xaml.vb is not yet in the build (issue 15).")
    End Function
    Public Function CreateGeoType(Geo As Esri.ArcGISRuntime.Geometry.Geometry) As String
        Throw New NotSupportedException("UC_Map.4.xaml.vb is not yet in the build (issue 15).")
    End Function
End Class
Partial Public Class MainPage_Kataster
End Class
Partial Public Class MainPage_Ressourcenmanager
End Class
Partial Public Class SubPage_Einsatzmanager_Strassenfilter
    Inherits Page
End Class
Partial Public Class Page_MapOwnPOI
    Inherits Page
End Class
Module AreasOutOfBuild_Functions
    ' Startup steps of MainWindow.StartBackgroundStartupTasks; issue 16 names them among the MainSettings
    ' functions defined nowhere. RunBackgroundStartupStep logs the exception and goes on.
    Public Sub CleanOldTransfers(SQLConn As SqlClient.SqlConnection, boolSilent As Boolean)
        Throw New NotSupportedException("CleanOldTransfers: issue 16")
    End Sub
    Public Sub StartUpdate(SQLConn As SqlClient.SqlConnection)
        Throw New NotSupportedException("StartUpdate: issue 16")
    End Sub
    Public Sub CheckBackupRestore(strServer As String, strDatabase As String, strUser As String, strPassword As String, SQLConn As SqlClient.SqlConnection)
        Throw New NotSupportedException("CheckBackupRestore: issue 16")
    End Sub
End Module
Module Mod_GIS
    ' ClsDynamicFunctions (own POIs): the real module is Mod_GIS.vb (issue 15).
    Public Sub SaveAsOwnPOI(lstReturnedValues As List(Of String))
        Throw New NotSupportedException("Mod_GIS.vb is not yet in the build (issue 15).")
    End Sub
End Module
' Issue 16 (admin area) names these; each leaves when its real file comes in (issues 14/15).
Partial Public Class Page_MonthCalendar
    Inherits Page
End Class
Partial Public Class UC_Map
    ' ClsDynamicContextMenu.GetTelePOIStrassen: the real members are in UC_Map.xaml / UC_Map.*.xaml.vb (issue 15).
    Friend myMapView As Esri.ArcGISRuntime.UI.Controls.MapView
    Friend brdMapSettings, brdMap, brd_SketchSave As Border
    Friend btnSketchSave_Save As Button
    Public boolUseSketchEditor As Boolean
    Public Class SearchPOIInformations
        Public HasXY As Boolean = True
        Public HasGeostring As Boolean = True
        Public HasGeotype As Boolean = True
    End Class
    Public Sub SetUCMap_Loading(Show As Boolean)
        Throw New NotSupportedException("UC_Map is not yet in the build (issue 15).")
    End Sub
    Public Function GetRectEnvelopeWgs84(rect As Esri.ArcGISRuntime.Geometry.Geometry) As Esri.ArcGISRuntime.Geometry.Envelope
        Throw New NotSupportedException("UC_Map is not yet in the build (issue 15).")
    End Function
    Public Sub FillList_XY(clsInfos As SearchPOIInformations, IDList As List(Of Long), env As Esri.ArcGISRuntime.Geometry.Envelope)
        Throw New NotSupportedException("UC_Map is not yet in the build (issue 15).")
    End Sub
    Public Sub FillList_Geostring(clsInfos As SearchPOIInformations, lstIDs As List(Of Long), env As Esri.ArcGISRuntime.Geometry.Envelope)
        Throw New NotSupportedException("UC_Map is not yet in the build (issue 15).")
    End Sub
    Public Sub FillList_GeoType(clsInfos As SearchPOIInformations, lstIDs As List(Of Long), env As Esri.ArcGISRuntime.Geometry.Envelope)
        Throw New NotSupportedException("UC_Map is not yet in the build (issue 15).")
    End Sub
End Class
Module AreasOutOfBuild_Functions16
    ' ClsDynamicContextMenu: the real one is in Mod_Funktionen.10.vb (issue 15).
    Public Sub ExportShape(ByVal DG As DataGrid, Optional ByVal strExportModul As String = "")
        Throw New NotSupportedException("Mod_Funktionen.10.vb is not yet in the build (issue 15).")
    End Sub
End Module
Partial Public Class UC_Aufträge
    Inherits UserControl
End Class
