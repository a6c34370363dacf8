' Event handlers of the main window for map editing: editing points of interest, closing the
' window, importing shapes, starting a sketch to draw, measure or select, and exporting. Most
' handlers first await ModFunctions.CheckGIS with the active GIS version and stop if it returns
' False. The drawing handler chooses a sketch mode from the part of the clicked menu item's name
' after the underscore. It sets shared window flags (bool_AddPOI, bool_Measurement, bool_Auswahl,
' boolCreateAbschnitt, byte_AddMarkerArt) and then starts the map view's SketchEditor, which works
' only on 2D maps.
Imports System.ComponentModel
Imports DinoBase
Imports System.Windows.Threading
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    Private Async Sub BtnEditPOI_Click(sender As Object, e As RoutedEventArgs)

        ' Same guard as the other GIS handlers: if the check returns False, nothing is edited.
        If Await ModFunctions.CheckGIS(ModFunctions.lngActGISVersion, 3) = False Then Exit Sub
        EditPOI(sender, e)

    End Sub
    ''' <summary>
    ''' The handler is Async Sub, so WPF does not wait for it. Anything in FrmMain_ClosingAsync
    ''' after its first await runs after the Closing event has already returned.
    ''' </summary>
    Private Async Sub FrmMain_Closing(sender As Object, e As CancelEventArgs)

        Await FrmMain_ClosingAsync(sender, e)

    End Sub

    Private Async Sub SP_ImportShape_MouseDown(sender As Object, e As MouseButtonEventArgs)


        If Await ModFunctions.CheckGIS(ModFunctions.lngActGISVersion, 3) = False Then Exit Sub
        ' Loads the import page straight into the child frame and makes its border visible.
        ' MI_Import_Click reaches the same page through SwitchLockScreen instead.
        frChildFrame.Source = New Uri("pack://application:,,,/GalriTix;component/Page_ShapeImport.xaml", UriKind.RelativeOrAbsolute)
        brdChildForm.Visibility = Visibility.Visible
        CloseFlyouts()

    End Sub

    ''' <summary>
    ''' One handler serves all drawing, measuring and selection menu items. The item's Name tells
    ''' them apart, and its Tag can carry a marker type.
    ''' </summary>
    Private Async Sub MI_AddPoints_Click(sender As Object, e As RoutedEventArgs) Handles MI_AddLines.Click, MI_AddPolygon.Click, MI_AddMultiPoints.Click, MI_AddRectangle.Click, MI_CreateAbschnittPoint.Click, MI_CreateAbschnittPolyline.Click, MI_CreateAbschnittPolygon.Click, MI_MessenStrecke.Click, MI_MessenFläche.Click, MI_Auswählen.Click

        If Await ModFunctions.CheckGIS(ModFunctions.lngActGISVersion, 3) = False Then Exit Sub

        Dim creationMode As SketchCreationMode
        ' The vertex flag is passed to SketchEditor.StartAsync. Only the two measuring cases turn
        ' it off.
        Dim boolForceVertex = True
        CloseFlyouts()

        ' Sketching is refused on 3D scenes. The user gets a dialog, and no flag or editor state
        ' is changed.
        If bool3D = True Then
            'in 3D nicht möglich
            Dim mdsettings As MetroDialogSettings = New MetroDialogSettings With {
                        .AffirmativeButtonText = "Ok",
                        .DefaultButtonFocus = MessageDialogResult.Affirmative,
                        .AnimateHide = False,
                        .AnimateShow = False
                    }

            Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Zeichnen nicht möglich", "Das Zeichnen ist nur auf 2D-Karten möglich", MessageDialogStyle.Affirmative, mdsettings)

        Else
            bool_AddPOI = True
            ' Tag is read late-bound. A non-numeric or missing tag leaves byte_AddMarkerArt at its
            ' previous value.
            If IsNumeric(sender.tag) Then
                byte_AddMarkerArt = sender.tag
            End If
            Member_MainWindows.BtnClose_Click(sender, Nothing)

            ' Takes the text after the first underscore, so "MI_AddLines" selects "AddLines". A
            ' name without an underscore would make index 1 out of range.
            Select Case Split(sender.name, "_")(1)
                Case "MessenStrecke"
                    bool_AddPOI = False  'hindert Code daran, korrekt zu fortzufahren
                    bool_Measurement = True
                    Dim otmpsymbol As SimpleLineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Dot, System.Drawing.Color.Red, 3)
                    creationMode = SketchCreationMode.Polyline
                    boolForceVertex = False
                    ' Only the editor's line style is replaced, and the symbol stays set for later
                    ' sketches.
                    ModFunctions.Member_Page_Gmap.myMapView.SketchEditor.Style.LineSymbol = otmpsymbol
                Case "MessenFläche"
                    bool_AddPOI = False  'hindert Code daran, korrekt zu fortzufahren
                    bool_Measurement = True
                    Dim otmpsymbol As LineSymbol = New SimpleLineSymbol(SimpleLineSymbolStyle.Dash, System.Drawing.Color.Red, 3)
                    Dim outmpAreaSymbol As FillSymbol = New SimpleFillSymbol(SimpleFillSymbolStyle.DiagonalCross, System.Drawing.Color.Red, CType(otmpsymbol, SimpleLineSymbol))
                    creationMode = SketchCreationMode.Polygon
                    boolForceVertex = False 'bei der Flächenberechnung ist es egal, ob die Stützpunkte gesetzt werden können
                    ModFunctions.Member_Page_Gmap.myMapView.SketchEditor.Style.FillSymbol = outmpAreaSymbol
                Case "AddPoints"
                    creationMode = SketchCreationMode.Point
                Case "AddLines"
                    creationMode = SketchCreationMode.Polyline
                Case "AddPolygon"
                    creationMode = SketchCreationMode.Polygon
                Case "AddMultiPoints"
                    creationMode = SketchCreationMode.Multipoint
                Case "AddFreehandLine"
                    creationMode = SketchCreationMode.FreehandLine
                Case "AddFreehandPolygon"
                    creationMode = SketchCreationMode.FreehandPolygon
                Case "AddRectangle"
                    creationMode = SketchCreationMode.Rectangle

                ' Selection reuses rectangle sketching. bool_Auswahl marks the drawn rectangle as
                ' a selection area rather than a new feature.
                Case "Auswählen"
                    creationMode = SketchCreationMode.Rectangle
                    bool_Auswahl = True


                Case "CreateAbschnittPoint"
                    ' These cases run only under one specific Windows user domain, compared in
                    ' lower case. On any other domain the Sub exits after bool_AddPOI was set and
                    ' the panel close ran, so those changes remain.
                    If Environment.UserDomainName.ToLower = "cyneren" Then
                        creationMode = SketchCreationMode.Point
                        boolCreateAbschnitt = True
                    Else
                        Exit Sub
                    End If

                Case "CreateAbschnittPolyline"
                    If Environment.UserDomainName.ToLower = "cyneren" Then
                        creationMode = SketchCreationMode.Polyline
                        boolCreateAbschnitt = True
                    Else
                        Exit Sub
                    End If

                Case "CreateAbschnittPolygon"
                    If Environment.UserDomainName.ToLower = "cyneren" Then
                        creationMode = SketchCreationMode.Polygon
                        boolCreateAbschnitt = True
                    Else
                        Exit Sub
                    End If
            End Select

            ShowEditPanel(False, False, False, True, False)
            ' StartAsync is not awaited. The handler goes on to set the opacity at once and does
            ' not receive the drawn geometry here.
            ModFunctions.Member_Page_Gmap.myMapView.SketchEditor.StartAsync(creationMode, boolForceVertex)
            ModFunctions.Member_Page_Gmap.myMapView.SketchEditor.Opacity = 0.8

            'https://developers.arcgis.com/net/latest/wpf/guide/create-and-edit-graphics.htm
            'https://developers.arcgis.com/net/latest/wpf/android/runtime/deployment/38/mapping/clickevents.htm

        End If
    End Sub

    Private Async Sub MI_Import_Click(sender As Object, e As RoutedEventArgs)

        If Await ModFunctions.CheckGIS(ModFunctions.lngActGISVersion, 3) = False Then Exit Sub
        SwitchLockScreen("ShapeImport",
                         "/GalriTix;component/Page_ShapeImport.xaml",
                         True)
    End Sub

    Private Async Sub MI_Export_Click(sender As Object, e As RoutedEventArgs)
        ' Compares the last 11 characters of the sender's name, so "MI_ExportShape" yields
        ' "ExportShape". Every other export item only shows a "not available" dialog.
        Select Case Right(sender.name, 11)
            Case "ExportShape"

                ExportShape()
            Case Else
                Dim mdsettings As MetroDialogSettings = New MetroDialogSettings With {
                        .AffirmativeButtonText = "Ok",
                        .DefaultButtonFocus = MessageDialogResult.Affirmative,
                        .AnimateHide = False,
                        .AnimateShow = False
                    }

                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Funktion nicht verfügbar", "Diese Funktionalität steht Ihnen mit der aktuellen Version leider noch nicht zur Verfügung.", MessageDialogStyle.Affirmative, mdsettings)
        End Select


    End Sub

End Class
