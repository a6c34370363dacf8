' Helpers shared by the WPF screens: marking search hits in tab pages, seeding default mail
' categories in SQL Server, building change-summary cards, resetting the main tab control, and
' loading and filling in Flexi SQL source text from the local SQLite database. Most routines take
' their context from global session state rather than from parameters. That state covers the
' active client, year, user, module, DB object and the server connection settings.
' MarkSearchFields removes old badges and highlights before setting new ones, so calling it again
' with another search text leaves no stale markers. CreateDTFromSP runs a given SQL text against
' SQL Server and returns the distinct rows.
Imports System.Data.SQLite
Imports System.Diagnostics.Eventing
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation
Imports System.Xml.Serialization
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports Syncfusion.Data
Imports Esri.ArcGISRuntime.Geometry
Imports System.Data.Common
Imports System.Data.Odbc
Imports Esri.ArcGISRuntime.Mapping.Popups
Imports System.Runtime.InteropServices
Partial Module Mod_Funktionen

    ''' <summary>
    ''' Makes three passes over the logical tree of depObject. The first resets custom tab headers,
    ''' the second strips badges from StackPanel tab headers, and the third marks matches again.
    ''' Section titles are recognised only by the Tag "TextBlockTitle_Search". Each such title must
    ''' sit directly in a StackPanel, because the casts below fail otherwise.
    ''' </summary>
    Public Sub MarkSearchFields(TeBloSearch As TextBox, depObject As DependencyObject)

        ' Every UC_TabItemHaeder loses its warning here, so after the third pass only tabs with a
        ' current hit show it.
        For Each item As UC_TabItemHaeder In FindLogicalChildren(Of UC_TabItemHaeder)(depObject)
            item.UC_ShowWarning = Visibility.Collapsed
        Next
        For Each txt As TextBlock In FindLogicalChildren(Of TextBlock)(depObject)
            ' The tab that encloses the TextBlock itself is kept as a fallback for when the lookup
            ' from its parent StackPanel finds no tab.
            Dim temp_Tab = MahApps.Metro.Controls.TreeHelper.TryFindParent(Of MetroTabItem)(txt)
            Dim MTI As MetroTabItem = Nothing
            If Not IsNothing(temp_Tab) Then
                MTI = temp_Tab
            End If
            If txt.Tag = "TextBlockTitle_Search" Then
                Dim temp_Tab2 = MahApps.Metro.Controls.TreeHelper.TryFindParent(Of MetroTabItem)(CType(txt.Parent, StackPanel))
                If IsNothing(temp_Tab2) Then
                    temp_Tab2 = MTI
                End If
                If Not IsNothing(temp_Tab2) Then
                    Dim L_Badged As New List(Of Badged)
                    ' The header is matched by the name of its type. Headers of any other type are
                    ' left untouched in this pass.
                    If temp_Tab2.Header.GetType.Name = "StackPanel" Then
                        Dim SP As StackPanel = temp_Tab2.Header
                        ' A StackPanel header with more than two children is treated as already
                        ' carrying a badge, because the third pass adds one only while the count
                        ' is at most two. Badges are gathered first and removed afterwards, since
                        ' removing while indexing over Children would shift positions and skip
                        ' elements.
                        If SP.Children.Count > 2 Then
                            For i = 0 To SP.Children.Count - 1
                                If SP.Children(i).GetType.Name = "Badged" Then
                                    L_Badged.Add(SP.Children(i))
                                End If
                            Next
                            For i = 0 To L_Badged.Count - 1
                                SP.Children.Remove(L_Badged(i))
                            Next
                        End If
                    End If
                End If
            End If

        Next
        For Each txt As TextBlock In FindLogicalChildren(Of TextBlock)(depObject)
            Dim txtContent = txt.Text
            Dim temp_Tab = MahApps.Metro.Controls.TreeHelper.TryFindParent(Of MetroTabItem)(txt)
            Dim MTI As MetroTabItem = Nothing
            If Not IsNothing(temp_Tab) Then
                MTI = temp_Tab
            End If
            If txt.Tag = "TextBlockTitle_Search" Then
                Dim SP As StackPanel = txt.Parent
                Dim txtTitle As TextBlock = SP.Children(0)
                Dim btnReset As Button
                If SP.Children.Count > 2 Then
                    If SP.Children(2).GetType.Name = "Button" Then
                        btnReset = SP.Children(2)
                    End If
                End If

                Dim temp_TabItem = MahApps.Metro.Controls.TreeHelper.TryFindParent(Of MetroTabItem)(SP)
                ' This is a case-insensitive substring test. InStr returns 1 for an empty search
                ' text, so an empty search also enters this branch and is handled by the Len
                ' check. Example: the search "adr" against "Adresse" compares against "adresse",
                ' finds "adr" at position 1 and marks the section.
                If InStr(txtContent.ToLower, TeBloSearch.Text.ToLower) > 0 Then
                    If Len(TeBloSearch.Text) > 0 Then
                        If IsNothing(temp_TabItem) Then
                            temp_TabItem = MTI
                        End If
                        If Not IsNothing(temp_TabItem) Then
                            If temp_TabItem.Header.GetType.Name = "StackPanel" Then
                                Dim SP2 As StackPanel = temp_TabItem.Header
                                ' At most one badge is added, because a header with more than two
                                ' children counts as badged already. The badge shows a magnifier
                                ' emoji on the same resource brush that colours the matched
                                ' section.
                                If SP2.Children.Count <= 2 Then

                                    Dim BageHeader As New Badged
                                    BageHeader.Badge = "🔍"
                                    BageHeader.BadgeBackground = Application.Current.FindResource("TextBoxTitleSearch_Header")
                                    BageHeader.BadgeFontSize = 7
                                    BageHeader.BadgeFontWeight = FontWeights.SemiBold
                                    SP2.Children.Add(BageHeader)
                                End If
                            ElseIf temp_TabItem.Header.GetType.Name = "UC_TabItemHaeder" Then
                                Dim UTIH As UC_TabItemHaeder = temp_TabItem.Header
                                UTIH.UC_ShowWarning = Visibility.Visible
                            End If
                        End If
                        ' Only visible sections get the highlight background, so hidden ones stay
                        ' uncoloured even when they match.
                        If SP.Visibility = Visibility.Visible Then
                            SP.Background = Application.Current.FindResource("TextBoxTitleSearch_Header")
                        End If
                    Else
                        ' For an empty search the tab's badges are removed and the highlight is
                        ' cleared, just as in the second pass.
                        If IsNothing(temp_TabItem) Then
                            temp_TabItem = MTI
                        End If
                        If Not IsNothing(temp_TabItem) Then
                            Dim L_Badged As New List(Of Badged)
                            If temp_TabItem.Header.GetType.Name = "StackPanel" Then
                                Dim SP2 As StackPanel = temp_TabItem.Header
                                If SP2.Children.Count > 2 Then
                                    For i = 0 To SP2.Children.Count - 1
                                        If SP2.Children(i).GetType.Name = "Badged" Then
                                            L_Badged.Add(SP2.Children(i))
                                        End If
                                    Next
                                    For i = 0 To L_Badged.Count - 1
                                        SP2.Children.Remove(L_Badged(i))
                                    Next
                                End If
                            End If
                        End If
                        SP.Background = Nothing
                    End If
                Else
                    ' A non-matching section only loses its highlight. The second pass already
                    ' removed the badges, so a tab keeps a badge only when some other section in
                    ' it matched.
                    SP.Background = Nothing
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Seeds five rows in tblMailKategorien for the active client: Privat/Privat,
    ''' Öffentlich/Öffentlich, Fest/Rechnungsversand, Fest/Auftragsstatuswechsel and Test/Test. Each
    ''' row is inserted only when its SELECT finds no row with the same visibility, category and
    ''' client, so repeated calls add nothing.
    ''' </summary>
    Public Sub InsertDefaultMailKategorien()
        Using SQL_Con = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSql = ""

            '1. Privat
            strSql = "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@Mailsichtbarkeit AND MailKategorie=@MailKategorie AND ClientID=@ClientID"

            Using Cmd As New SqlClient.SqlCommand(strSql, SQL_Con)
                ' ClientID is typed as Int. The two text parameters take their type from the
                ' string values given to AddWithValue.
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.AddWithValue("@Mailsichtbarkeit", "Privat")
                Cmd.Parameters.AddWithValue("@MailKategorie", "Privat")

                Using Rd As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    If Not Rd.HasRows Then
                        ' Text values carry their own single quotes while ClientID is passed bare.
                        ' Any category added here must use the same form for InsertInto.
                        Dim dicValues As New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Privat'"}, {"MailKategorie", "'Privat'"}, {"ClientID", lngActClientID}}
                        InsertInto("tblMailKategorien", dicValues, SQL_Con)
                    End If
                End Using
            End Using

            '2. Öffentlich
            strSql = "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@Mailsichtbarkeit AND MailKategorie=@MailKategorie AND ClientID=@ClientID"

            Using Cmd As New SqlClient.SqlCommand(strSql, SQL_Con)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.AddWithValue("@Mailsichtbarkeit", "Öffentlich")
                Cmd.Parameters.AddWithValue("@MailKategorie", "Öffentlich")

                Using Rd As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    If Not Rd.HasRows Then
                        Dim dicValues As New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Öffentlich'"}, {"MailKategorie", "'Öffentlich'"}, {"ClientID", lngActClientID}}
                        InsertInto("tblMailKategorien", dicValues, SQL_Con)
                    End If
                End Using
            End Using

            '3. Rechnungsversand
            strSql = "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@Mailsichtbarkeit AND MailKategorie=@MailKategorie AND ClientID=@ClientID"

            Using Cmd As New SqlClient.SqlCommand(strSql, SQL_Con)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                ' The SELECT parameters must match the inserted pair exactly; otherwise the check
                ' never finds the row and every call inserts a duplicate.
                Cmd.Parameters.AddWithValue("@Mailsichtbarkeit", "Fest")
                Cmd.Parameters.AddWithValue("@MailKategorie", "Rechnungsversand")

                Using Rd As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    If Not Rd.HasRows Then
                        Dim dicValues As New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Fest'"}, {"MailKategorie", "'Rechnungsversand'"}, {"ClientID", lngActClientID}}
                        InsertInto("tblMailKategorien", dicValues, SQL_Con)
                    End If
                End Using
            End Using

            '4. Auftragsstatuswechsel
            strSql = "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@Mailsichtbarkeit AND MailKategorie=@MailKategorie AND ClientID=@ClientID"

            Using Cmd As New SqlClient.SqlCommand(strSql, SQL_Con)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.AddWithValue("@Mailsichtbarkeit", "Fest")
                Cmd.Parameters.AddWithValue("@MailKategorie", "Auftragsstatuswechsel")

                Using Rd As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    If Not Rd.HasRows Then
                        Dim dicValues As New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Fest'"}, {"MailKategorie", "'Auftragsstatuswechsel'"}, {"ClientID", lngActClientID}}
                        InsertInto("tblMailKategorien", dicValues, SQL_Con)
                    End If
                End Using
            End Using

            '5. Test
            strSql = "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@Mailsichtbarkeit AND MailKategorie=@MailKategorie AND ClientID=@ClientID"

            Using Cmd As New SqlClient.SqlCommand(strSql, SQL_Con)
                Cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Cmd.Parameters.AddWithValue("@Mailsichtbarkeit", "Test")
                Cmd.Parameters.AddWithValue("@MailKategorie", "Test")

                Using Rd As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    If Not Rd.HasRows Then
                        Dim dicValues As New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Test'"}, {"MailKategorie", "'Test'"}, {"ClientID", lngActClientID}}
                        InsertInto("tblMailKategorien", dicValues, SQL_Con)
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds one card for a changed setting and appends it to WP_CheckChanges. The card is a white
    ''' rounded Border with a soft shadow, holding a thin green bar and a vertical panel with the
    ''' title above the value. Example: Title "Farbe", Kategorie "Layout" and Value "Rot" give the
    ''' header "Farbe (Layout)" with "Rot" below it in 18-point text.
    ''' </summary>
    Public Sub CreateChangesBorder(Kategorie As String, Title As String, Value As String, WP_CheckChanges As WrapPanel)
        Dim BoMain As New Border With {.BorderThickness = New Thickness(0),
                    .Margin = New Thickness(5, 5, 5, 5), .CornerRadius = New CornerRadius(2.5), .Background = clsThememanager.White}
        Dim DropShadow As New DropShadowEffect With {.BlurRadius = 5, .Color = clsThememanager.Color_BorderLine_Gray, .RenderingBias = RenderingBias.Performance, .ShadowDepth = 0}
        BoMain.Effect = DropShadow
        Dim SpMain As New StackPanel With {.Orientation = Orientation.Horizontal}
        Dim BoHeader As New Border With {.Width = 2.5, .CornerRadius = New CornerRadius(2.5), .Background = clsThememanager.Default_Green}
        ' MaxWidth 215 bounds the card's text column, and the title wraps at 200 inside it.
        Dim SpHeader_settings As New StackPanel With {.Orientation = Orientation.Vertical, .MaxWidth = 215}
        Dim TxtLbl_Header As New TextBlock With {.Text = Title, .MaxWidth = 200, .TextWrapping = TextWrapping.Wrap,
                            .TextAlignment = TextAlignment.Left,
                            .Margin = New Thickness(5, 2.5, 5, 0),
                            .FontSize = 11,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = Application.Current.FindResource("TextBox_Header"),
                            .VerticalAlignment = VerticalAlignment.Center}

        If Len(Kategorie) > 0 Then
            TxtLbl_Header.Text = TxtLbl_Header.Text & " (" & Kategorie & ")"
        End If
        SpHeader_settings.Children.Add(TxtLbl_Header)
        ' Only the exact strings "True" and "False" are shown as a Wingdings 2 glyph, green for
        ' True and red for False. The test is case-sensitive, so "true" or any other text is shown
        ' as written, wrapping at a width of 195.
        If Value = "False" Or Value = "True" Then
            If Value = "True" Then
                Dim TxtLbl_Value As New TextBlock With {.Text = "P", .FontFamily = New FontFamily("Wingdings 2"), .TextAlignment = TextAlignment.Left,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .FontSize = 18,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = clsThememanager.Default_Green,
                            .VerticalAlignment = VerticalAlignment.Center}
                SpHeader_settings.Children.Add(TxtLbl_Value)
            Else

                Dim TxtLbl_Value As New TextBlock With {.Text = "Î", .FontFamily = New FontFamily("Wingdings 2"), .TextAlignment = TextAlignment.Left,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .FontSize = 18,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = clsThememanager.Default_Red,
                            .VerticalAlignment = VerticalAlignment.Center}
                SpHeader_settings.Children.Add(TxtLbl_Value)
            End If
        Else

            Dim TxtLbl_Value As New TextBlock With {.Text = Value, .MaxWidth = 195, .TextAlignment = TextAlignment.Left,
                            .Margin = New Thickness(5, 2.5, 5, 2.5),
                            .FontSize = 18,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = Application.Current.FindResource("TextBox_Header"),
                            .VerticalAlignment = VerticalAlignment.Center,
                            .TextWrapping = TextWrapping.Wrap}
            SpHeader_settings.Children.Add(TxtLbl_Value)
        End If


        SpMain.Children.Add(BoHeader)
        SpMain.Children.Add(SpHeader_settings)
        BoMain.Child = SpMain
        WP_CheckChanges.Children.Add(BoMain)
    End Sub

    ''' <summary>
    ''' Switches the main window to its first tab and refreshes the portal page by calling its
    ''' button handler with null arguments. It then closes every tab whose Header is not the string
    ''' "_Startmenü". Tabs are collected first and removed afterwards, because removing inside the
    ''' index loop would shift the remaining items and skip some. Each item is cast to MetroTabItem,
    ''' so the tab control must hold only such items.
    ''' </summary>
    Public Sub ResetAndGoBackToStartMenu()
        MainWindow_Global.TabControl_Main.SelectedIndex = 0
        Page_Portal_Global.BtnRefresh_Click(Nothing, Nothing)
        Dim l_MetroTabitem_Close As New List(Of MetroTabItem)
        For i = 0 To MainWindow_Global.TabControl_Main.Items.Count - 1
            If Not "_Startmenü".Equals(MainWindow_Global.TabControl_Main.Items(i).header) Then
                Dim MT As MetroTabItem = MainWindow_Global.TabControl_Main.Items(i)
                l_MetroTabitem_Close.Add(MT)
            End If
        Next
        For i = 0 To l_MetroTabitem_Close.Count - 1
            MainWindow_Global.TabControl_Main.Items.Remove(l_MetroTabitem_Close(i))
        Next
    End Sub
    ''' <summary>
    ''' Reads the SQL text of a Flexi source from the local SQLite database and fills in its session
    ''' placeholders. When lngActSourceZusatzID is greater than 0, the text comes from
    ''' tblFlexiSourceZusatz by that id, and SourceID and the column choice are ignored. In the
    ''' Flexi module the active source id replaces the SourceID argument.
    ''' </summary>
    Public Function GetFlexiTableSource(SourceID As Long, ShowAllYears As Boolean) As String
        Dim strSourceContent As String = ""
        Dim UC As UC_Flexi = DicMainPages(lngActDBObjectID).getuc_flexi

        Dim lngOwnSourceID = SourceID
        Dim strSpalte As String = "Source"
        If strActModul = "Flexi" Then
            lngOwnSourceID = lngActSourceID
        End If
        ' The DeletedSource column is used only when show-deleted is on and the module name does
        ' not contain "Kataster". If reading the page properties throws, the catch leaves the
        ' column as Source.
        Try
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete Then
                If InStr(strActModul, "Kataster") = 0 Then
                    strSpalte = "DeletedSource"
                End If
            End If
        Catch
        End Try
        ' The id is concatenated into the SQL rather than passed as a parameter. Because it is a
        ' Long, only a number can appear there.
        Dim strSql = "SELECT " & strSpalte & "
        FROM tblFlexiSource
        WHERE FlexiSourceID = " & lngOwnSourceID
        Try
            If lngActSourceZusatzID > 0 Then
                strSql = "SELECT Source
                FROM tblFlexiSourceZusatz
                WHERE FlexiSourceZusatzID = " & lngActSourceZusatzID
            End If

            Using SQLite_Cone = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, , True)
                Using SQLite_Cmd As New SQLiteCommand(strSql, SQLite_Cone)
                    Using rd As SQLiteDataReader = SQLite_Cmd.ExecuteReader
                        ' Only the first column of the first row is read. If no row is found, the
                        ' content stays empty.
                        If rd.Read Then
                            strSourceContent = Nz(rd.GetValue(0))
                        End If
                    End Using
                End Using
            End Using


        Catch ex As Exception

        End Try
        Try
            ' Kataster modules show deleted rows by rewriting the text "deleteUserID=0" into
            ' "deleteUserID>0". The source must spell the filter exactly so, without spaces.
            If DicMainPages(lngActDBObjectID).MainPagePropertys.boolShowDelete Then
                If InStr(strActModul, "Kataster") > 0 Then
                    strSourceContent = Replace(strSourceContent, "deleteUserID=0", "deleteUserID>0")
                End If
            End If
        Catch

        End Try

        ' An empty result outside Kataster shows a message but still returns the empty string, so
        ' callers must handle "".
        If Len(strSourceContent) = 0 And InStr(strActModul, "Kataster") = 0 Then
            MsgBox("Source wurde nicht gefunden!")
        End If
        If InStr(strSourceContent, "@") > 0 Then
            ' With ShowAllYears only @ClientID is filled in, and the literal "=@Year" becomes
            ' "<>9999", so a year filter must be written exactly as "=@Year". Example:
            ' "ClientID=@ClientID AND Jahr=@Year" with client 3 becomes "ClientID=3 AND
            ' Jahr<>9999". @UserID and @DBObjectID are left unreplaced in this branch.
            If ShowAllYears Then
                strSourceContent = Replace(Replace(strSourceContent, "@ClientID", lngActClientID), "=@Year", "<>9999")
            Else
                ' Otherwise client, year, user and DB object are substituted from the session.
                ' Replace here matches case-sensitively, so placeholders must use this exact
                ' casing.
                strSourceContent = Replace(Replace(strSourceContent, "@ClientID", lngActClientID), "@Year", lngActYear)
                strSourceContent = Replace(Replace(strSourceContent, "@UserID", lngActUserID), "@DBObjectID", lngActDBObjectID)

                ' Any "@" still left is passed to the page's BreakDownSource, which is called
                ' twice. Its result is used only when it is non-empty. An exception keeps the
                ' partly filled text.
                If InStr(strSourceContent, "@") > 0 Then
                    Try
                        If Len(DicMainPages(lngActDBObjectID).BreakDownSource(strSourceContent)) > 0 Then
                            strSourceContent = DicMainPages(lngActDBObjectID).BreakDownSource(strSourceContent)
                            Exit Try
                        End If
                    Catch ex As Exception

                    End Try
                End If

            End If
        End If
        Return strSourceContent
    End Function

    Public Function CreateDTFromSP(Source As String) As DataTable
        Dim dtReturn As New DataTable With {.TableName = "DT"}
        Using SQL_Conn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Using SQL_Cmd As New SqlClient.SqlCommand(Source, SQL_Conn)
                SQL_Cmd.Parameters.AddWithValue("@intClientID", lngActClientID)
                SQL_Cmd.Parameters.AddWithValue("@intYear", lngActYear)
                Using SQL_DaDt As New SqlClient.SqlDataAdapter(SQL_Cmd)
                    SQL_DaDt.Fill(dtReturn)
                    dtReturn = dtReturn.DefaultView.ToTable(True)
                End Using
            End Using
        End Using
        Return dtReturn
    End Function

    ''' <summary>
    ''' Returns the position of the named column in the DataTable behind the grid, not its index in
    ''' DG.Columns. It returns -1 when there is no grid, no source or no matching name. ItemsSource
    ''' must be a DataView, because any other collection type makes the cast throw.
    ''' </summary>
    Public Function GetDGIndexByColumnName(DG As DataGrid, ColumnName As String) As Integer
        If IsNothing(DG) Then Return -1
        If IsNothing(DG.ItemsSource) Then Return -1
        Dim DatView As DataView = DG.ItemsSource
        Dim DatTable As DataTable = DatView.Table
        For i = 0 To DatTable.Columns.Count - 1
            If DatTable.Columns(i).ColumnName = ColumnName Then
                Return i
            End If
        Next
        Return -1
    End Function
End Module
