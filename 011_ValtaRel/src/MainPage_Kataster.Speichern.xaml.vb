' Saves the Kataster object that is being edited on the main page, or hands the save over to the
' Kataster subpage, depending on two pieces of page state: pending check changes in
' DicCheckChanges and the boolChangeKopfdaten flag. On a direct save, the header fields are
' validated and the map sketch is turned into a marker type and a WGS84 point string. The
' tblObject row is then updated, and a control entry is written if the own object number changed.
' Finally, the selected map graphic is hidden and the grid row, the map caches and the Kataster
' view are reloaded.
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.UI
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports Syncfusion.Windows.Controls.Input
Imports System.Windows.Threading
Imports System.Windows.Markup.XmlnsDictionary
Imports System.Text.RegularExpressions
Imports Syncfusion
Imports System.Data.OleDb
Imports ClosedXML


Imports Microsoft.Win32
Imports System.Web
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports SautinSoft
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports System.Drawing
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Esri.ArcGISRuntime.Geometry
Imports System.Data.DataRowExtensions
Imports Syncfusion.Windows.Controls.Notification
Imports System.Math
Imports Syncfusion.Pdf

Imports Syncfusion.Pdf.Grid
Imports Syncfusion.UI.Xaml.Diagram

Imports System.Windows.Forms
Imports Syncfusion.XlsIO
Imports Syncfusion.Windows.Tools.Controls
Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Shared
Imports SautinSoft.Document
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Data
Imports Syncfusion.Windows
Imports MahApps.Metro.Automation
Imports System.Windows.Automation.Peers
Imports System.Web.UI.WebControls
Imports Syncfusion.Windows.Shared.CollectionViewGroupInternal
Imports System.Globalization.CultureInfo


Imports System.Drawing.Imaging
Imports System.Windows.Media.Effects
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports cyneren.base


