' Lists the cost-center rows of tblVerwKostenstelle for the current client and year as
' UC_ElementAssigned tiles, filters them with a search box, and opens a form tab for new or edited
' entries. Loading is driven by the boolRefresh flag. Page_Initialized sets it, and becoming
' visible starts TimerSetData, whose tick stops the timer and dispatches LoadElements. ByteStatus
' records whether the form holds a new (1) or an existing (2) entry, and SetMTIs disables the
' sibling tabs while the form is open. Search is debounced by replacing TimerSearchFlexiFields on
' every keystroke.
Imports ValtaRel.clsThememanager
Imports Microsoft.Win32.SafeHandles
Imports Syncfusion.Windows.Controls
Imports System.Data.SqlClient
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports Esri.ArcGISRuntime.UI

Public Class SubPage_Kostenarten_Sachkonten
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Set to 1 by btnNew_Click and 2 by MI_Edit_Click; SaveData branches on it.
    ''' </summary>
    Dim ByteStatus As Byte = 0 '0=inaktiv, 1=new, 2=edit
    Private TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a fresh instance on each text change, so this first instance only serves the
    ''' initial Stop check.
    ''' </summary>
    Private TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Refresh request: LoadElements rebuilds only while this is set and clears it before loading.
    ''' </summary>
    Dim boolRefresh As Boolean
    ''' <summary>
    ''' Re-entry guard, needed because DoEvents inside the load loop can run handlers that call
    ''' LoadElements again.
    ''' </summary>
    Private boolLoading As Boolean
    ''' <summary>
    ''' Read from the DicSubPages entry for lngActDBObjectID while the page is constructed, so that
    ''' entry must already exist then.
    ''' </summary>
    Private MTI_Kostenstellen As MahApps.Metro.Controls.MetroTabItem = DicSubPages(lngActDBObjectID).getMTI_Kostenstellen
    Private MTI_Kostentraeger As MahApps.Metro.Controls.MetroTabItem = DicSubPages(lngActDBObjectID).getMTI_Kostentraeger
    Private MTI_Sachkonten As MahApps.Metro.Controls.MetroTabItem = DicSubPages(lngActDBObjectID).getMTI_Sachkonten

