' Runs two overlay dialogs on the planner form: an editor for absence types (Fehlzeiten) and a
' month/year picker that sets the shown period. The absence editor works on the rows of
' gridFarbwahl. Its columns are 0 FehlzeitenID, 1 name, 2 Win32 color integer, 3 short label, 5
' ClientID and 6 a change flag. Changing a color or renaming sets the flag to 1, and closing the
' editor writes only flagged rows back to tblFehlzeiten. Both overlays share PanelTransScreen as a
' full-screen backdrop and disable SplitContainer while open; clicking the backdrop closes
' whichever overlay is visible.
Imports System.Data.SqlClient

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

#Region "FarbwahI-Panel"

    ''' <summary>
    ''' Hiding the design options panel refreshes the plan and the missing-person count, but only
    ''' once boolFinishedLoading is set, so visibility changes during startup do not trigger a
    ''' reload.
    ''' </summary>
    Private Sub PanelDesignOptions_VisibleChanged(sender As Object, e As EventArgs) Handles PanelDesignOptions.VisibleChanged
        If PanelDesignOptions.Visible = False Then
            If boolFinishedLoading = True Then
                ReloadAndResize()
                showMissingPersonCount()
            End If

        End If

    End Sub


    ''' <summary>
    ''' Toggles the absence editor. Opening lays the panel out, loads row 0 into the edit fields and
    ''' shows it over the backdrop. Closing through this button only hides it, without the save that
    ''' btCloseFarbwahl_Click performs.
    ''' </summary>
    Private Sub btFarbwahl_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btFarbwahl.Click

        Me.Enabled = False
        ' Window drawing is frozen while panels are resized and shown, so the layout appears in
        ' one step; it is released again with LockWindowUpdate(0) before the form is re-enabled.
        LockWindowUpdate(Me.Handle)

        'Kontrolle, ob irgendein Zeichenpanel geöffnet ist und zudem sichtbar
        If Panel_EditFehlzeiten.Visible = True Then 'Eines der Panels ist bereits sichtbar -> Das Sichtbare wird versteckt
            'Setting the EditFehlzeiten visible state to false
            Panel_EditFehlzeiten.Visible = False
            PanelTransScreen.Visible = False
        Else
            'Chosing the correct panel and working with it
            DesignPanelFarbwahl()
            'Setting the ZeichenFarbwahl visible state to true
            Panel_EditFehlzeiten.Visible = True
            Panel_EditFehlzeiten.BringToFront()
            PanelTransScreen.Visible = True
            SplitContainer.Enabled = False
        End If

        LockWindowUpdate(0)
        Me.Enabled = True

    End Sub

    Private Sub btDesignOptions_Click(sender As Object, e As EventArgs) Handles btDesignOptions.Click


        ' Centers the options panel over SplitContainer, e.g. width 1000 and panel width 400 give
        ' X = 500 - 200 = 300; the Double results are converted to Integer by Point.
        PanelDesignOptions.Location = New Point(SplitContainer.Width / 2 - PanelDesignOptions.Width / 2, SplitContainer.Height / 2 - PanelDesignOptions.Height / 2)

        If PanelDesignOptions.Visible Then
            PanelDesignOptions.Visible = False
        Else
            PanelDesignOptions.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Lays out the absence editor proportionally to BorderEdit and preloads the edit fields from
    ''' the first grid row. Example with BorderEdit 800x500: the list border is 320x450 at (15,25),
    ''' the grid inside is 288x405, and the center column used by the buttons lies at 320 + (800 -
    ''' 320) / 2 = 560.
    ''' </summary>
    Private Sub DesignPanelFarbwahl()

        Dim sizeBtEdit As New Size(168, 47)

        'Setting panels
        'PanelEditFehlzeiten is always on position of PanelMonth, forms border to be able so set its width
        Panel_EditFehlzeiten.Size = PanelMonth.Size
        ' The editor takes exactly the size and place of PanelMonth, so DesignMonthPanel must
        ' already have sized PanelMonth.
        Panel_EditFehlzeiten.Location = PanelMonth.Location

        '---Setting left side---
        'Background (Border) of listContainer
        BorderEditList.Size = New Size(BorderEdit.Width * 0.4, BorderEdit.Height * 0.9)
        BorderEditList.Location = New Point(15, BorderEdit.Height * 0.05)
        'Actual listContainer
        gridFarbwahl.Size = New Size(BorderEditList.Width * 0.9, BorderEditList.Height * 0.9)
        gridFarbwahl.Location = New Point(BorderEditList.Width * 0.05, BorderEditList.Height * 0.05)

        '---CenterPiece---
        'Getting the vertical middle between BorderEdit and BorderEditList
        Dim doubleCenter As Double = 0 + BorderEditList.Width + (BorderEdit.Width - BorderEditList.Width) / 2
        'Button ShowColor
        btShowColor.Size = New Size(sizeBtEdit.Width / 2, sizeBtEdit.Height)
        ' The color preview is half as wide as the other buttons (84 instead of 168) and centered
        ' on the same vertical line, e.g. X = 560 - 42 = 518.
        btShowColor.Location = New Point(doubleCenter - btShowColor.Width / 2, BorderEditList.Location.Y + BorderEditList.Height * 0.05)
        'Button ChangeColor
        btChangeColor.Size = sizeBtEdit
        btChangeColor.Location = New Point(doubleCenter - btChangeColor.Width / 2, btShowColor.Location.Y + btShowColor.Height + 10)
        btChangeColor.Font = fontUnscaledStandard
        'Label Trenner 1
        lblTrennerE1.Width = BorderEdit.Width - BorderEditList.Width - 35
        lblTrennerE1.Location = New Point(BorderEditList.Width + 20, btChangeColor.Location.Y + btChangeColor.Height + 15)
        'Label Kurzbez
        lblKurzbez.Size = TextRenderer.MeasureText(lblKurzbez.Text, lblKurzbez.Font)
        tbShort.Width = 50
        ' Label and short-label box are centered as one pair: the left edge is the center minus
        ' half of label width plus box width plus the 5 px gap.
        lblKurzbez.Location = New Point(doubleCenter - lblKurzbez.Width / 2 - tbShort.Width / 2 - 5, lblTrennerE1.Location.Y + 15)
        'tbShort
        tbShort.Location = New Point(lblKurzbez.Location.X + lblKurzbez.Width + 5, lblKurzbez.Location.Y)
        lblKurzbez.TextAlign = ContentAlignment.MiddleRight
        'tbName
        tbName.Size = New Size(lblKurzbez.Width + tbShort.Width + 5, tbShort.Height)
        tbName.Location = New Point(doubleCenter - tbName.Width / 2, lblKurzbez.Location.Y + lblKurzbez.Height + 15)
        'Button Rename
        btEditRename.Size = sizeBtEdit
        btEditRename.Location = New Point(doubleCenter - btEditRename.Width / 2, tbName.Location.Y + tbName.Height + 10)
        btEditRename.Font = fontUnscaledStandard
        'Label Trenner 2
        lblTrennerE2.Size = lblTrennerE1.Size
        lblTrennerE2.Location = New Point(lblTrennerE1.Location.X, btEditRename.Location.Y + btEditRename.Height + 15)
        'Button Close
        btEditClose.Size = sizeBtEdit
        btEditClose.Location = New Point(doubleCenter - btEditClose.Width / 2, lblTrennerE2.Location.Y + 16)
        btEditClose.Font = fontUnscaledStandard

        'DataGridView to chose color
        Dim gridStyle As New DataGridViewCellStyle
        'Setting DatagridView style
        gridStyle.Font = fontStandard
        gridStyle.BackColor = Panel_EditFehlzeiten.BackColor
        gridStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        gridFarbwahl.DefaultCellStyle = gridStyle

        'Setting Column and row size
        gridFarbwahl.Columns(1).Width = gridFarbwahl.Width - 20

        'Needs to be set Manually, if not every cell gets fucked up together ?!?!
        For Each row As DataGridViewRow In gridFarbwahl.Rows
            row.Height = 37
        Next

        'Settings blue values of button so that the correct values show by default
        btShowColor.BackColor = ColorTranslator.FromWin32(gridFarbwahl.Item(2, 0).Value)
        ' The short label can come from the database as DBNull, which is shown as an empty box.
        If IsDBNull(gridFarbwahl.Item(3, 0).Value) Then
            tbShort.Text = ""
        Else
            tbShort.Text = gridFarbwahl.Item(3, 0).Value
        End If
        tbName.Text = gridFarbwahl.Item(1, 0).Value

    End Sub

    ''' <summary>
    ''' Writes every row whose column 6 flag is 1 back to tblFehlzeiten, then hides the editor. The
    ''' connection is opened and closed once per flagged row. On any exception the handler reports
    ''' and returns at once, so earlier rows stay written, later rows are not sent, and the panel
    ''' stays open.
    ''' </summary>
    Private Sub btCloseFarbwahl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btEditClose.Click
        'Hier werden die geänderten Farben in die Datenbank geschrieben

        Dim strServer As String = strSQLServer
        Dim strDatabase As String = strSQLDatabase
        Dim strUser As String = strSQLUser
        Dim strPassword As String = strSQLPassword
        Dim ConnectionSQL As New SqlConnection("Data Source= " + strServer + ";Database=" + strDatabase + ";User ID=" + strUser + ";Password= " + strPassword + ";Connection Timeout=2")
        Dim CommandSQL As New SqlCommand

        For i As Int16 = 0 To Me.gridFarbwahl.Rows.Count - 1 Step 1
            'Prüfen, welche Farben baer die Datenbank geschrieben werden müssen (Spalte 6)
            If gridFarbwahl(6, i).Value = 1 Then 'Spalte 6 wird als Prüfvariable verwendet

                Try
                    ConnectionSQL.Open()
                    CommandSQL.Connection = ConnectionSQL

                    'HexFarbe beim Speichern in der Datenbank berechnen
                    Dim intColorToConvert As Integer
                    Dim colorToChange As Color
                    Dim strHexColor As String

                    intColorToConvert = gridFarbwahl(2, i).Value
                    colorToChange = ColorTranslator.FromWin32(intColorToConvert)

                    ' Stores the color also as an ARGB hex string with full alpha, e.g. Win32
                    ' value 255 gives R=255, G=0, B=0 and "#FFFF0000".
                    strHexColor = "#FF" + colorToChange.R.ToString("X2") + colorToChange.G.ToString("X2") + colorToChange.B.ToString("X2")


                    ' The same command object is reused for every row, so the previous row's
                    ' parameters must be cleared first.
                    CommandSQL.Parameters.Clear()
                    CommandSQL.CommandText = "UPDATE tblFehlzeiten Set Farbe=@Farbe,Fehlzeiten=@Fehlzeiten,Kurzbez=@Kurzbez,HexFarbe=@HexFarbe" +
                        " WHERE ClientID=@ClientID AND FehlzeitenID=@FehlzeitenID"
                    ' Each grid value is turned into a string by concatenation with an empty
                    ' string before it is passed as a parameter; only @HexFarbe is built above.
                    CommandSQL.Parameters.AddWithValue("@Farbe", "" & gridFarbwahl(2, i).Value)
                    CommandSQL.Parameters.AddWithValue("@Fehlzeiten", "" & gridFarbwahl(1, i).Value)
                    CommandSQL.Parameters.AddWithValue("@Kurzbez", "" & gridFarbwahl(3, i).Value)
                    CommandSQL.Parameters.AddWithValue("@HexFarbe", strHexColor)
                    CommandSQL.Parameters.AddWithValue("@ClientID", "" & gridFarbwahl(5, i).Value)
                    CommandSQL.Parameters.AddWithValue("@FehlzeitenID", "" & gridFarbwahl(0, i).Value)

                    CommandSQL.ExecuteNonQuery()

                    ConnectionSQL.Close()
                Catch ex As Exception
                    ConnectionSQL.Close()
                    CommandSQL.Dispose()
                    ConnectionSQL.Dispose()
                    MsgBox("SQL Server nicht erreichbar! Änderungen wurden nicht gespeichert.")
                    Exit Sub

                End Try

            End If

        Next


        'ZeichenAuswahl = Original
        PanelDesignOptions.Visible = False


        ' Hiding PanelDesignOptions just before this raises its VisibleChanged handler if it was
        ' shown. The editor is hidden after LockAndLoad(True) has been called, and SplitContainer
        ' is re-enabled.
        If Panel_EditFehlzeiten.Visible = True Then 'Eines der Panels ist bereits sichtbar -> Das Sichtbare wird versteckt
            LockAndLoad(True)
            'Setting the EditFehlzeiten visible state to false
            Panel_EditFehlzeiten.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Copies the clicked row's color, short label and name into the edit fields; clicks on the
    ''' header row (RowIndex -1) are ignored.
    ''' </summary>
    Private Sub gridFarbwahl_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridFarbwahl.CellClick

        If e.RowIndex < 0 Then Exit Sub

        'Getting the corresponding color for every Fehlzeitenart (Personalplaner.vb)
        btShowColor.BackColor = ColorTranslator.FromWin32(gridFarbwahl.Item(2, e.RowIndex).Value)

        'Getting the corresponding Kurzbez and Name for every Fehlzeitenart

        If IsDBNull(gridFarbwahl.Item(3, e.RowIndex).Value) Then
            tbShort.Text = ""
        Else
            tbShort.Text = gridFarbwahl.Item(3, e.RowIndex).Value
        End If
        tbName.Text = gridFarbwahl.Item(1, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Lets the user pick a new color for the selected row, starting from the color currently
    ''' shown. The grid is changed only when the picked color differs from the previous one; the row
    ''' is taken from the first selected cell.
    ''' </summary>
    Private Sub btChangeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btChangeColor.Click

        Dim ColorChanged As Boolean = False

        Dim ColorBefore As Color = btShowColor.BackColor

        'Colordialog
        With ColorDialog1
            'Setting defaultcolor for colordialog to the color of the chosen shift(parameter sender)
            .Color = btShowColor.BackColor
            .AllowFullOpen = True
            .FullOpen = True

            'Displaying the colordialog to choose a new color
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                'Setting PictureBoxColor to selected Colordialog color
                btShowColor.BackColor = ColorDialog1.Color
                ColorChanged = True

            End If

        End With


        'Checking if the color was changed
        If Not ColorBefore = btShowColor.BackColor Then

            If gridFarbwahl.SelectedCells.Count > 0 Then

                ' The color is written back as a Win32 integer, the same format
                ' DesignPanelFarbwahl and the save routine read from column 2.
                gridFarbwahl(2, gridFarbwahl.SelectedCells(0).RowIndex).Value = ColorTranslator.ToWin32(btShowColor.BackColor)
                gridFarbwahl(6, gridFarbwahl.SelectedCells(0).RowIndex).Value = 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' Validates the short label before copying it and the name into the selected row and flagging
    ''' it. The label must be non-empty, at most 4 characters, and use only letters (including
    ''' umlauts and ß) and digits, e.g. "Url1" passes and "U-1" fails. The name is copied without
    ''' checks.
    ''' </summary>
    Private Sub BtRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btEditRename.Click

        If gridFarbwahl.SelectedCells.Count > 0 Then
            If String.IsNullOrEmpty(tbShort.Text) Then
                MsgBox("Die Kurzbezeichnung darf nicht leer sein!")
            ElseIf tbShort.Text.Length > 4 Then
                MsgBox("Die Kurzbezeichnung darf maximal 4 Zeichen lang sein!")
            ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(tbShort.Text, "^[a-zA-Z0-9äöüÄÖÜß]+$") Then
                MsgBox("Die Kurzbezeichnung darf nur Buchstaben und Zahlen enthalten!")
            Else
                gridFarbwahl(3, gridFarbwahl.SelectedCells(0).RowIndex).Value = tbShort.Text
                gridFarbwahl(1, gridFarbwahl.SelectedCells(0).RowIndex).Value = tbName.Text
                gridFarbwahl(6, gridFarbwahl.SelectedCells(0).RowIndex).Value = 1
            End If
        End If
    End Sub

#End Region

#Region "MonthSelection"

    ''' <summary>
    ''' Sizes the month picker from the primary screen's working area. PanelTransScreen covers the
    ''' whole area, and PanelMonth takes 35% of its width and 45% of its height. PanelMonth is
    ''' centered on SplitContainer but raised by 75 px.
    ''' </summary>
    Public Sub DesignMonthPanel()

        PanelTransScreen.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width,
                                         Screen.PrimaryScreen.WorkingArea.Height)
        PanelTransScreen.Location = New Point(0, 0)

        'PanelMonth & borderMonth & lblMonth
        PanelMonth.Size = New Size(PanelTransScreen.Size.Width * 0.35, PanelTransScreen.Size.Height * 0.45)
        PanelMonth.Location = New Point((SplitContainer.Width / 2 - PanelMonth.Width / 2), SplitContainer.Height / 2 - PanelMonth.Height / 2 - 75)
        ' Adding Y * -1 to a negative Y sets it to 0. For example, SplitContainer height 300 and
        ' panel height 486 give 150 - 243 - 75 = -168, which becomes 0, so the panel top stays
        ' visible.
        If PanelMonth.Location.Y < 0 Then
            PanelMonth.Location = New Point(PanelMonth.Location.X, PanelMonth.Location.Y + PanelMonth.Location.Y * -1)
        End If
        'CaptionMonth
        CaptionMonth.Size = New Size(150, 40)
        CaptionMonth.MinimumSize = New Size(150, 40)
        CaptionMonth.Text_text = "Monat auswählen"


        'flowLayoutPanel_Month
        FlowLayoutPanel_Month.Size = New Size(BorderMonth.Width * 0.92, BorderMonth.Height * 0.74)
        FlowLayoutPanel_Month.Location = New Point(BorderMonth.Width * 0.05, BorderMonth.Height * 0.25)

        'Year Panel
        Dim sizeYearButtons As New Size(FlowLayoutPanel_Month.Size.Width * 0.3, FlowLayoutPanel_Month.Size.Height * 0.2)
        'ButtonYears
        ButtonYearAhead.Size = sizeYearButtons
        ButtonYearBack.Size = sizeYearButtons
        'LabelYear
        lblYear.Size = New Size(FlowLayoutPanel_Month.Size.Width * 0.4, FlowLayoutPanel_Month.Size.Height * 0.2)
        lblYear.Font = fontCaption
        lblYear.ForeColor = colorCynerenBlack
        'LabelYearSetter
        ButtonYearBack.Location = New Point(FlowLayoutPanel_Month.Location.X - 2, FlowLayoutPanel_Month.Size.Height * 0.1)
        lblYear.Location = New Point(0 + ButtonYearBack.Location.X + ButtonYearBack.Width, ButtonYearBack.Location.Y)
        ButtonYearAhead.Location = New Point(lblYear.Location.X + lblYear.Width, ButtonYearBack.Location.Y)
        ButtonYearAhead.ForeColor = colorCynerenWhite
        ButtonYearBack.ForeColor = colorCynerenWhite

        'Size for button_Month_tableLayout
        Dim sizeMonthButtons As New Size(FlowLayoutPanel_Month.Size.Width * 0.237, FlowLayoutPanel_Month.Size.Height * 0.305)

        For Each btMonth As Dotnetrix.Samples.VB.CustomButton In New Dotnetrix.Samples.VB.CustomButton() _
        {ButtonJan, ButtonFeb, ButtonMar, ButtonApr, ButtonMay, ButtonJune,
        ButtonJuly, ButtonAug, ButtonSept, ButtonOct, ButtonNov, ButtonDec}

            btMonth.Size = sizeMonthButtons
            ' RGB yields a Win32 color integer, converted here into the light grey used as month
            ' button background.
            btMonth.BackColor = ColorTranslator.FromWin32(RGB(239, 239, 242))
            btMonth.ForeColor = colorCynerenBlack
            btMonth.Font = fontUnscaledStandard
            btMonth.Margin = New Padding(2)

        Next

    End Sub

    ''' <summary>
    ''' Turns the clicked button's German month name into the first day of that month in the year
    ''' shown in lblYear, e.g. "März" with 2024 gives 1 March 2024. A text matching no case leaves
    ''' dateStart unchanged.
    ''' </summary>
    Private Sub MonthButtons_Click(sender As Object, e As EventArgs) Handles ButtonJan.Click, ButtonFeb.Click, ButtonMar.Click, ButtonApr.Click, ButtonMay.Click, ButtonJune.Click, ButtonJuly.Click, ButtonAug.Click, ButtonSept.Click,
        ButtonOct.Click, ButtonNov.Click, ButtonDec.Click

        'Transform sender to button to get to its name
        Dim btMonth As Dotnetrix.Samples.VB.CustomButton = CType(sender, Dotnetrix.Samples.VB.CustomButton)
        Dim strMonth As String = btMonth.Text

        Select Case strMonth
            Case "Januar"
                dateStart = New Date(CInt(lblYear.Text), 1, 1)
            Case "Februar"
                dateStart = New Date(CInt(lblYear.Text), 2, 1)
            Case "März"
                dateStart = New Date(CInt(lblYear.Text), 3, 1)
            Case "April"
                dateStart = New Date(CInt(lblYear.Text), 4, 1)
            Case "Mai"
                dateStart = New Date(CInt(lblYear.Text), 5, 1)
            Case "Juni"
                dateStart = New Date(CInt(lblYear.Text), 6, 1)
            Case "Juli"
                dateStart = New Date(CInt(lblYear.Text), 7, 1)
            Case "August"
                dateStart = New Date(CInt(lblYear.Text), 8, 1)
            Case "September"
                dateStart = New Date(CInt(lblYear.Text), 9, 1)
            Case "Oktober"
                dateStart = New Date(CInt(lblYear.Text), 10, 1)
            Case "November"
                dateStart = New Date(CInt(lblYear.Text), 11, 1)
            Case "Dezember"
                dateStart = New Date(CInt(lblYear.Text), 12, 1)
        End Select

        ' datePicked and boolMonthChosen are set before SetDates so the date arrays are rebuilt
        ' from the new start date.
        datePicked = dateStart
        boolMonthChosen = True

        'Call to setting the arrays for dates when months or years have been changed
        SetDates()

        'If year changes, application needs to be adjusted accordingly
        If lblYear.Text = intShownYear Then
            'If year hasnt changed, then one month has been chosen
            If boolTimeframeYear = False Then
                ' With the year unchanged, a reload happens only outside the year timeframe; in
                ' year view the picked day is reached by scrolling below instead.
                boolDontHide = True
                ReloadAndResize()
            End If
        Else

            'Set the new year, so that all dates have the appropriate year in the array
            intShownYear = CInt(lblYear.Text)

            'Boolean needed so that MonthPanelBtExit_Click doesnt call ReloadAndResize();
            boolDontHide = True

            ' A different year always reloads, whichever timeframe is active.
            ReloadAndResize()

        End If

        ' In year view the plan scrolls to the picked day and the picker is closed by reusing the
        ' backdrop click handler.
        If boolTimeframeYear = True Then
            FocusOnDay(datePicked)
            PanelMonthScreen_Click(Me, New EventArgs())
        End If

        'Refreshing lblMonthScreen to display chosen month
        setTitle()

        'Frame for transfer to PAR
        tbFortbis.Text = "31.12." + intShownYear.ToString

    End Sub

    ''' <summary>
    ''' Steps the shown year back, but not below intFirstYear. Reaching that limit only greys the
    ''' back button, because the comparison already blocks further steps. Stepping back re-enables
    ''' the ahead button.
    ''' </summary>
    Private Sub ButtonYearBack_Click(sender As Object, e As EventArgs) Handles ButtonYearBack.Click

        If Convert.ToInt32(lblYear.Text) > intFirstYear Then
            lblYear.Text = Convert.ToInt32(lblYear.Text) - 1
            ButtonYearAhead.BackColor = colorCynerenBlue
            ButtonYearAhead.Enabled = True
        End If
        If Convert.ToInt32(lblYear.Text) = intFirstYear Then
            ButtonYearBack.BackColor = colorCynerenGreyL
        End If

        Me.ActiveControl = lblYear
    End Sub

    Private Sub ButtonYearAhead_Click(sender As Object, e As EventArgs) Handles ButtonYearAhead.Click

        ' The upper limit is one year after intPARBusYear, e.g. 2024 allows up to 2025; reaching
        ' it greys the ahead button.
        If Convert.ToInt32(lblYear.Text) < intPARBusYear + 1 Then
            lblYear.Text = Convert.ToInt32(lblYear.Text) + 1
            ButtonYearBack.BackColor = colorCynerenBlue
            ButtonYearBack.Enabled = True
        End If
        If Convert.ToInt32(lblYear.Text) = intPARBusYear + 1 Then
            ButtonYearAhead.BackColor = colorCynerenGreyL
        End If

        Me.ActiveControl = lblYear
    End Sub

#End Region

#Region "General Panel Stuff"
    'Hiding after having click ANYWERE, not even these two have a specified function
    Private Sub PanelMonthScreen_Click(sender As Object, e As EventArgs) Handles PanelTransScreen.Click

        ' Each overlay is checked separately, and any visible one is hidden and SplitContainer is
        ' re-enabled.
        If PanelMonth.Visible = True Then
            'Setting the PanelMonth visible state to false
            PanelMonth.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True
        End If

        If Panel_EditFehlzeiten.Visible = True Then
            ' The absence editor is closed through the save routine, so flagged rows are written
            ' first. If that save fails and returns early, the lines below still hide the editor,
            ' and the flags remain set in the grid.
            btCloseFarbwahl_Click(Me, New EventArgs())
            'Setting the EditFehlzeiten visible state to false
            Panel_EditFehlzeiten.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True
        End If

        If Panel_Export.Visible = True Then
            'Setting the Export visible state to false
            Panel_Export.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True
        End If

        If PanelStellvertreter.Visible = True Then
            'Setting the Übersicht Fehlzeiten visible state to false
            PanelStellvertreter.Visible = False
            PanelTransScreen.Visible = False
            SplitContainer.Enabled = True
        End If

    End Sub

#End Region


End Class
