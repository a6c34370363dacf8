' Loads up to 50 inspection appointments with status 1 for the current client and year from the
' view vw_Prüftermine, and shows each as a clickable list entry with a warning icon. Loaded
' triggers a single load, guarded by boolDataLoaded. LoadAsync runs the query while a fixed delay
' passes, then rebuilds the panel and moves the scroll viewer depending on whether any rows came
' back. A double-click on an entry passes its ID through a one-shot DispatcherTimer to
' MakeFunction, and the button removes the widget.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Syncfusion.Data.Extensions


Public Class Widget_Prüftermine
    ''' <summary>
    ''' One row of the query, with every text column converted through Nz.
    ''' </summary>
    Private Class PrüfterminItem
        Public Property PrüfterminID As Long
        Public Property Prüfart As String
        Public Property Kennzeichen As String
        Public Property Warnung As String
        Public Property Monat As String
        Public Property PrüfJahr As String
    End Class

    Private Const lngWidgetID As Long = 15
    ''' <summary>
    ''' Used both as the SQL TOP limit and as the threshold for the "more rows" indicator, so the
    ''' two stay in step.
    ''' </summary>
    Private Const MaxRows As Integer = 50
    ''' <summary>
    ''' Delay awaited alongside the query, so the list never appears sooner than this after a load
    ''' starts.
    ''' </summary>
    Private Const PortalAnimationWaitMilliseconds As Integer = 420
    Private Const WarningIcon As String = "/ValtaRel;component/Medien/Icons/warning_red_24px.png"
    Private Const DefaultIcon As String = "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png"
    ''' <summary>
    ''' Set before loading begins, so a failed load is not retried when Loaded fires again.
    ''' </summary>
    Private boolDataLoaded As Boolean

    ''' <summary>
    ''' Opens its own connection with the session's server and credentials, and returns the rows in
    ''' the order of PrüfMon; a null PrüfterminID becomes 0.
    ''' </summary>
    Private Async Function LoadDataAsync() As Task(Of List(Of PrüfterminItem))
        Dim items As New List(Of PrüfterminItem)()
        Dim Kunde As Long = lngActClientID
        Dim Year As Integer = CInt(lngActYear)

        Using cn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            Await cn.OpenAsync()
            ' TOP (@MaxRows) caps the result, so a count equal to MaxRows may mean more rows
            ' exist.
            Using cmd As New SqlCommand("SELECT TOP (@MaxRows) PrüfterminID, Prüfart, Kennzeichen, Warnung, Monat, PrüfJahr
        FROM vw_Prüftermine
        WHERE ClientID = @ClientID AND PrüfStatusID = 1 AND PrüfJahr=@Year
        ORDER BY PrüfMon", cn)

                cmd.Parameters.Add("@MaxRows", SqlDbType.Int).Value = MaxRows
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = Kunde
                cmd.Parameters.Add("@Year", SqlDbType.Int).Value = Year

                Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
                    ' Ordinals are looked up once, before the loop, rather than by name on every
                    ' row.
                    Dim idxID As Integer = reader.GetOrdinal("PrüfterminID")
                    Dim idxArt As Integer = reader.GetOrdinal("Prüfart")
                    Dim idxKennzeichen As Integer = reader.GetOrdinal("Kennzeichen")
                    Dim idxWarnung As Integer = reader.GetOrdinal("Warnung")
                    Dim idxMonat As Integer = reader.GetOrdinal("Monat")
                    Dim idxPrüfJahr As Integer = reader.GetOrdinal("PrüfJahr")


                    While Await reader.ReadAsync()
                        items.Add(New PrüfterminItem With {
                                .PrüfterminID = If(reader.IsDBNull(idxID), 0L, CLng(reader(idxID))),
                                .Prüfart = cyneren.base.Functions.Nz(reader(idxArt), Nothing),
                                .Kennzeichen = cyneren.base.Functions.Nz(reader(idxKennzeichen), Nothing),
                                .Warnung = cyneren.base.Functions.Nz(reader(idxWarnung), Nothing),
                                .Monat = cyneren.base.Functions.Nz(reader(idxMonat), Nothing),
                                .PrüfJahr = cyneren.base.Functions.Nz(reader(idxPrüfJahr), Nothing)
                            })
                    End While
                End Using
            End Using
        End Using

        Return items
    End Function

    Private Async Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' WPF can raise Loaded more than once, for example when the element is re-added to the
        ' tree; this guard keeps the data from loading twice.
        If boolDataLoaded Then Exit Sub
        boolDataLoaded = True
        lblLoading.Visibility = Visibility.Visible
        Await LoadAsync()
    End Sub

    Private Async Function LoadAsync() As Task
        Try
            SP_Prüftermine.Children.Clear()
            lblLoading.Visibility = Visibility.Visible
            ' The query is started before the delay and awaited after it, so the wait is the
            ' longer of the two rather than their sum.
            Dim taskLoad As Task(Of List(Of PrüfterminItem)) = LoadDataAsync()
            Await Task.Delay(PortalAnimationWaitMilliseconds)
            Dim warnungen = Await taskLoad
            Dim iCount = warnungen.Count
            ' With exactly 50 rows returned, the indicator shows even if no further rows exist.
            TeBloTOP.Visibility = If(iCount >= MaxRows, Visibility.Visible, Visibility.Collapsed)

            For Each x In warnungen
                Dim strOutput As String = x.Prüfart & " | " & x.Kennzeichen
                strOutput = strOutput & " (" & x.Monat & " " & x.PrüfJahr & ")"

                Dim g As New UC_ElementAssigned() With {
                    .UC_Title = strOutput,
                    .ToolTip = strOutput,
                    .UC_SubTitle = "",
                    .UC_IsBorderVisibility = Visibility.Collapsed,
                    .UC_IsImageVisibility = Visibility.Visible,
                    .UC_ImageHeight = 15,
                    .Margin = New Thickness(-5, 0, -5, 0),
                    .UC_ShowMouseOverEffect = True,
                    .UC_BorderThickness = New Thickness(0),
                    .Tag = x.PrüfterminID
                }
                ' Len of Nothing is 0, so a missing warning falls back to the default yellow icon.
                g.UC_ImageSource = If(Len(x.Warnung) > 0, WarningIcon, DefaultIcon)
                AddHandler g.MouseDoubleClick, AddressOf OpenPrüfung
                SP_Prüftermine.Children.Add(g)
            Next

            TeBloTitle.Text = "Prüftermine im aktuellen Jahr (" & iCount & ")"

            ' With no rows, the scroll viewer spans both grid rows and is centred, so the
            ' placeholder sits in the middle; otherwise it moves back to row 1 below the header.
            If iCount = 0 Then
                Dim TB As New TextBlock() With {
                    .Text = "Keine Daten gefunden",
                    .Foreground = clsThememanager.Default_SlateGray,
                    .FontSize = 13,
                    .TextAlignment = TextAlignment.Center,
                    .FontWeight = FontWeights.SemiBold
                }
                SV_Prüftermine.VerticalAlignment = VerticalAlignment.Center
                SV_Prüftermine.SetValue(Grid.RowProperty, 0)
                SV_Prüftermine.SetValue(Grid.RowSpanProperty, 2)
                SP_Prüftermine.Children.Add(TB)
            Else
                SV_Prüftermine.VerticalAlignment = VerticalAlignment.Top
                SV_Prüftermine.SetValue(Grid.RowProperty, 1)
                SV_Prüftermine.SetValue(Grid.RowSpanProperty, 1)
            End If


        Catch ex As Exception
            ' Any failure, including a failed connection, is only shown in a message box, and the
            ' panel stays as far as it was built.
            MsgBox(ex.Message)
        Finally
            ' Runs on success and on failure, so the loading label never stays visible.
            lblLoading.Visibility = Visibility.Collapsed
        End Try
    End Function


    Public Sub OpenPrüfung(sender As Object, e As MouseButtonEventArgs)
        ' The entry's ID travels in the timer's Tag, and the open runs on a later dispatcher tick,
        ' after the double-click handling has returned.
        Dim dispatcherTimer As New System.Windows.Threading.DispatcherTimer With {.Tag = sender.Tag, .Interval = New TimeSpan(0, 0, 0, 0, 1)}
        AddHandler dispatcherTimer.Tick, AddressOf StartOpen
        dispatcherTimer.Start()
    End Sub

    Private Sub StartOpen(sender As Object, e As EventArgs)
        Dim dispatcherTimer As System.Windows.Threading.DispatcherTimer = CType(sender, System.Windows.Threading.DispatcherTimer)
        ' Stopping the timer and removing the handler makes each timer fire exactly once.
        dispatcherTimer.Stop()
        RemoveHandler dispatcherTimer.Tick, AddressOf StartOpen

        MakeFunction(132, CType(dispatcherTimer.Tag, String))
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Uses the widget's fixed ID 15 to remove this widget.
        DeleteWidget(lngWidgetID)
    End Sub
End Class
