' Loads the selected deployments from the flexible grid into the page and builds the damage
' (Schaden) panel for them. A selection change records the first selected TeleEinsatzID as the
' current deployment. It then loads statistics, point info and the chart without the map, and
' queues the damage cards and the media search on the dispatcher. Damage cards come from the
' per-deployment entries in DicSchadenInfos. Their dropdown menus pass IDs to click handlers
' through Tag strings, and the order-status submenu relies on DicAuftraegeStatus having been
' filled by FillAuftragsstatus first. Map overlays for each deployment use the "Karteninfo_"
' prefix and are toggled by checkboxes in SP_MultiObjects.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Esri.ArcGISRuntime.UI
Imports cyneren.base

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

#Region "Propertys & Klassen"



    '   Klasse

#End Region

#Region "Controls"
#End Region

    Public Function BreakDownSource(Source As String) As String
        BreakDownSource = ""
        Dim strSQL, Result As String
        If boolTerminal = False Then Exit Function

        Try

            ' Joins the user through personnel details to the deployment crew, so only deployments
            ' whose driver personnel number belongs to lngActUserID are returned, limited to
            ' status "Unbestätigt".
            strSQL = "SELECT vw_TeleEinsatzDaten.TeleEinsatzID
            FROM (tblPersonaldetails INNER JOIN tblUser ON tblPersonaldetails.NTUser = tblUser.NTUser) INNER JOIN (vw_TeleEinsatzDaten INNER JOIN vw_TeleEinsatzPersonal ON vw_TeleEinsatzDaten.TeleEinsatzID = vw_TeleEinsatzPersonal.TeleEinsatzID) ON tblPersonaldetails.[Pers Nr] = vw_TeleEinsatzPersonal.FahrerPersNr
            WHERE (((tblUser.UserID)=@UserID) AND ((vw_TeleEinsatzDaten.EinsatzStatusTyp)=@Typ))"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd = New SqlCommand(strSQL, SQLConn)
                    SQLCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    SQLCmd.Parameters.AddWithValue("@Typ", "Unbestätigt")
                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                        Do While SQLReader.Read
                            ' VB concatenation treats the initial Nothing as an empty string, so
                            ' rows 12 and 15 build "12,15,".
                            Result = Result & SQLReader("TeleEinsatzID") & ","
                        Loop
                    End Using
                End Using
            End Using

            ' Result stays Nothing when no row was read; "0" keeps the IN list non-empty so the
            ' rewritten SQL stays valid.
            If IsNothing(Result) = False Then
                If Result.EndsWith(",") = True Then Result = Result.Substring(0, Result.Length - 1)
            Else
                Result = "0"
            End If
            ' Replace rewrites every occurrence, e.g. "WHERE ID=@EinsatzID" becomes "WHERE ID IN
            ' (12,15)".
            Return Replace(Source, "=@EinsatzID", " IN (" & Result & ")")

        Catch ex As Exception
        End Try

    End Function

    ' !!!!!!!!!!!!!!!!!!!!!!!   MENÜ !!!!!!!!!!!!!!!!!!!!!!!!
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' boolAllowChanges is true only while this handler runs. Every early GoTo lands on the
        ' ende label, which resets it, so no exit path leaves it set.
        Dim ListEinsatzPersonal As List(Of String)

        boolAllowChanges = True

        ' While this flag is set, the selection change is ignored apart from the flag reset at the
        ' end.
        If boolDontAllowSelectionChange = True Then GoTo ende
        If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = True Then GoTo ende

        ' Outside Stramot mode the selected IDs are written as the user's filter first, so this
        ' still happens for selections larger than five.
        If boolStramot = False Then
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                WriteInFlexiFilterIDUser(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, SQLConn, True)
            End Using
        End If

        If MainPagePropertys.DGFlexi.SelectedItems.Count > 5 Then GoTo ende   ' bei mehr als 5 Einsätzen wird nicht navigiert

        lngActTeleGPSID = 0
        ' SelectedItem is the first row of the selection, so with several rows selected only that
        ' one becomes lngActID.
        MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem("TeleEinsatzID")
        TeBoAdminTeleGPSID.Text = MainPagePropertys.lngActID

        ' Clears the remembered damage card so that SetSchaeden does not highlight a card from the
        ' previous deployment.
        ActSelectedSchadenBorder = Nothing
        SetLoadEinsatzButton(True)
        ' Loads everything except the map. The full load with map runs here only when
        ' boolLoadEinsatzDirect is set; otherwise Schaeden_MouseUp checks the load button's
        ' visibility and triggers the load later.
        LoadEinsatz_WithoutMap()

        If boolLoadEinsatzDirect = True Then
            LoadEinsatz()
        End If

        ' The list holds Kennzeichen then Personal, or nothing when no row was found or the query
        ' failed.
        ListEinsatzPersonal = GetPersonalAndKFZ(MainPagePropertys.lngActID)

        ' With fewer than two entries both values are cleared, so values from the previous
        ' deployment are not carried over.
        If ListEinsatzPersonal.Count > 1 Then
            strActKFZ = ListEinsatzPersonal(0)
            strActPersonal = ListEinsatzPersonal(1)
        Else
            strActKFZ = Nothing
            strActPersonal = Nothing
        End If

