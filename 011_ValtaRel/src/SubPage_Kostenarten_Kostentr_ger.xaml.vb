' Lists the cost carriers of the current client and year from tblKostenträger as clickable
' elements, and lets the user open one in an edit tab, start a new entry, search the list and
' confirm deletes. Page_Initialized wires the search box and the data timer and sets boolRefresh.
' Each time the page becomes visible, TimerSetData fires GoSetData, which queues LoadElements on
' the dispatcher. LoadElements rebuilds SP_Elements only while boolRefresh is set, so showing the
' page again does not reload data by itself. Edit and new switch MATC to tab 1 and dim the sibling
' tabs through SetMTIs, while save and abort return to tab 0.
Imports System.Drawing
Imports MahApps.Metro.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports cyneren.base
Class SubPage_Kostenarten_Kostenträger
    ''' <summary>
    ''' Decides how SaveData treats the form: btnNew_Click sets 1, MI_Edit_Click sets 2, and nothing
    ''' here resets it to 0.
    ''' </summary>
    Private ByteStatus As Byte = 0 '0=select 1=new, 2=edit
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a new instance on every keystroke in TxtSearch_TextChanged, so this first
    ''' instance only matters as the one that gets stopped.
    ''' </summary>
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Its Tick is wired in SetHandler. No Interval is set, so DispatcherTimer's zero default makes
    ''' it tick on the next dispatcher pass after Start.
    ''' </summary>
    Dim TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Set wherever the list must be rebuilt. LoadElements consumes it, so a load without it set
    ''' does nothing.
    ''' </summary>
    Dim boolRefresh As Boolean
    ''' <summary>
    ''' Guards LoadElements against re-entry while DoEvents pumps messages during a load.
    ''' </summary>
    Private boolLoading As Boolean
    ''' <summary>
    ''' The tab items are looked up once, when the page is constructed, from the sub-page registered
    ''' under lngActDBObjectID. A later change of that ID does not affect this page.
    ''' </summary>
    Dim MTI_Kostenstellen As MetroTabItem = DicSubPages.Item(lngActDBObjectID).getMTI_Kostenstellen
    Dim MTI_Kostentraeger As MetroTabItem = DicSubPages.Item(lngActDBObjectID).getMTI_Kostentraeger
    Dim MTI_Sachkonten As MetroTabItem = DicSubPages.Item(lngActDBObjectID).getMTI_Sachkonten

#Region "Sub/Function: Startup, GoSetData"
    ''' <summary>
    ''' Stops the timer first so one visibility change yields one tick. The load is then queued
    ''' instead of run inside the tick.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled = True Then
            TimerSetData.Stop()
        End If
        Me.Dispatcher.InvokeAsync(Sub()
                                      LoadElements()
                                  End Sub)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only a change to visible starts the timer. Hiding the page leaves it alone.
        Dim blIsVisible As Boolean = e.NewValue
        If blIsVisible = True Then
            TimerSetData.Start()
        End If
    End Sub

    ''' <summary>
    ''' Must run before the page is first shown, otherwise TimerSetData would start without a Tick
    ''' handler. TxtSearch is assumed to be the first child of UC_Search's content.
    ''' </summary>
    Private Sub SetHandler()
        'neue TimerHandler definieren
        'searchbox
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
        AddHandler TimerSetData.Tick, AddressOf GoSetData
    End Sub

    ''' <summary>
    ''' Rebuilds SP_Elements from the database with one UC_ElementAssigned per row, ordered by name,
    ''' and updates the no-data hint and the count.
    ''' </summary>
    Private Sub LoadElements()
        'Kostenträger aus sql ziehen
        If boolLoading Then Exit Sub
        ' The flag is cleared before loading, so a request made during the load sets it again and
        ' is caught at the end.
        If boolRefresh = False Then
            Exit Sub
        Else
            boolRefresh = False
        End If
        boolLoading = True
        Try
        SP_Elements.Children.Clear()
        'sql-string
        Dim strSQL As String = "SELECT *
        FROM tblKostenträger
        WHERE ClientID=@ClientID AND [Year]=@Year
        ORDER BY Kostenträger"
        'connections
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlcmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                sqlcmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                sqlcmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using sqlcmdread = sqlcmd.ExecuteReader
                    While sqlcmdread.Read
                        ' The KtrID goes into a one-item list that the element and both of its
                        ' menu items share as Tag, and MI_Edit_Click reads index 0 of that list.
                        Dim strTitle As String = sqlcmdread.Item("Kostenträger")
                        Dim dblBudget As Double = Nz(sqlcmdread.Item("Budget"), 0)
                        Dim brushesSubBoarderRightBackcolor As SolidColorBrush
                        Dim brushesSubBoarderRightForeground As SolidColorBrush
                        ' A null budget becomes 0 through Nz, so rows without a budget get the
                        ' slate-gray badge and all others get the yellow badge.
                        If dblBudget = 0 Then
                            brushesSubBoarderRightBackcolor = clsThememanager.Default_SlateGray_Light
                            brushesSubBoarderRightForeground = clsThememanager.Default_SlateGray
                        Else
                            brushesSubBoarderRightBackcolor = clsThememanager.Default_Yellow_Light
                            brushesSubBoarderRightForeground = clsThememanager.Default_Yellow_Dark2
                        End If
                        Dim strSubTitle As String = Nz(sqlcmdread.Item("Kostenträgerdetail"), "?")
                        'tag
                        Dim lstTag As New List(Of String) From {sqlcmdread.Item("KtrID")}
                        'Element erstellen
                        Dim NewElement As UC_ElementAssigned = New UC_ElementAssigned With {
                            .UC_Title = strTitle,
                            .UC_SubTitle = strSubTitle,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_ShowMouseOverEffect = True,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_SubBorderRightText = dblBudget.ToString("N0") & " €",
                            .UC_SubBorderRightVisible = Visibility.Visible,
                            .UC_SubBorderRightBackcolor = brushesSubBoarderRightBackcolor,
                            .UC_SubBorderRightForeground = brushesSubBoarderRightForeground,
                            .UC_SubBorderRightWidth = 80,
                            .Tag = lstTag
                        }
                        ' Each element gets its own menu. Its items are cleared before the edit
                        ' and delete entries are added.
                        Dim SPDDB As ItemsControl = NewElement.ObjDDB
                        'DDBItem - Edit
                        SPDDB.Items.Clear()
                        Dim NewDDBMenuItemEdit As New MenuItem With {
                            .Header = "Bearbeiten",
                            .Template = Me.FindResource("Template_DDBMenuItem_Edit"),
                            .Tag = lstTag
                        }
                        SPDDB.Items.Add(NewDDBMenuItemEdit)
                        AddHandler NewDDBMenuItemEdit.Click, AddressOf MI_Edit_Click
                        ' A mouse-up anywhere on the element opens the edit form just as the
                        ' Bearbeiten entry does, with the element itself as sender.
                        AddHandler NewElement.MouseUp, AddressOf MI_Edit_Click
                        'DDBItem - Delete
                        Dim NewDDBMenuItemDelete As New MenuItem With {
                            .Header = "Löschen",
                            .Template = Me.FindResource("Template_DDBMenuItem_Delete"),
                            .Tag = lstTag
                        }
                        SPDDB.Items.Add(NewDDBMenuItemDelete)
                        AddHandler NewDDBMenuItemDelete.Click, AddressOf MI_Delete_Click
                        'Add Element
                        SP_Elements.Children.Add(NewElement)
                        ' Lets the UI draw each element as it is added. It also allows other
                        ' handlers to run in the middle of the load, which is what boolLoading
                        ' guards against.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End Using
            End Using
        End Using
        ' An empty result shows UC_NoData instead of the list.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        'refresh anzahl
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
        Finally
            ' Runs even if the query throws, so a failed load does not block all later loads.
            boolLoading = False
        End Try
        ' Catches a refresh that was requested while this load ran. The re-entrant call exited on
        ' boolLoading without clearing boolRefresh, so this runs one more load.
        If boolRefresh Then LoadElements()
    End Sub