#Region "Timer section"
    ''' <summary>
    ''' Gehe zu Setdata
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        ' Stopping on the first tick makes the timer one-shot, so each time the page becomes
        ' visible it gives one load.
        If TimerSetData.IsEnabled = True Then
            TimerSetData.Stop()
        End If

        ' Queues LoadElements on the dispatcher instead of running it inside the Tick handler.
        Me.Dispatcher.InvokeAsync(Sub()
                                      LoadElements()
                                  End Sub)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' Only a change to visible restarts the timer; hiding the page does nothing.
        If CBool(e.NewValue) = True Then
            TimerSetData.Start()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Set handlers for some controls
    ''' </summary>
    Private Sub SetHandler()
        ' Assumes the search control's content is a panel whose first child is a TextBox; the
        ' member access is late-bound.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        'Neustart Timer
        AddHandler TimerSetData.Tick, AddressOf GoSetData
    End Sub

#Region "Data section"

    ''' <summary>
    ''' ElementAssigned für Daten aufbauen
    ''' </summary>
    Private Sub LoadElements()
        If boolLoading Then Exit Sub
        If boolRefresh Then
            boolRefresh = False 'Reset
            boolLoading = True
            Try
            ' Old tiles are removed first, so the count and the no-data state reflect only this
            ' query.
            Me.SP_Elements.Children.Clear()

            'Daten laden
            Dim strSQL As String = "SELECT *
        FROM tblVerwKostenstelle
        WHERE ClientID=@ClientID AND [Year]=@Year
        ORDER BY VerwKostenstCode"

            Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                    SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = DirectCast(lngActYear, Object)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = DirectCast(lngActClientID, Object)
                    Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                        Do While (SQLReader.Read)

                            'Build Element_Assigned
                            Dim strTitle As String = Nz(SQLReader("VerwKostenstBeschreib"), "?")
                            Dim strCode As String = Nz(SQLReader("VerwKostenstCode"), "?")
                            Dim dblBudget As Double = Nz(SQLReader("Budget"), 0)

                            'Budget 0 ->slategrey, sonst yellow
                            Dim SCBrushBGSide, SCBrushFGSide As SolidColorBrush
                            ' Budget 0 gives slate-gray side colors, any other value yellow; e.g.
                            ' 1234.4 shows as "1.234 €" under a German culture, since N0 rounds to
                            ' whole units with group separators.
                            If dblBudget = 0 Then
                                SCBrushBGSide = clsThememanager.Default_SlateGray_Light
                                SCBrushFGSide = clsThememanager.Default_SlateGray
                            Else
                                SCBrushBGSide = clsThememanager.Default_Yellow_Light
                                SCBrushFGSide = clsThememanager.Default_Yellow_Dark2
                            End If

                            'Tags: 0=ID, 1=CodeText, 2=Beschreibung, 3=Budget
                            Dim Tag As New List(Of String)
                            Tag.Add(SQLReader("VerwKostenstID"))
                            Tag.Add(strCode)
                            Tag.Add(strTitle)
                            Tag.Add(dblBudget)

                            Dim xUC_NewElementAssigned As New UC_ElementAssigned With {
                                .UC_Title = strTitle,
                                .UC_SubTitle = strCode,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_ShowMouseOverEffect = True,
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .UC_SubBorderRightText = dblBudget.ToString("N0") + " €",
                                .UC_SubBorderRightVisible = Visibility.Visible,
                                .UC_SubBorderRightBackcolor = SCBrushBGSide,
                                .UC_SubBorderRightForeground = SCBrushFGSide,
                                .UC_SubBorderRightWidth = 80,
                                .Tag = Tag}

                            ' The tile's drop-down items are cleared before the edit and delete
                            ' entries are added.
                            With DirectCast(xUC_NewElementAssigned.ObjDDB, ItemsControl)
                                .Items.Clear()

                                Dim xMIEdit As New MenuItem With {.Header = "Bearbeiten",
                                                          .Template = FindResource("Template_DDBMenuItem_Edit"),
                                                          .Tag = Tag}
                                .Items.Add(xMIEdit)
                                AddHandler xMIEdit.Click, AddressOf MI_Edit_Click
                                ' A mouse-up anywhere on the tile also opens the edit form; sender
                                ' is then the tile, whose Tag is the same list.
                                AddHandler xUC_NewElementAssigned.MouseUp, AddressOf MI_Edit_Click

                                Dim xMIDelete As New MenuItem With {.Header = "Löschen",
                                                          .Template = FindResource("Template_DDBMenuItem_Delete"),
                                                          .Tag = Tag}
                                .Items.Add(xMIDelete)
                                AddHandler xMIDelete.Click, AddressOf MI_Delete_Click

                            End With

                            SP_Elements.Children.Add(xUC_NewElementAssigned)
                            ' Pumps messages so tiles appear as they are added; this is what makes
                            ' re-entry possible.
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                    End Using
                End Using
            End Using

            'Wenn keine Daten
            If SP_Elements.Children.Count = 0 Then
                UC_NoData.Visibility = Visibility.Visible
            Else
                UC_NoData.Visibility = Visibility.Collapsed
            End If

            ' Counts every tile, including ones a search later collapses.
            TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
            Finally
                ' Runs even when the query throws, so a failed load does not block later loads;
                ' the exception still propagates.
                boolLoading = False
            End Try
            ' A refresh requested during this load, e.g. by a handler run via DoEvents, triggers
            ' one more pass.
            If boolRefresh Then LoadElements()
        End If
    End Sub

