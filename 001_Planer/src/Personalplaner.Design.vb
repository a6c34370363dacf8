' Lays out the planner form at runtime by sizing and placing the split container, grid columns,
' separator lines, legend, the three bordered panels and their buttons, mostly as fractions of the
' current form and panel sizes. SetDesign drives everything and calls PrepareLegend, GetDistances,
' DesignMonthPanel, Handle_Infobox and, in difference mode, setDiffDesign. Shared flags such as
' boolHidden, boolReadOnly, boolTimeframeYear, boolDiffModus and intPARGridMode choose captions,
' positions and enabled states. LockAndLoad shows or hides a full-size wait overlay, and
' HandleWaitPicture centres a wait icon and a thin progress bar on whichever wait label is
' visible.
Imports Microsoft.Office.Interop

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

    Sub SetDesign()

        ' Layout is skipped while the form is hidden or under 300 pixels high, where the
        ' percentage-based sizes below would give unusable results.
        If Not Me.Visible Or Me.Size.Height < 300 Then Exit Sub
        ' Nothing is laid out until grid holds at least three rows.
        If grid.Rows.Count < 3 Then Exit Sub
        ' When collapsed, the splitter is pushed down so Panel2 keeps only its minimum size.
        ' Otherwise Panel1 gets 55% of the form height, e.g. an 800 pixel form puts the splitter
        ' at 440.
        If boolHidden Then
            SplitContainer.SplitterDistance = Me.Size.Height - SplitContainer.Panel2MinSize
        Else
            SplitContainer.SplitterDistance = Me.Size.Height * 0.55
        End If
        ' Stores the resulting lower panel height in intPanelHeight for code outside this method.
        intPanelHeight = SplitContainer.Panel2.Height

        gridPlaner.Rows(3).Visible = False
        gridPlaner.Dock = DockStyle.Fill
        gridPlaner.DefaultCellStyle.Font = fontStandard
        gridPreview.DefaultCellStyle.Font = fontStandard
        gridPreview.AutoGenerateColumns = False

        BorderFort.Visible = False
        CaptionFort.Visible = False

        Dim i As Integer
        ' The upper bound is exclusive of intLastColumnIndex, so only the columns from
        ' intFirstColumnIndex up to the one before it get the calendar width.
        For i = intFirstColumnIndex To intLastColumnIndex - 1
            gridPlaner.Columns(i).Width = intCalendarColWidth
        Next

        ' The separator labels below are placed using intDistanceColumn and intDistanceRow, so
        ' this call sits after the column widths are set and before those labels are positioned.
        GetDistances()

        lblTrenner1.Location = New Point(intDistanceColumn, 0)
        ' Vertical 3 pixel line, kept 18 pixels short of the grid's bottom edge.
        lblTrenner1.Size = New Size(3, gridPlaner.Height - 18)

        lblTrenner2.Location = New Point(intDistanceColumn, intDistanceRow)
        lblTrenner2.Size = New Point(gridPlaner.Width - intDistanceColumn - 18, 3)

        lbl_RowHighlight.Size = New Size(SplitContainer.Panel1.Width - 17, 2)
        lblRowHighlight.BackColor = colorCynerenBlue

        PrepareLegend()

        btShowHide.Size = New Size(130, 30)
        ' Centred horizontally in the split container, directly below the legend's height.
        btShowHide.Location = New Point(CInt((SplitContainer.Width / 2) - (btShowHide.Width / 2)), FlowLayoutPanel_Legende.Height)

        PB_btScrollLeft.Size = New Size(48, 48)
        PB_btScrollRight.Size = PB_btScrollLeft.Size

        ' Collapsed mode puts both scroll buttons at the top of Panel2; otherwise they sit at its
        ' bottom. Both cases use a 10 pixel margin.
        If boolHidden Then
            PB_btScrollLeft.Location = New Point(10, 10)
            PB_btScrollRight.Location = New Point(SplitContainer.Panel2.Width - PB_btScrollRight.Width - 10, 10)
        Else
            PB_btScrollLeft.Location = New Point(10, SplitContainer.Panel2.Height - PB_btScrollLeft.Height - 10)
            PB_btScrollRight.Location = New Point(SplitContainer.Panel2.Width - PB_btScrollRight.Width - 10, PB_btScrollLeft.Location.Y)
        End If

        ' The loading panel sits 90 pixels right of the left scroll button, at the same height.
        Panel_LoadingFehl.Location = New Point(PB_btScrollLeft.Location.X + 90, PB_btScrollLeft.Location.Y)

        ' The left panel is a quarter of Panel2's width and 83% of its height. It starts 2% of the
        ' width past the scroll button, and its top is lowered by half a caption height so
        ' Caption1 can straddle the border.
        BorderLeft.Size = New Size(SplitContainer.Panel2.Width * 0.25, SplitContainer.Panel2.Height * 0.83)
        BorderLeft.Location = New Point(PB_btScrollLeft.Location.X + PB_btScrollLeft.Width + (SplitContainer.Panel2.Width * 0.02), FlowLayoutPanel_Legende.Location.Y + FlowLayoutPanel_Legende.Height + (Caption1.Height / 2))

        BorderCenter.BorderColor = colorCynerenGreyD
        BorderMonth.BorderColor = colorCynerenGreyD
        BorderLeft.BorderColor = colorCynerenGreyD
        BorderRight.BorderColor = colorCynerenGreyD
        BorderOptions.BorderColor = colorCynerenGreyD
        BorderCenter.Size = New Size(SplitContainer.Panel2.Width * 0.25, SplitContainer.Panel2.Height * 0.65)
        ' Bottom-aligned with BorderLeft. E.g. Panel2 400 high gives BorderLeft 332 and
        ' BorderCenter 260; with BorderLeft at Y 50, BorderCenter lands at 50 + 332 - 260 = 122.
        BorderCenter.Location = New Point(SplitContainer.Width / 2 - BorderCenter.Width / 2, 0 + BorderLeft.Location.Y + BorderLeft.Height - BorderCenter.Height)
        BorderCenter.MinimumSize = New Size(200, 100)

        ' BorderOptions takes exactly the same bounds as BorderCenter, so both occupy one spot.
        BorderOptions.Size = BorderCenter.Size
        BorderOptions.Location = BorderCenter.Location
        BorderOptions.MinimumSize = BorderCenter.MinimumSize

        BorderRight.Size = BorderLeft.Size
        ' Mirrors BorderLeft: the gap to the right edge equals BorderLeft's X.
        BorderRight.Location = New Point(SplitContainer.Width - BorderRight.Width - BorderLeft.Location.X, BorderLeft.Location.Y)

        Caption1.Size = New Size(90, 40)
        Caption1.MinimumSize = New Size(100, 40)
        ' Each caption is centred on its border and raised by half its height plus 2 pixels, so it
        ' sits across the top edge.
        Caption1.Location = New Point(BorderLeft.Location.X + (BorderLeft.Width / 2) - Caption1.Width / 2, BorderLeft.Location.Y - Caption1.Height / 2 - 2)
        Caption1.Text_text = "Fehlzeiten"

        Caption2.Size = New Size(90, 40)
        Caption2.MinimumSize = New Size(110, 40)
        Caption2.Location = New Point(BorderCenter.Location.X + (BorderCenter.Width / 2) - Caption2.Width / 2, BorderCenter.Location.Y - Caption2.Height / 2 - 2)

        Caption3.Size = New Size(90, 40)
        Caption3.MinimumSize = New Size(100, 40)
        Caption3.Location = New Point(BorderRight.Location.X + (BorderRight.Width / 2) - Caption3.Width / 2, BorderRight.Location.Y - Caption3.Height / 2 - 2)
        Caption3.Text_text = "Anträge"

        btDatePicker.Size = New Size(BorderCenter.Width * 0.5, BorderCenter.Height * 0.16)
        ' From here on, positions use only BorderCenter's width and height, never its location.
        btDatePicker.Location = New Point(BorderCenter.Width / 2 - btDatePicker.Width / 2, 30)
        btDatePicker.Font = fontUnscaledStandard
        btDatePicker2.Font = fontUnscaledStandard

        ' Year mode shows the year. Otherwise the label shows the month after dateStart in the
        ' current culture's month name, so a dateStart in December yields January of the following
        ' year.
        If boolTimeframeYear Then
            btDatePicker.Text = "Jahr " & intShownYear.ToString
            btDatePicker2.Text = "Jahr " & intShownYear.ToString
        Else
            btDatePicker.Text = Format(dateStart.AddMonths(1), "MMMM") & " " & dateStart.AddMonths(1).Year.ToString
            btDatePicker2.Text = Format(dateStart.AddMonths(1), "MMMM") & " " & dateStart.AddMonths(1).Year.ToString
        End If

        btRefresh.Size = New Size(BorderCenter.Width * 0.35, btDatePicker.Height)
        ' Placed at 10% of BorderCenter's width, one row below the date picker with a gap of 7% of
        ' its height.
        btRefresh.Location = New Point(BorderCenter.Width * 0.1, btDatePicker.Location.Y + btDatePicker.Height + (BorderCenter.Height * 0.07))
        btRefresh.Font = fontUnscaledStandard
        btRefresh.Text = "Neu Laden"

        btDesignOptions.Size = btRefresh.Size
        ' Second column: X is btRefresh's X plus a button width plus 10%. E.g. BorderCenter 400
        ' wide gives btRefresh at 40 and 140 wide, so this button lands at 40 + 140 + 40 = 220.
        btDesignOptions.Location = New Point(btRefresh.Location.X + btDesignOptions.Width + (BorderCenter.Width * 0.1), btRefresh.Location.Y)
        btDesignOptions.Font = fontUnscaledStandard
        btDesignOptions.Text = "Oberfläche anpassen"

        ' Some buttons share a slot. btFortschreiben uses btDesignOptions' spot, btExport uses
        ' btRefresh's, and btFehlmodus uses btZoomMax's.
        btFortschreiben.Size = btDesignOptions.Size
        btFortschreiben.Location = btDesignOptions.Location
        btFortschreiben.Font = fontUnscaledStandard
        btFortschreiben.Text = "Fortschreiben"

        btZoomMin.Size = btRefresh.Size
        ' Third row, with Zoom - in the right column and Zoom + in the left.
        btZoomMin.Location = New Point(btDesignOptions.Location.X, btRefresh.Location.Y + btRefresh.Height + (BorderCenter.Height * 0.07))
        btZoomMin.Font = fontUnscaledStandard
        btZoomMin.Text = "Zoom -"

        btZoomMax.Size = btRefresh.Size
        btZoomMax.Location = New Point(btRefresh.Location.X, btZoomMin.Location.Y)
        btZoomMax.Font = fontUnscaledStandard
        btZoomMax.Text = "Zoom +"

        btExport.Size = btRefresh.Size
        btExport.Location = btRefresh.Location
        btExport.Font = fontUnscaledStandard
        btExport.Text = "Export"

        btFehlmodus.Size = btRefresh.Size
        btFehlmodus.Location = btZoomMax.Location
        btFehlmodus.Font = fontUnscaledStandard

        If Not boolDiffModus Then
            btFehlmodus.Text = "Differenzübersicht"
        Else
            btFehlmodus.Text = "Zurück zum Planer"
        End If

        btOptions.Size = btDatePicker.Size
        ' Anchored to BorderCenter's bottom with a margin of 1.5% of its height.
        btOptions.Location = New Point(btDatePicker.Location.X, BorderCenter.Height - btOptions.Height - (BorderCenter.Height * 0.015))
        btOptions.Font = fontUnscaledStandard
        btOptions.Text = "Optionen"

        btFunctions.Size = btDatePicker.Size
        btFunctions.Location = New Point(btDatePicker.Location.X, BorderCenter.Height - btOptions.Height - (BorderCenter.Height * 0.015))
        btFunctions.Font = fontUnscaledStandard
        btFunctions.Text = "Funktionen"

        ' 95% of BorderOptions' width, centred, level with the date picker.
        Panel_Timeframe.Width = BorderOptions.Width * 0.95
        Panel_Timeframe.Location = New Point(BorderOptions.Width / 2 - Panel_Timeframe.Width / 2, btDatePicker.Location.Y)

        ' Centred in the split container and raised 50 pixels above the middle.
        Panel_Krankheitstage.Location = New Point(SplitContainer.Width / 2 - Panel_Krankheitstage.Width / 2, SplitContainer.Height / 2 - Panel_Krankheitstage.Height / 2 - 50)
        Panel_SchichtplanerCheck.Location = New Point(SplitContainer.Width / 2 - Panel_SchichtplanerCheck.Width / 2, SplitContainer.Height / 2 - Panel_SchichtplanerCheck.Height / 2)

        ' Read-only mode greys out and disables the design and Fortschreiben buttons.
        If boolReadOnly Then
            btDesignOptions.BackColor = Color.FromArgb(142, 142, 147)
            btDesignOptions.Enabled = False

            btFortschreiben.BackColor = Color.FromArgb(142, 142, 147)
            btFortschreiben.Enabled = False
        End If

        ' Fehlzeiten grid mode disables both buttons but only greys out btFortschreiben.
        If intPARGridMode = PARGridModes.PARfehlzeiten Then
            btFortschreiben.BackColor = Color.FromArgb(142, 142, 147)
            btFortschreiben.Enabled = False
            btDesignOptions.Enabled = False
        End If

        ' Panel zum Fortschreiben
        BorderFort.Size = BorderRight.Size
        ' BorderFort takes BorderRight's exact bounds. It was hidden earlier in this method, so it
        ' only appears once other code shows it.
        BorderFort.Location = BorderRight.Location
        BorderFort.BorderColor = BorderCenter.BorderColor

        CaptionFort.Location = New Point(BorderFort.Location.X + (BorderFort.Width / 2) - (CaptionFort.Width / 2), Caption3.Location.Y)

        btFortAccept.Size = btRefresh.Size
        ' Accept and Cancel share one row near BorderFort's bottom, in the two button columns used
        ' by BorderCenter.
        btFortAccept.Location = New Point(btRefresh.Location.X, BorderFort.Height - btOptions.Height - (BorderFort.Height * 0.07))
        btFortAccept.Font = fontUnscaledStandard
        btFortAccept.Text = "Los"

        btFortCancel.Size = btRefresh.Size
        btFortCancel.Location = New Point(btDesignOptions.Location.X, BorderFort.Height - btOptions.Height - (BorderFort.Height * 0.07))
        btFortCancel.Font = fontUnscaledStandard
        btFortCancel.Text = "Abbrechen"
        btFortCancel.BackColor = btExportAbbrechen.BackColor
        btFortCancel.ForeColor = btExportAbbrechen.ForeColor

        ' Sized to its own text, measured in the unscaled font.
        lblFort1.Size = TextRenderer.MeasureText(lblFort1.Text, fontUnscaledStandard)
        lblFort1.Location = New Point(BorderFort.Width * 0.025, BorderFort.Height * 0.06)

        gridPreview.Width = BorderFort.Width * 0.95
        ' Items in BorderFort stack downward in order: lblFort1, gridPreview, lblFort2, lblFort3,
        ' tbFortbis. Each gap is a percentage of BorderFort's height.
        gridPreview.Location = New Point(BorderFort.Width * 0.025, lblFort1.Location.Y + lblFort1.Height + (BorderFort.Height * 0.03))

        ' Wide enough to span both button columns and tall enough for two lines of lblFort1's
        ' height.
        lblFort2.Size = New Size(btFortAccept.Width * 2 + (BorderCenter.Width * 0.1), lblFort1.Height * 2 + 5)
        lblFort2.Location = New Point(btRefresh.Location.X, gridPreview.Location.Y + gridPreview.Height + (BorderFort.Height * 0.06))

        lblFort3.Size = TextRenderer.MeasureText(lblFort3.Text, fontUnscaledStandard)
        lblFort3.Location = New Point(btRefresh.Location.X, lblFort2.Location.Y + lblFort2.Height + (BorderFort.Height * 0.1))

        tbFortbis.Width = btFortAccept.Width
        tbFortbis.Location = New Point(btRefresh.Location.X, lblFort3.Location.Y + lblFort3.Height + (BorderFort.Height * 0.03))


        'Einstellen der Panels
        FlowLayoutPanel_Modes.Size = New Size(BorderLeft.Width * 0.9, BorderLeft.Height * 0.83)
        ' Takes 90% by 83% of BorderLeft, inset 5% from the left and 9% from the top.
        FlowLayoutPanel_Modes.Location = New Point(BorderLeft.Width * 0.05, BorderLeft.Height * 0.09)

        Dim entry As CustomListEntry
        ' Every control in FlowLayoutPanel_Modes must be a CustomListEntry; any other control type
        ' makes this typed loop throw InvalidCastException.
        For Each entry In FlowLayoutPanel_Modes.Controls
            entry.Width = FlowLayoutPanel_Modes.Width - 18
            entry.Button.Visible = True
            ' The label gets whatever width remains after the switch, the button and an 18 pixel
            ' allowance.
            entry.Label.Width = entry.Width - entry.Switch.Width - entry.Button.Width - 18
            entry.Label.Font = fontUnscaledStandard
            ' Entries whose text is wider than the label get 45 pixels so the text has room for a
            ' second line; otherwise 36.
            If (TextRenderer.MeasureText(entry.Label_Text, fontUnscaledStandard).Width > entry.Label.Width) Then
                entry.Height = 45
            Else
                entry.Height = 36
            End If
        Next
        PanelAntrag.Size = New Size(BorderRight.Width * 0.9, BorderRight.Height * 0.83)
        PanelAntrag.Location = New Point(BorderRight.Width * 0.05, BorderRight.Height * 0.09)

        Dim entry2 As CustomListEntry2
        For Each entry2 In PanelAntrag.Controls
            entry2.Width = PanelAntrag.Width - 18
            entry2.lblName.Font = fontUnscaledStandard
            entry2.lblDate.Font = fontUnscaledStandard
            entry2.lblCount.Font = fontUnscaledStandard
            ' Same rule for request entries, with heights of 60 and 40.
            If (TextRenderer.MeasureText(entry2.lblName.Text, fontUnscaledStandard).Width > entry2.lblName.Width) Then
                entry2.Height = 60
            Else
                entry2.Height = 40
            End If
        Next

        DesignMonthPanel()

        Handle_Infobox()

        If intPARGridMode = PARGridModes.PARfehlzeiten Then
            bt_AntrBeenden.Visible = False
            bt_AntrBeenden.Location = New Point(SplitContainer.Width - 25 - bt_AntrBeenden.Width, 15)
        Else
            bt_AntrBeenden.Visible = False
        End If

        If boolDiffModus Then
            setDiffDesign()
        End If

        ' Anpassen der Panels falls Bildschirmauflösung dies nötig macht.
        If Me.Width < 1060 Then
            Dim entry3 As CustomListEntry
            For Each entry3 In FlowLayoutPanel_Modes.Controls
                With entry3
                    .Button.Visible = False
                    .Width = FlowLayoutPanel_Modes.Width - 18
                    .Label.Width = .Width - .Switch.Width - 18
                    .Label.Font = fontSmall
                End With
            Next
            For Each entry4 As CustomListEntry2 In PanelAntrag.Controls
                With entry4
                    .lblName.Font = fontSmall
                    .lblDate.Font = fontSmall
                    .lblCount.Font = fontSmall
                End With
            Next
        End If

        grid.Columns(1).MinimumWidth = 170

    End Sub

    ''' <summary>
    ''' Gives the five legend captions their texts, size limits, shared styling and symbol colours.
    ''' Each maximum width is set separately per caption.
    ''' </summary>
    Sub PrepareLegend()

        LegendPoint1.Text_text = "heutiger Tag"
        Legendpoint2.Text_text = "Freier-/Feiertag"
        Legendpoint3.Text_text = "Ferien"
        Legendpoint4.Text_text = "Geburtstag"
        Legendpoint5.Text_text = "Jahrestag"

        LegendPoint1.MinimumSize = New Size(20, 40)
        Legendpoint2.MinimumSize = New Size(20, 40)
        Legendpoint3.MinimumSize = New Size(20, 40)
        Legendpoint4.MinimumSize = New Size(20, 40)
        Legendpoint5.MinimumSize = New Size(20, 40)

        LegendPoint1.MaximumSize = New Size(100, 40)
        Legendpoint2.MaximumSize = New Size(133, 40)
        Legendpoint3.MaximumSize = New Size(70, 40)
        Legendpoint4.MaximumSize = New Size(95, 40)
        Legendpoint5.MaximumSize = New Size(90, 40)

        ' Shared styling for all five captions: 8 point text, no padding, a 2 pixel right margin
        ' and a 14 point filled circle as the symbol.
        For Each legendCaption As Caption In New Caption() {LegendPoint1, Legendpoint2, Legendpoint3, Legendpoint4, Legendpoint5}
            legendCaption.Margin = New Padding(0, 0, 2, 0)
            legendCaption.Text_font = New Font(legendCaption.Text_font.FontFamily, 8, legendCaption.Text_font.Style)
            legendCaption.lblText.Padding = New Padding(0)
            legendCaption.lblArrow.Padding = New Padding(0)
            legendCaption.lblArrow.Font = New Font("Showcard Gothic", 14, legendCaption.Text_font.Style)
            legendCaption.lblArrow.Text = "●"
        Next

        LegendPoint1.Symbol_ForeColor = colorToday
        Legendpoint2.Symbol_ForeColor = colorSASO
        Legendpoint3.Symbol_ForeColor = colorCynerenBlue
        Legendpoint4.Symbol_ForeColor = colorBirth
        Legendpoint5.Symbol_ForeColor = colorWorkYear

        FlowLayoutPanel_Legende.Size = New Size(500, LegendPoint1.Height - 5)
        FlowLayoutPanel_Legende.MinimumSize = New Size(500, 0)
        ' 500 pixels wide and centred, with Y at -5 to pull it slightly above the panel's top
        ' edge.
        FlowLayoutPanel_Legende.Location = New Point(SplitContainer.Width / 2 - FlowLayoutPanel_Legende.Width / 2, -5)
        FlowLayoutPanel_Legende.BackColor = Color.Transparent

    End Sub

    ''' <summary>
    ''' True shows the wait overlay and false hides it. Both paths end in HandleWaitPicture so the
    ''' icon and progress bar follow.
    ''' </summary>
    Sub LockAndLoad(ByVal state As Boolean)

        'Sollen wir laden oder leise an der Leine ziehn?

        If state Then
            'Laden!
            If lblWaitMSG.Visible Then Exit Sub
            ' Nothing is shown if the overlay is already up or an export is running.
            If boolExporting Then Exit Sub

            lblWaitMSG.Dock = DockStyle.Fill
            lblWaitMSG.Show()
            lblWaitMSG.BringToFront()
            HandleWaitPicture()
            ' Forces an immediate repaint so the overlay is drawn before the caller's following
            ' work keeps the UI thread busy.
            Me.Update()
        Else
            lblWaitMSG.Visible = False
            ' Hiding lblWaitMSG alone leaves the icon up while lblWaitMSG2 is still visible.
            HandleWaitPicture()
        End If

    End Sub
    ''' <summary>
    ''' Places the icon and progress bar on lblWaitMSG2 when it is visible, otherwise on lblWaitMSG.
    ''' Everything is hidden when neither is visible.
    ''' </summary>
    Sub HandleWaitPicture()

        If lblWaitMSG.Visible Or lblWaitMSG2.Visible Then
            PictureBox_WaitIcon.Visible = True
            If lblWaitMSG2.Visible Then
                ' Centred on the label and raised 45 pixels above its middle.
                PictureBox_WaitIcon.Location = New Point(lblWaitMSG2.Width / 2 - PictureBox_WaitIcon.Width / 2, lblWaitMSG2.Height / 2 - PictureBox_WaitIcon.Height / 2 - 45)
            Else
                PictureBox_WaitIcon.Location = New Point(lblWaitMSG.Width / 2 - PictureBox_WaitIcon.Width / 2, lblWaitMSG.Height / 2 - PictureBox_WaitIcon.Height / 2 - 45)
            End If
            PictureBox_WaitIcon.BringToFront()

            ' A 300 by 2 pixel track, centred 25 pixels below the icon.
            lblProgressBack.Size = New Size(300, 2)
            If lblWaitMSG2.Visible Then
                lblProgressBack.Location = New Point(lblWaitMSG2.Width / 2 - lblProgressBack.Width / 2, PictureBox_WaitIcon.Location.Y + PictureBox_WaitIcon.Height + 25)
            Else
                lblProgressBack.Location = New Point(lblWaitMSG.Width / 2 - lblProgressBack.Width / 2, PictureBox_WaitIcon.Location.Y + PictureBox_WaitIcon.Height + 25)
            End If
            lblProgressBack.Show()
            lblProgressBack.BringToFront()

            lblProgressFront.Size = New Size(30, 2)
            ' A 30 pixel bar starting 2 pixels inside the track's left end.
            lblProgressFront.Location = New Point(lblProgressBack.Location.X + 2, lblProgressBack.Location.Y)
            lblProgressFront.Show()
            lblProgressFront.BringToFront()
        Else
            PictureBox_WaitIcon.Visible = False
            lblProgressBack.Hide()
            lblProgressFront.Hide()
        End If

    End Sub

End Class
