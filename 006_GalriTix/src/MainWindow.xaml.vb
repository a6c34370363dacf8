' Main window code that keeps the map's position when the basemap changes and reacts to reload
' requests stored in the database. SetMapScales reads the current scale and center before a
' basemap is chosen, so the view can be put back afterwards. Timer_CheckShellParameter checks
' tblGISShellParameter over the shared connection conn_SQL. When a request row exists, it clears
' overlays and cached info, refills the start parameters on a worker thread and reloads map info.
' It then deletes the row, so each request is handled once.
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Symbology
Imports MahApps.Metro.Controls
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading


Partial Public Class MainWindow

    Inherits MetroWindow

#Region "Variablen"

    Private TimerLoading As New DispatcherTimer
    ''' <summary>
    ''' Stopped for the length of a reload in Timer_CheckShellParameter and started again in its
    ''' Finally block, even if the reload throws.
    ''' </summary>
    Private TimerCheckShellParameter As New DispatcherTimer
    Private HighestIndex As Integer
    Public Stationierungsbezeichnung As String

#End Region 'Variablen'

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "MapScale"

    Private Sub SetMapScales()

        Member_Page_Gmap.brdFlight.Visibility = Visibility.Collapsed
        Dim dblScale As Double
        ' Scale and center are read before SearchMap changes the map, so they can be applied again
        ' to the new basemap further down.
        dblScale = Member_Page_Gmap.myMapView.GetCurrentViewpoint(Esri.ArcGISRuntime.Mapping.ViewpointType.CenterAndScale).TargetScale

        Dim MyExtend As Geometry.Geometry

        MyExtend = Member_Page_Gmap.myMapView.GetCurrentViewpoint(Esri.ArcGISRuntime.Mapping.ViewpointType.CenterAndScale).TargetGeometry


        ' Appending "" makes a Nothing basemap name count as empty, and then nothing is changed.
        If Len(strActBasemap & "") > 0 Then

            If Not strActBasemap = "OpenStreetMap" Then

                ' For a name starting with "3D_", the 2D view is brought back by checking
                ' RBOpenMap and swapping visibility. The saved viewpoint is not applied in this
                ' case.
                If Strings.Left(strActBasemap, 3) = "3D_" Then
                    '3D-Karte ist offen!
                    RBOpenMap.IsChecked = True
                    Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                    Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
                Else
                    SearchMap(strActBasemap)
                    If Not bool3D Then

                        ' The center point and the scale are set together as one viewpoint.
                        Member_Page_Gmap.myMapView.SetViewpoint(New Esri.ArcGISRuntime.Mapping.Viewpoint(DirectCast(MyExtend, Geometry.MapPoint), dblScale))
                    End If
                End If

            Else
                Member_Page_Gmap.MySceneView.Visibility = Visibility.Collapsed
                Member_Page_Gmap.myMapView.Visibility = Visibility.Visible
            End If
        End If
    End Sub

#End Region 'MapScale'

#Region "Timer"




    Public Sub Timer_CheckShellParameter()
        Dim mySQL As String
        Dim myReader As SqlDataReader

        ' Any state other than Closed, for example Open or Connecting, lets the check run.
        If Not conn_SQL.State.ToString.ToLower = "closed" Then

            ' A request is a row with Parameter 'GalriTix_Update' for the current user and the
            ' active client. Only whether such a row exists is checked.
            mySQL = "Select tblGISShellParameter.[Values], tblGISShellParameter.Timestamp
        From tblGISShellParameter
        WHERE (((tblGISShellParameter.Parameter)='GalriTix_Update') AND ((tblGISShellParameter.[User])=@User) AND ((tblGISShellParameter.ClientID)=@ClientID))"

            Dim myCommand As New SqlCommand(mySQL, conn_SQL)
            myCommand.Parameters.AddWithValue("@User", Environment.UserName)
            myCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
            myReader = myCommand.ExecuteReader()
            Dim boolHasRows As Boolean
            ' The reader is closed in Finally before conn_SQL is used again, since SqlClient
            ' allows one open reader per connection and the DELETE below runs on the same
            ' connection.
            Try
                boolHasRows = myReader.HasRows
            Finally
                myReader.Close()
            End Try
            If boolHasRows Then

                ' The poll timer is stopped during the reload and started again when the
                ' reload ends.
                TimerCheckShellParameter.Stop()
                Try
                boolUpdateParameter = True
                CloseFlyouts()
                FlyoutDrive.IsOpen = False

                FlyoutPoiInfo.IsOpen = False

                DicTeleInfo.Clear()
                lstActOverlay.Clear()
                lstCheckedKarteninfos.Clear()
                Member_Page_Gmap.myMapView.GraphicsOverlays.Clear()
                Member_Page_Gmap.MySceneView.GraphicsOverlays.Clear()

                Dim FillStartParameter As New System.Threading.Thread(AddressOf Thread_FillStartParameter)
                FillStartParameter.IsBackground = True
                FillStartParameter.Start()

                ' The loop spins until Thread_FillStartParameter has finished, so LoadKarteninfos
                ' runs only after the start parameters are filled.
                Do Until Not FillStartParameter.IsAlive
                    'nix
                Loop

                LoadKarteninfos()

                If (IsNothing(ThreadLoadPOIs)) Then

                End If

                ' After the row is deleted, the next check finds no rows and does not reload
                ' again. If the reload throws before this point, the row stays in place.
                mySQL = "DELETE FROM tblGISShellParameter
            WHERE Parameter = 'GalriTix_Update' AND [User] = @User AND ClientID = @ClientID"

                Dim myCommand2 As New SqlCommand(mySQL, conn_SQL)
                myCommand2.Parameters.AddWithValue("@User", Environment.UserName)
                myCommand2.Parameters.AddWithValue("@ClientID", lngActClientID)
                myCommand2.ExecuteNonQuery()

                If Me.WindowState = WindowState.Minimized Then
                    Me.WindowState = WindowState.Maximized
                End If

                ' Setting Topmost on and straight off again brings the window to the front without
                ' leaving it always on top.
                Me.Topmost = True
                Me.Topmost = False


                Finally
                    TimerCheckShellParameter.Start()
                End Try



            End If
        End If

    End Sub


#End Region 'Timer'

End Class
