' Rebuilds the map-info tree view in the main window from the database. It first adds the current
' user's saved list of checked entries for the active client to lstCheckedKarteninfos. It then
' reads matching entries from tblGISKartenInfos, filtered by strFlexiSearchText, and adds one
' checkbox row per entry under a parent node for each module. Checked rows are added to lstCboPois
' and, unless boolTimerChangeSource is set, loaded through LoadPOIs. The map page is hidden while
' the tree is rebuilt, and the badge finally shows how many rows were added.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports DotSpatial.Projections
Imports System.Text.RegularExpressions
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI.Controls
Imports cyneren.base
Imports GalriTix.Base
Imports DotSpatial.Topology

Partial Module ModFunctions

    '//Funktion, die die Suche in der Kartendatenbank durchführt
    Public Sub LoadKarteninfos()
        Dim cmd_SQL As New SqlCommand
        Dim rs_SQL As SqlDataReader = Nothing
        Dim strSQL As String
        ' Holds the module (column 0) of the previously added row, so later rows can tell whether
        ' they belong under the same parent node.
        Dim strGruppenZwischenspeicher As String = ""
        Dim i As Integer

        Thread_FlushMemory()

        ' When boolUpdateParameter is set, the saved list comes from the GalriTix_Update row.
        ' Otherwise it comes from the GalriTix_Open row.
        If boolUpdateParameter = True Then
            ' The user name is passed as a parameter, while the client ID is joined into the text;
            ' only the Values column (index 1) is read below.
            strSQL = "SELECT Parameter, [Values], [User], ClientID
            FROM tblGISShellParameter
            WHERE ([User] = @User) AND (ClientID = " & lngActClientID & ") AND (Parameter = 'GalriTix_Update')"

            Dim cmd As New SqlCommand(strSQL, conn_SQL)
            cmd.Parameters.AddWithValue("@User", Environment.UserName)
            rs_SQL = cmd.ExecuteReader()
            While rs_SQL.Read()

                ' Values holds entries separated by "|"; for example "A|B||A" adds A and B once
                ' each, because empty pieces and entries already in the list are skipped. The list
                ' is not cleared here, so entries already in it remain.
                Dim strKarteninfos() As String = Split(rs_SQL.GetValue(1), "|")

                For i = 0 To strKarteninfos.Count - 1
                    If Len(strKarteninfos(i)) > 0 Then
                        If lstCheckedKarteninfos.Contains(strKarteninfos(i)) = False Then
                            lstCheckedKarteninfos.Add(strKarteninfos(i))
                        End If
                    End If
                Next i

            End While
            rs_SQL.Close()
        Else
            strSQL = "SELECT Parameter, [Values], [User], ClientID
            FROM tblGISShellParameter
            WHERE ([User] = @User) AND (ClientID = " & lngActClientID & ") AND (Parameter = 'GalriTix_Open')"

            Dim cmd As New SqlCommand(strSQL, conn_SQL)
            cmd.Parameters.AddWithValue("@User", Environment.UserName)
            rs_SQL = cmd.ExecuteReader()
            While rs_SQL.Read()

                Dim strKarteninfos() As String = Split(rs_SQL.GetValue(1), "|")

                For i = 0 To strKarteninfos.Count - 1
                    If Len(strKarteninfos(i)) > 0 Then
                        If lstCheckedKarteninfos.Contains(strKarteninfos(i)) = False Then
                            lstCheckedKarteninfos.Add(strKarteninfos(i))
                        End If
                    End If
                Next i

            End While
            rs_SQL.Close()
            '//0 ChecState in Datenbank
            If lstCheckedKarteninfos.Count = 1 And boolTimerChangeSource = False Then
                '//Falls alle Layer aus sind, Zurücksetzen des Sources
                boolUpdateParameter = True
            End If
        End If

        '//SQL-Statement 
        strSQL = "SELECT Modul, Title, ClientID, MarkerArt, MAX(DISTINCT MarkerColor) AS Expr2, Modul AS Expr1
        FROM tblGISKartenInfos
        GROUP BY Modul, Title, ClientID, MarkerArt, [User], State
        HAVING (Title  Like '%' + @Search + '%') AND (ClientID = " & lngActClientID & ") AND ([User] = @User) OR (Title  Like '%' + @Search + '%') AND (ClientID = " & lngActClientID & ") AND (State = 'public')
        ORDER BY Modul, Title"

        ' AND binds before OR, so both branches require the title to contain the search text and
        ' the active client; a row then matches if it belongs to the user or has State 'public'.
        ' Grouping also by User and State can return the same title more than once. Columns used
        ' below: 0 Modul, 1 Title, 3 MarkerArt, 4 colour, 5 Modul again.
        Dim cmd_SQL_Kartenifos = New SqlCommand(strSQL, conn_SQL)
        ' A Nothing search text becomes "", so the pattern becomes '%%' and matches every title.
        cmd_SQL_Kartenifos.Parameters.AddWithValue("@Search", If(strFlexiSearchText, ""))
        cmd_SQL_Kartenifos.Parameters.AddWithValue("@User", Environment.UserName)
        rs_SQL = cmd_SQL_Kartenifos.ExecuteReader()

        '------------
        'Neues -> 07.12.2017
        '------------

        Dim tviewItemParent As TreeViewItem = Nothing
        ' Counts every tree row added; the total is shown on the badge at the end.
        Dim intTotalState As Long = 0

        ' strBefore and ButtonBefore hold the title and marker type of the last row that got its
        ' own entry, so later rows can be compared with it.
        Dim strBefore As String = ""
        Dim ButtonBefore As Byte = 0

        ' Always points at the label of the last created row, so later rows can prefix "*" to it.
        Dim txt_Temp As New TextBlock

        Dim bytState As Byte = 0

        ' The map page stays hidden while the tree is rebuilt; DoEvents lets pending window
        ' messages run before the rebuild starts.
        Member_Page_Gmap.Visibility = Windows.Visibility.Hidden
        System.Windows.Forms.Application.DoEvents()

        ' The tree and lstCheckboxes are emptied so each call builds them from scratch; lstCboPois
        ' is not cleared here.
        Member_MainWindows.TV_Karteninfos.Items.Clear()

        lstCheckboxes.Clear()

        '//Füllen des Karteninfo-Treeview
        Dim j As Integer = 0
        While rs_SQL.Read()


            ' A row with the same module and title as the last entry but a different marker type
            ' creates no new checkbox; it only prefixes "*" to that label, so a title with three
            ' marker types shows "**Title". A repeat with the same marker type takes the Else
            ' branch and gets its own row.
            If strGruppenZwischenspeicher = rs_SQL.GetValue(0) And strBefore = rs_SQL.GetValue(1) And ButtonBefore <> rs_SQL.GetValue(3) Then
                '//Falls vorhandener Punkt einen neuen Markertyp besitzt, Markertyp an Titel anhängen
                txt_Temp.Text = "*" & txt_Temp.Text
            Else
                ' MarkerArt chooses the symbol drawn below: 1 a filled circle, 2 a filled
                ' rectangle, any other value an outlined rectangle.
                bytState = rs_SQL.GetValue(3)

                Dim stackpanelChildKarteninfos As New StackPanel
                stackpanelChildKarteninfos.Orientation = Orientation.Horizontal

                '//Hinzufügen einer CheckBox vor den Karteninfonamen
                Dim ck_temp As New CheckBox
                ' The checkbox Tag holds the title, which the checked-list lookups below use.
                ck_temp.Tag = rs_SQL.GetValue(1)
                ck_temp.Margin = New Thickness(0, 0, 5, 0)
                ck_temp.VerticalAlignment = VerticalAlignment.Center

                Dim strTag As String

                ' Only for Telematik does the tag stay shortened to the first two space-separated
                ' words, for example "Bus 12 Nord" gives "Bus 12".
                If rs_SQL.GetValue(5) = "Telematik" Then
                    If Split(CStr(rs_SQL.GetValue(1)), " ").Length > 1 Then
                        strTag = Split(CStr(rs_SQL.GetValue(1)), " ")(0) + " " + Split(CStr(rs_SQL.GetValue(1)), " ")(1)
                    Else
                        strTag = CStr(rs_SQL.GetValue(1))
                    End If
                ElseIf rs_SQL.GetValue(5) = "TelePOI" Then
                    If Split(CStr(rs_SQL.GetValue(1)), "(").Length > 1 Then
                        If IsNumeric(Split(CStr(rs_SQL.GetValue(1)), "(")(1).Split(")"c)(0)) Then
                            strTag = "(" + Split(CStr(rs_SQL.GetValue(1)), "(")(1).Split(")"c)(0) + ")"
                        ElseIf Split(CStr(rs_SQL.GetValue(1)), "(").Length > 2 Then
                            strTag = "(" + Split(CStr(rs_SQL.GetValue(1)), "(")(2).Split(")"c)(0) + ")"
                        End If
                    Else
                        strTag = CStr(rs_SQL.GetValue(1))
                    End If
                    ' Whatever the TelePOI branch derived, the tag used for the lookup ends up as
                    ' the full title.
                    strTag = CStr(ck_temp.Tag)
                Else
                    strTag = CStr(rs_SQL.GetValue(1))
                    strTag = CStr(ck_temp.Tag)
                End If

                ' A row starts checked when its tag is in the saved list; the full title is then
                ' added as well, so a Telematik entry saved as "Bus 12" is also found by its full
                ' title later.
                If lstCheckedKarteninfos.Contains(strTag) = True Then
                    ck_temp.IsChecked = True
                    lstCboPois.Add(ck_temp)

                    'Len = 1, Falls Text bereits aus Datenbank kommt
                    If Not lstCheckedKarteninfos.Contains(CStr(ck_temp.Tag)) Then
                        lstCheckedKarteninfos.Add(CStr(ck_temp.Tag))
                    End If

                    '//Falls unter anderem Reiter (bei Neustart) weitere Layer vorhanden, Laden zuerst in das Layerinfo-Dictionary
                    If Not boolTimerChangeSource Then
                        ' Loads the points for this title unless the update comes from the
                        ' source-change timer.
                        LoadPOIs(CStr(ck_temp.Tag))
                    End If
                Else
                    ck_temp.IsChecked = False
                End If

                ' Each click on the checkbox goes to CheckKarteninfos.
                AddHandler ck_temp.Click, AddressOf CheckKarteninfos

                lstCheckboxes.Add(ck_temp)

                stackpanelChildKarteninfos.Children.Add(ck_temp)

                ' Colour column; an empty value falls back to grey "#808080".
                ' ColorTranslator.FromHtml parses the hex string, and only its R, G and B are
                ' used.
                Dim hexfill As String = rs_SQL.GetValue(4)

                If Len(hexfill) = 0 Then hexfill = "#" & "808080"

                Dim border_temp As New Windows.Controls.Border

                '//Hinzufügen des Bezeichners hinter der Checkbox
                If bytState = "1" Then
                    'Kreis
                    border_temp.Height = 15
                    border_temp.Width = border_temp.Height
                    ' A corner radius equal to the 15-pixel height and width makes the border a
                    ' circle.
                    border_temp.CornerRadius = New CornerRadius(border_temp.Height)
                    border_temp.Background = New SolidColorBrush(Color.FromRgb(
                    System.Drawing.ColorTranslator.FromHtml(hexfill).R, System.Drawing.ColorTranslator.FromHtml(hexfill).G, System.Drawing.ColorTranslator.FromHtml(hexfill).B))
                    border_temp.BorderThickness = New Thickness(1)
                    border_temp.BorderBrush = Colors.Default_Black
                ElseIf bytState = "2" Then
                    '// Rechteck
                    border_temp.Height = 8
                    border_temp.Width = 15
                    border_temp.Background = New SolidColorBrush(Color.FromRgb(
                    System.Drawing.ColorTranslator.FromHtml(hexfill).R, System.Drawing.ColorTranslator.FromHtml(hexfill).G, System.Drawing.ColorTranslator.FromHtml(hexfill).B))
                    border_temp.BorderThickness = New Thickness(1)
                    border_temp.BorderBrush = Colors.Default_Black
                Else
                    border_temp.Height = 8
                    border_temp.Width = 15
                    ' Any other marker type gets no fill, only a 2-pixel outline in the row
                    ' colour.
                    border_temp.Background = Nothing
                    border_temp.BorderThickness = New Thickness(2)
                    border_temp.BorderBrush = New SolidColorBrush(Color.FromRgb(
                    System.Drawing.ColorTranslator.FromHtml(hexfill).R, System.Drawing.ColorTranslator.FromHtml(hexfill).G, System.Drawing.ColorTranslator.FromHtml(hexfill).B))
                    border_temp.VerticalAlignment = VerticalAlignment.Center
                End If

                stackpanelChildKarteninfos.Children.Add(border_temp)

                ' The label shows the full title, and txt_Temp now refers to it for later "*"
                ' prefixes.
                Dim txt_temp_id As New TextBlock With {.Text = CStr(rs_SQL.GetValue(1)), .FontSize = 12, .Margin = New Thickness(5), .VerticalAlignment = VerticalAlignment.Center}
                txt_temp_id.TextAlignment = TextAlignment.Left
                txt_Temp = txt_temp_id
                stackpanelChildKarteninfos.MinWidth = 295
                ' Right-clicking the row opens CreateContextMenu.
                AddHandler stackpanelChildKarteninfos.MouseRightButtonUp, AddressOf CreateContextMenu

                stackpanelChildKarteninfos.Children.Add(txt_temp_id)

                stackpanelChildKarteninfos.Tag = rs_SQL.GetValue(1)

                ' Rows arrive sorted by Modul, so a module different from the previous row's
                ' starts a new expanded parent node with the module as header.
                If strGruppenZwischenspeicher <> rs_SQL.GetValue(0) Then
                    '- Neuer Parent

                    Dim tviewItemParentNode As New TreeViewItem With {.IsExpanded = True, .Background = Member_MainWindows.TV_Karteninfos.Background, .Header = rs_SQL.GetValue(0), .FontWeight = FontWeights.Normal, .FontSize = 14}

                    '- Item, um den binder auch bei Suche zu verstecken, wenn kein Treffer vorhanden ist
                    Dim tviewChildItem As New TreeViewItem With {.Header = stackpanelChildKarteninfos, .Background = tviewItemParentNode.Background, .FontWeight = FontWeights.Normal, .Tag = stackpanelChildKarteninfos.Tag}

                    ' Double-clicking the row goes to TreeViewDoubleClick.
                    AddHandler tviewChildItem.MouseDoubleClick, AddressOf TreeViewDoubleClick

                    tviewItemParentNode.Items.Add(tviewChildItem)

                    Member_MainWindows.TV_Karteninfos.Items.Add(tviewItemParentNode)
                    intTotalState += 1
                    tviewItemParent = tviewItemParentNode
                Else
                    '- Stackpanel als Item
                    Dim tviewItem As New TreeViewItem With {.Header = stackpanelChildKarteninfos, .Background = tviewItemParent.Background, .FontWeight = FontWeights.Normal, .Tag = stackpanelChildKarteninfos.Tag}

                    ' Rows of the same module are added under the parent remembered in
                    ' tviewItemParent.
                    AddHandler tviewItem.MouseDoubleClick, AddressOf TreeViewDoubleClick

                    tviewItemParent.Items.Add(tviewItem)
                    intTotalState += 1
                End If

                ' Module, title and marker type are stored only when a row gets its own entry, so
                ' "*" merges compare against that entry.
                strGruppenZwischenspeicher = rs_SQL.GetValue(0)
                j += 1
                strBefore = rs_SQL.GetValue(1)
                ButtonBefore = rs_SQL.GetValue(3)
            End If
        End While
        rs_SQL.Close()

        ' After the tree is built the map page is shown again; the badge then gets intTotalState,
        ' where "*" merges add nothing.
        Member_Page_Gmap.Visibility = Windows.Visibility.Visible

        '//Setzen des StateButtons (Filter)
        Member_MainWindows.Bad_Badge_Einsatzdarstellung.Badge = intTotalState
    End Sub
End Module
