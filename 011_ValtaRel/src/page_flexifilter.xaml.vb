Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports Syncfusion.Windows.Controls.Grid
Imports MahApps.Metro.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports cyneren.base
Partial Public Class Page_FlexiFilter
    ''' <summary>
    ''' Held as True and never reassigned; BtnSave_Click declares its own local boolCheck, which
    ''' hides this field inside that method.
    ''' </summary>
    Private ReadOnly boolCheck As Boolean = True
    Private Shared ReadOnly lngSourceID As Long
    ''' <summary>
    ''' One entry per filter row built by AddRow, each a list of six controls in fixed order: field
    ''' ComboBox, condition ComboBox, first value TextBox, second value TextBox, ascending button,
    ''' descending button. BtnSave_Click and NewFilter read these positions by index, so the order
    ''' must stay in step with AddRow.
    ''' </summary>
    Private ReadOnly lstFilter As New List(Of List(Of Object))
    ''' <summary>
    ''' Inner ComboBox of the UC_Filterauswahl user control, taken in Page_Initialized. Its text is
    ''' the filter name used for loading, saving, copying and applying.
    ''' </summary>
    Private cboFilterauswahl As System.Windows.Controls.ComboBox
    ''' <summary>
    ''' boolCopyFilter is True only while BtnCopyFilter_Click runs the save, so an empty name shows
    ''' the copy hint instead of an error. boolNew marks a freshly started filter and makes
    ''' CBO_PreviewKeyUp ignore keystrokes.
    ''' </summary>
    Private boolCopyFilter, boolNew As Boolean
    ''' <summary>
    ''' Slot lists for the next-visit tab, filled by btnForNextVisitDate_Click with seven controls
    ''' each. Slot 0 is the default day count; slots 1 to 6 each pair a filter with a day count and
    ''' a period.
    ''' </summary>
    Private lstAllNVDFilters, lstAllNVDPeriods As New List(Of UC_Combobox)
    Private lstAllNVDDays As New List(Of UC_TextboxNumbers)
    ''' <summary>
    ''' Set while TBDays_TextChanged writes a period into the matching combobox, so
    ''' CBPeriod_SelectionChanged does not write a day count back into the textbox that started the
    ''' change.
    ''' </summary>
    Private boolTextChange As Boolean
    ''' <summary>
    ''' Tracks the "add row" button so AddCreateNewRow can remove it before appending a fresh one at
    ''' the end of SP_Filter.
    ''' </summary>
    Private lstAddButtons As New List(Of Button)
    ''' <summary>
    ''' Header ID of the filter being edited. CBOFilterauswahl_SelectionChanged sets it from the
    ''' selected name, and BtnSave_Click sets it from a name lookup or a new insert. Detail rows,
    ''' saving and deleting are all keyed on it.
    ''' </summary>
    Private intSelectedFilterID As Integer
    Private boolCheckBeforeNew As Boolean
    ''' <summary>
    ''' Holds the last choice made through BtnAndOr_Click, as "AND" or "OR".
    ''' </summary>
    Private strAndOr As String
    ''' <summary>
    ''' Set by any edit in the row controls. btnApplyFilter_Click saves first only when it is True,
    ''' and it clears the flag before doing so.
    ''' </summary>
    Private boolCheckChange As Boolean
    ''' <summary>
    ''' Module name passed to SwitchLockScreen in Abort.
    ''' </summary>
    Private strModul As String = "Filtergenerator"

#Region "****** Dokumentinitialisierung *****"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' The selector user control holds its ComboBox as the first child of its content. The page
        ' keeps that inner control and attaches the selection and key handlers once, at
        ' initialization.
        cboFilterauswahl = UC_Filterauswahl.content.children(0)
        AddHandler cboFilterauswahl.SelectionChanged, AddressOf CBOFilterauswahl_SelectionChanged
        AddHandler cboFilterauswahl.PreviewKeyUp, AddressOf CBO_PreviewKeyUp
    End Sub
    ''' <summary>
    ''' Runs on every show and hide. Showing rebuilds the page: rows are cleared and the filter list
    ''' is refilled. It then tries to reselect a filter, first from the active filter of the current
    ''' Flexi view, then from strLastFilterGeneratorID, and otherwise starts a blank filter. Hiding
    ''' forgets the last selected ID.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            TabControl_Filter.SelectedIndex = 0
            boolNew = False
            Me.lstFilter.Clear()
            Me.SP_Filter.Children.Clear()
            EnabledButtons(False)
            SetFilterauswahlSource()

            ' Active filter ID of the Flexi view for the current object. Any exception while
            ' reaching it leaves the ID empty, which sends the code down the new-filter path
            ' below.
            Dim strLastID As String
            Try
                strLastID = DicMainPages(lngActDBObjectID).getUC_Flexi.GetActFlexiFilter
            Catch ex As Exception
                strLastID = ""
            End Try

            ' Matching is on the first column of each list row. A match selects it, and the
            ' selection handler loads its rows. The Flexi view's active-filter marker is then
            ' reset so the same filter is not picked up again on the next show.
            If Len(strLastID) > 0 Then
                For i As Integer = 0 To cboFilterauswahl.Items.Count
                    Try
                        If cboFilterauswahl.Items(i).row.itemarray(0) = strLastID Then
                            cboFilterauswahl.Selectedindex = i
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try

                Next
                DicMainPages(lngActDBObjectID).getUC_Flexi.ResetActFlexiFilter(True)
            End If
            ' The next-visit settings button is shown only for modules whose name begins with the
            ' nine characters "Kataster-". Other modules never reach tab 1.
            If Left(strActModul, 9) = "Kataster-" Then
                btnForNextVisitDate.Visibility = Windows.Visibility.Visible
            Else
                btnForNextVisitDate.Visibility = Windows.Visibility.Collapsed
            End If
            ' Setting the index to -1 before setting it to i forces SelectionChanged to fire even
            ' when that filter is already selected, so its rows are reloaded. boolCheckBeforeNew
            ' is held False during the reselect and set True afterwards.
            If Len(strLastFilterGeneratorID) > 0 Then
                boolCheckBeforeNew = False
                For i As Integer = 0 To cboFilterauswahl.Items.Count - 1
                    If cboFilterauswahl.Items(i).row.itemarray(0) = strLastFilterGeneratorID Then
                        cboFilterauswahl.Selectedindex = -1
                        cboFilterauswahl.Selectedindex = i
                    End If
                Next
                boolCheckBeforeNew = True
            ElseIf Len(strLastID) = 0 Then
                ' Neither the Flexi view nor the remembered ID named a filter, so a blank new
                ' filter is started.
                NewFilter()
            End If
            ' Orphaned detail rows are cleaned up on every show of the page.
            RemoveFilterReste()
        Else
            strLastFilterGeneratorID = ""
        End If

    End Sub
    ''' <summary>
    ''' Deletes detail rows that have no header row in tblFlexiFilter. The RIGHT OUTER JOIN gives a
    ''' NULL Filtername for those rows, and also for headers whose Filtername is itself NULL, so
    ''' details of such headers are removed as well.
    ''' </summary>
    Private Sub RemoveFilterReste()
        Dim strSqlCleanUp As String = "DELETE FROM tblFlexiFilterDetails
        FROM tblFlexiFilter RIGHT OUTER JOIN tblFlexiFilterDetails ON tblFlexiFilter.FlexiFilterID = tblFlexiFilterDetails.FlexiFilterID
        WHERE (tblFlexiFilter.Filtername IS NULL)"
        Using sqlconMain = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlcmd As New SqlClient.SqlCommand(strSqlCleanUp, sqlconMain)
                sqlcmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' While an existing filter is being browsed, typing any text enables the editor, and clearing
    ''' the text empties the rows and shows the "no filter" placeholder. In new-filter mode
    ''' keystrokes are ignored here.
    ''' </summary>
    Private Sub CBO_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If Not boolNew Then
            Dim key As String = e.Key.ToString

            If Len(sender.text) > 0 Then
                EnabledButtons(True)
            Else
                Me.lstFilter.Clear()
                Me.SP_Filter.Children.Clear()
                EnabledButtons(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps one "add row" button, always last in SP_Filter. AddRow appends each new row after the
    ''' existing button, so the old button is removed first and a new one is added at the end.
    ''' </summary>
    Private Sub AddCreateNewRow()
        For intSlot As Integer = 0 To Me.lstAddButtons.Count - 1
            Me.SP_Filter.Children.Remove(Me.lstAddButtons(intSlot))
        Next
        Me.lstAddButtons.Clear()

        Dim tblockIcon As New TextBlock
        Dim tblockText As New TextBlock

        tblockIcon.Foreground = clsThemeManager.Default_SlateGray
        tblockIcon.VerticalAlignment = VerticalAlignment.Center

        tblockText.Text = ""
        ' Two runs let the plus sign (size 18) and the label (size 13) be styled apart. Of the two
        ' FontWeight assignments on the label, the later SemiBold is the one that stays.
        tblockText.Inlines.Add(New Run("+"))
        tblockText.Inlines.Add(New Run(" Zeile hinzufügen"))
        tblockText.Inlines.FirstInline.FontSize = 18
        tblockText.Inlines.LastInline.FontSize = 13
        tblockText.Inlines.LastInline.FontWeight = FontWeights.Black
        tblockText.Inlines.LastInline.FontWeight = FontWeights.SemiBold

        Dim btn As New Button

        btn.Foreground = clsThemeManager.Default_SlateGray
        btn.Content = tblockText
        btn.FontSize = 13
        btn.Margin = New Thickness(2.5, 0, 0, 0)
        btn.HorizontalAlignment = HorizontalAlignment.Left
        ' FindResource throws if the style key is missing from the application resources, so the
        ' MahApps style must be merged there.
        btn.Style = Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header")
        AddHandler btn.Click, AddressOf BtnAddNewFilterRow_Click

        Me.SP_Filter.Children.Add(btn)
        Me.lstAddButtons.Add(btn)
    End Sub
    ''' <summary>
    ''' Switches between the "no filter found" placeholder and the editor panels, and enables save
    ''' and apply to match. In both cases apply is made visible and back hidden, which is the
    ''' filter-tab layout; btnForNextVisitDate_Click sets the reverse.
    ''' </summary>
    Private Sub EnabledButtons(Enabled As Boolean)
        If Enabled Then
            Me.brdNoFilterFound.Visibility = Visibility.Collapsed
            Me.brd_Oben.Visibility = Visibility.Visible
            Me.brd_Unten.Visibility = Visibility.Visible
            Me.SP_UndOder.Visibility = Visibility.Visible
        Else
            Me.brdNoFilterFound.Visibility = Visibility.Visible
            Me.brd_Oben.Visibility = Visibility.Collapsed
            Me.brd_Unten.Visibility = Visibility.Collapsed
            Me.SP_UndOder.Visibility = Visibility.Collapsed
        End If
        btnsave.isEnabled = Enabled
        btnApplyFilter.isEnabled = Enabled
        Me.btnApplyFilter.visibility = Visibility.Visible
        Me.btnBack.visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Clears the selector and releases the lock screen for this module and the current navigation
    ''' source. btnApplyFilter_Click calls it after handing a filter to the Flexi view.
    ''' </summary>
    Private Sub Abort()
        cboFilterauswahl.SelectedIndex = -1
        cboFilterauswahl.Text = ""
        Call SwitchLockScreen(strModul, NavigationService.Source.ToString, False)
    End Sub
