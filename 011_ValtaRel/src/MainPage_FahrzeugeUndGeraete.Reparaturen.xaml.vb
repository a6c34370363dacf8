' Builds the repair view of a vehicle page and computes its depreciation figures. SetReparaturen
' reads two categories of gross repair cost for the selected plate, year and client, and groups
' consecutive rows into sheets by date and sheet number. It places one collapsible group per
' category into SP_Reparaturen, each with a header built by SetExpHeader. Exp_Expanded keeps
' lstIsExpanded in step with what the user collapses, and SetReparaturen reads that list to
' restore that state when it rebuilds. SetPreisermittlung combines the purchase fields with
' GetAbschreibung and GetRestwert to show depreciation, residual value and a percentage.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports cyneren.base
Imports cyneren.base.Functions
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Globalization

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

#Region "Reparaturen Handling"

    ''' <summary>
    ''' Setzt/Sammelt alle Reparaturen in der ReparaturGroup
    ''' Generiert dabei alle Blätter mit ihren Artikelpositionen
    ''' </summary>
    Private Sub SetReparaturen()

        ' Everything is rebuilt on each call, so earlier groups are removed first; the totals and
        ' counters below all start at zero.
        SP_Reparaturen.Children.Clear()

        ' lngNoOfLastRechNr and lngNoOfLastRechID hold the sheet number of the previous row in
        ' each query. lngCount counts sheets in the current group, and lngNoOfActualyRechNr adds
        ' those counts across both groups for the tab title.
        Dim lngNoOfLastRechNr As Long
        Dim lngNoOfLastRechID As Long
        Dim lngNoOfActualyRechNr As Long
        Dim lngCount As Long
        Dim Col As System.Drawing.Color
        ' HasRow decides at the end whether the no-data hint is shown; it turns True as soon as
        ' either query returns a row.
        Dim HasRow As Boolean = False

        Dim DblExpanderKosten As Double = 0
        Dim DblTotalKosten As Double = 0

        Dim strKennzeichen As String = UC_Kennzeichen.Content.children(0).text
        ' The year comes from the Tag of the year dropdown, not from lngActYear.
        Dim lngYear As Long = DDB_Jahre_Reparaturen.Tag

        Dim strSQL As String = "SELECT vw_FahrzeugreparaturenDetail.[Blatt Nr] AS BlattNr,
        vw_FahrzeugreparaturenDetail.Datum,
        vw_FahrzeugreparaturenDetail.Reparaturbeschreibung,
        vw_FahrzeugreparaturenDetail.Menge,
        vw_FahrzeugreparaturenDetail.Einheit,
        vw_FahrzeugreparaturenDetail.Beschreib,
        vw_FahrzeugreparaturenDetail.BruttoKosten,
        vw_FahrzeugreparaturenDetail.Kategorie
        ,vw_FahrzeugreparaturenDetail.Art AS Üschrift
        FROM dbo.vw_FahrzeugreparaturenDetail
        WHERE vw_FahrzeugreparaturenDetail.Kennzeichen = @Kennzeichen
        AND vw_FahrzeugreparaturenDetail.Year = @Year
        AND vw_FahrzeugreparaturenDetail.ClientID = @ClientID
        AND Art = 'Brutto-Kosten durch eigene Werkstatt'
        ORDER BY vw_FahrzeugreparaturenDetail.Art DESC, vw_FahrzeugreparaturenDetail.Datum DESC, vw_FahrzeugreparaturenDetail.Sort ASC"

        Dim strExpTitle As String = "Bruttokosten durch eigene Werkstatt"

        Dim lstExpanders As New List(Of Controls.Expander)

        ' Both queries run on this one connection, one after the other.
        Using SQLConn As System.Data.SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strSQL, SQLConn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@Year", lngYear)
                cmd.Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)

                ' This reader is closed when its Using block ends, before the second command
                ' executes; on a connection without multiple active result sets, a second open
                ' reader would fail.
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If reader.HasRows Then
                        HasRow = True

                        Dim StP As New StackPanel With {.Orientation = Controls.Orientation.Vertical}
                        ' Each group starts open and is tagged with its title, which is the key
                        ' kept in lstIsExpanded.
                        Dim Exp As New System.Windows.Controls.Expander With {.Padding = New Thickness(2.5, 0, 2.5, 0), .Tag = strExpTitle, .Content = StP, .IsExpanded = True}
                        Exp.Margin = New Thickness(0, 0, 0, 15)
                        Exp.Style = FindResource("StatusGroupExpander")
                        Exp.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                        AddHandler Exp.Expanded, AddressOf Exp_Expanded
                        AddHandler Exp.Collapsed, AddressOf Exp_Expanded
                        ' A title in lstIsExpanded means the user collapsed this group earlier, so
                        ' it is rebuilt collapsed. The handler attached above then finds the title
                        ' already listed and changes nothing.
                        If lstIsExpanded.Contains(strExpTitle) Then Exp.IsExpanded = False

                        Dim StPnlTemp As StackPanel = Nothing
                        Dim UC_RepNewTemp As UC_FahrzeugeUndGeraete_Reparaturen = Nothing
                        Dim strDatum As String = String.Empty
                        ' Rows arrive sorted by date descending and then by Sort, so the rows of
                        ' one sheet on one date are expected to sit next to each other.
                        While reader.Read

                            Dim strDat As String = reader.Item("Datum")
                            Dim lngBlattNr As Long = reader.Item("BlattNr")
                            ' A new sheet starts whenever the date text or the sheet number
                            ' differs from the previous row; the first row always starts one
                            ' because strDatum is empty. Example: rows (date A, 7), (date A, 7),
                            ' (date A, 8) give two sheets and lngCount 2.
                            If strDat <> strDatum OrElse lngBlattNr <> lngNoOfLastRechNr Then
                                ' A finished panel is added only when the next one begins, so the
                                ' last one needs the add after the loop.
                                If StPnlTemp IsNot Nothing Then StP.Children.Add(StPnlTemp)
                                StPnlTemp = New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(0, 0, 0, 5), .Background = Brushes.LightGray}
                                UC_RepNewTemp = New UC_FahrzeugeUndGeraete_Reparaturen With {.UC_Datum = strDat}
                                StPnlTemp.Children.Add(UC_RepNewTemp)
                                strDatum = strDat
                                lngNoOfLastRechNr = lngBlattNr
                                lngCount += 1
                            End If

                            ' Each row of a sheet is appended to the control's text fields, with a
                            ' line break between entries, so that quantity, description and cost
                            ' stay aligned row by row.
                            If UC_RepNewTemp IsNot Nothing Then
                                With UC_RepNewTemp
                                    ' Quantity is rounded to two places away from zero and
                                    ' formatted with the current culture. For example, 1.234 with
                                    ' unit "Std" becomes 1.23 Std, using the local decimal
                                    ' separator.
                                    .UC_Menge &= If(String.IsNullOrEmpty(UC_RepNewTemp.UC_Menge), "", vbCrLf) & Math.Round(CDbl(reader.Item("Menge")), 2, MidpointRounding.AwayFromZero).ToString("F2") & " " & reader.Item("Einheit")
                                    .UC_Beschreibung &= If(String.IsNullOrEmpty(UC_RepNewTemp.UC_Beschreibung), "", vbCrLf) & reader.Item("Beschreib")
                                    ' Only the first non-null repair description of a sheet is
                                    ' kept; later rows don't overwrite it.
                                    If Len(UC_RepNewTemp.UC_Reparaturbeschreibung) = 0 AndAlso IsDBNull(reader.Item("Reparaturbeschreibung")) = False Then UC_RepNewTemp.UC_Reparaturbeschreibung = reader.Item("Reparaturbeschreibung")
                                    ' A null cost shows as a zero amount in the current culture's
                                    ' currency format.
                                    .UC_Kosten &= If(String.IsNullOrEmpty(UC_RepNewTemp.UC_Kosten), "", vbCrLf) & Math.Round(If(IsDBNull(reader.Item("BruttoKosten")), 0, CDbl(reader.Item("BruttoKosten"))), 2, MidpointRounding.AwayFromZero).ToString("C2")
                                End With
                            End If

                            ' The group sum adds the unrounded costs, with null counted as 0;
                            ' rounding happens once, in the header.
                            DblExpanderKosten += If(IsDBNull(reader.Item("BruttoKosten")), 0, reader.Item("BruttoKosten"))
                        End While
                        ' Adds the last sheet, which the break test inside the loop never reaches.
                        If StPnlTemp IsNot Nothing Then StP.Children.Add(StPnlTemp)
                        ' The header shows the title with the sheet count and the rounded sum. For
                        ' example, 3 sheets totalling 1234.567 give "(3)" and 1.234,57 €.
                        Exp.Header = SetExpHeader(strExpTitle & " (" & lngCount & ")", Math.Round(CDbl(DblExpanderKosten), 2, MidpointRounding.AwayFromZero))
                        lstExpanders.Add(Exp)
                    Else
                        HasRow = False
                    End If
                End Using

                ' At this point lstExpanders holds at most the one group from the first query.
                For Each Exp In lstExpanders
                    SP_Reparaturen.Children.Add(Exp)
                Next
                ' Emptying the list keeps the first group from being added a second time by the
                ' loop that follows the second query.
                lstExpanders.Clear()

                ' The first group's sum and sheet count move into the totals, and the per-group
                ' values reset so the second group starts at zero.
                DblTotalKosten += DblExpanderKosten
                DblExpanderKosten = 0
                lngNoOfActualyRechNr += lngCount
                lngCount = 0

                strExpTitle = "Bruttokosten durch Fremdwerkstätten/Lieferanten"
                ' Same query shape for costs from external workshops and suppliers, except that
                ' quantity and unit come back as NULL.
                strSQL = "SELECT vw_FahrzeugreparaturenDetail.[Blatt Nr] AS RechnID,
                vw_FahrzeugreparaturenDetail.Datum,
                vw_FahrzeugreparaturenDetail.Reparaturbeschreibung,
                NULL AS Menge,
                NULL AS Einheit,
                vw_FahrzeugreparaturenDetail.Beschreib,
                vw_FahrzeugreparaturenDetail.BruttoKosten,
                vw_FahrzeugreparaturenDetail.Kategorie
                ,vw_FahrzeugreparaturenDetail.Art AS Üschrift
                FROM dbo.vw_FahrzeugreparaturenDetail
                WHERE vw_FahrzeugreparaturenDetail.Kennzeichen = @Kennzeichen
                AND vw_FahrzeugreparaturenDetail.Year = @Year
                AND vw_FahrzeugreparaturenDetail.ClientID = @ClientID
                AND Art = 'Brutto-Kosten durch Fremdwerkstätten/Lieferanten'
                ORDER BY vw_FahrzeugreparaturenDetail.Art DESC, vw_FahrzeugreparaturenDetail.Datum DESC, vw_FahrzeugreparaturenDetail.Sort ASC"

                Using cmdDL As New SqlCommand(strSQL, SQLConn)
                    cmdDL.Parameters.AddWithValue("@ClientID", lngActClientID)
                    cmdDL.Parameters.AddWithValue("@Year", lngYear)
                    cmdDL.Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)

                    Using readerDL As SqlClient.SqlDataReader = cmdDL.ExecuteReader
                        If readerDL.HasRows Then
                            HasRow = True

                            Dim StPFz As New StackPanel With {.Orientation = Orientation.Vertical}
                            Dim ExpDL As New System.Windows.Controls.Expander With {.Padding = New Thickness(2.5, 0, 2.5, 0), .Tag = strExpTitle, .Content = StPFz, .IsExpanded = True}
                            ExpDL.Margin = New Thickness(0, 0, 0, 15)
                            ExpDL.Style = FindResource("StatusGroupExpander")
                            ExpDL.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                            AddHandler ExpDL.Expanded, AddressOf Exp_Expanded
                            AddHandler ExpDL.Collapsed, AddressOf Exp_Expanded
                            If lstIsExpanded.Contains(strExpTitle) Then ExpDL.IsExpanded = False

                            Dim StPnlTemp As StackPanel = Nothing
                            Dim UC_RepNewTemp As UC_FahrzeugeUndGeraete_Reparaturen = Nothing
                            Dim strDatum As String = String.Empty
                            While readerDL.Read

                                Dim strDat As String = Nz(readerDL.Item("Datum"), Nothing)
                                ' RechnID is the same sheet-number column under another alias,
                                ' tracked in its own variable that starts at 0.
                                Dim lngRechID As Long = readerDL.Item("RechnID")
                                If strDat <> strDatum OrElse lngRechID <> lngNoOfLastRechID Then
                                    If StPnlTemp IsNot Nothing Then StPFz.Children.Add(StPnlTemp)
                                    StPnlTemp = New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(0, 0, 0, 5), .Background = Brushes.LightGray}
                                    UC_RepNewTemp = New UC_FahrzeugeUndGeraete_Reparaturen With {.UC_Datum = strDat}
                                    StPnlTemp.Children.Add(UC_RepNewTemp)
                                    strDatum = strDat
                                    lngNoOfLastRechID = lngRechID
                                    lngCount += 1
                                End If

                                ' When no sheet has been started, the row is not displayed, though
                                ' its cost below is still summed.
                                If UC_RepNewTemp IsNot Nothing Then
                                    With UC_RepNewTemp
                                        ' Unlike the first group, no quantity line is written,
                                        ' since this query returns none.
                                        .UC_Beschreibung &= If(String.IsNullOrEmpty(UC_RepNewTemp.UC_Beschreibung), "", vbCrLf) & readerDL.Item("Beschreib")
                                        If Len(UC_RepNewTemp.UC_Reparaturbeschreibung) = 0 AndAlso IsDBNull(readerDL.Item("Reparaturbeschreibung")) = False Then UC_RepNewTemp.UC_Reparaturbeschreibung = readerDL.Item("Reparaturbeschreibung")
                                        .UC_Kosten &= If(String.IsNullOrEmpty(UC_RepNewTemp.UC_Kosten), "", vbCrLf) & Math.Round(If(IsDBNull(readerDL.Item("BruttoKosten")), 0, CDbl(readerDL.Item("BruttoKosten"))), 2, MidpointRounding.AwayFromZero).ToString("C2")
                                    End With
                                End If

                                DblExpanderKosten += If(IsDBNull(readerDL.Item("BruttoKosten")), 0, readerDL.Item("BruttoKosten"))
                            End While
                            If StPnlTemp IsNot Nothing Then StPFz.Children.Add(StPnlTemp)
                            ExpDL.Header = SetExpHeader(strExpTitle & " (" & lngCount & ")", Math.Round(CDbl(DblExpanderKosten), 2, MidpointRounding.AwayFromZero))
                            lstExpanders.Add(ExpDL)
                        Else
                            If HasRow = False Then HasRow = False
                        End If
                    End Using
                End Using

                ' Adds the second group, if there is one, below the first.
                For Each Exp In lstExpanders
                    SP_Reparaturen.Children.Add(Exp)
                Next
            End Using

            'Setzt Bruttokosten
            DblTotalKosten += DblExpanderKosten
            ' The tab count covers the sheets of both groups.
            lngNoOfActualyRechNr += lngCount
            ' With no groups, the total is shown as fixed text. Otherwise the summed costs are
            ' rounded to two places and formatted with the current culture's number format plus a
            ' euro sign.
            If SP_Reparaturen.Children.Count = 0 Then
                Gesamtkosten.Text = "0,00 €"
            Else
                Gesamtkosten.Text = String.Format("{0:N}", Math.Round(DblTotalKosten, 2, MidpointRounding.AwayFromZero)) & " €"
            End If
        End Using

        ' The no-data hint is shown only when neither query returned a row.
        If HasRow Then
            UC_NoData_Reparaturen.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Reparaturen.Visibility = Visibility.Visible
        End If

        ' Example: 3 own-workshop sheets and 2 external sheets give "Reparaturen (5)".
        mti_Reparaturen.Header.UC_Title = "Reparaturen (" & lngNoOfActualyRechNr & ")"
    End Sub

    ''' <summary>
    ''' This runs on Expanded and Collapsed, after the Expander has toggled, so IsExpanded is the
    ''' new state. Adding the title when it reads False records a group the user has collapsed,
    ''' and removing it records one being reopened.
    ''' </summary>
    Private Sub Exp_Expanded(sender As Object, e As RoutedEventArgs)
        ' Both Expanded and Collapsed are routed here, so sender is the group expander the handler
        ' was attached to.
        Dim ThisExp As Controls.Expander = DirectCast(sender, Expander)
        If Not ThisExp.IsExpanded Then
            ' Tag holds the group title, which is what SetReparaturen looks up when it rebuilds;
            ' the Contains check keeps each title in the list only once.
            If lstIsExpanded.Contains(ThisExp.Tag) = False Then lstIsExpanded.Add(ThisExp.Tag)
        Else
            If lstIsExpanded.Contains(ThisExp.Tag) Then lstIsExpanded.Remove(ThisExp.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Adds one red entry to UCSP for each extra-cost row matching the current plate, year, client
    ''' and date Dat, and returns the sum of their material totals. It uses the caller's open
    ''' connection and leaves it open.
    ''' </summary>
    Private Function SetUCZusatzkosten(OldUC As UC_ElementAssigned, UCSP As StackPanel, Dat As Date, SQLConn As SqlConnection) As Double
        Dim DblZusatzkosten As Double = 0
        ' strSQL is not declared here, so this assignment writes to a variable outside the
        ' function.
        strSQL = "SELECT GesamtMaterial, Menge, Einheit, Material FROM vw_FahrzeugreparaturenZusatz 
        WHERE Kennzeichen=@Kennzeichen AND Year=@Year AND ClientID=@ClientID AND Datum=@Dat"

        Using cmd As New SqlCommand(strSQL, SQLConn)
            cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            ' The year here is lngActYear, not the year chosen in the repair dropdown.
            cmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
            cmd.Parameters.AddWithValue("@Kennzeichen", UC_Kennzeichen.Content.children(0).text)
            ' The date is sent as the string that FormatDateToSQLDate produces.
            cmd.Parameters.AddWithValue("@Dat", FormatDateToSQLDate(Dat))

            Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                While reader.Read

                    Dim UC_New As New UC_ElementAssigned With {
                        .UC_Title = "Zusatzkosten",
                        .UC_SubTitle = Nz(reader.Item("Menge"), "0") & " " & reader.Item("Einheit") & " | " & Nz(reader.Item("Material"), ""),
                        .UC_IsBorderVisibility = Visibility.Collapsed,
                        .UC_ElementBackground = clsThememanager.Default_Red,
                        .Margin = New Thickness(7.5, 0, 0, 0),
                        .UC_BorderThickness = New Thickness(0)
                    }
                    ' {0:N} formats a numeric total with the current culture's group and decimal
                    ' separators and two decimals.
                    UC_New.TeBloSubTitleRight.Text = String.Format("{0:N}", Nz(reader.Item("GesamtMaterial"), "0")) & " €"
                    UC_New.TeBloSubTitleRight.Foreground = clsThememanager.Default_Red
                    UC_New.TeBloSubTitleRight.Margin = New Thickness(0, 0, 10, 0)

                    ' This replaces the 7.5 left margin from the initializer, so the entry ends up
                    ' indented by 22.5.
                    UC_New.Margin = New Thickness(22.5, 0, 0, 0)
                    UCSP.Children.Add(UC_New)

                    ' Null totals count as 0, and the sum is not rounded here.
                    DblZusatzkosten += If(IsDBNull(reader.Item("GesamtMaterial")), 0, reader.Item("GesamtMaterial"))
                End While
            End Using
        End Using
        Return DblZusatzkosten
    End Function

    ''' <summary>
    ''' Builds an expander header: the title fills the stretching left column and is cut with an
    ''' ellipsis when space runs short, while the amount sits in a right column sized to its
    ''' content. The amount always uses German formatting whatever the current culture, so 1234.5
    ''' becomes 1.234,50 €.
    ''' </summary>
    Private Function SetExpHeader(Text As String, Kosten As Double) As Grid
        Dim Grd As New Grid()
        Dim ColF As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)}
        Dim ColR As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)}
        Grd.ColumnDefinitions.Add(ColF)
        Grd.ColumnDefinitions.Add(ColR)
        Dim Tb_Title As New TextBlock() With {.Text = Text, .TextTrimming = TextTrimming.CharacterEllipsis, .FontSize = 13}
        Dim Tb_Cost As New TextBlock() With {.Text = String.Format(New CultureInfo("de-DE"), "{0:N}", Kosten) & " €", .HorizontalAlignment = HorizontalAlignment.Right, .FontSize = 13, .Margin = New Thickness(0, 0, 2.5, 0)}
        Tb_Title.SetValue(Grid.ColumnProperty, 0)
        Tb_Cost.SetValue(Grid.ColumnProperty, 1)
        Grd.Children.Add(Tb_Title)
        Grd.Children.Add(Tb_Cost)
        Return Grd
    End Function

