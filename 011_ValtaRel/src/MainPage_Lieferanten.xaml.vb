' Code-behind for a supplier master-data page. At start-up it moves contact names held in a
' supplier column into the contact table, then hands the page's shared controls to the common page
' helpers. Selecting a grid row stores the row's ID in MainPagePropertys.lngActID and passes
' TimerSetData on, and GoSetData later loads media, contact cards and the favourite marker for
' that ID. Saving, deactivating and restoring all run through SaveWithoutLockScreen, which
' validates the fields, runs the dependency procedure for each selected row and sends changed
' column values as a table-valued parameter to an insert or update stored procedure. The flags
' boolNew, boolSaveAndNext and boolDelete and the list lstCheckChanges on MainPagePropertys are
' the shared state that decides which save branch runs.
Imports ClosedXML.Excel
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.ComponentModel
Imports cyneren.base
Public Class MainPage_Lieferanten
    ''' <summary>
    ''' Shared state for this page. strTableIDField names the grid column read as each row's ID, and
    ''' lngAreaID is passed to the media search and the favourite image lookup.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(69) With {.lngSourceID = 15, .lngAreaID = 27, .strTableIDField = "LieferantJD", .ObjPage = Me}
    ''' <summary>
    ''' Delay timer handed to PageLoadStartParameter and, on each selection change, to
    ''' SetPagePrecedureTimer. GoSetData stops it before it queues the detail loading.
    ''' </summary>
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}
    ''' <summary>
    ''' Holds the last validation text from SaveWithoutLockScreen, or "save_abort" when the
    ''' mass-change prompt was declined. btnSaveAndNext_Click shows its own failure status only when
    ''' this is empty, so the user is not told twice.
    ''' </summary>
    Private strCheckBeforeSave As String = ""

#Region "Page Loading"

    ''' <summary>
    ''' The contact migration and geography check run before PageLoadStartParameter binds the
    ''' controls. The contact search box is the first child of UC_Search_Ansprechpartner's content
    ''' and is hooked to the debounced search handler.
    ''' </summary>
    Private Sub Page_Initialized(ByVal sender As Object, ByVal e As System.EventArgs)
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, UC_Search.Content.children(0), MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        TxtSearch_Ansprechpartner = UC_Search_Ansprechpartner.Content.children(0)
        AddHandler TxtSearch_Ansprechpartner.TextChanged, AddressOf TxtSearch_TextChanged
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    ''' <summary>
    ''' Loads the stored settings for the module named in strActModul.
    ''' </summary>
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub
    ''' <summary>
    ''' For the current client, each supplier row with a non-empty AnsprechPartner text gets that
    ''' name inserted into tblLieferantenAnsprech, and the supplier column is then set to NULL. A
    ''' supplier whose name already exists as a contact for that supplier is skipped completely, so
    ''' the name is not inserted twice and that supplier keeps its column text.
    ''' </summary>
    Private Sub ExecStartUpProcedures()
        '###################################################################################################################################
        'Update der (hoffentlich nun leeren) Lieferantendatenbank------------------------------------------------------------------------------
        '###################################################################################################################################
        Dim CChangeAnsprechpartner = "SELECT AnsprechPartner, LieferantJD FROM tblLieferanten
        WHERE ClientID=@ClientID and AnsprechPartner is not null and LEN(AnsprechPartner) > 0"
        ' The outer reader stays open while the nested commands run on the same connection, so
        ' this connection has to allow multiple active result sets, or the inner ExecuteReader and
        ' ExecuteNonQuery calls throw.
        Using SQLConnLieferanten = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommLieferanten As New SqlClient.SqlCommand(CChangeAnsprechpartner, SQLConnLieferanten)
                SQLCommLieferanten.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReaderLieferanten = SQLCommLieferanten.ExecuteReader
                    While SQLReaderLieferanten.Read
                        Dim strAnsprechpartner As String = SQLReaderLieferanten("AnsprechPartner")
                        Dim lngLieferantJD As Long = SQLReaderLieferanten("LieferantJD")
                        ' The query variable is reused for the per-row check of whether this
                        ' supplier already has a contact with exactly this name.
                        CChangeAnsprechpartner = "SELECT AnsprechJD FROM tblLieferantenAnsprech WHERE LieferantJD=@LieferantJD and AnsprechPartner=@Ansprechpartner"
                        Using SQLCommQuery As New SqlClient.SqlCommand(CChangeAnsprechpartner, SQLConnLieferanten)
                            SQLCommQuery.Parameters.AddWithValue("@LieferantJD", lngLieferantJD)
                            SQLCommQuery.Parameters.AddWithValue("@Ansprechpartner", strAnsprechpartner)
                            Using SQLReaderQuery = SQLCommQuery.ExecuteReader
                                ' When a match exists, Continue While leaves the nested Using
                                ' blocks, which disposes the inner reader and command, and skips
                                ' both the insert and the clearing update.
                                If SQLReaderQuery.HasRows = True Then
                                    Continue While
                                End If
                            End Using 'sqlreaderquery
                        End Using 'sqlcommandquery
                        ' The name is wrapped in single quotes with inner quotes doubled before it
                        ' goes to SQL.InsertInto. For example, O'Neil becomes 'O''Neil'. The
                        ' supplier ID is passed as its numeric text without quotes.
                        Dim dctValue As New Dictionary(Of String, String) From {
                            {"Ansprechpartner", "'" & Replace(strAnsprechpartner, "'", "''") & "'"},
                            {"LieferantJD", lngLieferantJD}}
                        SQL.InsertInto("tblLieferantenAnsprech", dctValue, SQLConnLieferanten)

                        ' Clearing the column after the insert means the supplier no longer
                        ' matches the outer SELECT, so the next start-up does not pick it up
                        ' again.
                        CChangeAnsprechpartner = "UPDATE [tblLieferanten] SET  [AnsprechPartner] = NULL WHERE [tblLieferanten].[LieferantJD] = @LieferantJD"
                        Using SQLCommQuery As New SqlClient.SqlCommand(CChangeAnsprechpartner, SQLConnLieferanten)
                            SQLCommQuery.Parameters.AddWithValue("@LieferantJD", lngLieferantJD)
                            SQLCommQuery.ExecuteNonQuery()
                        End Using 'sqlCommandQuery
                    End While
                End Using 'sqlreaderLieferanten
            End Using 'sqlCommand
        End Using 'sqlconn
        ' After the migration connection is closed, a fresh connection passes the table name and
        ' its Geography column to clsGEO.CheckAndReorientGeotypes.
        Using SQLConnValtaRel = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            clsGEO.CheckAndReorientGeotypes("tblLieferanten", "Geography", SQLConnValtaRel)
        End Using
    End Sub
    ''' <summary>
    ''' Refreshes the favourite marker for the current record in this page's area. GoSetData queues
    ''' it on the dispatcher after the contact list.
    ''' </summary>
    Private Sub CheckFavImage()
        UC_FavPic.SetImage(MainPagePropertys.lngActID, MainPagePropertys.lngAreaID, "", Nothing)
    End Sub