#End Region

#Region "****** Filterzeilen Aktionen *****"
    Private Sub BtnAddNewFilterRow_Click(sender As Object, e As RoutedEventArgs)
        AddRow("")
    End Sub
    ''' <summary>
    ''' The UND and ODER buttons share one parent panel, at positions 0 and 1. The clicked one turns
    ''' blue and the other gray, and the choice is stored as "AND" or "OR". Any other button text
    ''' changes no colors and no value.
    ''' </summary>
    Private Sub BtnAndOr_Click(sender As Object, e As RoutedEventArgs)
        Dim sp As StackPanel = sender.parent
        Dim strAndOrButtonText As String = DirectCast(sender.content, TextBlock).Text

        If strAndOrButtonText = "UND" Then
            DirectCast(DirectCast(sp.Children(0), Button).content, TextBlock).Foreground = clsThemeManager.Default_Blue
            DirectCast(DirectCast(sp.Children(1), Button).content, TextBlock).Foreground = Me.FindResource("Default_Gray")
            strAndOr = "AND"
        ElseIf strAndOrButtonText = "ODER" Then
            DirectCast(DirectCast(sp.Children(1), Button).content, TextBlock).Foreground = clsThemeManager.Default_Blue
            DirectCast(DirectCast(sp.Children(0), Button).content, TextBlock).Foreground = Me.FindResource("Default_Gray")
            strAndOr = "OR"
        End If
        boolCheckChange = True
    End Sub
    ''' <summary>
    ''' Builds one filter row and registers its controls in lstFilter. An empty strParameter gives a
    ''' blank row. Otherwise it is a stored FilterDetail split on "|" into column name, caption,
    ''' condition, value 1, value 2, sort, active flag and and/or. Example:
    ''' "Col|Caption|zwischen|1|9|asc|True|And" selects Caption, then zwischen, which shows the
    ''' second value, fills in 1 and 9, marks ascending and leaves the row fully opaque.
    ''' </summary>
    Private Sub AddRow(strParameter As String)
        Dim sp As New StackPanel
        Dim dicSortation As New Dictionary(Of ComboBox, ComboBox)
        Dim strWhere As String = ""
        sp.Orientation = Orientation.Horizontal
        sp.Margin = New Thickness(0, 5, 0, 5)

        Dim spSuchfeld As New StackPanel
        Dim tblockSuchfeld As New TextBlock
        Dim ucCboSuchfeld As New UC_Combobox
        spSuchfeld.Orientation = Orientation.Vertical
        spSuchfeld.Margin = New Thickness(5)
        spSuchfeld.Width = 170

        tblockSuchfeld.Text = "* Suchfeld"
        tblockSuchfeld.Foreground = Me.FindResource("TextBox_Header")
        tblockSuchfeld.VerticalAlignment = VerticalAlignment.Center
        tblockSuchfeld.FontWeight = FontWeights.SemiBold
        tblockSuchfeld.FontSize = 11
        tblockSuchfeld.Margin = New Thickness(2.5, 0, 0, 2)

        ' This value is matched against the Visible column in the query below. It is 1 normally
        ' and -1 for "Kataster-" modules, so those modules list a different set of columns.
        Dim intVisible As Long = 1
        If Left(strActModul, 9) = "Kataster-" Then
            intVisible = intVisible * -1
        End If

        ' Candidate search fields come from the local SQLite tables. The Flexi module filters by
        ' module name; other modules filter by lngActSourceID. Rows are grouped to drop duplicates
        ' and ordered by OrderPosition.
        strSQL = "SELECT tblFlexiColumns.ColumnCaption, tblFlexiColumns.ColumnName, tblFlexiColumns.ColumnType
        FROM tblFlexiColumns INNER JOIN tblFlexiSource ON tblFlexiColumns.FlexiSourceID = tblFlexiSource.FlexiSourceID"
        If strActModul = "Flexi" Then
            strWhere = "WHERE (((tblFlexiColumns.Visible)=" & intVisible & ") AND ((tblFlexiSource.Modul)='" & strActFlexiModul & "'))"
        Else
            strWhere = "WHERE (((tblFlexiColumns.Visible)=" & intVisible & ") AND ((tblFlexiSource.FlexiSourceID)=" & lngActSourceID & "))"
        End If
        strSQL &= " " & strWhere & " GROUP BY tblFlexiColumns.ColumnCaption, tblFlexiColumns.ColumnName, tblFlexiColumns.ColumnType ORDER BY tblFlexiColumns.OrderPosition"

        Dim dtFields As DataTable
        Using sqlconLocal As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using sqlcmd As New SQLiteCommand(strSQL, sqlconLocal)
                Using reader As SQLiteDataReader = sqlcmd.ExecuteReader
                    dtFields = New DataTable()
                    dtFields.Load(reader)
                End Using
            End Using
        End Using
        ' The field list shows ColumnCaption but exposes ColumnType as SelectedValue.
        ' CBOSuchfeld_SelectionChanged uses that type to decide which conditions to offer.
        ucCboSuchfeld.content.children(0).ItemsSource = dtFields.DefaultView
        ucCboSuchfeld.content.children(0).Tag = "ColumnCaption|Text"
        ucCboSuchfeld.content.children(0).Name = "Filtergenerator"
        ucCboSuchfeld.content.children(0).DisplayMemberPath = "ColumnCaption"
        ucCboSuchfeld.content.children(0).SelectedValuePath = "ColumnType"
        Dim cboSuchfeld As ComboBox = ucCboSuchfeld.content.children(0)
        AddHandler cboSuchfeld.SelectionChanged, AddressOf CBOSuchfeld_SelectionChanged

        spSuchfeld.Children.Add(tblockSuchfeld)
        spSuchfeld.Children.Add(ucCboSuchfeld)

        Dim stack2 As New StackPanel
        Dim tblockBedingung As New TextBlock
        Dim ucCboBedingung As New UC_Combobox
        stack2.Orientation = Orientation.Vertical
        stack2.Margin = New Thickness(5)
        stack2.Width = 105

        tblockBedingung.Text = "* Bedingung"
        tblockBedingung.Foreground = Me.FindResource("TextBox_Header")
        tblockBedingung.VerticalAlignment = VerticalAlignment.Center
        tblockBedingung.FontWeight = FontWeights.SemiBold
        tblockBedingung.FontSize = 11
        tblockBedingung.Margin = New Thickness(2.5, 0, 0, 2)

        stack2.Children.Add(tblockBedingung)
        stack2.Children.Add(ucCboBedingung)

        ucCboBedingung.content.children(0).Tag = ""
        ucCboBedingung.content.children(0).DisplayMemberPath = ""
        ucCboBedingung.content.children(0).SelectedValuePath = ""

        ' Controls are linked through Tag. The field user control points to its condition
        ' ComboBox, the condition user control to the second value panel, and the field ComboBox
        ' to the whole row. The selection handlers find each other through these links and fixed
        ' parent chains, so moving a control into another container breaks them.
        ucCboSuchfeld.Tag = ucCboBedingung.content.children(0)
        Dim cboBedingung As ComboBox = DirectCast(ucCboBedingung.content.children(0), ComboBox)
        AddHandler cboBedingung.SelectionChanged, AddressOf CBOBedingung_SelectionChanged

        Dim stack3 As New StackPanel
        Dim tblockWert1 As New TextBlock
        Dim ucTextboxWert1 As New UC_TextboxText
        stack3.Orientation = Orientation.Vertical
        stack3.Margin = New Thickness(5)
        stack3.Width = 170

        tblockWert1.Text = "Wert"
        tblockWert1.Foreground = Me.FindResource("TextBox_Header")
        tblockWert1.VerticalAlignment = VerticalAlignment.Center
        tblockWert1.FontWeight = FontWeights.SemiBold
        tblockWert1.FontSize = 11
        tblockWert1.Margin = New Thickness(2.5, 0, 0, 2)

        Dim tbWert1 As TextBox = ucTextboxWert1.content.children(0)
        AddHandler tbWert1.TextChanged, AddressOf Wert_TextChanged
        stack3.Children.Add(tblockWert1)
        stack3.Children.Add(ucTextboxWert1)
        AddHandler tbWert1.TextChanged, AddressOf Wert_TextChanged

        Dim stack4 As New StackPanel
        Dim tblockWert2 As New TextBlock
        Dim ucTextboxWert2 As New UC_TextboxText
        stack4.Orientation = Orientation.Vertical
        stack4.Margin = New Thickness(5)
        ' The second value panel starts collapsed. CBOBedingung_SelectionChanged shows it only for
        ' "zwischen".
        stack4.Visibility = Windows.Visibility.Collapsed
        stack4.Width = 170

        tblockWert2.Text = "Wert"
        tblockWert2.Foreground = Me.FindResource("TextBox_Header")
        tblockWert2.VerticalAlignment = VerticalAlignment.Center
        tblockWert2.FontWeight = FontWeights.SemiBold
        tblockWert2.FontSize = 11
        tblockWert2.Margin = New Thickness(2.5, 0, 0, 2)

        stack4.Children.Add(tblockWert2)
        stack4.Children.Add(ucTextboxWert2)
        Dim tbWert2 As TextBox = ucTextboxWert2.content.children(0)
        AddHandler tbWert2.TextChanged, AddressOf Wert_TextChanged
        ucCboBedingung.Tag = stack4


        ' A yes/no switch replaces the first value box when the field turns out to be a checkbox
        ' field. Its Tag is the first value TextBox, and CheckChanged writes "Ja" or "Nein" into
        ' it, so the value is stored as text. The negative left margin shifts the switch back into
        ' the space of the value column.
        Dim btn As New ToggleSwitch
        btn.Margin = New Thickness(-173, 15, 0, 0)
        btn.Foreground = clsThemeManager.Default_SlateGray
        btn.Visibility = Windows.Visibility.Collapsed
        btn.Tag = tbWert1
        btn.OffContent = "Aus"
        btn.OnContent = "An"
        AddHandler btn.Toggled, AddressOf CheckChanged

        ' Each sort button carries its direction in Tag ("asc" or "desc"). A direction counts as
        ' chosen when its glyph's foreground is Default_Blue. SetSort sets that color, and
        ' BtnSave_Click reads it.
        Dim btnAsc As New Button
        btnAsc.Height = 28
        btnAsc.Width = 30
        btnAsc.Tag = "asc"
        btnAsc.Background = clsThemeManager.Default_WhiteSmoke
        btnAsc.VerticalAlignment = VerticalAlignment.Bottom
        btnAsc.Margin = New Thickness(0, 0, 2.5, 0)

        Dim tblockAsc As New TextBlock
        tblockAsc.Text = "5"
        tblockAsc.FontFamily = New FontFamily("Webdings")
        tblockAsc.TextAlignment = TextAlignment.Center
        tblockAsc.FontSize = 13
        tblockAsc.Foreground = Me.FindResource("Default_Gray")

        btnAsc.Content = tblockAsc
        AddHandler btnAsc.Click, AddressOf SetSort

        Dim btnDesc As New Button
        btnDesc.Height = 28
        btnDesc.Width = 30
        btnDesc.Tag = "desc"
        btnDesc.Background = clsThemeManager.Default_WhiteSmoke
        btnDesc.VerticalAlignment = VerticalAlignment.Bottom
        btnDesc.Margin = New Thickness(2.5, 0, 0, 0)

        Dim tblockDesc As New TextBlock
        tblockDesc.Text = "6"
        tblockDesc.FontFamily = New FontFamily("Webdings")
        tblockDesc.TextAlignment = TextAlignment.Center
        tblockDesc.FontSize = 13
        tblockDesc.Foreground = Me.FindResource("Default_Gray")

        btnDesc.Content = tblockDesc
        AddHandler btnDesc.Click, AddressOf SetSort

        Dim sp6 As New StackPanel
        sp6.Orientation = Orientation.Vertical
        sp6.Margin = New Thickness(5, 2.5, 5, 0)

        Dim sp7 As New StackPanel
        sp7.Orientation = Orientation.Horizontal
        sp7.Margin = New Thickness(0, 2.5, 0, 0)

        Dim tblockSortation As New TextBlock
        tblockSortation.Text = "Sortierung"
        tblockSortation.Foreground = Me.FindResource("TextBox_Header")
        tblockSortation.VerticalAlignment = VerticalAlignment.Center
        tblockSortation.FontWeight = FontWeights.SemiBold
        tblockSortation.FontSize = 11
        tblockSortation.Margin = New Thickness(2.5, 0, 0, 2)

        sp6.Children.Add(tblockSortation)

        sp7.Children.Add(btnAsc)
        sp7.Children.Add(btnDesc)

        sp6.Children.Add(sp7)
        ' Switches the row between active (opacity 1) and inactive (opacity 0.6) through
        ' EnabledRow. Inactive rows are still stored, but they are left out of the compiled
        ' filter.
        Dim btnHide As New Button
        btnHide.Height = Me.FindResource("Sizes_TextMinHeight")
        btnHide.Width = 16
        btnHide.VerticalAlignment = VerticalAlignment.Stretch
        btnHide.Margin = New Thickness(5, 0, 5, 0)
        btnHide.Style = Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header")
        btnHide.ToolTip = "Zeile deaktivieren"
        Dim spHide As New StackPanel
        spHide.Orientation = Orientation.Horizontal
        spHide.HorizontalAlignment = HorizontalAlignment.Center
        spHide.VerticalAlignment = VerticalAlignment.Center
        Dim imgHide As New Image
        imgHide.Height = 16
        imgHide.Width = 16
        imgHide.Stretch = Stretch.Uniform
        ' In a stored row, part 6 holds the active flag as "True" or "False", converted to Boolean
        ' here, which picks the blue or gray show icon. New rows start active.
        If Len(strParameter) > 0 Then
            If Split(strParameter, "|")(6) Then
                imgHide.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/show_blue_16px.png"))
            Else
                imgHide.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/show_gray_16px.png"))
            End If
        Else
            imgHide.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/show_blue_16px.png"))
        End If


        spHide.Children.Add(imgHide)
        btnHide.Content = spHide
        AddHandler btnHide.Click, AddressOf EnabledRow

        ' Delete only collapses the row after confirmation. BtnSave_Click skips collapsed rows, so
        ' the row leaves the database on the next save.
        Dim btnDelete As New Button
        btnDelete.Height = Me.FindResource("Sizes_TextMinHeight")
        btnDelete.Width = 16
        btnDelete.VerticalAlignment = VerticalAlignment.Stretch
        btnDelete.Margin = New Thickness(2.5, 0, 0, 0)
        btnDelete.Style = Application.Current.FindResource("MahApps.Styles.Button.Calendar.Header")
        btnDelete.ToolTip = "Zeile löschen"
        Dim spDelete As New StackPanel
        spDelete.Orientation = Orientation.Horizontal
        spDelete.HorizontalAlignment = HorizontalAlignment.Center
        spDelete.VerticalAlignment = VerticalAlignment.Stretch
        Dim imgAdd As New Image
        imgAdd.Height = 16
        imgAdd.Width = 16
        imgAdd.Stretch = Stretch.Uniform
        imgAdd.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/delete2_16px.png"))
        spDelete.Children.Add(imgAdd)
        btnDelete.Content = spDelete
        AddHandler btnDelete.Click, AddressOf DeleteRow

        Dim sp8j As New StackPanel
        sp8j.Orientation = Orientation.Vertical
        sp8j.Margin = New Thickness(5, 2.5, 5, 5)

        Dim sp9j As New StackPanel
        sp9j.Orientation = Orientation.Horizontal
        sp9j.Margin = New Thickness(0, 2.5, 0, 0)

        Dim tblockSpacer As New TextBlock
        tblockSpacer.Text = ""
        tblockSpacer.Foreground = Me.FindResource("TextBox_Header")
        tblockSpacer.VerticalAlignment = VerticalAlignment.Center
        tblockSpacer.FontWeight = FontWeights.SemiBold
        tblockSpacer.FontSize = 11
        tblockSpacer.Margin = New Thickness(2.5, 0, 0, 2)

        sp8j.Children.Add(tblockSpacer)

        sp9j.Children.Add(btnHide)
        sp9j.Children.Add(btnDelete)

        sp8j.Children.Add(sp9j)

        ' Only rows added after the first one get a Tag. DeleteRow treats a missing Tag as the
        ' first row and refuses to remove it.
        If Me.lstFilter.Count > 0 Then sp.Tag = "ANDOR=True"
        sp.Children.Add(spSuchfeld)
        sp.Children.Add(stack2)
        sp.Children.Add(stack3)
        sp.Children.Add(stack4)
        sp.Children.Add(btn)
        sp.Children.Add(sp6)
        sp.Children.Add(sp8j)

        cboSuchfeld.Tag = sp
        Me.SP_Filter.Children.Add(sp)

        ' The order of these adds fixes positions 0 to 5, which BtnSave_Click and NewFilter read.
        Dim cbo As List(Of Object)
        cbo = New List(Of Object)()
        cbo.Add(ucCboSuchfeld.content.children(0))
        cbo.Add(ucCboBedingung.content.children(0))
        cbo.Add(ucTextboxWert1.content.children(0))
        cbo.Add(ucTextboxWert2.content.children(0))
        cbo.Add(btnAsc)
        cbo.Add(btnDesc)

        Me.lstFilter.Add(cbo)

        ' The field is selected first because its SelectionChanged handler fills the condition
        ' list. Only after that can the stored condition be found among the items.
        If Len(strParameter) > 0 Then
            For j As Integer = 0 To cboSuchfeld.Items.Count - 1
                If cboSuchfeld.Items(j).row.itemarray(0) = Split(strParameter, "|")(1) Then
                    cboSuchfeld.SelectedIndex = j
                    Exit For
                End If
            Next
            For i As Integer = 0 To cboBedingung.Items.Count - 1
                If cboBedingung.Items(i) = Split(strParameter, "|")(2) Then
                    cboBedingung.Selectedindex = i
                    Exit For
                End If
            Next

            ' These assignments raise Wert_TextChanged, and the selections above raise their own
            ' handlers, so loading a stored row leaves boolCheckChange True. btnApplyFilter_Click
            ' therefore saves again before applying.
            tbWert1.Text = Split(strParameter, "|")(3)
            tbWert2.Text = Split(strParameter, "|")(4)
            ' A stored "Ja" or "Nein" sets the switch to match. Any other value leaves the switch
            ' as it is.
            If tbWert1.Text = "Ja" Then btn.IsOn = True Else If tbWert1.Text = "Nein" Then btn.IsOn = False
            ' SetSort is called as if the button had been clicked. Both glyphs are gray at this
            ' point, so the stored direction turns blue.
            If Split(strParameter, "|")(5) = "asc" Then
                Call Me.SetSort(btnAsc, Nothing)
            ElseIf Split(strParameter, "|")(5) = "desc" Then
                Call Me.SetSort(btnDesc, Nothing)
            End If


            ' Inactive rows are shown at 0.6 opacity. EnabledRow checks for exactly this value,
            ' and BtnSave_Click treats anything below 1 as inactive.
            If Split(strParameter, "|")(6) Then
                sp.Opacity = 1
            Else
                sp.Opacity = 0.6
            End If
            ' And/or is one setting for the whole filter, held in RB_AND and RB_OR. Every stored
            ' row carries it, so the last loaded row decides. An empty part falls back to AND.
            If Len(Split(strParameter, "|")(7)) > 0 Then
                Select Case Split(strParameter, "|")(7).ToLower
                    Case "and"
                        RB_AND.IsChecked = True
                    Case "or"
                        RB_OR.IsChecked = True
                End Select
            Else
                RB_AND.IsChecked = True
            End If
        End If
        ' The sort controls are built and registered in lstFilter, but hidden in the row.
        sp7.Visibility = Visibility.Collapsed
        sp6.Visibility = Visibility.Collapsed
        AddCreateNewRow()
    End Sub
    ''' <summary>
    ''' Writes the switch state into the first value TextBox held in the switch's Tag, so checkbox
    ''' fields are saved as "Ja" or "Nein".
    ''' </summary>
    Private Sub CheckChanged(sender As Object, e As RoutedEventArgs)
        Select Case sender.ison
            Case True
                sender.tag.Text = "Ja"
            Case False
                sender.tag.text = "Nein"
        End Select
    End Sub
    ''' <summary>
    ''' The path from the delete button goes through its two panels up to the row StackPanel. Only
    ''' that panel's Tag tells the first row from later rows.
    ''' </summary>
    Private Async Sub DeleteRow(sender As Object, e As RoutedEventArgs)
        If IsNothing(DirectCast(sender.parent.parent.parent, StackPanel).Tag) Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Die erste zeile kann nicht gelöscht werden", "Ok", "", "", "", 0)
        Else
            If Await ShowMessageBox(CurrentWindow, "Entfernen", "Möchten Sie die Filterzeile wirklich entfernen?", "Ja", "Nein", "", "", 0) Then
                DirectCast(sender.parent.parent.parent, StackPanel).Visibility = Visibility.Collapsed
                boolCheckChange = True
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Loads the chosen filter. It clears the editor and looks up the header ID by name within the
    ''' module and client, adding the current user outside admin mode. It then rebuilds one row per
    ''' stored detail string. A filter with no detail rows starts a blank filter instead.
    ''' </summary>
    Private Sub CBOFilterauswahl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' The selected ID is remembered for the next time the page is shown, but only for indices
        ' above 0. A cleared selection (-1) stops the method here.
        If cboFilterauswahl.Selectedindex > 0 Then
            strLastFilterGeneratorID = cboFilterauswahl.Items(cboFilterauswahl.Selectedindex).row.itemarray(0)
        End If
        If cboFilterauswahl.Selectedindex < 0 Then
            Exit Sub
        End If
        boolNew = False
        lstFilter.Clear()
        SP_Filter.Children.Clear()
        EnabledButtons(True)
        Dim strFilter As String
        Dim strFilterID As String = "SELECT FlexiFilterID FROM dbo.tblFlexiFilter"
        ' Single quotes in the name are doubled so it fits inside the SQL string literal.
        Dim strSelectedName As String = Replace(cboFilterauswahl.SelectedItem.row(0) & "", "'", "''")
        If strActModul = "Flexi" Then
            If boolAdminMode Then
                strFilterID &= " WHERE Filtername='" & strSelectedName & "' AND Modul='" & strActFlexiModul & "' AND ClientID=" & lngActClientID & ""
            Else
                strFilterID &= " WHERE Filtername='" & strSelectedName & "' AND Modul='" & strActFlexiModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID & ""
            End If
        Else
            If boolAdminMode Then
                strFilterID &= " WHERE Filtername='" & strSelectedName & "' AND Modul='" & strActModul & "' AND ClientID=" & lngActClientID & ""
            Else
                strFilterID &= " WHERE Filtername='" & strSelectedName & "' AND Modul='" & strActModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID & ""
            End If
        End If

        Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' The ID found here is kept in intSelectedFilterID. Later saves and deletes act on
            ' that ID, even if the name in the selector is changed.
            intSelectedFilterID = SQL.GetSingleIntFromSQL(strFilterID, sqlconMain, 0)
            strSQL = "SELECT FilterDetail FROM dbo.tblFlexiFilterDetails WHERE FlexiFilterID = " & intSelectedFilterID & ""
            Using sqlcmd As New SqlClient.SqlCommand(strSQL, sqlconMain)
                Using reader As SqlClient.SqlDataReader = sqlcmd.ExecuteReader
                    If reader.HasRows Then
                        While reader.Read
                            ' Null detail values are skipped instead of being turned into blank
                            ' rows.
                            strFilter = Nz(reader.GetValue(0), Nothing)
                            If Not IsNothing(strFilter) Then AddRow(strFilter)
                        End While
                    Else
                        NewFilter()
                    End If


                End Using
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Keeps at most one sort direction blue within the clicked button's panel. Clicking a
    ''' direction that is already blue turns it gray, which clears the sort. Clicking the other
    ''' direction turns it blue and grays the first one. Example: with asc blue, clicking desc makes
    ''' desc blue and asc gray. The red border marks the last clicked button.
    ''' </summary>
    Private Sub SetSort(sender As Object, e As RoutedEventArgs)
        Dim btn As Button = sender
        Dim sp As StackPanel = sender.parent

        btn.BorderBrush = clsThemeManager.Default_Red
        For Each btns As Object In sp.Children
            If btns.tag = "asc" Then
                If btns.tag = sender.tag Then
                    ' Both sort buttons get a WhiteSmoke background in AddRow, so for them the
                    ' color is toggled on each click.
                    If Not IsNothing(btns.background) Then
                        If btns.content.foreground.ToString = clsThemeManager.Default_Blue.ToString Then
                            btns.content.foreground = Me.FindResource("Default_Gray")
                        Else
                            btns.content.foreground = clsThemeManager.Default_Blue
                        End If
                    Else
                        btns.content.foreground = clsThemeManager.Default_Blue
                    End If
                Else
                    btns.content.foreground = Me.FindResource("Default_Gray")
                End If
            ElseIf btns.tag = "desc" Then
                If btns.tag = sender.tag Then
                    If Not IsNothing(btns.background) Then
                        If btns.content.foreground.ToString = clsThemeManager.Default_Blue.ToString Then
                            btns.content.foreground = Me.FindResource("Default_Gray")
                        Else
                            btns.content.foreground = clsThemeManager.Default_Blue
                        End If
                    Else
                        btns.content.foreground = clsThemeManager.Default_Blue
                    End If
                Else
                    btns.content.foreground = Me.FindResource("Default_Gray")
                End If
            End If
        Next
        boolCheckChange = True
    End Sub
    ''' <summary>
    ''' Flips the row's opacity between 1 and 0.6 and swaps the icon to match. The row is found
    ''' three parents up from the button: inner panel, outer panel, row.
    ''' </summary>
    Private Sub EnabledRow(sender As Object, e As RoutedEventArgs)
        Dim s As StackPanel = sender.parent.parent.parent
        Dim btn As Image = sender.content.children.item(0)
        If s.Opacity = 0.6 Then
            s.opacity = 1
            btn.source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/show_blue_16px.png"))
            btn.tooltip = "Zeile deaktivieren"
        Else
            s.opacity = 0.6
            btn.source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/show_gray_16px.png"))
            btn.tooltip = "Zeile aktivieren"
        End If
        boolCheckChange = True
    End Sub
    ''' <summary>
    ''' Shows the second value panel only for "zwischen". The panel is reached through the Tag that
    ''' AddRow set on the condition user control.
    ''' </summary>
    Private Sub CBOBedingung_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim _sender As ComboBox = sender
        Dim sp As StackPanel = sender.parent.parent.tag
        If _sender.selectedvalue = "zwischen" Then
            sp.Visibility = Windows.Visibility.Visible
        Else
            sp.Visibility = Windows.Visibility.Collapsed
        End If
        boolCheckChange = True
    End Sub


    ''' <summary>
    ''' Rebuilds the condition list for the chosen field. The base type comes from the ColumnType
    ''' SelectedValue. If the column name is "ID" plus a number, that number is looked up in
    ''' tblObjectServerKontrollField. When that field name starts with "chk", the type becomes
    ''' Ja/Nein and the yes/no switch replaces the value box.
    ''' </summary>
    Private Sub CBOSuchfeld_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim _sender As ComboBox = sender
        Dim e1 As Object = sender.parent.parent
        Dim fieldtype As String = _sender.selectedvalue
        Dim cbo As ComboBox = e1.tag
        Dim sp As StackPanel = sender.tag

        ' Clearing items or resetting the selection raises this handler with index -1, and nothing
        ' is rebuilt then.
        If _sender.selectedindex = -1 Then Exit Sub

        ' Old conditions are removed first, which also drops the condition selection. A stored
        ' condition can therefore only be restored after the field is chosen.
        If Not IsNothing(cbo) Then cbo.items.clear()
        Dim ts As ToggleSwitch = sp.children(4)
        Dim us As UC_TextboxText = DirectCast(sp.children(2), StackPanel).children(1)
        ts.visibility = Windows.Visibility.Collapsed
        us.visibility = Windows.Visibility.Visible

        Dim strFeld As String = _sender.items(_sender.selectedindex).row.itemarray(0)
        Dim lngSuchfeldID As Long
        Dim strSQL As String = "SELECT tblFlexiColumns.ColumnName
        FROM tblFlexiColumns
        WHERE (((tblFlexiColumns.ColumnCaption)='" & Replace(strFeld, "'", "''") & "') AND ((tblFlexiColumns.FlexiSourceID)=" & lngActSourceID & "))"
        Using localCon As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using localCmd As New SQLiteCommand(strSQL, localCon)
                Using localReader As SQLiteDataReader = localCmd.ExecuteReader
                    While localReader.Read
                        ' Example: ColumnName "ID42" becomes "42", which is numeric, so control
                        ' field 42 of the current client is checked on the server. A name with
                        ' other letters stays non-numeric and skips the server query.
                        If IsNumeric(Replace(localReader.GetValue(0), "ID", "")) Then
                            lngSuchfeldID = Replace(localReader.GetValue(0), "ID", "")
                            Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                                strSQL = "SELECT tblObjectServerKontrollField.FieldName
                            FROM tblObjectServerKontrollField
                            WHERE (((tblObjectServerKontrollField.ObjectKontrollFieldID)=" & lngSuchfeldID & ") AND ((tblObjectServerKontrollField.ClientID)=" & lngActClientID & "))"
                                Using sqlcmd As New SqlCommand(strSQL, sqlconMain)
                                    Using sqlreader As SqlDataReader = sqlcmd.ExecuteReader
                                        While sqlreader.Read
                                            ' Only the first three characters are compared,
                                            ' case-insensitively, so "chkDone" and "CHK_x" both
                                            ' count as checkbox fields.
                                            Dim val As String = Left(sqlreader.GetValue(0), 3).ToLower
                                            Select Case val
                                                Case "chk"
                                                    fieldtype = "Ja/Nein"
                                                    us.Visibility = Windows.Visibility.Collapsed
                                                    ts.IsOn = False
                                                    ts.visibility = Windows.Visibility.Visible
                                            End Select
                                        End While
                                    End Using
                                End Using
                            End Using
                        End If
                    End While
                End Using
            End Using
        End Using
        ' The condition texts are matched word for word by the operator mapping in BtnSave_Click
        ' and by AddRow when a row is restored, so any spelling change must be made in all of
        ' these places. A type not listed here leaves the list empty.
        Select Case fieldtype
            Case "Text"
                cbo.Items.Add("enthält")
                cbo.Items.Add("enthält nicht")
                cbo.Items.Add("gleich")
                cbo.Items.Add("ungleich")
                cbo.Items.Add("leer")
                cbo.Items.Add("nicht leer")
            Case "Zahl"
                cbo.Items.Add("gleich")
                cbo.Items.Add("ungleich")
                cbo.Items.Add("kleiner oder gleich")
                cbo.Items.Add("größer oder gleich")
                cbo.Items.Add("kleiner als")
                cbo.Items.Add("größer als")
                cbo.Items.Add("zwischen")
                cbo.Items.Add("leer")
                cbo.Items.Add("nicht leer")
            Case "Datum"
                cbo.Items.Add("enthält")
                cbo.Items.Add("enthält nicht")
                cbo.Items.Add("gleich")
                cbo.Items.Add("ungleich")
                cbo.Items.Add("kleiner oder gleich")
                cbo.Items.Add("größer oder gleich")
                cbo.Items.Add("kleiner als")
                cbo.Items.Add("größer als")
                cbo.Items.Add("zwischen")
                cbo.Items.Add("leer")
                cbo.Items.Add("nicht leer")
            Case "Ja/Nein"
                cbo.Items.Add("ist gleich")
                cbo.Items.Add("ungleich")
                cbo.Items.Add("leer")
                cbo.Items.Add("nicht leer")
        End Select
        boolCheckChange = True
    End Sub

#Region "****** Speichern *****"
    ''' <summary>
    ''' Saves the next-visit settings when tab 1 is open, and otherwise the filter. For a filter, it
    ''' finds or creates the header row, replaces all detail rows, and rebuilds the compiled filter
    ''' text and the sort string from the rows on screen.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Dim lstVerison As New List(Of Object)
        Dim strFilterName As String = cboFilterauswahl.text
        Dim strFilterString As String = ""
        ' Local flag that hides the field of the same name. In the row loop it holds each row's
        ' active state.
        Dim boolCheck As Boolean

        Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Next-visit tab: slot 0 is written as the default row (Sort -1, no filter) through an
            ' update-or-insert. Every filter-bound row of this object is then deleted and written
            ' again from slots 1 to 6.
            If Me.TabControl_Filter.selectedIndex = 1 Then
                Dim lngObjectKatasterID As Long = DicMainPages.Item(lngActDBObjectID).ActObjectKatasterID
                Dim strSQL As String = ""
                Try
                    Dim strDays0 As String = CStr(tb_days_0.content.children(0).text)
                    ' An empty default day count is stored as "0".
                    If String.IsNullOrEmpty(strDays0) Then strDays0 = "0"
                    strSQL = "IF EXISTS (SELECT *"
                    strSQL &= " FROM dbo.tblObjectNextVisitOffsetDays"
                    strSQL &= " WHERE ObjectKatasterID=@ObjectKatasterID AND ObjectFilterID IS NULL)"
                    strSQL &= " UPDATE dbo.tblObjectNextVisitOffsetDays"
                    strSQL &= "  SET NextVisitOffsetDays=@NextVisitOffsetDays"
                    strSQL &= " WHERE ObjectKatasterID=@ObjectKatasterID AND ObjectFilterID IS NULL;"
                    strSQL &= " ELSE"
                    strSQL &= " INSERT INTO dbo.tblObjectNextVisitOffsetDays(useStandardOnly, NextVisitOffsetDays, ObjectArtID, ObjectKatasterID, Sort, OffsetDaysIndex, ObjectFilterID, FilterString)"
                    strSQL &= " VALUES(0, @NextVisitOffsetDays, NULL, @ObjectKatasterID, -1, NULL, NULL, NULL);"
                    Using sqlcmdDefault As New SqlCommand(strSQL, sqlconMain)
                        sqlcmdDefault.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKatasterID)
                        sqlcmdDefault.Parameters.AddWithValue("@NextVisitOffsetDays", strDays0)
                        sqlcmdDefault.ExecuteNonQuery()
                    End Using

                    strSql = "DELETE FROM dbo.tblObjectNextVisitOffsetDays WHERE ObjectKatasterID = " & lngObjectKatasterID & " AND ObjectFilterID IS NOT null"
                    Call SQL.ExecuteSQLString(strSql, sqlconMain, 0, Nothing)
                    strSQL = "INSERT INTO dbo.tblObjectNextVisitOffsetDays(useStandardOnly, NextVisitOffsetDays, ObjectArtID, ObjectKatasterID, Sort, OffsetDaysIndex, ObjectFilterID, FilterString)"
                    strSQL &= " VALUES(0, @NextVisitOffsetDays, NULL, @ObjectKatasterID, @Sort, NULL, @ObjectFilterID, NULL);"
                    ' Slots lacking either a filter or a day count are not written again, so
                    ' clearing one removes it. Sort stores the slot index, which LoadNVDPage uses
                    ' to put the row back in the same slot.
                    For i As Int16 = 1 To Me.lstAllNVDFilters.Count - 1
                        If Not String.IsNullOrEmpty(Me.lstAllNVDFilters.Item(i).content.children(0).selectedValue) AndAlso Not String.IsNullOrEmpty(Me.lstAllNVDDays.Item(i).content.children(0).text) Then
                            Using sqlcmdDays As New SqlCommand(strSQL, sqlconMain)
                                sqlcmdDays.Parameters.AddWithValue("@NextVisitOffsetDays", CStr(Me.lstAllNVDDays.Item(i).content.children(0).text))
                                sqlcmdDays.Parameters.AddWithValue("@ObjectKatasterID", lngObjectKatasterID)
                                sqlcmdDays.Parameters.AddWithValue("@Sort", i)
                                sqlcmdDays.Parameters.AddWithValue("@ObjectFilterID", Me.lstAllNVDFilters.Item(i).content.children(0).selectedValue)
                                sqlcmdDays.ExecuteNonQuery()
                            End Using
                        End If

                    Next
                    Call LoadNVDPage()
                    ShowStatusInfo("Einstellungen gespeichert!", "Green", 1, False)
                Catch ex As Exception
                    MsgBox("Fehler beim Speichern.")
                End Try
                Exit Sub
            End If
            ' An empty name stops the save. During a copy this is expected: the rows stay on
            ' screen, and the user types a new name and saves again.
            If Len(strFilterName) = 0 Then
                If boolCopyFilter Then
                    MessageBox.Show("Geben Sie nun einen Filternamen ein und speichern Sie anschließend erneut!", "Filter kopieren", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    cboFilterauswahl.Focus()
                    MessageBox.Show("kein Filtername angegeben!", "Filtername fehlt", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                Exit Sub
            End If
            Dim boolFilterValid As Boolean
            For i As Integer = 0 To lstFilter.Count - 1
                boolFilterValid = IsNothing(lstFilter(i)(0).selectedvalue) Or IsNothing(lstFilter(i)(1).selectedvalue)
            Next
            boolFilterValid = True
            If boolFilterValid Then
                ' No selected entry means the name was typed. An existing header with that name in
                ' this module and client is reused, with the user added outside admin mode;
                ' otherwise the ID becomes 0.
                If cboFilterauswahl.SelectedIndex < 0 Then
                    Using sqlcmdID As New SqlCommand("SELECT FlexiFilterID FROM dbo.tblFlexiFilter WHERE Filtername=@Filtername AND Modul=@Modul AND ClientID=@ClientID" & If(boolAdminMode, "", " AND UserID=@UserID"), sqlconMain)
                        sqlcmdID.Parameters.AddWithValue("@Filtername", strFilterName)
                        sqlcmdID.Parameters.AddWithValue("@Modul", If(strActModul = "Flexi", strActFlexiModul, strActModul))
                        sqlcmdID.Parameters.AddWithValue("@ClientID", lngActClientID)
                        sqlcmdID.Parameters.AddWithValue("@UserID", lngActUserID)
                        intSelectedFilterID = CInt(If(sqlcmdID.ExecuteScalar(), 0))
                    End Using
                End If
                ' All details of the filter are deleted before the rows are written again, so the
                ' stored rows mirror the editor.
                SQL.ExecuteSQLString("DELETE FROM dbo.tblFlexiFilterDetails WHERE FlexiFilterID = " & intSelectedFilterID & "", sqlconMain, 0, Nothing)
                ' With no header yet, one is inserted with empty detail fields, and its new ID is
                ' read back through OUTPUT Inserted.
                If intSelectedFilterID <= 0 Then
                    strSQL = "INSERT INTO dbo.tblFlexiFilter(FilterDetails, FilterComplete, ClientID, Enabled, Modul, Filtername, UserID, SortString)"
                    strSQL &= " OUTPUT Inserted.FlexiFilterID"
                    strSQL &= " VALUES(N'', N'', " & lngActClientID & ", " & If(boolCheck, 1, 0) & ", N'"
                    strSQL &= If(strActModul = "Flexi", strActFlexiModul, strActModul) & "', N'" & Replace(strFilterName, "'", "''") & "', " & lngActUserID & ", N'') "
                    intSelectedFilterID = SQL.GetSingleIntFromSQL(strSQL, sqlconMain, 0)
                End If

                For i As Integer = 0 To lstFilter.Count - 1
                    boolCheck = True
                    ' The row panel sits four parents above the field ComboBox: content panel,
                    ' user control, field panel, row.
                    Dim s As StackPanel = lstFilter(i)(0).parent.parent.parent.parent
                    If s.Opacity < 1 Then
                        boolCheck = False
                    End If
                    ' Rows removed with DeleteRow are collapsed, and they are skipped here.
                    If s.Visibility <> Visibility.Collapsed Then
                        Dim strSucheAuswahl As String = lstFilter(i)(0).text
                        Dim strFeldname As String = ""
                        Dim strSuchfeldType As String = lstFilter(i)(0).selectedvalue
                        Dim strSuchbedingung As String = lstFilter(i)(1).text
                        Dim strSuchfeld1 As String = lstFilter(i)(2).text
                        Dim strSuchfeld2 As String = lstFilter(i)(3).text
                        Dim strSuchoperator As String = ""
                        Dim strSort As String = ""
                        Dim strAndOr As String = ""
                        If RB_AND.IsChecked Then
                            strAndOr = "And"
                        Else
                            strAndOr = "Or"
                        End If
                        Dim sbtnAsc As Button = lstFilter(i)(4)
                        Dim sbtnDesc As Button = lstFilter(i)(5)
                        ' Desc is checked last, so it would win if both glyphs were blue. SetSort
                        ' keeps at most one of them blue.
                        If sbtnAsc.content.foreground.ToString = clsThemeManager.Default_Blue.ToString Then
                            strSort = sbtnAsc.tag
                        End If
                        If sbtnDesc.content.foreground.ToString = clsThemeManager.Default_Blue.ToString Then
                            strSort = sbtnDesc.tag
                        End If

                        ' The caption is mapped back to the real column name in the local SQLite
                        ' tables. If several rows match, the last one read is used.
                        Dim strSuchfeldSQL As String = "SELECT tblFlexiColumns.ColumnName
                        From tblFlexiColumns INNER Join tblFlexiSource On tblFlexiColumns.FlexiSourceID = tblFlexiSource.FlexiSourceID"

                        If strActModul = "Flexi" Then
                            strSuchfeldSQL &= " WHERE (((tblFlexiColumns.ColumnCaption) ='" & Replace(strSucheAuswahl, "'", "''") & "') AND ((tblFlexiSource.Modul)='" & strActFlexiModul & "'))"
                        Else
                            strSuchfeldSQL &= " WHERE (((tblFlexiColumns.ColumnCaption) ='" & Replace(strSucheAuswahl, "'", "''") & "') AND ((tblFlexiSource.FlexiSourceID)=" & lngActSourceID & "))"
                        End If

                        Using sqlconLocal As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                            Using sqlcmd As New SQLiteCommand(strSuchfeldSQL, sqlconLocal)
                                Using localReader As SQLiteDataReader = sqlcmd.ExecuteReader
                                    While localReader.Read
                                        strFeldname = localReader.GetValue(0)
                                    End While
                                End Using
                            End Using
                        End Using
                        ' Rows without a resolvable column or without a condition are dropped and
                        ' not saved.
                        If Len(strFeldname) = 0 Or Len(strSuchbedingung) = 0 Then
                            Continue For
                        Else
                            If Len(strSuchfeld1) = 0 Then strSuchfeld1 = ""
                            If Len(strSuchfeld2) = 0 Then strSuchfeld2 = ""
                            ' Example mappings: "größer als" gives ">", so value 5 becomes "> 5".
                            ' "enthält" gives an empty operator, so the text is " 5". "zwischen"
                            ' with 1 and 9 becomes ">=1 AND <=9". "enthält nicht" shares "<>" with
                            ' "ungleich".
                            Select Case strSuchbedingung
                                Case "enthält"
                                    strSuchoperator = ""
                                Case "enthält nicht"
                                    strSuchoperator = "<>"
                                Case "gleich"
                                    strSuchoperator = "="
                                Case "ungleich"
                                    strSuchoperator = "<>"
                                Case "kleiner oder gleich"
                                    strSuchoperator = "<="
                                Case "größer oder gleich"
                                    strSuchoperator = ">="
                                Case "kleiner als"
                                    strSuchoperator = "<"
                                Case "größer als"
                                    strSuchoperator = ">"
                                Case "zwischen"
                                    strSuchoperator = "><"
                                Case "leer"
                                    strSuchoperator = "leer"
                                Case "nicht leer"
                                    strSuchoperator = "nicht leer"
                            End Select

                            ' Sort parts are joined with commas in row order. Example: a first row
                            ' [A] asc gives "[A] asc", and a second row [B] desc extends it to
                            ' "[A] asc, [B] desc".
                            If Len(strSort) > 0 Then
                                If Len(strFilterString) > 0 Then strFilterString &= ","
                                strFilterString = Trim(strFilterString & " [" & strFeldname & "] " & strSort)
                            End If


                            ' Only active rows feed the compiled filter. Each becomes a TextBox
                            ' whose Tag is "column|type|And/Or" and whose Text is the operator
                            ' expression, which is the list handed to Search.CreateRowFilterV2.
                            If boolCheck Then
                                If strSuchoperator = "><" Then
                                    Dim o As New TextBox
                                    o.Tag = strFeldname & "|" & strSuchfeldType & "|" & strAndOr
                                    o.Text = ">=" & strSuchfeld1 & " AND <=" & strSuchfeld2
                                    lstVerison.Add(o)
                                Else
                                    Dim o As New TextBox
                                    o.Tag = strFeldname & "|" & strSuchfeldType & "|" & strAndOr
                                    o.Text = strSuchoperator & " " & strSuchfeld1
                                    lstVerison.Add(o)
                                End If

                            End If
                            ' The stored detail string has eight "|" parts, in the order AddRow
                            ' reads them back: column name, caption, condition, value 1, value 2,
                            ' sort, active flag, and/or.
                            Dim strVariables As String = strFeldname & "|" & strSucheAuswahl & "|" & strSuchbedingung & "|" & strSuchfeld1 & "|" & strSuchfeld2 & "|" & strSort & "|" & boolCheck & "|" & strAndOr
                            strSql = "INSERT INTO dbo.tblFlexiFilterDetails(FilterDetail, FlexiFilterID)"
                            strSql &= " VALUES(N'" & Replace(strVariables, "'", "''") & "', " & intSelectedFilterID & ")"
                            Call SQL.ExecuteSQLString(strSql, sqlconMain, 0, Nothing)
                        End If
                    End If
                Next
                ' With no active rows, FilterComplete and SortString are not updated here.
                If lstVerison.Count Then
                    Dim strFilterLine As String
                    Try
                        ' If the rows cannot be compiled, the message is shown and the save stops.
                        ' The detail rows already written stay in the database.
                        strFilterLine = Search.CreateRowFilterV2(lstVerison)
                    Catch ex As Exception
                        ShowStatusInfo("Filter ungültig: " & ex.Message, "Red", 2, False)
                        EnabledButtons(True)
                        Exit Sub
                    End Try
                    ' SortString is updated only when at least one row has a sort direction.
                    If Len(strFilterString) > 0 Then
                        strSQL = "UPDATE tblFlexiFilter SET SortString = '" & strFilterString & "'
                        WHERE FlexiFilterID = " & intSelectedFilterID & ""
                        Call SQL.ExecuteSQLString(strSQL, sqlconMain, 0, Nothing)
                    End If
                    strSQL = "UPDATE tblFlexiFilter SET FilterComplete = '" & Replace(strFilterLine, "'", "''") & "'
                    WHERE FlexiFilterID = " & intSelectedFilterID & ""
                    Call SQL.ExecuteSQLString(strSQL, sqlconMain, 0, Nothing)
                End If
            End If
            EnabledButtons(True)
            If boolFilterValid Then ShowStatusInfo("Filter gespeichert!", "Green", 1, False)
            boolNew = False
        End Using
    End Sub

    ''' <summary>
    ''' Fills the selector with the distinct filter names of the current module and client, limited
    ''' to the current user's filters outside admin mode. It then reselects by the index the
    ''' combobox reports, or, when there is no index, by matching the typed text against the first
    ''' column.
    ''' </summary>
    Public Sub SetFilterauswahlSource()
        Dim lngLastIndex As Long

        Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            strSQL = "SELECT Filtername FROM tblFlexiFilter"
            If strActModul = "Flexi" Then
                If boolAdminMode Then
                    strSQL &= " WHERE Modul='" & strActFlexiModul & "' AND ClientID=" & lngActClientID
                Else
                    strSQL &= " WHERE Modul='" & strActFlexiModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID
                End If
            Else
                If boolAdminMode Then
                    strSQL &= " WHERE Modul='" & strActModul & "' AND ClientID=" & lngActClientID
                Else
                    strSQL &= " WHERE Modul='" & strActModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID
                End If
            End If
            strSQL &= " GROUP BY Filtername ORDER BY Filtername"
            SetComboSource(cboFilterauswahl, strSQL, "Filtername|Text", "Filtername", "FlexiFilterID", sqlconMain)
        End Using
        lngLastIndex = cboFilterauswahl.SelectedIndex

        Dim strLastSelect As String = ""


        If lngLastIndex = -1 Then
            If Len(cboFilterauswahl.Text & "") > 0 Then
                strLastSelect = cboFilterauswahl.Text
            End If
        End If
        cboFilterauswahl.tag = "Filtername|Text"

        If lngLastIndex >= 0 Then
            cboFilterauswahl.Selectedindex = lngLastIndex
        ElseIf Len(strLastSelect) > 0 Then
            For index As Integer = 0 To cboFilterauswahl.Items.Count - 1
                If cboFilterauswahl.Items(index).row.itemarray(0) = strLastSelect Then
                    cboFilterauswahl.Selectedindex = index
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Starts an empty filter. boolCheckBeforeNew is set when a name has been typed without being
    ''' selected, or when the first row has content. A blank row is added only while a filter is
    ''' still selected. boolNew then makes CBO_PreviewKeyUp ignore typing.
    ''' </summary>
    Private Sub NewFilter()
        If cboFilterauswahl.SelectedIndex = -1 And Len(cboFilterauswahl.Text & "") > 0 Then
            boolCheckBeforeNew = True
        ElseIf Me.lstFilter.Count > 0 AndAlso (Len(Me.lstFilter(0)(0).Text & Nothing) > 0 Or Len(Me.lstFilter(0)(1).Text & Nothing) > 0 Or Len(Me.lstFilter(0)(2).Text & Nothing) > 0) Then
            boolCheckBeforeNew = True
        End If

        lstFilter.Clear()
        SP_Filter.Children.Clear()
        cboFilterauswahl.Focus()
        If cboFilterauswahl.SelectedIndex <> -1 Then
            AddRow("")
        End If

        RB_AND.IsChecked = True
        boolNew = True
    End Sub
    ''' <summary>
    ''' Asks for confirmation, deletes, then refreshes the selector and empties the editor.
    ''' </summary>
    Private Async Sub DeleteFilter(sender As Object, e As RoutedEventArgs)
        If cboFilterauswahl.SelectedIndex >= 0 Then
            If Await ShowMessageBox(CurrentWindow, "Löschen", "Soll dieser Filter wirklich gelöscht werden?" & vbCrLf & "Gelöschte Datensätze können nicht wiederhergestellt werden!", "Ja", "Nein", "", "", 0) Then
                ' The overload's deleting branch contains no Await, so when it is taken the rows
                ' are gone before SetFilterauswahlSource refreshes the list.
                DeleteFilter(CStr(cboFilterauswahl.SelectedItem.row(0)))
                SetFilterauswahlSource()
                cboFilterauswahl.SelectedIndex = -1
                lstFilter.Clear()
                SP_Filter.Children.Clear()
                EnabledButtons(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Header and details are deleted by intSelectedFilterID, the ID loaded with the current
    ''' selection. A filter still referenced in tblObjectNextVisitOffsetDays is kept, and a message
    ''' explains why.
    ''' </summary>
    Private Async Sub DeleteFilter(Filtername As String)
        Dim strSqlDelete As String = "DELETE FROM tblFlexiFilter WHERE FlexiFilterID = " & intSelectedFilterID & ""
        Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If intSelectedFilterID > 0 Then
                If SQL.GetSingleIntFromSQL("SELECT ObjectNextVisitOffsetDaysID FROM dbo.tblObjectNextVisitOffsetDays WHERE ObjectFilterID = " & intSelectedFilterID & "", sqlconMain, 0) > 0 Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Der Filter kann nicht gelöscht werden solange er zum bestimmen des nächsten Kontrolldatums verwendet wird", "Ok", "", "", "", 0)
                Else
                    SQL.ExecuteSQLString(strSqlDelete, sqlconMain, 0, Nothing)
                    SQL.ExecuteSQLString("DELETE FROM dbo.tblFlexiFilterDetails WHERE FlexiFilterID = " & intSelectedFilterID & "", sqlconMain, 0, Nothing)
                End If
            End If
        End Using
    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    ''' <summary>
    ''' Copying takes two steps. Clearing the selection and the name makes the save stop with the
    ''' copy hint and leaves the rows in the editor. The next save, under a new name, finds no
    ''' header and inserts one.
    ''' </summary>
    Private Sub BtnCopyFilter_Click(sender As Object, e As RoutedEventArgs)
        cboFilterauswahl.SelectedIndex = -1
        cboFilterauswahl.Text = ""
        boolCopyFilter = True
        Call BtnSave_Click(sender, e)
        boolCopyFilter = False
    End Sub
    ''' <summary>
    ''' Opens the next-visit tab. Each handler is removed before it is added, so repeated visits do
    ''' not attach it twice. The filter choices list every filter of the client and module, not only
    ''' the current user's.
    ''' </summary>
    Private Sub btnForNextVisitDate_Click(sender As Object, e As RoutedEventArgs)
        Me.TabControl_Filter.selectedIndex = 1
        Me.btnBack.visibility = Windows.Visibility.Visible
        Me.btnApplyFilter.visibility = Windows.Visibility.Collapsed
        Me.lstAllNVDFilters.Clear()
        Me.lstAllNVDPeriods.Clear()
        Me.lstAllNVDDays.Clear()
        ' The AddRange order sets the slot indices. TBDays_TextChanged and
        ' CBPeriod_SelectionChanged take the index from the last character of the control name
        ' instead, so names and positions must agree.
        Me.lstAllNVDFilters.AddRange({cb_filter_0, cb_filter_1, cb_filter_2, cb_filter_3, cb_filter_4, cb_filter_5, cb_filter_6})
        Me.lstAllNVDPeriods.AddRange({cb_period_0, cb_period_1, cb_period_2, cb_period_3, cb_period_4, cb_period_5, cb_period_6})
        Me.lstAllNVDDays.AddRange({tb_days_0, tb_days_1, tb_days_2, tb_days_3, tb_days_4, tb_days_5, tb_days_6})

        For Each CB As UC_Combobox In Me.lstAllNVDPeriods
            With CB.content.children(0)
                .items.clear
                .items.add("Jedes Jahr")
                .items.add("Jedes Halbjahr")
                .items.add("Jedes Vierteljahr")
                .items.add("Jeden Monat")
                .items.add("Jede Woche")
                .items.add("(Individuell)")
                .displaymemberpath = ""
                .selectedvaluepath = ""
                RemoveHandler DirectCast(CB.content.children(0), ComboBox).SelectionChanged, AddressOf CBPeriod_SelectionChanged
                AddHandler DirectCast(CB.content.children(0), ComboBox).SelectionChanged, AddressOf CBPeriod_SelectionChanged
            End With
        Next

        strSQL = "SELECT Filtername,FlexiFilterID"
        strSQL &= " FROM dbo.tblFlexiFilter"
        strSQL &= " WHERE ClientID=" & lngActClientID & " AND Modul='" & strActModul & "'"
        strSQL &= " ORDER BY Filtername"

        Dim dtFilter As DataTable = SQL.GetValuesFromSQLDT(strSQL, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)

        ' If the query returns nothing, the filter comboboxes keep whatever source they had
        ' before.
        If Not IsNothing(dtFilter) Then
            For Each CB As UC_Combobox In Me.lstAllNVDFilters
                With CB.content.children(0)
                    .itemsSource = dtFilter.DefaultView
                    .displaymemberpath = "Filtername"
                    .SelectedValuePath = "FlexiFilterID"
                End With
            Next
        End If

        For Each TB As UC_TextboxNumbers In Me.lstAllNVDDays
            RemoveHandler DirectCast(TB.content.children(0), TextBox).TextChanged, AddressOf TBDays_TextChanged
            AddHandler DirectCast(TB.content.children(0), TextBox).TextChanged, AddressOf TBDays_TextChanged
        Next

        LoadNVDPage()
    End Sub