#End Region

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0      'Summary-Page
        SetHandler()
        ' The first load waits until the page becomes visible and the timer ticks.
        boolRefresh = True  'Allow first refresh
    End Sub


    ''' <summary>
    ''' Save
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub

    Private Async Sub SaveData()
        ' Only the code field is checked; the other fields may be empty.
        If String.IsNullOrEmpty(UC_Code.Content.children(0).Text) = True Then '1=Code, Rest egal
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "")
        Else
            Select Case ByteStatus
                Case 0 'Old editieren

                Case 1
                    Using SqlConnection1 As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

                        Try

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Fehler bei Create", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End Using
                Case Else
            End Select

            ' Whatever the status, the list is reloaded and the list tab and sibling tabs are
            ' restored.
            boolRefresh = True
            LoadElements()
            MATC.SelectedIndex = 0      'Inits Enable. im Tab
            SetMTIs(True)

        End If

    End Sub

    ''' <summary>
    ''' Neuen Eintrag erstellen > .New
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the form as a new entry before switching to it.
        ByteStatus = 1
        MATC.SelectedIndex = 1 'New-Page
        SetMTIs(False) 'MTIs disable

        'Alles leer
        UC_ID.Content.children(0).text = ""
        UC_Code.Content.children(0).text = ""
        UC_Beschreibung.Content.children(0).text = ""
        UC_Besonderheit.Content.children(0).text = ""
        UC_Budget.Content.children(0).text = ""
    End Sub



    ''' <summary>
    ''' Abbruch > Überschrift
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0      'Inits Enable. im Tab
        SetMTIs(True)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Tabs aktiv / inaktiv setzen
    ''' </summary>
    ''' <param name="Enable"></param>
    Private Sub SetMTIs(Enable As Boolean)
        ' Only these two tabs are toggled; MTI_Sachkonten keeps its state.
        MTI_Kostenstellen.IsEnabled = Enable
        MTI_Kostentraeger.IsEnabled = Enable

        Dim dbl As Double = 1.0
        ' Disabled tabs are dimmed to half opacity, enabled ones shown fully opaque.
        If Enable = False Then
            dbl = 0.5
        End If

        MTI_Kostenstellen.Opacity = dbl
        MTI_Kostentraeger.Opacity = dbl
    End Sub

    ''' <summary>
    ''' Record search
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Wenn ein Timer läuft = welter tippen
        If Not TimerSearchFlexiFields Is Nothing Then
            ' Stopping the pending timer means only the last keystroke within the interval
            ' triggers a search.
            TimerSearchFlexiFields.Stop()
        End If

        'Intervall:Wenn Leer oder Nothing sofort ausführen, sonst 1 sec warten
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        'Timer starten
        TimerSearchFlexiFields.Start()

        ' The handler is attached after Start, which still catches the first tick, as both run on
        ' the dispatcher thread.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping makes each debounce timer run the search only once.
        If Not TimerSearchFlexiFields Is Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    Private Sub Search()

        If Not (IsNothing(TxtSearch)) Then
            ' Each child is cast to UC_ElementAssigned; LoadElements adds only such tiles to
            ' SP_Elements.
            For Each Child As UC_ElementAssigned In SP_Elements.Children
                '**** In Titel od. SubTitel suchen
                If InStr(Child.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                            InStr(Child.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Child.Visibility = Visibility.Visible
                Else
                    Child.Visibility = Visibility.Collapsed
                End If
            Next
        End If

    End Sub

#Region "Page drop down buttons (DDB)"

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim Result As Boolean = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Benutzer löschen", "Möchten Sie diesen Benutzer wirklich löschen?", "Ja", "Nein")
        ' Only a "Ja" answer reloads the list.
        If Result = True Then

            boolRefresh = True
            LoadElements()
        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Marks the form as editing an existing row.
        ByteStatus = 2 'Edit
        MATC.SelectedIndex = 1    'New-Page
        SetMTIs(False)           'MTIs disable

        Using SQLConnection As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSQL As String = "SELECT *
            FROM tblVerwKostenstelle
            WHERE ClientID=@ClientID AND [Year]=@Year AND VerwKostenstID=@VerwKostenstID
            ORDER BY VerwKostenstCode"
            Using SQLCommand As New SqlCommand(strSQL, SQLConnection)
                SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = DirectCast(lngActYear, Object)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = DirectCast(lngActClientID, Object)
                ' Tag(0) is the row ID for both a menu item and a tile sender; AddWithValue sends
                ' it as the string stored in the Tag.
                SQLCommand.Parameters.AddWithValue("@VerwKostenstID", sender.tag(0))
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                    ' Each returned row overwrites the form fields, so with several rows the last
                    ' one wins.
                    Do While (SQLReader.Read)

                        UC_ID.Content.children(0).text = SQLReader("VerwKostenstID")
                        UC_Code.Content.children(0).text = Nz(SQLReader("VerwKostenstCode"))
                        UC_Beschreibung.Content.children(0).text = Nz(SQLReader("VerwKostenstBeschreib"))
                        ' Besonderheit is not filled here and keeps its previous text.
                        UC_Budget.Content.children(0).text = Nz(SQLReader("Budget"), 0)

                    Loop
                End Using
            End Using
        End Using
    End Sub
#End Region
End Class
