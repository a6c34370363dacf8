' Colors the cells of a Syncfusion SfDataGrid planner view. Planer_CalenderRowGenerator returns a
' Planer_CalenderGridCell for every cell the grid requests. Each such cell watches the Text
' property of the TextBlock it hosts. On every change it parses the text, looks the booking up in
' the planner control's DicBuchungen, and sets tooltip, foreground and background. Frozen brushes
' built from color strings are shared across all cells through a static cache, and each update
' ends by restoring the grid view's saved row filter when it has been emptied. Separately,
' Planer_BackgroundConverter maps a bound string to light blue when it has content and to light
' gray otherwise.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.UI.Xaml.Grid.Converter
Imports PageBuchen = ValtaRel.PageBuchen

Public Class Planer_BackgroundConverter
    Implements IValueConverter
    ' @  : Fängt den Prozess des Bindens ab und legt für jeden Termin in der Planer-View die
    '       Hintergrundfarbe fest

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' TryCast yields Nothing for any value that is not a String, so such bindings fall into
        ' the light-gray branch.
        Dim strValue As String = TryCast(value, String)

        ' In VB, comparing a String with Nothing is also true for the empty string, so both
        ' Nothing and "" give light gray here, while "A" gives light blue.
        If strValue = Nothing Then
            Return New SolidColorBrush(System.Windows.Media.Colors.LightGray)
        ElseIf strValue.Count > 0 Then
            Return New SolidColorBrush(System.Windows.Media.Colors.LightBlue)
        Else
            Return New SolidColorBrush(System.Windows.Media.Colors.LightGray)
        End If

    End Function

    ''' <summary>
    ''' Only source-to-target binding is supported; a two-way binding that writes back would throw
    ''' here.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Public Class Planer_CalenderGridCell
    Inherits Syncfusion.UI.Xaml.Grid.GridCell

    ''' <summary>
    ''' Planner control whose DicBuchungen, Planer_DT_Grid, strOldRowFilter and boolRefresh this
    ''' cell reads; it is fetched once per cell instance.
    ''' </summary>
    Private UC As UC_PlanerGrid

    Public Sub New()
        ' @  : Planer-UC für den 'dirty fix'
        UC = DirectCast(DicMainPages(lngActDBObjectID), Object).getUC_Planer()
    End Sub

    ' @  : Wenn wir 'ne TextBlock als Inhalt bekommen, fügen wir einen Handler hinzu.
    Protected Overrides Sub OnContentChanged(ByVal oldContent As Object, ByVal newContent As Object)
        MyBase.OnContentChanged(oldContent, newContent)
        ' Detaching from the old TextBlock first stops a replaced content element from still
        ' calling TextUpdated on this cell, and releases the reference that AddValueChanged holds.
        If TypeOf oldContent Is TextBlock Then
            DependencyPropertyDescriptor.FromProperty(TextBlock.TextProperty, GetType(TextBlock)).RemoveValueChanged(oldContent, AddressOf TextUpdated)
        End If
        If Not IsNothing(newContent) Then
            ' Matches the exact type name, so only a plain TextBlock gets the handler; subclasses
            ' are not hooked here.
            If newContent.GetType.Name = "TextBlock" Then

                Dim objContent As TextBlock = newContent
                DependencyPropertyDescriptor.FromProperty(TextBlock.TextProperty, GetType(TextBlock)).AddValueChanged(newContent, AddressOf TextUpdated)
            End If
        End If
    End Sub

    ' @  : Statischer Brush-Cache
    Private Shared ReadOnly BrushCache As New Dictionary(Of String, SolidColorBrush)(StringComparer.OrdinalIgnoreCase)

    ' @  : Liefert einen SolidColorBrush für einen Hex-String (#AARRGGBB oder #RRGGBB).
    '       Bei ungültigem Wert → Nothing.
    Private Shared Function GetBrushFast(key As String) As SolidColorBrush

        ' # US 13: Leerer Schlüssel
        If String.IsNullOrEmpty(key) Then Return Nothing

        ' # US 13: Aus Cache holen, falls vorhanden
        Dim cachedBrush As SolidColorBrush = Nothing
        ' Lookup ignores case, so "#ff0000" and "#FF0000" share one brush.
        If BrushCache.TryGetValue(key, cachedBrush) Then
            Return cachedBrush
        End If

        ' ConvertFromString throws on malformed text; the Catch turns that into Nothing. Failed
        ' keys are not cached, so the same bad string is parsed again on every call.
        Try
            ' # US 13: Hex → Color
            Dim maybeColor = ColorConverter.ConvertFromString(key)
            If maybeColor Is Nothing Then Return Nothing
            ' ColorConverter also accepts named colors such as "Red", and those are cached the
            ' same way as hex strings.
            Dim c As Color = CType(maybeColor, Color)

            ' # US 13: Neuer Brush erzeugen
            Dim br As New SolidColorBrush(c)

            ' # US 13: Wenn möglich, einfrieren
            If br.CanFreeze Then br.Freeze()

            ' # US 13: Brush speichern
            BrushCache(key) = br
            ' Because the brush is frozen and read-only, the single cached instance can be handed
            ' to every cell that asks for this key.
            Return br

        Catch
            ' # US 13: Fehler bei Konvertierung → Null
            Return Nothing
        End Try

    End Function

    ' @  : Liest die Inhalts-Zahl und das Tag aus und entscheidet, wie das Element angezeigt wird.
    '       Positive Werte liegen als Unique-ID der Buchung vor.
    Private Sub TextUpdated(sender As Object, args As EventArgs)

        ' Runs on every Text change of a hooked TextBlock, including changes to an empty string.
        Dim obj As TextBlock = TryCast(sender, TextBlock),
            intHinweisID As Integer

        If obj Is Nothing Then Exit Sub

        ' Dispatcher processing stays suspended while the colors are cleared and reassigned, so no
        ' queued work runs against the half-reset block.
        Using disp As DispatcherProcessingDisabled = Dispatcher.DisableProcessing()

            ' # US 13: Tag IMMER aus altem Text ableiten
            obj.ToolTip = Nothing
            ' Resetting first means every path below starts from plain black text with no tag,
            ' tooltip or background, and nothing from the previous text survives.
            obj.Tag = Nothing
            obj.Foreground = clsThememanager.Default_Black
            obj.Background = Nothing

            Dim v As String = obj.Text

            ' # US 13: Leerer Text → schwarz ohne Hintergrund
            If String.IsNullOrEmpty(v) Then
                ' Empty cells also re-check the row filter before leaving.
                RestoreRowFilterIfNeeded()
                Exit Sub
            End If

            ' "1234|5678|2" gives Tag "5678" (the second part, not the first) and hint id 2 (the
            ' last part). Text without "|" that is longer than ten characters becomes its own
            ' tooltip. A lone "3" gives hint id 3 and no tag.
            Dim parts = v.Split("|"c)
            If parts.Length > 1 Then
                obj.Tag = parts(1)
            ElseIf v.Length > 10 Then
                obj.ToolTip = v
            End If

            If parts.Length > 0 Then
                ' If the last part is not numeric, TryParse sets the hint id to 0, which matches
                ' none of the named cases below.
                Integer.TryParse(parts(parts.Length - 1), intHinweisID)
            End If

            ' The tag serves only as a booking key. The CLng below requires the middle part to be
            ' numeric; for "1|x|2" it throws out of TextUpdated.
            Dim buchungID As String = TryCast(obj.Tag, String)
            Dim buchung As List(Of String) = Nothing

            ' # US 13: Wenn Buchung existiert → alte Logik unverändert
            If Not String.IsNullOrEmpty(buchungID) AndAlso UC.DicBuchungen.TryGetValue(CLng(buchungID), buchung) Then
                ' Entry 4 of a booking becomes the tooltip and entry 5 is the color string;
                ' shorter lists simply skip either step.
                If buchung.Count > 4 Then obj.ToolTip = buchung(4)

                ' # US 13: Hintergrund aus Cache holen
                Dim brFromCache As SolidColorBrush = Nothing
                If buchung.Count > 5 Then
                    brFromCache = GetBrushFast(buchung(5))
                End If
                ' With a booking, a missing work-time contingent forces red on white. Every other
                ' hint id paints the booking's color and derives a contrasting foreground through
                ' GetReverseColor with 0.55; if that color is missing or invalid, the reset
                ' black-on-nothing stays.
                Select Case intHinweisID
                    Case clsEnums.HinweisID.WarningMissingWorkTimeContingent
                        obj.Foreground = clsThememanager.Default_Red
                        obj.Background = clsThememanager.White
                    Case clsEnums.HinweisID.WarningOvershootOfTheTimeAccount,
                     clsEnums.HinweisID.WarningMissingWorkingHours
                        If brFromCache IsNot Nothing Then
                            obj.Background = brFromCache
                            obj.Foreground = cyneren.base.Colors.GetReverseColor(obj.Background, 0.55)
                        End If
                    Case Else
                        If brFromCache IsNot Nothing Then
                            obj.Background = brFromCache
                            obj.Foreground = cyneren.base.Colors.GetReverseColor(obj.Background, 0.55)
                        End If
                End Select

            Else
                ' # US 13: Ohne Buchung → Hinweis-spezifische Farben 
                Select Case intHinweisID
                    ' Without a booking, only these hint ids change the reset state; any other id,
                    ' such as 0 from unparsable text, stays black with no background.
                    Case clsEnums.HinweisID.WarningMissingWorkTimeContingent
                        obj.Foreground = clsThememanager.Default_Red
                        obj.Background = clsThememanager.White
                    Case clsEnums.HinweisID.SickLaw,
                     clsEnums.HinweisID.PublicHolidayService
                        ' # US 13: Feiertag/Krankheit → neutral, Hintergrund transparent
                        obj.Foreground = clsThememanager.Default_Black
                        obj.Background = clsThememanager.Default_Transparent
                End Select
            End If

            ' Non-empty updates end with the same row-filter check as the empty-text path.
            RestoreRowFilterIfNeeded()
        End Using

    End Sub

    ''' <summary>
    ''' Restores strOldRowFilter on the planner table's default view only when four things hold: the
    ''' current filter is empty, a saved filter exists, the two differ, and boolRefresh is False.
    ''' For example, saved "PersNr = 5" and current "" with no refresh sets the filter back to
    ''' "PersNr = 5".
    ''' </summary>
    Private Sub RestoreRowFilterIfNeeded()
        ' @  : Handle brute-force for quickfix
        Dim view As DataView = UC.Planer_DT_Grid.DefaultView

        If view.RowFilter <> UC.strOldRowFilter AndAlso
            String.IsNullOrEmpty(view.RowFilter) AndAlso
            UC.strOldRowFilter IsNot Nothing AndAlso Not UC.boolRefresh Then
            view.RowFilter = UC.strOldRowFilter
        End If
    End Sub

    ''' <summary>
    ''' Builds a two-stop gradient running from StartPoint at the bottom up to EndPoint (0,0) at the
    ''' top. With y=2, offset 0.5 falls on the bottom edge, so the visible area blends fully between
    ''' the two stops. With y=1.5, offsets 0.33 to 0.5 fill the bottom quarter in solid dark red
    ''' before it fades to black.
    ''' </summary>
    Private Sub GetGradientBrush(ByVal Obj As TextBlock, ByVal HinweisID As Integer, ByVal FindBuchung As Boolean)
        If FindBuchung = False Then
            ' Without a booking, only hint ids -1 and -2 get a gradient; any other id leaves the
            ' block unchanged.
            Select Case HinweisID
                Case "-1"
                    Dim gradBrush As New LinearGradientBrush With {
                            .StartPoint = New Point(0, 1.5),
                            .EndPoint = New Point(0, 0)
                        }
                    gradBrush.GradientStops.Add(
                           New GradientStop With {
                               .Offset = 0.5,
                               .Color = FindResource("Default_Red_Dark").color
                           })
                    gradBrush.GradientStops.Add(
                              New GradientStop With {
                                  .Offset = 1,
                                  .Color = clsThememanager.Default_Black.Color
                              })

                    Obj.Foreground = clsThememanager.White
                    Obj.Background = gradBrush

                Case "-2"
                    Dim gradBrush As New LinearGradientBrush With {
                            .StartPoint = New Point(0, 2),
                            .EndPoint = New Point(0, 0)
                        }
                    gradBrush.GradientStops.Add(
                           New GradientStop With {
                               .Offset = 0.5,
                               .Color = FindResource("Default_Green").color
                           })
                    gradBrush.GradientStops.Add(
                                  New GradientStop With {
                                      .Offset = 1,
                                      .Color = FindResource("Default_Yellow").color
                                  })

                    Obj.Foreground = clsThememanager.Default_Black
                    Obj.Background = gradBrush

            End Select
        Else

            Dim gradBrush As New LinearGradientBrush With {
                            .StartPoint = New Point(0, 2),
                            .EndPoint = New Point(0, 0)
                        }

            ' The TextBlock's Tag must name a booking in DicBuchungen with at least six entries,
            ' because entry 5 supplies the top gradient color.
            Dim Col As SolidColorBrush = New BrushConverter().ConvertFromString(UC.DicBuchungen(Obj.Tag)(5))

            If IsNothing(Col) Then
                Col = New BrushConverter().ConvertFromString(UC.DicBuchungen(Obj.Tag)(5))
            End If

            gradBrush.GradientStops.Add(
                           New GradientStop With {
                               .Offset = 0.5,
                               .Color = FindResource("Default_Transparent").color
                           })

            gradBrush.GradientStops.Add(
                           New GradientStop With {
                               .Offset = 1,
                               .Color = Col.Color
                           })

            Obj.Foreground = clsThememanager.Default_Black
            Obj.Background = gradBrush
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal isDisposing As Boolean)
        MyBase.Dispose(isDisposing)
    End Sub
End Class

''' <summary>
''' It must be set as the SfDataGrid's row generator, the grid it receives in its constructor, for
''' the planner cells to be used at all.
''' </summary>
Public Class Planer_CalenderRowGenerator
    Inherits RowGenerator

    Sub New(ByVal dataGrid As SfDataGrid)
        MyBase.New(dataGrid)
    End Sub

    ''' <summary>
    ''' Returns a new planner cell whatever T is requested, so every cell type gets the TextBlock
    ''' hook and its own planner control lookup.
    ''' </summary>
    Protected Overrides Function GetGridCell(Of T As GridCell)() As GridCell
        Return New Planer_CalenderGridCell()
        '  #  : Fehlt die Fabrik ist alles hin...
    End Function
End Class
