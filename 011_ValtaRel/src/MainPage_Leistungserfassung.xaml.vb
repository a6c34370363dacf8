' Lists and edits the day sheets stored in [tbl Nachkalkulation], each keyed by [Blatt Nr], with a
' grid for choosing a sheet and detail panels for its personnel, vehicles, external equipment,
' material, total cost and the responsible person's day overview. Picking a grid row loads the
' sheet's fields into lngActID and restarts TimerSetData. GoSetData queues the loaders that
' rebuild the panels from the database for that ID. New, copy, abort, save and save-and-next all
' share the flags and the changed-control list held in MainPagePropertys. Saving runs through
' SaveWithoutLockScreen, which leaves its outcome in strCheckBeforeSave for btnSaveAndNext_Click
' to read. When the page is opened with a non-numeric argument, that argument is treated as a
' licence plate and resolved to a start ID before the first load.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base

Public Class MainPage_Leistungserfassung

    ''' <summary>
    ''' Shared page state. The selection handler, the loaders, delete, abort and save all read and
    ''' write lngActID, lngOldID, boolNew, boolCopy, boolSaveAndNext and lstCheckChanges here.
    ''' strTableIDField names both the grid column that holds a sheet's ID and the key column in
    ''' strSaveTablename. lngAreaID is what GoSetData passes to the media search.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(10) With {
        .lngSourceID = 7,
        .lngAreaID = 0,
        .strTableIDField = "Blatt Nr",
        .ObjPage = Me
        }

    ''' <summary>
    ''' SaveData writes to this table and the selection handler loads fields from it. The loaders
    ''' and DeleteFlexiRow write the same table name directly into their SQL, so renaming it means
    ''' changing those strings too.
    ''' </summary>
    Dim strSaveTablename As String = "tbl Nachkalkulation"
    ''' <summary>
    ''' Handed to the page-load helper and restarted by SetPagePrecedureTimer on every selection
    ''' change. GoSetData, whose signature fits a Tick handler, first stops it if it is running.
    ''' </summary>
    Dim TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Holds the outcome of the last save: the validation text when CheckBeforeSave objects,
    ''' "save_abort" when SaveData returns no ID, and empty only after a save that succeeded.
    ''' btnSaveAndNext_Click reads it after awaiting the save to decide whether to clear the page
    ''' for the next entry.
    ''' </summary>
    Dim strCheckBeforeSave As String = ""

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'THREAD=======================================================================================
        ExecStartUpProcedures() 'HIER NUR SEHR WENIG!!!
        ' Stays 0 when there are no open arguments, when the argument is numeric (it is not parsed
        ' here), or when no vehicle row matches.
        Dim lngID As Long
        If Len(strActOpenArgs) > 0 Then
            ' Only a non-numeric argument is looked up as a licence plate.
            If IsNumeric(strActOpenArgs) = False Then
                Dim strSQL As String
                strSQL =
                    "SELECT FUGID 
                FROM tblFahrzeugeundGeräte
                WHERE Kennzeichen=@Kennzeichen and [Year]=@Year"

                ' The helper opens the connection only when asked to (OpenSQLConnection), so the
                ' commands here and in the loaders below ask for an open one.
                Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                    Using newCMD As New SqlCommand(strSQL, SQLConn)
                        newCMD.Parameters.AddWithValue("@Kennzeichen", strActOpenArgs)
                        ' The lookup is limited to the current year, so the same plate registered
                        ' under another year does not match.
                        newCMD.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                        ' ExecuteScalar gives Nothing when no row matches and DBNull when FUGID is
                        ' null; both cases leave lngID at 0.
                        Dim objResult As Object = newCMD.ExecuteScalar()
                        If objResult IsNot Nothing AndAlso IsDBNull(objResult) = False Then lngID = CLng(objResult)
                    End Using
                End Using
            End If
        End If

        ' The resolved lngID is passed as the start ID, and TimerSetData is handed over here.
        ' GoSetData runs after this call, so the loaders use whatever lngActID this helper has
        ' set.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, lngID, DDB_Help, True)
        ' Called directly, with no sender, so the panels are filled once at start-up without
        ' waiting for the timer.
        GoSetData(Nothing, Nothing)
        ' Runs straight after the loaders are queued. Because InvokeAsync only queues work, their
        ' data may arrive after this line.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)
        cyneren.base.SetValues.SetComboSource_Personaldaten(UC_Verantwortlicher.Content.children(0), "NameVorname|Text", "NameVorname", "PersNr", lngActClientID, SQLConn)
        cyneren.base.SetValues.SetComboSource_Leistungsbereiche(UC_Tätigkeit.Content.children(0), "Leistungsbereich|Text", "Leistungsbereich", "ProbNr", lngActClientID, lngActYear, SQLConn)
        cyneren.base.SetValues.SetComboSource_Aufträge(UC_Auftrag.Content.children(0), "Kombo|Text", "Kombo", "AuftragsErinnID", lngActClientID, SQLConn)
        cyneren.base.SetValues.SetComboSource_NKAbschnitte(UC_Ort.Content.children(0), "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, SQLConn)

        cyneren.base.SetValues.SetComboSource_Personalkolonne(UC_Kolonne.Content.children(0), "Kolonne|Text", "Kolonne", "KolID", lngActClientID, SQLConn)
        cyneren.base.SetValues.SetComboSource_Wetter(UC_Wetter.Content.children(0), "FieldValue|Text", "FieldValue", "FieldValue", lngActClientID, SQLConn)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Reacts only to becoming visible. NewValue is a boxed Boolean and is converted
        ' implicitly.
        If e.NewValue Then PageVisibleChange_ToVisible(MainPagePropertys)
    End Sub

    'HOME--> access to db objects ==============================================================
    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Does nothing while the New button is collapsed. Otherwise boolNew is set before the
        ' fields are cleared, so the next save goes to SaveData as a new record. Passing 0 as the
        ' ID means there is no row to return to.
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Public Sub CopyFlexiRow()
        ' Copying is allowed only when there are no pending changes. It starts a new record and
        ' then reloads the current sheet's values into the emptied fields, so SaveData later
        ' receives boolNew and boolCopy both set to True.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green")
        End If
    End Sub

    'HOME--> save db object ==========================
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' A save that throws (e.g. no connection to the server) is reported as not saved.
        Try
            ' Exceptions thrown by the save are caught below and shown as a red status message.
            ' Validation and save failures are reported inside SaveWithoutLockScreen.
            Await SaveWithoutLockScreen()
        Catch ex As Exception
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2)
        End Try
    End Sub

    'HOME --> ROWCHANGE IN FLEXI =============================================================================
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges is True only while this handler runs and is reset at its end. When
        ' boolDontAllowSelectionChange is set, the selection is ignored entirely.
        MainPagePropertys.boolAllowChanges = True
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' The ID is read from the row's "Blatt Nr" column, as named by strTableIDField; the
                ' fields' row is found by it under its table's name ([tbl Nachkalkulation].[Blatt Nr]).
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                ' lngOldID records the selected row, so BtnAbort_Click can return to it after New
                ' or Copy is cancelled.
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, strSaveTablename, True)
            End If
            ' The timer is restarted even when the selection is cleared and no fields were loaded.
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Every loader is queued separately on the UI dispatcher, so they start in order. Each of the
    ''' six Async Sub loaders opens its own connection and yields at its first Await, so their
    ''' queries overlap and they may finish in any order. Each loader reads lngActID when it runs,
    ''' not when it was queued.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As EventArgs)
        If TimerSetData.IsEnabled = True Then TimerSetData.Stop()
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetPersonal()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetFahrzeuge()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetFremdgeräte()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetMaterial()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetGesamtkosten()
                                  End Sub)
        Me.Dispatcher.InvokeAsync(Sub()
                                      SetTagesübersicht()
                                  End Sub)

        Me.Dispatcher.InvokeAsync(Sub()
                                      ' The media list is searched by the page's area ID and the
                                      ' current sheet ID.
                                      UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, "", TabControl_More, False, True, True)
                                  End Sub)
    End Sub

    '=============================================================================================
    'GET USERCONTROLS ==============================================================================
    Public Function GetUCAufträge() As UC_Aufträge
        Return UC_Aufträge
    End Function
    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Public Function GetUC_Map() As UC_Map
        ' This page has no map, so callers receive Nothing.
        Return Nothing
    End Function
    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    Public Function GetMTC() As MahApps.Metro.Controls.MetroAnimatedTabControl
        Return MTC
    End Function

    '==================================================================================================
    'NEEDED FOR STARTMENU
    Public Sub RefreshPage()
    End Sub

    'HELP=============================================================================================================================================
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens a personal note bound to this page's DB object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Private Sub DeleteRow(sender As Object, e As RoutedEventArgs)
        ' sender is late bound, and its parent must be a StackPanel or the cast fails. Only the
        ' entry's container is hidden; nothing is deleted in the database here.
        Dim DockGrid As StackPanel = sender.parent
        DockGrid.Visibility = Visibility.Collapsed

        Dim lngCountRows As Int64
        For zz As Integer = 0 To DockGrid.Children.Count - 1
            If DockGrid.Visibility = Visibility.Visible Then lngCountRows += 1
        Next

        ' The header key is the selected tab's name with its "MTI_" prefix removed; for example,
        ' "MTI_Personal" becomes "Personal".
        UpdateTabItemHeader(MTC, Replace(MTC.SelectedItem.name, "MTI_", ""), lngCountRows)
    End Sub

#Region "Flyout Gesamt"
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        FlyoutOpenChange(True, sender)
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        FlyoutOpenChange(False, sender)
    End Sub

    Private Sub FlyoutOpenChange(ByVal boolOpen As Boolean, sender As Object)
        ' The hovered border's Name selects the flyout to open or close. Borders with other names
        ' are ignored.
        Select Case sender.name
            Case "brd_DetPersonal"
                FlyoutAdd_Personal.IsOpen = boolOpen
            Case "brd_DetFahrzeuge"
                FlyoutAdd_Fahrzeuge.IsOpen = boolOpen
            Case "brd_DetFremdgeräte"
                FlyoutAdd_Fremdgeräte.IsOpen = boolOpen
            Case "brd_DetMaterial"
                FlyoutAdd_Material.IsOpen = boolOpen
        End Select
    End Sub


    ''' <summary>
    ''' Every click creates a fresh input page instance; nothing is reused between clicks.
    ''' </summary>
    Private Sub Border_MouseUp(sender As Object, e As MouseButtonEventArgs)
        LoadInputWindow(New SubPage_Leistungserfassung_Personal, False)
    End Sub

    Private Sub Border_MouseUp_1(sender As Object, e As MouseButtonEventArgs)
        LoadInputWindow(New SubPage_Leistungserfassung_Fahrzeuge, False)
    End Sub

    Private Sub Border_MouseUp_2(sender As Object, e As MouseButtonEventArgs)
        LoadInputWindow(New SubPage_Leistungserfassung_Fremdgeräte, False)
    End Sub

    Private Sub Border_MouseUp_3(sender As Object, e As MouseButtonEventArgs)
        LoadInputWindow(New SubPage_Leistungserfassung_Material, False)
    End Sub