#End Region

#Region "****** NextVisitDate *****"
    ''' <summary>
    ''' Fills the slots from tblObjectNextVisitOffsetDays ordered by Sort. Sort -1 is the default
    ''' row and goes to slot 0. Any other Sort is the slot index, and that slot gets both the day
    ''' count and the filter. Example: a row with Sort 3, 30 days and filter 12 sets tb_days_3 to 30
    ''' and cb_filter_3 to filter 12.
    ''' </summary>
    Private Sub LoadNVDPage()
        Dim strSQL As String
        Dim lngObjectKatasterID As Long = DicMainPages.Item(lngActDBObjectID).ActObjectKatasterID
        Try
            strSQL = "SELECT NextVisitOffsetDays,ObjectFilterID,Sort"
            strSQL &= " FROM dbo.tblObjectNextVisitOffsetDays"
            strSQL &= " WHERE ObjectKatasterID=" & lngObjectKatasterID & " ORDER BY Sort ASC;"
            Using sqlcon As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCMD As New SqlClient.SqlCommand(strSQL, sqlcon)
                    Using Reader As SqlClient.SqlDataReader = SQLCMD.ExecuteReader
                        While Reader.Read

#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Long".
                            ' In a single-line If, both statements after Else belong to the Else
                            ' branch, so a filter is set only for non-default rows.
                            If Reader.GetValue(2) = -1 Then lstAllNVDDays.Item(0).content.children(0).text = Reader.GetValue(0) Else lstAllNVDDays.Item(Reader.GetValue(2)).content.children(0).text = Reader.GetValue(0) : lstAllNVDFilters.Item(Reader.GetValue(2)).content.children(0).selectedValue = Reader.GetValue(1)
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Long".
                        End While

                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Einstellungen.")
        End Try

    End Sub
    ''' <summary>
    ''' Returns to the filter tab and enables the editor only when a filter is selected.
    ''' </summary>
    Private Sub btnBackToFilterGenerator_Click(sender As Object, e As RoutedEventArgs)
        TabControl_Filter.selectedIndex = 0
        If cboFilterauswahl.SelectedIndex > -1 Then
            EnabledButtons(True)
        Else
            EnabledButtons(False)
        End If
    End Sub
    Private Sub Wert_TextChanged(sender As Object, e As TextChangedEventArgs)
        boolCheckChange = True
    End Sub
    ''' <summary>
    ''' Keeps the period combobox of the same slot in step with the typed days. The slot index is
    ''' the last character of the parent control's name, so tb_days_3 gives 3. Exactly 365, 182, 91,
    ''' 30 or 7 selects the matching period, and any other text selects "(Individuell)".
    ''' boolTextChange keeps CBPeriod_SelectionChanged from writing back.
    ''' </summary>
    Private Sub TBDays_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim ctl_parent As Object = sender.parent.parent
        btnSave.IsEnabled = True
        boolTextChange = True
        Select Case ctl_parent.Content.children(0).text
            Case "365"
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "Jedes Jahr"
            Case "182"
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "Jedes Halbjahr"
            Case "91"
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "Jedes Vierteljahr"
            Case "30"
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "Jeden Monat"
            Case "7"
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "Jede Woche"
            Case Else
                lstAllNVDPeriods.Item(Right(ctl_parent.name, 1)).content.children(0).selectedValue = "(Individuell)"
        End Select

        boolTextChange = False
    End Sub
    ''' <summary>
    ''' The opposite direction: a chosen period writes its day count into the same slot's textbox.
    ''' "(Individuell)" empties that textbox and focuses it for typing. The handler does nothing
    ''' while TBDays_TextChanged is the source, and any exception is swallowed.
    ''' </summary>
    Private Sub CBPeriod_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If Not boolTextChange Then
            Try
                Dim cbo As ComboBox = sender
                Dim lngLastObject As Integer
                Dim p As Object = sender.parent.parent
                Dim txt As Object = p.Content.children(0).selectedValue

                Select Case txt
                    Case "Jedes Jahr"
                        lngLastObject = 365
                    Case "Jedes Halbjahr"
                        lngLastObject = 182
                    Case "Jedes Vierteljahr"
                        lngLastObject = 91
                    Case "Jeden Monat"
                        lngLastObject = 30
                    Case "Jede Woche"
                        lngLastObject = 7
                    Case "(Individuell)"
                        lngLastObject = 0
                        lstAllNVDDays(Right(p.name, 1)).Content.children(0).Focus
                End Select
                ' A count of 0, which only "(Individuell)" or an unknown period produces, becomes
                ' an empty text.
                lstAllNVDDays(Right(p.name, 1)).Content.children(0).text = IIf(lngLastObject = 0, "", lngLastObject)
            Catch ex As Exception

            End Try

        End If
    End Sub
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs)

    End Sub
    ''' <summary>
    ''' Saves pending edits first. It then reads the compiled filter and sort string for the name in
    ''' the selector and hands them to the Flexi view as a menu item whose Tag is
    ''' "FilterComplete|SortString". If several rows come back, the last one read is used.
    ''' </summary>
    Private Sub btnApplyFilter_Click(sender As Object, e As RoutedEventArgs)
        Dim Filter As System.Windows.Controls.MenuItem = Nothing
        Using sqlconMain As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            If boolCheckChange Then
                boolCheckChange = False
                ' The save handler is called directly. With tab 0 open, it saves the filter.
                Call BtnSave_Click(sender, e)
            End If
            ' The name comes from the selector text, so a typed name that was never selected from
            ' the list is also found.
            Dim strFilterName As String = Replace(cboFilterauswahl.Text, "'", "''")
            strSQL = "SELECT Filtername, FilterComplete, SortString FROM tblFlexiFilter"
            If strActModul = "Flexi" Then
                If boolAdminMode Then
                    strSQL &= " WHERE Modul='" & strActFlexiModul & "' AND ClientID=" & lngActClientID & " AND Filtername = '" & strFilterName & "'"
                Else
                    strSQL &= " WHERE Modul='" & strActFlexiModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID & " AND Filtername = '" & strFilterName & "'"
                End If
            Else
                If boolAdminMode Then
                    strSQL &= " WHERE Modul='" & strActModul & "' AND ClientID=" & lngActClientID & " AND Filtername = '" & strFilterName & "'"
                Else
                    strSQL &= " WHERE Modul='" & strActModul & "' AND UserID=" & lngActUserID & " AND ClientID=" & lngActClientID & " AND Filtername = '" & strFilterName & "'"
                End If
            End If
            strSQL &= " GROUP BY Filtername, FilterComplete, SortString ORDER BY Filtername"
            Using sqlcmd As New SqlClient.SqlCommand(strSQL, sqlconMain)
                Using reader As SqlClient.SqlDataReader = sqlcmd.ExecuteReader
                    While reader.Read
                        Filter = New System.Windows.Controls.MenuItem With {.Header = reader.GetValue(0), .Tag = reader.GetValue(1) & "|" & reader.GetValue(2), .Template = Application.Current.FindResource("Template_ContextMenuSub")}
                    End While
                End Using
            End Using

        End Using
        If Not IsNothing(Filter) Then
            ' Nothing is applied when both parts are empty, for example for a filter saved with no
            ' active rows. Abort still clears the selector and releases the lock screen.
            If Len(Replace(Filter.Tag, "|", "") & "") > 0 Then
                CType(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi).ApplyOwnFilter(Filter, Nothing)
            End If
            Call Abort()
        End If
    End Sub

#End Region
End Class
