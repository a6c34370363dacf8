' Scrubs through an operation's timestamped GPS points with a slider and loads the operations
' selected in the grid. A slider change reads the row at the slider index from
' DT_EinsatzPunktdaten and shows its timestamp. It then either selects that point on the map or,
' while the mouse is held, starts a 15 ms timer wired to TimerStartSlider_Tick. Finally it centres
' a value popup over the thumb. LoadEinsatz enforces the selection limit, then runs media search,
' geodata loading, panel enabling, optional standing times and the station area. boolAllowChanges
' stays true only while LoadEinsatz runs.
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading


Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

    Private Class StatistikItem
        Public Property EinsatzTyp As String
        Public Property Km As Double
        Public Property Std As Double
    End Class

    Private Class SchadenInfo
        Public Property TeleEinsatzID As Long
        Public Property TeleGPSID As Long
        Public Property BisTeleGPSID As Long
        Public Property AuftragsErinnID As Long
        Public Property AuftrStatus As String
        Public Property TeleBemerkung As String
        Public Property VonSchadenZeit As Date
        Public Property BisSchadenZeit As Date

        Public Property Gruppen() As String()
        Public Property MedienAnzahl As Integer
        Public Property Fehlerhaft As Boolean
    End Class


    Private Async Sub Slider_Drive_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider_Drive.ValueChanged
        ' Exits while the grid is empty, so no point rows are read before any operations are
        ' listed.
        If Me.MainPagePropertys.DGFlexi.Items.Count = 0 Then Exit Sub

        Dim intRow As Integer = 0
        Dim strDateTime As String = ""

        ' CInt rounds to the nearest integer, ties to even, so a value of 2.5 selects row 2 and
        ' 3.5 selects row 4.
        intRow = CInt(sender.Value)

        'Wenn ein valider Eintrag ausgewählt wurde, den Wert holen
        If intRow >= 0 AndAlso intRow < Me.DT_EinsatzPunktdaten.Rows.Count Then
            ' Assigning the Date to a String formats it with the current culture.
            strDateTime = Me.DT_EinsatzPunktdaten.Rows(intRow).Field(Of Date)("Zeitstempel")
            TeBloSlider.Text = strDateTime
        End If

        'Wenn die Maus nicht gedrückt ist, dann wird die Ansicht verschoben
        If Not Mod_Funktionen.MainWindow_IsMouseDown Then

            ' With the mouse up, the point is selected only when boolChangeSliderValue is false;
            ' with the mouse held, a false flag starts the timer and a true flag selects the point
            ' immediately.
            If Not Me.boolChangeSliderValue Then

                Dim lngRow As Long = intRow

                'Wenn der letzte Eintrag angeklickt wurde, kann er nehr rechts weiter bewegt werden
                If Me.DT_EinsatzPunktdaten.Rows.Count <= lngRow Then lngRow -= 1

                ' The preceding step back keeps an index equal to the row count inside the table,
                ' e.g. index 10 with 10 rows becomes row 9.
                Me.SetPOISelection(Me.DT_EinsatzPunktdaten.Rows(CInt(lngRow))("TeleGPSID"), True)

            End If
        Else
            'Wenn Maus gehalten wird, dann können Punkte übersprungen werden, währenddessen nur Timerzeit setzen
            If Not Me.boolChangeSliderValue Then

                If intRow >= 0 AndAlso intRow < Me.DT_EinsatzPunktdaten.Rows.Count Then  ' BugFix 250513
                    ' A new timer is created only when the current one is not running, so repeated
                    ' value changes during a drag do not stack timers.
                    If Not Me.TimerStartSlider.IsEnabled Then
                        Me.TimerStartSlider = New System.Windows.Threading.DispatcherTimer
                        With Me.TimerStartSlider
                            .Interval = New TimeSpan(0, 0, 0, 0, 15)
                            .Start()
                        End With
                        AddHandler Me.TimerStartSlider.Tick, AddressOf Me.TimerStartSlider_Tick
                    End If
                End If
            Else
                If Me.DT_EinsatzPunktdaten IsNot Nothing AndAlso intRow >= 0 AndAlso intRow < Me.DT_EinsatzPunktdaten.Rows.Count Then
                    Me.SetPOISelection(Me.DT_EinsatzPunktdaten.Rows(intRow)("TeleGPSID"), True)
                End If
            End If
        End If
        ' ---- Popup auf Thumb-Mitte positionieren ----
        Dim driveSlider As System.Windows.Controls.Slider = TryCast(sender, System.Windows.Controls.Slider)
        If driveSlider Is Nothing Then
            Exit Sub
        End If

        Dim sliderTrack As System.Windows.Controls.Primitives.Track =
            TryCast(driveSlider.Template.FindName("PART_Track", driveSlider), System.Windows.Controls.Primitives.Track)

        If sliderTrack Is Nothing OrElse sliderTrack.Thumb Is Nothing Then
            Exit Sub
        End If

        Dim rangeSize As Double = driveSlider.Maximum - driveSlider.Minimum
        If rangeSize <= 0 Then
            Exit Sub
        End If

        Dim positionPercent As Double = (driveSlider.Value - driveSlider.Minimum) / rangeSize
        Dim thumbWidth As Double = sliderTrack.Thumb.ActualWidth
        Dim trackWidth As Double = sliderTrack.ActualWidth
        ' Example: Minimum 0, Maximum 100, Value 25 gives 0.25; with track 200 and thumb 20 the
        ' centre is 0.25 * 180 + 10 = 55.
        Dim thumbCenterX As Double = positionPercent * (trackWidth - thumbWidth) + thumbWidth / 2.0

        ' Uses the border's declared Width, so it must be set explicitly; with width 60 and centre
        ' 55 the offset is 25.
        Me.ValuePopup.HorizontalOffset = thumbCenterX - (Me.PopupBorder.Width / 2.0)

        ' The popup opens at Input priority, after the offset above has been applied.
        Await Me.Dispatcher.InvokeAsync(
            Sub()
                Me.ValuePopup.IsOpen = True
            End Sub,
            DispatcherPriority.Input
        )

    End Sub

    Public Async Sub LoadEinsatz()
        Me.UC_NoData_Statistik.Visibility = Visibility.Collapsed
        Me.boolAllowChanges = True

        If Not Me.boolDontAllowSelectionChange AndAlso Not IsNothing(Me.MainPagePropertys.DGFlexi.SelectedItem) Then

            ' The button is re-enabled here only on the limit path.
            Me.SetLoadEinsatzButton(False)

            'Maximal 5 Einsätze gleichzeitig (außer im Adminmodus)
            If Not Mod_Funktionen.boolAdminMode AndAlso Me.MainPagePropertys.DGFlexi.SelectedItems.Count > 5 Then
                ' Six or more selected rows are rejected unless admin mode is on.
                Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Plausibilitätskonflikt", "Es können nur 5 Einsätze gleichzeitig markiert werden!", "Ok", "", "", "", 0)
                Me.SetLoadEinsatzButton(True)
                Me.boolAllowChanges = False
                Me.ValuePopup.IsOpen = False
                Exit Sub
            End If

            Me.lngActTeleGPSID = 0
            ' Only the primary SelectedItem's ID is stored, even when several rows are selected.
            Me.MainPagePropertys.lngActID = Me.MainPagePropertys.DGFlexi.SelectedItem("TeleEinsatzID")

            ' With boolStramot set, media are searched with ID 0 instead of the operation's ID.
            If Me.boolStramot Then
                Me.UC_Media.SearchMedia(Me.MainPagePropertys.lngAreaID, 0, Nothing, Me.TabControl_More, False, False, True)
            Else
                Me.UC_Media.SearchMedia(Me.MainPagePropertys.lngAreaID, Me.MainPagePropertys.lngActID, Nothing, Me.TabControl_More, False, False, True)
            End If

            Me.LoadGeodatenWithFlexi()

            ' Children are late-bound as Object, so each must expose IsEnabled and Opacity.
            For Each objChild As Object In Me.SP_Statistik.Children
                objChild.IsEnabled = True
                objChild.Opacity = 1
            Next

            Me.SP_MultiObjects.IsEnabled = True
            Me.SP_MultiObjects.Opacity = 1

            If Me.boolShowStandzeiten Then
                Me.ShowStandzeiten()
            End If

            Me.LoadStationsbereich(Me.MainPagePropertys.lngActID)
        End If

        ' Reached whether or not a load ran, so the flag and popup are always reset.
        Me.boolAllowChanges = False
        Me.ValuePopup.IsOpen = False
    End Sub

End Class
