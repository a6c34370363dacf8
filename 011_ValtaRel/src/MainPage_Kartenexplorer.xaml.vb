' Code-behind for a map explorer page that has a map control but no grid. On initialization it
' hands its controls and its MainPagePropertys object to the shared page-setup module, applies
' field settings and then switches off the loading display. When the page becomes visible again,
' the shared visibility handler receives the same properties object. Set_clsPOIInformations fills
' a caller's object with the table and column names that hold point coordinates and geography
' data.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ValtaRel.ValtaRel
Imports System.Windows.Automation
Public Class MainPage_Kartenexplorer
    ''' <summary>
    ''' ObjPage = Me lets the shared modules reach this page through its properties object.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(159) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "Karte", .ObjPage = Me}
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    Private lstStatus As New List(Of String)
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Setup runs before field settings, and the loading display is cleared only at the end.
        ExecStartUpProcedures()

        Mod_PageSettings.PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, True)
        Mod_Fields.SetAllFieldSettings(Me, Me)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    Private Sub ExecStartUpProcedures()
        Exit Sub
    End Sub
    Sub SetPageSettings()
        Mod_PageSettings.LoadPageSettings(strActModul)
    End Sub
    Sub SetComboboxen(SQLConn As SqlConnection)
        Exit Sub
    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only a change to visible is handled; hiding the page does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys:=MainPagePropertys)
        End If
    End Sub
    Function GetUC_Flexi() As UC_Flexi
        Return Nothing
    End Function
    ''' <summary>
    ''' This is the only accessor here that returns a control; the flexi grid accessors return
    ''' Nothing.
    ''' </summary>
    Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function
    Function GetDGFlexi() As DataGrid
        Return Nothing
    End Function
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Public Async Sub CopyFlexiRow()

    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)

        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.",
                             "Ok", "", "", "", 0)


    End Sub
    ''' <summary>
    ''' The parameter is untyped, so its members are resolved at run time; the same object is
    ''' changed and then returned.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos) As Object
        clsInfos.HasXY = True
        clsInfos.HasGeostring = True
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = False
        clsInfos.strMainTable = "tblGISKartenInfos"
        clsInfos.strMainIDField = "KartInfoID"
        clsInfos.strTableField_Y = "Breitengrad"
        clsInfos.strTableField_X = "Laengengrad"
        clsInfos.strTableField_Geostring = "GPSString"
        clsInfos.strTableField_GeoType = "Geography"
        Return clsInfos
    End Function
    Public Async Sub DeleteFlexiRow()

    End Sub

End Class
