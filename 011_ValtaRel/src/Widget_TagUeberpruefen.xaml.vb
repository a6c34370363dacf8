' Lists, for one chosen day, each person's planned versus actual hours from a SQL view, with one
' gauge and one difference label per person. The day is held as an offset from today in
' lngAddDays. The minus/plus buttons, a double-click on the title date and the date picker change
' that offset, and each of them then calls LoadAsync. Every LoadAsync run takes a new
' intLoadVersion stamp and drops its results if a newer run has started, so only the latest
' request fills SP_SollIst. GetSQLString runs the query on the connection that LoadAsync opens and
' disposes.
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.ArcGISServices
Imports Syncfusion.Data.Extensions
Imports System.Data
Imports System.Threading
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LiveCharts.Wpf
Public Class Widget_TagUeberpruefen


    ''' <summary>
    ''' Identifier passed to DeleteWidget when Button_Click removes this widget.
    ''' </summary>
    Dim lngWidgetID As Long = 28



    ''' <summary>
    ''' The background thread at once hands LoadAsync back to the UI thread through the dispatcher,
    ''' because LoadAsync clears and builds controls.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        lblLoading.Visibility = Visibility.Visible
        Call New System.Threading.Thread(
            Sub()

                MainWindow_Global.Dispatcher.Invoke(
                Sub()

                    Call LoadAsync()


                End Sub)
            End Sub) With {.IsBackground = True}.Start()

    End Sub


    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Call DeleteWidget(lngWidgetID)

    End Sub

    ''' <summary>
    ''' Days from today: 0 is today, -1 is yesterday.
    ''' </summary>
    Dim lngAddDays As Long
    Dim intLoadVersion As Integer

    ''' <summary>
    ''' The other three date controls also call LoadAsync, and sometimes more than once, which is
    ''' why intLoadVersion exists.
    ''' </summary>
    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)


        ' Tag is read late-bound. A tag other than "minus" or "plus" leaves the offset as it is,
        ' but the day is still reloaded.
        Select Case sender.tag
            Case "minus"
                lngAddDays -= 1
            Case "plus"
                lngAddDays += 1
        End Select
        Call LoadAsync()

        ' Setting the picker can raise SelectedDateChanged, which calls LoadAsync again. The
        ' version check then drops the earlier run.
        ObjDatePicker.SelectedDate = Now.AddDays(lngAddDays)

    End Sub

    Private Sub TeBloTitleDate_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' A double-click resets the view to today.
        If e.ClickCount = 2 Then
            lngAddDays = 0
            Call LoadAsync()
            ObjDatePicker.SelectedDate = Now.AddDays(lngAddDays)
        End If
    End Sub

    Private Sub ObjDatePicker_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim myDiff As TimeSpan = CDate(sender.text).Date - Now.Date
        ' Worked example: both sides are taken at midnight, so picking tomorrow gives exactly 1
        ' day and picking today gives 0, whatever the time of day.
        lngAddDays = CLng(myDiff.TotalDays)
        Call LoadAsync()
    End Sub


    Private Async Sub LoadAsync()
        ' Each call stamps itself here. The check after the Await compares this stamp with the
        ' counter.
        intLoadVersion += 1
        Dim myVersion As Integer = intLoadVersion


        ' The panel is cleared before the query, so it stays empty while the data loads.
        SP_SollIst.Children.Clear()
        Dim myDatum As DateTime = Now.AddDays(lngAddDays)
        ' The parts are unpadded, so month 3 and day 5 become "3" and "5". GetSQLString joins them
        ' with hyphens.
        Dim myYear As String = myDatum.Year
        Dim myMonth As String = myDatum.Month
        Dim myDay As String = myDatum.Day


        Dim intCount As Long = 1

        Using objDBConn As SqlConnection = MakeNewSQLConnection(
    strActServer,
    strActDatabase,
    strActSQLUser,
    strActSQLPassword, 5, True)

            Dim FrIFormatProvider As CultureInfo = New System.Globalization.CultureInfo("de-DE")

            ' Shows the first two letters of the German weekday name, such as "Mo" for Montag,
            ' then the short date.
            TeBloTitleDate.Text = Left(FrIFormatProvider.DateTimeFormat.GetDayName(myDatum.DayOfWeek), 2) & ", " & myDatum.ToShortDateString

            If FrIFormatProvider.DateTimeFormat.GetDayName(myDatum.DayOfWeek) = "Sonntag" Then
                TeBloTitleDate.Foreground = clsThememanager.Default_Red
            Else
                TeBloTitleDate.Foreground = clsThememanager.Default_Blue
            End If

            ' Abrufen der Daten aus der Datenbank
            Dim ObjGeplant As SqlDataReader = Await Task.Run(Function() GetSQLString(myYear, myMonth, myDay, objDBConn))

            ' A newer run has started during the Await. This run closes its reader and leaves the
            ' panel and lblLoading to that run.
            If myVersion <> intLoadVersion Then
                ObjGeplant?.Close()
                Exit Sub
            End If

            ' A Nothing reader, from a failed query, skips the loop and leads to the no-data
            ' message.
            While ObjGeplant IsNot Nothing AndAlso ObjGeplant.Read()

                ' Extrahieren der Datenwerte
                Dim myDate As Date = ObjGeplant.GetValue(0)
                ' Columns are read by position in the SELECT order: date, name, hours, difference,
                ' overtime.
                Dim Nam As String = Functions.Nz(ObjGeplant.GetValue(1))
                Dim Std As Double = ObjGeplant.GetValue(2)
                Dim Diff As Double = ObjGeplant.GetValue(3)
                Dim ÜStunden As Double = ObjGeplant.GetValue(4)

                ' Target hours: actual 6 with Diff -2 gives 8, so the gauge shows 6 of 8.
                Dim gesoll As Double = Std - Diff

                Dim mySP As New StackPanel With {.Orientation = Orientation.Vertical}

                Dim mySPInternal As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(5)}


                Dim myGauge As New Gauge With {
    .Foreground = clsThememanager.Default_WhiteSmoke,
    .DisableAnimations = True,
    .Height = 30,
    .Width = 30,
    .From = 0,
    .To = gesoll,
    .Value = Std,
    .FromColor = clsThememanager.Color_Default_Red,
    .ToColor = clsThememanager.Color_Default_Green,
    .Uses360Mode = True
}

                Dim myTeBloName As New TextBlock With {
.Text = Nam,
    .Margin = New Thickness(10, -2.5, 0, 0),
    .VerticalAlignment = VerticalAlignment.Top,
    .FontSize = 13,
    .FontWeight = FontWeights.SemiBold,
    .Foreground = clsThememanager.Default_Black
}

                mySPInternal.Children.Add(myGauge)
                mySPInternal.Children.Add(myTeBloName)


                ' The negative top margin pulls the difference up beside the gauge, under the
                ' name.
                Dim TeBloSummevonStd As New TextBlock With {
            .Text = Diff & " Std",
            .Margin = New Thickness(45, -25, 0, 0),
            .VerticalAlignment = VerticalAlignment.Center,
            .FontSize = 11,
            .FontWeight = FontWeights.SemiBold,
            .Foreground = clsThememanager.Default_SlateGray
        }

                ' A shortfall is red and a surplus is green. Exactly zero is shown as "OK" in the
                ' default grey.
                If Diff < 0 Then
                    TeBloSummevonStd.Foreground = clsThememanager.Default_Red

                ElseIf Diff > 0 Then
                    TeBloSummevonStd.Foreground = clsThememanager.Default_Green

                Else
                    TeBloSummevonStd.Text = "OK"

                End If


                mySP.Children.Add(mySPInternal)
                mySP.Children.Add(TeBloSummevonStd)

                SP_SollIst.Children.Add(mySP)
                intCount += 1

            End While
            ObjGeplant?.Close()
        End Using


        ' The count shown is the number of rows added.
        TeBloTitle.Text = "Tag überprüfen" & " (" & SP_SollIst.Children.Count & ")"

        If SP_SollIst.Children.Count = 0 Then
            Me.TeBloNoData.Visibility = Visibility.Visible
        Else
            Me.TeBloNoData.Visibility = Visibility.Collapsed
        End If


        lblLoading.Visibility = Visibility.Collapsed


    End Sub

    ''' <summary>
    ''' The function contains no Await, so it runs synchronously on the Task.Run worker. Any
    ''' exception returns Nothing.
    ''' </summary>
    Private Async Function GetSQLString(ByVal strYear As String, ByVal strMonth As String, ByVal strDay As String, ByVal SQLConn As SqlConnection) As Task(Of SqlDataReader)
        Try
            ' IIF turns null hours into 0. The date comes back as text in dd.mm.yyyy form (style
            ' 104).
            Dim STRHAB As String = "SELECT convert(varchar,[Date],104) as Datum, Nam,  IIF(SummevonStd is null,0,SummevonStd) as Std, Diff, IIF(ÜStunden is null,0,ÜStunden) AS ÜStunden
            FROM vw_PersTagSollIst
            WHERE (Date = CONVERT(DATETIME, @Datum, 102)) AND (ClientID = @ClientID)
            ORDER BY nam"

            Using cmd As New SqlCommand(STRHAB, SQLConn)
                ' CONVERT with style 102 reads the hyphen-joined year, month and day as the date
                ' being filtered.
                cmd.Parameters.AddWithValue("@Datum", strYear & "-" & strMonth & "-" & strDay)
                cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                Return cmd.ExecuteReader()
            End Using
        Catch
            Return Nothing
        End Try
    End Function


End Class
