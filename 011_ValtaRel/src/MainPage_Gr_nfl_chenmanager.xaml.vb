' Shows the current client's green areas in a grid with a map and fills two detail tabs: target
' versus actual quantities, and inventory items with their care passes. Initialization sets up the
' shared page controls, caches each RNr with its geometry, and selects the first grid row, which
' raises the selection-change handler. That handler records the active ID, updates the map and
' hands TimerSetData to the shared timer helper. GoSetData stops the timer and queues both detail
' loaders. Each loader rebuilds its panel from the database and uses its own run counter, so only
' the newest run updates the tab header, the empty-state overlay and any error message.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class MainPage_Grünflächenmanager
    ''' <summary>
    ''' Page state shared with the common page helpers. Its strTableIDField names the column that
    ''' the selection handler reads the active ID from, and that the map uses when it is given the
    ''' grid.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(82) With {.lngSourceID = 24, .lngAreaID = 0, .strTableIDField = "RNr", .ObjPage = Me}
    ''' <summary>
    ''' Passed to PageLoadStartParameter and SetPagePrecedureTimer. GoSetData stops it if it is
    ''' still running.
    ''' </summary>
    Dim TimerSetData As New Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Keyed by RNr and holding the geometry column exactly as the reader returns it. It is filled
    ''' by LoadIDs during initialization and handed out by GetDicGrünflächen.
    ''' </summary>
    Public DicGrünflächenIDs As New Dictionary(Of Long, Object)
    ''' <summary>
    ''' Raised at the start of each SetBauobjekte call. A run that finds the value changed stops
    ''' touching the UI, so overlapping async loads cannot mix their items into one panel.
    ''' </summary>
    Private intBauobjekteRun As Integer = 0
    Private intFlächeninfoRun As Integer = 0

    ''' <summary>
    ''' Order matters. The page helpers must set up MainPagePropertys.DGFlexi before it is read, and
    ''' the geometry cache is filled before the first selection. Setting SelectedIndex to 0 raises
    ''' the selection handler. With no rows nothing is selected, so both overlays are shown here
    ''' because no loader will run.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Mod_PageSettings.PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, Nothing, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, Nothing, True)
        LoadIDs()
        If MainPagePropertys.DGFlexi.Items.Count > 0 Then
            MainPagePropertys.DGFlexi.SelectedIndex = 0
        Else
            UC_NoData.Visibility = Visibility.Visible
            UC_NoData_Flächeninfo.Visibility = Visibility.Visible
        End If
        ' Called with False only after the setup and the first selection have been made.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    Private Sub LoadIDs()
        ' MakeValid() is applied on the server, so the dictionary receives valid instances of the
        ' SQL Server spatial type. The query text goes through the module-level strSQL field.
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT vw_GruenflaechenManagement_Soll_Ist.RNr, vw_GruenflaechenManagement_Soll_Ist.NKGeography.MakeValid() AS NKGeography
        FROM vw_GruenflaechenManagement_Soll_Ist
        WHERE ClientID=@ClientID"

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, SQLConn)
                ' Restricts the cache to the current client.
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLDrR As SqlDataReader = SQLCmd.ExecuteReader
                    While SQLDrR.Read
                        ' Several rows for one RNr are possible; the last one read wins.
                        DicGrünflächenIDs(SQLDrR("RNr")) = SQLDrR("NKGeography")
                    End While
                End Using
            End Using
        End Using
    End Sub
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub
    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' e.NewValue is a boxed Boolean. Only the change to visible is handled, and becoming
        ' hidden does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' boolAllowChanges is True only while this handler runs and is reset to False at its end,
        ' whichever branch is taken.
        MainPagePropertys.boolAllowChanges = True
        ' Other code can set boolDontAllowSelectionChange to suppress handling. An empty selection
        ' is also ignored, so the previous IDs stay in place.
        If MainPagePropertys.boolDontAllowSelectionChange = False AndAlso IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
            MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
            MainPagePropertys.lngOldID = MainPagePropertys.lngActID
            ' The map redraw can be suppressed separately through boolDontMakeView, while the
            ' detail load is still scheduled.
            If UC_Map.boolDontMakeView = False Then
                UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
            End If
            ' The detail tabs are not loaded here. The timer is handed to the shared helper
            ' instead.
            SetPagePrecedureTimer(TimerSetData)
        End If
        Me.MainPagePropertys.boolAllowChanges = False
    End Sub
    ''' <summary>
    ''' Joins the first column (Kombo) of each row with line breaks. For example, rows "A" and "B"
    ''' give "A" newline "B", and no rows give an empty string. GROUP BY over all selected columns
    ''' removes duplicate rows. It opens its own connection and runs synchronously, once for each
    ''' inventory item.
    ''' </summary>
    Private Function SetPflegegänge(BestandsNr As Long) As String
        Dim strPflegegänge As String = ""

        Dim strSQL As String = "SELECT vw_Leistungsbereiche.Kombo, tblBestandsPflege.BestPflMenge, tblBestandsPflege.AnzDurchgang, tblBestandsPflege.GesamtMenge, tblLeistungPflegegang.Sorting, tblLeistungPflegegang.Description
        FROM (tblBestandsPflege INNER JOIN tblLeistungPflegegang ON tblBestandsPflege.LeistungPflegegangID = tblLeistungPflegegang.LeistungPflegegangID) INNER JOIN vw_Leistungsbereiche ON tblLeistungPflegegang.ProbNr = vw_Leistungsbereiche.ProbNr
        WHERE (((tblBestandsPflege.BestandsNr)=@BestandsNr))
        GROUP BY vw_Leistungsbereiche.Kombo, tblBestandsPflege.BestPflMenge, tblBestandsPflege.AnzDurchgang, tblBestandsPflege.GesamtMenge, tblLeistungPflegegang.Sorting, tblLeistungPflegegang.Description"

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.AddWithValue("@BestandsNr", BestandsNr)
                Using SQLDrR As SqlDataReader = SQLCmd.ExecuteReader
                    While SQLDrR.Read
                        ' The first value is taken without a separator, so the result never starts
                        ' with a line break.
                        If Len(strPflegegänge) > 0 Then
                            strPflegegänge = strPflegegänge & vbNewLine & SQLDrR.GetValue(0)
                        Else
                            strPflegegänge = SQLDrR.GetValue(0)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return strPflegegänge
    End Function
    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stopping the timer makes each arming lead to at most one load.
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        ' Both loaders are queued as separate dispatcher operations after the current one,
        ' Flächeninfo first. Their awaits then let the two interleave.
        Me.Dispatcher.InvokeAsync(Sub() SetFlächeninfo())
        Me.Dispatcher.InvokeAsync(Sub() SetBauobjekte())
    End Sub
    Private Async Sub SetBauobjekte()
        intBauobjekteRun += 1
        ' This run's own number. Each later check compares it against the field to detect a newer
        ' run.
        Dim intRun As Integer = intBauobjekteRun
        Dim exLoad As Exception = Nothing
        ' Cleared before the first await, so items from the previous selection disappear at once.
        SP_Bauobjekte.Children.Clear()

        ' If the lookup below returns no row, the area is skipped.
        Dim lngBestandID As Long = 1

        Try
            Using Conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    ' If more than 25 rows are selected, the loop leaves on its first pass. For
                    ' example, with 26 rows nothing is loaded and the tab shows "Bestände (0)".
                    If MainPagePropertys.DGFlexi.SelectedItems.Count > 25 Then
                        Exit For
                    End If
                    Dim boolBestandFound As Boolean = False
                    Dim strSQL = "SELECT NKAbschnittID FROM vw_GruenflaechenManagement_Soll_Ist
                    WHERE ClientID=@ClientID and rnr=@RNr"
                    Using Cmd As New SqlCommand(strSQL, Conn)
                        Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        ' The first column of the selected row's DataRowView is used as the RNr.
                        Cmd.Parameters.AddWithValue("@RNr", MainPagePropertys.DGFlexi.SelectedItems.Item(i).row.itemarray(0))
                        ' Each reader is disposed before the next command on the shared
                        ' connection. Without MARS, a SqlConnection allows only one open reader at
                        ' a time.
                        Using DrR As SqlDataReader = Await Cmd.ExecuteReaderAsync
                            While Await DrR.ReadAsync
                                ' If several rows match, the NKAbschnittID of the last one read is
                                ' used.
                                lngBestandID = DrR("NKAbschnittID")
                                boolBestandFound = True
                            End While
                        End Using
                    End Using
                    If Not boolBestandFound Then Continue For

                    strSQL = "SELECT tblBestand.Bauwerk, tblBestand.[Größe/Menge], tblBauwerke.Einheit, tblBestand.Bestandsnr
                    FROM [tbl NK Abschnitte] INNER JOIN tblBestand ON [tbl NK Abschnitte].ClientID = tblBestand.ClientID AND [tbl NK Abschnitte].Abschnitt = tblBestand.Abschnitt INNER JOIN tblBauwerke ON tblBestand.ClientID = tblBauwerke.ClientID AND tblBestand.Bauwerk = tblBauwerke.Bauwerk
                    WHERE ([tbl NK Abschnitte].ClientID = @ClientID) AND ([tbl NK Abschnitte].NKAbschnittID = @NKAbschnittID)"
                    Using Cmd As New SqlCommand(strSQL, Conn)
                        Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        Cmd.Parameters.AddWithValue("@NKAbschnittID", lngBestandID)
                        Using DrRBest As SqlDataReader = Await Cmd.ExecuteReaderAsync
                            While Await DrRBest.ReadAsync
                                ' A newer run has already cleared the panel and owns it. Returning
                                ' here leaves the header, the overlay and the messages to that
                                ' run.
                                If intRun <> intBauobjekteRun Then Return
                                ' The subtitle joins quantity and unit, and Nz turns a null unit
                                ' into 0. For example, 120 with a null unit reads "Größe/Menge:
                                ' 120 0". The edit tag carries the item's Bestandsnr.
                                Dim UC_Beständepflegegänge As New UC_BeständePflegegänge With {.UC_Title = DrRBest.GetValue(0), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_EditTag_Value = "97|Bestandsnr|" & DrRBest.GetValue(3) & "", .UC_SubTitle = "Größe/Menge: " & DrRBest.GetValue(1) & " " & Functions.Nz(DrRBest.GetValue(2), 0), .Margin = New Thickness(0, 0, 0, 5)}
                                UC_Beständepflegegänge.UC_Pflegegänge = Me.SetPflegegänge(DrRBest.GetValue(3))
                                SP_Bauobjekte.Children.Add(UC_Beständepflegegänge)
                            End While
                        End Using
                    End Using
                Next
            End Using
        Catch ex As Exception
            ' The exception is kept instead of handled here, so the message appears only after the
            ' header and overlay are updated, and only if this run is still current.
            exLoad = ex
        End Try

        If intRun <> intBauobjekteRun Then Return
        ' Drops any items added before the failure, so the header count becomes 0.
        If exLoad IsNot Nothing Then SP_Bauobjekte.Children.Clear()

        ' The count reflects the children actually added; after an error the list is cleared.
        DirectCast(mti_Bestand.Header, UC_TabItemHaeder).UC_Title = "Bestände (" & SP_Bauobjekte.Children.Count & ")"

        ' UC_NoData belongs to the Bestände tab. The Flächeninfo tab has its own overlay.
        If SP_Bauobjekte.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        ' The text of the caught exception is appended to the fixed message.
        If exLoad IsNot Nothing Then Await ShowMessageBox(CurrentWindow, "Bestände", "Die Bestände konnten nicht geladen werden." & vbNewLine & exLoad.Message, "Ok", "", "", "", 0)
    End Sub

    ''' <summary>
    ''' Follows the same run-counter and error pattern as SetBauobjekte, but here the panel is
    ''' cleared inside the Try. As there, loading happens only when at most 25 rows are selected.
    ''' </summary>
    Private Async Sub SetFlächeninfo()
        intFlächeninfoRun += 1
        Dim intRun As Integer = intFlächeninfoRun
        Dim exLoad As Exception = Nothing
        Try
            SP_Flächeninfo.Children.Clear()

            Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    If MainPagePropertys.DGFlexi.SelectedItems.Count > 25 Then
                        Exit For
                    End If
                    Dim strSQL = "SELECT Abschnitt,SollMenge,Menge,Bauwerk,Einheit,Tätigkeit,ProbNr,Sort  FROM vw_GruenflaechenManagement_Soll_Ist
		            WHERE RNr=@ID"
                    Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                        ' The first column of the selected row is used as the RNr for the query.
                        SQLCmd.Parameters.AddWithValue("@ID", MainPagePropertys.DGFlexi.SelectedItems.Item(i).row.itemarray(0))
                        Using SQLDrR = Await SQLCmd.ExecuteReaderAsync
                            While Await SQLDrR.ReadAsync
                                If intRun <> intFlächeninfoRun Then Return
                                ' A selected row whose key compares equal to "0" adds no cards,
                                ' although its query still runs.
                                If Not MainPagePropertys.DGFlexi.SelectedItems.Item(i).row.itemarray(0) = "0" Then
                                    ' These fields are converted directly. A DBNull value throws,
                                    ' and the Catch then empties the panel and reports the error.
                                    Dim strAbschnitt As String = SQLDrR("Abschnitt")
                                    Dim dblSollMenge As Double = SQLDrR("SollMenge")
                                    Dim dblMenge As Double = SQLDrR("Menge")
                                    ' VB rounds the Double to the nearest Long, with halves going
                                    ' to the even neighbour. For example, Ist 37 against Soll 80
                                    ' gives 46.25, shown as 46%. A SollMenge of 0 gives 0%.
                                    Dim lngMengeProzent As Long = If(dblSollMenge = 0, 0, dblMenge * 100 / dblSollMenge)

                                    ' One card per view row, titled with the Abschnitt and shown
                                    ' without a border.
                                    Dim UC_FlächeninfoObj As New UC_ElementAssigned With {.UC_Title = strAbschnitt, .Margin = New Thickness(0, 0, 0, 5), .UC_IsBorderVisibility = Visibility.Collapsed}
                                    Dim SP_FlächeninfoDetails As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(5, 0, 0, 5)}

                                    SP_FlächeninfoDetails.Children.Add(New TextBlock With {.Text = "Bauwerk: " & SQLDrR("Bauwerk"), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .Opacity = 0.8, .TextWrapping = TextWrapping.Wrap})
                                    SP_FlächeninfoDetails.Children.Add(New TextBlock With {.Text = "Menge (Soll): " & dblSollMenge & " " & SQLDrR("Einheit"), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .Opacity = 0.8})
                                    SP_FlächeninfoDetails.Children.Add(New TextBlock With {.Text = "Menge (Ist): " & dblMenge & " " & SQLDrR("Einheit"), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .Opacity = 0.8})
                                    ' The ProbNr is shown in parentheses after the activity. For
                                    ' example, activity X with ProbNr 12 reads "Tätigkeit: X
                                    ' (12)".
                                    SP_FlächeninfoDetails.Children.Add(New TextBlock With {.Text = "Tätigkeit: " & SQLDrR("Tätigkeit") & " (" & SQLDrR("ProbNr") & ")", .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .Opacity = 0.8, .TextWrapping = TextWrapping.Wrap})

                                    ' With Sort "0" neither the badge nor the gauge is built.
                                    ' SP_FlächeninfoDetails is still attached in that case.
                                    If SQLDrR("Sort") <> "0" Then
                                        Dim strBackground As Object
                                        Dim strBorderBrush As Object

                                        ' Only the first character of Sort picks the colours,
                                        ' while the badge below shows the whole Sort text.
                                        Select Case Left(SQLDrR("Sort"), 1)
                                            Case "1"
                                                strBackground = clsThememanager.Default_Green_Light1
                                                strBorderBrush = clsThememanager.Default_Green
                                            Case "2"
                                                strBackground = clsThememanager.Default_Yellow_Light
                                                strBorderBrush = clsThememanager.Default_Yellow_Dark2
                                            Case "3"
                                                strBackground = clsThememanager.Default_Red_Light1
                                                strBorderBrush = clsThememanager.Default_Red
                                        End Select

                                        Dim BorderDetails As New Border With {.Background = strBackground, .BorderThickness = New Thickness(1), .BorderBrush = strBorderBrush, .HorizontalAlignment = HorizontalAlignment.Left, .CornerRadius = New CornerRadius(2.5), .Margin = New Thickness(0, 5, 0, 0)}
                                        BorderDetails.Child = New TextBlock With {.Text = SQLDrR("Sort"), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = strBorderBrush, .Margin = New Thickness(10, 2.5, 10, 2.5)}
                                        SP_FlächeninfoDetails.Children.Add(BorderDetails)

                                        Dim SP_Gauge As New StackPanel With {.Orientation = Orientation.Vertical, .VerticalAlignment = VerticalAlignment.Center}

                                        ' The gauge runs from 0 to SollMenge and shows the raw
                                        ' Menge, coloured from red to green. Its vertical margins
                                        ' of -45 stop the 45-pixel gauge from making the card
                                        ' taller.
                                        Dim GaugeOne As New LiveCharts.Wpf.Gauge With {.From = 0, .To = dblSollMenge, .Value = dblMenge, .FromColor = clsThememanager.Color_Default_Red, .ToColor = clsThememanager.Color_Default_Green, .Uses360Mode = True, .Foreground = clsThememanager.Default_Transparent, .Height = 45, .Width = 45, .Margin = New Thickness(0, -45, 10, -45)}
                                        ' Shows the rounded percentage, which can go above 100.
                                        ' For example, Ist 90 against Soll 80 gives 112.5, shown
                                        ' as 112%.
                                        Dim GaugeOneText As New TextBlock With {.Text = lngMengeProzent & "%", .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.SemiBold, .FontSize = 11, .Opacity = 0.8, .TextAlignment = TextAlignment.Center, .VerticalAlignment = VerticalAlignment.Bottom, .Margin = New Thickness(0, 0, 10, -40)}
                                        SP_Gauge.Children.Add(GaugeOne)
                                        SP_Gauge.Children.Add(GaugeOneText)
                                        ' The gauge goes into the card's right-hand grid, and the
                                        ' detail lines go into its main grid.
                                        UC_FlächeninfoObj.GrObjects_Right.Children.Add(SP_Gauge)
                                    End If
                                    UC_FlächeninfoObj.GrObjects.Children.Add(SP_FlächeninfoDetails)

                                    SP_Flächeninfo.Children.Add(UC_FlächeninfoObj)
                                End If
                            End While
                        End Using
                    End Using
                Next
            End Using
        Catch ex As Exception
            exLoad = ex
        End Try

        ' As in SetBauobjekte, only the current run updates the tab and shows the error.
        If intRun <> intFlächeninfoRun Then Return
        If exLoad IsNot Nothing Then SP_Flächeninfo.Children.Clear()

        DirectCast(mti_Flächeninfo.Header, UC_TabItemHaeder).UC_Title = "Flächeninfo (" & SP_Flächeninfo.Children.Count & ")"

        If SP_Flächeninfo.Children.Count = 0 Then
            ' This overlay belongs to the Flächeninfo tab.
            UC_NoData_Flächeninfo.Visibility = Visibility.Visible
        Else
            UC_NoData_Flächeninfo.Visibility = Visibility.Collapsed
        End If
        If exLoad IsNot Nothing Then Await ShowMessageBox(CurrentWindow, "Flächeninfo", "Die Flächeninfo konnte nicht geladen werden." & vbNewLine & exLoad.Message, "Ok", "", "", "", 0)
    End Sub
    ''' <summary>
    ''' Accessors that give other code the page's flexi control, map, grid and geometry cache.
    ''' </summary>
    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function
    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    ''' <summary>
    ''' Returns the live dictionary that LoadIDs filled.
    ''' </summary>
    Public Function GetDicGrünflächen() As Dictionary(Of Long, Object)
        Return DicGrünflächenIDs
    End Function
    Public Sub RefreshPage()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for the page's lngDBObjectID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        Mod_Funktionen.SetDDB_OwnNotes(sender)
    End Sub
    Private Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' The flag is set before SetFields_ToNew is called.
        Me.MainPagePropertys.boolSaveAndNext = True
        SetFields_ToNew(Me, False, Nothing, Nothing, Nothing)
    End Sub
    Private Sub MI_EditBauobjekte_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(97, "")
    End Sub
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Only tells the user that this page has no settings.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
End Class
