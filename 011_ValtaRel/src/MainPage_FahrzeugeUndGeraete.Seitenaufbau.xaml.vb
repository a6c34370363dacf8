' Loads and filters the detail tabs of the vehicle and equipment page. The code fills the year
' menus for the refuelling and repair lists, filters expander contents as search text is typed,
' counts view rows with zero or missing values, fills the combo boxes, and handles grid selection,
' new records and copies. Selecting a grid row loads the record's fields through SetFields and
' restarts TimerSetData; GoSetData stops that timer and queues every tab loader on the dispatcher.
' State is shared through MainPagePropertys (current and old IDs, the boolAllowChanges and boolNew
' flags) and through the global lngActYear and lngActClientID.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports ClosedXML.Excel
Imports cyneren.base

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' strTableIDField names the column read from the selected grid row into lngActID, and
    ''' lngAreaID is passed on to the media search and the favourite image lookup.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(18) With {.lngSourceID = 5, .lngAreaID = 2, .strTableIDField = "FUGID", .ObjPage = Me}


    ''' <summary>
    ''' Restarted on each handled grid selection through SetPagePrecedureTimer; GoSetData stops it
    ''' before it reloads the tabs.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    Dim strCheckBeforeSave As String = ""

    Private lstIsExpanded As New List(Of String)
    ''' <summary>
    ''' False only while SetFields loads a selected row in DGrid_Flexi_SelectionChanged, then set
    ''' back to True.
    ''' </summary>
    Dim boolAllowChangePreise As Boolean = True
    Dim txtExtern As New TextBox
    Dim txtDifferenz As New TextBox
    Dim strDeletedFZ As String = ""
    Public boolOpen As Boolean = False


    ''' <summary>
    ''' Builds the tooltip content in code. The text states depreciation as purchase price divided
    ''' by useful life, prorated by full month in the first and last year. The show delay is taken
    ''' from the page resource Main_ToolTipShowDelay.
    ''' </summary>
    Private Sub CreateToolTip_Abschreibung()
        Dim tsp_ttt As New StackPanel With {.Orientation = Orientation.Vertical, .HorizontalAlignment = HorizontalAlignment.Center}
        Dim tts_title As New TextBlock With {.Text = "Abschreibung", .FontWeight = FontWeights.Bold, .TextAlignment = TextAlignment.Center}
        Dim tts_describe1 As New TextBlock With {.Text = "Anschaffungspreis / Nutzungsdauer", .TextAlignment = TextAlignment.Center}
        Dim tts_describeMain As New TextBlock With {.Text = "Erläuterung", .FontWeight = FontWeights.Bold, .TextAlignment = TextAlignment.Center, .Margin = New Thickness(0, 5, 0, 0)}
        Dim tts_describe2 As New TextBlock With {.Text = "Im ersten und letzten Abschreibungsjahr wird jeweils ab/bis", .TextAlignment = TextAlignment.Center}
        Dim tts_describe3 As New TextBlock With {.Text = "zum vollen Monat des Beginn/Ende der Abschreibung anteilig berechnet.", .TextAlignment = TextAlignment.Center}
        tsp_ttt.Children.Add(tts_title)
        tsp_ttt.Children.Add(tts_describe1)
        tsp_ttt.Children.Add(tts_describeMain)
        tsp_ttt.Children.Add(tts_describe2)
        tsp_ttt.Children.Add(tts_describe3)
        SP_Abschreibung.SetValue(ToolTipService.InitialShowDelayProperty, Me.FindResource("Main_ToolTipShowDelay"))
        SP_Abschreibung.ToolTip = tsp_ttt
    End Sub


#Region "Years in Popup"
    ''' <summary>
    ''' Rebuilds the year menu from tblYear, newest first. Content and Tag are preset to lngActYear,
    ''' so the button shows the current year even when tblYear has no matching row; in that case no
    ''' item is checked.
    ''' </summary>
    Private Sub SetDDB_Year_Tankungen(ByVal SQLConn As SQLConnection)

        DDB_Jahre_Tankungen.Items.Clear()
        DDB_Jahre_Tankungen.Content = "Jahr: " & lngActYear
        DDB_Jahre_Tankungen.Tag = lngActYear

        strSQL = "SELECT * FROM tblYear ORDER BY [Year] DESC"
        Using SQLCmd_Years = New SqlCommand(strSQL, SQLConn)
            Using SQLreader_Years = SQLCmd_Years.ExecuteReader()
                Do While SQLreader_Years.Read
                    Dim MI_Year As New MenuItem With {.Header = SQLreader_Years("Year"), .Tag = SQLreader_Years("Year"), .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .IsChecked = False}

                    ' Only the row equal to lngActYear is checked, so at most one item starts
                    ' checked if tblYear holds each year once.
                    If Nz(SQLreader_Years("Year"), Nothing) = lngActYear Then
                        DDB_Jahre_Tankungen.Content = "Jahr: " & lngActYear
                        MI_Year.IsChecked = True
                    End If

                    ' Each item gets its own handler, and Items.Clear above discards the old items
                    ' before new ones are added.
                    AddHandler MI_Year.Click, AddressOf DDB_Years_Tankungen_Click
                    DDB_Jahre_Tankungen.Items.Add(MI_Year)
                Loop
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Unchecks every item, then checks only the clicked one, so exactly one stays checked. The
    ''' clicked item's Tag becomes the button's Tag and appears in the total cost label.
    ''' </summary>
    Private Sub DDB_Years_Tankungen_Click(sender As Object, e As RoutedEventArgs)
        For i = 0 To DDB_Jahre_Tankungen.Items.Count - 1
            Dim item As MenuItem = DDB_Jahre_Tankungen.Items.Item(i)
            DDB_Jahre_Tankungen.Items.Item(i).ischecked = False
        Next

        ' Split keeps the part before the first pipe; a plain year Tag contains no pipe, so the
        ' whole value is shown.
        DDB_Jahre_Tankungen.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "
        DDB_Jahre_Tankungen.Tag = sender.tag
        sender.ischecked = True

        TeBloGK_Tankungen.Text = "Gesamtkosten " & sender.tag & ":"

        ' Queued rather than called, so the click handler returns and the menu updates before the
        ' refuelling list reloads.
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetTankungen()
                                  End Sub)

    End Sub

    ''' <summary>
    ''' Same as the refuelling year menu, but for the repair list, with its own click handler.
    ''' </summary>
    Private Sub SetDDB_Year_Reparaturen(ByVal SQLConn As SQLConnection)

        DDB_Jahre_Reparaturen.Items.Clear()
        DDB_Jahre_Reparaturen.Content = "Jahr: " & lngActYear
        DDB_Jahre_Reparaturen.Tag = lngActYear

        strSQL = "SELECT * FROM tblYear ORDER BY [Year] DESC"
        Using SQLCmd_Years = New SqlCommand(strSQL, SQLConn)
            Using SQLreader_Years = SQLCmd_Years.ExecuteReader()
                Do While SQLreader_Years.Read
                    Dim MI_Year As New MenuItem With {.Header = SQLreader_Years("Year"), .Tag = SQLreader_Years("Year"), .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold, .IsChecked = False}

                    If Nz(SQLreader_Years("Year"), Nothing) = lngActYear Then
                        DDB_Jahre_Reparaturen.Content = "Jahr: " & lngActYear
                        MI_Year.IsChecked = True
                    End If

                    AddHandler MI_Year.Click, AddressOf DDB_Years_Reparaturen_Click
                    DDB_Jahre_Reparaturen.Items.Add(MI_Year)
                Loop
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors DDB_Years_Tankungen_Click for repairs: it updates TeBloGK and queues SetReparaturen.
    ''' </summary>
    Private Sub DDB_Years_Reparaturen_Click(sender As Object, e As RoutedEventArgs)
        For i = 0 To DDB_Jahre_Reparaturen.Items.Count - 1
            Dim item As MenuItem = DDB_Jahre_Reparaturen.Items.Item(i)
            DDB_Jahre_Reparaturen.Items.Item(i).ischecked = False
        Next

        DDB_Jahre_Reparaturen.Content = "Jahr: " & Split(sender.tag, "|")(0) & " "
        DDB_Jahre_Reparaturen.Tag = sender.tag
        sender.ischecked = True

        TeBloGK.Text = "Gesamtkosten " & sender.tag & ":"

        Me.Dispatcher.InvokeAsync(Sub()
                                      SetReparaturen()
                                  End Sub)

    End Sub

