' Handles the save button and generation navigation of the Kataster main page. Saving first checks
' any sketched geometry, then requires at least one Kontrollart entry for the current Kataster and
' client in tblFieldValue before handing off to Save_Data. The four generation buttons move
' lngActGeneration within 1..lngMaxGeneration and then call ChangeGeneration, which reloads the
' fields and locks the Kataster for every generation except the latest. Every generation switch is
' refused while DicCheckChanges holds entries. A further handler opens the sketch tools on the map
' and blurs the map behind them.
Imports Esri.ArcGISRuntime.Location
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports cyneren.base

Partial Public Class MainPage_Kataster


    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        ' Geometry is checked only when the sketch editor is active, and only the first part is
        ' counted: a polyline needs 2 points there and a polygon needs 3.
        If UC_Map.boolUseSketchEditor Then
            Dim geoSketch As Esri.ArcGISRuntime.Geometry.Multipart = TryCast(UC_Map.myMapView.SketchEditor.Geometry, Esri.ArcGISRuntime.Geometry.Multipart)
            If UC_Map.myMapView.SketchEditor.CreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polyline Then
                If geoSketch Is Nothing OrElse geoSketch.Parts.Count = 0 OrElse geoSketch.Parts(0).PointCount <= 1 Then
                    Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Sie haben zu wenig Punkte für eine Linie gezeichnet." & vbNewLine & "Sie müssen mindestens 2 Punkte zeichnen.", "Ok", "", "", "", 0)
                    Exit Sub
                End If
            ElseIf UC_Map.myMapView.SketchEditor.CreationMode = Esri.ArcGISRuntime.UI.SketchCreationMode.Polygon Then
                If geoSketch Is Nothing OrElse geoSketch.Parts.Count = 0 OrElse geoSketch.Parts(0).PointCount <= 2 Then
                    Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Sie haben zu wenig Punkte für eine Fläche gezeichnet." & vbNewLine & "Sie müssen mindestens 3 Punkte zeichnen.", "Ok", "", "", "", 0)
                    Exit Sub
                End If
            End If
        End If


        ' Because 'Ersterfassung' is excluded, a Kataster whose only Kontrollart is that entry
        ' counts as having none, and the save is refused.
        Dim strSQL As String = "SELECT FieldValueID, FieldValue
            FROM tblFieldValue
            WHERE [Group]=@Group AND ClientID=@ClientID AND FieldValue<>'Ersterfassung'
            GROUP BY FieldValueID, FieldValue
            ORDER BY FieldValue"

        Using myConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SQLCMD As New SqlCommand(strSQL, myConn)
                ' The group key is built from the Kataster short name; short name X gives
                ' 'Kataster_X|Kontrollart'.
                SQLCMD.Parameters.AddWithValue("@Group", "Kataster_" & strActKatasterShortName & "|Kontrollart")
                SQLCMD.Parameters.AddWithValue("@ClientID", lngActClientID)

                Using SQLReader As SqlDataReader = SQLCMD.ExecuteReader()

                    If Not SQLReader.HasRows Then
                        ' The reader is closed before the awaited dialog, but the connection stays
                        ' open until the Using blocks end.
                        SQLReader.Close()
                        If Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Der Speichervorgang kann nicht abgeschlossen werden, da in diesem Kataster (" & strActKatasterShortName & ") noch keine Kontrollarten angelegt wurden." & vbNewLine & "Kontrollarten können über das Stift-Symbol angelegt oder bearbeitet werden.", "Ok", "", "", "", 0) Then
                            ' If the dialog returns True, the first tab is shown and the
                            ' Kontrollart title blinks red, pointing the user to where
                            ' Kontrollarten are maintained.
                            MTC.SelectedIndex = 0
                            SetBlinkObject(clsThememanager.Color_Default_Red, UC_KontrollartTitle, 1)
                        End If
                    Else
                        ' Save_Data gets Nothing as event args and runs while the connection is
                        ' still open.
                        Save_Data(sender, Nothing)
                    End If

                End Using
            End Using

        End Using

    End Sub


    Private Async Sub BtnGeneration_Previous_Click(sender As Object, e As RoutedEventArgs)
        ' The handler leaves here whatever the dialog returns, so no generation change happens
        ' while edits are unsaved.
        If DicCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Generationswechsel nicht möglich", "Es bestehen noch ungespeicherte Änderungen. Bitte speichern Sie diese, bevor Sie den Generationswechsel durchführen.", "Ok", "", "", "", 0) Then Exit Sub
            Exit Sub
        End If

        ' Navigation stops at generation 1: with lngActGeneration = 1, 1 - 1 = 0 fails the test,
        ' and nothing is reloaded.
        If lngActGeneration - 1 > 0 Then
            lngActGeneration -= 1
            ' lngActGeneration is updated before the call, so ChangeGeneration takes its
            ' equal-generation branch and goes straight to reloading.
            ChangeGeneration(lngActGeneration)
        End If
    End Sub

    Private Async Sub BtnGeneration_Start_Click(sender As Object, e As RoutedEventArgs)
        If DicCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Generationswechsel nicht möglich", "Es bestehen noch ungespeicherte Änderungen. Bitte speichern Sie diese, bevor Sie den Generationswechsel durchführen.", "Ok", "", "", "", 0) Then Exit Sub
            Exit Sub
        End If
        lngActGeneration = 1
        ChangeGeneration(lngActGeneration)
    End Sub

    Private Async Sub BtnGeneration_End_Click(sender As Object, e As RoutedEventArgs)
        If DicCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Generationswechsel nicht möglich", "Es bestehen noch ungespeicherte Änderungen. Bitte speichern Sie diese, bevor Sie den Generationswechsel durchführen.", "Ok", "", "", "", 0) Then Exit Sub
            Exit Sub
        End If
        lngActGeneration = lngMaxGeneration
        ChangeGeneration(lngActGeneration)
    End Sub

    Private Async Sub BtnGeneration_Next_Click(sender As Object, e As RoutedEventArgs)
        If DicCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Generationswechsel nicht möglich", "Es bestehen noch ungespeicherte Änderungen. Bitte speichern Sie diese, bevor Sie den Generationswechsel durchführen.", "Ok", "", "", "", 0) Then Exit Sub
            Exit Sub
        End If

        ' At the last generation, for example 3 of 3, the test 4 <= 3 fails and the click is
        ' ignored.
        If lngActGeneration + 1 <= lngMaxGeneration Then
            lngActGeneration += 1
            ChangeGeneration(lngActGeneration)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the Kataster fields for generation Gen. The navigation buttons call it after they
    ''' have already set lngActGeneration.
    ''' </summary>
    Async Sub ChangeGeneration(Gen As Long)
        If DicCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Generationswechsel nicht möglich", "Es bestehen noch ungespeicherte Änderungen. Bitte speichern Sie diese, bevor Sie den Generationswechsel durchführen.", "Ok", "", "", "", 0) Then Exit Sub
            Exit Sub
        End If


        ' No reload happens while lngActGeneration is 0 or while
        ' MainPagePropertys.boolAllowChanges is set; both cases fall through to the end of the
        ' method.
        If lngActGeneration = 0 Or MainPagePropertys.boolAllowChanges Then

        ElseIf IsNumeric(Gen) Then

            ' A Gen equal to the current generation is accepted as is. Any other value must lie in
            ' 1..lngMaxGeneration, or the method leaves without reloading.
            If lngActGeneration = Gen Then

            ElseIf Gen <= lngMaxGeneration And Gen >= 1 Then
                lngActGeneration = Gen
            Else
                Exit Sub
            End If

            ' Only the latest generation stays editable, and older generations are locked before
            ' their fields load.
            If lngActGeneration = lngMaxGeneration Then
                boolDifferentGeneration = False
                LoadKatasterFields(0)

                LockKataster(False)
            Else
                LockKataster(True)
                ' boolDifferentGeneration is True only while LoadKatasterFields(0) runs for an
                ' older generation and is reset right after the call.
                boolDifferentGeneration = True
                LoadKatasterFields(0)
                boolDifferentGeneration = False
            End If
            ' Gen equals lngActGeneration at this point.
            TeBloInfo_Generation.Text = Gen
        End If
    End Sub

    Private Async Sub BtnEditLängengrad_Click(sender As Object, e As RoutedEventArgs) Handles btnEditBreitengrad.Click, btnEditGPSString.Click


        If boolAllowUC_Map Then
            ' CheckGIS must succeed for lngActGISVersion and 2 before the sketch tools open.
            If Not Await CheckGIS(lngActGISVersion, 2) Then Exit Sub
            ' Takes the UC_Map of the page registered under the current DB object ID.
            Dim myUC_Map As UC_Map = DicMainPages(MainPagePropertys.lngDBObjectID).getUC_Map()
            myUC_Map.brdSketch.Visibility = Visibility.Visible 'show eTool-Settings
            ' One blur instance with radius 20 is shared by the map view and TeBloArea.
            Dim myBlur As New Effects.BlurEffect With {.Radius = 20}
            DirectCast(myUC_Map.myMapView, Esri.ArcGISRuntime.UI.Controls.MapView).Effect = myBlur 'Blur MapView
            myUC_Map.brdMapSettings.Visibility = Visibility.Collapsed 'hide MapSettings
            myUC_Map.TeBloArea.Effect = myBlur 'Blur MapSettings
            TabControl_More.SelectedIndex = 0
        End If
    End Sub

End Class
