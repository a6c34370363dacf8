' Builds a panel of vacation and overtime summary cards, one per employee, for the active year and
' client. Load_UrlaubsUeberstundenDetails opens a connection from the global server settings, gets
' a reader from GetSQLString and loads it into DT_UrlaubUeberstunden. It then picks which rows to
' show: the row matching lngSearchPersID when that is set, otherwise the rows selected in the
' personnel grid or all rows, depending on strActModul. Each chosen row goes to
' CreateBorder_UrlaubUeberstunden, which computes the remaining balances and appends a bordered
' card to SP_Main_Urlaub, and SP_Hinweis is shown when no card was added.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports cyneren.base
Imports MahApps.Metro.Controls

Public Class UC_UrlaubUeberstunden
    ''' <summary>
    ''' Zero, which is what Nothing means for a Long, shows every row the current module allows; any
    ''' other value restricts the list to that PersID and makes each card taller and expanded.
    ''' </summary>
    Public lngSearchPersID As Long

#Region "Creating Fields"

    ''' <summary>
    ''' Builds one card from already-extracted numbers: a collapsible header with the full
    ''' breakdown, then a summary line, a progress bar and the current overtime balance. Remaining
    ''' vacation is Vorjahr + Anspruch - Genommen, e.g. 5 + 30 - 12.5 = 22.5 days; remaining
    ''' overtime is ÜGemacht + ÜVorjahr - (ÜAbgefeiert + ÜBezahlt), e.g. 40 + 10 - (15 + 5) = 30
    ''' hours. Both results can go negative when more was taken than was available.
    ''' </summary>
    Private Sub CreateBorder_UrlaubUeberstunden(Name As String, Vorjahr As Double, Anspruch As Double, Genommen As Double, ÜGemacht As Double, ÜVorjahr As Double, ÜAbgefeiert As Double, ÜBezahlt As Double)
        Dim urlaubrest = Vorjahr + Anspruch - Genommen
        Dim ueberstundenrest = ÜGemacht + ÜVorjahr - (ÜAbgefeiert + ÜBezahlt)

        Dim bor As New Border With {
            .Background = White,
            .BorderThickness = New Thickness(1),
            .BorderBrush = BorderLine_GrayLight,
            .VerticalAlignment = VerticalAlignment.Center,
            .CornerRadius = New CornerRadius(2.5),
            .Margin = New Thickness(5)
        }

        ' Hover dims the card slightly, and the leave handler restores full opacity.
        AddHandler bor.MouseEnter, AddressOf TeBloEdit_MouseEnter
        AddHandler bor.MouseLeave, AddressOf TeBloEdit_MouseLeave

        Dim sp_main As New VirtualizingStackPanel

        Dim tx_Genommen As New TextBlock With {
                     .Margin = New Thickness(5, 0, 5, 2.5),
                     .FontSize = 11,
                     .Foreground = Default_SlateGray,
                     .HorizontalAlignment = HorizontalAlignment.Left
                 }
        tx_Genommen.Inlines.Add(New Run("Urlaub Verbraucht: "))
        ' Values are rounded to two decimals with halves away from zero, so 2.125 shows as 2.13
        ' rather than the banker's 2.12.
        tx_Genommen.Inlines.Add(New Run($"{Math.Round(Genommen, 2, MidpointRounding.AwayFromZero)} Tage"))
        ' FirstInline and LastInline are the two runs just added, giving a normal label followed
        ' by a bold value.
        tx_Genommen.Inlines.FirstInline.FontWeight = FontWeights.Normal
        tx_Genommen.Inlines.LastInline.FontWeight = FontWeights.Bold

        ' The negative top margin pulls this right-aligned block up onto the row of tx_Genommen,
        ' so used and remaining vacation share one line.
        Dim tx_rest As New TextBlock With {
            .Margin = New Thickness(5, -16.5, 5, -2.5),
            .FontSize = 11,
            .Foreground = Default_SlateGray,
            .HorizontalAlignment = HorizontalAlignment.Right
        }
        tx_rest.Inlines.Add(New Run("Rest: "))
        tx_rest.Inlines.Add(New Run($"{Math.Round(urlaubrest, 2, MidpointRounding.AwayFromZero)} Tage"))
        tx_rest.Inlines.FirstInline.FontWeight = FontWeights.Normal
        tx_rest.Inlines.LastInline.FontWeight = FontWeights.Bold

        Dim tx_Ueberstunden As New TextBlock With {
            .Margin = New Thickness(5, -2.5, 5, 2.5),
            .FontSize = 11,
            .Foreground = Default_SlateGray,
            .HorizontalAlignment = HorizontalAlignment.Right,
            .VerticalAlignment = VerticalAlignment.Top
        }
        tx_Ueberstunden.Inlines.Add(New Run("Aktuelle Überstunden: "))
        tx_Ueberstunden.Inlines.Add(New Run($"{Math.Round(ueberstundenrest, 2, MidpointRounding.AwayFromZero)} Stunden"))
        tx_Ueberstunden.Inlines.FirstInline.FontWeight = FontWeights.Normal
        tx_Ueberstunden.Inlines.LastInline.FontWeight = FontWeights.Bold

        ' Single-person mode draws a thicker bar.
        Dim h As Long = 10
        If lngSearchPersID <> Nothing Then h = 20
        ' The bar shows taken days against the total available. With Vorjahr 5, Anspruch 30 and
        ' 12.5 taken, it is about 36% full. The red foreground marks the used part and the green
        ' background the rest. Because the value is held within Maximum, more taken days than
        ' available just show a full bar.
        Dim pb_GenommenAnspruch As New MetroProgressBar With {
            .Value = Genommen,
            .Height = h,
            .Maximum = Vorjahr + Anspruch,
            .Margin = New Thickness(5, 0, 5, 5),
            .BorderThickness = New Thickness(0),
            .Background = Default_Green,
            .Foreground = Default_Red
        }

        Dim ex_AllewerteEinsehen As New Expander With {
            .Header = Name,
            .BorderBrush = Nothing
        }
        ' The card starts expanded only in single-person mode; otherwise the breakdown stays
        ' folded until it is clicked.
        If lngSearchPersID <> Nothing Then ex_AllewerteEinsehen.IsExpanded = True
        ex_AllewerteEinsehen.SetValue(HeaderedControlHelper.HeaderFontWeightProperty, FontWeights.SemiBold)
        ex_AllewerteEinsehen.SetValue(HeaderedControlHelper.HeaderForegroundProperty, Default_SlateGray)
        ' The next assignment replaces this one, leaving the header background unset.
        ex_AllewerteEinsehen.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, Default_SlateGray)
        ex_AllewerteEinsehen.SetValue(HeaderedControlHelper.HeaderBackgroundProperty, Nothing)

        ' The vacation and overtime breakdowns sit side by side inside the expander.
        Dim sp_main_expand = New StackPanel With {
            .Orientation = Orientation.Horizontal
        }
        Dim sp_urlaub As New StackPanel With {
            .Margin = New Thickness(10, 5, 12.5, 10)
        }
        Dim sep1 As New Separator With {
            .BorderThickness = New Thickness(1),
            .BorderBrush = Default_SlateGray
        }
        Dim tx_Urlaub As New TextBlock With {
            .Text = "Urlaubskonto",
            .FontSize = 11,
            .Foreground = Default_SlateGray,
            .FontWeight = FontWeights.SemiBold
        }
        Dim tx_urlaub_vorjahr As New TextBlock With {
            .Text = $"Vorjahr: {Math.Round(Vorjahr, 2, MidpointRounding.AwayFromZero)} Tage",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        Dim tx_urlaub_anspruch As New TextBlock With {
            .Text = $"Anspruch: {Math.Round(Anspruch, 2, MidpointRounding.AwayFromZero)} Tage",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        Dim tx_urlaub_genommen As New TextBlock With {
            .Text = $"Genommen: {Math.Round(Genommen, 2, MidpointRounding.AwayFromZero)} Tage",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        Dim tx_urlaub_rest As New TextBlock With {
            .Text = $"Rest: {Math.Round(urlaubrest, 2, MidpointRounding.AwayFromZero)} Tage",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        sp_urlaub.Children.Add(tx_Urlaub)
        sp_urlaub.Children.Add(sep1)
        sp_urlaub.Children.Add(tx_urlaub_vorjahr)
        sp_urlaub.Children.Add(tx_urlaub_anspruch)
        sp_urlaub.Children.Add(tx_urlaub_genommen)
        sp_urlaub.Children.Add(tx_urlaub_rest)
        sp_main_expand.Children.Add(sp_urlaub)

        Dim sp_ueberstunden As New StackPanel With {
            .Margin = New Thickness(12.5, 5, 10, 10)
        }
        Dim sep2 As New Separator With {
            .BorderThickness = New Thickness(1),
            .BorderBrush = Default_SlateGray
        }
        Dim tx_Ueberstunden_expand As New TextBlock With {
            .Text = "Überstundenkonto",
            .FontSize = 11,
            .Foreground = Default_SlateGray,
            .FontWeight = FontWeights.SemiBold
        }
        Dim tx_ueberstunden_vorjahr As New TextBlock With {
            .Text = $"Vorjahr: {Math.Round(ÜVorjahr, 2, MidpointRounding.AwayFromZero)} Stunden",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        Dim tx_ueberstunden_gemacht As New TextBlock With {
            .Text = $"Gemacht: {Math.Round(ÜGemacht, 2, MidpointRounding.AwayFromZero)} Stunden",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        ' Hours taken off and hours paid out share one line, separated by a slash.
        Dim tx_ueberstunden_abgefeiertbezahlt As New TextBlock With {
            .Text = $"Abgefeiert/Bezahlt: {Math.Round(ÜAbgefeiert, 2, MidpointRounding.AwayFromZero)}/{Math.Round(ÜBezahlt, 2, MidpointRounding.AwayFromZero)} Stunden",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        Dim tx_ueberstunden_rest As New TextBlock With {
            .Text = $"Rest: {Math.Round(ueberstundenrest, 2, MidpointRounding.AwayFromZero)} Stunden",
            .FontSize = 11,
            .Foreground = Default_SlateGray
        }
        sp_ueberstunden.Children.Add(tx_Ueberstunden_expand)
        sp_ueberstunden.Children.Add(sep2)
        sp_ueberstunden.Children.Add(tx_ueberstunden_vorjahr)
        sp_ueberstunden.Children.Add(tx_ueberstunden_gemacht)
        sp_ueberstunden.Children.Add(tx_ueberstunden_abgefeiertbezahlt)
        sp_ueberstunden.Children.Add(tx_ueberstunden_rest)
        sp_main_expand.Children.Add(sp_ueberstunden)

        ex_AllewerteEinsehen.Content = sp_main_expand

        ' Child order sets the vertical layout: header, used days, remaining days pulled up beside
        ' them, bar, then overtime.
        sp_main.Children.Add(ex_AllewerteEinsehen)
        sp_main.Children.Add(tx_Genommen)
        sp_main.Children.Add(tx_rest)
        sp_main.Children.Add(pb_GenommenAnspruch)
        sp_main.Children.Add(tx_Ueberstunden)

        bor.Child = sp_main
        ' Cards are appended, so the caller must clear SP_Main_Urlaub first to avoid duplicates.
        SP_Main_Urlaub.Children.Add(bor)
    End Sub

#End Region

    Private Sub TeBloEdit_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Because sender is typed as Object, opacity is resolved by late binding at runtime
        ' against whichever element raised the event.
        sender.opacity = 0.95
    End Sub

    Private Sub TeBloEdit_MouseLeave(sender As Object, e As MouseEventArgs)
        sender.opacity = 1
    End Sub

#Region "Select"

    ''' <summary>
    ''' Runs the per-employee aggregation for the active year and client and returns a reader on the
    ''' passed connection. Any exception is swallowed and the function returns Nothing, which the
    ''' caller treats as a load failure.
    ''' </summary>
    Private Async Function GetSQLString(SQLConn As SqlConnection) As Task(Of SqlDataReader)
        Try

            ' The daily values for days taken, hours done and hours taken off are summed across
            ' vw_TagesSalden rows. The carried-over, entitlement and paid columns are grouped on,
            ' so a person whose values differ in those columns gets more than one row. Rows are
            ' sorted by name, which sets the card order.
            Dim strSQL As String = "SELECT vw_Personaldaten.PersID, vw_Personaldaten.NameVorname, vw_TagesSalden.UVorjahr, Sum(vw_TagesSalden.UGenommen) AS UGenommen, vw_TagesSalden.UAnspruch, vw_TagesSalden.ÜVorjahr, Sum(vw_TagesSalden.ÜStdgemacht) AS ÜStdgemacht, Sum(vw_TagesSalden.ÜStdAbgefeiert) AS ÜStdAbgefeiert, vw_TagesSalden.ÜStdbezahlt
            FROM vw_TagesSalden INNER JOIN vw_Personaldaten ON (vw_TagesSalden.ClientID = vw_Personaldaten.ClientID) AND (vw_TagesSalden.Year = vw_Personaldaten.Year) AND (vw_TagesSalden.PersNr = vw_Personaldaten.PersNr)
            WHERE (((vw_TagesSalden.Year)=@Year) AND ((vw_TagesSalden.ClientID)=@ClientID))
            GROUP BY vw_Personaldaten.PersID, vw_Personaldaten.NameVorname, vw_TagesSalden.UVorjahr, vw_TagesSalden.UAnspruch, vw_TagesSalden.ÜVorjahr, vw_TagesSalden.ÜStdbezahlt
            ORDER BY vw_Personaldaten.NameVorname"


            ' Year and client come from the global lngActYear and lngActClientID as parameters
            ' rather than being spliced into the SQL text.
            Using command As SqlCommand = New SqlCommand(strSQL, SQLConn)
                command.Parameters.AddWithValue("@Year", lngActYear)
                command.Parameters.AddWithValue("@ClientID", lngActClientID)
                Return command.ExecuteReader
            End Using

        Catch ex As Exception
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Rebuilds the whole list: clears the existing cards, reads the data, creates cards for the
    ''' rows that pass the current filter, then toggles the hint panel.
    ''' </summary>
    Public Async Sub Load_UrlaubsUeberstundenDetails()
        SP_Main_Urlaub.Children.Clear()

        Using Conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using _SQLComm As SqlCommand = New SqlCommand(strSQL, Conn)

                ' The query runs through Task.Run so the UI thread is not held while it executes.
                ' Task.Run unwraps the returned task, so the awaited value is the reader itself or
                ' Nothing.
                Using SQLRead As SqlDataReader = Await Task.Run(Function() GetSQLString(Conn))

                    If Not IsNothing(SQLRead) Then
                        DT_UrlaubUeberstunden = New DataTable With {
                            .TableName = "DT_UrlaubUeberstunden"
                        }
                        ' Load reads the whole result, so the table is complete before the
                        ' connection is disposed at the end of the Using blocks.
                        DT_UrlaubUeberstunden.Load(SQLRead)

                    Else
                        ' A missing table makes the rendering step below skip entirely, leaving
                        ' the panel empty and the hint visibility unchanged.
                        DT_UrlaubUeberstunden = Nothing
                        MessageBox.Show("Die Urlaubs- und Überstundendaten konnten nicht geladen werden.")
                    End If

                End Using

            End Using
        End Using

        If Not IsNothing(DT_UrlaubUeberstunden) Then

            ' Column indexes follow the SELECT order: 0 PersID, 1 name, 2 vacation carried over, 3
            ' taken, 4 entitlement, 5 overtime carried over, 6 done, 7 taken off, 8 paid. The
            ' calls below pass 4 before 3 and 6 before 5 to match the parameter order of
            ' CreateBorder_UrlaubUeberstunden.
            For i = 0 To DT_UrlaubUeberstunden.Rows.Count - 1

                If lngSearchPersID <> Nothing Then
                    ' Values are compared after implicit conversion, and only the matching
                    ' person's card is built.
                    If DT_UrlaubUeberstunden.Rows(i)(0) = lngSearchPersID Then
                        CreateBorder_UrlaubUeberstunden(Nz(DT_UrlaubUeberstunden.Rows(i)(1), ""), Nz(DT_UrlaubUeberstunden.Rows(i)(2), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(4), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(3), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(6), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(5), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(7), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(8), 0))
                    End If
                Else

                    Select Case strActModul
                        Case "Personaldaten"
                            ' In the personnel module, only employees currently selected in the
                            ' main page's grid get a card. The first item of each selected row is
                            ' taken as the PersID.
                            Dim flexiauswahl = CType(DicMainPages(lngActDBObjectID).GetDGFlexi, DataGrid).SelectedItems

                            For j = 0 To flexiauswahl.Count - 1
                                If flexiauswahl(j).row.itemarray(0) = DT_UrlaubUeberstunden.Rows(i)(0) Then
                                    CreateBorder_UrlaubUeberstunden(Nz(DT_UrlaubUeberstunden.Rows(i)(1), ""), Nz(DT_UrlaubUeberstunden.Rows(i)(2), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(4), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(3), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(6), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(5), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(7), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(8), 0))
                                End If
                            Next

                        ' The start menu, like every other module, shows all employees returned by
                        ' the query.
                        Case "Startmenu"
                            CreateBorder_UrlaubUeberstunden(Nz(DT_UrlaubUeberstunden.Rows(i)(1), ""), Nz(DT_UrlaubUeberstunden.Rows(i)(2), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(4), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(3), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(6), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(5), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(7), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(8), 0))

                        Case Else
                            CreateBorder_UrlaubUeberstunden(Nz(DT_UrlaubUeberstunden.Rows(i)(1), ""), Nz(DT_UrlaubUeberstunden.Rows(i)(2), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(4), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(3), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(6), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(5), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(7), 0), Nz(DT_UrlaubUeberstunden.Rows(i)(8), 0))
                    End Select

                End If

            Next

            ' SP_Hinweis becomes visible when no row passed the filter, for example a search ID
            ' with no data in the active year or an empty grid selection.
            If SP_Main_Urlaub.Children.Count = 0 Then
                SP_Hinweis.Visibility = Visibility.Visible
            Else
                SP_Hinweis.Visibility = Visibility.Collapsed
            End If

        End If
    End Sub
End Class