#End Region

#Region "Seaching"


    ''' <summary>
    ''' Only Expander children of SP_Ersatzteile are searched; the expanders themselves stay visible
    ''' even when all their items are hidden. The match is case-insensitive on title or subtitle.
    ''' InStr returns 1 for an empty search string, so clearing the box shows every item whose title
    ''' or subtitle is non-empty.
    ''' </summary>
    Private Sub Search_Ersatzteile_TextChanged(sender As Object, e As TextChangedEventArgs)

        If IsNothing(sender) Then Exit Sub

        For Each element In SP_Ersatzteile.Children

            If element.GetType.Name = "Expander" Then
                Dim ExpanderSP As StackPanel = DirectCast(element, Expander).Content
                For Each child As UC_ElementAssigned In ExpanderSP.Children
                    If InStr(child.UC_Title.ToLower, sender.Text.ToLower) > 0 Or InStr(child.UC_SubTitle.ToLower, sender.Text.ToLower) > 0 Then
                        child.Visibility = Visibility.Visible
                    Else
                        child.Visibility = Visibility.Collapsed
                    End If

                Next


            End If
        Next

    End Sub


    ''' <summary>
    ''' Each expander holds StackPanels whose first child is the repair control. Only that child is
    ''' collapsed, not its wrapping StackPanel. A match on date, description, repair text, cost or
    ''' quantity keeps it visible; for example, searching "12" keeps a row whose cost text contains
    ''' "12".
    ''' </summary>
    Private Sub Search_Reparaturen_TextChanged(sender As Object, e As TextChangedEventArgs)
        If IsNothing(sender) Then Exit Sub

        For Each element In SP_Reparaturen.Children

            If element.GetType.Name = "Expander" Then
                Dim ExpanderSP As StackPanel = DirectCast(element, Expander).Content
                For Each subSP As StackPanel In ExpanderSP.Children
                    Dim child As UC_FahrzeugeUndGeraete_Reparaturen = subSP.Children(0)
                    If InStr(child.UC_Datum.ToLower, sender.Text.ToLower) > 0 Or InStr(child.UC_Beschreibung.ToLower, sender.Text.ToLower) > 0 Or InStr(child.UC_Reparaturbeschreibung.ToLower, sender.Text.ToLower) > 0 Or InStr(child.UC_Kosten.ToLower, sender.Text.ToLower) > 0 Or InStr(child.UC_Menge.ToLower, sender.Text.ToLower) > 0 Then
                        child.Visibility = Visibility.Visible
                    Else
                        child.Visibility = Visibility.Collapsed
                    End If


                Next


            End If
        Next

    End Sub


