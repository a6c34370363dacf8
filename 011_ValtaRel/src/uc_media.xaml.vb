' Shows the media files attached to the current record, either as a wrap panel of tiles or as a
' list of detail elements, and lets the user open, copy, rename, mail, categorise, mark as
' favourite and delete them. SearchMedia records which record is active, as a numeric or a string
' key with lngActIDType saying which. It fetches pipe-separated entries through
' DragAndDrop.GetMedia, and LoadMedia turns them into controls whose Tag keeps the whole entry
' string. The item menus send every click to MediaContextClick, which dispatches on the lowercase
' header text, so header strings act as command names. Adding files by dialog, clipboard or drop
' saves each one through DragAndDrop.SaveMedia and then calls SearchMedia again to rebuild the
' view. The tile size and detail-view choice are stored per user and object in tblFieldValue;
' ReadExtraSize must run before LoadMedia so tiles get the right size.
Imports cyneren.base
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Public Class UC_Media
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Debounce timer for the search box. TBSearch_TextChanged stops it and replaces it with a new
    ''' one on every keystroke, so ChangeSource runs only once typing pauses.
    ''' </summary>
    Private TimerChangeSource As New DispatcherTimer
    Private boolTimerFlexi As Boolean

    ''' <summary>
    ''' Latest result of SearchMedia, one pipe-separated string per file. The code reads these
    ''' fields: 0 path, 1 deletable flag passed to DeleteMedia, 2 primary key, 3 type ("Bilder"
    ''' enables the picture-only items), 4 extension, 5 display name, 6 favourite flag as
    ''' "True"/"False", 7 subtitle text in the detail view, and 8 an image-exists flag in the tile
    ''' view.
    ''' </summary>
    Public lstMedia As List(Of String)
    ''' <summary>
    ''' Optional whitelist of primary keys. When it is non-null and non-empty, LoadMedia skips every
    ''' entry whose key is not in it; when it is null or empty, no filtering happens.
    ''' </summary>
    Private lstMediaFlexi As List(Of Long)
    Dim TBSearch As New TextBox
    ''' <summary>
    ''' Borders picked with Ctrl-click. Copy, category and delete act on the whole set only when it
    ''' holds more than one border, while mail uses it as soon as it holds one. SearchMedia and
    ''' ResetMedia clear it, so any reload drops the selection.
    ''' </summary>
    ReadOnly lstSelectedBorders As New List(Of Border)
    ''' <summary>
    ''' Which key identifies the active record: -1 none, 0 numeric key in lngIDFremd, 1 string key
    ''' in strIDFremd. Every menu, add and drop handler checks it first and does nothing while it is
    ''' -1 or the matching key is empty or zero.
    ''' </summary>
    Dim lngActIDType As Long
    Dim lngAreaIDFremd As String
    Dim lngIDFremd As Long
    Dim strIDFremd As String
    ''' <summary>
    ''' Pixels added to the 100-pixel tile edge. ReadExtraSize sets it, and SetMediaSelection uses
    ''' it to choose the selection border width.
    ''' </summary>
    Dim lngExtraSize As Long
    ''' <summary>
    ''' Raw size preference read from tblFieldValue: 1 small, 0 or 2 normal, 3 large, 4 detail list.
    ''' </summary>
    Dim lngSizeValue As Long
    ''' <summary>
    ''' Tab control passed to SearchMedia. Its "Medien" header shows the item count; when it is
    ''' Nothing, no header is touched.
    ''' </summary>
    Dim ATC
    ''' <summary>
    ''' Category filter. -1 means all, -2 means items without a category, and a positive value is a
    ''' DocCatID. It goes to GetMedia when loading and to SaveMedia when adding, so files added
    ''' while a category is filtered get that category.
    ''' </summary>
    Dim lngActDocCatID As Long
    ''' <summary>
    ''' DocCatID to category name, used to build the "Kategorie zuweisen" submenus and to map a
    ''' clicked name back to its id.
    ''' </summary>
    Dim DicKategories As Dictionary(Of Long, String)
    ''' <summary>
    ''' Set after the category editor is opened, so the next menu build calls FillCategoryList again
    ''' and picks up edited names.
    ''' </summary>
    Dim boolRefreshCategories As Boolean = False
    ''' <summary>
    ''' True until the first SearchMedia, which loads the category dictionary once; later loads
    ''' reuse it unless boolRefreshCategories is set.
    ''' </summary>
    Dim boolOpen As Boolean
    ''' <summary>
    ''' True while the detail list is shown. It decides which panel LoadMedia fills, which panel is
    ''' counted for the tab header, and how selection borders look.
    ''' </summary>
    Dim ViewDetail As Boolean
    ''' <summary>
    ''' Lifts the 30-item cap for a single LoadMedia run; LoadMedia resets it to False when it
    ''' finishes.
    ''' </summary>
    Dim boolLoadAllMedia As Boolean = False

    Private Property UC_UseForFavoritePictures_Value As Boolean = False

    ''' <summary>
    ''' Skips InitializeComponent in the designer, so named elements stay Nothing there. DataContext
    ''' points at the control itself so XAML can bind to UC_UseForFavoritePictures.
    ''' </summary>
    Public Sub New()
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            InitializeComponent()
            Me.DataContext = Me
        End If
    End Sub

    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' When True, the category dropdown is hidden on load, and add, paste and drop accept only
    ''' .png, .jpg and .jpeg files. The setter raises PropertyChanged only when the value actually
    ''' changes.
    ''' </summary>
    Public Property UC_UseForFavoritePictures As Boolean
        Get
            Return UC_UseForFavoritePictures_Value
        End Get
        Set(value As Boolean)
            If value <> UC_UseForFavoritePictures_Value Then
                UC_UseForFavoritePictures_Value = value
                NotifyPropertyChanged("UC_UseForFavoritePictures")
            End If
        End Set
    End Property

    Public Sub SetSubLabel(Caption As String)
        Me.TeBloSubLabel.Text = Caption
    End Sub

    ''' <summary>
    ''' Runs before any SearchMedia. It takes the search TextBox from the first child of UC_Search's
    ''' content, so that layout must stay. It then starts with the "all categories" filter (-1) and
    ''' flags the first load to read the category list.
    ''' </summary>
    Private Sub GridMedia_Initialized(sender As Object, e As EventArgs)
        TBSearch = UC_Search.Content.children(0)
        AddHandler TBSearch.TextChanged, AddressOf TBSearch_TextChanged
        lngActDocCatID = -1
        DDB.Content = "Kategorie: Alle "
        boolOpen = True
        ' For object id 100 the header row is hidden and dropping is disabled before the size is
        ' read.
        If lngActDBObjectID = 100 Then
            LockObjects()
        End If
        ' Sets lngExtraSize and the view mode now, so the first LoadMedia builds tiles at the
        ' stored size.
        ReadExtraSize()
    End Sub

    ''' <summary>
    ''' The category filter dropdown is not offered when the control is used for favourite pictures.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        If UC_UseForFavoritePictures Then
            DDB.Visibility = Visibility.Collapsed
        Else
            DDB.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Turns the stored preference into lngExtraSize and the view mode. Example: a stored 3 gives
    ''' lngExtraSize 40, so tiles are 140 pixels; a stored 1 gives 60 pixels. A stored 4 keeps
    ''' lngExtraSize at 0 and switches to the detail list through SetViewDetails.
    ''' </summary>
    Private Sub ReadExtraSize()
        If lngActDBObjectID <> 100 Then
            Dim strSQL As String = "SELECT FieldValue     
            From tblFieldValue
            WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'DB_UCMediaSize') AND (FieldIdentity = " & lngActUserID & ") AND (secondFieldValue=" & lngActDBObjectID & ")"
            Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
                lngSizeValue = SQL.GetSingleIntFromSQL(strSQL, cnSQL)
                Select Case lngSizeValue
                    Case 1
                        lngExtraSize = -40
                    Case 0, 2
                        lngExtraSize = 0
                    Case 3
                        lngExtraSize = 40
                    Case Else
                        lngExtraSize = 0
                End Select
                SetViewDetails(lngSizeValue)
            End Using
        Else
            ' For object 100 no preference is read. Tiles are fixed at 300 pixels (100 + 200), and
            ' lngSizeValue keeps whatever it last held, which is 0 and so tile view on first use.
            lngExtraSize = 200
            SetViewDetails(lngSizeValue)
        End If
    End Sub

    ''' <summary>
    ''' Only the value 4 selects the detail list; every other value shows the tile panel. Exactly
    ''' one of the two scroll viewers is visible at a time.
    ''' </summary>
    Private Sub SetViewDetails(lngSizeType As Long)
        If lngSizeType = 4 Then
            ViewDetail = True
            SV_Media.Visibility = Visibility.Collapsed
            SV_MediaDetails.Visibility = Visibility.Visible
        Else
            ViewDetail = False
            SV_Media.Visibility = Visibility.Visible
            SV_MediaDetails.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Collapses row 0 to zero height, removes the margin and turns off dropping, then centres the
    ''' tile panel.
    ''' </summary>
    Private Sub LockObjects()
        Row0.Height = New GridLength(0, GridUnitType.Pixel)
        SV_Media.Margin = New Thickness(0, 0, 0, 0)
        SV_Media.AllowDrop = False
        SV_Media.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        WP_Media.HorizontalAlignment = HorizontalAlignment.Center
        WP_Media.VerticalAlignment = VerticalAlignment.Center
    End Sub

    ''' <summary>
    ''' Rebuilds DicKategories from tblDragAndDropDocCategory for the active module's menu id and
    ''' client.
    ''' </summary>
    Private Sub FillCategoryList()
        DicKategories = New Dictionary(Of Long, String)
        Dim strSQL As String = "SELECT DocCatID, DocCatName
        FROM tblDragAndDropDocCategory
        WHERE DBObjectMenuID=" & GetActMenuID(strActModul) & " AND ClientID=" & lngActClientID & ""

        Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
            Using c As New SqlCommand(strSQL, cnSQL)
                Using dr As SqlDataReader = c.ExecuteReader
                    Do While dr.Read
                        ' Dictionary.Add throws on a repeated key, so each DocCatID may appear
                        ' only once in the result.
                        DicKategories.Add(dr.GetValue(0), dr.GetValue(1))
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reloads the last shown record with the current category filter. For object 100 it passes
    ''' True as the Dokumentenmanagement flag to GetMedia; otherwise it passes False.
    ''' </summary>
    Public Sub UpdateMedia()
        If lngActDBObjectID = 100 Then
            SearchMedia(lngAreaIDFremd, lngIDFremd, strIDFremd, ATC, True, boolShowFavMenu, True)
        Else
            SearchMedia(lngAreaIDFremd, lngIDFremd, strIDFremd, ATC, False, boolShowFavMenu, True)
        End If
    End Sub

    Dim boolShowFavMenu As Boolean
    Dim boolShowAdd As Boolean

    ''' <summary>
    ''' Entry point for showing a record's media. A positive lngID wins over strID. With neither,
    ''' the control is cleared, disabled and marked as having no record (-1), so all handlers ignore
    ''' input. ShowFavMenu and ShowAdd are kept in fields for the menus built later.
    ''' </summary>
    Public Sub SearchMedia(lngAreaID As Long, Optional lngID As Long = 0, Optional strID As String = "", Optional TabControl As Object = Nothing, Optional Dokumentenmanagement As Boolean = False, Optional ShowFavMenu As Boolean = True, Optional ShowAdd As Boolean = True)
        Me.btnAddMedia.IsEnabled = True
        boolShowFavMenu = ShowFavMenu
        boolShowAdd = ShowAdd
        ' Categories are read on the first call only; later calls reuse DicKategories.
        If boolOpen Then
            boolOpen = False
            FillCategoryList()
        End If
        Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
            lstMedia = New List(Of String)

            ATC = TabControl
            Me.GridMedia.IsEnabled = True
            ' Numeric key path: stores the key and type 0 so later reloads and handlers reuse it.
            If lngID > 0 Then
                lstMedia = DragAndDrop.GetMedia(lngAreaID, lngID, Nothing, strActBackendPath, lngActClientID, cnSQL, lngActDocCatID, Dokumentenmanagement)
                lngIDFremd = lngID
                lngActIDType = 0
                lngAreaIDFremd = lngAreaID
            ElseIf Len(strID) > 0 Then
                lstMedia = DragAndDrop.GetMedia(lngAreaID, 0, strID, strActBackendPath, lngActClientID, cnSQL, lngActDocCatID, Dokumentenmanagement)
                strIDFremd = strID
                lngActIDType = 1
                lngAreaIDFremd = lngAreaID
            Else
                If IsNothing(TabControl) = False Then
                    If ViewDetail Then
                        UpdateTabItemHeader(TabControl, "Medien", 0)
                    Else
                        UpdateTabItemHeader(TabControl, "Medien", 0)
                    End If
                End If
                ' No key was given: resetting the keys makes every handler's guard exit early.
                lngIDFremd = 0
                strIDFremd = ""
                lngActIDType = -1
                lngAreaIDFremd = 0
                WP_Media.Children.Clear()
                SP_MediaDetails.Children.Clear()
                SP_Hinweis.Visibility = Visibility.Visible
                Me.GridMedia.IsEnabled = False

                ' Leaving here still disposes the connection because Exit Sub runs the Using
                ' block's cleanup.
                Exit Sub
            End If
        End Using

        ' Both panels must be empty before LoadMedia runs, because LoadMedia returns at once if
        ' either has children.
        WP_Media.Children.Clear()
        SP_MediaDetails.Children.Clear()
        Me.btnLoadAllMedia.Visibility = Visibility.Collapsed
        ' With results, LoadMedia builds the view and sets the tab header itself. With none, the
        ' header is set here to 0.
        If lstMedia.Count > 0 Then
            SP_Hinweis.Visibility = Visibility.Visible
            LoadMedia(lstMedia, boolShowAdd)
        Else
            SetUCMedia_Loading(False)
            SP_Hinweis.Visibility = Visibility.Visible
            If IsNothing(TabControl) = False Then
                If ViewDetail Then
                    UpdateTabItemHeader(TabControl, "Medien", SP_MediaDetails.Children.Count)
                Else
                    UpdateTabItemHeader(TabControl, "Medien", WP_Media.Children.Count)
                End If
            End If
        End If
        ' A reload replaces every border, so old selections would point at controls that are no
        ' longer shown.
        lstSelectedBorders.Clear()
    End Sub

    ''' <summary>
    ''' Empties both panels and sets the tab header count to 0 without reading the database; the
    ''' stored keys stay, so handlers still act on the last record.
    ''' </summary>
    Public Sub ResetMedia()
        WP_Media.Children.Clear()
        SP_MediaDetails.Children.Clear()
        SP_Hinweis.Visibility = Visibility.Visible
        If IsNothing(ATC) = False Then
            If ViewDetail Then
                UpdateTabItemHeader(ATC, "Medien", SP_MediaDetails.Children.Count)
            Else
                UpdateTabItemHeader(ATC, "Medien", WP_Media.Children.Count)
            End If
        End If
        lstSelectedBorders.Clear()
    End Sub

    Public Sub SetUCMedia_Loading(Show As Boolean)
    End Sub

    ''' <summary>
    ''' Builds either detail elements or tiles from pipe-separated entries, at most 30 unless
    ''' boolLoadAllMedia is set. It then updates the tab header and resets boolLoadAllMedia. Callers
    ''' must clear both panels first, as SearchMedia does.
    ''' </summary>
    Public Sub LoadMedia(lst As List(Of String), Optional ShowAdd As Boolean = True)
        If IsNothing(lst) = False Then
            If lst.Count > 5 Then
                SetUCMedia_Loading(True)
            Else
                ' For short or missing lists, pending window messages are pumped four times with 1
                ' ms pauses before the panels are rebuilt.
                For i = 0 To 3
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Next
            End If
        Else
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(1)
            Next
        End If

        ' Edge length of a tile in pixels. Example: lngExtraSize -40 gives 60, 0 gives 100, 40
        ' gives 140, and 200 gives 300.
        Dim lngBoxSize As Long = 100 + lngExtraSize

        ' Guard against building twice: if either panel already holds items, nothing is added.
        If Me.WP_Media.Children.Count > 0 Then
            SetUCMedia_Loading(False)
            Exit Sub
        End If
        If Me.SP_MediaDetails.Children.Count > 0 Then
            SetUCMedia_Loading(False)
            Exit Sub
        End If
        Me.WP_Media.Children.Clear()
        Me.SP_MediaDetails.Children.Clear()

        If ViewDetail Then
            For i = 0 To lst.Count - 1
                ' The cap counts list positions, not shown items. With 40 entries, index 30
                ' triggers the "load all" button and ends the loop, and entries skipped by the
                ' whitelist still use up those 30 positions.
                If i > 29 And boolLoadAllMedia = False Then
                    Me.btnLoadAllMedia.Visibility = Visibility.Visible
                    Exit For
                End If
                Dim ctx As String = lst.Item(i)
                Dim tag As String() = ctx.Split("|")
                Dim lngPKey As String = tag(2)
                ' 0 = Pfad, 1 = Löschbar, 2 = PKey, 3 = Typ, 4 = Endung, 5 = Bild, 6 = No
                If IsNothing(lstMediaFlexi) = False Then
                    ' Whitelist filter: only entries whose primary key is in lstMediaFlexi are
                    ' shown when that list has items.
                    If lstMediaFlexi.Count > 0 Then
                        If lstMediaFlexi.Contains(lngPKey) = False Then
                            Continue For
                        End If
                    End If
                End If
                Dim strPfad As String = tag(0)
                Dim strBeschreibung As String = tag(5)
                Dim strEndung As String = tag(4)
                Dim strNO As String = tag(6)

                Dim img As New System.Windows.Controls.Image
                Dim ib As New ImageBrush

                Dim FileExists As Boolean = IO.File.Exists(strPfad)

                ' The extension is compared in upper case, so "jpg" in lower case takes the icon
                ' path instead. For pictures, the image comes from the file whose path has the key
                ' followed by "H" in place of the key followed by "O". Field 0 itself is only
                ' checked for existence.
                If strEndung = "JPG" OrElse strEndung = "JPEG" OrElse strEndung = "PNG" Then
                    If FileExists Then
                        img.Source = SafeImageFromFile(Replace(strPfad, lngPKey & "O", lngPKey & "H"))
                    Else
                        img.Source = DefaultNoMedia

                        ib.Stretch = Stretch.None
                    End If
                Else
                    ' Icon fallback chain: the shell icon of the file, then the icon for a name in
                    ' the temp path with the same extension, then the built-in help icon.
                    If FileExists Then
                        img.Source = DragAndDrop.GetWinIcon(strPfad)
                        If IsNothing(img.Source) Then
                            img.Source = DragAndDrop.GetWinIcon(strActApplicationTempPath & "." & strEndung)
                        End If
                        If IsNothing(img.Source) Then
                            img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/help_light_32px.png"))
                        End If
                    Else
                        img.Source = DefaultNoMedia

                        ib.Stretch = Stretch.None
                    End If
                End If
                ib.ImageSource = img.Source

                ' Field 7 becomes the subtitle of the detail element.
                Dim datum As String = tag(7)

                ' In modules whose name starts with "Kataster-", the parent folder name is read as
                ' a number and appended. Example: a path ending "\3\plan.jpg" turns "Plan" into
                ' "Plan [3]". A non-numeric folder name throws inside the Try and leaves the title
                ' unchanged.
                If Left(strActModul, 9) = "Kataster-" Then
                    Try
                        Dim arrPfadTeile As String() = Split(strPfad, "\")
                        Dim lngTeile As Long = arrPfadTeile.Length
                        Dim strGeneration As String = arrPfadTeile(lngTeile - 2)
                        strBeschreibung = strBeschreibung & " [" & CLng(strGeneration) & "]"
                    Catch ex As Exception

                    End Try

                End If

                Dim ucMediaDetail As UC_ElementMediaDetail

                ucMediaDetail = New UC_ElementMediaDetail With {.UC_Title = strBeschreibung,
                                                                .ToolTip = strBeschreibung,
                                                                 .UC_SubTitle = datum,
                                                                .UC_ImageSource = ib.ImageSource,
                                                                .UC_ShowMouseOverEffect = True,
                                                                .Margin = New Thickness(0, 5, 5, 5),
                                                                .Tag = lst.Item(i)}

                ' A missing file gives a disabled element with a small media size and a tooltip
                ' naming the file. ShowOnDisabled is needed because disabled controls do not show
                ' tooltips by default.
                If FileExists = False Then
                    ucMediaDetail.IsEnabled = False
                    ucMediaDetail.UC_MediaSize = 15
                    ucMediaDetail.ToolTip = New TextBlock With {.Text = "Die Datei (" & Path.GetFileName(strPfad) & ") konnte im Backendpfad nicht gefunden werden",
                                                               .TextAlignment = TextAlignment.Center,
                                                               .FontSize = 11,
                                                               .Foreground = Default_Blue,
                                                               .FontWeight = FontWeights.SemiBold,
                                                               .Margin = New Thickness(0, 0, 0, 0)}

                    ToolTipService.SetShowOnDisabled(ucMediaDetail, True)
                    ToolTipService.SetInitialShowDelay(ucMediaDetail, Me.FindResource("Main_ToolTipShowDelay"))
                End If

                ' The entry string is also put on the inner content, so handlers that receive the
                ' inner element as sender still find it.
                ucMediaDetail.Content.Tag = lst.Item(i)

                ' Field 6 must convert to Boolean ("True" or "False"); it switches on the
                ' favourite marker of the element.
                If CType(strNO, Boolean) Then
                    ucMediaDetail.UC_VisibilityFavorite = System.Windows.Visibility.Visible
                End If

                AddHandler ucMediaDetail.MouseDoubleClick, AddressOf MediaContextClick
                AddHandler ucMediaDetail.MouseDown, AddressOf MediaMouseDown

                SP_MediaDetails.Children.Add(ucMediaDetail)

                ' Finds the element's own dropdown button by position: third child of the content
                ' panel, then its second child. This depends on the layout of
                ' UC_ElementMediaDetail, and the local name hides the control's category dropdown
                ' DDB.
                Dim DDB As DropDownButton = ucMediaDetail.Content.Child.Children(2).children(1)

                Dim mi As New MenuItem
                mi.Header = "Öffnen"
                mi.Tag = lst.Item(i)
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\Icons\open_32px.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                DDB.Items.Add(mi)

                mi = New MenuItem
                mi.Header = "Kopieren"
                mi.Tag = lst.Item(i)
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\Icons\copy_32px.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                DDB.Items.Add(mi)

                mi = New MenuItem
                mi.Header = "Umbenennen"
                mi.Tag = lst.Item(i)
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\umbenennen.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                DDB.Items.Add(mi)

                mi = New MenuItem
                mi.Header = "Per E-Mail versenden"
                mi.Tag = lst.Item(i)
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\mail_32px.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                DDB.Items.Add(mi)


                ' The favourite item appears only for entries of type "Bilder", when the favourite
                ' menu is allowed and outside object 100. Its header flips to "entfernen" when
                ' field 6 is True, and MediaContextClick reads that header to pick the action.
                If boolShowFavMenu AndAlso lngActDBObjectID <> 100 Then
                    Try
                        If tag(3) = "Bilder" Then
                            Dim miFav As New MenuItem
                            miFav.Tag = lst.Item(i)
                            miFav.Header = "Als Favorit markieren"
                            miFav.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                            miFav.Icon = "Medien\Icons\star_32px.png"
                            If CType(strNO, Boolean) Then
                                miFav.Header = "Als Favorit entfernen"
                            End If

                            AddHandler miFav.Click, AddressOf MediaContextClick
                            DDB.Items.Add(miFav)
                        End If

                    Catch ex As Exception

                    End Try
                End If


                ' The category submenu is rebuilt from fresh data after the category editor was
                ' opened.
                If boolRefreshCategories Then
                    FillCategoryList()
                    boolRefreshCategories = False
                End If
                ' Each category becomes a child item carrying the entry string. MediaContextClick
                ' recognises the assignment by the parent header "Kategorie zuweisen" and maps the
                ' clicked name back to an id.
                If DicKategories.Count > 0 Then
                    Dim Miparent As New MenuItem
                    Miparent.Header = "Kategorie zuweisen"
                    Miparent.Tag = lst.Item(i)
                    Miparent.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                    For ix = 0 To DicKategories.Count - 1
                        Dim miDocCat As New MenuItem
                        miDocCat.Tag = lst.Item(i)
                        miDocCat.Header = DicKategories.Values(ix)
                        miDocCat.Padding = New Thickness(0, 8, 0, 8)
                        miDocCat.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                        AddHandler miDocCat.Click, AddressOf MediaContextClick
                        Miparent.Items.Add(miDocCat)
                    Next
                    DDB.Items.Add(Miparent)
                End If

                ' Removing a category is offered only while a specific category is filtered
                ' (positive id), because then every listed item belongs to it.
                If lngActDocCatID > 0 Then
                    mi = New MenuItem
                    mi.Header = "Kategorie entfernen"
                    mi.Tag = lst.Item(i)
                    mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                    AddHandler mi.Click, AddressOf MediaContextClick
                    DDB.Items.Add(mi)
                End If

                ' The report checkbox is offered for pictures outside "Kataster-" modules. Its
                ' initial state is read per item from VisibleReport, so each built picture costs
                ' one extra query. Val turns a non-numeric key into 0.
                If tag(3) = "Bilder" And Left(strActModul, 9) <> "Kataster-" Then
                    Dim miReport As New MenuItem
                    miReport.Header = "Auf Bericht anzeigen"
                    miReport.Tag = lst.Item(i)
                    miReport.IsCheckable = True
                    miReport.FontSize = 13
                    miReport.Foreground = Default_Black
                    miReport.Padding = New Thickness(0, 10, 0, 10)

                    Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
                        Dim lngKey As Long = SQL.GetSingleIntFromSQL("SELECT VisibleReport FROM tblDragAndDrop WHERE PrimaryKey = " & CLng(Val(tag(2))), cnSQL)
                        ' The Long converts to a nullable Boolean, so any non-zero VisibleReport
                        ' shows as checked.
                        miReport.IsChecked = lngKey
                    End Using

                    AddHandler miReport.Click, AddressOf MediaContextClick
                    DDB.Items.Add(miReport)
                End If

                ' The separator keeps "Löschen" apart at the end of the menu.
                DDB.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

                mi = New MenuItem
                mi.Header = "Löschen"
                mi.Tag = lst.Item(i)
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\löschen.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                DDB.Items.Add(mi)
            Next
        Else
            ' Tile view: each tile is a vertical StackPanel holding the border at index 0 and the
            ' caption at index 1, plus an optional star. The mouse handlers and the search filter
            ' rely on that order.
            For i = 0 To Lst.Count - 1
                If i > 29 And boolLoadAllMedia = False Then
                    Me.btnLoadAllMedia.Visibility = Visibility.Visible
                    Exit For
                End If
                Dim ctl As New System.Windows.Controls.StackPanel
                Dim ctx As String = Lst.Item(i)
                Dim tag As String() = ctx.Split("|")
                Dim lngPKey As String = tag(2)
                ' 0 = Pfad, 1 = Löschbar, 2 = PKey, 3 = Typ, 4 = Endung, 5 = Bild, 6 = No
                If IsNothing(lstMediaFlexi) = False Then
                    If lstMediaFlexi.Count > 0 Then
                        If lstMediaFlexi.Contains(lngPKey) = False Then
                            Continue For
                        End If
                    End If
                End If
                Dim strPfad As String = tag(0)
                Dim strBeschreibung As String = tag(5)
                Dim strEndung As String = tag(4)
                Dim strNO As String = tag(6)

                Dim img As New System.Windows.Controls.Image
                Dim ib As New ImageBrush

                ctl.Orientation = Orientation.Vertical
                ctl.Tag = Lst.Item(i)

                ' Hover, Ctrl-click and double-click are handled on the StackPanel, while the
                ' right-click menu is attached to the border, so right-clicking the caption opens
                ' the background menu instead.
                AddHandler ctl.MouseEnter, AddressOf MediaMouseEnter
                AddHandler ctl.MouseLeave, AddressOf MediaMouseLeave
                AddHandler ctl.MouseDown, AddressOf MediaMouseDown

                Dim brd As New Border With {.CornerRadius = New CornerRadius(5, 5, 5, 5),
                                            .Height = lngBoxSize,
                                            .Width = lngBoxSize,
                                            .BorderThickness = New Thickness(0.5),
                                            .BorderBrush = BorderLine_GrayLight,
                                            .Margin = New Thickness(5, 5, 5, 5)}
                ' The handler checks whether OriginalSource is a Border to choose between the item
                ' menu and the background menu.
                AddHandler brd.MouseRightButtonUp, AddressOf SV_Media_MouseRightButtonUp

                ' Unlike the detail view, which checks the disk, the tile view trusts field 8 for
                ' whether the file exists; it must parse as a Boolean.
                Dim boolImageExists As Boolean = CType(tag(8), Boolean)

                If strEndung = "JPG" OrElse strEndung = "JPEG" OrElse strEndung = "PNG" Then
                    If boolImageExists Then
                        img.Source = SafeImageFromFile(Replace(strPfad, lngPKey & "O", lngPKey & "H"))
                        ' Photos fill the whole tile, while icons keep their own size centred,
                        ' hence Fill here and None elsewhere.
                        ib.Stretch = Stretch.Fill
                    Else
                        img.Source = DefaultNoMedia
                        ib.Stretch = Stretch.None
                        ' Disabled tiles ignore mouse input, so a missing file cannot be selected,
                        ' opened or hovered; only its tooltip shows.
                        ctl.IsEnabled = False
                        ctl.ToolTip = New TextBlock With {.Text = "Die Datei (" & Path.GetFileName(strPfad) & ") konnte im Backendpfad nicht gefunden werden",
                                                           .TextAlignment = TextAlignment.Center,
                                                           .FontSize = 11,
                                                           .Foreground = Default_Blue,
                                                           .FontWeight = FontWeights.SemiBold,
                                                           .Margin = New Thickness(0, 0, 0, 0)}

                        ToolTipService.SetShowOnDisabled(ctl, True)
                        ToolTipService.SetInitialShowDelay(ctl, Me.FindResource("Main_ToolTipShowDelay"))
                    End If

                Else

                    If boolImageExists Then
                        img.Source = DragAndDrop.GetWinIcon(strPfad)
                        If IsNothing(img.Source) Then
                            img.Source = DragAndDrop.GetWinIcon(strActApplicationTempPath & "." & strEndung)
                        End If

                        If IsNothing(img.Source) Then
                            img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/help_light_32px.png"))
                        End If
                        ib.Stretch = Stretch.None
                    Else
                        img.Source = DefaultNoMedia
                        ib.Stretch = Stretch.None
                        ctl.IsEnabled = False
                        ctl.ToolTip = New TextBlock With {.Text = "Die Datei (" & Path.GetFileName(strPfad) & ") konnte im Backendpfad nicht gefunden werden",
                                                           .TextAlignment = TextAlignment.Center,
                                                           .FontSize = 11,
                                                           .Foreground = Default_Blue,
                                                           .FontWeight = FontWeights.SemiBold,
                                                           .Margin = New Thickness(0, 0, 0, 0)}

                        ToolTipService.SetShowOnDisabled(ctl, True)
                        ToolTipService.SetInitialShowDelay(ctl, Me.FindResource("Main_ToolTipShowDelay"))
                    End If
                End If

                ib.ImageSource = img.Source
                brd.Tag = Lst.Item(i)
                brd.Background = ib
                ctl.Children.Add(brd)

                ' The caption is as wide as the tile, so long names end in an ellipsis while the
                ' tooltip keeps the full text.
                Dim tbInfo As New TextBlock With {.Text = strBeschreibung,
                                                  .ToolTip = strBeschreibung,
                                                  .FontSize = 10,
                                                  .TextTrimming = TextTrimming.CharacterEllipsis,
                                                  .Width = brd.Width,
                                                  .TextAlignment = TextAlignment.Center,
                                                  .Foreground = Default_SlateGray,
                                                  .Margin = New Thickness(0, -2.5, 0, 0)}

                ' Same folder-number suffix as in the detail view; the tooltip gets the longer
                ' "(Generation n)" form.
                If Left(strActModul, 9) = "Kataster-" Then
                    Try
                        Dim arrPfadTeile As String() = Split(strPfad, "\")
                        Dim lngTeile As Long = arrPfadTeile.Length
                        Dim strGeneration As String = arrPfadTeile(lngTeile - 2)
                        tbInfo.Text = tbInfo.Text & " [" & CLng(strGeneration) & "]"

                        tbInfo.ToolTip = (strBeschreibung & " (Generation " & CLng(strGeneration) & ")")
                    Catch ex As Exception

                    End Try

                End If

                ctl.Children.Add(tbInfo)

                ' For favourites, a star is added as the third child and pulled up over the tile.
                ' Example: with a 100-pixel tile the top margin is -122.5, which lifts the
                ' 16-pixel star from below the caption to the tile's top-left corner.
                If CType(strNO, Boolean) Then
                    Dim imgFav As New System.Windows.Controls.Image
                    imgFav.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))
                    imgFav.Height = 16
                    imgFav.HorizontalAlignment = Windows.HorizontalAlignment.Left
                    imgFav.VerticalAlignment = Windows.VerticalAlignment.Top
                    imgFav.Margin = New Thickness(-1.5, -lngBoxSize - 22.5, 0, 0)

                    ctl.Children.Add(imgFav)
                End If

                Me.WP_Media.Children.Add(ctl)
            Next
        End If

        ' The hint panel is hidden only after a build; the empty and reset paths keep it visible.
        SP_Hinweis.Visibility = Visibility.Collapsed
        boolLoadAllMedia = False
        If IsNothing(ATC) = False Then
            If ViewDetail Then
                ' "Top" is chosen from the full list length, not from what was shown. With 45
                ' entries the header reads "Top 30" on a capped load and "Top 45" after loading
                ' all; filtered entries reduce only the number.
                If lst.Count > 29 Then
                    UpdateTabItemHeader(ATC, "Medien", "Top " & SP_MediaDetails.Children.Count)
                Else
                    UpdateTabItemHeader(ATC, "Medien", SP_MediaDetails.Children.Count)
                End If
            Else
                If lst.Count > 29 Then
                    UpdateTabItemHeader(ATC, "Medien", "Top " & WP_Media.Children.Count)
                Else
                    UpdateTabItemHeader(ATC, "Medien", WP_Media.Children.Count)
                End If
            End If
        End If
        SetUCMedia_Loading(False)
    End Sub

    ''' <summary>
    ''' Loads a bitmap without keeping the file open. OnLoad reads the whole stream inside EndInit,
    ''' before Using closes it. Freeze makes the image usable across threads. Optional decode sizes
    ''' scale while decoding. Any failure, such as a missing or locked file, returns Nothing, so the
    ''' tile ends up with an empty brush.
    ''' </summary>
    Public Function SafeImageFromFile(path As String, Optional decodeWidth As Integer = 0, Optional decodeHeight As Integer = 0) As BitmapImage
        Try
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, 65536, FileOptions.SequentialScan)
                Dim bi As New BitmapImage()
                bi.BeginInit()
                bi.CacheOption = BitmapCacheOption.OnLoad
                If decodeWidth > 0 Then bi.DecodePixelWidth = decodeWidth
                If decodeHeight > 0 Then bi.DecodePixelHeight = decodeHeight
                bi.StreamSource = fs
                bi.EndInit()
                bi.Freeze()
                Return bi
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Variant that reads the whole file into memory first and decodes from a MemoryStream; OnLoad
    ''' finishes decoding before the stream is disposed. It does not freeze the image, and on any
    ''' error it falls through and returns Nothing.
    ''' </summary>
    Public Function SafeImageFromFile2(path As String) As BitmapImage
        Dim bi As BitmapImage = Nothing
        Try
            ' Dateiinhalt direkt in den Speicher laden
            Dim imageBytes As Byte() = File.ReadAllBytes(path)

            ' MemoryStream erstellen und die Daten hineinschreiben
            Using ms As New MemoryStream(imageBytes)
                ' BitmapImage erstellen
                bi = New BitmapImage()
                bi.BeginInit()
                bi.StreamSource = ms
                bi.CacheOption = BitmapCacheOption.OnLoad ' Sofortiges Laden
                bi.EndInit() ' Bild laden

            End Using
            Return bi
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Right-click handler for the tile area. It stops unless a record key is active. On a border
    ''' it builds the item menu, shaped by how many tiles are selected; elsewhere it builds the
    ''' background menu with add, paste and view-size items, but only when adding is allowed.
    ''' </summary>
    Private Sub SV_Media_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        Select Case lngActIDType
            Case -1 'Order
                Exit Sub
            Case 0  'Allgemein (ID)
                If lngIDFremd = Nothing Then
                    Exit Sub
                End If
            Case 1  'String
                If Len(strIDFremd) = 0 Then
                    Exit Sub
                End If
        End Select
        Dim cm As New ContextMenu
        cm.Template = Application.Current.TryFindResource("Template_ContextMenu")

        ' A new ContextMenu carries no ScaleTransform, so the branch below sets one, scaling the
        ' menu to the application zoom value.
        Dim C_ScaleTransform As ScaleTransform = TryCast(cm.LayoutTransform, ScaleTransform)

        If C_ScaleTransform Is Nothing Then
            C_ScaleTransform = New ScaleTransform(dblActZoomValue, dblActZoomValue)
            cm.LayoutTransform = C_ScaleTransform
        End If

        ' Comparing the runtime type name decides whether the click landed on a tile border or on
        ' empty space.
        Dim Typ As String = e.OriginalSource.GetType.Name

        If Typ = "Border" Then
            Dim mi As MenuItem

            ' "Alle Markierungen entfernen" appears only while something is selected.
            If lstSelectedBorders.Count > 0 Then
                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Alle Markierungen entfernen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                AddHandler mi.Click, AddressOf MediaContextClick
                cm.Items.Add(mi)
            End If

            ' Open and rename act on one file, so they are hidden when two or more tiles are
            ' selected; copy, mail and delete stay because they can act on the selection.
            If lstSelectedBorders.Count <= 1 Then
                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Öffnen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\Icons\open_32px.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                cm.Items.Add(mi)
            End If

            mi = New MenuItem
            mi.Tag = e.OriginalSource.tag
            mi.Header = "Kopieren"
            mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi.Icon = "Medien\Icons\copy_32px.png"
            AddHandler mi.Click, AddressOf MediaContextClick
            cm.Items.Add(mi)

            If lstSelectedBorders.Count <= 1 Then
                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Umbenennen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\umbenennen.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                cm.Items.Add(mi)
            End If

            mi = New MenuItem
            mi.Tag = e.OriginalSource.tag
            mi.Header = "Per E-Mail versenden"
            mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi.Icon = "Medien\ContextMenu\mail_32px.png"
            AddHandler mi.Click, AddressOf MediaContextClick
            cm.Items.Add(mi)

            ' Same favourite rule as the detail menu: pictures only, single selection, favourite
            ' menu allowed, and not object 100. A failed split leaves the item out.
            If boolShowFavMenu AndAlso lngActDBObjectID <> 100 AndAlso lstSelectedBorders.Count <= 1 Then
                Try
                    'mi.Tag Array ist.. 0 = Pfad, 1 = Löschbar, 2 = PKey, 3 = Typ, 4 = Endung, 5 = Bild, 6 = No
                    If Split(e.OriginalSource.tag, "|")(3) = "Bilder" Then
                        mi = New MenuItem
                        mi.Tag = e.OriginalSource.tag
                        mi.Header = "Als Favorit markieren"
                        mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                        mi.Icon = "Medien\Icons\star_32px.png"

                        If Split(e.OriginalSource.tag, "|")(6) = "True" Then
                            mi.Header = "Als Favorit entfernen"
                        End If

                        AddHandler mi.Click, AddressOf MediaContextClick
                        cm.Items.Add(mi)
                    End If

                Catch ex As Exception

                End Try
            End If

            ' The report, category-removal and category-assignment items are skipped for objects
            ' 100 and 0.
            If lngActDBObjectID <> 100 And lngActDBObjectID <> 0 Then
                If Left(strActModul, 9) <> "Kataster-" Then

                    If lstSelectedBorders.Count <= 1 Then
                        'mi.Tag Array ist.. 0 = Pfad, 1 = Löschbar, 2 = PKey, 3 = Typ, 4 = Endung, 5 = Bild, 6 = No
                        If Split(e.OriginalSource.tag, "|")(3) = "Bilder" Then

                            mi = New MenuItem
                            mi.Tag = e.OriginalSource.tag
                            mi.Header = "Auf Bericht anzeigen"
                            mi.FontSize = 13
                            mi.IsCheckable = True
                            mi.Padding = New Thickness(0, 10, 0, 10)

                            Dim strSQL As String = "SELECT VisibleReport FROM tblDragAndDrop WHERE PrimaryKey = " & CLng(Val(Split(e.OriginalSource.tag, "|")(2)))

                            Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
                                Dim lngKey As Long = SQL.GetSingleIntFromSQL(strSQL, cnSQL)

                                mi.IsChecked = CType(lngKey, Boolean)
                            End Using

                            AddHandler mi.Click, AddressOf MediaContextClick
                            cm.Items.Add(mi)
                        End If
                    End If
                End If
                If lngActDocCatID > 0 Then
                    mi = New MenuItem
                    mi.Tag = e.OriginalSource.tag
                    mi.Header = "Kategorie entfernen"
                    mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                    AddHandler mi.Click, AddressOf MediaContextClick
                    cm.Items.Add(mi)
                End If

                ' As in LoadMedia, the categories are re-read once after the category editor was
                ' opened.
                If boolRefreshCategories Then
                    FillCategoryList()
                    boolRefreshCategories = False
                End If
                If DicKategories.Count > 0 Then
                    Dim miDocCatparent As MenuItem
                    miDocCatparent = New MenuItem
                    miDocCatparent.Tag = e.OriginalSource.tag
                    miDocCatparent.Header = "Kategorie zuweisen"
                    miDocCatparent.Template = Application.Current.TryFindResource("Template_DDBMenuItem")

                    For i = 0 To DicKategories.Count - 1
                        Dim miDocCat As MenuItem = New MenuItem
                        miDocCat.Tag = e.OriginalSource.tag
                        miDocCat.Header = DicKategories.Values(i)
                        miDocCat.Padding = New Thickness(0, 8, 0, 8)
                        miDocCat.Template = Application.Current.TryFindResource("Template_DDBMenuItem")

                        AddHandler miDocCat.Click, AddressOf MediaContextClick
                        miDocCatparent.Items.Add(miDocCat)
                    Next
                    cm.Items.Add(miDocCatparent)
                End If
            End If

            ' The separator sits above the final delete item.
            cm.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

            mi = New MenuItem
            mi.Tag = e.OriginalSource.tag
            mi.Header = "Löschen"
            mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi.Icon = "Medien\ContextMenu\löschen.png"
            AddHandler mi.Click, AddressOf MediaContextClick
            cm.Items.Add(mi)

            cm.IsOpen = True
        Else
            ' The background menu appears only when adding is allowed; otherwise right-clicking
            ' empty space does nothing.
            If boolShowAdd Then
                Dim mi As MenuItem

                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Hinzufügen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\hinzufügen.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                cm.Items.Add(mi)

                ' "Einfügen" is offered when the clipboard holds data in any format; ClipPaste
                ' itself accepts only file lists and images.
                If Clipboard.GetDataObject.GetFormats.Length >= 1 Then
                    mi = New MenuItem
                    mi.Tag = e.OriginalSource.tag
                    mi.Header = "Einfügen"
                    mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                    mi.Icon = "Medien\ContextMenu\einfügen.png"
                    AddHandler mi.Click, AddressOf MediaContextClick
                    cm.Items.Add(mi)
                End If

                ' "Ansicht anpassen" has no click handler; its four children carry the actions,
                ' which MediaContextClick maps to size codes 1, 2, 3 and 4.
                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Ansicht anpassen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                cm.Items.Add(mi)

                Dim mi2 As MenuItem
                mi2 = New MenuItem
                mi2.Tag = e.OriginalSource.tag
                mi2.Header = "Verkleinern"
                mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi2.Margin = New Thickness(0, 0, 0, 0)
                AddHandler mi2.Click, AddressOf MediaContextClick
                mi.Items.Add(mi2)

                mi2 = New MenuItem
                mi2.Tag = e.OriginalSource.tag
                mi2.Header = "Normal"
                mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi2.Margin = New Thickness(0, 0, 0, 0)
                AddHandler mi2.Click, AddressOf MediaContextClick
                mi.Items.Add(mi2)

                mi2 = New MenuItem
                mi2.Tag = e.OriginalSource.tag
                mi2.Header = "Vergrößern"
                mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi2.Margin = New Thickness(0, 0, 0, 0)
                AddHandler mi2.Click, AddressOf MediaContextClick
                mi.Items.Add(mi2)

                mi2 = New MenuItem
                mi2.Tag = e.OriginalSource.tag
                mi2.Header = "Details"
                mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi2.Margin = New Thickness(0, 0, 0, 0)
                AddHandler mi2.Click, AddressOf MediaContextClick
                mi.Items.Add(mi2)

                cm.IsOpen = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the size choice for the current user, client and object, then switches the view. A
    ''' read result of 0 is taken as "no row yet" and leads to an insert; any other value leads to
    ''' an update.
    ''' </summary>
    Private Sub CheckFieldValue_UCMediaSize(lngSizeType As Long)
        Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
            If SQL.GetSingleIntFromSQL("SELECT FieldValue     
            FROM tblFieldValue
            WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'DB_UCMediaSize') AND (FieldIdentity = " & lngActUserID & ") AND (secondFieldValue=" & lngActDBObjectID & ")", cnSQL) = 0 Then
                Dim Dic_Value As New Dictionary(Of String, String) From {
                    {"FieldValue", "'" & lngSizeType & "'"},
                        {"Group", "'DB_UCMediaSize'"},
                        {"FieldIdentity", lngActUserID},
                        {"secondFieldValue", lngActDBObjectID},
                        {"ClientID", lngActClientID}}
                SQL.InsertInto("tblFieldValue", Dic_Value, cnSQL)
            Else
                SQL.ExecuteSQLString("UPDATE tblFieldValue SET FieldValue='" & lngSizeType & "'
                WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'DB_UCMediaSize') AND (FieldIdentity = " & lngActUserID & ") AND (secondFieldValue=" & lngActDBObjectID & ")", cnSQL, False)
            End If
        End Using
        SetViewDetails(lngSizeType)
    End Sub

    ''' <summary>
    ''' Reads the stored size values for the group and reports True only when the first one is "4",
    ''' the detail-list code.
    ''' </summary>
    Private Function CheckViewDetails() As Boolean
        Dim boolDetails As Boolean = False
        Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
            Dim lstSize As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "DB_UCMediaSize", "", "", cnSQL)
            If lstSize.Count > 0 Then
                If lstSize(0) = "4" Then
                    boolDetails = True
                End If
            End If
        End Using
        Return boolDetails
    End Function

    ''' <summary>
    ''' Copies a file into the system temp folder under its display name and extension. Example:
    ''' field 5 "Plan" with field 4 "PDF" gives temp path + "Plan.PDF". An existing file of that
    ''' name is overwritten.
    ''' </summary>
    Private Function CopyAttachmentToTemp(Attachment As String) As String
        Dim AttachPath As String = Split(Attachment, "|")(0)

        Dim AttachName As String = Split(Attachment, "|")(5) & "." & Split(Attachment, "|")(4)

        Dim strTemp As String = System.IO.Path.GetTempPath
        File.Copy(AttachPath, strTemp & AttachName, True)

        Return strTemp & AttachName
    End Function

    ''' <summary>
    ''' Passes the entry's primary key to DragAndDrop.SetIsReference. In "Kataster" modules it also
    ''' passes the current object id of the active main page and True; otherwise it passes 0 and
    ''' False. Both favourite menu items call this same method.
    ''' </summary>
    Public Sub SetAsFavorite(Media As String)
        If Split(strActModul, "-")(0) = "Kataster" Then
            DragAndDrop.SetIsReference(Split(Media, "|")(2), DicMainPages(lngActDBObjectID).getActObjectID, True, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
        Else
            DragAndDrop.SetIsReference(Split(Media, "|")(2), 0, False, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
        End If

        RefreshSingleFlexiColumn()

    End Sub

    ''' <summary>
    ''' Sets the entry's category id to -1 through DragAndDrop.SetDocCatID, then reloads the record.
    ''' </summary>
    Private Sub SetNewKategory(Media As String)
        If Split(strActModul, "-")(0) = "Kataster" Then
            DragAndDrop.SetDocCatID(Split(Media, "|")(2), -1, True, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
        Else
            DragAndDrop.SetDocCatID(Split(Media, "|")(2), -1, False, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
        End If

        ' SearchMedia clears lstSelectedBorders, so when this runs in a loop the caller must copy
        ' the tags out first.
        Select Case lngActIDType
            Case -1 'Order
            Case 0  'Allgemein (ID)
                SearchMedia(lngAreaIDFremd, lngIDFremd, , ATC, , boolShowFavMenu)
            Case 1  'String
                SearchMedia(lngAreaIDFremd, , strIDFremd, ATC, , boolShowFavMenu)
        End Select
    End Sub

    ''' <summary>
    ''' Copies one or several files into a "copy" subfolder of the application's temp folder under
    ''' their display names and puts them on the clipboard as a file drop list. Errors are
    ''' swallowed, so a failed copy leaves the clipboard empty or partly filled.
    ''' </summary>
    Private Sub ClipCopy(sender As Object, e As RoutedEventArgs)
        Dim strTemp As String = strActApplicationPath & "temp"
        If Directory.Exists(strTemp) = False Then
            Directory.CreateDirectory(strTemp)
        End If

        Try
            Dim FileCollection = New System.Collections.Specialized.StringCollection

            Clipboard.Clear()
            ' The copy folder is deleted and recreated each time, so files left from an earlier
            ' copy never reach the clipboard.
            If Directory.Exists(strTemp & "copy\") = False Then
                Directory.CreateDirectory(strTemp & "copy\")
                File.SetAttributes(strTemp, IO.FileAttributes.Hidden)
            Else
                Directory.Delete(strTemp & "copy\", True)
                Directory.CreateDirectory(strTemp & "copy\")
                File.SetAttributes(strTemp, IO.FileAttributes.Hidden)
            End If

            ' With more than one selected tile, the selection is copied and the clicked item is
            ' ignored; with one or none, only the clicked item is copied.
            If lstSelectedBorders.Count > 1 Then
                For i = 0 To lstSelectedBorders.Count - 1
                    Dim strSourcePath As String = Split(lstSelectedBorders(i).Tag, "|")(0)
                    ' Keeps only the text after the last backslash of the display name. Example:
                    ' "Sub\Plan" becomes "Plan"; without a backslash InStrRev returns 0 and Mid
                    ' starts at 1, keeping the whole name.
                    Dim strRealTitle As String = Mid(Split(lstSelectedBorders(i).Tag, "|")(5), InStrRev(Split(lstSelectedBorders(i).Tag, "|")(5), "\") + 1)
                    Dim strTargetPath As String = strTemp & "copy\" & strRealTitle & "." & Split(lstSelectedBorders(i).Tag, "|")(4)
                    FileCopy(strSourcePath, strTargetPath)
                    FileCollection.Add(strTargetPath)
                    ' The clipboard is replaced on each pass with the growing collection, so after
                    ' the loop it holds every copied path.
                    Clipboard.SetFileDropList(FileCollection)
                Next
            Else
                Dim strSourcePath As String = Split(sender.tag, "|")(0)
                Dim strRealTitle As String = Mid(Split(sender.Tag, "|")(5), InStrRev(Split(sender.Tag, "|")(5), "\") + 1)
                Dim strTargetPath As String = strTemp & "copy\" & strRealTitle & "." & Split(sender.tag, "|")(4)
                FileCopy(strSourcePath, strTargetPath)
                FileCollection.Add(strTargetPath)
                Clipboard.SetFileDropList(FileCollection)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' In the tile view a double-click opens the file through explorer. Ctrl-click toggles
    ''' selection in both views; only the left Ctrl key counts.
    ''' </summary>
    Private Sub MediaMouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        If ViewDetail = False Then
            If e.ClickCount = 2 Then
                ' Tells SV_Media_MouseDoubleClick, which receives the same double-click
                ' afterwards, not to open the add-file dialog.
                AllowOpenExplorer = False
                Dim brd As Border = CType(CType(sender, StackPanel).Children(0), Border)
                Process.Start("explorer", Split(brd.Tag, "|")(0))
            End If
        End If

        If Input.Keyboard.IsKeyDown(Key.LeftCtrl) Then
            If ViewDetail Then
                ' In the detail view the sender is the detail element, whose content is expected
                ' to be a Border.
                SetMediaSelection(CType(sender.content, Border))
            Else
                SetMediaSelection(CType(CType(sender, StackPanel).Children(0), Border))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selection state is read from the border thickness: 2 or more means selected, and a second
    ''' click deselects. Tiles get 5 pixels for small and normal, and 6 for large and for the 300-pixel
    ''' tiles, plus a check mark
    ''' as the border's child.
    ''' </summary>
    Private Sub SetMediaSelection(brd As Border)
        If ViewDetail Then
            If brd.BorderThickness.Top >= 2 Then
                ResetMediaSelection(brd)
                Exit Sub
            Else

                brd.BorderThickness = New Thickness(2)
                brd.BorderBrush = Default_Blue

                Dim tbMark As New TextBlock
                tbMark.Text = "a"
                tbMark.FontWeight = FontWeights.SemiBold
                tbMark.FontFamily = New FontFamily("Webdings")
                tbMark.FontSize = 13
                tbMark.Padding = New Thickness(1)
                tbMark.HorizontalAlignment = HorizontalAlignment.Right
                tbMark.VerticalAlignment = VerticalAlignment.Top
                tbMark.Foreground = White
                tbMark.Background = Default_Blue
            End If
        Else
            If brd.BorderThickness.Top >= 2 Then
                ResetMediaSelection(brd)
                Exit Sub
            Else
                brd.BorderBrush = Default_Blue
                Dim lngThickness As Long
                Select Case lngExtraSize
                    Case -40
                        lngThickness = 5
                    Case 0
                        lngThickness = 5
                    Case 40, 200
                        lngThickness = 6
                End Select
                brd.BorderThickness = New Thickness(lngThickness)

                Dim tbMark As New TextBlock
                tbMark.Text = "a"
                tbMark.FontWeight = FontWeights.SemiBold
                tbMark.FontFamily = New FontFamily("Webdings")
                tbMark.FontSize = 13
                tbMark.Padding = New Thickness(1)
                tbMark.HorizontalAlignment = HorizontalAlignment.Right
                tbMark.VerticalAlignment = VerticalAlignment.Top
                tbMark.Foreground = White
                tbMark.Background = Default_Blue

                brd.Child = tbMark
            End If
        End If
        ' Each new selection appends the border, so the list order matches the click order.
        lstSelectedBorders.Add(brd)
    End Sub

    ''' <summary>
    ''' A border without a child goes back to no border. A border with a child, such as a tile
    ''' carrying its mark, goes back to the thin gray outline: 0.5 in the tile view and 1 in the
    ''' detail view. Tile borders also lose the mark, and the border leaves lstSelectedBorders.
    ''' </summary>
    Private Sub ResetMediaSelection(brd As Border)
        If IsNothing(brd.Child) Then
            brd.BorderThickness = New Thickness(0)
            brd.BorderBrush = Nothing
        Else
            If ViewDetail = False Then
                brd.BorderThickness = New Thickness(0.5)
            Else
                brd.BorderThickness = New Thickness(1)
            End If
            brd.BorderBrush = BorderLine_GrayLight

        End If
        If ViewDetail = False Then
            brd.Child = Nothing
        End If
        lstSelectedBorders.Remove(brd)
    End Sub

    ''' <summary>
    ''' Hover effect: the tile border fades to 75 % opacity almost at once and the caption turns
    ''' blue and semi-bold. It relies on the border being child 0 and the caption child 1.
    ''' </summary>
    Private Sub MediaMouseEnter(sender As Object, e As Input.MouseEventArgs)
        Dim brd As Border = CType(CType(sender, StackPanel).Children(0), Border)
        Dim tb As TextBlock = CType(CType(sender, StackPanel).Children(1), TextBlock)

        Dim doubleAnimation As DoubleAnimation = New DoubleAnimation
        With doubleAnimation
            .[To] = 0.75
            .Duration = TimeSpan.FromSeconds(0.01)
        End With

        brd.BeginAnimation(OpacityProperty, doubleAnimation)
        tb.Foreground = Default_Blue
        tb.FontWeight = FontWeights.SemiBold
    End Sub

    ''' <summary>
    ''' Undoes the hover: opacity returns to 1 over 0.3 seconds and the caption gets its gray,
    ''' normal style back.
    ''' </summary>
    Private Sub MediaMouseLeave(sender As Object, e As Input.MouseEventArgs)
        Dim brd As Border = CType(CType(sender, StackPanel).Children(0), Border)
        Dim tb As TextBlock = CType(CType(sender, StackPanel).Children(1), TextBlock)

        Dim doubleAnimation As DoubleAnimation = New DoubleAnimation
        With doubleAnimation
            .[To] = 1
            .Duration = TimeSpan.FromSeconds(0.3)
        End With

        brd.BeginAnimation(OpacityProperty, doubleAnimation)
        tb.Foreground = Default_SlateGray
        tb.FontWeight = FontWeights.Normal
    End Sub

    ''' <summary>
    ''' Fades in the drop overlay when a drag enters; ScrollViewer_Drop fades it out again on every
    ''' exit path.
    ''' </summary>
    Private Sub ScrollViewer_DragEnter(sender As Object, e As DragEventArgs)
        Dim doubleAnimation As DoubleAnimation = New DoubleAnimation()
        With doubleAnimation
            .[To] = 0.8
            .Duration = TimeSpan.FromSeconds(0.03)
        End With

        brdDragDrop.BeginAnimation(OpacityProperty, doubleAnimation)
    End Sub

    Private Sub ScrollViewer_DragLeave(sender As Object, e As DragEventArgs)
        Dim doubleAnimation As DoubleAnimation = New DoubleAnimation()
        With doubleAnimation
            .[To] = 0
            .Duration = TimeSpan.FromSeconds(0.05)
        End With

        brdDragDrop.BeginAnimation(OpacityProperty, doubleAnimation)
    End Sub

    ''' <summary>
    ''' Restarts the debounce on every change by stopping the old timer and starting a new one.
    ''' Concatenating Nothing turns a null Text into "", so the length check never sees null.
    ''' </summary>
    Private Sub TBSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If IsNothing(TimerChangeSource) = False Then
            TimerChangeSource.Stop()
        End If

        TimerChangeSource = New DispatcherTimer
        With TimerChangeSource
            If Len(sender.text & Nothing) > 0 Then
                ' TicksPerSecond / 10 * 6 is 10,000,000 / 10 * 6 = 6,000,000 ticks, a 0.6 second
                ' delay. Clearing the box uses a zero interval so the full list returns at the
                ' next tick.
                .Interval = New TimeSpan(TimeSpan.TicksPerSecond / 10 * 6)
            Else
                .Interval = New TimeSpan()
            End If

            .Start()
        End With

        ' The handler is attached after Start; that is still in time because ticks are delivered
        ' through the dispatcher after this handler returns.
        AddHandler TimerChangeSource.Tick, AddressOf ChangeSource
    End Sub

    ''' <summary>
    ''' Stops the timer so the filter runs once per pause. It then shows or hides each item by
    ''' whether its lowercase name plus extension, with the folder number in "Kataster-" modules,
    ''' contains the search text. An exception ends the pass, leaving later items as they were.
    ''' </summary>
    Public Sub ChangeSource(sender As Object, e As EventArgs)
        If IsNothing(sender) = False Then
            sender.Stop()
        End If

        Try
            If Me.WP_Media.Children.Count > 0 Then
                For n = 0 To Me.WP_Media.Children.Count - 1
                    Dim stp As StackPanel = Me.WP_Media.Children(n)
                    Dim strEndung As String = "." & Split(stp.Tag, "|")(4)
                    Dim strDaten As String = Split(stp.Tag, "|")(5).ToLower & strEndung.ToLower

                    If Left(strActModul, 9) = "Kataster-" Then
                        Dim arrPfadTeile As String() = Split(stp.Tag, "|")(0).Split("\")
                        Dim lngTeile As Long = arrPfadTeile.Length
                        Dim strGeneration As String = arrPfadTeile(lngTeile - 2)
                        strDaten = strDaten & " [" & CLng(strGeneration) & "]"
                    End If

                    ' InStr returns 1 for an empty search string, so an empty box shows every
                    ' item. Example: "Plan" with "JPG" gives "plan.jpg", which matches the search
                    ' "n.j".
                    If InStr(strDaten, TBSearch.Text.ToLower) > 0 Then
                        stp.Visibility = Visibility.Visible
                    Else
                        stp.Visibility = Visibility.Collapsed
                    End If
                Next
            End If

            If Me.SP_MediaDetails.Children.Count > 0 Then
                For n = 0 To Me.SP_MediaDetails.Children.Count - 1
                    Dim uc As UC_ElementMediaDetail = CType(Me.SP_MediaDetails.Children.Item(n), UC_ElementMediaDetail)
                    Dim strEndung As String = "." & Split(uc.Tag, "|")(4)
                    Dim strDaten As String = Split(uc.Tag, "|")(5).ToLower & strEndung.ToLower

                    If Left(strActModul, 9) = "Kataster-" Then
                        Dim arrPfadTeile As String() = Split(uc.Tag, "|")(0).Split("\")
                        Dim lngTeile As Long = arrPfadTeile.Length
                        Dim strGeneration As String = arrPfadTeile(lngTeile - 2)
                        strDaten = strDaten & " [" & CLng(strGeneration) & "]"
                    End If

                    If InStr(strDaten, TBSearch.Text.ToLower) > 0 Then
                        uc.Visibility = Visibility.Visible
                    Else
                        uc.Visibility = Visibility.Collapsed
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the category filter dropdown each time it is clicked: the editor entry, "Alle"
    ''' (-1), "Ohne" (-2), then one item per category from a parameterised query. The active filter
    ''' is shown bold, blue and checked.
    ''' </summary>
    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        DDB.Items.Clear()
        Dim mi As New MenuItem
        mi.Header = "Kategorien anlegen oder bearbeiten"
        mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
        AddHandler mi.Click, AddressOf MIEditKategories_Click
        DDB.Items.Add(mi)

        DDB.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

        mi = New MenuItem
        mi.Header = "Alle"
        mi.FontSize = 13
        mi.FontWeight = FontWeights.SemiBold
        ' Negative tags are the filter codes MenuItem_Click stores in lngActDocCatID; real
        ' categories use their positive DocCatID.
        mi.Tag = -1
        mi.Name = "MIAll"
        mi.Foreground = Default_SlateGray
        mi.Padding = New Thickness(0, 8, 0, 8)
        AddHandler mi.Click, AddressOf MenuItem_Click
        DDB.Items.Add(mi)
        If lngActDocCatID = -1 Then
            mi.FontWeight = FontWeights.Bold
            mi.Foreground = Default_Blue
            mi.IsChecked = True
        End If

        mi = New MenuItem
        mi.Header = "Ohne"
        mi.FontSize = 13
        mi.FontWeight = FontWeights.SemiBold
        mi.Tag = -2
        mi.Name = "MIWithout"
        mi.Foreground = Default_SlateGray
        mi.Padding = New Thickness(0, 8, 0, 8)
        AddHandler mi.Click, AddressOf MenuItem_Click
        DDB.Items.Add(mi)
        If lngActDocCatID = -2 Then
            mi.FontWeight = FontWeights.Bold
            mi.Foreground = Default_Blue
            mi.IsChecked = True
        End If

        DDB.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

        Dim strSQL As String = "SELECT tblDragAndDropDocCategory.DocCatID, tblDragAndDropDocCategory.DocCatName
        FROM tblDragAndDropDocCategory
        WHERE tblDragAndDropDocCategory.DBObjectMenuID=@ModulID AND tblDragAndDropDocCategory.ClientID=@ClientID"

        Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
            Using cmFields = New SqlCommand(strSQL, cnSQL)
                cmFields.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmFields.Parameters.AddWithValue("@ModulID", GetActMenuID(strActModul))
                Using dreader = cmFields.ExecuteReader
                    Do While dreader.Read
                        Dim miCat As New MenuItem
                        miCat.Header = dreader.Item("DocCatName")
                        miCat.Tag = dreader.Item("DocCatID")
                        miCat.FontSize = 13
                        miCat.FontWeight = FontWeights.SemiBold
                        miCat.Foreground = Default_SlateGray
                        miCat.Padding = New Thickness(0, 8, 0, 8)
                        AddHandler miCat.Click, AddressOf MenuItem_Click
                        DDB.Items.Add(miCat)

                        If dreader.Item("DocCatID") = lngActDocCatID Then
                            miCat.FontWeight = FontWeights.Bold
                            miCat.Foreground = Default_Blue
                            miCat.IsChecked = True
                        End If
                    Loop
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Stores the clicked filter, shows its name on the dropdown caption and reloads the current
    ''' record with it.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        lngActDocCatID = sender.tag
        DDB.Content = "Kategorie: " & sender.header & " "
        UpdateMedia()
    End Sub

    ''' <summary>
    ''' Opens the category editor and marks the category cache stale, so the next item menu re-reads
    ''' it.
    ''' </summary>
    Private Sub MIEditKategories_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditMediaCategories.xaml", True)
        boolRefreshCategories = True
    End Sub

    Private Sub btnOpenCamera_Click(sender As Object, e As RoutedEventArgs)
        OpenCamera()
    End Sub

    ''' <summary>
    ''' Background menu for the detail list: same key guard, zoom scaling and add, paste and
    ''' view-size items as the tile background menu, shown only when adding is allowed.
    ''' </summary>
    Private Sub SV_MediaDetails_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        Select Case lngActIDType
            Case -1 'Order
                Exit Sub
            Case 0  'Allgemein (ID)
                If lngIDFremd = Nothing Then
                    Exit Sub
                End If
            Case 1  'String
                If Len(strIDFremd) = 0 Then
                    Exit Sub
                End If
        End Select

        Dim cm As New ContextMenu
        cm.Template = Application.Current.TryFindResource("Template_ContextMenu")

        Dim C_ScaleTransform As ScaleTransform = TryCast(cm.LayoutTransform, ScaleTransform)

        If C_ScaleTransform Is Nothing Then
            C_ScaleTransform = New ScaleTransform(dblActZoomValue, dblActZoomValue)
            cm.LayoutTransform = C_ScaleTransform
        End If

        If boolShowAdd Then
            Dim mi As MenuItem


            mi = New MenuItem
            mi.Tag = e.OriginalSource.tag
            mi.Header = "Hinzufügen"
            mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi.Icon = "Medien\ContextMenu\hinzufügen.png"
            AddHandler mi.Click, AddressOf MediaContextClick
            cm.Items.Add(mi)

            If Clipboard.GetDataObject.GetFormats.Length >= 1 Then
                mi = New MenuItem
                mi.Tag = e.OriginalSource.tag
                mi.Header = "Einfügen"
                mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
                mi.Icon = "Medien\ContextMenu\einfügen.png"
                AddHandler mi.Click, AddressOf MediaContextClick
                cm.Items.Add(mi)
            End If

            mi = New MenuItem
            mi.Tag = e.OriginalSource.tag
            mi.Header = "Ansicht anpassen"
            mi.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            cm.Items.Add(mi)

            Dim mi2 As MenuItem
            mi2 = New MenuItem
            mi2.Tag = e.OriginalSource.tag
            mi2.Header = "Verkleinern"
            mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi2.Margin = New Thickness(0, 0, 0, 0)
            AddHandler mi2.Click, AddressOf MediaContextClick
            mi.Items.Add(mi2)

            mi2 = New MenuItem
            mi2.Tag = e.OriginalSource.tag
            mi2.Header = "Normal"
            mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi2.Margin = New Thickness(0, 0, 0, 0)
            AddHandler mi2.Click, AddressOf MediaContextClick
            mi.Items.Add(mi2)

            mi2 = New MenuItem
            mi2.Tag = e.OriginalSource.tag
            mi2.Header = "Vergrößern"
            mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi2.Margin = New Thickness(0, 0, 0, 0)
            AddHandler mi2.Click, AddressOf MediaContextClick
            mi.Items.Add(mi2)

            mi2 = New MenuItem
            mi2.Tag = e.OriginalSource.tag
            mi2.Header = "Details"
            mi2.Template = Application.Current.TryFindResource("Template_DDBMenuItem")
            mi2.Margin = New Thickness(0, 0, 0, 0)
            AddHandler mi2.Click, AddressOf MediaContextClick
            mi.Items.Add(mi2)
            cm.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the file dialog only while a record key is active; a numeric key of 0 counts as none
    ''' because Nothing equals 0 for a Long.
    ''' </summary>
    Private Sub btnAddMedia_Click(sender As Object, e As RoutedEventArgs)
        Select Case lngActIDType
            Case -1 'Order
                Exit Sub
            Case 0  'Allgemein (ID)
                If lngIDFremd = Nothing Then
                    Exit Sub
                End If
            Case 1  'String
                If Len(strIDFremd) = 0 Then
                    Exit Sub
                End If
        End Select
        AddFile()
    End Sub

    ''' <summary>
    ''' Sets the flag that the next LoadMedia run reads to skip the 30-item cap; LoadMedia clears it
    ''' again afterwards.
    ''' </summary>
    Private Sub btnLoadAllMedia_Click(sender As Object, e As RoutedEventArgs)
        boolLoadAllMedia = True
        RefreshSingleFlexiColumn()

    End Sub

    ''' <summary>
    ''' Cleared when an item double-click opens a file, so the scroll viewer's own double-click
    ''' handler skips the add dialog once and then sets it back to True.
    ''' </summary>
    Dim AllowOpenExplorer As Boolean = True

    ''' <summary>
    ''' Double-clicking empty space opens the add-file dialog, unless an item double-click just
    ''' opened a file.
    ''' </summary>
    Private Sub SV_Media_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        If boolShowAdd Then
            If AllowOpenExplorer Then
                AddFile()
            End If
            AllowOpenExplorer = True
        End If
    End Sub
    ''' <summary>
    ''' Warning icon shown for files that cannot be found.
    ''' </summary>
    Dim DefaultNoMedia As New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_red_16px.png"))

    ''' <summary>
    ''' Contains no Await, so it runs synchronously. It passes Nothing as the string key and the
    ''' active backend path, client and category filter, not its own parameters of those names.
    ''' </summary>
    Private Async Function GetMediaAsync(lngAreaID As Long, lngID As Long, strID As String, strBackendPath As String, lngClientID As Long, Conn_SQL As SqlConnection, Optional DocCatID As Long = -1, Optional Dokumentenmanagement As Boolean = False) As Task(Of List(Of String))
        Return DragAndDrop.GetMedia(lngAreaID, lngID, Nothing, strActBackendPath, lngActClientID, Conn_SQL, lngActDocCatID, Dokumentenmanagement)
    End Function

    ''' <summary>
    ''' Central handler for item and background menus and for detail-element double-clicks. After
    ''' the key guard it dispatches on the lowercase header text, so renaming a header in a menu
    ''' builder also needs the matching Case here. Unknown headers fall to category assignment.
    ''' </summary>
    Private Async Sub MediaContextClick(sender As Object, e As RoutedEventArgs)
        Select Case lngActIDType
            Case -1 'Order
                Exit Sub
            Case 0  'Allgemein (ID)
                If lngIDFremd = Nothing Then
                    Exit Sub
                End If
            Case 1  'String
                If Len(strIDFremd) = 0 Then
                    Exit Sub
                End If
        End Select

        ' A double-click on a detail element arrives here; it opens the file and blocks the next
        ' add dialog.
        If e.RoutedEvent.Name = "MouseDoubleClick" Then
            AllowOpenExplorer = False
            Process.Start("explorer", Split(sender.tag, "|")(0))
            Exit Sub
        End If

        ' The header of the clicked item, not of the sender, is used; for submenu items these are
        ' the same item.
        Dim strHeader As String = e.OriginalSource.header.ToString.ToLower

        Select Case strHeader
            Case "alle markierungen entfernen"
                ' Runs backwards because ResetMediaSelection removes each border from the list
                ' being walked.
                For i = lstSelectedBorders.Count - 1 To 0 Step -1
                    ResetMediaSelection(lstSelectedBorders(i))
                Next
                lstSelectedBorders.Clear()

            Case "öffnen"
                Process.Start("explorer", Split(sender.tag, "|")(0))

            ' Maps the choice to size codes 3 (large), 1 (small) and 2 (normal), stores it,
            ' re-reads lngExtraSize and reloads. Type -1 has no record, so nothing is reloaded.
            Case "vergrößern", "verkleinern", "normal"
                Dim lngSizeType As Long
                If e.OriginalSource.header.ToString.ToLower = "vergrößern" Then
                    lngSizeType = 3
                ElseIf e.OriginalSource.header.ToString.ToLower = "verkleinern" Then
                    lngSizeType = 1
                Else
                    lngSizeType = 2
                End If
                CheckFieldValue_UCMediaSize(lngSizeType)
                Select Case lngActIDType
                    Case -1 'Order
                    Case 0  'Allgemein (ID)
                        ReadExtraSize()
                        SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                    Case 1  'String
                        ReadExtraSize()
                        SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
                End Select

            ' Stores code 4, which switches to the detail list through SetViewDetails, then
            ' reloads into the now visible panel.
            Case "details"
                CheckFieldValue_UCMediaSize(4)
                Select Case lngActIDType
                    Case -1 'Order
                    Case 0  'Allgemein (ID)
                        SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                    Case 1  'String
                        SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
                End Select

            Case "hinzufügen"
                AddFile()

            Case "einfügen"
                ClipPaste(sender, e)

            Case "kopieren"
                ClipCopy(sender, e)

            Case "umbenennen"
                Mod_Ressourcenmanager_Funktionen.strNote_Rename = sender.tag
                Mod_Ressourcenmanager_Funktionen.Rename_UCMedia_Gobal = Me
                SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_RenameMedia.xaml", True)

            ' Copies every selected file, or just the clicked one, to the temp folder, hands the
            ' copies to clsMail for an Outlook message and deletes them once SendMailWithOutlook
            ' returns.
            Case "per e-mail versenden"
                Me.Cursor = Cursors.Wait
                Dim Mail As New clsMail(strActApplicationPath, CInt(lngActClientID), strActUsername)
                Dim lstAttachments As New List(Of String)
                If lstSelectedBorders.Count > 0 Then
                    For i = 0 To lstSelectedBorders.Count - 1
                        lstAttachments.Add(CopyAttachmentToTemp(lstSelectedBorders(i).Tag))
                    Next
                Else
                    lstAttachments.Add(CopyAttachmentToTemp(sender.tag))
                End If
                Mail.SendMailWithOutlook(strActApplicationTitle & "-Medienversand", "Sehr geehrte Damen und Herren, " & vbCrLf & vbCrLf & "im Anhang erhalten Sie Mediendateien aus DINOB." & vbCrLf & vbCrLf & "Mit freundlichen Grüßen" & vbCrLf, lstAttachments, "", "")
                For i = 0 To lstAttachments.Count - 1
                    File.Delete(lstAttachments(i))
                Next
                Me.Cursor = Cursors.Arrow

            ' Asks for confirmation first; both favourite headers end in the same SetAsFavorite
            ' call.
            Case "als favorit markieren"
                If Await ShowMessageBox(CurrentWindow, "Favoritenbild setzen", "Soll das gewählte Bild wirklich als Favoritenbild gesetzt werden?", "Ja", "Nein", "", "", 0) Then
                    SetAsFavorite(sender.tag)
                End If

            Case "als favorit entfernen"
                If Await ShowMessageBox(CurrentWindow, "Favoritenbild entfernen", "Soll das Favoritenbild wirklich entfernt werden?", "Ja", "Nein", "", "", 0) Then
                    SetAsFavorite(sender.tag)
                End If

            ' IsCheckable flips IsChecked before Click fires, so the value read here is the new
            ' state and is written to VisibleReport as 1 or 0.
            Case "auf bericht anzeigen"
                Dim lngVisible As Integer = 1
                If sender.ischecked = False Then
                    lngVisible = 0
                End If
                Dim Dic_Value As New Dictionary(Of String, String)
                Dic_Value.Add("VisibleReport", CStr(lngVisible))
                Using cnSQL = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, , -1)
                    SQL.UpdateTable("tblDragAndDrop", "PrimaryKey", CLng(Split(sender.tag, "|")(2)), "", Dic_Value, cnSQL)
                End Using

            Case "kategorie entfernen"
                If Await ShowMessageBox(CurrentWindow, "Aus Kategorie entfernen", "Sollen die selektierten Dateien wirklich aus dieser Kategorie entfernt werden?", "Ja", "Nein", "", "", 0) Then
                    ' The tags are copied out first because each SetNewKategory call reloads
                    ' through SearchMedia, which empties lstSelectedBorders.
                    Dim lstMediaTags As New List(Of String)
                    If lstSelectedBorders.Count > 1 Then
                        For i = 0 To lstSelectedBorders.Count - 1
                            lstMediaTags.Add(lstSelectedBorders(i).Tag)
                        Next
                        For i = 0 To lstMediaTags.Count - 1
                            SetNewKategory(lstMediaTags(i))
                        Next
                    Else
                        SetNewKategory(sender.tag)
                    End If
                End If

            ' Several selected files are deleted after one confirmation and reloaded once. A
            ' single file is reloaded too and, except for object 73, RefreshSingleFlexiColumn also
            ' runs.
            Case "löschen"
                If lstSelectedBorders.Count > 1 Then
                    If Await ShowMessageBox(CurrentWindow, "Löschen", "Sollen die " & lstSelectedBorders.Count & " selektierten Dateien wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
                        For i = 0 To lstSelectedBorders.Count - 1
                            ' Field 2 must be numeric and field 1 must convert to Boolean; each
                            ' delete opens its own connection.
                            DragAndDrop.DeleteMedia(CLng(Split(lstSelectedBorders(i).Tag, "|")(2)), CBool(Split(lstSelectedBorders(i).Tag, "|")(1)), Split(lstSelectedBorders(i).Tag, "|")(0), SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        Next
                        Select Case lngActIDType
                            Case -1 'Order
                            Case 0  'Allgemein (ID)
                                SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                            Case 1  'String
                                SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
                        End Select
                    End If
                Else
                    If Await ShowMessageBox(CurrentWindow, "Löschen", "Soll die Datei '" & Split(sender.tag, "|")(5) & "' wirklich gelöscht werden?", "Ja", "Nein", "", "", 0) Then
                        DragAndDrop.DeleteMedia(CLng(Split(sender.tag, "|")(2)), CBool(Split(sender.tag, "|")(1)), Split(sender.tag, "|")(0), SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        Select Case lngActIDType
                            Case -1 'Order
                                Exit Sub
                            Case 0  'Allgemein (ID)
                                SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                            Case 1  'String
                                SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
                        End Select
                        If lngActDBObjectID <> 73 Then
                            RefreshSingleFlexiColumn()
                        End If
                    End If
                End If

            ' Category assignment: the clicked item's parent header identifies the submenu.
            Case Else
                Dim miSource As MenuItem = CType(e.OriginalSource, MenuItem)
                Dim strParentHeader As String = CType(miSource.Parent, MenuItem).Header.ToString.ToLower
                If strParentHeader = "kategorie zuweisen" Then
                    Dim lngDocCatID As Long
                    For i = 0 To DicKategories.Count - 1
                        ' Maps the clicked name back to its id. With two categories of the same
                        ' name, the first one in the dictionary wins.
                        If DicKategories.Values(i) = miSource.Header.ToString Then
                            lngDocCatID = DicKategories.Keys(i)
                            Exit For
                        End If
                    Next
                    ' If no name matched, the id stays 0 and nothing is changed or reloaded.
                    If lngDocCatID > 0 Then
                        If lstSelectedBorders.Count > 1 Then
                            For i = 0 To lstSelectedBorders.Count - 1
                                If Split(strActModul, "-")(0) = "Kataster" Then
                                    DragAndDrop.SetDocCatID(CLng(Split(lstSelectedBorders(i).Tag, "|")(2)), lngDocCatID, True, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                                Else
                                    DragAndDrop.SetDocCatID(CLng(Split(lstSelectedBorders(i).Tag, "|")(2)), lngDocCatID, False, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                                End If
                            Next
                        ElseIf Split(strActModul, "-")(0) = "Kataster" Then
                            DragAndDrop.SetDocCatID(CLng(Split(miSource.Tag, "|")(2)), lngDocCatID, True, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        Else
                            DragAndDrop.SetDocCatID(CLng(Split(miSource.Tag, "|")(2)), lngDocCatID, False, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False))
                        End If
                        Select Case lngActIDType
                            Case -1 'Order
                            Case 0  'Allgemein (ID)
                                SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                            Case 1  'String
                                SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
                        End Select
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lets the user pick up to 30 files and saves each to the active record with the current
    ''' category; more than 30 cancels the whole add with a message. In favourite-picture mode,
    ''' non-image files are skipped without a message. The view reloads at the end.
    ''' </summary>
    Private Async Sub AddFile()
        Dim ofd As New Microsoft.Win32.OpenFileDialog With {.Multiselect = True}
        If ofd.ShowDialog() = True Then
            If ofd.FileNames.Length > 30 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es können maximal 30 Medien auf einmal hinzugefügt werden!", "Ok", "", "", "", 0)
                Exit Sub
            End If

            SetUCMedia_Loading(True)
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            For Each strFile As String In ofd.FileNames
                If UC_UseForFavoritePictures Then
                    Dim strExtension As String = Path.GetExtension(strFile).ToLower
                    If strExtension <> ".png" AndAlso strExtension <> ".jpg" AndAlso strExtension <> ".jpeg" Then
                        Continue For
                    End If
                End If
                Select Case lngActIDType
                    Case -1 'Order
                        SetUCMedia_Loading(False)
                        Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Falscher Typ!", "Ok", "", "", "", 0)
                        Exit Sub
                    Case 0  'Allgemein (ID)
                        ' This path passes 0, 0 as the two size arguments of SaveMedia, while
                        ' paste and drop pass 800, 600.
                        DragAndDrop.SaveMedia(lngAreaIDFremd, lngIDFremd, Nothing, strFile, strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 0, 0, lngActDocCatID, lngShrinkPics, True)
                    Case 1  'String
                        DragAndDrop.SaveMedia(lngAreaIDFremd, 0, strIDFremd, strFile, strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 0, 0, lngActDocCatID, lngShrinkPics, True)
                    Case Else
                        SetUCMedia_Loading(False)
                End Select
            Next
            SetUCMedia_Loading(False)
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)

            ' Reloads through SearchMedia so the new files appear and the tab header count
            ' updates.
            Select Case lngActIDType
                Case -1 'Order
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Falscher Typ!", "Ok", "", "", "", 0)
                Case 0  'Allgemein (ID)
                    SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                Case 1  'String
                    SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Pastes either a file list (up to 30, filtered in favourite mode) or a bitmap image. The
    ''' image is written to a temporary PNG, saved as media and the temp file removed. The clipboard
    ''' is emptied and the record reloaded afterwards.
    ''' </summary>
    Private Async Sub ClipPaste(sender As Object, e As RoutedEventArgs)
        If Clipboard.ContainsFileDropList Then
            Dim FileCollection As System.Collections.Specialized.StringCollection = Clipboard.GetFileDropList
            If FileCollection.Count > 30 Then
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es können maximal 30 Medien auf einmal hinzugefügt werden!", "Ok", "", "", "", 0)
                Exit Sub
            End If

            SetUCMedia_Loading(True)
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)
            For Each strFile As String In FileCollection
                If UC_UseForFavoritePictures Then
                    Dim strExtension As String = Path.GetExtension(strFile).ToLower
                    If strExtension <> ".png" AndAlso strExtension <> ".jpg" AndAlso strExtension <> ".jpeg" Then
                        Continue For
                    End If
                End If
                Select Case lngActIDType
                    Case -1 'Order
                        Exit Sub
                    Case 0  'Allgemein (ID)
                        DragAndDrop.SaveMedia(lngAreaIDFremd, lngIDFremd, Nothing, strFile, strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 800, 600, lngActDocCatID, lngShrinkPics, True)
                    Case 1  'String
                        DragAndDrop.SaveMedia(lngAreaIDFremd, 0, strIDFremd, strFile, strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 800, 600, lngActDocCatID, lngShrinkPics, True)
                End Select
            Next
            SetUCMedia_Loading(False)
            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        ElseIf Clipboard.ContainsImage Then
            Try
                Using imgClipboard As System.Drawing.Image = My.Computer.Clipboard.GetImage
                    ' The temp name is the current time text with dots, colons and spaces removed,
                    ' then "_", the user id and "_.png", so one user's pastes differ by time.
                    Dim strTempFile As String = strActApplicationTempPath & Replace(Replace(Replace(Now.ToString, ".", ""), ":", ""), " ", "") & "_" & lngActUserID & "_.png"
                    If Directory.Exists(strActApplicationTempPath) = False Then
                        Directory.CreateDirectory(strActApplicationTempPath)
                    End If
                    imgClipboard.Save(strTempFile, ImageFormat.Png)
                    DragAndDrop.SaveMedia(lngAreaIDFremd, If(lngActIDType = 1, 0, lngIDFremd), If(lngActIDType = 1, strIDFremd, Nothing), strTempFile, strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 800, 600, lngActDocCatID, lngShrinkPics, True)
                    ' The temporary PNG is removed after SaveMedia returns; an error is shown in a
                    ' message box instead of being swallowed.
                    File.Delete(strTempFile)
                End Using
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

        Clipboard.Clear()
        Select Case lngActIDType
            Case -1 'Order
            Case 0  'Allgemein (ID)
                SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
            Case 1  'String
                SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
        End Select
    End Sub

    ''' <summary>
    ''' Handles files dropped on the control. It refuses drops while the main page's record is still
    ''' new, or while no record key is active, hiding the overlay each time. More than 30 files
    ''' cancels the drop. Otherwise each file is saved with the current category and the view
    ''' reloads.
    ''' </summary>
    Private Async Sub ScrollViewer_Drop(sender As Object, e As DragEventArgs)
        Try
            ' If the main page lookup throws, for example for an object id with no entry in
            ' DicMainPages, the new-record check is skipped and the drop goes on.
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolNew Then
                brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
                Await ShowMessageBox(CurrentWindow, "Einfügen nicht möglich", "Der neue Datensatz muss zuerst gespeichert werden, bevor Medien hinzugefügt werden können.", "Ok", "", "", "", 0)
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        Select Case lngActIDType
            Case -1 'Order
                brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
                ' Object 73 gets a specific message saying media can only be added to a "Schaden"
                ' record.
                If lngActDBObjectID = 73 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Medien können nur zu einem Schaden hinzugefügt werden!", "Ok", "", "", "", 0)
                Else
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Falscher Typ!", "Ok", "", "", "", 0)
                End If
                Exit Sub
            Case 0  'Allgemein (ID)
                If lngIDFremd = Nothing Then
                    brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
                    Exit Sub
                End If
            Case 1  'String
                If Len(strIDFremd) = 0 Then
                    brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
                    Exit Sub
                End If
        End Select

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' The drop data is an array of paths, so its length is the number of dropped files.
            If e.Data.GetData(DataFormats.FileDrop).length > 30 Then
                brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Es können maximal 30 Medien auf einmal hinzugefügt werden!", "Ok", "", "", "", 0)
                Exit Sub
            End If

            brdDragDrop.BeginAnimation(OpacityProperty, New DoubleAnimation(0, TimeSpan.FromSeconds(0.01)))
            SetUCMedia_Loading(True)
            SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

            ' In favourite-picture mode only .png, .jpg and .jpeg files are saved; other dropped
            ' files are skipped without a message.
            For Each objFile As Object In e.Data.GetData(DataFormats.FileDrop)
                If UC_UseForFavoritePictures Then
                    Dim strExtension As String = Path.GetExtension(CStr(objFile)).ToLower
                    If strExtension <> ".png" AndAlso strExtension <> ".jpg" AndAlso strExtension <> ".jpeg" Then
                        Continue For
                    End If
                End If
                Select Case lngActIDType
                    Case -1 'Order
                        Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Falscher Typ!", "Ok", "", "", "", 0)
                        Exit Sub
                    Case 0  'Allgemein (ID)
                        DragAndDrop.SaveMedia(lngAreaIDFremd, lngIDFremd, Nothing, CStr(objFile), strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 800, 600, lngActDocCatID, lngShrinkPics, True)
                    Case 1  'String
                        DragAndDrop.SaveMedia(lngAreaIDFremd, 0, strIDFremd, CStr(objFile), strActBackendPath, lngActClientID, lngActUserID, strActUsername, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False), 800, 600, lngActDocCatID, lngShrinkPics, True)
                End Select
            Next

            SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
            SetUCMedia_Loading(False)

            Select Case lngActIDType
                Case -1 'Order
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Falscher Typ!", "Ok", "", "", "", 0)
                Case 0  'Allgemein (ID)
                    SearchMedia(lngAreaIDFremd, lngIDFremd, "", ATC, False, boolShowFavMenu, True)
                Case 1  'String
                    SearchMedia(lngAreaIDFremd, 0, strIDFremd, ATC, False, boolShowFavMenu, True)
            End Select
        End If
    End Sub

End Class
