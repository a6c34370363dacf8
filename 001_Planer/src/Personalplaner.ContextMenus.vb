' Builds the right-click menus of the planner form and handles its toolbar, zoom, resize and
' scroll events. showModeContext fills the grid's menu with a month choice, refresh,
' carry-forward, one coloured entry per absence code and a delete entry. Its handlers pass the
' chosen code, or the delete entry's position, to changeGrid.FillSelected. ShowOptionalContext
' builds a second menu that toggles optional columns through arrayOptVisible, and
' arrayOptSavedState keeps the layout to return to after a collapse. ReloadAndResize is the shared
' rebuild path: it locks the form, saves search terms and scroll position, reloads the grid,
' restores both and slides the side panel back in.
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Drawing.Drawing2D

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces gridPlaner's menu with a new one whose layout depends on intPARGridMode and the
    ''' diff mode flags. arrayFehlzeiten holds four parallel lists (captions, codes, colours,
    ''' names), all read at the same position intC. In mode 8 the refresh entry, carry-forward and
    ''' its separator are left out, so the first absence entry moves from position 5 to position 2.
    ''' Absence and delete entries appear only outside diff mode, or in diff mode when
    ''' boolDiffBuchen is set.
    ''' </summary>
    Public Sub showModeContext()
        Dim arrayFehlzeitCodes As ArrayList = arrayFehlzeiten(1)
        Dim arrayFehlzeitBGColors As ArrayList = arrayFehlzeiten(2)
        Dim arrayFehlzeitNames As ArrayList = arrayFehlzeiten(3)
        Dim arrayFehlzeitCaptions As ArrayList = arrayFehlzeiten(0)

        Dim intC As Integer = 0

        Dim size As Size
        ' Both box sides scale with zoom: 25 pixels at dblZoom 1.0, 20 pixels at 0.8.
        Dim boxW As Integer = 25 * dblZoom
        Dim boxH As Integer = 25 * dblZoom


        Dim ContextGrid As New ContextMenuStrip

        Dim imgCalendar As Bitmap = My.Resources.calendar
        Dim ClickOption0 As New ToolStripMenuItem("Monatsauswahl / Aktuell: " & btDatePicker.Text, imgCalendar)
        ClickOption0.ImageScaling = ToolStripItemImageScaling.None
        AddHandler ClickOption0.Click, AddressOf ClickContextModiMonth
        ContextGrid.Items.Add(ClickOption0)

        ContextGrid.Items.Add("-")
        Dim imgRefreshBig As Bitmap = My.Resources.Refresh
        Dim QueryRefresh As ToolStripMenuItem
        If Not intPARGridMode = 8 Then
            QueryRefresh = New ToolStripMenuItem("Aktualisieren", imgRefreshBig)
            QueryRefresh.ImageScaling = ToolStripItemImageScaling.None
            AddHandler QueryRefresh.Click, AddressOf ClickContextModiRefresh
            ContextGrid.Items.Add(QueryRefresh)
        End If


        If Not boolDiffModus Or (boolDiffModus And boolDiffBuchen) Then

            Dim imgRight As Bitmap = My.Resources.doubleArrowRight
            If Not intPARGridMode = 8 Then
                Dim ClickOptionFort As New ToolStripMenuItem("Fortschreiben", imgRight)
                ClickOptionFort.ImageScaling = ToolStripItemImageScaling.None
                AddHandler ClickOptionFort.Click, AddressOf ClickContextModiFortschreiben
                ContextGrid.Items.Add(ClickOptionFort)
                ContextGrid.Items.Add("-")
            End If


            For Each item As String In arrayFehlzeitCodes
                If Not arrayFehlzeitNames(intC) Is DBNull.Value Then
                    size = TextRenderer.MeasureText(arrayFehlzeitNames(intC), fontStandard)
                Else
                    size.Width = 10 : size.Height = 10
                End If
                ' This overrides the size set just above, so every swatch is a square of 20×zoom.
                ' The 25×zoom rectangle filled below is larger and gets clipped, which colours the
                ' whole bitmap, e.g. all of a 20×20 bitmap at zoom 1.0.
                size.Width = 20 * dblZoom : size.Height = 20 * dblZoom
                Dim b = New Bitmap(size.Width, size.Height)

                ' Colours are stored as Win32 colour integers and converted with
                ' ColorTranslator.FromWin32.
                Dim col As Color = ColorTranslator.FromWin32(arrayFehlzeitBGColors(intC))
                Dim brush As SolidBrush = New System.Drawing.SolidBrush(col)
                Dim flag As Graphics = Graphics.FromImage(b)
                flag.FillRectangle(brush, 0, 0, boxW, boxH)
                flag.Dispose()
                brush.Dispose()
                Dim itemModi As New ToolStripMenuItem(item, b)
                ' Tag holds the code's position in the parallel lists, which ClickContextModi
                ' hands to FillSelected.
                itemModi.Tag = intC
                itemModi.ImageScaling = ToolStripItemImageScaling.None
                AddHandler itemModi.Click, AddressOf ClickContextModi
                ContextGrid.Items.Add(itemModi)
                intC += 1
            Next

            Dim delImg As Bitmap = My.Resources.delete
            ContextGrid.Items.Add("-")
            Dim ClickOptionDel As New ToolStripMenuItem("Löschen", delImg)
            ClickOptionDel.ImageScaling = ToolStripItemImageScaling.None
            AddHandler ClickOptionDel.Click, AddressOf ClickContextModi
            ContextGrid.Items.Add(ClickOptionDel)

            ' The height is recorded before the optional customer entry and taken again after it
            ' is added, so intContextHeight matches the menu as finally built.
            intContextHeight = ContextGrid.Height
            ' ClickContextModi compares the clicked entry's position in the menu against this value
            ' to recognise the delete entry.
            intContextDeleteIndex = ContextGrid.Items.IndexOf(ClickOptionDel)

            ' For one strKunde value, a sick-note entry follows. It uses the first absence code's
            ' colour and the swatch size left over from the loop, and it runs KrankmeldungWord
            ' instead of FillSelected.
            If strKunde = "Landkreis Raltanor" Then
                ContextGrid.Items.Add("-")
                Dim krankbox As New Bitmap(size.Width, size.Height)
                Dim kBG As New SolidBrush(ColorTranslator.FromWin32(arrayFehlzeitBGColors(0)))
                Dim kFlag As Graphics = Graphics.FromImage(krankbox)
                kFlag.FillRectangle(kBG, 0, 0, boxW, boxH)
                kFlag.Dispose()
                kBG.Dispose()

                Dim itemKrank As New ToolStripMenuItem("Krankmeldung", krankbox)
                itemKrank.ImageScaling = ToolStripItemImageScaling.None
                AddHandler itemKrank.Click, AddressOf ClickContextModiKrank
                ContextGrid.Items.Add(itemKrank)

                intContextHeight = ContextGrid.Height
            End If

            ContextGrid.AutoSize = True
            ' The menu box is set to seven calendar columns wide and six rows high; the entries
            ' below take this width.
            ContextGrid.Width = (intCalendarColWidth) * 7
            ContextGrid.Height = (intCalendarRowHeight) * 6


        End If

        ' Two passes: the first turns AutoSize off and sets font and centring, the second gives
        ' every entry the full menu width and one calendar row of height.
        For index As Int16 = 0 To ContextGrid.Items.Count - 1
            ContextGrid.Items(index).AutoSize = False
            ContextGrid.Items(index).Font = fontStandard
            ContextGrid.Items(index).TextAlign = ContentAlignment.MiddleCenter
        Next

        For index0 As Int16 = 0 To ContextGrid.Items.Count - 1
            ContextGrid.Items(index0).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 1)
        Next

        ' Separators are shrunk to half a row. Items(1) is the separator after the month entry.
        ' Items(4) is the one after carry-forward, which exists only outside mode 8. Items(Count -
        ' 2) is the separator before the last entry, which is either the delete entry or, in the
        ' customer case, the sick-note entry.
        If Not boolDiffModus Or (boolDiffModus And boolDiffBuchen) Then
            ContextGrid.Items(ContextGrid.Items.Count - 2).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.5)
            ContextGrid.Items(1).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.5)
            If Not intPARGridMode = 8 Then
                ContextGrid.Items(4).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.5)
            End If
        End If


        ' The new menu is installed before the previous one is disposed, so the grid never points
        ' at a disposed menu; each call builds a fresh menu.
        Dim oldContextGrid As ContextMenuStrip = gridPlaner.ContextMenuStrip
        gridPlaner.ContextMenuStrip = ContextGrid
        If oldContextGrid IsNot Nothing AndAlso oldContextGrid IsNot ContextGrid Then
            oldContextGrid.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Makes sure the side panel is shown and the carry-forward panel is open. When the panel is
    ''' hidden, the show/hide button starts the slide and messages are pumped until boolIsSliding
    ''' clears, so the following steps act on a fully shown panel. If BorderFort is already visible
    ''' nothing else happens; otherwise an open options panel is closed through its own button
    ''' first.
    ''' </summary>
    Public Sub ClickContextModiFortschreiben(ByVal sender As Object, ByVal e As EventArgs)
        If boolHidden Then
            btShowHide.PerformClick()
            While boolIsSliding
                Application.DoEvents()
            End While
        Else

        End If
        If BorderFort.Visible Then

        Else
            If BorderOptions.Visible Then
                btFunctions.PerformClick()
            End If
            btFortschreiben.PerformClick()
        End If
    End Sub
    Public Sub ClickContextModiRefresh(ByVal sender As Object, ByVal e As EventArgs)
        ReloadAndResize()
    End Sub
    Public Sub ClickContextModiKrank(ByVal sender As Object, ByVal e As EventArgs)
        KrankmeldungWord()
    End Sub
    ''' <summary>
    ''' Absence entries pass their list position from Tag, with Nothing as the second argument; the
    ''' delete entry passes its menu position, with 1 as the second argument.
    ''' </summary>
    Public Sub ClickContextModi(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolStripMenuItem = sender
        ' The clicked entry's position in the menu. Only this value decides whether the delete
        ' path runs; it lies past the absence lists, so the IDs come from the cells.
        Dim index As Integer = item.Owner.Items.IndexOf(item)
        If Not index = intContextDeleteIndex Then
            changeGrid.FillSelected(item.Tag, Nothing)
        Else
            changeGrid.FillSelected(index, 1)
        End If
    End Sub
    Public Sub ClickContextModiMonth(ByVal sender As Object, ByVal e As EventArgs)
        BtDatePicker_Click(Me, New EventArgs)

    End Sub
    ''' <summary>
    ''' Builds the optional-column menu from arrayOptList, where arrayOptVisible holds 1 for shown
    ''' and 0 for hidden at the same position. Each entry's Tag is that position, which
    ''' OptionContext_Click reads back.
    ''' </summary>
    Public Sub ShowOptionalContext()
        Dim ContextGrid As New ContextMenuStrip
        Dim ClickOption As Windows.Forms.ToolStripMenuItem
        Dim ClickOptionAllgemein, ClickOptionUrlaub As Windows.Forms.ToolStripMenuItem
        Dim checkImg As Image
        Dim index As Int16

        ' Each entry reads "submenu caption|last column name". Columns are taken in list order
        ' from the running index up to and including the named one, so arrayOptList must hold
        ' these names in this order. E.g. with arrayOptList starting "X", "WD_Gebiet", "Y", the
        ' Allgemein submenu gets X and WD_Gebiet, and Urlaub starts at Y.
        Dim listSubmenues As New List(Of String)
        listSubmenues.Add("Allgemein|WD_Gebiet")
        listSubmenues.Add("Urlaub|UTageRest_Dat")
        listSubmenues.Add("Überstunden|ÜStdRest_Dat")
        listSubmenues.Add("AZ / GZ|GZ_Std_Dat")
        listSubmenues.Add("Krankheit|K_Std_Dat")


        For Each c In listSubmenues

            Dim ClickOptionMain As New ToolStripMenuItem(c.Split("|")(0))
            Dim i As Boolean = False

            While i = False
                ' Hidden columns get an empty 24×24 bitmap in place of the check mark, keeping the
                ' image area the same size for every entry.
                If arrayOptVisible(index) = 1 Then
                    checkImg = ImgCheckSymbol
                Else
                    checkImg = New Bitmap(24, 24)
                End If
                ClickOption = New ToolStripMenuItem(arrayOptList(index), checkImg)
                ClickOption.ImageScaling = ToolStripItemImageScaling.None
                AddHandler ClickOption.Click, AddressOf OptionContext_Click
                ClickOption.Tag = index

                'Tooltip
                If c.Split("|")(0) = "Urlaub" Then
                    Select Case arrayOptList(index)
                        Case "UTageRest_Dat"
                            ClickOption.ToolTipText = "Urlaubsanspruch - Alle Tage bis zum heutigen Datum"
                        Case "UTageRest_Jahr"
                            ClickOption.ToolTipText = "Urlaubsanspruch - Alle Tage bis zum Ende des Jahres"
                        Case "UTageRest_Alle"
                            ClickOption.ToolTipText = "Urlaubsanspruch - Alle gebuchten Tage, auch im nächsten Jahr"
                        Case "UTage_Max"
                            ClickOption.ToolTipText = "Jahresurlaubsanspruch + Rest aus dem Vorjahr"
                    End Select
                End If

                ClickOptionMain.DropDownItems.Add(ClickOption)
                If arrayOptList(index) = c.Split("|")(1) Then
                    i = True
                End If
                index += 1
            End While
            ContextGrid.Items.Add(ClickOptionMain)
        Next
        ClickOptionAllgemein = New ToolStripMenuItem("Sonstiges")

        ' The remaining columns go under "Sonstiges", grouped by the text before the first
        ' underscore. A new submenu starts whenever that prefix differs from the previous
        ' column's, so only neighbouring columns share one. E.g. "Ab_1", "Ab_2", "Cd_1" give
        ' submenu Ab with two entries and Cd with one, while "Ab_1", "Cd_1", "Ab_2" give three
        ' submenus.
        Dim strVor As String = ""
        For i = index To arrayOptList.Count - 1
            Dim [char] As Object = arrayOptList(i).ToString.Split("_")(0)

            If Not strVor = [char] Then
                strVor = [char]
                ClickOptionUrlaub = New ToolStripMenuItem(strVor)
                ClickOptionAllgemein.DropDownItems.Add(ClickOptionUrlaub)
            Else
                If arrayOptVisible(i) = 1 Then
                    checkImg = ImgCheckSymbol
                Else
                    checkImg = New Bitmap(24, 24)
                End If
                ClickOption = New ToolStripMenuItem(arrayOptList(i), checkImg)
                ClickOption.ImageScaling = ToolStripItemImageScaling.None
                AddHandler ClickOption.Click, AddressOf OptionContext_Click
                ClickOption.Tag = i
                ClickOptionUrlaub.DropDownItems.Add(ClickOption)

                GoTo tlp
            End If
            ' Reached only right after a new prefix submenu was created; the column that opened it
            ' becomes its first entry here.
            If arrayOptVisible(i) = 1 Then
                checkImg = ImgCheckSymbol

            Else
                checkImg = New Bitmap(24, 24)
            End If
            ClickOption = New ToolStripMenuItem(arrayOptList(i), checkImg)
            ClickOption.ImageScaling = ToolStripItemImageScaling.None
            AddHandler ClickOption.Click, AddressOf OptionContext_Click
            ClickOption.Tag = i
            ClickOptionUrlaub.DropDownItems.Add(ClickOption)