#End Region

#Region "Anz 0er"
    ''' <summary>
    ''' Counts rows in the view for the current client and year where Preis is 0 or null, or Extern
    ''' is 0 or null. Each OR branch repeats the year and client filter. The function opens its own
    ''' connection, returns the single count row, and returns 0 only if the reader yields no row.
    ''' </summary>
    Private Function Anz0er() As Long
        Dim strSQL As String = "SELECT Count(vw_FahrzeugundGeräte.Kennzeichen) AS AnzahlvonKennzeichen
        FROM vw_FahrzeugundGeräte
        WHERE (((vw_FahrzeugundGeräte.Year)=@Year) AND ((vw_FahrzeugundGeräte.ClientID)=@ClientID) AND ((vw_FahrzeugundGeräte.Preis)=0)) OR (((vw_FahrzeugundGeräte.Year)=@Year) AND ((vw_FahrzeugundGeräte.ClientID)=@ClientID) AND ((vw_FahrzeugundGeräte.Preis) Is Null)) OR (((vw_FahrzeugundGeräte.Year)=@Year) AND ((vw_FahrzeugundGeräte.ClientID)=@ClientID) AND ((vw_FahrzeugundGeräte.Extern)=0)) OR (((vw_FahrzeugundGeräte.Year)=@Year) AND ((vw_FahrzeugundGeräte.ClientID)=@ClientID) AND ((vw_FahrzeugundGeräte.Extern) Is Null))"

        Using SQLconn_AnzNullerPreise As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLcmd_Anz0er As SqlCommand = New SqlCommand(strSQL, SQLconn_AnzNullerPreise)
                SQLcmd_Anz0er.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLcmd_Anz0er.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                Using SQLreader_Anz0er As SqlDataReader = SQLcmd_Anz0er.ExecuteReader()
                    Do While SQLreader_Anz0er.Read()
                        Return SQLreader_Anz0er("AnzahlvonKennzeichen")
                    Loop
                End Using
            End Using
        End Using
        Return 0
    End Function
#End Region


    Private Sub CheckFavImage()
        ' The identifier passed is the text of the first child inside UC_Kennzeichen, the same
        ' value GoSetData passes to the media search.
        UC_FavPic.SetImage(0, MainPagePropertys.lngAreaID, UC_Kennzeichen.Content.children(0).text, Nothing)
    End Sub

#Region "ComboBoxen"

    ''' <summary>
    ''' Every combo box is filtered to lngActClientID. The JAP display text joins the code and its
    ''' description, for example code A with description B shows as "A (B)". Cost centres are also
    ''' filtered by lngActYear.
    ''' </summary>
    Public Sub SetComboboxen(ByVal SQLConn As SQLConnection)
        Dim strSQL As String = ""

        'Set JAP-Combobox
        strSQL = "SELECT JAP, JAP + ' (' + JAPBeschreibung + ')' AS Beschr FROM tblJAP WHERE ClientID=" & lngActClientID & ""
        SetComboSource(UC_JAP.Content.children(0), strSQL, "Beschr|Text", "Beschr", "JAP", SQLConn)


        'Set Gerätegruppe-Combobox
        strSQL = "SELECT * FROM tblGerätegruppe WHERE ClientID=" & lngActClientID & " ORDER BY Gerätegruppe"
        SetComboSource(UC_GeräteGrID.Content.children(0), strSQL, "Gerätegruppe|Text", "Gerätegruppe", "GeräteGrID", SQLConn)

        'Set Betriebszweige-Combobox
        SetComboSource_Betriebszweige(UC_BetriebsID.Content.children(0), "NameVorname|Text", "NameVorname", "BetriebsID", lngActClientID, SQLConn)

        'Set VerwKostenstID-Combobox
        SetComboSource_Kostenstellen(UC_VerwKostenstID.Content.children(0), "KST|Text", "KST", "VerwKostenstID", lngActClientID, SQLConn, lngActYear)

    End Sub

