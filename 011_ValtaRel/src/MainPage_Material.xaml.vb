' Code-behind for a material master-data page. It fills storage-type colours that are still
' missing, hands the page controls and TimerSetData to PageLoadStartParameter, and loads the
' detail panels through GoSetData. MainPagePropertys holds the state shared by the selection
' handler, the new/copy/abort buttons and the save routine: the current and previous ID, the new,
' copy and save-and-next flags, and the change list lstCheckChanges. Selecting a grid row stores
' the row's ID and key text, then hands TimerSetData to SetPagePrecedureTimer. GoSetData stops
' that timer and queues five dispatcher jobs that rebuild the storage, movement, price-history,
' media and favourite displays.
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

''' <summary>
''' All page behaviour lives in this one partial class; record state is kept in MainPagePropertys
''' rather than in private fields.
''' </summary>
Public Class MainPage_Material
    ''' <summary>
    ''' Shared page state. strTableIDField "TBID" is the grid column the selection handler reads
    ''' into lngActID, and the key column passed to SaveData. lngAreaID goes to SaveData, the media
    ''' search and the favourite image, and ObjPage hands the helper a reference back to this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(21) With {.lngSourceID = 9, .lngAreaID = 12, .strTableIDField = "TBID", .ObjPage = Me}
    'Datenbankspeicherung
    Private strSaveTablename As String = "tblMaterial"
    'Dispatcher
    Private TimerSetData As New System.Windows.Threading.DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Result of the last plausibility check, where an empty string means it passed;
    ''' btnSaveAndNext_Click reads it after the save to decide whether to open a new record.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

    'Init Page
    '*********
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'StartUpProcedures

        'Startup procedures
        ExecStartUpProcedures()

        'Basic Settings
        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Me.UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        'Select Data
        Call GoSetData(Nothing, Nothing)

        'Hide MessageLoading - only when the first CB has been setted
        Call SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    ''' <summary>
    ''' The method never awaits, so CheckMateriallager_Farben runs to completion before
    ''' Page_Initialized goes on to PageLoadStartParameter.
    ''' </summary>
    Private Async Sub ExecStartUpProcedures()
        'Lagerfarben prüfen
        CheckMateriallager_Farben()
    End Sub
    Sub SetPageSettings()
        ' Page settings are looked up by the current module name held in strActModul.
        LoadPageSettings(strActModul)
    End Sub

    Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
        ' Both combo boxes are filled over the connection the caller supplies, and both are
        ' filtered by the current client; the fuel list is additionally filtered by lngActYear.
        Call SetComboSource_Materialgruppe(UC_MatGruppID.Content.children(0), "Materialgruppe|Text", "Materialgruppe", "MatGruppID", lngActClientID, SQLConn)
        Call SetComboSource_Kraftstoffe(UC_KraftstoffID.Content.children(0), "Kraftstoff|Text", "Kraftstoff", "KraftstoffID", lngActClientID, SQLConn, lngActYear)
    End Sub

    'Page Changes
    'little Helper Functions
    '***********************
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' NewValue arrives boxed as Boolean; only the change to visible is handled, and hiding the
        ' page does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub
    'CRUD Funktions
    '*************** 
    Sub CopyFlexiRow()
        ' Copying only starts when there are no pending edits, so unsaved changes are not
        ' overwritten. btnNew_Click runs first and SetFields is then called with the current
        ' lngActID. boolCopy is later passed on to SaveData.
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            'New Record
            btnNew_Click(Nothing, Nothing)
            'File copy values
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            'Kz Copy
            MainPagePropertys.boolCopy = True
            ' The status message appears even if btnNew_Click returned early because the New
            ' button was collapsed.
            ShowStatusInfo("Datensatz kopiert", "Green", 1, False)
        End If
    End Sub
    Public Async Sub DeleteFlexiRow()
        'Only one dataset may be selected
        If Me.UC_Flexi.GetDGMain().SelectedItems.Count > 1 Then
            ' With several rows selected only this notice appears.
            Await ShowMessageBox(CurrentWindow, "Massenänderung nicht möglich", "Es kann nur 1 Datensatz gewählt werden.", "Ok", "", "", "", 0)
        Else
            ' With zero or one row selected, the Ja/Nein answer is awaited into boolDelete.
            Dim boolDelete As Boolean = Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die selektierten Datensätze wirklich gelöscht werden?", "Ja", "Nein", "", "", 0)
        End If
    End Sub
    ''' <summary>
    ''' Also called directly by CopyFlexiRow with Nothing arguments, so the visibility guard below
    ''' applies to that path too.
    ''' </summary>
    Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        'Execute only if the button is visible
        If btnNew.Visibility = Visibility.Collapsed Then
            ' A collapsed New button means creating records is not offered on this page, so
            ' nothing changes.
            Return
        End If
        'new Dataset
        MainPagePropertys.boolNew = True
        'File Default Values incl. own values default
        SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
        'Check Tablecontrol Visibility of new Button
        ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
    End Sub
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        'Ask only if there are changes
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            ' Declining keeps the current entry and its pending changes untouched.
            If Not Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) Then
                Exit Sub
            End If
        End If
        ' Passes lngOldID, the ID recorded at the last row selection, whereas the save paths pass
        ' 0.
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub
    ''' <summary>
    ''' The returned Task is not awaited here, so the click handler returns while the message box or
    ''' save may still be running.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        'Save Data
        Call SaveWithoutLockScreen()
    End Sub
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        'Save Data and open a new dataset
        MainPagePropertys.boolSaveAndNext = True
        ' boolSaveAndNext is set before the await so SaveWithoutLockScreen keeps the locked-field
        ' entries instead of clearing the change list.
        Await SaveWithoutLockScreen()
        ' An empty strCheckBeforeSave means the check passed and the save branch ran. If it
        ' failed, SaveWithoutLockScreen has already reset boolSaveAndNext and the current entry
        ' stays open.
        If Len(strCheckBeforeSave) = 0 Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
        End If
    End Sub
    ''' <summary>
    ''' Order matters: plausibility check, one connection for the price-history check and SaveData,
    ''' then the change list is reset and the buttons switched. The flags are read by SaveData
    ''' before they are reset.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task
        'Plausibility check
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        ' Any non-empty text from CheckBeforeSave blocks the save and is shown verbatim.
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            ' Cleared so a failed save-and-next does not leave the flag set for the next plain
            ' save.
            MainPagePropertys.boolSaveAndNext = False
        Else
            ' The same connection serves CheckEPreisHistory and SaveData, and it is closed and
            ' disposed by hand right after SaveData.
            Dim sqlConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Price history
            Await CheckEPreisHistory(Me.UC_Material.Content.children(0).text, Me.UC_Euro.Content.children(0).text, Me.UC_Euro.Content.children(0).text, "Material", MainPagePropertys.boolNew, MainPagePropertys.lstCheckChanges, -1322834854, -1322834854, sqlConn)
            'Save
            Dim lngSavedID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, sqlConn, True)
            sqlConn.Close()
            sqlConn.Dispose()
            ' For save-and-next, the list returned by SetFields_NoticeLockFields replaces
            ' lstCheckChanges, so only the locked fields' entries carry into the next new record;
            ' a plain save empties the list.
            If MainPagePropertys.boolSaveAndNext Then
                'Keep the locked fields
                Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For i As Integer = 0 To lstLockFields.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If
            ' boolNew is reset whatever SaveData returned.
            MainPagePropertys.boolNew = False
            SetFields_LockVisibility(Visibility.Collapsed, Me)
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
            ' A returned ID above 0 counts as saved; 0 or a negative value shows the red message
            ' instead.
            If lngSavedID > 0 Then
                ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If
            ' Reset here so a later plain save does not keep the locked fields.
            MainPagePropertys.boolSaveAndNext = False
        End If
    End Function
    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs. If boolDontAllowSelectionChange is
    ''' set, the row change is ignored and no reload timer is started.
    ''' </summary>
    Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        'Allow to the new Data to Change it
        MainPagePropertys.boolAllowChanges = True

        'Change is not Allowed?
        If Not MainPagePropertys.boolDontAllowSelectionChange Then
            ' With no selected row (for example, a cleared grid) the IDs keep their old values,
            ' but the timer is still set.
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
                ' The ID comes from the TBID column of the selected row; lngOldID keeps a copy for
                ' BtnAbort_Click.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                'Blank Fields in this area
                Call SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)

                'ID like
                MainPagePropertys.strActID = Me.UC_Material.Content.children(0).text
                ' strActID is read after SetFields runs, so it takes whatever the Material field
                ' holds at that point; strOldID keeps a copy.
                MainPagePropertys.strOldID = MainPagePropertys.strActID
            End If
            'Set new Timer
            Call SetPagePrecedureTimer(TimerSetData)
        End If

        ' Reset so later edits by the user are not treated as changes the handler allowed.
        MainPagePropertys.boolAllowChanges = False
    End Sub
    ''' <summary>
    ''' With two or more rows selected the blocking overlay is shown; zero or one row hides it.
    ''' </summary>
    Private Sub SetBlockMassenaenderung()
        'Set Visibility Masseänderung
        'Allow only change data if max 1 Dataset is selected
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Me.brd_Blocked.Visibility = Visibility.Visible
        Else
            Me.brd_Blocked.Visibility = Visibility.Collapsed
        End If
    End Sub
    'GO SET DATA - SELECT DATA
    '**************** *********
    Sub GoSetData(sender As Object, e As EventArgs)
        'Timer eventuell stoppen und neu aufrufen
        If TimerSetData.IsEnabled Then
            ' Stopping the timer keeps it from staying enabled once loading has begun, since
            ' SetPagePrecedureTimer receives the same timer.
            TimerSetData.Stop()
        End If
        ' Each InvokeAsync queues a separate UI-thread job; the five run in queue order after the
        ' current handler returns, so the page can redraw between panel loads.
        Dispatcher.InvokeAsync(Sub()
                                   'Materiallager
                                   '*************
                                   SetMateriallager()
                               End Sub)
        Dispatcher.InvokeAsync(Sub()
                                   'Materialzugänge
                                   '***************
                                   SetMaterialZugänge()
                               End Sub)
        ' The price history is keyed by the numeric lngActID, while the media and favourite jobs
        ' below use the Material text.
        Dispatcher.InvokeAsync(Sub()
                                   'Preishistorie
                                   '*************
                                   UC_Preishistorie.SetPreishistorie(MainPagePropertys.lngActID, "InternEPreis")
                               End Sub)
        Dispatcher.InvokeAsync(Sub()
                                   'Images
                                   '******
                                   UC_Media.SearchMedia(MainPagePropertys.lngAreaID, 0, Me.UC_Material.Content.children(0).text, TabControl_More, False, True, True)
                               End Sub)
        Dispatcher.InvokeAsync(Sub()
                                   'Artikel favorisiert?
                                   '********************
                                   CheckFavImage()
                               End Sub)
    End Sub
    Private Sub CheckFavImage()
        ' The favourite image is looked up by area and the material text of the current record.
        UC_FavPic.SetImage(0, MainPagePropertys.lngAreaID, Me.UC_Material.Content.children(0).text, Nothing)
    End Sub
    ''' <summary>
    ''' The material comes from the selected grid row's Material column, not from the text box that
    ''' SetMaterialZugänge uses; with no row selected the query runs with an empty string.
    ''' </summary>
    Private Sub SetMateriallager()
        'Panel clearen
        SP_Materiallager.Children.Clear()

        'Anzeigen der Lagerorte, wo dieses Material zugewiesen ist. Mit Anzeige des gesamt. Restbestandes
        Dim strMaterial As String = If(IsNothing(MainPagePropertys.DGFlexi.SelectedItem), "", Nz(MainPagePropertys.DGFlexi.SelectedItem("Material"), ""))
        ' Column order is relied on below: 0 storage name, 2 buffer, 4 colour, 5 remaining
        ' quantity, 6 unit. Names over 19 characters are cut, so a 25-character name shows its
        ' first 19 characters plus "...". Year and client come from lngActYear and lngActClientID.
        Dim strSQL As String = "SELECT IIf(Len([tblLagerart].[Lagerart])>19,Left([tblLagerart].[Lagerart],19)+'...',[tblLagerart].[Lagerart]) AS LAGER, tblLagerMaterial.Material, tblLagerMaterial.LagerMatPuffer AS PUFFER, tblLagerMaterial.LagerID, tblLagerart.Farbe, vw_LagerMaterialJahressummen.Restmeng, vw_LagerMaterialJahressummen.Einheit
        FROM vw_LagerMaterialJahressummen INNER JOIN (tblLagerMaterial INNER JOIN tblLagerart ON (tblLagerart.ClientID = tblLagerMaterial.ClientID) AND (tblLagerMaterial.LagerID = tblLagerart.LagerArtID)) ON (tblLagerMaterial.ClientID = vw_LagerMaterialJahressummen.ClientID) AND (vw_LagerMaterialJahressummen.LagerMatID = tblLagerMaterial.LagerMatID)
        WHERE (((tblLagerMaterial.Material)=@Material) AND ((vw_LagerMaterialJahressummen.Year)=" & lngActYear & ") AND ((tblLagerart.ClientID)=" & lngActClientID & "))"

        Using sqlConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlComm As New SqlCommand(strSQL, sqlConn)
                ' If(x, "") turns a Nothing material into an empty string before it is bound to
                ' @Material.
                sqlComm.Parameters.AddWithValue("@Material", If(strMaterial, ""))
                Using RetRecords As SqlDataReader = sqlComm.ExecuteReader()
                    While RetRecords.Read()
                        Dim strLagerart As String = Nz(RetRecords.GetValue(0), "")
                        ' A null remaining quantity becomes the string "0", which converts to 0.0
                        ' for the colour choice.
                        Dim decRestmeng As Double = Nz(RetRecords.GetValue(5), "0")
                        Dim iresultOrange As System.Windows.Media.SolidColorBrush
                        ' The text uses the raw column value, not the Double, so 12.5 with unit kg
                        ' reads "12.5 kg".
                        Dim strRestmengEinheit As String = Nz(RetRecords.GetValue(5), "0") & " " & Nz(RetRecords.GetValue(6), "")
                        ' Above 0 is green, exactly 0 is slate grey, and a negative stock such as
                        ' -3 is red.
                        If decRestmeng > 0 Then
                            '>0
                            iresultOrange = clsThememanager.Default_Green
                        ElseIf decRestmeng = 0 Then
                            '0
                            iresultOrange = clsThememanager.Default_SlateGray
                        Else
                            iresultOrange = clsThememanager.Default_Red
                        End If
                        Dim brdDefaultColorLagerart As New System.Windows.Media.BrushConverter()
                        ' A null Farbe falls back to "#14A4F9", the same string
                        ' CheckMateriallager_Farben writes into rows that have no colour.
                        Dim iresultColor As System.Windows.Media.SolidColorBrush = brdDefaultColorLagerart.ConvertFromString(Nz(RetRecords.GetValue(4), "#14A4F9"))

                        ' One card per storage row: storage name as title, buffer as subtitle, and
                        ' the coloured remaining quantity on the right.
                        Dim ucItem As New UC_ElementAssigned With {.UC_Title = strLagerart,
                                                                       .UC_SubTitle = "Puffer: " & Nz(RetRecords.GetValue(2), "0"),
                                                                       .UC_SubTitleRight = strRestmengEinheit,
                                                                       .UC_ElementBackground = iresultColor,
                                                                       .UC_SubTitleRightForeground = iresultOrange,
                                                                       .Margin = New Thickness(0, 5, 0, 5), .UC_IsEditDDBVisibility = Visibility.Collapsed}
                        SP_Materiallager.Children.Add(ucItem)
                    End While
                End Using
            End Using
        End Using

        'Tab - Titel und Count ändern
        CType(mti_Materiallager.Header, UC_TabItemHaeder).UC_Title = "Lager (" & SP_Materiallager.Children.Count & ")"

        'NoData Panel anzeigen?
        If SP_Materiallager.Children.Count = 0 Then
            ' The no-data panel shows only when the query returned no rows.
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Lists every stock movement of the material for the current client and year; positive
    ''' quantities are receipts and negative ones are issues.
    ''' </summary>
    Private Sub SetMaterialZugänge()
        SP_MaterialZugänge.Children.Clear()

        'Anzeigen der Lagerzugänge. Die Abgänge werden eingerechnet
        Dim strMaterial As String = Me.UC_Material.Content.children(0).text
        ' The unit is taken from the form because the query returns none.
        Dim strEinheit As String = Me.UC_Einheit.Content.children(0).text
        ' Column order is relied on below: 0 date, 1 quantity, 2 storage name, 3 colour.
        Dim strSQL As String = "SELECT tblLager.Datum, tblLager.Menge, tblLagerart.Lagerart, tblLagerart.Farbe
        FROM tblLager INNER JOIN tblLagerart ON (tblLager.LagerArtID = tblLagerart.LagerArtID) AND (tblLager.ClientID = tblLagerart.ClientID)
        WHERE (((tblLager.Material)=@Material) AND ((tblLager.ClientID)=" & lngActClientID & ") AND ((tblLager.Year)=" & lngActYear & "))"

        Using sqlConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlComm As New SqlCommand(strSQL, sqlConn)
                sqlComm.Parameters.AddWithValue("@Material", If(strMaterial, ""))
                Using RetRecords As SqlDataReader = sqlComm.ExecuteReader()
                    While RetRecords.Read()
                        Dim strDatum As String = Nz(RetRecords.GetValue(0), "")
                        ' A null quantity becomes 0 and is then shown in grey.
                        Dim decMenge As Double = Nz(RetRecords.GetValue(1), "0")
                        Dim brdDefaultColorLagerart As New System.Windows.Media.BrushConverter()
                        Dim iresultColor As System.Windows.Media.SolidColorBrush = brdDefaultColorLagerart.ConvertFromString(Nz(RetRecords.GetValue(3), "#14A4F9"))
                        Dim iresultOrange As System.Windows.Media.SolidColorBrush
                        ' Built from the Double, so 5 with unit kg gives "5 kg"; the branch below
                        ' turns it into "+5 kg", while -2 keeps its own minus as "-2 kg".
                        Dim strRestmengEinheit As String = decMenge & " " & strEinheit
                        If decMenge > 0 Then
                            '>0
                            iresultOrange = clsThememanager.Default_Green
                            strRestmengEinheit = "+" & strRestmengEinheit
                        ElseIf decMenge = 0 Then
                            '0
                            iresultOrange = clsThememanager.Default_SlateGray
                        Else
                            iresultOrange = clsThememanager.Default_Red
                        End If

                        Dim ucItem As New UC_ElementAssigned With {.UC_Title = strDatum,
                                                                       .UC_SubTitle = strRestmengEinheit,
                                                                       .UC_SubTitleRight = RetRecords.GetValue(2),
                                                                       .UC_ElementBackground = iresultColor,
                                                                       .UC_SubTitleRightForeground = iresultOrange,
                                                                       .Margin = New Thickness(0, 5, 0, 5), .UC_IsEditDDBVisibility = Visibility.Collapsed}
                        SP_MaterialZugänge.Children.Add(ucItem)
                    End While
                End Using
            End Using
        End Using

        'Tab - Titel und Count ändern
        CType(mti_MaterialZugänge.Header, UC_TabItemHaeder).UC_Title = "Zu/Abgänge (" & SP_MaterialZugänge.Children.Count & ")"

        'NoData Panel anzeigen?
        If SP_MaterialZugänge.Children.Count = 0 Then
            UC_NoData_Zugänge.Visibility = Visibility.Visible
        Else
            UC_NoData_Zugänge.Visibility = Visibility.Collapsed
        End If
    End Sub
    Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function
    Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
    'Click Events
    '************
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' The own note is tied to this page's lngDBObjectID.
        Call MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
    Private Sub MI_EditMateriallager_Click(sender As Object, e As RoutedEventArgs)
        ' Both edit menu items open the same UC_EditTableValues control and differ only in the
        ' strActEditControl value set just before it.
        strActEditControl = "dynamic_materiallager"
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml", True)
    End Sub
    Private Sub MI_SetMateriallager_Click(sender As Object, e As RoutedEventArgs)
        ' The assignment sub-page is opened without setting strActEditControl.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Material/SubPage_Lagerzuordnung.xaml", True)
    End Sub
    Private Sub MI_EditMaterialZugänge_Click(sender As Object, e As RoutedEventArgs)
        strActEditControl = "dynamic_materialzugänge"
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_EditTableValues.xaml", True)
    End Sub

    'MISC
    Private Sub CheckMateriallager_Farben()
        'Prüfen ob die Einträge in der Tabelle ClientID=xx Farben haben ansonsten setzen
        Dim strSQL As String = "SELECT tblLagerart.LagerArtID, tblLagerart.Farbe
        FROM tblLagerart
        WHERE (((tblLagerart.ClientID)=" & lngActClientID & ") AND ((tblLagerart.Farbe) Is Null))"
        'Datenreader aktivieren
        Using sqlConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Only storage types of the current client whose Farbe is Null are read.
            Using sqlComm As New SqlCommand(strSQL, sqlConn)
                Using RetRecords As SqlDataReader = sqlComm.ExecuteReader()
                    While RetRecords.Read()
                        ' A fresh dictionary per row holds the single column to set; the value
                        ' carries its own single quotes, "'#14A4F9'".
                        Dim aCol As New Dictionary(Of String, String)
                        aCol.Add("Farbe", "'#14A4F9'")
                        ' The row is addressed by its LagerArtID from column 0, and the update
                        ' runs over the connection that is still reading.
                        SQL.UpdateTable("tblLagerart", "Farbe", RetRecords.GetValue(0), "", aCol, sqlConn)
                    End While
                End Using
            End Using
        End Using
    End Sub
End Class
