Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Effects
Imports cyneren.base

''' <summary>
''' Day tiles go into a UniformGrid with seven columns, which places children row by row in the
''' order they are added, so each tile's position comes only from its order.
''' </summary>
Public Class UC_Calendar

    Public lstBorders As New List(Of Border)
    ''' <summary>
    ''' Keys are dates without time, so the lookups in CreateCalenderBorder must also use .Date.
    ''' </summary>
    Private ReadOnly DicFiredays As New Dictionary(Of Date, String)
    Private ReadOnly _dateBorders As New Dictionary(Of Date, Border) ' Für schnellen Zugriff
    ' Range of KWYear values that LoadFireDays reads.
    Private _fireDaysFromYear As Integer
    Private _fireDaysToYear As Integer
    ''' <summary>
    ''' Holds each tile's opacity before hovering, so MouseLeave can restore the greyed or full
    ''' value.
    ''' </summary>
    Private ReadOnly _baseOpacity As New Dictionary(Of Border, Double) ' Vereinfacht: Direkte Zuordnung Border zu Opacity

#Region "Initialisierungen und Grundeinstellungen"
    ''' <summary>
    ''' Wird bei Initialisierung des Controls aufgerufen:
    ''' - Feiertage aus der DB laden
    ''' </summary>
    Private Sub UserControl_Initialized(sender As Object, e As EventArgs)

        ' Holidays load here first for lngActYear at that moment; BuildCalender reloads them for
        ' the years it shows.
        _fireDaysFromYear = CInt(lngActYear)
        _fireDaysToYear = _fireDaysFromYear
        LoadFireDays()

    End Sub

    Private Sub LoadFireDays()

        DicFiredays.Clear()

        Using con = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' GROUP BY folds duplicate date/holiday pairs into one row, but several different
            ' names on one date still come back as separate rows.
            Using cmd = New SqlCommand("SELECT [Date], Feiertag FROM tblKalenderdetails WHERE KWYear BETWEEN @FromYear AND @ToYear GROUP BY [Date], Feiertag HAVING Feiertag IS NOT NULL", con)
                cmd.Parameters.AddWithValue("@FromYear", _fireDaysFromYear)
                cmd.Parameters.AddWithValue("@ToYear", _fireDaysToYear)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Prüfe, ob beide Werte vorhanden sind
                        If Not reader.IsDBNull(0) AndAlso Not reader.IsDBNull(1) Then
                            ' Strips the time part so the key matches the .Date lookups.
                            Dim fireday As Date = CDate(reader.GetValue(0)).Date ' Nur das Datum ohne Zeit
                            Dim holiday As String = reader.GetValue(1).ToString
                            ' When a date has several names, the first row read wins; a plain Add
                            ' would throw on the second.
                            If Not DicFiredays.ContainsKey(fireday) Then DicFiredays.Add(fireday, holiday)
                        End If
                        ' Ignoriere Zeilen, in denen entweder das Datum oder der Feiertag fehlt
                    End While
                End Using
            End Using
        End Using

    End Sub
#End Region

#Region "Kalender bauen und darstellen"
    'Kalender in Abhängigkeit von strActMonth aufbauen

    Public Sub BuildCalender(ByVal Month As String, ByVal Year As Integer)
        ' Wandelt den Monatsnamen in eine Zahl um (1 = Januar, ..., 12 = Dezember)
        Dim monthNumber As Integer = GetMonthNumber(Month)
        ' GetMonthNumber accepts any integer text, so "0" or "13" reach this point; without the
        ' check the Date constructor below would throw instead.
        If monthNumber < 1 OrElse monthNumber > 12 Then
            Throw New ArgumentException($"Ungültiger Monat: {Month}", NameOf(Month))
        End If

        ' All four collections are cleared together; otherwise the selection loop in Brd_MouseDown
        ' would still walk tiles from the previous month.
        CalendarGrid.Children.Clear()
        lstBorders.Clear()
        _dateBorders.Clear()
        _baseOpacity.Clear()

        ' Der erste Tag des Monats
        Dim firstDayOfMonth As New Date(Year, monthNumber, 1)
        ' Der letzte Tag des Monats
        Dim lastDayOfMonth As New Date(Year, monthNumber, Date.DaysInMonth(Year, monthNumber))

        ' Der erste angezeigte Tag soll der Montag sein (Offset abhängig vom Wochentag des 1. des Monats)
        Dim firstVisibleDay As Date = firstDayOfMonth.AddDays(-(GetMondayBasedDayIndex(firstDayOfMonth.DayOfWeek) - 1))
        ' Der letzte angezeigte Tag soll der Sonntag sein (letzter Tag, wenn man den letzten Monatstag als Sonntag rechnet)
        Dim lastVisibleDay As Date = lastDayOfMonth.AddDays(7 - GetMondayBasedDayIndex(lastDayOfMonth.DayOfWeek))

        ' Feiertage für alle angezeigten Jahre laden
        _fireDaysFromYear = firstVisibleDay.Year
        _fireDaysToYear = lastVisibleDay.Year
        LoadFireDays()

        ' Anzahl der Tage (inklusive), die im Kalender angezeigt werden sollen
        Dim totalDays As Integer = CInt((lastVisibleDay - firstVisibleDay).TotalDays) + 1
        ' Je nachdem, wieviele Tage, wird die Anzahl der Grid-Zeilen angepasst
        CalendarGrid.Rows = If(totalDays <= 35, 5, 6)

        ' Alle Tage im Datumsbereich werden durchlaufen und als Border ins Grid eingefügt
        Dim currentDate As Date = firstVisibleDay
        ' Days must be added in sequence from a Monday so each lands under its weekday column.
        While currentDate <= lastVisibleDay
            ' Tage des Vor- und Folgemonats werden ausgegraut
            Dim dayOpacity As Double = If(currentDate.Month = monthNumber, 1.0, 0.55)
            ' Erstellt einen Kalendereintrag für das gewünschte Datum und fügt ihn als Child zum Grid hinzu
            CalendarGrid.Children.Add(CreateCalenderBorder(currentDate, dayOpacity))
            ' Zum nächsten Tag springen
            currentDate = currentDate.AddDays(1)
        End While
    End Sub

    ' Wandelt einen deutschen Monatsnamen (Groß- oder Kleinschreibung egal)
    ' ODER eine Zahl als Text (z.B. "3") in eine Monatszahl um.
    ' Im Fehlerfall wird 0 zurückgegeben.
    Private Function GetMonthNumber(ByVal monthName As String) As Integer
        If String.IsNullOrWhiteSpace(monthName) Then Return 0

        Dim normalized = monthName.Trim().ToLowerInvariant()
        Select Case normalized
            Case "januar" : Return 1
            Case "februar" : Return 2
            Case "märz", "maerz" : Return 3
            Case "april" : Return 4
            Case "mai" : Return 5
            Case "juni" : Return 6
            Case "juli" : Return 7
            Case "august" : Return 8
            Case "september" : Return 9
            Case "oktober" : Return 10
            Case "november" : Return 11
            Case "dezember" : Return 12
            Case Else
                Dim parsedMonth As Integer
                ' Numeric text is not range-checked here; the caller rejects anything outside 1 to
                ' 12.
                If Integer.TryParse(normalized, parsedMonth) Then Return parsedMonth
                Return 0
        End Select
    End Function
    ' Gibt die Position (1 = Montag ... 7 = Sonntag) des Tages in einer Woche zurück.
    Private Function GetMondayBasedDayIndex(ByVal day As DayOfWeek) As Integer
        ' DayOfWeek counts Sunday as 0, so it is mapped explicitly to put Sunday last.
        Select Case day
            Case DayOfWeek.Monday : Return 1
            Case DayOfWeek.Tuesday : Return 2
            Case DayOfWeek.Wednesday : Return 3
            Case DayOfWeek.Thursday : Return 4
            Case DayOfWeek.Friday : Return 5
            Case DayOfWeek.Saturday : Return 6
            Case DayOfWeek.Sunday : Return 7
            Case Else : Return 1
        End Select
    End Function


    ''' <summary>
    ''' Erstellt Kalendereintrag zu einem Datum, der in Grid eingfügt wird
    ''' </summary>
    Private Function CreateCalenderBorder(ByVal dat As Date, Optional ByVal opacity As Double = 1) As Border
        ' FillCalender relies on this nesting of Border, then ScrollViewer, then StackPanel.
        Dim brd = CreateBorder(dat, opacity)
        Dim scrv = CreateScrollViewer()
        Dim sp = CreateStackpanel(dat)
        sp.Children.Add(CreateTextBlock(dat.Day.ToString(CultureInfo.InvariantCulture), dat))
        'Feiertage werden in gleiche Zelle wie der Tag eingetragen
        If DicFiredays.ContainsKey(dat.Date) Then
            ' The negative top margin of -24 pulls the holiday text up beside the day number,
            ' which is set at size 24.
            Dim tb = New TextBlock With {.Text = "*" & DicFiredays.Item(dat.Date), .FontWeight = FontWeights.SemiBold, .HorizontalAlignment = HorizontalAlignment.Left, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(5, -24, 30, 0), .FontSize = 11, .Foreground = DirectCast(FindResource("Default_Gray_Light1"), Brush)}
            sp.Children.Add(tb)
        End If
        scrv.Content = sp
        brd.Child = scrv
        Return brd
    End Function

    ''' <summary>
    ''' Borde zu einem Datum erzeugen, die später in Kalender integriert werden
    ''' </summary>
    Private Function CreateBorder(ByVal dat As Date, Optional ByVal opacity As Double = 1) As Border


        ' Ein DropShadowEffect für die Cards ( = Borders, Panels) 
        Dim ds As New DropShadowEffect With {.BlurRadius = 5, .Color = Color_BorderLine_GrayLight, .RenderingBias = RenderingBias.Performance, .ShadowDepth = 0}

        ' Border anlegen, der in einem UniformGrid-Element angezeigt wird und einen Tag symbolisiert
        Dim brd As New Border With {.Tag = dat.Date, .Opacity = opacity, .Background = White, .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(5), .Effect = ds, .HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch, .Cursor = Cursors.Hand}
        ' PreviewMouseDown fires for any button, so a right-click also selects the tile before its
        ' context menu opens.
        AddHandler brd.PreviewMouseDown, AddressOf Brd_MouseDown
        AddHandler brd.MouseRightButtonDown, AddressOf Brd_ShowContextMenu
        AddHandler brd.MouseEnter, AddressOf Brd_MouseEnter
        AddHandler brd.MouseLeave, AddressOf Brd_MouseLeave
        ' The tile is registered before the marked-date check below, so the reset loop in
        ' Brd_MouseDown already includes it.
        lstBorders.Add(brd)
        _baseOpacity(brd) = opacity
        _dateBorders(dat.Date) = brd


        ' Compares short-date strings, so both sides depend on the same culture format; tiles
        ' created later are not reset by this selection.
        If DicMainPages(lngActDBObjectID).ActMarkDate = dat.ToShortDateString Then Brd_MouseDown(brd, Nothing)
        Return brd

    End Function

    ''' <summary>
    ''' Stackpanel zu einem Datum erzeugen, das später in Kalender integriert wird
    ''' </summary>
    Private Function CreateStackpanel(ByVal dat As Date) As StackPanel
        Dim sp = New StackPanel With {.Tag = dat.Date, .HorizontalAlignment = HorizontalAlignment.Stretch, .VerticalAlignment = VerticalAlignment.Stretch}
        'SP Tag setzen, der später beim Einfügen der Kalendereinträge zum entsprechenden Datum und zum richtigen StackPanel geführt wird
        If Date.Today = dat.Date Then
            ' Height 5 with a bottom margin of -5 overlays the bar without pushing the day number
            ' down.
            Dim brd = New Border With {.Height = 5, .Background = FindResource("Default_Orange"), .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(0, 0, 0, -5)}
            sp.Children.Add(brd)
        End If
        Return sp
    End Function

    Private Function CreateScrollViewer() As ScrollViewer
        ' Scrolling stays disabled until FillCalender enables it once a tile holds more than four
        ' children.
        Return New ScrollViewer With {.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden, .HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled, .IsHitTestVisible = True, .IsEnabled = False}
    End Function

    Private Function CreateTextBlock(ByVal text As String, ByVal dat As Date) As TextBlock
        Dim tb = New TextBlock With {.Text = text, .Tag = dat.Date, .FontSize = 24, .TextAlignment = TextAlignment.Right, .FontWeight = FontWeights.SemiBold, .Margin = New Thickness(5, 0, 5, 0), .Foreground = FindResource("Default_Gray_Light1")}
        If Date.Today = dat.Date Then tb.Text = text & "*"
        Return tb
    End Function


    ''' <summary>
    ''' Dates outside the built view are ignored; each BuildCalender drops all entries, so this must
    ''' be called again after every rebuild.
    ''' </summary>
    Public Sub FillCalender(ByVal datDate As Date, ByVal text As String)

        Dim targetBorder As Border = Nothing

        If _dateBorders.TryGetValue(datDate.Date, targetBorder) Then
            Dim scrollViewer As ScrollViewer = TryCast(targetBorder.Child, ScrollViewer)

            If scrollViewer IsNot Nothing Then
                Dim stackPanel As StackPanel = TryCast(scrollViewer.Content, StackPanel)

                If stackPanel IsNot Nothing Then
                    ' --- Texte einfügen ---
                    Dim tbInfo = New TextBlock With {
                    .Text = text,
                    .Background = cyneren.base.Colors.GetColors_Infocenter(text),
                    .Foreground = White,
                    .TextTrimming = TextTrimming.CharacterEllipsis,
                    .FontSize = 11,
                    .Padding = New Thickness(1.5),
                    .Margin = New Thickness(2.5, 1.5, 2.5, 1.5)
                }

                    stackPanel.Children.Add(tbInfo)
                    ' The count includes the day number, today's bar and the holiday line, so on
                    ' such days scrolling starts after fewer entries.
                    If stackPanel.Children.Count > 4 Then
                        scrollViewer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                        scrollViewer.IsEnabled = True
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Events"


    '============================================================================
    ' Border (Brd) leicht transparenter darstellen, wenn die Maus darüber hovert
    ' Ursprüngliche Transparenz wiederherstellen, wenn die Maus Brd verlässt
    ' Border anklicken => Dessen Datum wird als markiert gesetzt und beim neuen Laden wieder einbezogen
    '============================================================================
    Private Sub Brd_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim brd = TryCast(sender, Border)
        If brd Is Nothing Then Exit Sub
        Dim baseOpacity As Double = 1.0
        If _baseOpacity.ContainsKey(brd) Then baseOpacity = _baseOpacity.Item(brd)
        ' Dims by 0.1 with a floor of 0.35: 1.0 becomes 0.9, and 0.55 becomes 0.45.
        brd.Opacity = Math.Max(0.35, baseOpacity - 0.1)
    End Sub
    Private Sub Brd_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim brd = TryCast(sender, Border)
        If brd Is Nothing Then Exit Sub
        If _baseOpacity.ContainsKey(brd) Then brd.Opacity = _baseOpacity.Item(brd)
    End Sub
    Private Sub Brd_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Clears every tile first so only one stays highlighted.
        For Each brdTemp In lstBorders
            With brdTemp
                .Background = White
                .BorderThickness = New Thickness(0)
                .BorderBrush = Nothing
            End With
        Next

        Dim brd = TryCast(sender, Border)
        If brd Is Nothing Then Exit Sub
        brd.Background = Default_Blue_Light3
        brd.BorderThickness = New Thickness(2)
        brd.BorderBrush = Default_Blue


        Select Case strActModul
            ' Only the Infocenter module receives the selected date; elsewhere the tile is only
            ' highlighted.
            Case "Infocenter" : DicMainPages(lngActDBObjectID).SetCalenderInfos(CDate(brd.Tag).ToShortDateString)

        End Select
    End Sub


    Private Sub Brd_ShowContextMenu(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim brd = TryCast(sender, Border)
        If brd Is Nothing Then Exit Sub
        'Kontextmenü erstellen

        Dim cm = New ContextMenu

        Dim mni As MenuItem
        Select Case strActModul
            ' The menu item carries the date as a short-date string in Tag.
            Case "Infocenter" : mni = New MenuItem With {.Tag = CDate(brd.Tag).ToShortDateString, .Header = "Neuer Termin", .Template = TryCast(System.Windows.Application.Current.TryFindResource("Template_ContextMenuSub"), ControlTemplate), .Icon = "Medien\Icons\neu_24px.png"}
            AddHandler mni.Click, AddressOf DicMainPages(lngActDBObjectID).btnNew_Click
            cm.Items.Add(mni)
        End Select

        'KM öffnen
        If cm.Items.Count > 0 Then
            cm.PlacementTarget = brd
            cm.IsOpen = True
        End If

    End Sub


#End Region

End Class
