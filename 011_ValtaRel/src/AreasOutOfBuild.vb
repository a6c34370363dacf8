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
Partial Public Class ClsDynamicContextMenu
    ' Called by UC_Flexi's "select all" menu entry; the real method is in ClsDynamicContextMenu.vb (issue 16).
    Public Sub SelectAll_MultiSelect(sender As Object, e As RoutedEventArgs)
        Throw New NotSupportedException("ClsDynamicContextMenu.vb is not yet in the build (issue 16).")
    End Sub
End Class
Partial Public Class Page_CheckAndShowMassenänderung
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
