' Draws a weekday bar chart of summed Leistung from daily reports for the active year and client.
' On initialization, LoadElements queries the view grouped by weekday and hands the rows to
' BuildElements. BuildElements fills SP_Elements with seven rows from Monday to Sunday and scales
' each bar against the busiest day. CreateDayRow, GetDayText and GetHeatBrush render each row. The
' button removes the widget by its ID.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class Widget_HeatmapLeistungen

    Dim lngWidgetID As Long = 1

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        LoadElements()

    End Sub

    Private Sub LoadElements()

        Dim tmpList As New List(Of DayItem)

        ' SET DATEFIRST 1 makes DATEPART(WEEKDAY) return 1 for Monday through 7 for Sunday, which
        ' matches GetDayText and the 1-to-7 loop in BuildElements. Rows with Arbeitsort 'Allgemein
        ' Fehlzeiten' and undated rows are excluded, and ISNULL counts missing Leistung as 0.
        Dim strSQL As String =
        "SET DATEFIRST 1;

        SELECT
            DATEPART(WEEKDAY, Datum) AS Wochentag,
            SUM(ISNULL(Leistung, 0)) AS Leistung,
            COUNT(*) AS Anzahl
        FROM dbo.vw_Tagesberichtübersicht
        WHERE [Year] = @Year
          AND ClientID = @ClientID
          AND Arbeitsort <> N'Allgemein Fehlzeiten'
          AND Datum IS NOT NULL
        GROUP BY DATEPART(WEEKDAY, Datum)
        ORDER BY DATEPART(WEEKDAY, Datum);"

        ' The nested Using blocks dispose the reader, command and connection even when the query
        ' throws.
        Using conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using mycommand As New SqlCommand(strSQL, conn)

                ' Year and client go in as parameters, so they never become part of the SQL text.
                mycommand.Parameters.AddWithValue("@Year", lngActYear)
                mycommand.Parameters.AddWithValue("@ClientID", lngActClientID)

                Using Reader As SqlDataReader = mycommand.ExecuteReader()

                    While Reader.Read()

                        Dim intWochentag As Integer = CInt(Reader("Wochentag"))

                        tmpList.Add(New DayItem() With {
                        .Wochentag = intWochentag,
                        .DayText = GetDayText(intWochentag),
                        .Leistung = CDbl(Reader("Leistung")),
                        .Anzahl = CLng(Reader("Anzahl"))
                    })

                    End While

                End Using

            End Using

        End Using

        ' Runs after the connection has closed. An empty result still produces seven zero rows.
        BuildElements(tmpList)

    End Sub

    Private Sub BuildElements(lst As List(Of DayItem))

        SP_Elements.Children.Clear()

        Dim MaxLeistung As Double = 0
        Dim SumLeistung As Double = 0
        Dim SumAnzahl As Long = 0

        ' Max throws on an empty sequence, so the aggregates are only computed when rows exist.
        If lst.Count > 0 Then

            MaxLeistung = lst.Max(Function(x) x.Leistung)
            SumLeistung = lst.Sum(Function(x) x.Leistung)
            SumAnzahl = lst.Sum(Function(x) x.Anzahl)

        End If

        ' Always builds seven rows in fixed order, so the layout has no gaps for days the query
        ' did not return.
        For i As Integer = 1 To 7

            Dim dayItem As DayItem = lst.FirstOrDefault(Function(x) x.Wochentag = i)

            If dayItem Is Nothing Then
                dayItem = New DayItem() With {
                .Wochentag = i,
                .DayText = GetDayText(i),
                .Leistung = 0,
                .Anzahl = 0
            }
            End If

            Dim percent As Double = 0

            ' Bar length is relative to the busiest day. For example, a maximum of 200 and Tuesday
            ' at 50 give 0.25. If every day is 0, percent stays 0 and no division happens.
            If MaxLeistung > 0 Then percent = dayItem.Leistung / MaxLeistung

            SP_Elements.Children.Add(CreateDayRow(dayItem, percent))

        Next

    End Sub

    Private Function CreateDayRow(item As DayItem, percent As Double) As UIElement

        Dim grRow As New Grid() With {
            .Margin = New Thickness(0, 3, 0, 3)
        }

        grRow.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(35)})
        grRow.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1, GridUnitType.Star)})
        grRow.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(70)})

        Dim teDay As New TextBlock() With {
            .Text = item.DayText,
            .FontSize = 12,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = clsThememanager.Default_SlateGray,
            .VerticalAlignment = VerticalAlignment.Center
        }

        Dim grBar As New Grid() With {
            .Height = 16,
            .VerticalAlignment = VerticalAlignment.Center
        }

        Dim bdTrack As New Border() With {
            .Background = clsThememanager.BorderLine_GrayLight,
            .CornerRadius = New CornerRadius(8)
        }

        ' Width is 180 pixels times percent, so the busiest day is 180 wide whatever the track
        ' width. MinWidth 4 keeps small nonzero values visible: percent 0.01 would give 1.8 but
        ' shows as 4.
        Dim bdFill As New Border() With {
            .Height = 16,
            .MinWidth = If(item.Leistung > 0, 4, 0),
            .Width = Math.Max(0, 180 * percent),
            .Background = GetHeatBrush(percent),
            .CornerRadius = New CornerRadius(8),
            .HorizontalAlignment = HorizontalAlignment.Left,
            .ToolTip = item.DayText & vbCrLf & "Leistung: " & item.Leistung.ToString("0.##") & vbCrLf & "Tagesberichte: " & item.Anzahl
        }

        ' The track is added first so the fill draws on top of it.
        grBar.Children.Add(bdTrack)
        grBar.Children.Add(bdFill)

        Dim teValue As New TextBlock() With {
            .Text = item.Leistung.ToString("0.##"),
            .FontSize = 12,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = clsThememanager.Default_SlateGray,
            .HorizontalAlignment = HorizontalAlignment.Right,
            .VerticalAlignment = VerticalAlignment.Center
        }

        Grid.SetColumn(teDay, 0)
        Grid.SetColumn(grBar, 1)
        Grid.SetColumn(teValue, 2)

        grRow.Children.Add(teDay)
        grRow.Children.Add(grBar)
        grRow.Children.Add(teValue)

        Return grRow

    End Function

    ''' <summary>
    ''' Maps 1 to 7 to short German day names and anything else to "?".
    ''' </summary>
    Private Function GetDayText(wochentag As Integer) As String

        Select Case wochentag

            Case 1 : Return "Mo"
            Case 2 : Return "Di"
            Case 3 : Return "Mi"
            Case 4 : Return "Do"
            Case 5 : Return "Fr"
            Case 6 : Return "Sa"
            Case 7 : Return "So"
            Case Else : Return "?"

        End Select

    End Function

    ''' <summary>
    ''' Colour bands are: 0 or below uses the track gray, below 0.5 light blue, 0.5 up to 0.75 blue,
    ''' and 0.75 and above red. For example, 0.6 gives Default_Blue.
    ''' </summary>
    Private Function GetHeatBrush(percent As Double) As Brush

        If percent <= 0 Then Return clsThememanager.BorderLine_GrayLight
        If percent < 0.25 Then Return clsThememanager.Default_Blue_Light3
        If percent < 0.5 Then Return clsThememanager.Default_Blue_Light3
        If percent < 0.75 Then Return clsThememanager.Default_Blue

        Return clsThememanager.Default_Red

    End Function

    ''' <summary>
    ''' Holds one weekday, either from a query row or a zero placeholder for a missing day.
    ''' </summary>
    Private Class DayItem

        Public Property Wochentag As Integer
        Public Property DayText As String
        Public Property Leistung As Double
        Public Property Anzahl As Long

    End Class

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        DeleteWidget(lngWidgetID)

    End Sub

End Class
