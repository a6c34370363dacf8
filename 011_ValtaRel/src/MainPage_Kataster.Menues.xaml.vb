' Handles menus and mouse events of the cadastre main page. Double-clicking a category element
' shows only that category's group box and checks only its checkbox. A menu toggle moves tab items
' between MTC and the side tab controls to switch layouts. The analysis menu items build grouped
' top-30 count queries over a per-client view and pass them to a helper for display. A list of
' measure IDs controls a counter border, and a lookup reads the task text for one object. The
' shared state is lstCheckboxesKategorien, lstMaßnahmenliste, strActKatasterShortName and the
' current client and user IDs from Mod_Funktionen.
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports cyneren.base

Partial Public Class MainPage_Kataster
    Inherits Page


    Private Sub UC_Kategorien_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)

        ' Follows a fixed element path: the content's child, its first child, then that child's
        ' second child, cast to CheckBox. The checkbox Tag holds the category name, so any change
        ' to the layout of UC_ElementAssigned breaks these indexes.
        Dim cBox As CheckBox = CType(sender, UC_ElementAssigned).Content.child.children(0).children(1)
        ShowKategorie(cBox.Tag)
    End Sub

    ''' <summary>
    ''' Makes one category exclusive. Each GroupBox among the page's logical children has its parent
    ''' Border shown if the header text matches and collapsed otherwise. A name that matches nothing
    ''' collapses all of them and unchecks all of the checkboxes.
    ''' </summary>
    Private Sub ShowKategorie(Kategoriename As String)

        For Each gbx As GroupBox In Mod_Funktionen.FindLogicalChildren(Of GroupBox)(Me)
            ' Header is read late-bound through .text, so it must be an object with a Text
            ' property. The cast on the next lines also requires every GroupBox parent to be a
            ' Border, or it throws.
            If gbx.Header.text = Kategoriename Then
                CType(gbx.Parent, Border).Visibility = Visibility.Visible
            Else
                CType(gbx.Parent, Border).Visibility = Visibility.Collapsed
            End If
        Next
        For i As Integer = 0 To lstCheckboxesKategorien.Count - 1

            Dim _cBox As CheckBox = lstCheckboxesKategorien.Item(i)
            ' Tag is an Object compared to a String, so this comparison runs through late binding.
            If _cBox.Tag = Kategoriename Then
                _cBox.IsChecked = True
            Else
                _cBox.IsChecked = False
            End If
        Next
    End Sub

    Private Sub UC_TextblockTitle_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' The inner first child of the section content is enabled together with the control
        ' itself.
        UC_Abschnitt.Content.children(0).IsEnabled = True
        UC_Abschnitt.IsEnabled = True
    End Sub

    Private Sub InteropAusfuellbericht()

        ' Obtains the external Access automation object for the current frontend path. When none
        ' comes back, neither the filter table nor the report runs.
        Dim _externAccessObject As Object = cyneren.base.GetValues.GetAccessObject(Mod_Funktionen.strActFrontendPath)
        If _externAccessObject IsNot Nothing Then
            ' The Flexi filter table is written before the external procedure is called.
            Me.UC_Flexi.SetFlexiFilterTable()
            Try
                With _externAccessObject
                    ' Calls the named procedure late-bound, with the module name and the current
                    ' user ID. Any exception it raises is caught and ignored.
                    .run("AusfuellberichtErstellen", "ValtaRel", Mod_Funktionen.lngActUserID)
                End With
            Catch ex As Exception
            Finally
                ' Runs in Finally so the reference is dropped whether or not the call succeeded.
                _externAccessObject = Nothing
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Switches between the two layouts only when the clicked item's IsChecked is False at click
    ''' time, so choosing the mode already active does nothing. The two mode items are assumed to
    ''' sit at index 0 and 1 of DDB_TabletMode, and the case is chosen by the header content text.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

        If CType(sender, MenuItem).IsChecked = False Then
            Dim UpperButton As MenuItem = DDB_TabletMode.Items(0)
            Dim lowerButton As MenuItem = DDB_TabletMode.Items(1)

            Select Case sender.header.content
                Case "Normal"
                    UpperButton.IsChecked = True
                    lblNormal.Foreground = clsThememanager.Default_Blue
                    lowerButton.IsChecked = False
                    lblDeveloper.Foreground = clsThememanager.Default_SlateGray

                    Me.UC_Flexi.Margin = New Thickness(0)
                    TabControl_Flexi.Margin = New Thickness(0)

                    ' Each tab item is removed from MTC before it is added elsewhere, because an
                    ' element can belong to only one items collection at a time.
                    MTC.Items.Remove(mti_Karte)
                    MTC.Items.Remove(mti_Media)
                    MTC.Items.Remove(mti_Aufträge)
                    MTC.Items.Remove(mti_Statistik)
                    MTC.Items.Remove(mti_Flexi)

                    ' The flexi tab sits alone in TabControl_Flexi, so its header is cleared.
                    mti_Flexi.Header = Nothing

                    TabControl_More.Items.Add(mti_Karte)
                    TabControl_More.Items.Add(mti_Media)
                    TabControl_More.Items.Add(mti_Aufträge)
                    TabControl_More.Items.Add(mti_Statistik)
                    TabControl_Flexi.Items.Add(mti_Flexi)
                    ' Star ratios split space 5:2, so the main column gets 5/7 of the width. The
                    ' rows on the next lines give the flexi row 2/7 of the height.
                    Col_1.Width = New GridLength(5, GridUnitType.Star)
                    Col_2.Width = New GridLength(2, GridUnitType.Star)



                    Row_Flexi.Height = New GridLength(2, GridUnitType.Star)
                    Row_Page.Height = New GridLength(5, GridUnitType.Star)

                    ' t holds the default value of UnderlinedType, its zero member, which resets
                    ' the flexi tab control's underline style.
                    Dim t As UnderlinedType
                    TabControl_Flexi.SetValue(TabControlHelper.UnderlinedProperty, t)
                    TabControl_Flexi.SelectedIndex = 0

                Case "mobile Ansicht"

                    UpperButton.IsChecked = False
                    lblNormal.Foreground = clsThememanager.Default_SlateGray
                    lowerButton.IsChecked = True
                    lblDeveloper.Foreground = clsThememanager.Default_Blue

                    ' Mobile layout: the flexi item moves to the front of MTC with a newly built
                    ' "» Flexi" header, and the other four items follow it.
                    TabControl_Flexi.Items.Remove(mti_Flexi)
                    MTC.Items.Insert(0, mti_Flexi)
                    Dim fclsStack As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(5, 7.5, 10, 7.5), .HorizontalAlignment = HorizontalAlignment.Left, .VerticalAlignment = VerticalAlignment.Center}
                    Dim fclsPfeil As New TextBlock With {.Text = "» ", .FontSize = "20", .Margin = New Thickness(0, -4, 0, -5), .Foreground = clsThememanager.Default_SlateGray}
                    Dim fclsText As New TextBlock With {.Text = "Flexi", .FontSize = "16", .FontWeight = FontWeights.Thin, .TextAlignment = TextAlignment.Center, .Foreground = clsThememanager.Default_SlateGray}

                    fclsStack.Children.Add(fclsPfeil)
                    fclsStack.Children.Add(fclsText)
                    mti_Flexi.Header = fclsStack

                    Me.UC_Flexi.Margin = New Thickness(0, 0, 0, 30)
                    TabControl_Flexi.Margin = New Thickness(0, -10, 0, 0)

                    ' Copies the underline style of TabControl_More into TabControl_Flexi through
                    ' the field TabItemFlexi_UnderLineType.
                    TabItemFlexi_UnderLineType = TabControl_More.GetValue(TabControlHelper.UnderlinedProperty)
                    TabControl_Flexi.SetValue(TabControlHelper.UnderlinedProperty, TabItemFlexi_UnderLineType)

                    TabControl_More.Items.Remove(mti_Karte)
                    TabControl_More.Items.Remove(mti_Media)
                    TabControl_More.Items.Remove(mti_Aufträge)
                    TabControl_More.Items.Remove(mti_Statistik)
                    MTC.Items.Add(mti_Karte)
                    MTC.Items.Add(mti_Media)
                    MTC.Items.Add(mti_Aufträge)
                    MTC.Items.Add(mti_Statistik)
                    ' Index 0 is the flexi tab that was just inserted at the front.
                    MTC.SelectedIndex = 0

                    ' A zero star width and height collapse the side column and the flexi row.
                    Col_2.Width = New GridLength(0, GridUnitType.Star)
                    Row_Flexi.Height = New GridLength(0, GridUnitType.Star)
            End Select

        End If


    End Sub



    Private Sub btnGeneration_Verlauf_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the history subpage through the lock screen for the current module.
        Mod_LockScreen.SwitchLockScreen(Mod_Funktionen.strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Verlauf.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Starts the own-note function for the current page object ID.
        Mod_Funktionen.MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub MI_Art_Click(sender As Object, e As RoutedEventArgs)
        ' Builds the 30 most frequent Objectart values with their counts. The view name is
        ' vw_Flexi plus the short name, an underscore and the client ID; for example, short name
        ' "K" and client 3 give vw_FlexiK_3. Grouping also by deleteUserID, with HAVING
        ' deleteUserID = 0, keeps only rows where it is 0. Descending count order makes TOP 30
        ' pick the largest groups.
        Dim strSQL As String
        Dim uc_Flexi As New UC_ElementAssigned_Functions
        Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
        strSQL = "SELECT TOP 30 " & strBaseView & ".Objectart, Count(" & strBaseView & ".Objectart) AS AnzahlvonObjectart
        FROM " & strBaseView & "
        GROUP BY " & strBaseView & ".Objectart, " & strBaseView & ".deleteUserID
        HAVING (((" & strBaseView & ".deleteUserID)=0))
        ORDER BY Count(" & strBaseView & ".Objectart) DESC"

        ' The work is queued on the dispatcher, so BuildAnalyse runs after the handler returns. It
        ' receives the value column, the count column, the display title, the target panel, the
        ' title block and the limit 30.
        Me.Dispatcher.InvokeAsync(
            Sub()
                Dim strLa As String = ""
                uc_Flexi.BuildAnalyse(strSQL, "Objectart", "AnzahlvonObjectart", "Objektart", SP_Analyse, TeBloAnalyseTitle, 30)

            End Sub)


    End Sub


    Private Sub MI_Ort_Click(sender As Object, e As RoutedEventArgs)
        Dim strSQL As String
        Dim uc_Flexi As New UC_ElementAssigned_Functions
        Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
        ' Same query pattern grouped by Abschnitt, shown under the title "Ort".
        strSQL = "SELECT TOP 30 " & strBaseView & ".Abschnitt, Count(" & strBaseView & ".Abschnitt) AS AnzahlvonAbschnitt
        FROM " & strBaseView & "
        GROUP BY " & strBaseView & ".Abschnitt, " & strBaseView & ".deleteUserID
        HAVING (((" & strBaseView & ".deleteUserID)=0))
        ORDER BY Count(" & strBaseView & ".Abschnitt) DESC"

        Me.Dispatcher.InvokeAsync(
            Sub()
                Dim strLa As String = ""
                uc_Flexi.BuildAnalyse(strSQL, "Abschnitt", "AnzahlvonAbschnitt", "Ort", SP_Analyse, TeBloAnalyseTitle, 30)

            End Sub)

    End Sub

    Private Sub MI_Kontrollart_Click(sender As Object, e As RoutedEventArgs)
        Dim strSQL As String
        Dim uc_Flexi As New UC_ElementAssigned_Functions
        Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
        ' Same query pattern grouped by KontrollArt.
        strSQL = "SELECT TOP 30 " & strBaseView & ".KontrollArt, Count(" & strBaseView & ".KontrollArt) AS AnzahlvonKontrollArt
        FROM " & strBaseView & "
        GROUP BY " & strBaseView & ".KontrollArt, " & strBaseView & ".deleteUserID
        HAVING (((" & strBaseView & ".deleteUserID)=0))
        ORDER BY Count(" & strBaseView & ".KontrollArt) DESC"


        Me.Dispatcher.InvokeAsync(
            Sub()
                Dim strLa As String = ""
                uc_Flexi.BuildAnalyse(strSQL, "KontrollArt", "AnzahlvonKontrollArt", "Kontrollart", SP_Analyse, TeBloAnalyseTitle, 30)

            End Sub)
    End Sub

    Private Sub MI_Kontrolleur_Click(sender As Object, e As RoutedEventArgs)
        Dim strSQL As String
        Dim uc_Flexi As New UC_ElementAssigned_Functions
        Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
        ' Same query pattern grouped by Kontrolleur.
        strSQL = "SELECT TOP 30 " & strBaseView & ".Kontrolleur, Count(" & strBaseView & ".Kontrolleur) AS AnzahlvonKontrolleur
        FROM " & strBaseView & "
        GROUP BY " & strBaseView & ".Kontrolleur, " & strBaseView & ".deleteUserID
        HAVING (((" & strBaseView & ".deleteUserID)=0))
        ORDER BY Count(" & strBaseView & ".Kontrolleur) DESC"

        Me.Dispatcher.InvokeAsync(
            Sub()
                Dim strLa As String = ""
                uc_Flexi.BuildAnalyse(strSQL, "Kontrolleur", "AnzahlvonKontrolleur", "Kontrolleur", SP_Analyse, TeBloAnalyseTitle, 30)

            End Sub)
    End Sub

    Private Sub MI_Generation_Click(sender As Object, e As RoutedEventArgs)
        Dim strSQL As String
        Dim uc_Flexi As New UC_ElementAssigned_Functions
        Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
        ' Same query pattern grouped by Akt_Generation, shown under the title "Generation".
        strSQL = "SELECT TOP 30 " & strBaseView & ".Akt_Generation, Count(" & strBaseView & ".Akt_Generation) AS AnzahlvonAkt_Generation
        FROM " & strBaseView & "
        GROUP BY " & strBaseView & ".Akt_Generation, " & strBaseView & ".deleteUserID
        HAVING (((" & strBaseView & ".deleteUserID)=0))
        ORDER BY Count(" & strBaseView & ".Akt_Generation) DESC"

        Me.Dispatcher.InvokeAsync(
            Sub()
                Dim strLa As String = ""
                uc_Flexi.BuildAnalyse(strSQL, "Akt_Generation", "AnzahlvonAkt_Generation", "Generation", SP_Analyse, TeBloAnalyseTitle, 30)

            End Sub)
    End Sub

#Region "Maßnahmenliste"
    ''' <summary>
    ''' The ID is added only if absent, so the list holds distinct IDs. The border is refreshed on
    ''' every call, including calls with a duplicate.
    ''' </summary>
    Public Sub AddMassnahme(AuftragsErinnID As Long)

        If lstMaßnahmenliste.Contains(AuftragsErinnID) = False Then
            lstMaßnahmenliste.Add(AuftragsErinnID)
        End If

        RefreshMassnahmenliste()

    End Sub

    ''' <summary>
    ''' The title shows the count; three IDs give "Maßnahmenliste (3)". An empty list collapses the
    ''' border.
    ''' </summary>
    Public Sub RefreshMassnahmenliste()
        If lstMaßnahmenliste.Count > 0 Then
            UCInfoBorder_Massnahmenliste.UC_Title = "Maßnahmenliste (" & lstMaßnahmenliste.Count & ")"
            UCInfoBorder_Massnahmenliste.Visibility = Visibility.Visible
        Else
            UCInfoBorder_Massnahmenliste.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub UCInfoBorder_Massnahmenliste_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' A click on the counter border opens the measures subpage.
        Mod_LockScreen.SwitchLockScreen(Mod_Funktionen.strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Massnahmenliste.xaml", True)
    End Sub

    ''' <summary>
    ''' Returns the task text with the object type and "(externObjectID)" removed, then trimmed. For
    ''' example, "Pruefung Baum (17)" with Objectart "Baum" and ID 17 becomes "Pruefung". Any error
    ''' is swallowed, so the result is an empty string when no row matches or the query fails.
    ''' </summary>
    Public Function GetAuftragstextFromKataster(AuftragsErinnID As Long, ObjectID As Long) As String
        Dim strAuftrag As String = ""

        Try
            Dim strBaseView As String = "vw_Flexi" & strActKatasterShortName & "_" & Mod_Funktionen.lngActClientID & ""
            Dim strSQL As String = "SELECT 
            trim(REPLACE(REPLACE(tblAuftragserinnerung.Auftrag, " & strBaseView & ".Objectart, ''), 
            '(' + CAST(" & strBaseView & ".externObjectID AS VARCHAR) + ')', '')) AS Auftrag, " & strBaseView & ".Objectart, " & strBaseView & ".externObjectID
            FROM tblAuftragserinnerung INNER JOIN " & strBaseView & " ON tblAuftragserinnerung.AuftragsErinnID = " & strBaseView & ".Auftrag
            WHERE " & strBaseView & ".ObjectID = @ObjectID AND tblAuftragserinnerung.AuftragsErinnID = @AuftragsErinnID"

            ' The view name is concatenated into the SQL text, while both IDs are passed as
            ' command parameters. The connection and command are disposed by Using.
            Using cn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1), cmd As New SqlClient.SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@ObjectID", ObjectID)
                cmd.Parameters.AddWithValue("@AuftragsErinnID", AuftragsErinnID)
                Using rd = cmd.ExecuteReader
                    While rd.Read
                        ' If several rows match, the last one read wins. A NULL value throws on
                        ' conversion and is swallowed, which keeps the earlier value.
                        strAuftrag = rd.Item("Auftrag")
                    End While
                End Using
            End Using
        Catch ex As Exception

        End Try

        Return strAuftrag

    End Function
#End Region

    ''' <summary>
    ''' Fills a late-bound POI settings object for tblObject keyed by ObjectID: it has XY and a geo
    ''' string, but no geo type and no coordinate conversion. Y is read from Laenge and X from
    ''' Breite. The same object is returned, typed as Object because the function declares no return
    ''' type.
    ''' </summary>
    Public Function Set_clsPOIInformations(clsInfos As Object)

        clsInfos.HasXY = True
        clsInfos.HasGeostring = True
        clsInfos.HasGeotype = False
        clsInfos.MustXYUmrechnen = False
        clsInfos.strMainTable = "tblObject"
        clsInfos.strMainIDField = "ObjectID"
        clsInfos.strTableField_Y = "Laenge"
        clsInfos.strTableField_X = "Breite"
        clsInfos.strTableField_Geostring = "GPSString"
        clsInfos.strTableField_GeoType = "ObjectGeography"

        Return clsInfos

    End Function


End Class
