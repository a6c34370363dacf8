' Manages the records of the "tbl NK Abschnitte" table on a page. On initialisation it reorients
' the two geography columns, connects the controls to the shared page routines through
' MainPagePropertys, and fills the cost statistic and the inventory and tour lists for the current
' record. Selecting a grid row refills the fields and the map and restarts TimerSetData, and
' GoSetData queues reloads of tours, inventory and media for the selected ID. Save, save-and-next
' and deactivate all run through SaveWithoutLockScreen, which leaves its outcome in
' strCheckBeforeSave for the callers that await it. Each database read opens its own short-lived
' connection from the current server, database and user settings.
Imports System.ComponentModel
Imports MahApps.Metro
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls
Imports System.Net.Mail
Imports System.Globalization.CultureInfo
Imports System.Windows.Threading
Imports MahApps.Metro.Controls.Dialogs
Imports System.Linq
Imports ValtaRel.dinob.base


Public Class MainPage_Orte
    Inherits Page

    ''' <summary>
    ''' Shared page state. strTableIDField names the key column that grid selection, SetFields,
    ''' CopyFlexiRow and DeleteFlexiRow read, and lngAreaID is passed to SaveData and to the media
    ''' search.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(22) With {.lngSourceID = 10,
                                                                    .lngAreaID = 14,
                                                                    .strTableIDField = "NKAbschnittID",
                                                                    .ObjPage = Me}

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Table that SaveData writes to. Set_clsPOIInformations, ExecStartUpProcedures and the SQL in
    ''' this page name the same table directly, so a rename has to reach all of them.
    ''' </summary>
    Private strSaveTablename As String = "tbl NK Abschnitte"

    ''' <summary>
    ''' Passed to PageLoadStartParameter and restarted through SetPagePrecedureTimer on each
    ''' selection change. GoSetData stops it.
    ''' </summary>
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Outcome of the last save. It is empty when the save went through; otherwise it holds the
    ''' validation text or "save_abort". DeleteFlexiRow and btnSaveAndNext_Click read it after
    ''' awaiting the save.
    ''' </summary>
    Private strCheckBeforeSave As String = ""
    ''' <summary>
    ''' Inner controls of the wrapper user controls, resolved once in Page_Initialized.
    ''' SaveWithoutLockScreen reads them to build and write the composed name fields.
    ''' </summary>
    Public Save_cbo_Klasse As ComboBox
    Public Save_txt_Abschnitt As TextBox
    Public Save_txt_NKAbschnitt As TextBox
    Public Save_txt_Straße As TextBox
    Public Save_txt_Zwischen As TextBox

    Private BoolShowLineseries As Boolean = True
    ''' <summary>
    ''' When True, GetSQLString builds one cost total per year across all years; when False, it
    ''' builds monthly totals for lngActYear.
    ''' </summary>
    Private BoolShowAllYears As Boolean = True

    ''' <summary>
    ''' Order matters here. The geometry is reoriented before the page framework loads any data. The
    ''' Save_ references are taken after PageLoadStartParameter has run. The detail lists and the
    ''' statistic are filled last, for whatever lngActID holds at that point.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ExecStartUpProcedures()


        Call PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, , DDB_Help, True)

        ' Each wrapper user control hosts the real input as the first child of its content panel.
        ' A template change that moves that child breaks these casts.
        Save_txt_Abschnitt = UC_Abschnitt.Content.children(0)
        Save_txt_NKAbschnitt = UC_NKAbschnitt.Content.children(0)
        Save_txt_Straße = UC_Straße.Content.children(0)
        Save_cbo_Klasse = UC_Klasse.Content.children(0)
        Save_txt_Zwischen = UC_Zwischen.Content.children(0)

        Call SetBauobjekte()
        Call SetTouren()
        SetStatistik()

        ' Clears the main window's loading state only after all initial queries have returned.
        SetLoadingMainWindow(False, , 30)

    End Sub

    Private Sub ExecStartUpProcedures()
        'xxxxxxxx Aufgrund der Falscherientierung der Geopunktdaten aus der ArcGIs Datenbank
        'xxxxxxxx muss diese Prozedur, so lange angewendet werden, bis alle Datensätze mit
        'xxxxxxxx den korrigierten Punktdaten überspielt wurden.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Call clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeography", SQLConn)
            Call clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeographyArea", SQLConn)
        End Using
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    ''' <summary>
    ''' Fills four lookup combos for the current client. Only the Klasse and cost-centre sources are
    ''' also limited to lngActYear.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlConnection)
        SetValues.SetComboSource_Klasse(UC_Klasse.Content.children(0), "Kunde|Text", "Kunde", "Klasse", lngActClientID, SQLConn, lngActYear)
        SetValues.SetComboSource_Kostenstellen(UC_VerwKostStellID.Content.children(0), "KST|Text", "KST", "VerwKostenstID", lngActClientID, SQLConn, lngActYear)
        SetValues.SetComboSource_Betriebszweige(UC_BetriebsID.Content.children(0), "NameVorname|Text", "NameVorname", "BetriebsID", lngActClientID, SQLConn)
        SetValues.SetComboSource_Kunden(UC_Kunde.Content.children(0), "Name|Text", "Name", "Kundennummer", lngActClientID, SQLConn)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)


        ' When the page becomes visible, control goes to the shared visibility routine. When it is
        ' hidden, the Telematik update in the base library runs, not this page's own method of the
        ' same name.
        If CBool(e.NewValue) = True Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)

        Else
            Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Call cyneren.base.Telematik.UpdateTeleEinsatz_AliasStreets(SQLConn)
            End Using

        End If

    End Sub


    ''' <summary>
    ''' Runs the stored procedure without parameters on its own connection. The affected-row count
    ''' that ExecuteNonQuery returns is discarded.
    ''' </summary>
    Public Sub UpdateTeleEinsatz_AliasStreets()
        Dim sql As String = "EXEC tele_update_tblTeleEinsatz_setStreetStringWithAliasForUnprocessedIds"

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLComm As SqlCommand = New SqlCommand(sql, SQLConn)
                SQLComm.ExecuteNonQuery()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Shows the ten records with the highest total cost for lngActYear and lngActClientID. Ties
    ''' are ordered by section name.
    ''' </summary>
    Private Sub SetStatistik()
        Dim MyFillColor = clsThememanager.Color_Default_Green

        ' Each cost table is pre-summed per [Blatt Nr] in a subquery, so joining three of them
        ' cannot multiply rows. Example: a sheet with personnel 100 and material 50 and no device
        ' rows gives 100 + 50 + isnull(NULL,0) = 150, not a product of row counts.
        Dim sql As String = "Select TOP 10 [tbl NK Abschnitte].NKAbschnittID, [tbl Nachkalkulation].[NK-Abschnitt], isnull(Sum([tbl Nachk Personal].[Euro]),0)+isnull(Sum([tbl Nachk Material].[Euro]),0)+isnull(Sum([tbl Nachk Geräte].[Euro]),0) As Gesamt
        FROM((([tbl Nachkalkulation] INNER JOIN [tbl NK Abschnitte] ON ([tbl Nachkalkulation].[NK-Abschnitt] = [tbl NK Abschnitte].Abschnitt) And ([tbl Nachkalkulation].ClientID = [tbl NK Abschnitte].ClientID)) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Personal] GROUP BY [Blatt Nr]) AS [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Material] GROUP BY [Blatt Nr]) AS [tbl Nachk Material] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Material].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Geräte] GROUP BY [Blatt Nr]) AS [tbl Nachk Geräte] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Geräte].[Blatt Nr]
        GROUP BY [tbl NK Abschnitte].NKAbschnittID, [tbl Nachkalkulation].[NK-Abschnitt], [tbl Nachkalkulation].year, [tbl Nachkalkulation].ClientID
        HAVING((([tbl Nachkalkulation].year) = " & lngActYear & ") And (([tbl Nachkalkulation].ClientID)=" & lngActClientID & "))
        ORDER BY Gesamt DESC, [tbl Nachkalkulation].[NK-Abschnitt]"

        ' The ID, label and value column names passed here must match the aliases in the query
        ' above.
        UC_Statistik.SetStatistik(sql, "NKAbschnittID", "NK-Abschnitt", "Gesamt", 3, " €", 2, True)


    End Sub

    ''' <summary>
    ''' Copies only when nothing is pending. It switches to new mode, then refills the fields from
    ''' the record lngActID still points to, and boolCopy tells SaveData the save is a copy.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            btnNew_Click(Nothing, Nothing)
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert", "Green")

        End If
    End Sub

    Public Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Visibility is the guard for both button clicks and calls from CopyFlexiRow, so a
        ' collapsed New button blocks both paths.
        If btnNew.Visibility <> Windows.Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, UC_Klasse.Content.children(0), MTC)
            ShowPageSaveButton(True, Me, , btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi)

        End If
    End Sub


    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' A save that throws (e.g. no connection to the server) is reported as not saved.
        Try
            Await SaveWithoutLockScreen()
        Catch ex As Exception
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End Try
    End Sub


    ''' <summary>
    ''' boolAllowChanges is True only while this handler refreshes the fields and the map. Every
    ''' path through the handler, including the blocked one, sets it back to False at the end.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        MainPagePropertys.boolAllowChanges = True


        If MainPagePropertys.boolDontAllowSelectionChange Then

        Else
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' lngOldID records the selected row so that BtnAbort_Click can return to it after
                ' an aborted edit.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                SetFields(MainPagePropertys.strTableIDField, Me)

                UC_Map.ShowGeodatenWithFlexi("NKAbschnittID", MainPagePropertys.DGFlexi, "Karteninfo_")

            End If
            ' The slower detail loads (tours, inventory, media) are deferred to the timer instead
            ' of running on every selection change.
            SetPagePrecedureTimer(TimerSetData)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub

    Public Sub GoSetData(sender As Object, e As EventArgs)

        ' Stops the timer if it is running. The three loads are then queued on the dispatcher and
        ' run one after another on the UI thread, after this method returns.
        If TimerSetData.IsEnabled Then TimerSetData.Stop()

        Dispatcher.InvokeAsync(Sub()
                                   Call SetTouren()
                               End Sub)

        Dispatcher.InvokeAsync(Sub()
                                   Call SetBauobjekte()
                               End Sub)
        Dispatcher.InvokeAsync(Sub()
                                   UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, "", TabControl_More, False, True, True)
                               End Sub)

    End Sub

    ''' <summary>
    ''' Rebuilds the inventory list for the current client and record from the section name shared
    ''' by tblBestand. Each row becomes one element whose edit tag carries the code 97, the
    ''' Bestandsnr field and its value.
    ''' </summary>
    Private Sub SetBauobjekte()

        ' The panel is cleared before querying, so a failed query leaves it empty instead of
        ' showing stale entries.
        SP_Bauobjekte.Children.Clear()

        Dim sql As String

        sql = "SELECT tblBestand.Bauwerk, tblBestand.[Größe/Menge], tblBauwerke.Einheit, tblBestand.Bestandsnr
        FROM [tbl NK Abschnitte] INNER JOIN tblBestand ON [tbl NK Abschnitte].ClientID = tblBestand.ClientID AND [tbl NK Abschnitte].Abschnitt = tblBestand.Abschnitt INNER JOIN tblBauwerke ON tblBestand.ClientID = tblBauwerke.ClientID AND tblBestand.Bauwerk = tblBauwerke.Bauwerk
        WHERE ([tbl NK Abschnitte].ClientID = " & lngActClientID & ") AND ([tbl NK Abschnitte].NKAbschnittID = " & MainPagePropertys.lngActID & ")"
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using SQLCom As New SqlCommand(sql, SQLConn)
                Using SQLReader As SqlDataReader = SQLCom.ExecuteReader
                    Do While SQLReader.Read

                        Dim MyUc As New UC_ElementAssigned With {.UC_Title = SQLReader.GetValue(0),
                                                                 .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                 .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                                                 .UC_EditTag_Value = "97|Bestandsnr|" & SQLReader.GetValue(3) & "",
                                                                 .UC_SubTitle = "Größe/Menge: " & SQLReader.GetValue(1) & " " & Nz(SQLReader.GetValue(2), 0),
                                                                 .Margin = New Thickness(0, 5, 0, 5)}
                        SP_Bauobjekte.Children.Add(MyUc)


                    Loop
                End Using


            End Using


        End Using

        ' The tab title count and the no-data placeholder both come from the number of elements
        ' built above, so an empty result shows "Bestände (0)" together with the placeholder.
        DirectCast(mti_Bestand.Header, UC_TabItemHaeder).UC_Title = "Bestände (" & SP_Bauobjekte.Children.Count & ")"

        If SP_Bauobjekte.Children.Count = 0 Then
            UC_NoData.Visibility = Windows.Visibility.Visible
        Else
            UC_NoData.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tour list of the current record. A tour can link to the record through several
    ''' route rows. GROUP BY merges rows whose selected columns are all equal.
    ''' </summary>
    Private Sub SetTouren()

        SP_Touren.Children.Clear()

        Dim sql As String
        sql = "SELECT tblWDTouren.TourNr, tblWDTouren.TourName, tblWDTouren.TourBemerk, tblWDTouren.TourKM, tblWDTouren.Farbe, tblWDTourenStrecken.Einheit, tblWDTourenStrecken.Menge
        FROM (tblWDTouren INNER JOIN tblWDTourenStrecken ON tblWDTouren.TourID = tblWDTourenStrecken.TourID) INNER JOIN [tbl NK Abschnitte] ON tblWDTourenStrecken.Abschnitt = [tbl NK Abschnitte].Abschnitt AND tblWDTouren.ClientID = [tbl NK Abschnitte].ClientID
        GROUP BY [tbl NK Abschnitte].NKAbschnittID, tblWDTouren.TourNr, tblWDTouren.TourName, tblWDTouren.TourBemerk, tblWDTouren.TourKM, tblWDTouren.Farbe, tblWDTourenStrecken.Einheit, tblWDTourenStrecken.Menge
        HAVING ((([tbl NK Abschnitte].NKAbschnittID)=" & MainPagePropertys.lngActID & "))"

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using SQLCom As New SqlCommand(sql, SQLConn)
                Using SQLReader As SqlDataReader = SQLCom.ExecuteReader
                    Do While SQLReader.Read


                        ' Starts from the light default colour. If the Farbe value cannot be
                        ' converted, the exception is swallowed and the element keeps the default.
                        Dim MyBrush As SolidColorBrush = New Media.BrushConverter().ConvertFromString("#f8f7fa")
                        Try
                            MyBrush = New Media.BrushConverter().ConvertFromString(Nz(SQLReader.GetValue(4), "#f8f7fa"))
                        Catch

                        End Try

                        Dim MyUc As New UC_ElementAssigned With {.UC_Title = SQLReader.GetValue(1),
                                                                 .UC_IsEditDDBVisibility = Visibility.Collapsed,
                                                                  .UC_EditTag_Value = "98|TourName|" & SQLReader.GetValue(1) & "",
                                                                 .UC_ElementBackground = MyBrush,
                                                             .UC_SubTitle = "Größe/Menge: " & SQLReader.GetValue(6) & " " & Nz(SQLReader.GetValue(5), 0),
                                                             .Margin = New Thickness(0, 5, 0, 5)}
                        SP_Touren.Children.Add(MyUc)


                    Loop
                End Using


            End Using


        End Using

        ' The title count and the placeholder follow the same rule as the inventory tab.
        DirectCast(mti_Touren.Header, UC_TabItemHaeder).UC_Title = "Touren (" & SP_Touren.Children.Count & ")"

        If SP_Touren.Children.Count = 0 Then
            UC_NoData_Touren.Visibility = Windows.Visibility.Visible
        Else
            UC_NoData_Touren.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Accessors for the grid, map and flexi control, for callers outside the page.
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

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)

    End Sub

    Private Sub btn_EditBauobjekte_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(97, "")
    End Sub

    Private Sub btn_EditTouren_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(98, "")
    End Sub

    ''' <summary>
    ''' Describes for the map how this table stores its geometry: no X/Y or geostring columns, only
    ''' the geography type column NKGeography, keyed by NKAbschnittID. The object is late-bound, and
    ''' the same instance is returned.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos)

        clsInfos.HasXY = False
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True

        clsInfos.MustXYUmrechnen = False
        clsInfos.strMainTable = "tbl NK Abschnitte"
        clsInfos.strMainIDField = "NKAbschnittID"
        clsInfos.strTableField_Y = ""
        clsInfos.strTableField_X = ""
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = "NKGeography"

        Return clsInfos
    End Function

    ''' <summary>
    ''' Keeps only the comma-separated parts that parse as Long. Example: "12, x,7" gives "12,7",
    ''' because " x" fails TryParse and the leading space in " 7" is allowed. Only the numbers
    ''' rebuilt from the parsed values reach the IN list.
    ''' </summary>
    Private Async Function GetSQLString(strIn As String, SQLConn As SqlConnection) As Task(Of SqlDataReader)

        Dim lstIDs As New List(Of String)
        For Each strID As String In Split(strIn, ",")
            Dim lngID As Long
            If Long.TryParse(strID, lngID) Then lstIDs.Add(CStr(lngID))
        Next
        Dim strIDs As String = String.Join(",", lstIDs)

        Dim sql As String

        ' The all-years branch groups by year and spans every year. The other branch joins the
        ' calendar table on Datum, groups by month for lngActYear only, and orders by month
        ' number, not month name.
        If BoolShowAllYears Then
            sql = "SELECT [tbl NK Abschnitte].NKAbschnittID, [tbl Nachkalkulation].[NK-Abschnitt], [tbl Nachkalkulation].Year, isnull(Sum([tbl Nachk Personal].[Euro]),0)+isnull(Sum([tbl Nachk Material].[Euro]),0)+isnull(Sum([tbl Nachk Geräte].[Euro]),0) AS Gesamt
            FROM ((([tbl Nachkalkulation] INNER JOIN [tbl NK Abschnitte] ON ([tbl Nachkalkulation].ClientID = [tbl NK Abschnitte].ClientID) AND ([tbl Nachkalkulation].[NK-Abschnitt] = [tbl NK Abschnitte].Abschnitt)) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Personal] GROUP BY [Blatt Nr]) AS [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Material] GROUP BY [Blatt Nr]) AS [tbl Nachk Material] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Material].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Geräte] GROUP BY [Blatt Nr]) AS [tbl Nachk Geräte] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Geräte].[Blatt Nr]
            GROUP BY [tbl Nachkalkulation].[NK-Abschnitt], [tbl Nachkalkulation].Year, [tbl Nachkalkulation].ClientID, [tbl NK Abschnitte].NKAbschnittID
            HAVING ((([tbl Nachkalkulation].ClientID)=" & lngActClientID & ") AND (([tbl NK Abschnitte].NKAbschnittID) in (" & strIDs & ")))
            ORDER BY [tbl Nachkalkulation].[NK-Abschnitt], [tbl Nachkalkulation].Year"
        Else
            sql = "SELECT [tbl NK Abschnitte].NKAbschnittID, [tbl Nachkalkulation].[NK-Abschnitt], tblKalenderdetails.MonthName, IsNull(Sum([tbl Nachk Personal].[Euro]),0)+IsNull(Sum([tbl Nachk Material].[Euro]),0)+IsNull(Sum([tbl Nachk Geräte].[Euro]),0) AS Gesamt
            FROM tblKalenderdetails INNER JOIN (((([tbl Nachkalkulation] INNER JOIN [tbl NK Abschnitte] ON ([tbl Nachkalkulation].[NK-Abschnitt] = [tbl NK Abschnitte].Abschnitt) AND ([tbl Nachkalkulation].ClientID = [tbl NK Abschnitte].ClientID)) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Personal] GROUP BY [Blatt Nr]) AS [tbl Nachk Personal] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Material] GROUP BY [Blatt Nr]) AS [tbl Nachk Material] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Material].[Blatt Nr]) LEFT JOIN (SELECT [Blatt Nr], Sum(Euro) AS Euro FROM [tbl Nachk Geräte] GROUP BY [Blatt Nr]) AS [tbl Nachk Geräte] ON [tbl Nachkalkulation].[Blatt Nr] = [tbl Nachk Geräte].[Blatt Nr]) ON tblKalenderdetails.Date = [tbl Nachkalkulation].Datum
            GROUP BY [tbl NK Abschnitte].NKAbschnittID, [tbl Nachkalkulation].[NK-Abschnitt], tblKalenderdetails.MonthName, [tbl Nachkalkulation].ClientID, [tbl Nachkalkulation].Year, tblKalenderdetails.Month
            HAVING ((([tbl NK Abschnitte].NKAbschnittID) In (" & strIDs & ")) AND (([tbl Nachkalkulation].ClientID)=" & lngActClientID & ") AND (([tbl Nachkalkulation].Year)=" & lngActYear & "))
            ORDER BY [tbl Nachkalkulation].[NK-Abschnitt], tblKalenderdetails.Month"
        End If

        Using SQLCom As New SqlCommand(sql, SQLConn)
            Return SQLCom.ExecuteReader
        End Using

    End Function

    ''' <summary>
    ''' Deactivates rather than deletes. It sets the IsDeleted field to "1" and saves through the
    ''' normal path, then removes the affected IDs from the Merkliste.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()

        If Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0) Then

            ' The selected IDs are collected before the save, while the grid selection still holds
            ' the rows being deactivated.
            Dim lstIDs As New List(Of Long)
            For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                lstIDs.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField))
            Next

            UC_IsDeleted.Content.children(0).text = "1"
            Try
                Await SaveWithoutLockScreen()
            Catch ex As Exception
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
                Exit Sub
            End Try
            ' A save that stopped or stored nothing leaves the records on the Merkliste.
            If Len(strCheckBeforeSave) > 0 Then Exit Sub

            For i As Integer = 0 To lstIDs.Count - 1
                ' Only IDs present on the Merkliste are removed. The list view is reloaded after
                ' each removal, not once at the end.
                If MainPagePropertys.lstMerkliste.Contains(lstIDs(i)) Then
                    MainPagePropertys.lstMerkliste.Remove(lstIDs(i))
                    UC_Flexi.ReloadMerkliste()
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation only when changes are pending. It then restores the buttons and
    ''' returns to lngOldID, the row selected before editing.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)

        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            If Not Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) Then Exit Sub
        End If

        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)

    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    ''' <summary>
    ''' The flag makes SaveWithoutLockScreen carry the locked fields into lstCheckChanges. The
    ''' fields are reset for a new entry only when the save left strCheckBeforeSave empty.
    ''' </summary>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)

        MainPagePropertys.boolSaveAndNext = True
        Await SaveWithoutLockScreen()

        If Len(strCheckBeforeSave) = 0 Then
            ' Unlike the call in btnNew_Click, this reset passes True, which follows a save that
            ' kept the locked field values as pending changes.
            SetFields_ToNew(Me, True, UC_Klasse.Content.children(0), MTC, Nothing)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If

    End Sub

    ''' <summary>
    ''' Validates, checks for duplicate names, composes the derived name fields, then saves. On a
    ''' validation error, a duplicate, a rejected mass change or a save that stored nothing it
    ''' returns early with strCheckBeforeSave non-empty.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task

        ' Plausibility check comes first. The save stops before any connection is opened if it
        ' reports text.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)

        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            MainPagePropertys.boolSaveAndNext = False
            Exit Function
        End If

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            ' New records are always checked for duplicates. Existing ones are checked only when a
            ' changed control belongs to one of the three listed column IDs.
            Dim boolCheckDouble As Boolean = True

            If Not MainPagePropertys.boolNew Then
                boolCheckDouble = False
                For i As Integer = 0 To MainPagePropertys.lstCheckChanges.Count - 1
                    ' The column ID is found by walking three parents up from the changed control
                    ' to its StackPanel, whose first child is the title block. A different nesting
                    ' depth breaks this cast.
                    Dim lngColumnID As Long = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_ColumnID
                    Select Case lngColumnID
                        Case "1574312433", "810759559", "1064809148"
                            boolCheckDouble = True
                            Exit For
                    End Select
                Next
            End If

            If boolCheckDouble Then

                Dim sql As String = "SELECT [tbl NK Abschnitte].Abschnitt
                FROM [tbl NK Abschnitte]
                WHERE ((([tbl NK Abschnitte].Abschnitt)=@Abschnitt) AND (([tbl NK Abschnitte].ClientID)=" & lngActClientID & "))"

                Dim SQLCom As New SqlCommand(sql, SQLConn)
                ' The checked name is composed exactly as it is written below: Klasse, one space,
                ' Zwischen, two spaces, NKAbschnitt. For example, "A", "B" and "C" give "A B  C".
                ' Both compositions must stay identical for the check to find duplicates.
                SQLCom.Parameters.AddWithValue("@Abschnitt", Save_cbo_Klasse.Text & " " & Save_txt_Zwischen.Text & "  " & Save_txt_NKAbschnitt.Text)
                Dim SQLReader As SqlDataReader = SQLCom.ExecuteReader

                If SQLReader.HasRows Then
                    Await ShowMessageBox(CurrentWindow, "Doppelter Wert gefunden", "Der Speichervorgang kann nicht abgeschlossen werden.", "Ok", "", "", "", 0)
                    SQLReader.Close()
                    strCheckBeforeSave = "save_abort"
                    Exit Function
                End If

                SQLReader.Close()

            End If

            ' The mass-change confirmation applies only to edits of existing records, using the
            ' grid selection and the pending changes.
            If Not MainPagePropertys.boolNew AndAlso Not CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) Then
                strCheckBeforeSave = "save_abort"
                Exit Function
            End If

            ' The derived name and street fields are written into their controls before SaveData
            ' runs, so the values are in place when it runs.
            Save_txt_Abschnitt.Text = Save_cbo_Klasse.Text & " " & Save_txt_Zwischen.Text & "  " & Save_txt_NKAbschnitt.Text
            Save_txt_Straße.Text = Save_cbo_Klasse.Text

            Dim lngNewID As Long = SaveData(strSaveTablename, MainPagePropertys.strTableIDField, MainPagePropertys.lngActID, MainPagePropertys.boolNew, MainPagePropertys.boolCopy, MainPagePropertys.lngAreaID, MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)

            ' Nothing saved: edit mode and the pending changes stay, and save-and-next keeps the input.
            If lngNewID <= 0 Then
                ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
                strCheckBeforeSave = "save_abort"
                MainPagePropertys.boolSaveAndNext = False
                Exit Function
            End If

            ' On save-and-next, the locked fields returned by SetFields_NoticeLockFields replace
            ' the pending changes, so the next new record starts with them. Otherwise the list is
            ' emptied.
            If MainPagePropertys.boolSaveAndNext Then
                Dim lstLockFields As List(Of Object) = SetFields_NoticeLockFields(Me)
                MainPagePropertys.lstCheckChanges.Clear()
                For i As Integer = 0 To lstLockFields.Count - 1
                    MainPagePropertys.lstCheckChanges.Add(lstLockFields(i))
                Next
            Else
                MainPagePropertys.lstCheckChanges.Clear()
            End If

            MainPagePropertys.boolNew = False
            SetFields_LockVisibility(Visibility.Collapsed, Me)
            ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)

            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)

        End Using

        ' Reached only when the Using block completes without an early exit.
        MainPagePropertys.boolSaveAndNext = False

    End Function

End Class