#End Region

#Region "GO DATA"

    ''' <summary>
    ''' Builds the day overview as four parallel columns (start, end, hours, project). Each row adds
    ''' one TextBlock to every column, so the n-th entries line up as one line. The rows are all of
    ''' the responsible person's entries on the shown date, across every sheet, ordered by start
    ''' time. An exception anywhere, such as date text that CDate cannot parse, ends the fill
    ''' silently and keeps whatever rows were already added.
    ''' </summary>
    Private Async Sub SetTagesübersicht()
        Try
            SP_TÜ_01.Children.Clear()
            SP_TÜ_02.Children.Clear()
            SP_TÜ_03.Children.Clear()
            SP_TÜ_04.Children.Clear()

            Dim strSQL As String = "SELECT [tbl Nachkalkulation].[Blatt Nr], [tbl Nachkalkulation].Datum, [tbl Nachk Personal].Name, vw_Personaldaten.NameVorname, [tbl Nachk Personal].von, [tbl Nachk Personal].bis, [tbl Nachk Personal].Std, [tbl Nachkalkulation].ProbNr
            FROM ([tbl Nachk Personal] INNER JOIN [tbl Nachkalkulation] ON [tbl Nachk Personal].[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]) INNER JOIN vw_Personaldaten ON [tbl Nachk Personal].Name = vw_Personaldaten.PersNr
            WHERE ((([tbl Nachkalkulation].Datum)=@Dat) AND (([tbl Nachk Personal].Name)=@PersNr) AND ((vw_Personaldaten.ClientID)=@ClientID) AND ((vw_Personaldaten.Year)=@Year))
            ORDER BY [tbl Nachk Personal].von"

            Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using newCMD As New SqlCommand(strSQL, SQLConn)
                    ' The date comes from the date field's text, parsed with CDate in the current
                    ' culture, and is then formatted by the helper for SQL.
                    newCMD.Parameters.AddWithValue("@Dat", cyneren.base.Functions.FormatDateToSQLDate(CDate(UC_Datum.Content.children(0).text)))
                    newCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    newCMD.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                    ' The responsible person's PersNr is taken from the combo's selected value,
                    ' which SetComboboxen binds to PersNr.
                    newCMD.Parameters.AddWithValue("@PersNr", UC_Verantwortlicher.Content.children(0).selectedValue)
                    Using reader = Await newCMD.ExecuteReaderAsync()
                        While Await reader.ReadAsync()
                            Dim dateBegin As Date = reader("von")
                            Dim tbFirst As New TextBlock With {.Text = dateBegin.ToShortTimeString, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                            SP_TÜ_01.Children.Add(tbFirst)

                            Dim dateFinish As Date = reader("bis")
                            Dim tbSecond As New TextBlock With {.Text = dateFinish.ToShortTimeString, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                            SP_TÜ_02.Children.Add(tbSecond)

                            ' Hours are rounded to two places away from zero; for example, 7.125
                            ' becomes "7.13 Std.".
                            Dim tbHours As New TextBlock With {.Text = Math.Round(reader("Std"), 2, MidpointRounding.AwayFromZero).ToString & " Std.", .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                            SP_TÜ_03.Children.Add(tbHours)

                            Dim tbProject As New TextBlock With {.Text = reader("ProbNr"), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray}
                            SP_TÜ_04.Children.Add(tbProject)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the person's target and actual hours view for the shown date, but it only uses the
    ''' name, to title the day overview. It clears the same four columns that SetTagesübersicht
    ''' fills.
    ''' </summary>
    Private Async Sub SetTagesGauge()

        Dim strPerson As String = ""
        SP_TÜ_01.Children.Clear()
        SP_TÜ_02.Children.Clear()
        SP_TÜ_03.Children.Clear()
        SP_TÜ_04.Children.Clear()

        Dim strSQL As String = "SELECT vw_PersTagSollIst.Nam, vw_PersTagSollIst.PersNr, vw_PersTagSollIst.GesamtIstStd, vw_PersTagSollIst.SummevonStd, vw_PersTagSollIst.NettoStd
        FROM vw_PersTagSollIst
        WHERE (((vw_PersTagSollIst.Date)=@Dat) AND ((vw_PersTagSollIst.PersNr)=@PersNr) AND ((vw_PersTagSollIst.ClientID)=@ClientID))"

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@Dat", cyneren.base.Functions.FormatDateToSQLDate(CDate(UC_Datum.Content.children(0).text)))
                newCMD.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                newCMD.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                newCMD.Parameters.AddWithValue("@PersNr", UC_Verantwortlicher.Content.children(0).selectedValue)

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        ' When several rows come back, the last row's name wins.
                        strPerson = reader("Nam")
                    End While
                End Using
            End Using
        End Using
        ' When no row matches, the title ends with "Tagesübersicht | " and no name after it.
        TebloTÜTitle.Text = "Tagesübersicht | " & strPerson
    End Sub

    ''' <summary>
    ''' Adds up the six cost columns of the current sheet and shows the total with two decimals in
    ''' the current culture. A missing sheet gives 0.00 €.
    ''' </summary>
    Private Async Sub SetGesamtkosten()

        ' Assigning Nothing to a Double gives 0, so the sum starts at zero.
        Dim dblEuro As Double = Nothing
        Dim strSQL As String = "SELECT 
        [tbl Nachkalkulation].[Blatt Nr], 
        [tbl Nachkalkulation].PersonalEuro, 
        [tbl Nachkalkulation].MaterialEuro, 
        [tbl Nachkalkulation].FremdEuro, 
        [tbl Nachkalkulation].MTWEuro, 
        [tbl Nachkalkulation].UniEuro, 
        [tbl Nachkalkulation].LKWEuro
        FROM [tbl Nachkalkulation]
        WHERE [tbl Nachkalkulation].[Blatt Nr] = @BlattNr"

        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@BlattNr", MainPagePropertys.lngActID)

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        ' Null columns are skipped instead of added. For example, Personal 120.50,
                        ' Material null, Fremd 30 and the rest 0 give 150.50.
                        If IsDBNull(reader("PersonalEuro")) = False Then dblEuro += reader("PersonalEuro")
                        If IsDBNull(reader("MaterialEuro")) = False Then dblEuro += reader("MaterialEuro")
                        If IsDBNull(reader("FremdEuro")) = False Then dblEuro += reader("FremdEuro")
                        If IsDBNull(reader("MTWEuro")) = False Then dblEuro += reader("MTWEuro")
                        If IsDBNull(reader("UniEuro")) = False Then dblEuro += reader("UniEuro")
                        If IsDBNull(reader("LKWEuro")) = False Then dblEuro += reader("LKWEuro")

                    End While
                End Using
            End Using
        End Using

        TebloGesamtSumme.Text = Math.Round(dblEuro, 2, MidpointRounding.AwayFromZero).ToString("F2") & " €"
    End Sub

    ''' <summary>
    ''' Lists the personnel entries of the current sheet as cards and sums their GesamtPersonal
    ''' values for the section header.
    ''' </summary>
    Private Async Sub SetPersonal()

        SP_DetPersonal.Children.Clear()

        'EURO=========================================================
        Dim dblEuro_Pers As Double = Nothing

        'PERSONAL=======================================================================================================
        Dim strSQL As String = "SELECT [tbl Nachk Personal].Name, vw_Personaldaten.NameVorname, [tbl Nachk Personal].von, [tbl Nachk Personal].bis, [tbl Nachk Personal].Std, [tbl Nachk Personal].GesamtPersonal, [tbl Nachk Personal].Euro, [tbl Nachk Personal].Zuschläge, [tbl Nachk Personal].Zuschlagsstunden
        FROM [tbl Nachk Personal] INNER JOIN vw_Personaldaten ON [tbl Nachk Personal].Name = vw_Personaldaten.PersNr
        WHERE ((([tbl Nachk Personal].[Blatt Nr])=@BlattNr))
        GROUP BY [tbl Nachk Personal].Name, vw_Personaldaten.NameVorname, [tbl Nachk Personal].von, [tbl Nachk Personal].bis, [tbl Nachk Personal].Std, [tbl Nachk Personal].GesamtPersonal, [tbl Nachk Personal].Euro, [tbl Nachk Personal].Zuschläge, [tbl Nachk Personal].Zuschlagsstunden, vw_Personaldaten.Year
		HAVING (((vw_Personaldaten.Year)=@Year))"

        'SQLSELECT=======================================================================================================
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@BlattNr", MainPagePropertys.lngActID)

                newCMD.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        Dim strPersName As String = reader("NameVorname")

                        Dim dateBegin As Date = reader("von")
                        Dim dateFinish As Date = reader("bis")

                        ' Times use the culture's short time format, and Std is appended
                        ' unrounded; for example, "07:00 - 15:30 = 8.5 Std.".
                        Dim strSubTitle As String = dateBegin.ToShortTimeString & " - " & dateFinish.ToShortTimeString & " = " & reader("Std") & " Std."
                        ' Nz turns a null total into 0. Without a fixed format, 245.456 shows as
                        ' "245.46 €" but 245.5 shows as "245.5 €".
                        Dim strSubTitleRight As String = Math.Round(cyneren.base.Functions.Nz(reader("GesamtPersonal"), 0), 2, MidpointRounding.AwayFromZero) & " €"
                        ' The sum collects unrounded values and is rounded once, for the header.
                        dblEuro_Pers += cyneren.base.Functions.Nz(reader("GesamtPersonal"), 0)

                        Dim NewElement As New UC_ElementAssigned With {
                            .UC_Title = strPersName,
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_SubTitleRight = strSubTitleRight,
                            .UC_SubTitleRightForeground = clsThememanager.Default_Red,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0),
                            .UC_ImageSource = "/ValtaRel;component/Medien/Images/userimage_128px.png",
                            .UC_ImageHeight = 28,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .UC_ShowMouseOverEffect = True
                        }

                        'EDIT
                        Dim addNewMenuitem = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        ' FindResource throws when the template key is not found among the page's
                        ' resources.
                        NewElement.ObjDDB.Items.Add(addNewMenuitem)

                        'DELETE
                        Dim addDelMenuitem = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        NewElement.ObjDDB.Items.Add(addDelMenuitem)

                        SP_DetPersonal.Children.Add(NewElement)

                    End While
                End Using
            End Using
        End Using

        ' An empty list shows the no-data placeholder. The header count is the number of cards
        ' added.
        If SP_DetPersonal.Children.Count > 0 Then
            UC_NoData_Personal.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Personal.Visibility = Visibility.Visible
        End If
        TeBlo_Personal.Text = "Personal (" & SP_DetPersonal.Children.Count & ")"
        TeBlo_Personal_Summe.Text = Math.Round(dblEuro_Pers, 2, MidpointRounding.AwayFromZero).ToString("F2") & " €"
    End Sub

    ''' <summary>
    ''' Lists the vehicle entries of the current sheet as cards and sums their Gesamt values for the
    ''' section header.
    ''' </summary>
    Private Async Sub SetFahrzeuge()

        SP_DetFahrzeuge.Children.Clear()

        'EURO=========================================================
        Dim dblEuro_Fahr As Double = Nothing

        ' The sheet filter sits in HAVING on a grouped column, and identical rows for one sheet
        ' appear only once.
        Dim strSQL As String = "SELECT [tbl Nachk Geräte].Kennzeichen, [tbl Nachk Geräte].Stunden, [tbl Nachk Geräte].Euro, [tbl Nachk Geräte].Gesamt, [tbl Nachk Geräte].KM, [tbl Nachk Geräte].Repariert, [tbl Nachk Geräte].Ersatzteile, [tbl Nachk Geräte].Ersatzteilkosten, [tbl Nachk Geräte].Reparaturbeschreibung
        FROM [tbl Nachk Geräte]
        GROUP BY [tbl Nachk Geräte].[Blatt Nr], [tbl Nachk Geräte].Kennzeichen, [tbl Nachk Geräte].Stunden, [tbl Nachk Geräte].Euro, [tbl Nachk Geräte].Gesamt, [tbl Nachk Geräte].KM, [tbl Nachk Geräte].Repariert, [tbl Nachk Geräte].Ersatzteile, [tbl Nachk Geräte].Ersatzteilkosten, [tbl Nachk Geräte].Reparaturbeschreibung
        HAVING ((([tbl Nachk Geräte].[Blatt Nr])=@BlattNr))"

        'SQLSELECT=======================================================================================================
        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@BlattNr", MainPagePropertys.lngActID)

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        Dim strKennzeichen As String = reader("Kennzeichen")

                        ' Hours are shown exactly as stored, without rounding.
                        Dim strSubTitle As String = reader("Stunden") & " Std."
                        Dim strSubTitleRight As String = Math.Round(reader("Gesamt"), 2, MidpointRounding.AwayFromZero) & " €"

                        ' Unlike the personnel loader, Gesamt is added without Nz.
                        dblEuro_Fahr += reader("Gesamt")

                        Dim NewElement As New UC_ElementAssigned With {
                            .UC_Title = strKennzeichen,
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_SubTitleRight = strSubTitleRight,
                            .UC_SubTitleRightForeground = clsThememanager.Default_Red,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0),
                            .UC_ImageSource = "/ValtaRel;component/Medien/icons/car_32px.png",
                            .UC_ImageHeight = 28,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .UC_ShowMouseOverEffect = True
                        }

                        'EDIT
                        Dim addNewMenuitem = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        NewElement.ObjDDB.Items.Add(addNewMenuitem)

                        'DELETE
                        Dim addDelMenuitem = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        NewElement.ObjDDB.Items.Add(addDelMenuitem)

                        SP_DetFahrzeuge.Children.Add(NewElement)

                    End While
                End Using
            End Using
        End Using

        If SP_DetFahrzeuge.Children.Count > 0 Then
            UC_NoData_Fahrzeuge.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Fahrzeuge.Visibility = Visibility.Visible
        End If
        TeBlo_Fahrzeuge.Text = "Fahrzeuge (" & SP_DetFahrzeuge.Children.Count & ")"
        TeBlo_Fahrzeuge_Summe.Text = Math.Round(dblEuro_Fahr, 2, MidpointRounding.AwayFromZero).ToString("F2") & " €"
    End Sub

    ''' <summary>
    ''' Lists the external equipment of the current sheet as cards and sums GesamtFremdGeräte for
    ''' the section header.
    ''' </summary>
    Private Async Sub SetFremdgeräte()

        SP_DetFremdgeräte.Children.Clear()

        'EURO=========================================================
        Dim dblEuro_Fremdgeräte As Double = Nothing

        ' The sheet is filtered in WHERE before grouping, which folds identical rows into one.
        Dim strSQL As String = "SELECT tblNachkFremdgeräte.Kennzeichen, tblNachkFremdgeräte.[FremdGeräte Std], tblNachkFremdgeräte.Euro, tblNachkFremdgeräte.GesamtFremdGeräte
        FROM tblNachkFremdgeräte
        WHERE (((tblNachkFremdgeräte.[Blatt Nr])=@BlattNr))
        GROUP BY tblNachkFremdgeräte.Kennzeichen, tblNachkFremdgeräte.[FremdGeräte Std], tblNachkFremdgeräte.Euro, tblNachkFremdgeräte.GesamtFremdGeräte"

        'SQLSELECT=======================================================================================================
        Using SQLConn As SqlClient.SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@BlattNr", MainPagePropertys.lngActID)

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        Dim strKennzeichen As String = reader("Kennzeichen")

                        Dim strSubTitle As String = reader("FremdGeräte Std") & " Std."
                        ' The card shows the rounded total, while the header sum collects the
                        ' unrounded value.
                        Dim strSubTitleRight As String = Math.Round(reader("GesamtFremdGeräte"), 2, MidpointRounding.AwayFromZero) & " €"

                        dblEuro_Fremdgeräte += reader("GesamtFremdGeräte")

                        Dim NewElement As New UC_ElementAssigned With {
                            .UC_Title = strKennzeichen,
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_SubTitleRight = strSubTitleRight,
                            .UC_SubTitleRightForeground = clsThememanager.Default_Red,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0),
                            .UC_ImageSource = "/ValtaRel;component/Medien/icons/car_32px.png",
                            .UC_ImageHeight = 28,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .UC_ShowMouseOverEffect = True
                        }

                        'EDIT
                        Dim addNewMenuitem = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        NewElement.ObjDDB.Items.Add(addNewMenuitem)

                        'DELETE
                        Dim addDelMenuitem = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        NewElement.ObjDDB.Items.Add(addDelMenuitem)

                        SP_DetFremdgeräte.Children.Add(NewElement)
                    End While
                End Using
            End Using
        End Using

        If SP_DetFremdgeräte.Children.Count > 0 Then
            UC_NoData_Fremdgeräte.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Fremdgeräte.Visibility = Visibility.Visible
        End If
        TeBlo_Fremdgeräte.Text = "Fremdgeräte (" & SP_DetFremdgeräte.Children.Count & ")"
        TeBlo_Fremdgeräte_Summe.Text = Math.Round(dblEuro_Fremdgeräte, 2, MidpointRounding.AwayFromZero).ToString("F2") & " €"
    End Sub

    ''' <summary>
    ''' Lists the material entries of the current sheet as cards and sums GesamtMaterial for the
    ''' section header.
    ''' </summary>
    Private Async Sub SetMaterial()

        SP_DetMaterial.Children.Clear()

        'EURO=========================================================
        Dim dblEuro_Material As Double = Nothing

        ' The inner join on tblLagerart leaves out material rows whose LagerArtID has no storage
        ' type.
        Dim strSQL As String = "SELECT [tbl Nachk Material].Material, [tbl Nachk Material].Menge, [tbl Nachk Material].GesamtMaterial, [tbl Nachk Material].Euro, tblLagerart.Lagerart
        FROM [tbl Nachk Material] INNER JOIN tblLagerart ON [tbl Nachk Material].LagerArtID = tblLagerart.LagerArtID
        WHERE ((([tbl Nachk Material].[Blatt Nr])=@BlattNr))
        GROUP BY [tbl Nachk Material].Material, [tbl Nachk Material].Menge, [tbl Nachk Material].GesamtMaterial, [tbl Nachk Material].Euro, tblLagerart.Lagerart"

        'SQLSELECT=======================================================================================================
        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using newCMD As New SqlCommand(strSQL, SQLConn)
                newCMD.Parameters.AddWithValue("@BlattNr", MainPagePropertys.lngActID)

                Using reader = Await newCMD.ExecuteReaderAsync()
                    While Await reader.ReadAsync()
                        Dim strMaterial As String = reader("Material")

                        ' The subtitle pairs quantity and storage type; for example, "12 | Lager".
                        Dim strSubTitle As String = reader("Menge") & " | " & reader("Lagerart")
                        Dim strSubTitleRight As String = Math.Round(reader("GesamtMaterial"), 2, MidpointRounding.AwayFromZero) & " €"

                        dblEuro_Material += reader("GesamtMaterial")

                        Dim NewElement As New UC_ElementAssigned With {
                            .UC_Title = strMaterial,
                            .UC_SubTitle = strSubTitle,
                            .UC_IsBorderVisibility = Visibility.Collapsed,
                            .UC_SubTitleRight = strSubTitleRight,
                            .UC_SubTitleRightForeground = clsThememanager.Default_Red,
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                            .UC_BorderThickness = New Thickness(0),
                            .UC_ImageSource = "/ValtaRel;component/Medien/icons/tool_32px.png",
                            .UC_ImageHeight = 28,
                            .UC_IsImageVisibility = Visibility.Visible,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .UC_ShowMouseOverEffect = True
                        }

                        'EDIT
                        Dim addNewMenuitem = New MenuItem With {.Header = "Editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        NewElement.ObjDDB.Items.Add(addNewMenuitem)

                        'DELETE
                        Dim addDelMenuitem = New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}
                        NewElement.ObjDDB.Items.Add(addDelMenuitem)

                        SP_DetMaterial.Children.Add(NewElement)

                    End While
                End Using
            End Using
        End Using

        If SP_DetMaterial.Children.Count > 0 Then
            UC_NoData_Material.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Material.Visibility = Visibility.Visible
        End If
        TeBlo_Material.Text = "Material (" & SP_DetMaterial.Children.Count & ")"
        TeBlo_Material_Summe.Text = Math.Round(dblEuro_Material, 2, MidpointRounding.AwayFromZero).ToString("F2") & " €"
    End Sub

