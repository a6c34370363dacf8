' Handles the planner form's interactive chrome: the month picker overlay, the animated
' split-panel slide, column selection and search placeholders in the grid, the Excel export
' dialog, the carry-forward panel, and helpers that start background threads. A slide runs in
' three steps: btShowHide_Click sets boolIsSliding and calls slideMode(False), Timer_Slide moves
' the splitter on each tick, and the final tick clears boolIsSliding and calls slideMode(True).
' The export dialog and the carry-forward panel keep their state in controls, namely the
' highlighted timeframe button's BackColor and btFortschreiben's text. Most thread helpers only
' marshal their work back to the UI thread through Invoke, while sqlReload runs fillAntraege on
' its own thread.
Imports Microsoft.Office.Interop
Imports System.Drawing.Drawing2D
Imports System.Threading

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form


    ''Panel-slide-Variablen


    Private Sub BtDatePicker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btDatePicker.Click, btDatePicker2.Click

        ' The form is disabled and its window painting locked while the overlay is shown or
        ' hidden, and both are undone after either branch.
        Me.Enabled = False
        LockWindowUpdate(Me.Handle)
        ' A visible picker is closed and the grid area re-enabled. Otherwise the picker opens on
        ' the year of dateMid.
        If PanelMonth.Visible = True Then
            PanelMonth.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True

        Else
            lblYear.Text = dateMid.Year

            ' lblYear.Text is compared with integers through implicit conversion. At one past
            ' intPARBusYear the forward button is greyed, at intFirstYear the back button is
            ' greyed, and between them both are active. For example, with intPARBusYear = N, a
            ' label showing N+1 greys the forward button.
            If lblYear.Text = intPARBusYear + 1 Then
                ButtonYearAhead.BackColor = colorCynerenGreyL
                ButtonYearBack.BackColor = colorCynerenBlue

            ElseIf lblYear.Text = intFirstYear Then
                ButtonYearAhead.BackColor = colorCynerenBlue
                ButtonYearBack.BackColor = colorCynerenGreyL

            Else
                ButtonYearAhead.BackColor = colorCynerenBlue
                ButtonYearBack.BackColor = colorCynerenBlue
            End If


            PanelMonth.Visible = True
            PanelMonth.BringToFront()

            PanelTransScreen.Visible = True
            ' With PanelTransScreen shown and SplitContainer disabled, only the picker takes input
            ' while it is open.
            SplitContainer.Enabled = False

            Me.ActiveControl = Me.lblYear


        End If
        LockWindowUpdate(0)
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Each tick moves the splitter by 1.5 % of the form height, so a form 800 px high moves 12 px
    ''' per tick. boolHidden gives the direction: when true, Panel2 grows; otherwise it shrinks.
    ''' </summary>
    Private Sub Timer_Slide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Slide.Tick

        If boolHidden = True Then

            SplitContainer.SplitterDistance = SplitContainer.SplitterDistance - (Me.Height * 0.015)

            ' Opening ends once Panel2 reaches intPanelHeight. The splitter then snaps to 55 % of
            ' the form height (440 px at 800 px), and the resulting Panel2 height becomes the
            ' target for the next opening.
            If SplitContainer.Panel2.Height >= intPanelHeight Then

                SplitContainer.SplitterDistance = Size.Height * 0.55
                intPanelHeight = SplitContainer.Panel2.Height
                Timer_Slide.Stop()
                boolHidden = False
                boolIsSliding = False
                ' boolIsSliding is already false here, so slideMode(True) restores the saved
                ' scroll row and places the chrome for the open state.
                slideMode(True)

                SetDesign()
                lblBlendeLeft.Focus()

            End If

        Else

            SplitContainer.SplitterDistance = SplitContainer.SplitterDistance + (Me.Height * 0.015)

            ' Closing ends when Panel2 is at or below Panel2MinSize. boolHidden then flips, so the
            ' next slide opens the panel again.
            If SplitContainer.Panel2.Height <= SplitContainer.Panel2MinSize Then

                Timer_Slide.Stop()
                boolHidden = True
                boolIsSliding = False
                slideMode(True)
                lblBlendeLeft.Focus()

            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the chrome around the split area and keeps the grid's scroll row steady
    ''' across a slide. It is called with False before the timer starts and with True after it
    ''' stops. Caption2's text decides whether BorderOptions or BorderCenter counts as the centre
    ''' border.
    ''' </summary>
    Public Sub slideMode(ByVal boolVisible As Boolean)
        If Caption2.Text_text = "Optionen" Then

            BorderOptions.Visible = boolVisible
        Else
            BorderCenter.Visible = boolVisible
        End If


        btShowHide.Visible = boolVisible

        BorderLeft.Visible = boolVisible

        BorderRight.Visible = boolVisible

        FlowLayoutPanel_Legende.Visible = boolVisible

        PB_btScrollLeft.Visible = boolVisible
        PB_btScrollRight.Visible = boolVisible

        Caption1.Visible = boolVisible
        Caption2.Visible = boolVisible
        Caption3.Visible = boolVisible

        ' Any slide leaves carry-forward mode, so its border and caption are always hidden here
        ' and its button shows the closed state.
        BorderFort.Visible = False
        CaptionFort.Visible = False
        btFortschreiben.Text = "Fortschreiben"


        ''Row-Positionsfixing
        Try

            ' During a slide the current top row is saved in intsavedRow and the grid is scrolled
            ' to intFirstRowINdex. After the slide the saved row is restored. Exceptions from
            ' these assignments are dropped, so the rest of the method still runs.
            If boolIsSliding = True Then

                intsavedRow = grid.FirstDisplayedScrollingRowIndex
                grid.FirstDisplayedScrollingRowIndex = intFirstRowINdex

            Else

                grid.FirstDisplayedScrollingRowIndex = intsavedRow

            End If

        Catch ex As Exception

        End Try

        Try


            ' In grid mode 8 the grid scrolls to the first row while sliding. Afterwards the row
            ' of strPARPersNr is brought into view in gridPlaner and highlighted.
            If intPARGridMode = 8 Then

                If boolIsSliding = True Then

                    grid.FirstDisplayedScrollingRowIndex = intFirstRowINdex

                Else

                    FocusOnRow(GetPersonRow(strPARPersNr), gridPlaner)
                    SetRowHighlight(GetPersonRow(strPARPersNr), grid)

                End If


            End If

        Catch ex As Exception

        End Try


        ''set according visibility of arrows
        If boolHidden = True Then

            ' After a slide, this block overrides the visibility set above. When the panel is
            ' hidden, the arrows sit at the top of Panel2 and the borders and captions are hidden.
            ' When it is shown, the arrows sit near Panel2's bottom edge and the borders and
            ' captions are shown.
            If boolIsSliding = False Then

                PB_btScrollLeft.Location = New Point(10, 10)
                PB_btScrollRight.Location = New Point(SplitContainer.Panel2.Width - PB_btScrollRight.Width - 10, 10)

                If Caption2.Text_text = "Optionen" Then

                    BorderOptions.Visible = False
                Else
                    BorderCenter.Visible = False
                End If
                BorderLeft.Visible = False
                BorderRight.Visible = False
                Caption1.Visible = False
                Caption2.Visible = False
                Caption3.Visible = False

                lblTrenner1.Height = SplitContainer.Panel1.Height - 18

            End If

        Else

            If boolIsSliding = False Then

                ' For example, with Panel2 300 px high and an arrow 40 px high, y = 250. The right
                ' arrow mirrors this 10 px from the right edge at the same y.
                PB_btScrollLeft.Location = New Point(10, SplitContainer.Panel2.Height - PB_btScrollLeft.Height - 10)
                PB_btScrollRight.Location = New Point(SplitContainer.Panel2.Width - PB_btScrollRight.Width - 10, PB_btScrollLeft.Location.Y)

                If Caption2.Text_text = "Optionen" Then

                    BorderOptions.Visible = True
                Else
                    BorderCenter.Visible = True
                End If
                BorderLeft.Visible = True
                BorderRight.Visible = True
                Caption1.Visible = True
                Caption2.Visible = True
                Caption3.Visible = True

                lblTrenner1.Height = SplitContainer.Panel1.Height - 18

            End If

        End If


        ' Panel_LoadingFehl follows the left arrow, 90 px to its right at the same y, so it moves
        ' with the arrows in both states.
        Panel_LoadingFehl.Location = New Point(PB_btScrollLeft.Location.X + 90, PB_btScrollLeft.Location.Y)

    End Sub
    ''' <summary>
    ''' ImageIndex toggles between 0 and 1. The chrome is hidden and the scroll row saved before
    ''' Timer_Slide starts moving the splitter.
    ''' </summary>
    Private Sub btShowHide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btShowHide.Click

        If btShowHide.ImageIndex = 0 Then

            btShowHide.ImageIndex = 1

        Else

            btShowHide.ImageIndex = 0

        End If

        boolIsSliding = True

        slideMode(False)
        Timer_Slide.Start()

    End Sub

    Private Sub FlowLayoutPanel_Modes_Scroll(sender As Object, e As ScrollEventArgs) Handles FlowLayoutPanel_Modes.Scroll

    End Sub

    Private Sub Timer_refreshPanel_Tick(sender As Object, e As EventArgs) Handles Timer_refreshPanel.Tick

        ' The timer stops itself on its first tick, so each Start gives one repaint of Panel2.
        Timer_refreshPanel.Stop()

        SplitContainer.Panel2.Refresh()

    End Sub

    Private Sub gridPlaner_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles gridPlaner.CellBeginEdit


        ' "Suche..." is a placeholder: it is cleared when editing starts, and CellEndEdit writes
        ' it back when the cell is left empty.
        If grid.Item(e.ColumnIndex, e.RowIndex).Value = "Suche..." Then
            grid.Item(e.ColumnIndex, e.RowIndex).Value = ""

        End If

    End Sub

    Private Sub GridPlaner_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridPlaner.CellEndEdit

        If grid.Item(e.ColumnIndex, e.RowIndex).Value = "" Then
            grid.Item(e.ColumnIndex, e.RowIndex).Value = "Suche..."

        End If

    End Sub

    ''' <summary>
    ''' Mode 8 turns off column selection. A click in a header row (above intFirstRowINdex) of a
    ''' column at or past intFirstColumnIndex selects that column in each visible row from
    ''' intFirstRowINdex to intLastRowINdex - 1 and resets column 1's colours.
    ''' </summary>
    Private Sub GridPlaner_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridPlaner.CellClick

        ''return if Antrag Mode
        If intPARGridMode = 8 Then

            Exit Sub

        End If

        ''select Row and further
        If e.RowIndex < intFirstRowINdex And e.ColumnIndex >= intFirstColumnIndex Then

            ' The row highlight label is hidden because a column, not a row, becomes the
            ' selection.
            lbl_RowHighlight.Visible = False

            ' Mono raises CellClick on mouse-down, before the grid selects the clicked cell itself;
            ' the column is selected once that is done, so the selection stands.
            BeginInvoke(New MethodInvoker(Sub()
            ' boolSelecting is true only while this loop changes the selection.
            boolSelecting = True
            grid.ClearSelection()

            For r = intFirstRowINdex To intLastRowINdex - 1

                If grid.Rows(r).Visible = True Then

                    grid.Item(1, r).Style.ForeColor = colorCynerenBlack
                    grid.Item(e.ColumnIndex, r).Selected = True

                    gridPlaner.Item(1, r).Style.BackColor = colorDefault


                End If
            Next

            boolSelecting = False
                                          End Sub))

        Else

        End If
    End Sub

    Private Sub CellChange(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles gridPlaner.EditingControlShowing

        cellChanges(sender, e)


    End Sub

    Private Sub btExport_Click(sender As Object, e As EventArgs) Handles btExport.Click

        ' Looks up the Excel COM class by ProgID. When the lookup returns Nothing, InfoFlex2 is
        ' shown with Tag 1 and no action button, and the export dialog does not open.
        Dim xlApp As System.Type = Steuerung.GetTypeFromProgID("Excel.Application")
        If xlApp Is Nothing Then
            InfoFlex2.Tag = 1
            InfoFlex2.btAction.Visible = False
            Handle_Infobox()

            Exit Sub
        End If


        ''RESIZE

        BorderExport.Size = New Size(420, 313)
        ' The panel is 40 px larger than its border in each direction (460 x 353) and is then
        ' centred in the SplitContainer.
        Panel_Export.Size = New Size(BorderExport.Width + 40, BorderExport.Height + 40)


        BorderExport.Size = New Size(420, 313)
        Panel_Export.Size = New Size(BorderExport.Width + 40, BorderExport.Height + 40)


        Panel_Export.Location = New Point(SplitContainer.Width / 2 - Panel_Export.Width / 2, SplitContainer.Height / 2 - Panel_Export.Height / 2)
        Panel_Export.Update()

        Dim arrayBtns() As Dotnetrix.Samples.VB.CustomButton = New Dotnetrix.Samples.VB.CustomButton() {btExportQ1, btExportQ2, btExportQ3, btExportQ4, btExportH1, btExportH2, btExportMonth, btExportYear}

        For Each Btn As Dotnetrix.Samples.VB.CustomButton In arrayBtns

            Btn.BackColor = Color.Transparent
            Btn.ForeColor = colorCynerenBlack

        Next

        ' All eight buttons are cleared first. The year button or the month button is then
        ' preselected, depending on boolTimeframeYear.
        If boolTimeframeYear = True Then

            btExportYear.BackColor = colorExportSelect
            btExportYear.ForeColor = colorCynerenWhite

        Else

            btExportMonth.BackColor = colorExportSelect
            btExportMonth.ForeColor = colorCynerenWhite

        End If

        PanelTransScreen.Visible = True
        Panel_Export.Visible = True
        Panel_Export.BringToFront()

        SplitContainer.Enabled = False


    End Sub

    ''' <summary>
    ''' The export runs synchronously on the UI thread, so Me.Update makes the wait label paint
    ''' before StartExcelExport blocks.
    ''' </summary>
    Private Sub btExportEX_Click(sender As Object, e As EventArgs) Handles btExportEX.Click

        boolExporting = True


        lblWaitMSG2.Font = New Font(fontStandard.FontFamily, 26, FontStyle.Regular)
        lblWaitMSG2.ForeColor = colorWait
        lblWaitMSG2.TextAlign = ContentAlignment.MiddleCenter
        lblWaitMSG2.Dock = DockStyle.Fill
        lblWaitMSG2.Show()
        lblWaitMSG2.BringToFront()
        HandleWaitPicture()

        Me.Update()

        ' The chosen timeframe is read back from button colour: the button whose BackColor equals
        ' colorExportSelect supplies strExportText. If no button matches, strExportText keeps its
        ' earlier value.
        Dim arrayBtns() As Dotnetrix.Samples.VB.CustomButton = New Dotnetrix.Samples.VB.CustomButton() {btExportQ1, btExportQ2, btExportQ3, btExportQ4, btExportH1, btExportH2, btExportMonth, btExportYear}

        For Each Btn As Dotnetrix.Samples.VB.CustomButton In arrayBtns

            If Btn.BackColor = colorExportSelect Then

                strExportText = Btn.Text
            End If

        Next
        ExportToExcel.StartExcelExport()



        lblWaitMSG2.Hide()
        HandleWaitPicture()

        Panel_Export.Visible = False
        PanelTransScreen.Visible = False
        SplitContainer.Enabled = True

        boolExporting = False

    End Sub

    Private Sub btExportAbbrechen_Click(sender As Object, e As EventArgs) Handles btExportAbbrechen.Click

        Panel_Export.Visible = False
        PanelTransScreen.Visible = False
        SplitContainer.Enabled = True

    End Sub

    ''' <summary>
    ''' Makes the eight timeframe buttons act as a single choice. All are cleared, then the clicked
    ''' one gets the selection colours that btExportEX_Click looks for.
    ''' </summary>
    Private Sub TimeFramebuttons_Click(sender As Object, e As EventArgs) Handles btExportQ4.Click, btExportQ3.Click, btExportQ2.Click, btExportQ1.Click, btExportH2.Click, btExportH1.Click, btExportMonth.Click, btExportYear.Click

        Dim Btn As Dotnetrix.Samples.VB.CustomButton = sender
        Dim arrayBtns() As Dotnetrix.Samples.VB.CustomButton = New Dotnetrix.Samples.VB.CustomButton() {btExportQ1, btExportQ2, btExportQ3, btExportQ4, btExportH1, btExportH2, btExportMonth, btExportYear}

        For Each btt As Dotnetrix.Samples.VB.CustomButton In arrayBtns

            btt.BackColor = Color.Transparent
            btt.ForeColor = colorCynerenBlack

        Next
        Btn.BackColor = colorExportSelect
        Btn.ForeColor = colorCynerenWhite

    End Sub

    ''' <summary>
    ''' The button text holds the panel's state, with "Fortschreiben" meaning closed. A click then
    ''' shows BorderFort and CaptionFort in place of BorderRight and Caption3 and relabels the
    ''' button; any other text closes the panel. slideMode and btFortCancel_Click reset the same
    ''' state.
    ''' </summary>
    Private Sub btFortschreiben_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btFortschreiben.Click

        Dim Btn As Dotnetrix.Samples.VB.CustomButton = sender

        If Btn.Text = "Fortschreiben" Then

            Btn.Text = "Anträge"
            BorderRight.Visible = False
            BorderFort.Visible = True
            Caption3.Visible = False
            CaptionFort.Visible = True
            CaptionFort.BringToFront()


        Else

            Btn.Text = "Fortschreiben"
            BorderRight.Visible = True
            BorderFort.Visible = False
            Caption3.Visible = True
            CaptionFort.Visible = False

        End If

        SplitContainer.Panel2.Refresh()

    End Sub

    Private Sub btFortCancel_Click(sender As Object, e As EventArgs) Handles btFortCancel.Click

        btFortschreiben.Text = "Fortschreiben"
        BorderRight.Visible = True
        BorderFort.Visible = False
        Caption3.Visible = True
        CaptionFort.Visible = False
        SplitContainer.Panel2.Refresh()

    End Sub

    Private Sub btFortAccept_Click(sender As Object, e As EventArgs) Handles btFortAccept.Click

        ' The text of tbFortbis is passed to Fortschreiben2 exactly as entered.
        Fortschreiben2(tbFortbis.Text)

    End Sub

    ''' <summary>
    ''' The new thread only calls Invoke, so UpdateLeft runs on the UI thread while this thread
    ''' waits for it to return.
    ''' </summary>
    Public Sub startThread()

        Dim thread As New Thread(AddressOf InvokeUpdateLeft)

        thread.IsBackground = True
        thread.Start()



    End Sub

    Private Sub InvokeUpdateLeft()
        Me.Invoke(New WriteTextDelegate(AddressOf UpdateLeft))

    End Sub

    Public Sub test()

    End Sub

    Public Sub startThreadReload()


        Dim thread As New Thread(AddressOf InvokeReload)

        thread.IsBackground = True
        thread.Start()

    End Sub

    Private Sub InvokeReload()
        Me.Invoke(New ReloadDelegate(AddressOf DeleteandReload))

    End Sub

    Private reloadThread As Thread

    ''' <summary>
    ''' Only one full reload runs at a time. While reloadThread is alive, Timer_RetryReload is
    ''' stopped and restarted, which starts its interval over. Otherwise a reload starts only if
    ''' boolUpdating is false, and the flag is set before the thread starts.
    ''' </summary>
    Public Sub startThreadReloadEntireSQL()

        Dim thread As New Thread(AddressOf sqlReload)

        thread.IsBackground = True

        If reloadThread IsNot Nothing AndAlso reloadThread.IsAlive = True Then
            Timer_RetryReload.Stop()
            Timer_RetryReload.Start()

        Else
            ''start
            If boolUpdating = False Then
                boolUpdating = True
                reloadThread = thread
                thread.Start()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs on the reload thread: fillAntraege executes off the UI thread, and the screen refresh
    ''' is then marshalled back through startThreadRefreshScreen.
    ''' </summary>
    Public Sub sqlReload()


        boolUpdating = True
        fillAntraege()

        startThreadRefreshScreen()

    End Sub

    Public Sub startThreadRefreshScreen()

        Dim thread As New Thread(AddressOf InvokeRefreshScreen)

        thread.IsBackground = True

        If thread.IsAlive = True Then

        Else

            thread.Start()

        End If
    End Sub

    ''' <summary>
    ''' Invoke blocks until RefreshScreen returns on the UI thread. Exceptions from either are
    ''' caught here, so none escapes the background thread.
    ''' </summary>
    Private Sub InvokeRefreshScreen()

        Try

            Me.Invoke(New RefreshScreenDelegate(AddressOf RefreshScreen))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' RefreshScreen runs before the timer stops, giving one refresh per Start.
    ''' </summary>
    Private Sub Timer_DelayedRefresh_Tick(sender As Object, e As EventArgs) Handles Timer_DelayedRefresh.Tick

        RefreshScreen()
        Timer_DelayedRefresh.Stop()

    End Sub

    ''' <summary>
    ''' Follows the same pattern as startThread: the new thread only hands CheckForChanges to the UI
    ''' thread through Invoke.
    ''' </summary>
    Public Sub startThreadCheck()

        Dim thread As New Thread(AddressOf InvokeCheck)

        thread.IsBackground = True

        If thread.IsAlive = True Then

        Else

            thread.Start()

        End If
    End Sub


    Private Sub InvokeCheck()

        Me.Invoke(New WriteCheckDelegate(AddressOf CheckForChanges))

    End Sub


End Class