ende:

        boolAllowChanges = False
    End Sub

#Region "LoadEinsatz"

    '   Laden der Daten und erstellen des Menüs
    Public Sub SetSchaeden()
        ' Rebuilds the damage cards for every deployment selected in the grid, in Stramot mode
        ' only. Numbering restarts per deployment, so two deployments with two damages each give
        ' Schaden 1, Schaden 2, Schaden 1, Schaden 2.
        If boolStramot = False Then Exit Sub

        Dim MI_Main As MenuItem
        Dim Border As UC_ElementAssigned
        Dim MyID As Long
        Dim intSchaden As Integer

        Dim strTitle, strSub As String
        Dim strFullTitle As String
        Dim lngTeleGPSID, BisTeleGPSID, lngAuftragsID, i As Long
        Dim strBisSchadenzeit As String

        Dim lngMedienAnz As Long
        Dim ucInfoBorder As UC_InfoBorder

        SP_Schaeden.Children.Clear()

        ' One connection serves all status-color and media-count lookups inside the loop.
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            For i = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                ' The row's first column is used as the key into DicSchadenInfos; deployments
                ' without an entry add no cards.
                MyID = MainPagePropertys.DGFlexi.SelectedItems(i)(0)

                intSchaden = 1
                If DicSchadenInfos.ContainsKey(MyID) Then
                    For Each Item As SchadenInfo In DicSchadenInfos(MyID)

                        strTitle = "Schaden " & intSchaden
                        ' The subtitle joins the groups with " | " and then appends the remark,
                        ' e.g. groups A and B with remark X give "A | B | X".
                        strSub = String.Join(" | ", Item.Gruppen)

                        strFullTitle = Item.TeleBemerkung
                        If Len(strFullTitle) > 0 Then strSub = strSub & " | " & strFullTitle
                        lngTeleGPSID = Item.TeleGPSID
                        BisTeleGPSID = Item.BisTeleGPSID
                        lngAuftragsID = Item.AuftragsErinnID

                        strBisSchadenzeit = MyID & " | " & Item.BisSchadenZeit

                        ' Search text for the card, stored on the content Tag further down. The
                        ' remark appears both inside strSub and on its own.
                        strFullTitle = strTitle & " " & strSub & " " & strFullTitle & " Auftrag " & lngAuftragsID & " " & strBisSchadenzeit

                        '   border (root) anlegen
                        Border = New UC_ElementAssigned With {
                        .UC_Title = strTitle,
                            .Tag = lngTeleGPSID,
                        .UC_SubTitle = strSub,
                        .Margin = New Thickness(0, 2.5, 5, 2.5),
                        .UC_ElementBackground = clsThememanager.Default_Red,
                        .UC_ShowMouseOverEffect = True,
                        .UC_IsEditDDBVisibility = Visibility.Visible
                    }

                        ' A card whose TeleGPSID Tag equals the previously selected card's Tag
                        ' gets a blue border, so the selection stays visible after a rebuild.
                        If IsNothing(ActSelectedSchadenBorder) = False Then
                            If Border.Tag = ActSelectedSchadenBorder.Tag Then
                                Border.UC_BorderBrush = clsThememanager.Default_Blue
                            End If
                        End If

                        '   Menüitems einfügen
                        MI_Main = New MenuItem With {.Header = "Ergänzungen hinzufügen",
                        .Tag = lngTeleGPSID & "|" & BisTeleGPSID,
                            .Icon = "Medien\Icons\add_16px.png",
                            .Template = FindResource("Template_DDBMenuItem")
                    }

                        ' This item's Tag carries "TeleGPSID|BisTeleGPSID" for
                        ' MIChangeErgaenzungen_Click, e.g. "501|507".
                        CType(Border.DDB, ItemsControl).Items.Add(MI_Main)
                        AddHandler MI_Main.Click, AddressOf MIChangeErgaenzungen_Click

                        '   Content einfügen
                        Dim sp_Main As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(0, 2.5, 0, 5)}

                        sp_Main.Children.Add(New TextBlock With {.Text = strBisSchadenzeit, .Margin = New Thickness(5, 0, 0, 0), .VerticalAlignment = VerticalAlignment.Center,
                        .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray_Subtitle})

                        Dim spInfos As New StackPanel With {.Orientation = Orientation.Horizontal, .VerticalAlignment = VerticalAlignment.Center}

                        ' A positive AuftragsErinnID means an order exists. Its status is shown as
                        ' a colored badge and a change-status submenu is added. Otherwise a
                        ' create-order item tagged with the TeleGPSID is added.
                        If lngAuftragsID > 0 Then
                            '   Auftragsinfo im Content ergänzen und Menüpunkt zur bearbeitunh hinzufügen
                            Dim AuftragStatus As String = Item.AuftrStatus
                            ucInfoBorder = New UC_InfoBorder With {.UC_Title = "Auftrag " & lngAuftragsID, .ToolTip = AuftragStatus, .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left}
                            ucInfoBorder.UC_ColorShema = cyneren.base.Colors.GetAuftragsColors(AuftragStatus, lngActClientID, SQLConn)
                            spInfos.Children.Add(ucInfoBorder)

                            Dim MI_Auftrag As New MenuItem With {.Header = "Auftragsstatus ändern", .Tag = lngAuftragsID, .Template = FindResource("Template_DDBMenuItem")}
                            ' Adds one submenu entry per known status, each tagged
                            ' "AuftragsID|Status".
                            SetAuftragsstatus(MI_Auftrag)
                            CType(Border.DDB, ItemsControl).Items.Add(MI_Auftrag)
                        Else
                            '   Menüpunkt anlegen und eventhandler einfügen
                            Dim MI_Auftrag As New MenuItem With {.Header = "Auftrag erstellen", .Tag = lngTeleGPSID, .Icon = "Medien\Icons\add_16px.png", .Template = FindResource("Template_DDBMenuItem")}
                            CType(Border.DDB, ItemsControl).Items.Add(MI_Auftrag)
                            AddHandler MI_Auftrag.Click, AddressOf MIAddAuftrag_Click
                        End If

                        '   Medienanzahl bilden und Info einfügen
                        lngMedienAnz = GetMedienAnz(lngTeleGPSID, SQLConn)
                        ' The media badge appears only when at least one attachment is counted.
                        If lngMedienAnz > 0 Then
                            Dim UC_Medieninfo As New UC_InfoBorder With {.UC_Title = "Medien (" & lngMedienAnz & ")", .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left}
                            UC_Medieninfo.UC_ColorShema = clsThememanager.Default_SlateGray
                            spInfos.Children.Add(UC_Medieninfo)
                            strFullTitle = strFullTitle & "Medien " & lngMedienAnz
                        End If

                        '   Infoborder für Fehlerhaften Schadpunkt einfügen
                        If boolAdminMode = True Then
                            ' The faulty-point badge is shown only in admin mode.
                            If Item.Fehlerhaft = True Then
                                Dim UC_Fehlerhafterinfo As New UC_InfoBorder With {.UC_Title = "Fehlerhafter Schadpunkt", .Margin = New Thickness(5, 2.5, 0, 2.5), .HorizontalAlignment = HorizontalAlignment.Left}
                                UC_Fehlerhafterinfo.UC_ColorShema = clsThememanager.Default_Yellow_Dark2
                                spInfos.Children.Add(UC_Fehlerhafterinfo)
                            End If
                        End If

                        sp_Main.Children.Add(spInfos)
                        Border.GrObjects.Children.Add(sp_Main)

                        '   Tag des Content überschreiben und für Suchfunktion verwenden
                        CType(Border.Content, Object).Tag = strFullTitle

                        ' Clicking a card selects its damage point through the TeleGPSID in the
                        ' card's Tag.
                        AddHandler Border.MouseUp, AddressOf Schaeden_MouseUp

                        SP_Schaeden.Children.Add(Border)

                        intSchaden += 1
                    Next
                End If
            Next
        End Using