Partial Public Class MainPage_Kataster


    ''' <summary>
    ''' Runs as a command handler and picks one of three paths. If CheckBeforeSave reports a
    ''' problem, it only shows that message. If only header data changed, it saves directly.
    ''' Otherwise it opens SubPage_Kataster_Neu on the lock screen.
    ''' </summary>
    Public Async Sub Save_Data(sender As Object, e As ExecutedRoutedEventArgs)
        ' Or evaluates both sides, so the Else branch below is reached only when check changes are
        ' pending and the header flag is True at the same time.
        If DicCheckChanges.Count = 0 Or boolChangeKopfdaten = False Then
            ' Any non-empty text returned here blocks every save path and is shown as a
            ' plausibility error.
            Dim strMeldung As String = CheckBeforeSave(Me, False, True)
            If Len(strMeldung) > 0 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strMeldung, "Ok", "", "", "", 0)
            Else
                ' When this branch is reached, the outer condition guarantees DicCheckChanges is
                ' empty, so this is a header-only save that never involves the subpage.
                If boolChangeKopfdaten = True Then
                    Dim boolError As Boolean = False
                    ' The external object number and the next control date are mandatory. All
                    ' errors are gathered into one flag so a single message covers them.
                    If Len(txtExternObjectID.Text & "") = 0 Or Not IsNumeric(txtExternObjectID.Text) Then boolError = True
                    If Len(datNaechstesKontrolldatum.Text & "") = 0 Then boolError = True
                    If Not IsDate(datNaechstesKontrolldatum.Text) Then boolError = True
                    ' The coordinate, E/N and kilometer fields may be left empty, but any text
                    ' entered in them must be numeric.
                    If Len(txtLaengengrad.Text & "") > 0 AndAlso Not IsNumeric(txtLaengengrad.Text) Then boolError = True
                    If Len(txtBreitengrad.Text & "") > 0 AndAlso Not IsNumeric(txtBreitengrad.Text) Then boolError = True
                    If Len(txtE.Text & "") > 0 AndAlso Not IsNumeric(txtE.Text) Then boolError = True
                    If Len(txtN.Text & "") > 0 AndAlso Not IsNumeric(txtN.Text) Then boolError = True
                    If Len(txtKM.Text & "") > 0 AndAlso Not IsNumeric(txtKM.Text) Then boolError = True
                    ' A typed text that does not match a selection counts as an error unless some
                    ' item's second column equals the text exactly. In that case the item is
                    ' selected and the error is cleared again.
                    If cboObjektart.SelectedIndex < 0 Then
                        boolError = True
                        For i = 0 To cboObjektart.Items.Count - 1
                            If Nz(cboObjektart.Items.Item(i).row.itemarray(1), Nothing) = cboObjektart.Text Then
                                ' boolAllowChanges is True only around the programmatic
                                ' SelectedIndex assignment and is reset straight after, so code
                                ' that reads it sees the flag only during this selection.
                                MainPagePropertys.boolAllowChanges = True
                                cboObjektart.SelectedIndex = i
                                MainPagePropertys.boolAllowChanges = False
                                boolError = False
                                Exit For
                            End If
                        Next
                    End If
                    If cboAbschnitt.SelectedIndex < 0 Then
                        boolError = True
                        For i = 0 To cboAbschnitt.Items.Count - 1
                            ' The match compares the text in column 0 with the combo box text.
                            If cboAbschnitt.Items.Item(i).row.itemarray(0) = cboAbschnitt.Text Then
                                MainPagePropertys.boolAllowChanges = True
                                cboAbschnitt.SelectedIndex = i
                                MainPagePropertys.boolAllowChanges = False
                                boolError = False
                                Exit For
                            End If
                        Next
                    End If


                    ' A number of zero counts as missing, even if the text itself passed the
                    ' numeric check.
                    Dim lngExternObjectID As Long = Nz(txtExternObjectID.Text, 0)
                    If lngExternObjectID = 0 Then boolError = True
                    ' A single message covers all the checks above. Nothing is written when any of
                    ' them fails.
                    If boolError Then
                        Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Die Ortsdetails oder die Objektnummer konnten nicht ermittelt werden." & vbNewLine & "Prüfen Sie, ob der Arbeitsort in Ihren Stammdaten noch exisitiert und versuchen es dann erneut.", "Ok", "", "", "", 0)
                    Else
                        ' Puts the Kataster fields into loading state; the matching reset is the
                        ' final step of this successful branch.
                        SetLoadingKatasterFields(True)

                        ' Coordinates are kept as strings and go to the database as string
                        ' parameters.
                        Dim strLaengengrad As String = Nz(txtLaengengrad.Text, 0)
                        Dim strBreitengrad As String = Nz(txtBreitengrad.Text, 0)
                        Dim strE As String = Nz(txtE.Text, 0)
                        Dim strN As String = Nz(txtN.Text, 0)
                        Dim strKM As String = Nz(txtKM.Text, 0)
                        Dim bytMarkerArt As Byte
                        Dim strGPSString As String = ""
                        ' The stored point string and the old marker type are taken over only
                        ' while the GPS string panel is visible. Otherwise the marker type stays 0
                        ' and the point string stays empty.
                        If SP_GPSString.Visibility = Visibility.Visible Then
                            strGPSString = Nz(txtGPSString.Text, 0)
                            bytMarkerArt = GetOldMarkerArt()
                        End If

                        ' Decimal commas become points, so an entry of "47,3769" is stored as
                        ' "47.3769".
                        strLaengengrad = Replace(strLaengengrad, ",", ".")
                        strBreitengrad = Replace(strBreitengrad, ",", ".")
                        strN = Replace(strN, ",", ".")
                        strE = Replace(strE, ",", ".")
                        strKM = Replace(strKM, ",", ".")

                        ' An active sketch editor always overrides the values above. Its creation
                        ' mode decides the marker type: 1 point, 2 polygon, 3 line. Any other mode
                        ' leaves the marker type unchanged and the point string empty.
                        If UC_Map.boolUseSketchEditor = True Then
                            strGPSString = ""
                            Select Case UC_Map.myMapView.SketchEditor.CreationMode
                                ' For a point, the latitude and longitude fields are kept and no
                                ' vertex string is stored.
                                Case SketchCreationMode.Point
                                    bytMarkerArt = 1
                                    strGPSString = ""

                                Case SketchCreationMode.Polygon
                                    ' Only the vertices of the first part are stored. Each vertex
                                    ' is projected to WGS84 and written as "x,y" followed by a
                                    ' space, so two vertices give "8.5,47.3 8.6,47.4 " with a
                                    ' trailing space.
                                    For i = 0 To CType(UC_Map.myMapView.SketchEditor.Geometry, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).PointCount - 1
                                        Dim myPoint As MapPoint = GeometryEngine.Project(CType(UC_Map.myMapView.SketchEditor.Geometry, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).Points.Item(i), SpatialReferences.Wgs84)
                                        ' The X and Y doubles are converted to text first, and the
                                        ' Replace keeps a locale's decimal comma from being
                                        ' confused with the comma that separates X and Y.
                                        strGPSString = strGPSString & Replace(myPoint.X, ",", ".") & "," & Replace(myPoint.Y, ",", ".") & " "
                                    Next
                                    ' A polygon or a line is described entirely by its vertex
                                    ' string, so the single-point latitude and longitude are
                                    ' stored as "0".
                                    bytMarkerArt = 2 'Polygon
                                    strLaengengrad = "0"
                                    strBreitengrad = "0"


                                ' Builds the same vertex string for a polyline, again from the
                                ' first part only.
                                Case SketchCreationMode.Polyline
                                    For i = 0 To CType(UC_Map.myMapView.SketchEditor.Geometry, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).PointCount - 1
                                        Dim myPoint As MapPoint = GeometryEngine.Project(CType(UC_Map.myMapView.SketchEditor.Geometry, Esri.ArcGISRuntime.Geometry.Multipart).Parts(0).Points.Item(i), SpatialReferences.Wgs84)
                                        strGPSString = strGPSString & Replace(myPoint.X, ",", ".") & "," & Replace(myPoint.Y, ",", ".") & " "
                                    Next
                                    bytMarkerArt = 3 'Linie
                                    strLaengengrad = "0"
                                    strBreitengrad = "0"
                            End Select

                        End If

                        ' The row to update is the one currently selected in the flexible grid,
                        ' not one derived from the form fields.
                        Dim lngObjectID As Long = MainPagePropertys.DGFlexi.SelectedItem("ObjectID")
                        Dim lngObjectArtID As Long
                        Dim lngNKAbschnittID As Long

                        ' These loops repeat the matching from the validation step, this time to
                        ' read the IDs. If no item matches, the ID stays 0 and 0 is written.
                        For i = 0 To cboObjektart.Items.Count - 1
                            If Nz(cboObjektart.Items.Item(i).row.itemarray(1), Nothing) = cboObjektart.Text Then
                                MainPagePropertys.boolAllowChanges = True
                                cboObjektart.SelectedIndex = i
                                ' Column 0 of the matching Objektart item is the ID written to
                                ' ObjectArtID.
                                lngObjectArtID = cboObjektart.Items.Item(i).row.itemarray(0)
                                MainPagePropertys.boolAllowChanges = False
                                Exit For
                            End If
                        Next
                        For i = 0 To cboAbschnitt.Items.Count - 1
                            If cboAbschnitt.Items.Item(i).row.itemarray(0) = cboAbschnitt.Text Then
                                MainPagePropertys.boolAllowChanges = True
                                cboAbschnitt.SelectedIndex = i
                                ' Column 1 of the matching Abschnitt item is the ID written to
                                ' NKAbschnittID.
                                lngNKAbschnittID = cboAbschnitt.Items.Item(i).row.itemarray(1)
                                MainPagePropertys.boolAllowChanges = False
                                Exit For
                            End If
                        Next


                        ' This connection serves both the update and the optional control
                        ' transfer, and the Finally block disposes of it even if either one
                        ' throws.
                        Dim myConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                        Try
                            Dim strSQL As String = "UPDATE tblObject Set externObjectID=@externObjectID, ObjectArtID =@ObjectArtID" &
                                              ", NKAbschnittID=@NKAbschnittID, Breite=@Breite, Laenge=@Laenge, Rechts=@Rechts, Hoch=@Hoch, firstDate=@firstDate, NextVisitDate=@NextVisitDate, Kilometer=@Kilometer, GPSString=@GPSString, MarkerArt=@MarkerArt
                    WHERE ObjectID=@ObjectID"
                            ' Every value goes in as a parameter. firstDate is filled from the
                            ' last-control-date field and NextVisitDate from the next-control-date
                            ' field.
                            Using updCommand As New SqlCommand(strSQL, myConn)
                                updCommand.Parameters.AddWithValue("@externObjectID", lngExternObjectID)
                                updCommand.Parameters.AddWithValue("@ObjectArtID", lngObjectArtID)
                                updCommand.Parameters.AddWithValue("@NKAbschnittID", lngNKAbschnittID)
                                updCommand.Parameters.AddWithValue("@Breite", strBreitengrad)
                                updCommand.Parameters.AddWithValue("@Laenge", strLaengengrad)
                                updCommand.Parameters.AddWithValue("@Rechts", strE)
                                updCommand.Parameters.AddWithValue("@Hoch", strN)
                                updCommand.Parameters.AddWithValue("@firstDate", FormatDateToSQLDate(datLetztesKontrolldatum.Text))
                                updCommand.Parameters.AddWithValue("@NextVisitDate", FormatDateToSQLDate(datNaechstesKontrolldatum.Text))
                                updCommand.Parameters.AddWithValue("@Kilometer", strKM)
                                updCommand.Parameters.AddWithValue("@GPSString", strGPSString)
                                updCommand.Parameters.AddWithValue("@MarkerArt", bytMarkerArt)
                                updCommand.Parameters.AddWithValue("@ObjectID", lngObjectID)
                                updCommand.ExecuteNonQuery()
                            End Using

                            ' The transfer of control entries runs only when own object numbers
                            ' are in use, an own-number field exists and the new number differs
                            ' from the one that field shows.
                            If boolUseOwnObjectID And lngExternObjectID > 0 Then
                                If Not IsNothing(ObjOwnObjectID) Then
                                    If lngExternObjectID <> CLng(Nz(ObjOwnObjectID.text, 0)) Then
                                        'Objectkontrolleinträge Übertragen
                                        Dim dteHistDate As Date
                                        Dim lngHistArt As Long
                                        Dim strHistPers As String
                                        ' The generation and the object ID are Long values that
                                        ' are concatenated into the text. The grouping returns one
                                        ' row per distinct combination of next visit date, person
                                        ' and control type.
                                        strSQL = "SELECT tblObject.NextVisitDate, tblObjectKontrolle.PersNr, tblObjectKontrolle.ObjectKontrollArtID
                                FROM (tblObject INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID) INNER JOIN tblObjectKontrollRelation ON tblObjectKontrolle.ObjectKontrollID = tblObjectKontrollRelation.ObjectKontrollID
                                WHERE (((tblObject.ActualGeneration)=" & lngActGeneration & ") AND ((tblObject.ObjectID)=" & lngObjectID & "))
                                GROUP BY tblObject.NextVisitDate, tblObjectKontrolle.PersNr, tblObjectKontrolle.ObjectKontrollArtID"
                                        Using myCommand As New SqlCommand(strSQL, myConn)
                                            Using myReader As SqlDataReader = myCommand.ExecuteReader
                                                ' Each row overwrites the three variables, so only
                                                ' the last row read is passed on. With no rows they
                                                ' keep their defaults: the minimum Date, Nothing and
                                                ' 0.
                                                Do While myReader.Read()
                                                    dteHistDate = myReader.GetValue(0)
                                                    strHistPers = myReader.GetValue(1)
                                                    lngHistArt = myReader.GetValue(2)
                                                Loop
                                            End Using
                                        End Using

                                        ' After this, the own-number field shows the new number,
                                        ' so a later save with the same number does not repeat the
                                        ' transfer.
                                        ObjOwnObjectID.text = lngExternObjectID
                                        Dim HistCheckChanges As New List(Of String)

                                        ' The changes come from the main page registered under
                                        ' lngActDBObjectID, which is not necessarily the same
                                        ' object as Me.DicCheckChanges.
                                        For i = 0 To DicMainPages.Item(lngActDBObjectID).DicCheckChanges.Count - 1
                                            Dim dicChanges As Dictionary(Of Long, String) = DicMainPages.Item(lngActDBObjectID).DicCheckChanges
                                            ' Each entry becomes "key|value", with the words True
                                            ' and False in the value replaced by Wahr and Falsch.
                                            ' For example, key 12 with value "True" becomes
                                            ' "12|Wahr".
                                            HistCheckChanges.Add(dicChanges.Keys(i) & "|" & dicChanges.Values(i).Replace("True", "Wahr").Replace("False", "Falsch"))
                                        Next

                                        ' The control record uses today's date, the history values
                                        ' read above and the still-open connection, so it is
                                        ' written before the Finally block disposes of that
                                        ' connection.
                                        cyneren.base.Kataster.SaveKatasterKontrolle(lngObjectID, lngHistArt, Now.Date, dteHistDate, strHistPers, HistCheckChanges, True, lngActClientID, lngActUserID, myConn)
                                    End If
                                End If
                            End If

                        Finally
                            If myConn IsNot Nothing Then myConn.Dispose()
                        End Try

                        ' When all objects are shown on the map, the graphic that was selected
                        ' before the save is hidden. The reload further down then redraws the
                        ' object from fresh data.
                        If UC_Map.boolShowAllObjects = True Then
                            Dim myActSelectedGraphic As Esri.ArcGISRuntime.Geometry.Geometry
                            ' Exit For only leaves the inner loop, so across all overlays the
                            ' geometry from the last overlay with a selection is kept.
                            For Each tempOverly As GraphicsOverlay In UC_Map.MySceneView.GraphicsOverlays
                                If tempOverly.SelectedGraphics.Count > 0 Then
                                    For Each tempGra As Graphic In tempOverly.SelectedGraphics
                                        myActSelectedGraphic = tempGra.Geometry
                                        Exit For
                                    Next
                                End If
                            Next

                            ' The map view is searched after the scene view, so a selection in the
                            ' map view replaces one found in the scene.
                            For Each tempOverly As GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
                                If tempOverly.SelectedGraphics.Count > 0 Then
                                    For Each tempGra As Graphic In tempOverly.SelectedGraphics
                                        myActSelectedGraphic = tempGra.Geometry
                                        Exit For
                                    Next
                                End If
                            Next

                            ' Graphics are matched by their geometry's ToString text, and only
                            ' graphics in the map view's overlays are hidden.
                            For Each myOverly As GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
                                For Each tempGraph As Graphic In myOverly.Graphics
                                    ' If nothing was selected, the geometry is Nothing and no
                                    ' graphic is hidden.
                                    If myActSelectedGraphic IsNot Nothing AndAlso tempGraph.Geometry.ToString = myActSelectedGraphic.ToString Then
                                        tempGraph.IsVisible = False
                                    End If
                                Next

                            Next

                        End If

                        'Refresh DG
                        Dim myFlexi As UC_Flexi = DicMainPages.Item(lngActDBObjectID).getUC_Flexi
                        ' The table and the source are captured before the refresh so that only
                        ' the saved row is reloaded into the existing table.
                        Dim myDT As DataTable = myFlexi.GetDT()
                        Dim strFlexiSource As String = myFlexi.GetActFlexiSource()
                        ' The lock stays set until the reload and the refocus below are done.
                        boolLockRefreshDG = True

                        ' The first connection is already disposed at this point, so the refresh
                        ' opens a new one and disposes of it in its own Finally block.
                        myConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        Try
                            myFlexi.RefreshDataTable("ObjectID", lngObjectID, strFlexiSource, myDT, False, myConn, Nothing)
                        Finally
                            If myConn IsNot Nothing Then myConn.Dispose()
                        End Try
                        ' Clearing the object-type and geodata caches before ReloadKataster makes
                        ' the reload rebuild them from the database.
                        UC_Map.DicKatasterObjektArten.Clear()
                        ' Selection changes are blocked while the grid jumps to row 0 and the view
                        ' reloads. The saved object is focused again only after the block is
                        ' lifted.
                        MainPagePropertys.boolDontAllowSelectionChange = True
                        MainPagePropertys.DGFlexi.SelectedIndex = 0
                        ShowSaveButton(False)
                        MainPagePropertys.boolNew = False
                        UC_Map.DicKatasterGeoDaten.Clear()
                        ReloadKataster(Nothing, Nothing)
                        MainPagePropertys.boolDontAllowSelectionChange = False
                        ' Moves the grid focus back to the object that was just saved, found by
                        ' its ObjectID.
                        myFlexi.SetFocusonID(lngObjectID, 0, "", True)
                        boolLockRefreshDG = False
                        ShowSaveButton(False)
                        ' Shows a green confirmation in the status bar.
                        ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)

                        SetLoadingKatasterFields(False)
                    End If
                Else

                    ' The subpage is told to save without findings only when no check changes are
                    ' pending.
                    If DicCheckChanges.Count > 0 Then boolSaveWithoutFeststellung = False Else boolSaveWithoutFeststellung = True
                    ' The Kataster subpage is opened in the lock screen of the current module, and
                    ' the rest of the save continues there.
                    SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Neu.xaml", True)

                End If
            End If
        Else
            ' Only pending check changes lead here, so the subpage opens for a save with findings.
            boolSaveWithoutFeststellung = False
            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Neu.xaml", True)
        End If
    End Sub


End Class