#End Region

#Region "Page Visibility"

    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
    End Sub
    ''' <summary>
    ''' Only the change to visible is handled; becoming hidden does nothing here.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

#End Region

#Region "Edit Buttons"

    ''' <summary>
    ''' Does nothing while the button is collapsed, so CopyFlexiRow's call with Nothing arguments
    ''' enters new mode only when the button is shown. Setting boolNew makes SaveWithoutLockScreen
    ''' take the insert branch and makes btnAddAnsprechpartner_Click refuse to add contacts.
    ''' </summary>
    Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        If btnNew.Visibility <> Visibility.Collapsed Then
            MainPagePropertys.boolNew = True
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

#End Region

#Region "Set Data"


    ''' <summary>
    ''' Returns the ID of the record currently shown, as set by the selection handler.
    ''' </summary>
    Public Function GetActID() As Int64
        Return MainPagePropertys.lngActID
    End Function
    'Hier wird der Datensatz für die Vorschau bestimmt
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges is True only while this handler runs, so any field updates that
        ' SetFields and the map trigger happen while it is set. It is reset at the end, even when
        ' the guard below skips everything.
        MainPagePropertys.boolAllowChanges = True

        ' While boolDontAllowSelectionChange is set, the selection is ignored: the ID, the fields,
        ' the map and the detail timer all keep their previous state.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' The ID is read from the selected row's column named by strTableIDField. It is
                ' also copied to lngOldID so that BtnAbort_Click can return to this record after
                ' an aborted new entry.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(
                    MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
                SetFields(MainPagePropertys.strTableIDField, Me, "", 0, "", True)
                ' The map is refreshed from the whole grid only when UC_Map has not been told to
                ' skip building its view.
                If UC_Map.boolDontMakeView = False Then
                    UC_Map.ShowGeodatenWithFlexi(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, "Karteninfo_")
                End If
            End If
            ' Media, contacts and the favourite marker are loaded in GoSetData, not here. Only the
            ' timer is passed on, so this handler itself does no more database work for them.
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub
    ''' <summary>
    ''' The three InvokeAsync calls run in queue order after the current dispatcher work: media,
    ''' then contacts, then favourite. Each reads lngActID when it runs, not when it was queued.
    ''' </summary>
    Public Sub GoSetData(sender As Object, e As System.EventArgs)
        If TimerSetData.IsEnabled = True Then TimerSetData.Stop()
        Me.Dispatcher.InvokeAsync(New Action(Sub()
                                                 UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, True, True)
                                             End Sub))
        Me.Dispatcher.InvokeAsync(New Action(Sub() SetAnsprechpartner()))
        Me.Dispatcher.InvokeAsync(New Action(Sub() CheckFavImage()))
    End Sub
    ''' <summary>
    ''' Rebuilds the contact cards for lngActID from scratch. Clearing first means a reload after an
    ''' edit or delete never shows stale cards.
    ''' </summary>
    Private Sub SetAnsprechpartner()
        SP_Ansprechpartner.Children.Clear()

        ' The GROUP BY lists every selected column plus the supplier ID, and HAVING limits the
        ' groups to the current supplier. Duplicate identical rows therefore collapse into one
        ' card. The ID is concatenated into the text as a number.
        Dim CSQLString = "SELECT AnsprechAnrede, AnsprechAbteilung, tblLieferantenAnsprech.AnsprechPartner, AnsprechTel, AnsprechTel2, AnsprechMail, AnsprechFax, AnsprechJD
        FROM tblLieferantenAnsprech INNER JOIN tblLieferanten ON tblLieferantenAnsprech.LieferantJD = tblLieferanten.LieferantJD
        GROUP BY tblLieferanten.LieferantJD, AnsprechAnrede, AnsprechAbteilung, tblLieferantenAnsprech.AnsprechPartner, AnsprechTel, AnsprechTel2, AnsprechMail, AnsprechFax, AnsprechJD
        HAVING (((tblLieferanten.LieferantJD)=" & MainPagePropertys.lngActID & "))"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(CSQLString, SQLConn)
                Using dr = SQLComm.ExecuteReader
                    While dr.Read()
                        ' Ordinals 0 to 6 follow the SELECT order: salutation, department, name,
                        ' phone, second phone, mail and fax. AnsprechJD is read by name further
                        ' down.
                        Dim strAnrede As String = Nz(dr.GetValue(0), Nothing)
                        Dim strAbteilung As String = Nz(dr.GetValue(1), Nothing)
                        Dim strAnsprechpartner As String = Nz(dr.GetValue(2), Nothing)
                        Dim strTelefon As String = Nz(dr.GetValue(3), Nothing)
                        Dim strTelefon2 As String = Nz(dr.GetValue(4), Nothing)
                        Dim strMail As String = Nz(dr.GetValue(5), Nothing)
                        Dim strFax As String = Nz(dr.GetValue(6), Nothing)

                        ' Trim removes the gap when the salutation is empty. For example,
                        ' salutation "Herr", name "Maier" and department "Einkauf" give "Herr
                        ' Maier (Einkauf)", while an empty salutation gives just "Maier
                        ' (Einkauf)".
                        Dim strTitle = Trim(strAnrede & " " & strAnsprechpartner)
                        If Len(strAbteilung) > 0 Then strTitle = strTitle & " (" & strAbteilung & ")"
                        Dim strSubTitle As String = ""
                        ' The subtitle collects the phone, mobile, mail and fax lines that are
                        ' present, with a line break only between two present parts. For example,
                        ' with no phone but a mobile and a fax, the result is "Mobil: …" followed
                        ' by a line break and "Fax: …", with no leading break.
                        If Len(strTelefon) > 0 Then strSubTitle = "Telefon: " & strTelefon
                        If Len(strTelefon2) > 0 Then
                            If Len(strSubTitle) > 0 Then
                                strSubTitle = strSubTitle & vbNewLine & "Mobil: " & strTelefon2
                            Else
                                strSubTitle = strSubTitle & "Mobil: " & strTelefon2
                            End If
                        End If
                        If Len(strMail) > 0 Then
                            If Len(strSubTitle) > 0 Then
                                strSubTitle = strSubTitle & vbNewLine & "Mail: " & strMail
                            Else
                                strSubTitle = strSubTitle & "Mail: " & strMail
                            End If
                        End If
                        If Len(strFax) > 0 Then
                            If Len(strSubTitle) > 0 Then
                                strSubTitle = strSubTitle & vbNewLine & "Fax: " & strFax
                            Else
                                strSubTitle = strSubTitle & "Fax: " & strFax
                            End If
                        End If
                        ' strSubTitle starts as an empty string and is only ever appended to, so
                        ' Trim runs on every card and removes any outer spaces that came from the
                        ' stored values.
                        If Not IsNothing(strSubTitle) Then strSubTitle = Trim(strSubTitle)

                        ' Each card shows the title and contact lines with a light-blue
                        ' background, a person icon, no border and an edit dropdown.
                        Dim MyNewElement As New UC_ElementAssigned With {.UC_Title = strTitle, .UC_SubTitle = strSubTitle, .Margin = New Thickness(0, 5, 0, 5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_ShowMouseOverEffect = True, .UC_ElementBackground = FindResource("Default_Blue_Light")}
                        MyNewElement.UC_IsImageVisibility = Visibility.Visible
                        MyNewElement.UC_ImageSource = "pack://application:,,,/ValtaRel;component/Medien/Images/account_gray_16px.png"
                        MyNewElement.UC_ImageHeight = 14
                        MyNewElement.UC_IsBorderVisibility = Visibility.Collapsed
                        ' The dropdown holds an Edit and a Delete item, both tagged with the
                        ' contact's AnsprechJD. The card's own Tag gets the same ID, so
                        ' MI_Edit_Click works with either the menu item or the card as its sender,
                        ' since it reads only sender.tag.
                        With DirectCast(MyNewElement.ObjDDB, ItemsControl)
                            .Items.Clear()
                            Dim NewDDI_Edit As New MenuItem() With {
                               .Header = "Editieren",
                               .Template = DirectCast(FindResource("Template_DDBMenuItem_Edit"), ControlTemplate),
                               .Tag = Nz(dr("AnsprechJD"), Nothing)
                            }
                            .Items.Add(NewDDI_Edit)
                            Dim NewDDI_Delete As New MenuItem() With {
                                    .Header = "Löschen",
                                    .Template = DirectCast(FindResource("Template_DDBMenuItem_Delete"), ControlTemplate),
                            .Tag = Nz(dr("AnsprechJD"), Nothing)
                            }
                            .Items.Add(NewDDI_Delete)
                            MyNewElement.Tag = NewDDI_Edit.Tag
                            AddHandler NewDDI_Edit.Click, AddressOf MI_Edit_Click
                            AddHandler NewDDI_Delete.Click, AddressOf MI_Delete_Click

                        End With
                        ' Clicking anywhere on the card opens the same contact editor as the Edit
                        ' menu item. The MouseDown arguments fit the RoutedEventArgs handler
                        ' through VB's relaxed delegate conversion.
                        AddHandler MyNewElement.MouseDown, AddressOf MI_Edit_Click
                        SP_Ansprechpartner.Children.Add(MyNewElement)
                    End While
                End Using
            End Using
        End Using
        ' The tab header count includes every card built, including those a search has collapsed,
        ' because Search only changes visibility. The no-data hint appears only when the supplier
        ' has no contacts at all.
        DirectCast(mti_Ansprechpartner.Header, UC_TabItemHaeder).UC_Title = "Ansprechpartner (" & SP_Ansprechpartner.Children.Count & ")"
        If SP_Ansprechpartner.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

#Region "Get Controls"


    ''' <summary>
    ''' Accessors that expose the grid host, map control and main grid to code outside the page.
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

#End Region

#Region "Help and Notes"

    ''' <summary>
    ''' Opens the personal-note function for this page's database object ID.
    ''' </summary>
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    ''' <summary>
    ''' Fills the help dropdown with the user's own notes.
    ''' </summary>
    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

#End Region

#Region "Copy Datasets"

    ''' <summary>
    ''' Runs only when there are no pending changes, so an unsaved edit is never overwritten by the
    ''' copy.
    ''' </summary>
    Public Sub CopyFlexiRow()
        If MainPagePropertys.lstCheckChanges.Count = 0 Then
            ' The selected index is kept before btnNew_Click because switching to new mode resets
            ' the fields and grid. The index is restored afterwards, so SetFields can refill the
            ' new, unsaved record from the row that was selected.
            Dim lngCopyPosition As Int64 = MainPagePropertys.DGFlexi.SelectedIndex
            btnNew_Click(Nothing, Nothing)
            MainPagePropertys.DGFlexi.SelectedIndex = lngCopyPosition
            ' The selection handler passes 0 in this argument, whereas here lngActID is passed, so
            ' the fields come from the copied record while boolNew stays True. The next save is
            ' therefore an insert.
            SetFields(MainPagePropertys.strTableIDField, Me, "", MainPagePropertys.lngActID, "", True)
            MainPagePropertys.boolCopy = True
            ShowStatusInfo("Datensatz kopiert!", "Green", 1, False)
        End If
    End Sub

#End Region

#Region "Search"

    ''' <summary>
    ''' Set in Page_Initialized to the inner TextBox of UC_Search_Ansprechpartner.
    ''' </summary>
    Private TxtSearch_Ansprechpartner As TextBox
    Private TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Debounce: every keystroke stops the pending timer and starts a new one, so only the last
    ''' change triggers a search. An empty box uses a zero interval, so clearing the search shows
    ''' all cards on the next dispatcher pass, while text waits one second.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch_Ansprechpartner.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' The timer is stopped on its first tick, so each debounce produces exactly one Search call.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on the title or subtitle. For example, "mai" matches "Herr
    ''' Maier". VB InStr returns 1 for an empty search string, so an empty box makes every card
    ''' visible.
    ''' </summary>
    Private Sub Search()
        If Not IsNothing(TxtSearch_Ansprechpartner) Then
            ' The loop variable is typed as UC_ElementAssigned, which holds because
            ' SetAnsprechpartner adds only that type to this panel.
            For Each ActElement As UC_ElementAssigned In SP_Ansprechpartner.Children
                If InStr(ActElement.UC_Title.ToLower, TxtSearch_Ansprechpartner.Text.ToLower) > 0 Or InStr(ActElement.UC_SubTitle.ToLower, TxtSearch_Ansprechpartner.Text.ToLower) > 0 Then
                    ActElement.Visibility = Visibility.Visible
                Else
                    ActElement.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

#End Region

#Region "clsPOI related subs"

    ''' <summary>
    ''' Describes where this page keeps its geodata for the POI loader: no X/Y or geostring columns,
    ''' only a geography-type column named Geography in tblLieferanten, keyed by LieferantJD. The
    ''' untyped parameter is filled through late binding and the same object is returned.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos)
        'Setzen der Informationen zur Tabelle etc, welches geladen werden soll.
        clsInfos.HasXY = False
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = False
        clsInfos.strMainTable = "tblLieferanten"
        clsInfos.strMainIDField = "LieferantJD"
        clsInfos.strTableField_Y = ""
        clsInfos.strTableField_X = ""
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = "Geography"
        Return clsInfos
    End Function

