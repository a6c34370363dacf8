' Drives the search, filter and refresh side of the cadastre page. Typed text in the search boxes
' restarts a shared DispatcherTimer, so the costly work runs only after typing pauses.
' ReloadKataster rebuilds the flexible grid and field panel for the selected object. The other
' routines read stored page settings, register keyboard shortcuts and query SQL Server for marker
' types, deleted-object counts and a single object's values. Several routines set shared flags
' such as boolAllowChanges or boolLockRefreshDG just around one call and reset them straight
' after, so the order of those steps matters.
Imports System.Data.SqlClient
Imports cyneren.base
Imports Esri.ArcGISRuntime.Data
Imports LiveCharts.Wpf
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports System.Net.Http

Partial Public Class MainPage_Kataster
    Inherits Page

    'Für den Delete Key, jede neue Eingabe verursacht einen neuen Start des Timers

    Public Sub SetPageSettings()
        ' Each setting is read from the stored string dictionary with CBool, so stored
        ' "True"/"False" become booleans. A missing key falls back to False.
        Dim DicSettings As Dictionary(Of String, String) = LoadPageSettings(strActKatastername)
        If DicSettings.ContainsKey("boolShowScrollViewerGroupBox") Then
            boolShowScrollViewerGroupBox = CBool(DicSettings.Item("boolShowScrollViewerGroupBox"))
        Else
            boolShowScrollViewerGroupBox = False
        End If
        If DicSettings.ContainsKey("boolShowOnlyActive") Then
            boolShowOnlyActive = CBool(DicSettings.Item("boolShowOnlyActive"))
        Else
            boolShowOnlyActive = False
        End If
        If DicSettings.ContainsKey("boolShowGroupBoxVertical") Then
            boolShowGroupBoxVertical = CBool(DicSettings.Item("boolShowGroupBoxVertical"))
        Else
            boolShowGroupBoxVertical = False
        End If
        If DicSettings.ContainsKey("boolSaveAuftragsKartenauschnitt") Then
            boolSaveAuftragsKartenauschnitt = CBool(DicSettings.Item("boolSaveAuftragsKartenauschnitt"))
        Else
            boolSaveAuftragsKartenauschnitt = False
        End If
        If DicSettings.ContainsKey("boolShowStation") Then
            boolShowStation = CBool(DicSettings.Item("boolShowStation"))
        Else
            boolShowStation = False
        End If
        If DicSettings.ContainsKey("boolShowVerwaltungspersonal") Then
            boolShowVerwaltungspersonal = CBool(DicSettings.Item("boolShowVerwaltungspersonal"))
        Else
            boolShowVerwaltungspersonal = False
        End If
    End Sub

    ''' <summary>
    ''' Chooses the column caption from the boolShowStation setting, so SetPageSettings has to run
    ''' first for the caption to match the stored choice.
    ''' </summary>
    Public Sub LoadKMStation()
        If boolShowStation = True Then
            UC_KM_Title.UC_Text = "Station"
        Else
            UC_KM_Title.UC_Text = "KM"
        End If
    End Sub

    ''' <summary>
    ''' When a timer tick raises this, stopping the sender makes the zoom run only once. The Stop
    ''' call is late-bound, so a sender without a Stop method fails at run time.
    ''' </summary>
    Public Sub LoadOLExtensions(sender As Object, e As EventArgs)
        If Not IsNothing(sender) Then sender.stop
        UC_Map.ZoomIntoView()
    End Sub

    ''' <summary>
    ''' Both bindings sit on the page's CommandBindings, so Ctrl+N and Ctrl+S only fire while focus
    ''' is inside this page.
    ''' </summary>
    Private Sub CreateShortCuts()
        'STRG + N ist die Tastenkombination für den Aufruf von New_Data
        Dim UserCommand_New As New RoutedCommand()
        UserCommand_New.InputGestures.Add(New KeyGesture(Key.N, ModifierKeys.Control))
        Me.CommandBindings.Add(New CommandBinding(UserCommand_New, New ExecutedRoutedEventHandler(AddressOf New_Data)))

        'STRG + S ist die Tastenkombination für den Aufruf von Save_Data
        Dim UserCommand_Save As New RoutedCommand()
        UserCommand_Save.InputGestures.Add(New KeyGesture(Key.S, ModifierKeys.Control))
        Me.CommandBindings.Add(New CommandBinding(UserCommand_Save, New ExecutedRoutedEventHandler(AddressOf Save_Data)))
    End Sub

    Public Sub New_Data(sender As Object, e As ExecutedRoutedEventArgs)
        ' The flag is set before the lock screen opens, so it is already True while
        ' SwitchLockScreen runs.
        MainPagePropertys.boolNew = True
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Neu.xaml", True)
    End Sub

    ''' <summary>
    ''' Returns the MarkerArt of the row selected in DGFlexi. If no row matches or any exception
    ''' occurs, the function ends without a Return and yields 0.
    ''' </summary>
    Private Function GetOldMarkerArt() As Long
        Try
            Dim strSQL As String = "SELECT MarkerArt FROM tblObject WHERE ObjectID=@ObjectID"
            Using Conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using Command_SQL As New SqlCommand(strSQL, Conn_SQL)
                    Command_SQL.Parameters.AddWithValue("@ObjectID", MainPagePropertys.DGFlexi.SelectedItem("ObjectID"))
                    Using Reader_SQL = Command_SQL.ExecuteReader
                        If Reader_SQL.Read Then
                            Return Reader_SQL("MarkerArt")
                        End If

                    End Using
                End Using
            End Using

        Catch ex As Exception

        End Try
    End Function

    Public Sub RefreshKontrollart(SQLConn As SqlConnection)
        SetValues.SetComboSource_Kataster_KontrollArten(cboKontrollart, "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, strActKatasterShortName, SQLConn)
    End Sub

    Public Sub RefreshObjectArt(SQLConn As SqlConnection)
        SetValues.SetComboSource_Kataster_ObjektArten(cboObjektart, "FieldValue|Text", "FieldValue", "FieldIdentity", lngActClientID, strActKatasterShortName, SQLConn)
    End Sub

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    Public Function GetUCAufträge() As UC_Aufträge
        Return UC_Aufträge
    End Function

    ''' <summary>
    ''' Debounce: every keystroke stops the previous timer and starts a fresh one-second timer.
    ''' ReloadKataster therefore runs only one second after the last keystroke, and only while MTC
    ''' shows tab index 1.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'DispatcherTimer() Setup
        If Not (TimerSearchFlexiFields Is Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If


        If MTC.SelectedIndex = 1 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With
                                {.Tag = sender,
                                 .Interval = New TimeSpan(0, 0, 1)}

            '### Hinzufügen des EventHandlers
            TimerSearchFlexiFields.Start()

            AddHandler TimerSearchFlexiFields.Tick, AddressOf ReloadKataster
        End If

    End Sub

    Private Sub TxtSearch_Kategorien_TextChanged(sender As Object, e As TextChangedEventArgs)
        'DispatcherTimer() Setup
        If Not (TimerSearchFlexiFields Is Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If
        ' The test is on TxtSearch_Kategorien. A zero interval makes the filter run
        ' on the next dispatcher pass; otherwise it waits 1 second after the last keystroke.
        If String.IsNullOrEmpty(TxtSearch_Kategorien.Text) Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With
                {.Tag = sender,
                 .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer() With
                {.Tag = sender,
                 .Interval = New TimeSpan(0, 0, 1)}
        End If



        '### Hinzufügen des EventHandlers
        TimerSearchFlexiFields.Start()

        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields_Kategorien

    End Sub

    ''' <summary>
    ''' Stops the shared timer first, so the filter runs once per pause in typing.
    ''' </summary>
    Private Sub SearchFields_Kategorien(sender As Object, e As EventArgs)
        If Not (TimerSearchFlexiFields Is Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If

        If Not IsNothing(TxtSearch) Then
            For i As Integer = 0 To SP_Kategorien.Children.Count - 1
                Dim UC_Kat As UC_ElementAssigned = SP_Kategorien.Children(i)
                Dim UC_KatTitle As CheckBox = UC_Kat.Content.child.children(0).children(1)
                ' Case-insensitive substring test against the checkbox Tag. For example, search
                ' "baum" with Tag "Baumkataster" gives InStr 1, so the item stays visible. An
                ' empty search text makes InStr return 1, so every item is shown.
                If InStr(UC_KatTitle.Tag.ToLower, TxtSearch_Kategorien.Text.ToLower) > 0 Then
                    UC_Kat.Visibility = Visibility.Visible
                Else
                    UC_Kat.Visibility = Visibility.Collapsed
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Walks the fixed nesting Border → GroupBox → WrapPanel → VirtualizingStackPanel → Label →
    ''' UC_TextblockTitle. Each field row whose title contains the search text is shown, and any
    ''' other row is collapsed. Elements of other types at any level are skipped silently.
    ''' </summary>
    Public Sub SetObjectVisibility(sender As Object, e As EventArgs)
        If Not IsNothing(sender) Then sender.stop()

        For Each element As Object In WP_KatasterFields.Children
            Select Case element.GetType.Name
                Case "Border"
                    Dim BD_Left As Border = element
                    If BD_Left.Child.GetType.Name = "GroupBox" Then
                        Dim GB As GroupBox = BD_Left.Child
                        Dim ObjectGB = GB.Content

                        Select Case ObjectGB.GetType.Name
                            Case "WrapPanel"
                                Dim sp1 As WrapPanel = ObjectGB
                                For Each elementStack As Object In sp1.Children
                                    Select Case elementStack.GetType.Name
                                        Case "VirtualizingStackPanel"
                                            Dim TBTitle As VirtualizingStackPanel = elementStack
                                            For Each elementTBTitle As Object In TBTitle.Children
                                                Select Case elementTBTitle.GetType.Name
                                                    Case "Label"
                                                        Dim LbTitle As UC_TextblockTitle = elementTBTitle.content
                                                        ' An empty TxtSearch makes InStr return 1, so all
                                                        ' field rows become visible again.
                                                        If InStr(LbTitle.UC_Text.ToLower, TxtSearch.Text.ToLower) > 0 Then
                                                            TBTitle.Visibility = Visibility.Visible
                                                        Else
                                                            TBTitle.Visibility = Visibility.Collapsed
                                                        End If
                                                End Select
                                            Next
                                    End Select
                                Next
                        End Select

                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Stops the timer so this tick handler runs once, then hands the search box and page to
    ''' MarkSearchFields for highlighting.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not (TimerSearchFlexiFields Is Nothing) Then
            TimerSearchFlexiFields.Stop()
        End If

        Call MarkSearchFields(TxtSearch, Me)
    End Sub

    ''' <summary>
    ''' The object-type dictionary is emptied and then refilled from the database. boolAllowChanges
    ''' is True only while the combo source is rebuilt and is reset to False straight after.
    ''' RefreshUCFlexi runs after the connection is disposed.
    ''' </summary>
    Public Sub RefreshExtern_Objektart()
        UC_Map.DicKatasterObjektArten.Clear()
        Using Conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            UC_Map.DicKatasterObjektArten = UC_Map.GetKatasterObjektArten(Conn_SQL)
            MainPagePropertys.boolAllowChanges = True
            RefreshObjectArt(Conn_SQL)
            MainPagePropertys.boolAllowChanges = False
        End Using
        RefreshUCFlexi(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same pattern as RefreshExtern_Objektart for control types: changes are allowed only during
    ''' the combo refresh, and the grid is refreshed afterwards.
    ''' </summary>
    Public Sub RefreshExtern_Kontrollart()
        MainPagePropertys.boolAllowChanges = True
        Using Conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            RefreshKontrollart(Conn_SQL)
        End Using
        MainPagePropertys.boolAllowChanges = False
        RefreshUCFlexi(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Full rebuild: the field panel and both field/value lists are cleared first. If they were not
    ''' cleared, LoadKatasterFields would append to stale entries.
    ''' </summary>
    Public Sub ReloadKataster(sender As Object, e As EventArgs)
        If Not IsNothing(sender) Then sender.stop()
        WP_KatasterFields.Children.Clear()
        lstKatasterFields.Clear()
        lstKatasterValues.Clear()

        Dim lngID As Long
        ' The selected ID is captured before BuildGrid replaces the grid. With no selection, 0 is
        ' used.
        If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = True Then
            lngID = 0
        Else
            lngID = MainPagePropertys.DGFlexi.SelectedItem("ObjectID")
        End If
        ' Grid refreshes are locked during the build unless deleted objects are shown. The lock is
        ' always released right after BuildGrid.
        If MainPagePropertys.boolShowDelete = True Then
            boolLockRefreshDG = False
        Else
            boolLockRefreshDG = True
        End If

        If boolDontAllowRebuild = False Then UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1, -1, 0, False)
        boolLockRefreshDG = False

        ' The grid and its DataTable are read back from UC_Flexi after the build, so later code
        ' works on the rebuilt instances.
        MainPagePropertys.DGFlexi = UC_Flexi.GetDGMain
        DTFlexi = UC_Flexi.GetDT

        If boolDontAllowRebuild = False Then
            If MainPagePropertys.boolShowDelete = True Then
                ' In deleted-objects mode the fields are loaded for ID 0 and not for the previous
                ' selection.
                LoadKatasterFields(0)
            Else
                LoadKatasterFields(lngID)
            End If
        End If

        ' If the shown generation is a number that differs from lngActGeneration, the page
        ' switches to the current one. Non-numeric text (for example empty) resets to generation
        ' 1.
        If IsNumeric(TeBloInfo_Generation.Text) Then
            If CLng(TeBloInfo_Generation.Text) <> lngActGeneration Then
                ChangeGeneration(lngActGeneration)
            End If
        Else
            ChangeGeneration(1)
        End If

    End Sub

    ''' <summary>
    ''' Counts rows with a nonzero deleteUserID in the per-client view. The view name is vw_Flexi +
    ''' short name + "_" + client ID, so for short name "BK" and client 3 it is vw_FlexiBK_3.
    ''' </summary>
    Public Function GetCount_DeletedObjects() As Long
        Dim strViewName As String = "vw_Flexi" & strActKatasterShortName & "_" & lngActClientID
        Dim strSQL As String = "SELECT Count(deleteUserID)
        FROM " & strViewName & "
        WHERE (deleteUserID <> 0)"
        Using Conn_SQL As SqlConnection = SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase,
               Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True, True, Nothing, -1)
            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Using Reader_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                    If Reader_SQL.HasRows = False Then
                        Return 0
                    End If

                    ' COUNT returns a single row, so the loop assigns once. The value from the
                    ' first column is converted to Long implicitly.
                    While Reader_SQL.Read
                        GetCount_DeletedObjects = Reader_SQL.GetValue(0)
                    End While
                End Using
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Stops TimerSetData so this tick handler acts once. The follow-up loads are queued on the
    ''' Dispatcher and run after the current UI work.
    ''' </summary>
    Private Sub GoSetData(sender As Object, e As EventArgs)

        If TimerSetData.IsEnabled = True Then TimerSetData.Stop()

        Dispatcher.InvokeAsync(Sub() CheckKatasterAufträge())

        ' In tablet mode with an empty TabControl_More, media and orders are shown inside MTC.
        ' Otherwise they go to TabControl_More.
        If boolTabletMode = True And TabControl_More.Items.Count = 0 Then
            Dispatcher.InvokeAsync(Sub() UC_Media.SearchMedia(0, lngActID, Nothing, MTC, False, True, True))
            Dispatcher.InvokeAsync(Sub() UC_Aufträge.SearchAuftraege(strActKatasterShortName, lngActID, MainPagePropertys.DGFlexi, Visibility.Visible, Visibility.Collapsed, MTC, False, True))

        Else
            Dispatcher.InvokeAsync(Sub() UC_Media.SearchMedia(0, lngActID, Nothing, TabControl_More, False, True, True))

            Dispatcher.InvokeAsync(Sub() UC_Aufträge.SearchAuftraege(strActKatasterShortName, lngActID, MainPagePropertys.DGFlexi, Visibility.Visible, Visibility.Collapsed, TabControl_More, False, True))
        End If

    End Sub
    ''' <summary>
    ''' Returns column name → value for one object in the current generation view, plus its
    ''' MarkerArt from tblObject. Null values become "". A closed connection is opened here and
    ''' disposed at the end. A connection that was already open is left to the caller.
    ''' </summary>
    Public Function DIC_GetSingleKatasterValues_ActGeneration(Katastername As String, ClientID As Long, ObjectID As Long, Conn_SQL As SqlConnection, Optional boolUseFilter As Boolean = True) As Dictionary(Of String, String)
        Dim boolConnOpen As Boolean = False
        If Not Conn_SQL.State.ToString = "Open" Then
            Try
                Conn_SQL.Open()
                boolConnOpen = True
            Catch
                ' If opening fails, the function exits and returns Nothing, not an empty
                ' dictionary.
                Exit Function
            End Try
        End If

        Dim DicValues As New Dictionary(Of String, String)
        Try
            ' TOP 1 limits the result to one row, so each column name is added once.
            Dim strSQL As String = "SELECT TOP 1 *
            FROM vw_Flexi" & Katastername & "_" & ClientID & " WHERE ObjectID=@ObjectID"

            Using Command_SQL As New SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@ObjectID", ObjectID)

                Using Reader_SQL As SqlDataReader = Command_SQL.ExecuteReader
                    While Reader_SQL.Read
                        For i As Integer = 0 To Reader_SQL.FieldCount - 1
                            DicValues.Add(Reader_SQL.GetName(i), Nz(Reader_SQL.GetValue(i), ""))
                        Next
                    End While
                End Using
            End Using
            ' The MarkerArt lookup has its own Try. If the view already has a MarkerArt column,
            ' Add throws on the duplicate key. That exception is swallowed here, and the
            ' dictionary from the view is still returned.
            Try
                strSQL = "SELECT MarkerArt FROM tblObject WHERE ObjectID=@ObjectID"
                Using Command_SQL As New SqlCommand(strSQL, Conn_SQL)
                    Command_SQL.Parameters.AddWithValue("@ObjectID", ObjectID)
                    Using Reader_SQL As SqlDataReader = Command_SQL.ExecuteReader
                        While Reader_SQL.Read
                            DicValues.Add(Reader_SQL.GetName(0), Nz(Reader_SQL.Item("MarkerArt"), ""))
                        End While
                    End Using
                End Using
            Catch ex As Exception

            End Try

            ' An exception in the view query skips this Return, so the function yields Nothing.
            ' The Finally block still disposes a connection this function opened.
            Return DicValues

        Catch ex As Exception

        Finally
            If boolConnOpen Then Conn_SQL.Dispose()
        End Try

    End Function

End Class
