' Loads per-module map settings into fields, falling back to the last stored map and to fixed
' defaults, and scales menu items in DDB by the current zoom value. It also starts a background
' thread that fills DicKatasterGeoDaten once, and it loads DicKatasterObjektArten on the calling
' thread. The getters expose the views and the flags that SetPageSettings sets. Taps on either
' view go to POI selection only while UC_AllowTapped is set.
Imports MahApps.Metro.Controls
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class UC_Map
    Inherits UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Private Function SearchLastMap_FieldValues() As String

        ' Stays the result when the lookup returns no values or throws.
        Dim strReturn = "openstreetmap"

        Try
            Using ActSQLConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
                Dim lstReturnValue = cyneren.base.Functions.GetFieldValue(lngActDBObjectID, "", lngActClientID, lngActUserID, "", "ValtaRel_LastMap", "", "", ActSQLConnection)

                ' Only the first returned value is used.
                If lstReturnValue.Count > 0 Then
                    strReturn = lstReturnValue.Item(0)
                End If
            End Using
        Catch ex As Exception
            'kein Eintrag
        End Try

        Return strReturn

    End Function

    Public Sub SetPageSettings()
        If boolAllowUC_Map = True Then

            Dim dicPageSettings = LoadPageSettings(strActModul)
            ' A BaseMap entry in the page settings wins over the last map stored under
            ' "ValtaRel_LastMap".
            If dicPageSettings.ContainsKey("BaseMap") Then
                strBaseMap = dicPageSettings("BaseMap")
            Else
                strBaseMap = SearchLastMap_FieldValues()
            End If

            'Labeling
            If dicPageSettings.ContainsKey("boolShowLabels") Then
                ' Missing label keys default to True, so labels are shown unless the settings turn
                ' them off.
                boolShowLabels = CBool(dicPageSettings("boolShowLabels"))
            Else
                boolShowLabels = True
            End If

            If dicPageSettings.ContainsKey("boolShowLabelsByOwnPoi") Then
                boolShowLabelsByOwnPoi = CBool(dicPageSettings("boolShowLabelsByOwnPoi"))
            Else
                boolShowLabelsByOwnPoi = True
            End If

            'Dynamisches Laden
            If dicPageSettings.ContainsKey("boolLoadDynamic") Then
                boolLoadDynamic = dicPageSettings("boolLoadDynamic")
            Else
                boolLoadDynamic = True
            End If

            ' Unlike the other flags, a missing entry here defaults to False.
            If dicPageSettings.ContainsKey("boolShowAllObjects") Then
                boolShowAllObjects = dicPageSettings("boolShowAllObjects")
            Else
                boolShowAllObjects = False
            End If

            'MenuItem WarpValue
            Try
                ' The GetType equality matches only exact MenuItem instances, not subclasses.
                For Each vanyItem As Object In DDB.Items
                    If vanyItem.GetType() = GetType(MenuItem) Then
                        Dim MyScaleTransform = TryCast(vanyItem.LayoutTransform, ScaleTransform)
                        ' An existing ScaleTransform is kept, so dblActZoomValue only reaches
                        ' items that have none yet. With a zoom of 1.25, such an item gets
                        ' ScaleTransform(1.25, 1.25).
                        If MyScaleTransform Is Nothing Then
                            MyScaleTransform = New ScaleTransform(dblActZoomValue, dblActZoomValue)
                            vanyItem.LayoutTransform = MyScaleTransform
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub Thread_LoadKatasterDictionary()
        Try

            If boolAllowUC_Map = True Then
                ' Loading starts only while the dictionary is empty, so it runs once per empty
                ' state.
                If DicKatasterGeoDaten.Count = 0 Then

                    ' If the previous thread is in any state other than Stopped, Exit Try leaves
                    ' the whole Try block. That also skips the DicKatasterObjektArten load for
                    ' this call.
                    If IsNothing(ThreadFillKatasterGeodaten) = False Then
                        'wenn Thread schon gestartet wird ignorieren!
                        If ThreadFillKatasterGeodaten.ThreadState <> System.Threading.ThreadState.Stopped Then
                            Exit Try
                        End If
                    End If

                    ' IsBackground keeps the thread from holding the process open on exit.
                    ThreadFillKatasterGeodaten = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Thread_FillKatasterGeodaten)) With {.IsBackground = True}
                    ThreadFillKatasterGeodaten.Start()
                End If
            End If
            ' This load runs on the calling thread and does not depend on boolAllowUC_Map.
            If DicKatasterObjektArten.Count = 0 Then
                DicKatasterObjektArten = GetKatasterObjektArten(cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
            End If

        Catch ex As Exception
            ' Any failure in either load is only reported in a message box.
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Sub Thread_FillKatasterGeodaten()

        ' Runs on the background thread. Until this assignment completes, DicKatasterGeoDaten
        ' keeps its old contents.
        DicKatasterGeoDaten = GetKatasterGeoDaten(cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))

    End Sub

    Public Function GetMapView() As Esri.ArcGISRuntime.UI.Controls.MapView
        Return myMapView
    End Function

    Public Function GetSceneView() As Esri.ArcGISRuntime.UI.Controls.SceneView
        Return MySceneView
    End Function

    Public Function GetShowLabels() As Boolean
        Return boolShowLabels
    End Function

    ''' <summary>
    ''' No return type is declared, so the Boolean comes back as Object.
    ''' </summary>
    Public Function GetShowLabelsByOwnPoi()
        Return boolShowLabelsByOwnPoi
    End Function

    Public Function GetLoadDynamic() As Boolean
        Return boolLoadDynamic
    End Function

    Private Sub MyMapView_GeoViewTapped(sender As Object, e As Esri.ArcGISRuntime.UI.Controls.GeoViewInputEventArgs) Handles MySceneView.GeoViewTapped, myMapView.GeoViewTapped
        ' The flag is checked on every tap, so changing UC_AllowTapped takes effect at once.
        If UC_AllowTapped_Value Then
            SelectPOIsAsync(e)
        End If
    End Sub

    Private Sub Sketch(sender As Object, e As EventArgs)
        ' The timer is stopped before the mouse-up handler runs with Nothing arguments, so each
        ' start of TimerSketch triggers it once.
        TimerSketch.Stop()
        MyMapView_MouseUp(Nothing, Nothing)
    End Sub

    Public Property UC_AllowTapped As Boolean
        Get
            Return UC_AllowTapped_Value
        End Get
        Set(value As Boolean)
            ' The notification is raised only on a real change.
            If value <> UC_AllowTapped_Value Then
                UC_AllowTapped_Value = value
                NotifyPropertyChanged("UC_AllowTapped")
            End If
        End Set
    End Property

End Class