#End Region

#Region "Costs"

    ''' <summary>
    ''' Builds a two-column header. The text takes the remaining width and is cut with an ellipsis,
    ''' while the amount sits right-aligned in an auto-sized column, formatted with German culture
    ''' and the N format. For example, 1234.5 becomes "1.234,50 €".
    ''' </summary>
    Private Function SetExpHeader(Text As String, Kosten As Double) As Grid
        Dim GrHeader As New Grid
        Dim ColText As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)}
        Dim ColKosten As New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)}
        GrHeader.ColumnDefinitions.Add(ColText)
        GrHeader.ColumnDefinitions.Add(ColKosten)
        Dim TxtText As New TextBlock With {.Text = Text, .TextTrimming = TextTrimming.CharacterEllipsis, .FontSize = 13}
        Dim TxtKosten As New TextBlock With {.Text = String.Format(New Globalization.CultureInfo("de-DE"), "{0:N}", Kosten) & " €", .HorizontalAlignment = HorizontalAlignment.Right, .FontSize = 13, .Margin = New Thickness(0, 0, 2.5, 0)}
        TxtText.SetValue(Grid.ColumnProperty, 0)
        TxtKosten.SetValue(Grid.ColumnProperty, 1)
        GrHeader.Children.Add(TxtText)
        GrHeader.Children.Add(TxtKosten)
        Return GrHeader
    End Function

    ''' <summary>
    ''' Sums the gross amounts from tblMWRechnungen for the current client, this supplier and this
    ''' year. Any exception, including a LieferantID that CLng cannot convert, ends in 0.0, as does
    ''' an empty sum.
    ''' </summary>
    Private Async Function GetGesamtkosten_REExtern(Year As Int64, LieferantID As String, SQLConn As SqlConnection) As Task(Of Double)

        Try
            Dim dblKosten As Double = CDbl(CStr(Nz(SQL.GetSingleStringFromSQL("SELECT Sum(tblMWRechnungen.Brutto) AS SummevonBrutto
            FROM tblLieferanten INNER JOIN tblMWRechnungen ON tblLieferanten.LieferantJD = tblMWRechnungen.LieferantJD
            WHERE (((tblMWRechnungen.ClientID)=" & lngActClientID & ") AND ((tblLieferanten.LieferantJD)=" & CLng(LieferantID) & ") AND ((tblMWRechnungen.Year)=" & Year & "))", SQLConn, 0), "0")))
            Return dblKosten
        Catch ex As Exception

        End Try
        Return 0.0
    End Function

    ''' <summary>
    ''' Sums Preis from tblRechnungen for this supplier, year and client. The GROUP BY on exactly
    ''' these three columns, combined with the HAVING filter, leaves at most one group. Failures
    ''' give 0.0, as in the external variant.
    ''' </summary>
    Private Async Function GetGesamtkosten_REIntern(Year As Int64, LieferantID As String, SQLConn As SqlConnection) As Task(Of Double)
        Try
            Dim dblKosten As Double = CDbl(CStr(Nz(SQL.GetSingleStringFromSQL("SELECT Sum(tblRechnungen.Preis) AS SummevonPreis
            FROM tblRechnungen INNER JOIN tblLieferanten ON tblRechnungen.LieferantJD = tblLieferanten.LieferantJD
            GROUP BY tblRechnungen.LieferantJD, tblRechnungen.Year, tblRechnungen.ClientID
            HAVING (((tblRechnungen.LieferantJD)=" & CLng(LieferantID) & ") AND ((tblRechnungen.Year)=" & Year & ") AND ((tblRechnungen.ClientID)=" & lngActClientID & "))", SQLConn, 0), "0")))
            Return dblKosten
        Catch ex As Exception

        End Try
        Return 0.0
    End Function

#End Region

#Region "AnsprechPartner"
    ''' <summary>
    ''' A new record has no supplier ID yet, so adding a contact is refused with a message until the
    ''' record has been saved.
    ''' </summary>
    Private Async Sub btnAddAnsprechpartner_Click(sender As Object, e As RoutedEventArgs)
        If MainPagePropertys.boolNew = True Then
            Await ShowMessageBox(CurrentWindow, "Kein selektierter Datensatz", "Diese Funktionalität wird blockiert, da kein Datensatz selektiert wurde", "Ok", "", "", "", 0)
        Else
            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Lieferanten/SubPage_Lieferanten_Ansprechpartner.xaml", True)
        End If
    End Sub
#End Region

#Region "GEO Daten"

    ''' <summary>
    ''' Geocodes the address of each selected row and writes the resulting geography value back. A
    ''' second confirmation is asked when more than 100 rows are selected, because each row waits
    ''' for its own geocoding call.
    ''' </summary>
    Public Async Sub SetGeoData()
        Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Geoinformationen setzen", "Sollen die Geoinformationen bei den selektierten Datensätzen nun anhand den hinterlegten Adressdaten gesetzt werden?", "Ja", "Nein", "", "", 0)
        If dlgrueck = False Then Exit Sub
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 100 Then
            Dim dlgrueck_ItemSelectWarning = Await ShowMessageBox(CurrentWindow, "Hinweis", "Es wurden viele Datensätze ausgewählt. Das Setzen der Werte kann daher einige Zeit dauern." & vbNewLine & "Möchten Sie trotzdem fortfahren?", "Ja", "Nein", "", "", 0)
            If dlgrueck_ItemSelectWarning = False Then Exit Sub
        End If
        SetLoadingMainWindowMini(True, "Geoinformationen werden verarbeitet...", 30, True)

        Dim strGeoAddress As String
        Dim lngActID As Int64
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            For index = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                ' Each selected item is read late-bound through its row member, using the ID
                ' column and the columns Straße, PLZ and Ort.
                lngActID = MainPagePropertys.DGFlexi.SelectedItems(index).row(MainPagePropertys.strTableIDField)
                Dim Street As String = Nz(MainPagePropertys.DGFlexi.SelectedItems(index).row("Straße"), Nothing)
                Dim PLZ As String = Nz(MainPagePropertys.DGFlexi.SelectedItems(index).row("PLZ"), Nothing)
                Dim Ort As String = Nz(MainPagePropertys.DGFlexi.SelectedItems(index).row("Ort"), Nothing)
                ' Rows missing the street, postal code or city are skipped without a message. The
                ' address is built as street, comma, postal code and city, then trimmed.
                If Len(Street) > 0 And Len(PLZ) > 0 And Len(Ort) > 0 Then
                    strGeoAddress = (Street & ", " & PLZ & " " & Ort).Trim
                    Dim GeoPoint = Await UC_Map.GeocodeAddressAsync(strGeoAddress)
                    ' A row whose geocode returns Nothing is also skipped silently. The progress
                    ' text shows the address currently being written.
                    If Not IsNothing(GeoPoint) Then
                        SetLoadingMainWindowMini(True, "wird verarbeitet...(" & strGeoAddress & ")", 30, True)
                        Dim strGeoType = UC_Map.CreateGeoType(GeoPoint)
                        Dim dctValues As New Dictionary(Of String, String) From {
                            {"Geography", strGeoType}
                            }
                        ' Only the Geography column of that one supplier ID is updated. The
                        ' connection stays open across all awaited geocoding calls of the loop.
                        SQL.UpdateTable("tblLieferanten", MainPagePropertys.strTableIDField, lngActID, "", dctValues, SQLConn)
                    End If
                End If
            Next
        End Using
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub


#End Region

#Region "Saving"


    ''' <summary>
    ''' A confirmation is asked only when there are pending changes. lngOldID lets the save-button
    ''' helper return to the record that was selected before the new entry.
    ''' </summary>
    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        If MainPagePropertys.lstCheckChanges.Count > 0 Then
            Dim DLGRückgabe = Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0)
            If DLGRückgabe = False Then Exit Sub
        End If
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, MainPagePropertys.lngOldID)
        SetFields_LockVisibility(Visibility.Collapsed, Me)
    End Sub
    ''' <summary>
    ''' SaveWithoutLockScreen returns a positive ID on success. When several rows are edited, this
    ''' is the result of the last row that was saved.
    ''' </summary>
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim lngSaveReturn As Int64 = Await SaveWithoutLockScreen()
        If lngSaveReturn > 0 Then
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            ShowStatusInfo("Datensatz nicht gespeichert", "Red", 2, False)
        End If
    End Sub

    Private Async Sub MI_Duplikate_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' The tag is the contact's AnsprechJD, coming from either the Edit menu item or the card
    ''' itself. It is passed to the contact subpage through strActOpenArgs.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        strActOpenArgs = sender.tag
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Lieferanten/SubPage_Lieferanten_Ansprechpartner.xaml", True)
    End Sub
    ''' <summary>
    ''' After confirmation, the contact is removed through the delete procedure. The card list is
    ''' rebuilt only when a positive ID comes back; on 0 the cards stay as they are.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Löschen", "Soll der Ansprechpartner wirklich gelöscht werden?", "Ja", "Nein", "", "", 0)
        If dlgrueck = False Then Exit Sub
        UC_Flexi.GetDGMain()

        Dim lngResult As Int64 = Await SQL_DeleteAnsprechpartner(sender.tag)
        If lngResult > 0 Then
            ShowStatusInfo("Ansprechpartner gelöscht", "Green", 1, False)
            SetAnsprechpartner()
        End If
    End Sub

    ''' <summary>
    ''' This page has no settings, so the button only shows an information message.
    ''' </summary>
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
    ''' <summary>
    ''' boolSaveAndNext is set before saving so that SaveWithoutLockScreen keeps the locked field
    ''' values as pending changes for the next record. The early exits of the save leave the flag
    ''' set, so it is reset here on failure.
    ''' </summary>
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        MainPagePropertys.boolSaveAndNext = True
        Dim lngSavedItemID As Int64 = Await SaveWithoutLockScreen()
        If lngSavedItemID <= 0 Then
            MainPagePropertys.boolSaveAndNext = False
            ' A red status appears only when no validation message was shown; after a declined
            ' mass-change prompt the text is "save_abort", which suppresses it.
            If Len(strCheckBeforeSave) = 0 Then
                ShowStatusInfo("Datensatz nicht gespeichert", "Red", 1, False)
            End If
        Else
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            ' After a successful save, the page goes straight into new mode with the save buttons
            ' shown again.
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        End If
    End Sub

    ''' <summary>
    ''' Flow: field validation, a mass-change prompt for edits, then insert or a per-row dependency
    ''' check plus update, then resetting the change list and flags and rebuilding the grid. The
    ''' returned value is the saved ID, or 0.
    ''' </summary>
    Private Async Function SaveWithoutLockScreen() As Task(Of Int64)
        Dim lngSavedNewID As Int64 = 0
        ' Any non-empty text from CheckBeforeSave blocks the save. The text is shown in a message
        ' box and 0 is returned.
        strCheckBeforeSave = CheckBeforeSave(Me, False, True)
        If Len(strCheckBeforeSave) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strCheckBeforeSave, "Ok", "", "", "", 0)
            Return lngSavedNewID
        End If
        ' For edits, CheckAndShowMassenänderung is called with the grid and pending changes. A
        ' False result ends the save and marks strCheckBeforeSave with "save_abort".
        If MainPagePropertys.boolNew = False Then
            If CheckAndShowMassenänderung(MainPagePropertys.DGFlexi, MainPagePropertys.lstCheckChanges) = False Then
                strCheckBeforeSave = "save_abort"
                Return lngSavedNewID
            End If
        End If
        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, False)
        'Lieferant bekommt immer die Unterscheidung 1, da Lieferant wenn Kreditor und Debitor gleich sind.

        If MainPagePropertys.boolNew = True Then
            ' The value is set on the field's control before SQL_SaveOrUpdate collects the values
            ' to insert.
            UC_LieferantUnterscheidID.Content.children(0).text = "1"
            ' Inside this branch boolNew is True, so the ID passed is 0, which selects the insert
            ' procedure in SQL_SaveOrUpdate.
            lngSavedNewID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, MainPagePropertys.lngActID), lngActYear)
        Else
            ' Each selected row is checked and then updated with the same pending changes. A row
            ' that fails its dependency check is skipped, and lngSavedNewID keeps the result of
            ' the last row that was saved. For example, with three rows where only the third
            ' fails, the second row's result is returned.
            For index = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                Dim lngID As Int64 = MainPagePropertys.DGFlexi.SelectedItems(index).row(MainPagePropertys.strTableIDField)
                If Await SQL_CheckAbhaengigkeiten(If(MainPagePropertys.boolNew = True, 0, lngID), lngActYear) = True Then
                    lngSavedNewID = Await SQL_SaveOrUpdate(If(MainPagePropertys.boolNew = True, 0, lngID), lngActYear)
                End If
            Next
        End If
        ' With no saved ID, the save ends here unless CheckIsDeleted is True for "isdeleted|".
        ' Exit Function returns the default 0, and the overlay is hidden first.
        If lngSavedNewID = 0 Then
            If CheckIsDeleted(MainPagePropertys, "isdeleted|") = False Then
                SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
                Exit Function
            End If
        End If

        ' With Save&Next, the pending-change list is replaced by the locked field values from
        ' SetFields_NoticeLockFields, so they carry over into the next new record. Otherwise the
        ' list is emptied.
        If MainPagePropertys.boolSaveAndNext Then
            Dim lstHelp = SetFields_NoticeLockFields(Me)
            MainPagePropertys.lstCheckChanges.Clear()
            For i = 0 To lstHelp.Count - 1
                MainPagePropertys.lstCheckChanges.Add(lstHelp(i))
            Next
        Else
            MainPagePropertys.lstCheckChanges.Clear()
        End If
        MainPagePropertys.boolNew = False
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0)
        ' After a successful save, the grid is rebuilt with the saved ID. Otherwise it is rebuilt
        ' with the current selected index, unless boolDelete was set when a dependency warning was
        ' declined, in which case no rebuild happens.
        If lngSavedNewID > 0 Then
            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngSavedNewID, -1, 0, False)
        Else
            If MainPagePropertys.boolDelete = False Then   'Datensatz wird nicht gelöscht
                UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
            End If
        End If
        ' Both flags are cleared here, so they only affect the save that set them.
        MainPagePropertys.boolSaveAndNext = False
        MainPagePropertys.boolDelete = False
        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        Return lngSavedNewID
    End Function


    ''' <summary>
    ''' Function which is a db-query to check the data before saving because its prohibited to save data which isleaded from another
    ''' Dataset which is older than the one which ist selected
    ''' </summary>
    ''' <returns></returns>
    Private Async Function SQL_CheckAbhaengigkeiten(lngID As Int64, Year As Int64) As Task(Of Boolean)
        ' Returns True without any database call when lngID is 0, so new records are never checked
        ' here.
        Dim boolReturn = True
        If lngID <> 0 Then
            Dim strMsgType = ""
            Dim lstAllValues As List(Of String)
            If lngID = 0 Then
                lstAllValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
            Else
                lstAllValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, "", Nothing, True)
            End If

            Try
                Dim SQLProc As New clsSQL_Proc
                SQLProc.ProcName = "dbo.Lieferanten_checkForDependenciesWithValidation"
                SQLProc.TableTypeName = "dbo.tblt_Lieferanten_Values"
                SQLProc.ProcParameterName = "@lieferValuesToValidateAndCheckForDepend"
                SQLProc.DT.Columns.Add(SQLProc.CreateColumn("LieferantJD", GetType(Integer)))
                SQLProc.DT.Columns.Add(SQLProc.CreateColumn("lieferColumnName", GetType(String)))
                SQLProc.DT.Columns.Add(SQLProc.CreateColumn("lieferValue", GetType(String)))
                For i = 0 To lstAllValues.Count - 1
                    SQLProc.CreateRow()
                    ' Each entry has the form "ID|column|value". The value is split with a limit
                    ' of 3, so pipes inside it survive. For example, "12|Name|A|B" gives ID 12,
                    ' column Name and value "A|B".
                    SQLProc.SetRowValue("LieferantJD", Split(lstAllValues(i), "|")(0))
                    SQLProc.SetRowValue("lieferColumnName", Split(lstAllValues(i), "|")(1))
                    SQLProc.SetRowValue("lieferValue", Split(lstAllValues(i), "|", 3)(2))
                    SQLProc.AddRow(SQLProc.DataRow)
                Next

                Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Using SQLComm As New SqlCommand(SQLProc.ProcName, SQLConn)
                        SQLComm.CommandType = CommandType.StoredProcedure
                        ' A structured parameter needs the server table type name, and its
                        ' DataTable columns are mapped by position. The columns must therefore be
                        ' added in the order the table type declares them.
                        Dim SQLParam As SqlParameter = SQLComm.Parameters.AddWithValue(SQLProc.ProcParameterName, SQLProc.DT)
                        SQLParam.SqlDbType = SqlDbType.Structured
                        SQLParam.TypeName = SQLProc.TableTypeName
                        Using SQLReader = SQLComm.ExecuteReader
                            Dim lngResultSet As Int64
                            ' The loop walks through all result sets, but only the first one
                            ' (index 0) is examined. An "error" row shows its text and returns
                            ' False. A "warning" row asks the user, and declining returns False.
                            ' Any other message type is ignored.
                            Do
                                Select Case lngResultSet
                                    Case 0
                                        If SQLReader.HasRows Then
                                            While SQLReader.Read
                                                strMsgType = SQLReader("msgType")
                                                If strMsgType.ToLower = "error" Then
                                                    Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", SQLReader("msgText"), "Ok", "", "", "", 0)
                                                    Return False
                                                ElseIf strMsgType.ToLower = "warning" Then
                                                    Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Plausibilisierungshinweis", SQLReader("msgText"), "Ja", "Nein", "", "", 0)
                                                    If dlgrueck = False Then
                                                        ' When a warning is declined and CheckIsDeleted is
                                                        ' False, boolDelete is set, so SaveWithoutLockScreen
                                                        ' skips rebuilding the grid.
                                                        If CheckIsDeleted(MainPagePropertys, "isdeleted|") = False Then
                                                            MainPagePropertys.boolDelete = True
                                                        End If
                                                        Return False
                                                    End If
                                                End If
                                            End While
                                        End If
                                End Select
                                lngResultSet += 1
                            Loop While SQLReader.NextResult
                        End Using 'SQLReader
                    End Using 'SQLComm
                End Using 'SQLConn
            Catch ex As Exception
                ' Any exception is shown in a plain message box and makes the check fail, so the
                ' row is not updated.
                MsgBox(ex.Message)
                boolReturn = False
            End Try
        End If

        Return boolReturn
    End Function
    ''' <summary>
    ''' Sends one batch that fills a table variable with the single supplier ID and runs
    ''' Lieferanten_Delete with the current user ID, inside a read-committed transaction. The
    ''' procedure answers with message rows of the type ok, warning or error.
    ''' </summary>
    Private Async Function SQL_Delete(ID As Int64) As Task(Of Int64)
        Dim strMsgType = ""
        Dim strMsgDetails As String = ""
        Dim strSQL As String = ""
        Dim lngNewID As Int64
        strSQL = "DECLARE @valToInsert dbo.tblt_Lieferanten_lieferantenJds
        INSERT INTO  @valToInsert(lieferantJD)
        VALUES (" & ID & ")
	    EXEC dbo.Lieferanten_Delete
		@lieferJDsToDelete  = @valToInsert, @userID  = " & lngActUserID
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTrans = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLComm = New SqlCommand(strSQL, SQLConn, SQLTrans)
                Try
                    Dim strMsgNumber As String = ""
                    Using SaveReader = SQLComm.ExecuteReader
                        While SaveReader.Read
                            strMsgNumber = SaveReader("msgNumber")
                            strMsgType = SaveReader("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    ' An "ok" row carries the resulting ID in msgText. A
                                    ' non-numeric text leaves lngNewID unchanged.
                                    If IsNumeric(SaveReader("msgText")) = True Then
                                        lngNewID = SaveReader("msgText")
                                    End If
                                Case "warning"
                                    strMsgDetails = SaveReader("msgText")
                                    Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Frage", strMsgDetails, "Ja", "Nein", "", "", 0)
                                    ' When the user declines a warning, the reader is closed
                                    ' first, because a transaction cannot be rolled back while a
                                    ' reader on its connection is still open. The method then
                                    ' returns 0.
                                    If dlgrueck = False Then
                                        SaveReader.Close()
                                        SQLTrans.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    ' Error texts are collected line by line so that all of them
                                    ' are shown in one message box.
                                    If Len(strMsgDetails) = 0 Then
                                        strMsgDetails = SaveReader("msgText")
                                    Else
                                        strMsgDetails = strMsgDetails + vbNewLine & SaveReader("msgText")
                                    End If
                            End Select

                        End While
                    End Using
                    ' The transaction is committed once all message rows have been read. Any
                    ' exception instead records its message as an error and rolls back.
                    SQLTrans.Commit()
                Catch ex As Exception
                    strMsgType = "Error"
                    strMsgDetails = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using

        ' Only the type of the last message row decides the outcome. For example, an "ok" row
        ' followed by an "error" row shows the error and returns 0.
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngNewID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgDetails, "Ok", "", "", "", 0)
            Case Else
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' An ID of 0 selects Lieferanten_INSERT, whose table type has no LieferantJD column. Any other
    ''' ID selects Lieferanten_Update, with LieferantJD as the first column. Inserts also pass the
    ''' client, the user name and the current time to GetSaveValues.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(lngID As Int64, Year As Int64) As Task(Of Int64)
        Dim strMsgType = ""
        Dim strMsgDetails = ""

        Dim lngSavedNewID As Int64

        Dim lstAllValues As List(Of String)
        If lngID = 0 Then
            lstAllValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, lngActClientID, 0, strActUsername, Now, True)
        Else
            lstAllValues = GetSaveValues(MainPagePropertys.lstCheckChanges, lngID, 0, 0, "", Nothing, True)
        End If
        Dim SQLProc As New clsSQL_Proc
        If lngID = 0 Then
            SQLProc.ProcName = "dbo.Lieferanten_INSERT"
            SQLProc.TableTypeName = "dbo.tblt_Lieferanten_ValuesToInsert"
            SQLProc.ProcParameterName = "@lieferValuesToInsert"
        Else
            SQLProc.ProcName = "dbo.Lieferanten_Update"
            SQLProc.TableTypeName = "dbo.tblt_Lieferanten_Values"
            SQLProc.ProcParameterName = "@lieferValuesToUpdate"
            SQLProc.DT.Columns.Add(SQLProc.CreateColumn("LieferantJD", GetType(Integer)))
        End If
        SQLProc.DT.Columns.Add(SQLProc.CreateColumn("lieferColumnName", GetType(String)))
        SQLProc.DT.Columns.Add(SQLProc.CreateColumn("lieferValue", GetType(String)))
        ' Each "ID|column|value" entry becomes one table row. The ID is written only for updates,
        ' to match the columns added above, and the limit of 3 on the split keeps pipes inside the
        ' value.
        For i = 0 To lstAllValues.Count - 1
            Dim arrValue = Split(lstAllValues(i), "|", 3)
            SQLProc.CreateRow()
            If lngID <> 0 Then SQLProc.SetRowValue("LieferantJD", arrValue(0))
            SQLProc.SetRowValue("lieferColumnName", arrValue(1))
            SQLProc.SetRowValue("lieferValue", arrValue(2))
            SQLProc.AddRow(SQLProc.DataRow)
        Next
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTrans = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLComm = New SqlCommand(SQLProc.ProcName, SQLConn, SQLTrans)
                SQLComm.CommandType = CommandType.StoredProcedure
                Dim SQLParam As SqlParameter = SQLComm.Parameters.AddWithValue(SQLProc.ProcParameterName, SQLProc.DT)
                SQLParam.SqlDbType = SqlDbType.Structured
                SQLParam.TypeName = SQLProc.TableTypeName
                ' The user ID is a separate scalar parameter, next to the table-valued parameter.
                SQLComm.Parameters.AddWithValue("@userID", lngActUserID)
                Try
                    Dim strMsgNumber As String = ""
                    Using SaveReader = SQLComm.ExecuteReader
                        While SaveReader.Read
                            strMsgNumber = SaveReader("msgNumber")
                            strMsgType = SaveReader("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    If IsNumeric(SaveReader("msgText")) = True Then
                                        lngSavedNewID = SaveReader("msgText")
                                    End If
                                ' Warning rows from the save procedure are ignored here and do not
                                ' ask the user, unlike in the delete methods.
                                Case "warning"

                                Case "error"
                                    If Len(strMsgDetails) = 0 Then
                                        strMsgDetails = SaveReader("msgText")
                                    Else
                                        strMsgDetails = strMsgDetails + vbNewLine & SaveReader("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    ' The transaction is committed after all message rows have been read. Any
                    ' exception is turned into an error message and the transaction is rolled
                    ' back.
                    SQLTrans.Commit()
                Catch ex As Exception
                    strMsgType = "Error"
                    strMsgDetails = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using
        ' The outcome follows the last row's message type. "ok" returns the ID from msgText,
        ' "error" shows the collected texts, and every other case returns 0.
        Select Case strMsgType.ToLower
            Case "ok"

                Return lngSavedNewID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgDetails, "Ok", "", "", "", 0)
            Case "warning"

            Case Else
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Deletes one contact through Lieferanten_DeleteAnsprech, with the same batch, message-row and
    ''' transaction handling as SQL_Delete. It returns the ID from the last "ok" row, or 0.
    ''' </summary>
    Private Async Function SQL_DeleteAnsprechpartner(AnsprechID As Int64) As Task(Of Int64)
        Dim strMsgType = ""
        Dim strMsgDetails As String = ""
        Dim strSQL As String = ""
        Dim lngNewID As Int64
        strSQL = "DECLARE @valToInsert dbo.tblt_Lieferanten_ansprechJds
        INSERT INTO  @valToInsert(ansprechJD)
        VALUES (" & AnsprechID & ")
	    EXEC dbo.Lieferanten_DeleteAnsprech
		@ansprechJdsToDelete  = @valToInsert, @userID  = " & lngActUserID
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTrans = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLComm = New SqlCommand(strSQL, SQLConn, SQLTrans)
                Try
                    Dim strMsgNumber As String = ""
                    Using SaveReader = SQLComm.ExecuteReader
                        While SaveReader.Read
                            strMsgNumber = SaveReader("msgNumber")
                            strMsgType = SaveReader("msgType")
                            Select Case strMsgType.ToLower
                                Case "ok"
                                    If IsNumeric(SaveReader("msgText")) = True Then
                                        lngNewID = SaveReader("msgText")
                                    End If
                                Case "warning"
                                    strMsgDetails = SaveReader("msgText")
                                    ' Declining the procedure's warning closes the reader, rolls
                                    ' back and returns 0, so the contact stays and MI_Delete_Click
                                    ' does not reload the list.
                                    Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Frage", strMsgDetails, "Ja", "Nein", "", "", 0)
                                    If dlgrueck = False Then
                                        SaveReader.Close()
                                        SQLTrans.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    If Len(strMsgDetails) = 0 Then
                                        strMsgDetails = SaveReader("msgText")
                                    Else
                                        strMsgDetails = strMsgDetails + vbNewLine & SaveReader("msgText")
                                    End If
                            End Select

                        End While
                    End Using
                    ' The commit follows reading all rows. An exception instead records an error
                    ' and rolls back.
                    SQLTrans.Commit()
                Catch ex As Exception
                    strMsgType = "Error"
                    strMsgDetails = ex.Message
                    SQLTrans.Rollback()
                End Try
            End Using
        End Using

        ' The last message type decides the result. Errors are shown together in one box before 0
        ' is returned.
        Select Case strMsgType.ToLower
            Case "ok"
                Return lngNewID
            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgDetails, "Ok", "", "", "", 0)
            Case Else
        End Select
        Return 0
    End Function

#End Region
 

#Region "Delete,restore etc"

    ''' <summary>
    ''' Deactivation is done as a normal save. The isdeleted field is set to "1" and
    ''' SaveWithoutLockScreen updates every selected row with it.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0)
        If dlgrueck = False Then Exit Sub
        ' The IDs are collected before saving because the save rebuilds the grid and changes the
        ' selection.
        Dim lstIDs As New List(Of Int64)
        For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            lstIDs.Add(MainPagePropertys.DGFlexi.SelectedItems(i).row(MainPagePropertys.strTableIDField))
        Next
        UC_isdeleted.Content.children(0).text = "1"
        Dim lngSaveResult As Int64 = Await SaveWithoutLockScreen()
        If lngSaveResult > 0 Then
            ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
        Else
            ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
        End If
        ' Each deactivated ID is also removed from the bookmark list, and the list is reloaded
        ' after each removal.
        For index = 0 To lstIDs.Count - 1

            If MainPagePropertys.lstMerkliste.Contains(lstIDs(index)) = True Then
                MainPagePropertys.lstMerkliste.Remove(lstIDs(index))
                UC_Flexi.ReloadMerkliste()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works only when the main grid has a selection. It sets isdeleted to "0" and the client field
    ''' to the current client, then saves, so the selected rows are reactivated for this client.
    ''' </summary>
    Public Async Sub Restore()
        If UC_Flexi.GetDGMain.SelectedIndex <> -1 Then
            Dim dlgrueck = Await ShowMessageBox(CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein", "", "", 0)
            If dlgrueck = False Then Exit Sub

            UC_isdeleted.Content.children(0).text = "0"
            UC_ClientID.Content.children(0).text = lngActClientID
            Dim lngSaveResult As Int64 = Await SaveWithoutLockScreen()
            If lngSaveResult > 0 Then
                ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
            Else
                ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red", 1, False)
            End If
            ' After the save, the first grid row is selected whenever the grid has any items.
            Dim DGMain As DataGrid = UC_Flexi.GetDGMain()
            If DGMain.Items.Count > 0 Then DGMain.SelectedIndex = 0
        End If
    End Sub

#End Region


End Class