#Region "NoData_Schaeden"
        ' With no cards, the no-data placeholder takes the place of the damage manager button and
        ' the search box.
        If SP_Schaeden.Children.Count = 0 Then
            UC_NoData_Schaeden.Visibility = Visibility.Visible
            btnSchadenmanager.Visibility = Visibility.Collapsed
            UC_Search.Visibility = Visibility.Collapsed
        Else
            UC_NoData_Schaeden.Visibility = Visibility.Collapsed
            btnSchadenmanager.Visibility = Visibility.Visible
            UC_Search.Visibility = Visibility.Visible
        End If
#End Region

        '   Titel anpassen
        MTISchaeden_Header.UC_Title = "Schäden (" & SP_Schaeden.Children.Count & ")"
    End Sub

    ''' <summary>
    ''' Counts attachment rows in tblDragAndDrop for this TeleGPSID within the current area and
    ''' client, and returns 0 when no row is read. It runs on the caller's connection instead of
    ''' opening its own.
    ''' </summary>
    Private Function GetMedienAnz(TeleGPSID As Long, SQLConn As SqlConnection) As Object
        Dim strSQL As String
        Dim lngAnz As Long
        strSQL = "SELECT Count(tblDragAndDrop.PrimaryKey) AS Anz
        FROM tblDragAndDrop
        WHERE (((tblDragAndDrop.AreaID) = @AreaID) AND ((tblDragAndDrop.ClientID) = @ClientID) AND ((tblDragAndDrop.ID) = @TeleGPSID))"

        Using SQLCmd As New SqlCommand(strSQL, SQLConn)
            SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCmd.Parameters.AddWithValue("@AreaID", MainPagePropertys.lngAreaID)
            SQLCmd.Parameters.AddWithValue("@TeleGPSID", TeleGPSID)
            Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()
                If SQLReader.Read Then lngAnz = SQLReader("Anz")
            End Using
        End Using
        Return lngAnz
    End Function

    Private Sub SetAuftragsstatus(MI_Main As MenuItem)

        '   Menü im Schaden anlegen
        Dim MI_Sub As MenuItem, MI_Sub_Child As TextBlock
        Dim MI_sp_Main As StackPanel
        Dim MI_Sub_Border As Border

        ' Adds one entry per status in DicAuftraegeStatus, read by index; an empty dictionary
        ' leaves the submenu empty.
        For i = 0 To DicAuftraegeStatus.Count - 1
            MI_sp_Main = New StackPanel With {.Orientation = Orientation.Horizontal}

            ' The status brush colors a 12x12 dot. A corner radius of 10 exceeds half the size, so
            ' the dot renders as a circle.
            MI_Sub_Border = New Border With {.Height = 12, .Width = 12, .Margin = New Thickness(0, 0, 10, 0), .CornerRadius = New CornerRadius(10), .Background = DicAuftraegeStatus.Values(i)}
            MI_sp_Main.Children.Add(MI_Sub_Border)

            MI_Sub_Child = New TextBlock With {.Text = DicAuftraegeStatus.Keys(i), .FontSize = 13, .VerticalAlignment = VerticalAlignment.Center, .Foreground = clsThememanager.Default_SlateGray, .FontWeight = FontWeights.SemiBold}
            MI_sp_Main.Children.Add(MI_Sub_Child)

            ' The status is appended to the parent's Tag, e.g. order 88 and status "Offen" give
            ' "88|Offen" for MIEditStatus_Click.
            MI_Sub = New MenuItem With {.Header = MI_sp_Main, .Tag = MI_Main.Tag & "|" & DicAuftraegeStatus.Keys(i), .FontWeight = FontWeights.Normal, .Foreground = clsThememanager.Default_SlateGray}
            MI_Main.Items.Add(MI_Sub)
            AddHandler MI_Sub.Click, AddressOf MIEditStatus_Click
        Next
    End Sub

    ''' <summary>
    ''' Loads the client's order-status values, sorted by value, into DicAuftraegeStatus, each with
    ''' its color. Keys already present are skipped, so repeated calls or duplicate rows add
    ''' nothing.
    ''' </summary>
    Private Sub FillAuftragsstatus()
        Dim strAuftragsstatus As String
        strSQL = "select FieldValue as Auftragsstatus from tblFieldValue where [Group]=@Group and ClientID=@ClientID order by FieldValue"
        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                SQLCmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCmd.Parameters.AddWithValue("@Group", "Auftragsstatus")
                Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()
                    Do While SQLReader.Read
                        strAuftragsstatus = SQLReader("Auftragsstatus")
                        If DicAuftraegeStatus.ContainsKey(strAuftragsstatus) = False Then DicAuftraegeStatus.Add(strAuftragsstatus, cyneren.base.Colors.GetAuftragsColors(strAuftragsstatus, 1001001, Nothing))
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds the flexible grid with the current module, source and DB object settings, passing
    ''' the current deployment ID along.
    ''' </summary>
    Public Sub RefreshFlexi()
        UC_Flexi.BuildGrid(strActModul, MainPagePropertys.lngSourceID, lngActDBObjectID, True, MainPagePropertys.lngActID)
    End Sub

    Private Sub Schaeden_MouseUp(sender As Object, e As MouseButtonEventArgs)
        '   Setzt die Auswahl des Objektes - sofern gefunden
        Dim lngTeleGPSID As Long
        ' The sender is the damage card, whose Tag holds its TeleGPSID; the member access is
        ' late-bound.
        lngTeleGPSID = sender.tag
        ' A visible load button means the deployment has not been fully loaded with the map, so it
        ' is loaded before the point is selected.
        If brd_LoadEinsatzButton.Visibility = Visibility.Visible Then
            LoadEinsatz()
        End If
        SetPOISelection(lngTeleGPSID, False)
    End Sub

    '   Personal zum akt. Einsatz laden, wenn sich der Einsatz geändert hat
    Private Function GetPersonalAndKFZ(TeleEinsatzID As Long) As List(Of String)
        ' Kennzeichen is added before Personal because the caller reads them in that order. Nz
        ' turns database nulls into Nothing. On error a message box is shown and the list may be
        ' returned empty.
        GetPersonalAndKFZ = New List(Of String)
        Try

            Dim strSQL As String = "SELECT Personal, Kennzeichen from vw_TeleEinsatzDaten where TeleEinsatzID=@TeleEinsatzID"
            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                    SQLCmd.Parameters.AddWithValue("@TeleEinsatzID", TeleEinsatzID)

                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader()
                        If SQLReader.Read Then
                            GetPersonalAndKFZ.Add(cyneren.base.Functions.Nz(SQLReader("Kennzeichen"), Nothing))
                            GetPersonalAndKFZ.Add(cyneren.base.Functions.Nz(SQLReader("Personal"), Nothing))
                        End If
                    End Using

                End Using
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Refreshes statistics, point info, chart, damage cards and media for lngActID without loading
    ''' the map.
    ''' </summary>
    Private Sub LoadEinsatz_WithoutMap()
        UC_NoData_Statistik.Visibility = Visibility.Collapsed

        '   Statistik füllen
        SetStatistik()

        '   Infoboxen
        SetPunktInfos(0)

        '   Chart
        SetLineChart(MainPagePropertys.lngActID)

        '   Schäden
        If boolStramot = True Then
            ' InvokeAsync queues these builds on the dispatcher, so they run after the current
            ' handler returns rather than inside it.
            Dispatcher.InvokeAsync(Sub()
                                       SetSchaeden()
                                   End Sub)
            '   Medien
            Dispatcher.InvokeAsync(Sub()
                                       ' In Stramot mode media are searched with ID 0; the other
                                       ' branch passes the current deployment ID.
                                       UC_Media.SearchMedia(MainPagePropertys.lngAreaID, 0, Nothing, TabControl_More, False, False, True)
                                   End Sub)
        Else
            Dispatcher.InvokeAsync(Sub()
                                       UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, Nothing, TabControl_More, False, False, True)
                                   End Sub)
        End If


        ' The multi-deployment checkboxes are removed and the panel is disabled and dimmed.
        SP_MultiObjects.Children.Clear()
        SP_MultiObjects.IsEnabled = False
        SP_MultiObjects.Opacity = 0.5

        '   Einsatzanalyse
        If TabControl_More.SelectedIndex = 4 Then
            ' Reruns the analysis by street when that title is shown or no title is set yet,
            ' otherwise the analysis by deployment type.
            If TeBloAnalyseTitle.Text = "nach Straßen (Top 30)" Or TeBloAnalyseTitle.Text = "" Then
                MI_Straße_Click(Nothing, Nothing)
            Else
                MI_Einsatzart_Click(Nothing, Nothing)
            End If
        End If

    End Sub


    '   Infos für Einsätze
    Public Sub AddMultiEinsatz(strTitle As String)
        ' Adds a checked checkbox per deployment. Its Tag is the title, which SetOpacityEinsätze
        ' uses to find the matching overlay.
        Dim TB As New TextBlock With {.Text = strTitle, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13}
        Dim CB As New CheckBox With {.IsChecked = True, .Tag = strTitle, .Margin = New Thickness(0, 2.5, 0, 2.5),
            .Content = TB, .FontSize = 13, .Foreground = clsThememanager.Default_SlateGray, .Background = clsThememanager.Default_Red}
        AddHandler CB.Click, AddressOf SetOpacityEinsätze
        SP_MultiObjects.Children.Add(CB)
    End Sub
    ''' <summary>
    ''' Shows or hides the overlay whose Id is "Karteninfo_" plus the checkbox Tag, e.g. title
    ''' "4711" toggles overlay "Karteninfo_4711". Visibility follows IsChecked; opacity is not
    ''' changed.
    ''' </summary>
    Private Sub SetOpacityEinsätze(sender As Object, e As RoutedEventArgs)
        Dim MOverlay As GraphicsOverlay
        For i As Integer = 0 To UC_Map.myMapView.GraphicsOverlays.Count - 1
            MOverlay = UC_Map.myMapView.GraphicsOverlays(i)

            If MOverlay.Id = "Karteninfo_" & sender.tag Then MOverlay.IsVisible = sender.ischecked
        Next
    End Sub
    Public Sub ClearMultiEinsatz()
        SP_MultiObjects.Children.Clear()
    End Sub


    ''' <summary>
    ''' Draws the geodata of the selected grid rows, keyed by TeleEinsatzID, into overlays named
    ''' with the same "Karteninfo_" prefix that SetOpacityEinsätze looks for.
    ''' </summary>
    Private Sub LoadGeodatenWithFlexi()
        SP_Sensorik.Children.Clear()
        If boolAllowUC_Map = True Then
            UC_Map.ShowGeodatenWithFlexi("TeleEinsatzID", MainPagePropertys.DGFlexi, "Karteninfo_")
            '   Abverbrauch
            FillDT_LastSensorik(MainPagePropertys.lngActID)

            ' boolChangeSliderValue is raised only around LoadEinsatzdaten and reset right after
            ' it.
            boolChangeSliderValue = True
            LoadEinsatzdaten()
            boolChangeSliderValue = False

        Else
            ' When the map is not allowed, the extra panel is disabled and the map's loading state
            ' is switched off.
            GrZusatz.IsEnabled = False
            UC_Map.SetUCMap_Loading(False)
        End If
    End Sub

End Class
