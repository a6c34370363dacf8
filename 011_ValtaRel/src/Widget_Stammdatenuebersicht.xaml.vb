' Builds a page of small tiles, each showing one record count for the active client, read through
' SQL queries on a single connection. Page_Loaded runs the queries one after another and hands
' each open reader to SetBorder, which adds one tile to WP_Stammdatenuebersicht. For some counts a
' second query for the previous year is also run, and SetBorder uses it to show the change with a
' coloured badge. Hovering a tile animates its background between two theme colours. The button
' handler removes the widget through its fixed identifier.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base

''' <summary>
''' Interaktionslogik für Widget_Stammdatenuebersicht.xaml
''' </summary>
Partial Public Class Widget_Stammdatenuebersicht
    Inherits Page

    ''' <summary>
    ''' Identifier that Button_Click passes to DeleteWidget to remove this widget.
    ''' </summary>
    Private lngWidgetID As Long = 33

    ''' <summary>
    ''' Builds one tile from the current-value reader and, if it is not Nothing, from the
    ''' previous-value reader, then appends the tile to the page's panel; the Source and SQLConn
    ''' parameters are not read here.
    ''' </summary>
    Private Sub SetBorder(Title As String, Source As String, Reader_SQL As SqlClient.SqlDataReader, Reader_SQL2 As SqlClient.SqlDataReader, SQLConn As SqlClient.SqlConnection)

        ' Every tile has the same fixed size, so tiles line up in equal cells whatever their
        ' count.
        Dim objNewBorder As Border = New Border() With {.Width = 90, .Height = 80, .CornerRadius = New CornerRadius(0), .Margin = New Thickness(2.5), .Background = clsThememanager.Default_WhiteSmoke}
        AddHandler objNewBorder.MouseEnter, AddressOf Border_MouseEnter
        AddHandler objNewBorder.MouseLeave, AddressOf Border_MouseLeave
        Dim objStackpanel As New StackPanel With {.Margin = New Thickness(5)}
        Dim dblNewDataWert As Double
        ' Created before the loops because the current-value loop places it in the tile while the
        ' previous-value loop fills in its text and colour afterwards.
        Dim objtxtblDelta = New TextBlock() With {.Margin = New Thickness(2.5, -5, 0, 0), .Foreground = clsThememanager.Default_Green, .FontWeight = FontWeights.SemiBold, .FontSize = 11}
        ' The pointer character is drawn with the Wingdings font, so the single letters set below
        ' appear as symbols rather than text.
        Dim objtxtblZengel As New TextBlock() With {.FontFamily = New FontFamily("Wingdings"), .Foreground = clsThememanager.White, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .TextAlignment = TextAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}
        ' The negative top margin moves the round badge up, level with the large value above it.
        Dim objZeigelBorder = New Border() With {.Child = objtxtblZengel, .CornerRadius = New CornerRadius(15), .Height = 15, .Width = 15, .Margin = New Thickness(65, -20, 0, 0)}
        'Aktuellen Wert auslesen
        While Reader_SQL.Read
            ' A COUNT query yields one row, so one title and one value are added per tile.
            Dim objtexthead As New TextBlock() With {.Text = Title, .Margin = New Thickness(2.5, 0, 0, 0), .Foreground = clsThememanager.Default_Black, .FontWeight = FontWeights.Normal, .FontSize = 11}
            objStackpanel.Children.Add(objtexthead)
            ' The first column is converted to Double and kept for the delta; if the reader has no
            ' row, it stays 0.
            dblNewDataWert = Reader_SQL.GetValue(0)
            Dim objtexttext As New TextBlock() With {.Text = dblNewDataWert, .Margin = New Thickness(2.5, 0, 0, 0), .Foreground = clsThememanager.Default_Blue, .FontWeight = FontWeights.SemiBold, .FontSize = 36}
            objStackpanel.Children.Add(objtexttext)
            objStackpanel.Children.Add(objtxtblDelta)
            objStackpanel.Children.Add(objZeigelBorder)
        End While
        ' The current reader is closed before the previous-year reader is read.
        Reader_SQL.Close()
        ' Tiles built without a previous-year reader keep an empty delta text and a badge with no
        ' background.
        If Not IsNothing(Reader_SQL2) Then
            'Alten Wert auslesen und Delta anzeigen
            While Reader_SQL2.Read
                Dim alterDateWert = Reader_SQL2.GetValue(0)
                ' Example: a current count of 12 and an earlier count of 10 give +2, shown green;
                ' 10 against 10 gives 0, shown black; 8 against 10 gives -2, shown red.
                Dim dblDelta As Double = dblNewDataWert - alterDateWert
                If dblDelta > 0 Then
                    'Positiv
                    objtxtblDelta.Text = "+" & dblDelta
                    objtxtblDelta.Foreground = clsThememanager.Default_Green
                    objtxtblZengel.Text = "ä"
                    objZeigelBorder.Background = clsThememanager.Default_Green
                ElseIf dblDelta = 0 Then
                    ' A zero change is still written with a plus sign, as "+0".
                    objtxtblDelta.Text = "+" & dblDelta
                    objtxtblDelta.Foreground = clsThememanager.Default_Black
                    objtxtblZengel.Text = "à"
                    objZeigelBorder.Background = clsThememanager.Default_Black
                Else
                    'Negativ
                    objtxtblDelta.Text = "-" & Math.Abs(dblDelta)
                    ' The text uses the absolute value behind a literal minus sign, so the sign is
                    ' written once.
                    objtxtblDelta.Foreground = clsThememanager.Default_Red
                    objtxtblZengel.Text = "æ"
                    objZeigelBorder.Background = clsThememanager.Default_Red
                End If
            End While
            Reader_SQL2.Close()
        End If

        ' The tile is only attached once all its content is set.
        objNewBorder.Child = objStackpanel
        WP_Stammdatenuebersicht.Children.Add(objNewBorder)

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Removes this widget by its fixed identifier.
        Call DeleteWidget(lngWidgetID)
    End Sub

    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        Dim BorderNewBackColor As Border = DirectCast(sender, Border)
        ' A new brush is made on each enter, so the animation always starts from the From colour,
        ' not from the colour the tile shows at that moment.
        Dim objNewBackColor As New SolidColorBrush
        Dim mysb As New ColorAnimation With {
                .Duration = New Duration(TimeSpan.FromSeconds(0.1)),
                .AutoReverse = False,
                .From = clsThememanager.Color_Default_WhiteSmoke,
                .To = clsThememanager.Color_Default_Blue_Light3
            }
        ' The animation runs on the brush's Color property before the brush is assigned to the
        ' tile.
        objNewBackColor.BeginAnimation(SolidColorBrush.ColorProperty, mysb)
        BorderNewBackColor.Background = objNewBackColor
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        Dim BorderNewBackColor As Border = DirectCast(sender, Border)
        ' Mirrors Border_MouseEnter with the colours swapped and a slightly longer duration,
        ' taking the tile back to its resting background.
        Dim objNewBackColor As New SolidColorBrush
        Dim mysb As New ColorAnimation With {
                .Duration = New Duration(TimeSpan.FromSeconds(0.15)),
                .AutoReverse = False,
                .From = clsThememanager.Color_Default_Blue_Light3,
                .To = clsThememanager.Color_Default_WhiteSmoke
            }
        objNewBackColor.BeginAnimation(SolidColorBrush.ColorProperty, mysb)
        BorderNewBackColor.Background = objNewBackColor
    End Sub

    ''' <summary>
    ''' Async Sub so the queries can be awaited on the Loaded event; the tiles appear in the order
    ''' the queries run here.
    ''' </summary>
    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        Dim strSQL As String

        ' Clears tiles from an earlier load, so loading the page again does not add them a second
        ' time.
        WP_Stammdatenuebersicht.Children.Clear()

        ' One connection serves all queries and is disposed when the Using block ends, after every
        ' tile has been built.
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            'Daten in Borders packen
            strSQL = "SELECT Count(vw_Personaldaten.PersID) AS Anzahl
            FROM vw_Personaldaten
            WHERE (((vw_Personaldaten.Year)=" & lngActYear & ") AND ((vw_Personaldaten.ClientID)=" & lngActClientID & ") AND ((vw_Personaldaten.IsDeleted)=0))"
            ' The query runs through Task.Run, and the await brings execution back to the page
            ' before SetBorder touches any UI elements.
            Dim ReadPersonalAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))
            ' The previous-year query is the same text with each occurrence of the active year
            ' replaced by the year before it.
            Dim ReadPersonalAlt As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(Replace(strSQL, lngActYear, lngActYear - 1), SQLConn, 0))

            ' Both readers are consumed inside SetBorder.
            SetBorder("Personal", strSQL, ReadPersonalAct, ReadPersonalAlt, SQLConn)
            ReadPersonalAct.Close()
            ReadPersonalAlt.Close()

            strSQL = "SELECT Count(tblFahrzeugeundGeräte.FuGID) AS Anzahl
            FROM tblFahrzeugeundGeräte
            WHERE (((tblFahrzeugeundGeräte.ClientID)=" & lngActClientID & ") AND ((tblFahrzeugeundGeräte.Year)=" & lngActYear & ") AND ((tblFahrzeugeundGeräte.Löschen)=0))"
            Dim ReadFahrzeugeAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))
            Dim ReadFahrzeugeAlt As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(Replace(strSQL, lngActYear, lngActYear - 1), SQLConn, 0))

            SetBorder("Fahrzeuge", strSQL, ReadFahrzeugeAct, ReadFahrzeugeAlt, SQLConn)
            ReadFahrzeugeAct.Close()
            ReadFahrzeugeAlt.Close()

            strSQL = "SELECT Count(tblMaterial.TBID) AS Anzahl
            FROM tblMaterial
            WHERE (((tblMaterial.ClientID)=" & lngActClientID & ") AND ((tblMaterial.[Delete])=0))"
            Dim ReadMaterialienAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            ' Nothing is passed because this count has no previous-year query, so the tile shows
            ' no delta.
            SetBorder("Material", strSQL, ReadMaterialienAct, Nothing, SQLConn)
            ReadMaterialienAct.Close()

            strSQL = "SELECT Count([tbl Leistungsbereiche].LBID) AS AnzahlvonLBID
            FROM [tbl Leistungsbereiche]
            WHERE ((([tbl Leistungsbereiche].Year)=" & lngActYear & ") AND (([tbl Leistungsbereiche].ClientID)=" & lngActClientID & "))"
            Dim ReadLeistungenAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            ' This query filters by the active year, but only the current value is shown.
            SetBorder("Leistungen", strSQL, ReadLeistungenAct, Nothing, SQLConn)
            ReadLeistungenAct.Close()

            ' Counts non-deleted rows of the active client whose SchnittID is Null.
            strSQL = "SELECT Count([tbl NK Abschnitte].NKAbschnittID) AS AnzahlvonNKAbschnittID
            FROM [tbl NK Abschnitte]
            WHERE ((([tbl NK Abschnitte].ClientID)=" & lngActClientID & ") AND (([tbl NK Abschnitte].IsDeleted)=0) AND (([tbl NK Abschnitte].SchnittID) Is Null))"
            Dim ReadOrteAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))
            ' Shown without a delta, like the other single-query tiles.
            SetBorder("Orte", strSQL, ReadOrteAct, Nothing, SQLConn)
            ReadOrteAct.Close()

            strSQL = "SELECT Count(tblFremdgeräte.IDFremd) AS AnzahlvonIDFremd
            FROM tblFremdgeräte
            WHERE (((tblFremdgeräte.ClientID)=" & lngActClientID & ") AND ((tblFremdgeräte.Year)=" & lngActYear & "))"
            Dim ReadFremdegeraeteAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))
            ' Previous-year comparison built by the same year replacement as for Personal.
            Dim ReadFremdegeraeteAlt As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(Replace(strSQL, lngActYear, lngActYear - 1), SQLConn, 0))

            SetBorder("Fremdgeräte", strSQL, ReadFremdegeraeteAct, ReadFremdegeraeteAlt, SQLConn)
            ReadFremdegeraeteAct.Close()
            ReadFremdegeraeteAlt.Close()

            strSQL = "SELECT Count(tblKunden.Kundennummer) AS AnzahlvonKundennummer
            FROM tblKunden
            WHERE (((tblKunden.IsDeleted)=0) AND ((tblKunden.ClientID)=" & lngActClientID & "))"
            Dim ReadKundenAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            ' The remaining tiles all filter by client only and have no delta.
            SetBorder("Kunden", strSQL, ReadKundenAct, Nothing, SQLConn)
            ReadKundenAct.Close()

            strSQL = "SELECT Count(tblLieferanten.LieferantJD) AS AnzahlvonLieferantJD
            FROM tblLieferanten
            WHERE (((tblLieferanten.ClientID)=" & lngActClientID & "))"
            Dim ReadLieferantenAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            SetBorder("Lieferanten", strSQL, ReadLieferantenAct, Nothing, SQLConn)
            ReadLieferantenAct.Close()

            strSQL = "SELECT Count(tblSachbearbeiter.BearbeiterID) AS AnzahlvonBearbeiterID
            FROM tblSachbearbeiter
            WHERE (((tblSachbearbeiter.ClientID)=" & lngActClientID & "))"
            Dim ReadSachbearbeiterAct As SqlClient.SqlDataReader = Await Task.Run(Function() SQL.GetSQLDataReaderAsync(strSQL, SQLConn, 0))

            ' Last tile; after it the Using block closes the connection.
            SetBorder("Sachbearbeiter", strSQL, ReadSachbearbeiterAct, Nothing, SQLConn)
            ReadSachbearbeiterAct.Close()

        End Using

    End Sub

End Class