#End Region

#Region "Pagesettings"

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CType(e.NewValue, Boolean) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Public Sub RefreshPage()
        ' boolAllowChanges is True only while the combo boxes are filled and is reset before the
        ' connection is disposed.
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            MainPagePropertys.boolAllowChanges = True
            SetComboboxen(SQLConn)
            MainPagePropertys.boolAllowChanges = False
        End Using
    End Sub

#End Region

#Region "Flexi"




    ''' <summary>
    ''' Runs only when lstCheckChanges is empty. btnNew_Click first switches the page to new-record
    ''' mode, then SetFields refills the fields from the record in lngActID, and boolCopy marks the
    ''' new record as a copy. The order matters: reversing it would let SetFields_ToNew clear the
    ''' copied values.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True): MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub


#Region "Neu erzeugen"

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' A collapsed New button blocks new-record mode, and because CopyFlexiRow calls this
        ' method, it blocks that path too.
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

#End Region

#End Region

#Region "DataGrid"

    ''' <summary>
    ''' boolAllowChanges stays True for the whole handler and ends False on every path. When
    ''' boolDontAllowSelectionChange is set, nothing loads and the timer is not restarted. With no
    ''' selected item, the fields stay unchanged, but the timer still restarts.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True
        If Not MainPagePropertys.boolDontAllowSelectionChange Then

            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' The new ID is copied to lngOldID, and the new identifier text to strOldID, so
                ' old and current values match right after a load.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                boolAllowChangePreise = False
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
                boolAllowChangePreise = True
                MainPagePropertys.strActID = UC_Kennzeichen.Content.children(0).text
                MainPagePropertys.strOldID = MainPagePropertys.strActID
            End If
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Clearing the parts search box fires its TextChanged filter, which shows every titled item
    ''' again. Each loader is queued separately with InvokeAsync at the same priority, so they run
    ''' in the order written after this handler returns, and the UI can process input between them.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        UC_Search_Ersatzteile.Content.children(0).text = ""

        Me.Dispatcher.InvokeAsync(Sub()
                                      UC_Media.SearchMedia(MainPagePropertys.lngAreaID, 0, UC_Kennzeichen.Content.children(0).text, TabControl_More, False, True, True)
                                  End Sub)

        Me.Dispatcher.InvokeAsync(Sub()
                                      SetPreisermittlung()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetReparaturen()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetPrueftermine()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetErsatzteile()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetAnbaugeraete()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetTankungen()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetAnalyse_Stunden()
                                  End Sub)


        Me.Dispatcher.InvokeAsync(Sub()
                                      SetAnalyse_Reparaturen()
                                  End Sub)

        Me.Dispatcher.InvokeAsync(Sub()
                                      SetAnalyse_Tankungen()
                                  End Sub)

        Me.Dispatcher.InvokeAsync(Sub()
                                      CheckFavImage()
                                  End Sub)

        Me.Dispatcher.InvokeAsync(Sub()
                                      CheckPreise()
                                  End Sub)

        ' Called directly, so it runs before any of the queued loaders above.
        GetPlausiPreise()

    End Sub

#End Region

End Class
