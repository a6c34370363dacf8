' Builds the cadastre page when it is first initialized, with all setup done in one async handler
' that runs in a fixed order. It first works out the active module name and looks up the module's
' IDs in SQLite and SQL Server. Then it builds the flexible data grid and binds the search boxes
' and header-data controls, filling their lookup lists from one shared connection. Finally it
' loads fields and map data, starts a timer for map overlay extensions, and either jumps to a
' requested record or applies the saved auto filter. If the module has no cadastre ID or no grid
' data, the tab is removed or the application is closed.
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.UI
Imports LiveCharts.Helpers
Imports LiveCharts
Imports MahApps.Metro.Controls
Imports System.ComponentModel.Design
Imports System.Security.Cryptography
Imports System.Windows.Threading
Imports cyneren.Base
Imports cyneren.base.Resources
Imports System.Data.SQLite
Imports System.Data.SqlClient

Partial Public Class MainPage_Kataster

    ''' <summary>
    ''' Runs once per page instance. Each Await on a message box gives control back to the
    ''' dispatcher, so the page can be visible while it is still half-initialized.
    ''' </summary>
    Private Async Sub Page_Initialized(ByVal sender As Object, ByVal e As System.EventArgs)
        ExecStartUpProcedures()

        ' Publishes this instance through a global so that other code can reach the active
        ' cadastre page.
        MainPage_Global_Kataster = Me

        AddHandler TimerSetData.Tick, AddressOf GoSetData
        CreateShortCuts()

        Dim Artkatastertab As MetroTabItem
        ' Reads the tab that is currently selected in the main window, which is taken to be the
        ' tab hosting this page.
        Artkatastertab = CType(MainWindow_Global.TabControl_Main.SelectedItem, MetroTabItem)

        ' An explicitly set module name wins; otherwise the tab header is used as the cadastre
        ' name.
        If IsNothing(strActModul) = True Then strActKatastername = Artkatastertab.Header Else strActKatastername = strActModul

        ' Strips the prefix, so a name such as "Kataster-Bäume" becomes "Bäume". The short name is
        ' the key for all later server lookups.
        strActKatasterShortName = Replace(strActKatastername, "Kataster-", "")
        Using connection As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase)
            MainPagePropertys.lngDBObjectID = SQLite.GetModulID(strActKatastername, connection)
        End Using

        Dim myJumpToID As Long = GetJumpToID()

        MainPagePropertys.strModulname = strActKatastername

        ' Hands the shared page properties and the standard toolbar buttons to common page setup
        ' code. Skipped arguments stay at their defaults.
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite,,,,, DDB_Help)

        Application.Current.Resources("Datagrid_HeaderBackground") = Default_Blue

        ' In single mode the page is the whole application, so undocking and closing the page are
        ' hidden.
        If boolSingleMode = True Then
            btnNotchOut.Visibility = Visibility.Collapsed
            btnClosePage.Visibility = Visibility.Collapsed
        End If

        Using myconnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ActObjectKatasterID = Kataster.GetObjectKatasterID(strActKatasterShortName, lngActClientID, myconnection)

            ' A cadastre ID of 0 means the module is not configured for this client. In single
            ' mode the application is closed; otherwise the tab is removed and setup stops.
            If ActObjectKatasterID = 0 Then
                If boolSingleMode = True Then
                    Await ShowMessageBox(CurrentWindow, "Keine KatasterID", "Das Modul hat noch keine KatasterID.")
                    CloseApplication()
                Else
                    Await ShowMessageBox(CurrentWindow, "Keine KatasterID", "Das Modul hat noch keine KatasterID.")
                    RemoveTabItem()
                    Exit Sub
                End If
            End If

            boolUseOwnObjectID = Kataster.GetIsOwnObjectID(strActKatasterShortName, lngActClientID, myconnection)
            ' With own object IDs enabled, the control field flagged OwnEObjectID = 1 is looked
            ' up. It stays 0 if no row matches, and if several rows match, the last one read wins.
            If boolUseOwnObjectID = True Then
                lngOwnObject_KontrollFieldID = 0
                strSQL = "SELECT tblObjectServerKontrollField.ObjectKontrollFieldID
                FROM tblObjectServerKontrollField
                WHERE (((tblObjectServerKontrollField.OwnEObjectID)=1) AND ((tblObjectServerKontrollField.KatasterName)=@KatasterName) AND ((tblObjectServerKontrollField.ClientID)=@ClientID))"
                Using command2 As SqlCommand = New SqlCommand(strSQL, myconnection)
                    command2.Parameters.AddWithValue("@KatasterName", strActKatasterShortName)
                    command2.Parameters.AddWithValue("@ClientID", lngActClientID)
                    Using dataReader2 As SqlDataReader = command2.ExecuteReader
                        While dataReader2.Read()
                            lngOwnObject_KontrollFieldID = dataReader2.GetValue(0)
                        End While
                    End Using
                End Using
            End If
        End Using

        ' Removes this module's short name from the list before CreateFlexiEinträge runs, so the
        ' list no longer holds it during that call.
        If LstCreateFlexiEinträge.Contains(strActKatasterShortName) Then
            LstCreateFlexiEinträge.Remove(strActKatasterShortName)
        End If
        CreateFlexiEinträge

        MainPagePropertys.lngSourceID = lngActSourceID

        DDButton.Items.Add(New MenuItem() With {.Header = "t"})

        ' Builds the grid for the module and source. A missing DataTable afterwards means the
        ' module has not been prepared for this user.
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID)
        MainPagePropertys.DGFlexi = UC_Flexi.GetDGMain()
        DTFlexi = UC_Flexi.GetDT

        If IsNothing(DTFlexi) = True Then
            If boolSingleMode = True Then
                Await ShowMessageBox(CurrentWindow, "Modul nicht gefunden", "Das Modul wurde noch nicht für Sie vorbereitet.")
                CloseApplication()
            Else
                RemoveTabItem()
                Exit Sub
            End If
        End If

        ' Each search control wraps its TextBox as the first child of its content; the handlers
        ' make typing drive the filtering.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
        AddHandler MainPagePropertys.DGFlexi.SelectionChanged, AddressOf DGrid_Flexi_SelectionChanged

        TxtSearch_Kategorien = UC_Search_Kategorien.Content.children(0)
        AddHandler TxtSearch_Kategorien.TextChanged, AddressOf TxtSearch_Kategorien_TextChanged

        ''' Kopfdaten
        Using connection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' The header-data controls are pulled out of their wrapper controls the same way and
            ' then wired to shared change handlers. The Objektart handler is attached before
            ' RefreshObjectArt fills the combo.
            txtObjectID = CType(UC_ObjectID.Content.children(0), TextBox)
            txtExternObjectID = CType(UC_ExternObjectID.Content.children(0), TextBox)

            AddHandler txtExternObjectID.TextChanged, AddressOf Txt_KopfdatenTextChanged

            cboObjektart = CType(UC_ObjectArt.Content.children(0), ComboBox)
            AddHandler cboObjektart.SelectionChanged, AddressOf Cbo_KopfdatenSelectionChanged
            RefreshObjectArt(connection)

            datLetztesKontrolldatum = CType(UC_LastVisitDate.Content.children(0), DatePicker)
            ' The last inspection date, inspection type, inspector, section, E/N coordinates and
            ' GPS string are display-only here. Their change handlers are still attached for the
            ' fields that update programmatically.
            datLetztesKontrolldatum.IsEnabled = False

            datNaechstesKontrolldatum = CType(UC_NextVisitDate.Content.children(0), DatePicker)
            AddHandler datNaechstesKontrolldatum.SelectedDateChanged, AddressOf DatePicker_SelectedDateChanged

            cboKontrollart = CType(UC_Kontrollart.Content.children(0), ComboBox)
            cboKontrollart.IsEnabled = False
            RefreshKontrollart(connection)

            cboKontrolleur = CType(UC_Kontrolleur.Content.children(0), ComboBox)
            cboKontrolleur.IsEnabled = False

            ' The role text is passed as one string, so the inspector combo also lists
            ' administrative staff when that option is on.
            If boolShowVerwaltungspersonal = True Then
                SetComboSource_Personaldaten(cboKontrolleur, "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, connection, "Personal','Verwaltung", Nothing, Nothing)
            Else
                SetComboSource_Personaldaten(cboKontrolleur, "NameVorname|Text", "NameVorname", "[Pers Nr]", lngActClientID, connection, "Personal", Nothing, Nothing)
            End If

            cboAbschnitt = CType(UC_Abschnitt.Content.children(0), ComboBox)
            cboAbschnitt.IsEnabled = False
            SetComboSource_NKAbschnitte(cboAbschnitt, "Abschnitt|Text", "Abschnitt", "NKAbschnittID", lngActClientID, connection)
            AddHandler cboAbschnitt.SelectionChanged, AddressOf Cbo_KopfdatenSelectionChanged

            txtLaengengrad = CType(UC_Längengrad.Content.children(0), TextBox)
            AddHandler txtLaengengrad.TextChanged, AddressOf Txt_KopfdatenTextChanged
            txtBreitengrad = CType(UC_Breitengrad.Content.children(0), TextBox)
            AddHandler txtBreitengrad.TextChanged, AddressOf Txt_KopfdatenTextChanged

            txtE = CType(UC_E.Content.children(0), TextBox)
            txtE.IsEnabled = False
            AddHandler txtE.TextChanged, AddressOf Txt_KopfdatenTextChanged
            txtN = CType(UC_N.Content.children(0), TextBox)
            txtN.IsEnabled = False
            AddHandler txtN.TextChanged, AddressOf Txt_KopfdatenTextChanged
            txtKM = CType(UC_KM.Content.children(0), TextBox)
            AddHandler txtKM.TextChanged, AddressOf Txt_KopfdatenTextChanged

            txtGPSString = CType(UC_GPSString.Content.children(0), TextBox)
            txtGPSString.IsEnabled = False
            AddHandler txtGPSString.TextChanged, AddressOf Txt_KopfdatenTextChanged

            ActObjectKatasterStandardID = Kataster.GetObjectKatasterStandardID(strActKatasterShortName, lngActClientID, connection)

            lngErsterfassungKontrollartID = Kataster.GetKontrollart_Ersterfassung(strActKatasterShortName, lngActClientID, connection)
            ' A missing initial-capture inspection type only produces a warning; initialization
            ' continues.
            If lngErsterfassungKontrollartID = 0 Then Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Kontrollart 'Ersterfassung' existiert noch nicht!")

            CheckKatasterColors(strActKatasterShortName, connection)
        End Using

        FillFieldIDTypes()
        LoadKMStation()

        UC_Map.Thread_LoadKatasterDictionary()

        LoadKatasterFields()

        ' Takes the generation from the initially selected row and starts the maximum generation
        ' at the same value.
        If IsNothing(MainPagePropertys.DGFlexi) = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                lngActGeneration = CType(MainPagePropertys.DGFlexi.SelectedItem("Akt_Generation"), Long)
                lngMaxGeneration = lngActGeneration
            End If
        End If

        ' In 2D the view is not rebuilt while geodata is drawn for the grid's ObjectIDs. The flag
        ' is cleared right after, so later calls rebuild it normally.
        If UC_Map.bool3D = False Then UC_Map.boolDontMakeView = True
        UC_Map.ShowGeodatenWithFlexi("ObjectID", MainPagePropertys.DGFlexi)
        UC_Map.boolDontMakeView = False

        If IsNothing(UC_Map.myMapView) = False Then
            If UC_Map.myMapView.GraphicsOverlays.Count > 0 Then
                ' Any earlier overlay timer is stopped before a new one is created. The new timer
                ' carries the sender in Tag, ticks every 2 ms, and LoadOLExtensions runs on its
                ' ticks.
                If TimerLoadOLExtensions IsNot Nothing Then TimerLoadOLExtensions.Stop()
                TimerLoadOLExtensions = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0, 0, 2)}

                TimerLoadOLExtensions.Start()

                AddHandler TimerLoadOLExtensions.Tick, AddressOf LoadOLExtensions
            End If
        End If

        ' Calls the menu handler directly to apply its default state without a real click.
        MI_Art_Click(Nothing, Nothing)

        ' A nonzero jump ID focuses that record; otherwise the saved auto filter is searched and
        ' applied.
        If myJumpToID <> 0 Then
            UC_Flexi.SetFocusonID(myJumpToID, 0, "", True)
        Else
            UC_Flexi.SearchAndGetAutoFilter()
        End If

        ' Hides the loading indicator and then clears boolAllowChanges as the very last step,
        ' after all controls have been filled.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30)
        MainPagePropertys.boolAllowChanges = False
    End Sub
End Class