#End Region

#Region "checkdata"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        'btn save
        SaveData()
    End Sub

    ''' <summary>
    ''' Prepares an empty form on tab 1 and sets status 1. Selected index -1 leaves the UC_PersID
    ''' list with no selection.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        'new data
        ByteStatus = 1
        MATC.SelectedIndex = 1
        SetMTIs(False)
        UC_ID.Content.children(0).text = ""
        UC_Kostenträger.Content.children(0).text = ""
        UC_Kostenträgerdetails.Content.children(0).text = ""
        UC_Budget.Content.children(0).text = ""
        UC_PersID.Content.children(0).selectedindex = -1

    End Sub

    ''' <summary>
    ''' Returns to the list tab and re-enables the sibling tabs. ByteStatus keeps its last value.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        'abort
        MATC.SelectedIndex = 0
        SetMTIs(True)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' Only the cost-centre and ledger-account tabs are toggled, so the cost-carrier tab stays
    ''' usable while a form is open. Disabled tabs are drawn at half opacity.
    ''' </summary>
    Private Sub SetMTIs(Enable As Boolean)
        MTI_Kostenstellen.IsEnabled = Enable
        MTI_Sachkonten.IsEnabled = Enable
        Dim dblOpacity As Double = 1
        If Not Enable Then dblOpacity = 0.5
        MTI_Kostenstellen.Opacity = dblOpacity
        MTI_Sachkonten.Opacity = dblOpacity
    End Sub

    ''' <summary>
    ''' Requires a cost-carrier name. A timeout of 0 passes, but any other value must be at least
    ''' 120: 60 is rejected, while 0 and 120 are accepted.
    ''' </summary>
    Private Async Sub SaveData()
        If String.IsNullOrEmpty(UC_Kostenträger.Content.children(0).Text) Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Es wurden nicht alle Pflichtfelder ausgefüllt.", "Ok", "", "", "", 0)
        ElseIf UC_Timeout.Content.children(0).value <> 0 AndAlso UC_Timeout.Content.children(0).value < 120 Then
            Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Der Timeout muss mindestens 120 Sekunden betragen.", "Ok", "", "", "", 0)
        Else
            Select Case ByteStatus
                Case 1
                    Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    End Using
                Case 2
            End Select
            ' After validation passes, the list is flagged for a rebuild and reloaded, then the
            ' view returns to tab 0.
            boolRefresh = True
            LoadElements()
            MATC.SelectedIndex = 0
            SetMTIs(True)
        End If
    End Sub
#End Region

#Region "Search"
    ''' <summary>
    ''' Debounces the search. Each keystroke stops the pending timer and starts a new one: 1 second
    ''' while text is present, 0 when the box was cleared, so clearing restores the list at once.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender}
            TimerSearchFlexiFields.Interval = New TimeSpan(0, 0, 0) 'searching timer if searchtext is empty = 0
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer With {.Tag = sender}
            TimerSearchFlexiFields.Interval = New TimeSpan(0, 0, 1) 'searching timer if searchtext has entries = 1 seconds
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    ''' <summary>
    ''' Stops the timer so the search runs once per debounce and not on every interval.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            'datavisibility laden
            For Each uc As UC_ElementAssigned In SP_Elements.Children
                ' The match is a case-insensitive substring test on title or subtitle. An empty
                ' search text makes InStr return 1, so every element becomes visible again. For
                ' example, "bau" matches a title of "Neubau".
                If InStr(uc.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(uc.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    uc.Visibility = Visibility.Visible
                Else
                    uc.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

#Region "DDBMenuitem"
    ''' <summary>
    ''' Asks for confirmation. On "Ja" it flags a refresh and rebuilds the list. On "Nein" nothing
    ''' changes.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim boolDelete As Boolean = Await ShowMessageBox(CurrentWindow, "Benutzer löschen", "Möchten Sie diesen Benutzer wirklich löschen?",
                                                         "Ja", "Nein", "", "", 0)
        If boolDelete = True Then
            boolRefresh = True
            LoadElements()
        End If
    End Sub

    ''' <summary>
    ''' Switches to edit mode on tab 1 and fills the form from the row whose KtrID is in the
    ''' sender's Tag list. The sender is either the menu item or the element itself.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ByteStatus = 2
        MATC.SelectedIndex = 1
        SetMTIs(False)
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "SELECT *
            FROM tblKostenträger
            WHERE ClientID=@ClientID AND [Year]=@Year AND KtrID=@KtrID
            ORDER BY Kostenträger"
            Using SQLCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@KtrID", DirectCast(DirectCast(sender, FrameworkElement).Tag, List(Of String))(0))
                Using SQLRead As SqlClient.SqlDataReader = SQLCmd.ExecuteReader
                    ' KtrID is filtered together with client and year, so normally one row fills
                    ' the fields. If no row matches, the fields keep whatever they held before.
                    While SQLRead.Read()
                        UC_ID.Content.children(0).text = SQLRead.Item("KtrID")
                        UC_Kostenträger.Content.children(0).text = SQLRead.Item("Kostenträger")
                        UC_Kostenträgerdetails.Content.children(0).text = Nz(SQLRead.Item("Kostenträgerdetail"), "")
                        ' A null budget shows as an empty text box, not as 0.
                        UC_Budget.Content.children(0).text = Nz(SQLRead.Item("Budget"), "")
                    End While
                End Using
            End Using
        End Using
    End Sub


#End Region

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Puts the view on the list tab, wires the handlers and sets boolRefresh, so the first time
    ''' the page becomes visible the list is loaded.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        'Reset Tabcontrol
        MATC.SelectedIndex = 0
        SetHandler()
        boolRefresh = True
    End Sub

End Class