tlp:


        Next

        ContextGrid.Items.Add(ClickOptionAllgemein)
        ContextGrid.Items.Add("-")

        ClickOption = New ToolStripMenuItem("Spalte ausblenden", New Bitmap(24, 24))
        AddHandler ClickOption.Click, Sub(y, x) OptionContext_HideColumn()
        ContextGrid.Items.Add(ClickOption)
        ContextGrid.Items.Add("-")

        ClickOption = New ToolStripMenuItem("einklappen / ausklappen", New Bitmap(24, 24))
        AddHandler ClickOption.Click, Sub(y, x) OptionalContext_ShowHide()
        ContextGrid.Items.Add(ClickOption)

        ContextGrid.AutoSize = True

        For index1 As Int16 = 0 To ContextGrid.Items.Count - 1
            ContextGrid.Items(index1).AutoSize = False
            ContextGrid.Items(index1).Font = fontStandard
        Next

        ' Every entry gets 0.9 of a row. The two separators, at Count - 4 and Count - 2 before the
        ' two last commands, are then halved.
        For index2 As Int16 = 0 To ContextGrid.Items.Count - 1
            ContextGrid.Items(index2).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.9)
        Next
        ContextGrid.Items(ContextGrid.Items.Count - 2).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.5)
        ContextGrid.Items(ContextGrid.Items.Count - 4).Size = New Size(ContextGrid.Width, intCalendarRowHeight * 0.5)

        gridPlaner.ContextMenuStrip = ContextGrid
    End Sub
    ''' <summary>
    ''' Hides the column of the first selected cell; grid column c maps to optional entry c - 2, and
    ''' this method never hides columns 0 and 1. After the redraw, visibility is copied into
    ''' arrayOptSavedState so a later expand restores this layout. With no selected cell,
    ''' SelectedCells(0) throws and the Catch ends the method with nothing changed.
    ''' </summary>
    Public Sub OptionContext_HideColumn()
        Try
            If grid.SelectedCells(0).ColumnIndex > 1 Then
                arrayOptVisible(grid.SelectedCells(0).ColumnIndex - 2) = 0
                Functions.RedrawOptionals(True)
                For index2 As Int16 = 0 To arrayOptVisible.Count - 1
                    If arrayOptVisible(index2) = 0 Then
                        arrayOptSavedState(index2) = 0
                    Else
                        arrayOptSavedState(index2) = 1
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The snapshot is taken only when something is visible, so collapsing an already collapsed
    ''' view keeps the saved layout instead of overwriting it with zeros.
    ''' </summary>
    Public Sub OptionContext_HideAll()
        Dim boolIsVisible As Boolean = False

        strLastOptionalClick = "HideAll"
        For index As Int16 = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(index) = 1 Then
                boolIsVisible = True
            End If
        Next

        If boolIsVisible Then
            For index As Int16 = 0 To arrayOptVisible.Count - 1
                If arrayOptVisible(index) = 0 Then
                    arrayOptSavedState(index) = 0
                Else
                    arrayOptSavedState(index) = 1
                End If
            Next
        End If

        For index As Int16 = 0 To arrayOptVisible.Count - 1
            arrayOptVisible(index) = 0
        Next

        boolOptionalsCollapsed = True

        Functions.RedrawOptionals(True)

    End Sub
    ''' <summary>
    ''' Toggles between collapsing every optional column and restoring arrayOptSavedState. HideAll
    ''' sets strLastOptionalClick to "HideAll", so it is set back to "ShowHide" afterwards. The
    ''' restore walks arrayOptSavedState's length and needs arrayOptVisible to be at least that
    ''' long.
    ''' </summary>
    Public Sub OptionalContext_ShowHide()
        Dim boolIsVisible As Boolean = False

        strLastOptionalClick = "ShowHide"

        For index As Int16 = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(index) = 1 Then
                boolIsVisible = True
            End If
        Next

        If boolIsVisible Then
            OptionContext_HideAll()
            strLastOptionalClick = "ShowHide"
        Else
            For index As Int16 = 0 To arrayOptSavedState.Count - 1
                If arrayOptSavedState(index) = 1 Then
                    arrayOptVisible(index) = 1
                Else
                    arrayOptVisible(index) = 0
                End If
            Next

            boolOptionalsCollapsed = False
            Functions.RedrawOptionals(True)
        End If

    End Sub
    ''' <summary>
    ''' Flips one column between 1 and 0. arrayOptSavedState is not touched, so the change reaches
    ''' the snapshot only when HideColumn, HideAll or the refresh timer copies it.
    ''' </summary>
    Public Sub OptionContext_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolStripMenuItem = sender
        Dim index As Integer = item.Tag
        If arrayOptVisible(index) = 0 Then
            arrayOptVisible(index) = 1
        Else
            arrayOptVisible(index) = 0
        End If

        Functions.RedrawOptionals(True)
    End Sub

    Private Sub btRefresh_Click(sender As Object, e As EventArgs) Handles btRefresh.Click
        ' Holding Shift while clicking runs the holiday routine instead of the reload.
        If My.Computer.Keyboard.ShiftKeyDown Then
            Functions.HiddenHolidayClick()
            Exit Sub
        Else
            ReloadAndResize()
        End If

    End Sub

    ''' <summary>
    ''' Full rebuild, where order matters. Events and the loaded flag are switched off and the form
    ''' is locked first. Search terms and scroll position are read before Functions.Reload runs.
    ''' They are written back only after the grid, column widths, optional columns and diff mode are
    ''' set up again. The method ends by showing the side panel with a slide, whatever its state was
    ''' before.
    ''' </summary>
    Public Sub ReloadAndResize()
        ''----------------$ Reset Settings $---------------------------
        boolEnableEvents = False
        boolFinishedLoading = False

        UseSettings(True)

        ''----------------$ Capture Search Terms $---------------------------
        LockAndLoad(True)
        ListSearchTerms = New List(Of String)

        ' Row 5 of each column left of intFirstColumnIndex is a search box. Any text other than
        ' the placeholder "Suche..." is kept as "term|column index", e.g. "Mai|3".
        For index As Int16 = 0 To intFirstColumnIndex - 1
            If Not grid(index, 5).Value = "Suche..." Then
                ListSearchTerms.Add(grid(index, 5).Value & "|" & index)
            End If
        Next

        Dim columnindex As Integer = grid.FirstDisplayedScrollingColumnIndex
        Dim rowindex As Integer = grid.FirstDisplayedScrollingRowIndex

        Panel_Export.Visible = False
        PanelMonth.Visible = False
        Panel_EditFehlzeiten.Visible = False
        PanelTransScreen.Visible = False

        ''----------------$ Reset InfoBlock and Diff Mode $---------------------------
        SplitContainer.Enabled = True
        InfoBlock.Tag = 0
        InfoBlock.Visible = False
        InfoChange.Tag = 0
        InfoChange.Visible = False
        InfoFlex1.Tag = 0
        If boolHidden Then
        Else
            BorderRight.Visible = True
            Caption3.Visible = True
        End If


        ''----------------$ Reset Grid including Resize $---------------------------
        Functions.Reload(gridPlaner, lblWaitMSG)
        Personalplaner_ResizeEnd(Me, New EventArgs)

        ''----------------$ Fix defined Width $---------------------------
        For index As Integer = 0 To arrayLeftWidth.Count - 2
            grid.Columns(index).Width = arrayLeftWidth(index)
        Next
        Functions.RedrawOptionals(False)
        ''----------------$ Wieder in die Diffmodus-Form zwingen $---------------------------
        If boolDiffModus Then
            lblProgressFront.Width = 100
            SwitchDiffModus(True)
        Else
            LockAndLoad(False)
        End If


        ' A saved position replaces the current one only when both column and row are nonzero.
        ' Both are then reset to 0, so the saved position is used once.
        If Not intSavedPositionColumn = 0 And Not intSavedPositionRow = 0 Then
            columnindex = intSavedPositionColumn
            rowindex = intSavedPositionRow
            intSavedPositionColumn = Nothing
            intSavedPositionRow = Nothing
        End If

        ' In mode 8, the row of strPARPersNr is looked up again after the reload and highlighted.
        If intPARGridMode = 8 Then
            intRowIndexAntragsPerson = Functions.GetPersonRow(strPARPersNr)
            Functions.SetRowHighlight(intRowIndexAntragsPerson, gridPlaner)
        End If

        RestoreOrder()
        strLastOptionalClick = ""

        ''----------------$ Reset Search Terms $---------------------------
        Timer_Events.Start()

        ' Each saved term goes back into row 5 of its column; Search then runs once, with Shift
        ' key arguments, over all of them.
        For Each text As String In ListSearchTerms
            Dim parts As String() = text.Split("|")
            grid(CInt(parts(1)), 5).Value = parts(0)
        Next

        Suche.Search(Me, New KeyEventArgs(Keys.Shift))
        ' The old scroll position may not exist in the reloaded grid; if setting it throws, the
        ' grid only gets focus.
        Try
            grid.FirstDisplayedScrollingColumnIndex = columnindex
            grid.FirstDisplayedScrollingRowIndex = rowindex
        Catch ex As Exception
            Functions.FocusGrid(grid)
        End Try
        grid.Columns(1).MinimumWidth = 170

        ' The side panel is always forced to shown: the flag and button image are set, and a slide
        ' starts on Timer_Slide.
        boolHidden = False
        btShowHide.ImageIndex = 1
        boolIsSliding = True
        slideMode(False)
        Timer_Slide.Start()
    End Sub

    Public Sub RestoreOrder()
    End Sub

    ''' <summary>
    ''' Runs once, since it stops itself on the first tick. It redraws, copies visibility into
    ''' arrayOptSavedState, and shows the collapse button only if at least one column is saved as
    ''' visible. It then unlocks the form, and in mode 8 also runs the full ReloadAndResize.
    ''' </summary>
    Private Sub Timer_refreshUI_Tick(sender As Object, e As EventArgs) Handles Timer_refreshUI.Tick
        Functions.RefreshScreen()

        SetDesign()
        Functions.RedrawOptionals(False)
        For index As Int16 = 0 To arrayOptVisible.Count - 1
            If arrayOptVisible(index) = 0 Then
                arrayOptSavedState(index) = 0
            Else
                arrayOptSavedState(index) = 1
            End If
        Next
        PB_CollapseOptionals.Visible = False

        For index As Integer = 0 To arrayOptSavedState.Count - 1
            If arrayOptSavedState(index) = 1 Then
                PB_CollapseOptionals.Visible = True
            End If
        Next
        Functions.FocusGrid(gridPlaner)
        Timer_refreshUI.Stop()
        LockAndLoad(False)
        If intPARGridMode = 8 Then
            ReloadAndResize()
        End If
    End Sub

    ''' <summary>
    ''' The bound is tested before the 0.1 step, so zoom stays within one step of 0.6 going down and
    ''' of 1.2 going up (see btZoomMax_Click). Each step recomputes sizes and rebuilds the grid.
    ''' </summary>
    Private Sub btZoomMin_Click(sender As Object, e As EventArgs) Handles btZoomMin.Click

        If dblZoom > 0.6 Then
            boolDontHide = True
            dblZoom -= 0.1
            CalculateZoom()
            ReloadAndResize()
        End If
    End Sub
    Private Sub btZoomMax_Click(sender As Object, e As EventArgs) Handles btZoomMax.Click
        If dblZoom < 1.2 Then
            boolDontHide = True
            dblZoom += 0.1
            CalculateZoom()
            ReloadAndResize()
        End If
    End Sub
    ''' <summary>
    ''' Raised after a drag resize ends. While loading is unfinished, a visible form returns at
    ''' once; a hidden form skips the grid fitting but still refreshes Panel2.
    ''' </summary>
    Private Sub Personalplaner_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        If Me.Visible Then
            If Not boolFinishedLoading Then
                Exit Sub
            End If
            gridPlaner.Width = Me.Width
            gridPlaner.ScrollBars = ScrollBars.Both
            SetDesign()
        End If

        SplitContainer.Panel2.Refresh()

    End Sub

    ''' <summary>
    ''' Resize fires continuously while dragging, so the window state check lets this handler act
    ''' only when WindowState changes, such as on maximise or restore, which raise no ResizeEnd.
    ''' Plain drag resizing is left to ResizeEnd.
    ''' </summary>
    Private Sub Personalplaner_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If WindowState = globalWindowstate Then
            globalWindowstate = WindowState
            Exit Sub
        End If

        If Me.Visible Then
            If Not boolFinishedLoading Then
                Exit Sub
            End If
            gridPlaner.ScrollBars = ScrollBars.Both
            SetDesign()
        End If

        globalWindowstate = WindowState
        SplitContainer.Panel2.Refresh()

    End Sub

    Private Sub btInfoRefresh_Click(sender As Object, e As EventArgs)
        ReloadAndResize()
    End Sub
    ''' <summary>
    ''' Scrolls by whole columns. Going left it stops at intFirstColumnIndex: within 7 columns of
    ''' it, it snaps there directly. E.g. 10 columns away, a 7-step leaves 3, and the next call,
    ''' even a 1-step from the timer, jumps straight back to intFirstColumnIndex.
    ''' </summary>
    Private Sub gridScroll(steps As Int16)
        If boolScrollLeft Then
            If grid.FirstDisplayedScrollingColumnIndex > intFirstColumnIndex Then
                If grid.FirstDisplayedScrollingColumnIndex - intFirstColumnIndex < 7 Then
                    grid.FirstDisplayedScrollingColumnIndex = intFirstColumnIndex
                Else
                    grid.FirstDisplayedScrollingColumnIndex -= steps
                End If
            End If
        Else
            grid.FirstDisplayedScrollingColumnIndex += steps
        End If

    End Sub

    ''' <summary>
    ''' A press scrolls 7 columns at once, then Timer_Scroll repeats. Its first tick comes after the
    ''' 350 ms interval, and later ticks come every 50 ms, one column each. MouseUp restores 350 ms
    ''' for the next press.
    ''' </summary>
    Private Sub btScrollLeft_MouseDown(sender As Object, e As MouseEventArgs) Handles PB_btScrollLeft.MouseDown
        boolScrollLeft = True
        gridScroll(7)
        Timer_Scroll.Start()
    End Sub
    Private Sub btScrollLeft_MouseUp(sender As Object, e As MouseEventArgs) Handles PB_btScrollLeft.MouseUp
        Timer_Scroll.Interval = 350
        Timer_Scroll.Stop()
    End Sub
    Private Sub btScrollRight_MouseDown(sender As Object, e As MouseEventArgs) Handles PB_btScrollRight.MouseDown
        boolScrollLeft = False
        gridScroll(7)
        Timer_Scroll.Start()
    End Sub
    Private Sub btScrollRight_MouseUp(sender As Object, e As MouseEventArgs) Handles PB_btScrollRight.MouseUp
        Timer_Scroll.Interval = 350
        Timer_Scroll.Stop()
    End Sub

    Private Sub Timer_Scroll_Tick(sender As Object, e As EventArgs) Handles Timer_Scroll.Tick
        Timer_Scroll.Interval = 50

        gridScroll(1)
    End Sub

    ''' <summary>
    ''' On vertical scroll the row highlight label is hidden rather than moved with the rows.
    ''' </summary>
    Private Sub gridPlaner_Scroll(sender As Object, e As ScrollEventArgs) Handles gridPlaner.Scroll
        If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
            If lbl_RowHighlight.Visible Then
                lbl_RowHighlight.Visible = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' An indeterminate state counts as unchecked.
    ''' </summary>
    Private Sub CheckBoxMissingCount_CheckStateChanged(sender As Object, e As EventArgs) Handles CheckBoxMissingCount.CheckStateChanged
        If CheckBoxMissingCount.CheckState = CheckState.Checked Then
            boolShowPersonCount = True
        Else
            boolShowPersonCount = False
        End If
    End Sub

    Private Sub btCloseDesignOptions_Click(sender As Object, e As EventArgs) Handles btCloseDesignOptions.Click
        PanelDesignOptions.Visible = False
    End Sub
End Class
