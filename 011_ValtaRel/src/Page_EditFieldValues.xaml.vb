' Edits the lookup lists of the active module: object types with colors, control types, drop
' categories, business branches, crews, structures, classes, cost centers, filters and user
' groups. ChoosePanel reads the global strActEditControl to pick a query and a column spec, and
' Fill_DG builds a fresh grid bound to the DataTable DT, with an adapter made from the same query.
' In-place edits are tracked in DT and written back through that adapter by BtnSaveChanges_Click
' or Abort, so Fill_DG must have run before either. New entries go through one MATC tab per kind;
' each save inserts a row and calls ReloadAfterSave, which rebuilds the list and selects the new
' row.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports MahApps.Metro.Controls
Imports eInvoicing
Imports cyneren.base

Public Class Page_EditFieldValues

#Region "Properties"

    Public Property Farbe As String

#End Region

#Region "Variablen"

    ''' <summary>
    ''' Table bound to the grid; its change tracking (GetChanges) decides whether saving is offered
    ''' and which rows are written back.
    ''' </summary>
    Private DT As DataTable
    ''' <summary>
    ''' Rebuilt in every Fill_DG from the list's SELECT text and connection; a SqlCommandBuilder
    ''' attached to it derives the update, insert and delete commands from that SELECT, which needs
    ''' a single-table query with a key column.
    ''' </summary>
    Private adapter As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Refilled by the adapter in each Fill_DG; the grid binds to DT, so edits are tracked there
    ''' and not here.
    ''' </summary>
    Private ds As New DataSet

#End Region

    ''' <summary>
    ''' NewValue is a boxed Boolean; the list is reloaded each time the page is shown, so it follows
    ''' the current strActEditControl.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Then
            ChoosePanel()
        End If
    End Sub

    ''' <summary>
    ''' Without a current edit kind nothing happens. Each case sets the title, builds the SELECT,
    ''' returns MATC to tab 0 (the list) and passes a column spec whose entries read
    ''' "Header|BindingPath|Width". Any exception is swallowed here, including those raised inside
    ''' Fill_DG.
    ''' </summary>
    Private Sub ChoosePanel()
        If IsNothing(strActEditControl) Then
            Exit Sub
        End If
        Try
            ' Save, color and edit buttons start disabled; DataGrid_SelectionChanged enables them
            ' once the selection changes, and Fill_DG shows the color button again for lists with
            ' a "Farbe" column.
            btnSave.IsEnabled = False
            btnChanceColor_ObjectArt.IsEnabled = False
            btnChanceColor_ObjectArt.Visibility = Windows.Visibility.Hidden
            btnEdit.IsEnabled = False
            btnEdit.Visibility = Windows.Visibility.Hidden

            ' Compared in lower case, so "ObjectArt" and "objectart" choose the same list.
            Select Case strActEditControl.ToLower
                Case "objectart"
                    TeBloTitle.Text = "Objektarten bearbeiten"

                    ' Object types belong to the group "<cadastre short name>|ObjectArt" of the
                    ' client, e.g. short name "BK" gives 'BK|ObjectArt'; FieldValue > N'' leaves
                    ' out empty values and NULLs.
                    Dim strSQL As String = "SELECT *
                    FROM tblFieldValue
                    WHERE [Group]='" & DicMainPages(lngActDBObjectID).strActKatasterShortName & "|ObjectArt' AND ClientID=" & lngActClientID & " AND FieldValue > N''
                    ORDER BY FieldValue"
                    MATC.SelectedIndex = 0
                    ' secondFieldValue holds the stored color; the header text "Farbe" is what
                    ' makes Fill_DG apply the colored cell style and show the color button.
                    Dim lstHeader As New List(Of String) From {"Objektart|FieldValue|300", "Farbe|secondFieldValue|50"}
                    Fill_DG(strSQL, lstHeader)

                Case "kontrollart"
                    TeBloTitle.Text = "Kontrollarten bearbeiten"

                    ' The group comes from the module name with "-" turned into "_", e.g.
                    ' "Baum-Kataster" gives 'Baum_Kataster|Kontrollart'; the 'Ersterfassung' entry
                    ' is left out of the list and so cannot be edited or deleted here.
                    Dim strSQL As String = "SELECT *
                    FROM tblFieldValue
                    WHERE [Group]='" & Replace(strActModul, "-", "_") & "|Kontrollart' AND ClientID=" & lngActClientID & " AND FieldValue<>'Ersterfassung'
                    ORDER BY FieldValue"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Kontrollart|FieldValue|300"}
                    Fill_DG(strSQL, lstHeader)

                Case "draganddropcategories"
                    TeBloTitle.Text = "Kategorien bearbeiten"

                    ' Categories are keyed by the menu ID of the module, not by client.
                    Dim strSQL As String = "SELECT *
                    FROM tblDragAndDropDocCategory
                    WHERE DBObjectMenuID = " & GetActMenuID(strActModul, 0) & "
                    ORDER BY DocCatName"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Kategorie|DocCatName|300"}
                    Fill_DG(strSQL, lstHeader)

                Case "betriebszweig"
                    TeBloTitle.Text = "Betriebszweige bearbeiten"

                    Dim strSQL As String = "SELECT *
                    FROM tblBetriebszweige
                    WHERE ClientID=" & lngActClientID & "
                    ORDER BY NameVorname"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Betriebszweig|NameVorname|300"}
                    Fill_DG(strSQL, lstHeader)

                Case "kolonne"
                    TeBloTitle.Text = "Kolonnen bearbeiten"

                    Dim strSQL As String = "SELECT *
                    FROM tblPersonalkolonne
                    WHERE ClientID=" & lngActClientID & "
                    ORDER BY Kolonne"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Kolonne/Abteilung|Kolonne|300"}
                    Fill_DG(strSQL, lstHeader)

                Case "bauwerke"
                    TeBloTitle.Text = "Bauwerke bearbeiten"

                    Dim strSQL As String = "SELECT *
                    FROM tblBauwerke
                    WHERE ClientID=" & lngActClientID & "
                    ORDER BY Bauwerk"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Bauwerk|Bauwerk|300", "Einheit|Einheit|50"}
                    Fill_DG(strSQL, lstHeader)

                Case "klasse"
                    TeBloTitle.Text = "Klasse bearbeiten"

                    ' Classes are kept per client and per year, so only the current year's rows
                    ' are listed.
                    Dim strSQL As String = "SELECT *
                    FROM Klasse
                    WHERE ClientID=" & lngActClientID & " AND [Year]=" & lngActYear & "
                    ORDER BY Klasse"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Klasse|Klasse|300", "Bezeichnung|Kunde|300", "Nr|HausNr|100", "Budget|Haushalt|100"}
                    Fill_DG(strSQL, lstHeader)

                Case "kostenstelle"
                    TeBloTitle.Text = "Kostenstellen bearbeiten"

                    ' Rows flagged IsDeleted are not listed.
                    Dim strSQL As String = "SELECT *
                    FROM tblVerwKostenstelle
                    WHERE ClientID=" & lngActClientID & " AND [Year]=" & lngActYear & " AND IsDeleted=0
                    ORDER BY VerwKostenstBeschreib"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"VerwKostenstBeschreib|VerwKostenstBeschreib|300", "VerwKostenstCode|VerwKostenstCode|300", "Budget|Budget|100"}
                    Fill_DG(strSQL, lstHeader)

                Case "filtergenerator"
                    TeBloTitle.Text = "Filter bearbeiten"

                    ' Filters are listed per client, user and DB object.
                    Dim strSQL As String = "SELECT *
                    FROM tblFlexiFilter
                    WHERE ClientID=" & lngActClientID & " AND UserID =" & lngActUserID & " AND DBObjectID= " & lngActDBObjectID & "
                    ORDER BY Filtername"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Filter|Filtername|300"}
                    Fill_DG(strSQL, lstHeader)
                Case "usergroup"
                    ' Only the user-group list offers the edit button; its query has no client
                    ' filter, so all groups appear.
                    btnEdit.Visibility = Windows.Visibility.Visible

                    TeBloTitle.Text = "Gruppen verwalten"
                    Dim strSQL As String = "SELECT *
                    FROM tblUserGroup
                    ORDER BY GroupDescription"
                    MATC.SelectedIndex = 0
                    Dim lstHeader As New List(Of String) From {"Gruppe|GroupDescription|300"}
                    Fill_DG(strSQL, lstHeader)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a new grid on every call and only places it into brdList at the end; until then the
    ''' border is empty. The query is read twice: once through a reader into DT for the grid, once
    ''' through the adapter, which keeps the SELECT and connection for later updates.
    ''' </summary>
    Private Sub Fill_DG(strSQL As String, lstHeader As List(Of String))
        brdList.Child = Nothing

        Dim Reader As SqlClient.SqlDataReader = Nothing
        Dim conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        ' AutoGenerateColumns off means only the columns in lstHeader are shown, while IDs and
        ' other fields stay hidden in DT; CanUserAddRows off leaves the add tabs as the only way
        ' to create rows, and cells stay editable in place.
        DG = New DataGrid With {
            .Background = Default_WhiteSmoke,
            .VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
            .Foreground = Default_Black,
            .CanUserAddRows = False,
            .CanUserResizeRows = False,
            .AutoGenerateColumns = False,
            .BorderThickness = New Thickness(0),
            .IsReadOnly = False
        }
        ' Selection change is the point where pending edits in DT are detected and the save button
        ' is enabled.
        AddHandler DG.SelectionChanged, AddressOf DataGrid_SelectionChanged
        DG.HeadersVisibility = DataGridHeadersVisibility.Column
        DG.ColumnHeaderHeight = 45

        Using command As New SqlClient.SqlCommand(strSQL, conn)
            Try
                ' If the command fails, Reader stays Nothing, DT.Load then throws and the
                ' exception ends in ChoosePanel's Catch, leaving brdList empty.
                Reader = command.ExecuteReader
            Catch ex As Exception

            End Try
            ' Rows loaded from a reader start as Unchanged, so later GetChanges reports only edits
            ' made in the grid.
            DT = New DataTable With {.TableName = "DT"}
            DT.Load(Reader)
            ds = New DataSet
            adapter = New SqlClient.SqlDataAdapter(strSQL, conn)
            adapter.Fill(ds)
            DG.ItemsSource = Nothing
            DG.ItemsSource = DT.DefaultView
            btnChanceColor_ObjectArt.Visibility = Windows.Visibility.Hidden
            ' Example spec "Objektart|FieldValue|300": header "Objektart", binding path
            ' FieldValue, width 300.
            For i = 0 To lstHeader.Count - 1
                Dim col As New DataGridTextColumn With {
                    .Header = Split(lstHeader(i), "|")(0),
                    .Width = Split(lstHeader(i), "|")(2),
                    .Binding = New Binding With {.Path = New PropertyPath(Split(lstHeader(i), "|")(1))}
                }
                ' Only the "Farbe" column gets the resource style; whether the color button is
                ' visible is decided anew on each load.
                If Split(lstHeader(i), "|")(0) = "Farbe" Then
                    col.CellStyle = TryCast(FindResource("DataGridCellColored_Kataster"), Style)
                    DG.Columns.Add(col)
                    btnChanceColor_ObjectArt.Visibility = Windows.Visibility.Visible
                Else
                    DG.Columns.Add(col)
                End If
            Next
            ' The reader is closed before the connection so the connection is free again.
            Reader.Close()
        End Using
        conn.Close()
        brdList.Child = DG

    End Sub

    ''' <summary>
    ''' Rebuilds the current list, then selects and scrolls to the row whose first field equals the
    ''' text still in UC_AddNew's input; callers clear their inputs only after this call, so that
    ''' text is still there during the search.
    ''' </summary>
    Private Sub ReloadAfterSave()
        ChoosePanel()

        ' Fokussiere den angelegten Eintrag
        Try
            ' The rows are accessed late-bound as DataRowView; any exception during the search,
            ' such as scrolling with no selection, is swallowed so the status message still
            ' appears.
            DG.UnselectAll()
            For i = 0 To DG.Items.Count - 1
                If DG.Items(i).row.itemarray(0) = UC_AddNew.Content.children(0).text Then
                    DG.SelectedIndex = i
                    Exit For
                End If
            Next
            DG.ScrollIntoView(DG.SelectedItem)
        Catch ex As Exception

        End Try

        ' Back to the list tab before the green "Gespeichert" status is shown.
        MATC.SelectedIndex = 0
        ShowStatusInfo("Gespeichert", "Green", 1, False)
    End Sub

    ''' <summary>
    ''' Speichert die gemachten Änderungen.
    ''' </summary>
    Private Sub BtnSaveChanges_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        ' Attaching the builder to the adapter from the last Fill_DG gives it the commands that
        ' adapter.Update needs.
        Dim builder As New SqlClient.SqlCommandBuilder(adapter)
        ' Get the Changes into a DataTable.
        Dim changedRecords As DataTable = DT.GetChanges

        ' GetChanges returns Nothing when nothing was edited, which skips the write.
        If Not IsNothing(changedRecords) Then
            ' Push the changes to the database
            Dim conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Update runs on the connection given to the adapter in Fill_DG; the adapter opens it
            ' if needed. Only the copy from GetChanges gets its changes accepted, so DT still
            ' shows them as pending until ChoosePanel reloads it below.
            adapter.Update(changedRecords)
            conn.Close()
            conn.Dispose()
        End If

        ChoosePanel()

        ' Compared without ToLower, so only lower-case names reach the special branches; every
        ' branch ends in the same SwitchLockScreen call, and objectart and usergroup refresh data
        ' elsewhere first.
        Select Case strActEditControl
            Case "objectart"
                ' The map's dictionary of object types is emptied after their names or colors may
                ' have changed.
                DirectCast(DicMainPages(lngActDBObjectID).getUC_Map(), UC_Map).DicKatasterObjektArten.Clear()
                Dim yourDataGrid As DataGrid = DirectCast(DicMainPages(lngActDBObjectID).getUC_Flexi, UC_Flexi).GetDGMain

                ' Stepping the main grid's selection away and back (e.g. 4 to 5 to 4, or 4 to -1
                ' to 4 if the step throws) raises SelectionChanged twice, so handlers on that grid
                ' run again for the same row.
                Dim selectedIndex As Long = yourDataGrid.SelectedIndex

                Try
                    yourDataGrid.SelectedIndex = selectedIndex + 1
                Catch
                    yourDataGrid.SelectedIndex = -1
                End Try

                yourDataGrid.SelectedIndex = selectedIndex
                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)


            Case "filtergenerator"

                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

            Case "bauwerke"

                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

            Case "usergroup"
                ' Reloads the groups on the main page so a renamed group appears there.
                DicMainPages(lngActDBObjectID).LoadGroups()
                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
            Case Else
                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)

        End Select
    End Sub

    ''' <summary>
    ''' Shared by every add tab's back button; ChoosePanel returns to the list tab and reloads it,
    ''' and the typed input stays until BtnAddNew clears it.
    ''' </summary>
    Private Sub BtnBack_Click(sender As Object, e As RoutedEventArgs) Handles btnBack_ObjectArt.Click, btnBack_Kontrollart.Click, btnBack_DragAndDropCategory.Click, btnBack_Betriebszweig.Click, btnBack_Kolonne.Click, btnBack_Bauwerk.Click, btnBack_Klasse.Click, btnBack_Kostenstelle.Click, btnBack_UserGroup.Click, btnBack_Filtergenerator.Click
        ChoosePanel()
    End Sub

    Private Sub BtnSaveNew_ObjectArt_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_ObjectArt.Click
        ' Concatenating Nothing turns a Nothing text into "", so Len is 0 both for empty and for
        ' missing text.
        If Len(UC_AddNew.Content.children(0).text & Nothing) > 0 Then

            Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' A SolidColorBrush prints as "#AARRGGBB", e.g. opaque red gives "#FFFF0000"; if
                ' no color was picked, the brush set by BtnAddNew is stored.
                Dim Farbe As String = Nz(brdColor.Background.ToString, "#404040")
                ' The next identity is read on the same open connection right before the insert.
                Dim lngIdentity As Long = GetMaxFieldIdentityObjectArt(DicMainPages(lngActDBObjectID).strActKatasterShortName, lngActClientID, conn)

                ' Values are passed to InsertInto as finished SQL literals: text quoted with
                ' apostrophes doubled (O'Brien becomes 'O''Brien'), numbers unquoted.
                Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
                dicFields.Add("FieldValue", "'" & Replace(UC_AddNew.Content.children(0).text, "'", "''") & "'")
                dicFields.Add("Group", "'" & DicMainPages(lngActDBObjectID).strActKatasterShortName & "|ObjectArt'")
                dicFields.Add("ClientID", lngActClientID)
                dicFields.Add("secondFieldValue", "'" & Farbe & "'")
                dicFields.Add("FieldIdentity", lngIdentity)
                InsertInto("tblFieldValue", dicFields, conn)
            End Using

            ' The main page refreshes its object types before the list is rebuilt.
            DicMainPages(lngActDBObjectID).RefreshObjectArt()
            ReloadAfterSave()
            ' Cleared only now because ReloadAfterSave searches for this text.
            UC_AddNew.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each kind has its own MATC tab (1 to 10) with its inputs, which are emptied here; DoEvents
    ''' lets pending messages be processed so the new tab is shown before Focus is set on its first
    ''' input.
    ''' </summary>
    Private Sub BtnAddNew_Click(sender As Object, e As RoutedEventArgs) Handles btnAddNew.Click

        Select Case strActEditControl.ToLower
            Case "objectart"
                MATC.SelectedIndex = 1
                brdColor.Background = Default_WhiteSmoke
                UC_AddNew.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew.Content.children(0).Focus()
            Case "kontrollart"
                MATC.SelectedIndex = 2
                UC_AddNew_Kontrollart.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Kontrollart.Content.children(0).Focus()
            Case "draganddropcategories"
                MATC.SelectedIndex = 3
                UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_DragAndDropCategory.Content.children(0).focus()
            Case "betriebszweig"
                MATC.SelectedIndex = 4
                UC_AddNew_Betriebszweig.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Betriebszweig.Content.children(0).Focus()
            Case "kolonne"
                MATC.SelectedIndex = 5
                UC_AddNew_Kolonne.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Kolonne.Content.children(0).Focus()
            Case "bauwerke"
                MATC.SelectedIndex = 6
                UC_AddNew_Bauwerk.Content.children(0).text = ""
                UC_AddNew_Einheit.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Bauwerk.Content.children(0).Focus()
            Case "klasse"
                MATC.SelectedIndex = 7
                UC_AddNew_Klasse.Content.children(0).text = ""
                UC_AddNew_Klassenbezeichnung.Content.children(0).text = ""
                UC_AddNew_KlassenNr.Content.children(0).text = ""
                UC_AddNew_Budget.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Klasse.Content.children(0).Focus()
            Case "kostenstelle"
                MATC.SelectedIndex = 8
                UC_AddNew_Kostenstelle_Beschreibung.Content.children(0).text = ""
                UC_AddNew_Kostenstelle_Budget.Content.children(0).text = ""
                UC_AddNew_Kostenstelle_Code.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Kostenstelle_Beschreibung.Content.children(0).Focus()
            Case "filtergenerator"
                MATC.SelectedIndex = 9
                UC_AddNew_Filtergenerator.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_Filtergenerator.Content.children(0).Focus()
            Case "usergroup"
                MATC.SelectedIndex = 10
                UC_AddNew_UserGroup.Content.children(0).text = ""
                System.Windows.Forms.Application.DoEvents()
                UC_AddNew_UserGroup.Content.children(0).Focus()
        End Select
        TeBloTitle.Text = "neuer Eintrag"
    End Sub

    ''' <summary>
    ''' Uses the same group as the ChoosePanel query, so the new row appears in the reloaded list;
    ''' no FieldIdentity is set for control types.
    ''' </summary>
    Private Sub BtnSaveNew_Kontrollart_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Kontrollart.Click
        If Len(UC_AddNew_Kontrollart.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("FieldValue", "'" & Replace(UC_AddNew_Kontrollart.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("Group", "'" & Replace(strActModul, "-", "_") & "|Kontrollart'")
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("tblFieldValue", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ' The main page reloads its control types before the list is rebuilt.
            DicMainPages(lngActDBObjectID).RefreshKontrollart()
            ReloadAfterSave()
            UC_AddNew_Kontrollart.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' Picks the color for a new object type. ShowDialog returns a DialogResult, which converts to
    ''' True for both OK (1) and Cancel (2); a dialog left unchanged keeps its default Color.Black,
    ''' whose Name is "Black", and then the brush is left as it is.
    ''' </summary>
    Private Sub StackPanel_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim Farbdialog As New System.Windows.Forms.ColorDialog()
        If Farbdialog.ShowDialog Then
            If Not Farbdialog.Color.Name = "Black" Then
                ' FromRgb makes the brush fully opaque; the dialog's alpha is not used.
                brdColor.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Farbdialog.Color.R, Farbdialog.Color.G, Farbdialog.Color.B))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts the branch name for the current client; the list query orders by this NameVorname
    ''' column.
    ''' </summary>
    Private Sub btnSaveNew_Betriebszweig_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Betriebszweig.Click
        If Len(UC_AddNew_Betriebszweig.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("NameVorname", "'" & Replace(UC_AddNew_Betriebszweig.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("tblBetriebszweige", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' Inserts the crew name for the current client.
    ''' </summary>
    Private Sub btnSaveNew_Kolonne_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Kolonne.Click
        If Len(UC_AddNew_Kolonne.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("Kolonne", "'" & Replace(UC_AddNew_Kolonne.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("tblPersonalkolonne", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' The unit is optional; an empty unit is stored as ''.
    ''' </summary>
    Private Sub btnSaveNew_Bauwerk_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Bauwerk.Click
        If Len(UC_AddNew_Bauwerk.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("Bauwerk", "'" & Replace(UC_AddNew_Bauwerk.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("Einheit", "'" & Replace(UC_AddNew_Einheit.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("tblBauwerke", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' The budget goes through Nz and then ToSqlNumber, so "1500.50" is stored as 1500.50 and text
    ''' that does not parse as a number is stored as NULL.
    ''' </summary>
    Private Sub btnSaveNew_Klasse_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Klasse.Click
        If Len(UC_AddNew_Klasse.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("Klasse", "'" & Replace(UC_AddNew_Klasse.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("Kunde", "'" & Replace(UC_AddNew_Klassenbezeichnung.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("HausNr", "'" & Replace(UC_AddNew_KlassenNr.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("Haushalt", ToSqlNumber(Nz(UC_AddNew_Budget.Content.children(0).text, 0) & ""))
            ' Year and client must match the ChoosePanel filter for the new class to show up in
            ' the list.
            dicFields.Add("Year", lngActYear)
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("Klasse", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only the description is required; code may be '' and the budget follows ToSqlNumber, e.g.
    ''' "1,500" does not parse and becomes NULL.
    ''' </summary>
    Private Sub btnSaveNew_Kostenstelle_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Kostenstelle.Click
        If Len(UC_AddNew_Kostenstelle_Beschreibung.Content.children(0).text & Nothing) > 0 Then
            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("VerwKostenstBeschreib", "'" & Replace(UC_AddNew_Kostenstelle_Beschreibung.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("VerwKostenstCode", "'" & Replace(UC_AddNew_Kostenstelle_Code.Content.children(0).text, "'", "''") & "'")
            dicFields.Add("Budget", ToSqlNumber(UC_AddNew_Kostenstelle_Budget.Content.children(0).text & ""))
            dicFields.Add("Year", lngActYear)
            dicFields.Add("ClientID", lngActClientID)
            InsertInto("tblVerwKostenstelle", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub


    ''' <summary>
    ''' Async Sub so the question can be awaited inside an event handler. DT is Nothing only if no
    ''' list has been loaded yet. Pending grid edits are either written through the adapter or
    ''' discarded with RejectChanges, then the page is left through SwitchLockScreen.
    ''' </summary>
    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(DT) Then
            Dim builder As New SqlClient.SqlCommandBuilder(adapter)
            ' Get the Changes into a DataTable.
            Dim changedRecords As DataTable = DT.GetChanges
            If Not IsNothing(changedRecords) Then
                If Await ShowMessageBox(CurrentWindow, "Änderungen speichern", "Möchten Sie die Änderungen vor dem schließen speichern?", "Ja", "Nein", "", "", 0) Then
                    ' Push the changes to the database
                    adapter.Update(changedRecords)
                Else
                    ' Reset changes in DT
                    DT.RejectChanges()
                End If

            End If
        End If

        Select Case strActEditControl
            Case "filtergenerator"

                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
            Case "bauwerke"

                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
            Case Else
                SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        End Select
    End Sub

    ''' <summary>
    ''' Checks for a category with the same name before inserting. The check finds the menu ID
    ''' through the DB object ID, while the insert and the list query find it through the module
    ''' name.
    ''' </summary>
    Private Async Sub BtnSaveNew_DragAndDropCategory_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_DragAndDropCategory.Click
        If Len(UC_AddNew_DragAndDropCategory.Content.children(0).text & Nothing) > 0 Then
            Dim blnExists As Boolean = False
            Dim strSQL As String = "SELECT tblDragAndDropDocCategory.DocCatName
            FROM tblDragAndDropDocCategory
            WHERE (((tblDragAndDropDocCategory.DocCatName)='" & Replace(UC_AddNew_DragAndDropCategory.Content.children(0).text, "'", "''") & "') AND ((tblDragAndDropDocCategory.DBObjectMenuID)=" & GetActMenuID("", lngActDBObjectID) & "))"

            ' Connection, command and reader are all disposed once the HasRows answer is taken.
            Using conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using command As New SqlClient.SqlCommand(strSQL, conn)
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            blnExists = True
                        End If
                    End Using
                End Using
            End Using

            If blnExists Then
                ' The message shows the name as typed, without doubled apostrophes.
                Await ShowMessageBox(CurrentWindow, "Doppelte Kategorie", "Die Kategorie '" & UC_AddNew_DragAndDropCategory.Content.children(0).text & "' existiert bereits!", "Ok", "", "", "", 0)
            Else
                Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
                dicFields.Add("DocCatName", "'" & Replace(UC_AddNew_DragAndDropCategory.Content.children(0).text, "'", "''") & "'")
                dicFields.Add("DBObjectMenuID", GetActMenuID(strActModul, 0))
                InsertInto("tblDragAndDropDocCategory", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
                ReloadAfterSave()
                UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Nothing result from GetValuesFromSQL is treated as "no filter of this name for client and
    ''' user"; only then is the filter inserted, together with module and DB object. ReloadAfterSave
    ''' and its "Gespeichert" status run in both cases.
    ''' </summary>
    Private Sub btnSaveNew_Filtergenerator_Click_1(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_Filtergenerator.Click
        If Len(UC_AddNew_Filtergenerator.Content.children(0).text & Nothing) > 0 Then
            Dim List As List(Of Object) = GetValuesFromSQL("SELECT * FROM tblFlexiFilter WHERE ClientID=" & lngActClientID & " AND UserID=" & lngActUserID & " AND Filtername='" & Replace(UC_AddNew_Filtergenerator.Content.children(0).text, "'", "''") & "'", SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)
            If IsNothing(List) Then
                Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
                dicFields.Add("Filtername", "'" & Replace(UC_AddNew_Filtergenerator.Content.children(0).text, "'", "''") & "'")
                dicFields.Add("UserID", lngActUserID)
                dicFields.Add("ClientID", lngActClientID)
                dicFields.Add("Modul", "'" & strActModul & "'")
                dicFields.Add("DBObjectID", lngActDBObjectID)
                InsertInto("tblFlexiFilter", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            End If

            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
        End If
    End Sub

    ''' <summary>
    ''' Inserts the group, rebuilds the list, then reloads the groups on the main page.
    ''' </summary>
    Private Sub btnSaveNew_UserGroup_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveNew_UserGroup.Click
        If Len(UC_AddNew_UserGroup.Content.children(0).text & Nothing) > 0 Then
            Dim List As List(Of Object) = GetValuesFromSQL("SELECT * FROM tblUserGroup", SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0)

            Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
            dicFields.Add("GroupDescription", "'" & Replace(UC_AddNew_UserGroup.Content.children(0).text, "'", "''") & "'")
            InsertInto("tblUserGroup", dicFields, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))

            ReloadAfterSave()
            UC_AddNew_DragAndDropCategory.Content.children(0).text = ""
            Dim conn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            conn.Open()

            DicMainPages(lngActDBObjectID).LoadGroups()

            conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Works only with a selected row. The position of secondFieldValue in DT is used as the index
    ''' into the selected DataRowView, so the color is written into that field of DT and shows as a
    ''' pending change; the save button is then enabled for BtnSaveChanges_Click.
    ''' </summary>
    Private Sub btnChanceColor_ObjectArt_Click(sender As Object, e As RoutedEventArgs) Handles btnChanceColor_ObjectArt.Click
        If DG.SelectedItems.Count <> 0 Then
            Dim Farbdialog As New System.Windows.Forms.ColorDialog()
            If Farbdialog.ShowDialog Then
                If Not Farbdialog.Color.Name = "Black" Then
                    For I = 0 To DT.Columns.Count
                        If DT.Columns.Item(I).ColumnName = "secondFieldValue" Then
                            DG.SelectedItem(I) = New SolidColorBrush(System.Windows.Media.Color.FromRgb(Farbdialog.Color.R, Farbdialog.Color.G, Farbdialog.Color.B))
                            Exit For
                        End If
                    Next
                    SetEnabledSaveButton(True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits made in cells become visible to GetChanges here, so the save button is enabled once
    ''' the selection changes after an edit. The color and edit buttons are enabled only if the
    ''' current list has made them visible.
    ''' </summary>
    Private Sub DataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If Not IsNothing(DT) Then
            Dim builder As New SqlClient.SqlCommandBuilder(adapter)
            ' Get the Changes into a DataTable.
            Dim changedRecords As DataTable = DT.GetChanges
            If Not IsNothing(changedRecords) Then
                SetEnabledSaveButton(True)
            End If
        End If

        If btnChanceColor_ObjectArt.Visibility = Windows.Visibility.Visible Then
            btnChanceColor_ObjectArt.IsEnabled = True
        End If
        If btnEdit.Visibility = Windows.Visibility.Visible Then
            btnEdit.IsEnabled = True
        End If
    End Sub

    Private Sub SetEnabledSaveButton(Enabled As Boolean)
        btnSave.IsEnabled = Enabled
    End Sub

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Float, which allows sign, decimal point
    ''' and exponent but no thousands separator: "12.5" gives "12.5", "-3e2" gives "-300", "1,5" and
    ''' "" give "NULL". The result is inserted unquoted.
    ''' </summary>
    Private Function ToSqlNumber(strValue As String) As String
        Dim decValue As Decimal
        If Decimal.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, decValue) Then
            Return decValue.ToString(CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Passes the fourth field of the selected group row (index 3 of SELECT *) in strActOpenArgs to
    ''' the groups page; the button is enabled only after a selection change.
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) Handles btnEdit.Click
        Select Case strActEditControl.ToLower
            Case "usergroup"
                strActOpenArgs = DirectCast(brdList.Child, DataGrid).SelectedItem.row.itemarray(3)
                SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Benutzerverwaltung/SubPage_Benutzerverwaltung_Gruppen.xaml", True)
        End Select
    End Sub
    ''' <summary>
    ''' Next FieldIdentity of the cadastre's object types (group "<short name>|ObjectArt" of the
    ''' client): the highest plus one, 1 for the first.
    ''' </summary>
    Private Function GetMaxFieldIdentityObjectArt(strKatasterShortName As String, lngClientID As Long, SQLConn As SqlClient.SqlConnection) As Long
        ' Runs on the caller's open connection with parameters. MAX over no rows returns one NULL,
        ' read as DBNull, so an empty group gives 0 + 1 = 1, and a highest value of 7 gives 8.
        Using SQLCmd As New SqlClient.SqlCommand("SELECT MAX(FieldIdentity) FROM tblFieldValue WHERE [Group]=@Group AND ClientID=@ClientID", SQLConn)
            SQLCmd.Parameters.AddWithValue("@Group", strKatasterShortName & "|ObjectArt")
            SQLCmd.Parameters.AddWithValue("@ClientID", lngClientID)
            Dim objMax As Object = SQLCmd.ExecuteScalar()
            Return If(IsDBNull(objMax) OrElse objMax Is Nothing, 0, CLng(objMax)) + 1
        End Using
    End Function
End Class