#End Region

#Region "Preisermittlung"

    ''' <summary>
    ''' Fills the depreciation, residual value and percentage fields from the purchase date, price
    ''' and service life on the page, together with the results of GetAbschreibung and GetRestwert.
    ''' </summary>
    Private Sub SetPreisermittlung()
        Dim SDate As String = Nz(UC_Anschaffungsdatum.Content.children(0).text, "")
        Dim SPreis As Double = Nz(UC_Anschaffungspreis.Content.children(0).text, 0)
        Dim SJahre As Double = Nz(UC_NutzungsdauerJahre.Content.children(0).text, 0)
        Dim Abschreibung As Double = GetAbschreibung(UC_Kennzeichen.Content.children(0).text)
        Dim Restwert As Double = GetRestwert(UC_Kennzeichen.Content.children(0).text)

        Dim strAbschreibung As String = String.Format("{0:n}", Abschreibung) & " €"
        Dim strRestwert As String = String.Format("{0:n}", Restwert) & " €"

        ' The percentage stays at 0 % when the date, price or service life is missing or zero.
        TeBloPercent.Text = "0 %"
        If Not (Len(SDate) = 0 Or SPreis = 0 Or SJahre = 0) Then

            ' When both lookups return zero, the full purchase price counts as residual value and
            ' is shown as 100 %.
            If Abschreibung = 0 And Restwert = 0 Then
                Restwert = SPreis
                strRestwert = String.Format("{0:n}", Restwert) & " €"
                TeBloPercent.Text = "100 %"
            Else

                Try
                    ' Residual value as a share of the price, rounded to a whole number by CLng,
                    ' which rounds halves to even. For example, 2500 of 10000 gives 25%, and 12.5
                    ' becomes 12. The price is non-zero here; a result CLng cannot convert lands
                    ' in the Catch and shows ? %.
                    Dim lngRestwertProzent As Long = CLng((Restwert * 100) / SPreis)
                    TeBloPercent.Text = lngRestwertProzent & "%"
                Catch ex As Exception
                    TeBloPercent.Text = "? %"
                End Try

                Dim strHinweis As String = "Das Gerät ist zu " & TeBloPercent.Text & " abgeschrieben"
            End If
        End If

        TeBloAbschreibung.Text = strAbschreibung
        TeBloRestwert.Text = strRestwert
        ' The hint field repeats the percentage text.
        TeBloHinweis.Text = TeBloPercent.Text
    End Sub

    ''' <summary>
    ''' Asks the database function getFzAbschreibung for the depreciation, passing price, service
    ''' life, purchase date and lngActYear, and returns the first column of the first row.
    ''' </summary>
    Private Function GetAbschreibung(Kennzeichen As String) As Double
        Dim DblAbschreibung As Double = 0
        If Not UC_Anschaffungsdatum.Content.children(0).text = "" Then
            ' The date text is parsed by CDate under the current culture and then sent as the
            ' string that FormatDateToSQLDate produces.
            Dim strDatum As String = FormatDateToSQLDate(CDate(UC_Anschaffungsdatum.Content.children(0).text))
            Dim DblPreis As Double = Nz(UC_Anschaffungspreis.Content.children(0).text, 0)
            Dim DblJahre As Double = Nz(UC_NutzungsdauerJahre.Content.children(0).text, 0)

            Using SQLConn As System.Data.SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlCommand("SELECT * FROM [dbo].[getFzAbschreibung] (@Preis, @Jahre, @Datum, @Year)", SQLConn)
                    cmd.Parameters.AddWithValue("@Preis", DblPreis)
                    cmd.Parameters.AddWithValue("@Jahre", DblJahre)
                    cmd.Parameters.AddWithValue("@Datum", strDatum)
                    cmd.Parameters.AddWithValue("@Year", lngActYear)

                    ' Loading into a DataTable lets the reader close before the value is read; an
                    ' empty result leaves the depreciation at 0.
                    Dim DT As New DataTable
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                        DT.Load(reader)
                    End Using

                    If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 Then
                        DblAbschreibung = DT.Rows(0).ItemArray(0)
                    End If
                End Using
            End Using
            ' Assigning to the function name sets the return value. When the purchase date is
            ' empty this line is skipped, and the Double default of 0 is returned.
            GetAbschreibung = DblAbschreibung
        End If
    End Function
#End Region

End Class