#End Region

#Region "SAVE AND OPERATION FLEXI"

    ''' <summary>
    ''' Deletes the current sheet after confirmation, then rebuilds the grid and selects its first
    ''' row.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim DGFlexi As DataGrid = UC_Flexi.GetDGMain()

        ' Only a single selected row may be deleted. The ID used below is lngActID, which the
        ' selection handler keeps in step with the selected row.
        If DGFlexi.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.")
            Exit Sub
        End If

        Dim boolExit As Boolean = Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein")

        If boolExit = True Then
            ' The ID is kept so it can be removed from the watch list after the grid reloads and
            ' lngActID may have changed.
            Dim lngOldObjID As Long = MainPagePropertys.lngActID
            strSQL = "DELETE FROM [tbl Nachkalkulation]
            WHERE (([tbl Nachkalkulation].[Blatt Nr]) = " & MainPagePropertys.lngActID & ")"
            SQL.ExecuteSQLString(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))

            ' After the rebuild, the open-arguments filter is applied again, so the grid keeps
            ' showing the same subset.
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True)
            If Len(MainPagePropertys.strOpenArgs) > 0 Then
                UC_Flexi.SetOpenArgsFilter("[DBObjectID] = '" & MainPagePropertys.strOpenArgs & "' |")
            End If

            ' Setting SelectedIndex raises SelectionChanged, which loads the new first row.
            If DGFlexi.Items.Count > 0 Then DGFlexi.SelectedIndex = 0

            ' The deleted sheet is removed from the watch list, and the list is reloaded only when
            ' it contained that sheet.
            If MainPagePropertys.lstMerkliste.Contains(lngOldObjID) Then
                MainPagePropertys.lstMerkliste.Remove(lngOldObjID)
                UC_Flexi.ReloadMerkliste()
            End If
        End If

    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' Confirmation is asked only when there are pending changes. Declining keeps edit mode and
        ' the changes as they are.
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein") = False Then
                Exit Sub
            End If
        End If

        ' Passing lngOldID returns the page to the row that was selected before New or Copy.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.")
    End Sub

    ''' <summary>
    ''' The flag is set before the save, and every return path of the save that does not throw
    ''' clears it again.
    ''' </summary>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()

        'SET NEW
        If Len(strCheckBeforeSave) <= 0 Then
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    Private Async Sub ExecStartUpProcedures()
    End Sub

    ''' <summary>
    ''' Validates, saves through SaveData, then resets edit state. The result is left in
    ''' strCheckBeforeSave for the caller.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        Dim lngActID As Long
        ' CheckBeforeSave returns the validation messages, and an empty string means the check
        ' passed.
        strCheckBeforeSave = CheckBeforeSave(Me,, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave)
            ' Clearing the flag here keeps a failed validation from carrying save-and-next mode
            ' into the next save.
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        ' One connection serves SaveData and is closed and disposed right after it.
        Dim SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

        'HIER WERDEN DIE BASIS-DATEN AN DIE ERSTE STELLE IM ARRAY GERÜCKT
        If MainPagePropertys.boolNew = False Then
            For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                Dim IDControl As UC_TextblockTitle = MainPagePropertys.lstCheckChanges(i).parent.parent.parent.Children(0)

                Select Case IDControl.UC_ColumnID
                    Case "1574312433", "810759559", "1064809148"
                        Exit For
                End Select
            Next
        End If

        ' SaveData receives the new and copy flags and the changed controls. Its result is taken
        ' as the saved sheet's ID, and any value of 0 or below counts as failure.
        lngActID = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
        ' A changed Ort also sets the section's name ([NK-Abschnitt]), by which Orte's statistics find the day report.
        If lngActID > 0 AndAlso MainPagePropertys.lstCheckChanges.Contains(UC_Ort.Content.children(0)) Then cyneren.base.SQL.ExecuteSQLString_parameterized("UPDATE [tbl Nachkalkulation] SET [NK-Abschnitt] = (SELECT Abschnitt FROM [tbl NK Abschnitte] WHERE NKAbschnittID = [tbl Nachkalkulation].NKAbschnittID) WHERE [Blatt Nr] = @BlattNr", New Dictionary(Of String, Object) From {{"@BlattNr", lngActID}}, cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword))
        ' Close is followed by Dispose on the same connection.
        SQLConn.Close()
        SQLConn.Dispose()

        ' Nothing saved: edit mode and the pending changes stay, and save-and-next keeps the input.
        If lngActID <= 0 Then
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2)
            ' "save_abort" is not empty, so btnSaveAndNext_Click does not clear the fields after a
            ' failed save.
            strCheckBeforeSave = "save_abort"
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        If MainPagePropertys.boolSaveAndNext = True Then
            ' In save-and-next mode, the pending-changes list is replaced by the controls
            ' SetFields_NoticeLockFields returns. Those controls therefore stay registered as
            ' changed for the next record.
            Dim lngOldWrittenRows As List(Of Object) = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()

            For i As Integer = 0 To lngOldWrittenRows.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lngOldWrittenRows(i))
            Next
        Else
            ' A plain save discards all pending changes.
            MainPagePropertys.lstCheckChanges.Clear()
        End If

        ' Reached only after a save that SaveData reported with an ID.
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)

        ' Passing 0 here, unlike the abort path, names no row to return to.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

        ShowStatusInfo("Datensatz gespeichert", "Green")
        ' Reset last, after the list handling above has used it.
        MainPagePropertys.boolSaveAndNext = False
    End Function
#End Region
End Class
