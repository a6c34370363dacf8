' Manages the object types ("ObjectArt" entries in tblFieldValue) of the current cadastre and
' client. LoadElements builds a card per entry, a debounced search box filters the cards, and the
' form on tab 1 creates or edits an entry. ByteStatus records which form mode is active (1 new, 2
' edit), and SaveData branches on it. Each card and its menu items share one tag list that the
' edit and delete handlers read by index. A save sets boolRefreshMainWindow so that Abort
' refreshes the main page's object-type data once.
Imports System.Data.SqlClient
Imports System.Threading
Imports cyneren.base
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class SubPage_Kataster_Objektarten
    ''' <summary>
    ''' Form mode. It stays 0 until btnNew_Click sets 1 (insert) or MI_Edit_Click sets 2 (update).
    ''' With any other value SaveData writes nothing but still reloads the list.
    ''' </summary>
    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Replaced by a fresh DispatcherTimer on every keystroke; this first instance is only ever
    ''' stopped, never started.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer
    ''' <summary>
    ''' Set after every successful save and cleared by Abort, so several saves lead to a single
    ''' refresh of the main page.
    ''' </summary>
    Dim boolRefreshMainWindow As Boolean
    ''' <summary>
    ''' SetHandler runs before LoadElements, so the search-box clearing inside LoadElements already
    ''' goes through TxtSearch_TextChanged.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        'Auswahl des ersten Tabs
        MATC.SelectedIndex = 0
        'Sets handler to controls
        SetHandler()
        'Load all Elements
        LoadElements()
    End Sub
    Private Sub SetHandler()
        'Textboxsearch
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub
    Private Sub LoadElements()
        ' The list is always rebuilt from scratch, which is why saving and deleting simply call
        ' this method again.
        SP_Elements.Children.Clear()
        'Clears search textbox
        UC_Search.Content.children(0).text = ""
        ' The With target is the BrushConverter that .ConvertFromString uses below for each row's
        ' colour.
        With New Media.BrushConverter
            Dim ctpEDI As ControlTemplate = FindResource("Template_DDBMenuItem_Edit")
            Dim ctpDEL As ControlTemplate = FindResource("Template_DDBMenuItem_Delete")
            'Loads available Tags
            strSQL = "SELECT FieldValueID, FieldValue, secondFieldValue, FieldIdentity
        FROM tblFieldValue
        WHERE [Group]=@GroupValue AND ClientID=@ClientID AND FieldValue > N''
        ORDER BY FieldValue"
            ' The query keeps only this client's rows of the group that have a non-empty
            ' FieldValue, sorted by name; blank names therefore never produce a card.
            Using conZMDB = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using cmdZMDB As New SqlCommand(strSQL, conZMDB)
                    With cmdZMDB.Parameters
                        .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        ' The group key is the cadastre short name plus "|ObjectArt", so a short
                        ' name "ABC" gives "ABC|ObjectArt". SaveData builds the same key, so saved
                        ' entries show up here.
                        .AddWithValue("@GroupValue", DicMainPages(lngActDBObjectID).strActKatasterShortName & "|ObjectArt")
                    End With
                    Using dtrZMDB = cmdZMDB.ExecuteReader
                        While dtrZMDB.Read
                            Dim strTitle As String = dtrZMDB("FieldValue")
                            ' TryCast yields Nothing for a DBNull colour, which then falls back to
                            ' the grey "#8e8e93".
                            Dim strBackGroundColor As String = TryCast(dtrZMDB("secondFieldValue"), String)
                            If String.IsNullOrWhiteSpace(strBackGroundColor) Then
                                strBackGroundColor = "#8e8e93"
                            End If
                            Dim BrushBackGround As SolidColorBrush
                            ' A stored colour string the converter cannot parse becomes
                            ' Colors.Gray instead of aborting the whole load.
                            Try
                                BrushBackGround = .ConvertFromString(strBackGroundColor)
                            Catch ex As Exception
                                BrushBackGround = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                            End Try
                            Dim UC As New UC_ElementAssigned With {
                                .UC_Title = strTitle,
                                .Margin = New Thickness(5, 2.5, 5, 2.5),
                                .UC_ElementBackground = BrushBackGround,
                                .UC_IsEditDDBVisibility = Visibility.Visible,
                                .UC_DDBEditText = "Bearbeiten",
                                .UC_ShowMouseOverEffect = True
                            }
                            With UC.ObjDDB
                                'Erstellen des Editeintrages
                                Dim MI_Edit = New Controls.MenuItem With {
                                    .Header = "Editieren",
                                    .Template = ctpEDI
                                }
                                .Items.Add(MI_Edit)
                                'Erstellen des Löscheintrages
                                Dim MI_Del = New Controls.MenuItem With {
                                    .Header = "Löschen",
                                    .Template = ctpDEL
                                }
                                .Items.Add(MI_Del)

                                ' Index order is fixed: 0 FieldValueID, 1 title, 2 colour, 3
                                ' FieldIdentity. MI_Edit_Click and MI_Delete_Click read these
                                ' indexes. The colour here is the defaulted value, so an entry
                                ' without a colour opens in the editor as "#8e8e93".
                                Dim tagValues As New List(Of String)
                                tagValues.Add(dtrZMDB("FieldValueID"))
                                tagValues.Add(strTitle)
                                tagValues.Add(strBackGroundColor)
                                tagValues.Add(dtrZMDB("FieldIdentity"))

                                'Edit
                                MI_Edit.Tag = tagValues
                                'Del
                                MI_Del.Tag = tagValues

                                'Userelement
                                UC.Tag = tagValues

                                AddHandler MI_Edit.Click, AddressOf MI_Edit_Click
                                AddHandler MI_Del.Click, AddressOf MI_Delete_Click

                                ' Clicking anywhere on the card also opens the editor. MouseUp
                                ' delivers a RoutedEventArgs subtype, and the card's own Tag holds
                                ' the same list the handler reads.
                                AddHandler UC.MouseUp, AddressOf MI_Edit_Click
                            End With

                            SP_Elements.Children.Add(UC)
                        End While
                    End Using
                End Using
            End Using
        End With
        ' Shows the no-data placeholder only for an empty list. The count label includes every
        ' card, filtered or not.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
    End Sub
    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs)
        Dim ColorPicker As New Forms.ColorDialog()
        Dim result As Boolean? = ColorPicker.ShowDialog() <> Forms.DialogResult.None
        If result Then
            ' A colour reported as "Black" leaves the button's current colour unchanged.
            If ColorPicker.Color.Name <> "Black" Then
                btnColor.Background = New SolidColorBrush(Media.Color.FromRgb(ColorPicker.Color.R, ColorPicker.Color.G, ColorPicker.Color.B))
            End If
        End If
    End Sub
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 1 makes SaveData run the duplicate check and insert path.
        ByteStatus = 1
        MATC.SelectedIndex = 1
        ResetFields()
    End Sub
    Private Sub ResetFields()
        ' Clears the form inputs. The button is then set to the default orange, which becomes the
        ' stored colour of a new entry unless the user picks another.
        SetFields_ResetSubPage(Ansicht_AnlegenEditieren)
        btnColor.Background = FindResource("Default_Orange")
    End Sub
    ''' <summary>
    ''' Releases the lock screen for this page. Only when a save happened since the last call does
    ''' it ask the main page to reload its object types.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        'Fenster zurücksetzen
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
        'Fon-Fenster aktualisieren bei Änderungen
        If boolRefreshMainWindow Then
            boolRefreshMainWindow = False
            DicMainPages(lngActDBObjectID).RefreshExtern_Objektart()
        End If
    End Sub
    Private Sub Reset(sender As Object, e As RoutedEventArgs)
        'Gehe zu Verwaltungsansicht
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub
    ''' <summary>
    ''' Debounce: every change stops the pending timer and starts a new one, 1 second for non-empty
    ''' text and zero for empty text. The Tick handler is attached only to the new timer, so a
    ''' stopped timer never fires.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Code to Async Search Text
        If IsNothing(TimerSearchFlexiFields) = False Then
            TimerSearchFlexiFields.Stop()
        End If
        'Sicherstellen, dass die Textbox nicht leer ist
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender,
                                                                       .Interval = New TimeSpan(0, 0, 0)}
        Else
            'Timer Initialisieren
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender,
                                                                      .Interval = New TimeSpan(0, 0, 1)}
        End If
        'Start Timer
        TimerSearchFlexiFields.Start()
        'Add Handler
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Stopping the timer first makes each debounce cycle run Search exactly once.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        'Stoppt Timer
        If IsNothing(TimerSearchFlexiFields) = False Then
            TimerSearchFlexiFields.Stop()
        End If
        'Suche starten
        Search()
    End Sub
    ''' <summary>
    ''' Case-insensitive substring match on title or subtitle. Empty search text makes InStr return
    ''' 1, so every card becomes visible again. The For Each cast relies on LoadElements adding only
    ''' UC_ElementAssigned children.
    ''' </summary>
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each UE_EntityState As UC_ElementAssigned In SP_Elements.Children
                'if search text is part of child
                If InStr(UE_EntityState.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or
                InStr(UE_EntityState.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    'showing found items
                    UE_EntityState.Visibility = Visibility.Visible
                Else
                    'collapse not found items
                    UE_EntityState.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Validates the form, then inserts or updates depending on ByteStatus, then reloads the list
    ''' and returns to tab 0.
    ''' </summary>
    Private Async Sub SaveData()
        'Prüft falsche Eingabewerte
        Dim str = CheckBeforeSave(Me)
        If Len(str) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", str, "Ok")
            Exit Sub
        End If

        'Lese Art aus
        Dim strFieldValueGroup As String = DicMainPages(lngActDBObjectID).strActKatasterShortName & "|ObjectArt"
        'Lese Name aus
        Dim strFieldValue As String = UC_Objektart.Content.children(0).text

        Using conZMDB = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            ' Insert path: it rejects a name already in use, then assigns the next FieldIdentity.
            If ByteStatus = 1 Then
                'Prüfen, ob die Objektart bereits existiert
                Dim strSQLCheck As String = "SELECT tblFieldValue.FieldValue
                    FROM tblFieldValue
                    GROUP BY tblFieldValue.[Group], tblFieldValue.ClientID, tblFieldValue.isDeleted, tblFieldValue.FieldValue
                    HAVING (((tblFieldValue.[Group])=@GrouFilter) AND ((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.isDeleted)=0) AND ((tblFieldValue.FieldValue)=@FieldValue))"

                Using cmdZMDB As New SqlCommand(strSQLCheck, conZMDB)

                    With cmdZMDB.Parameters
                        .AddWithValue("@GrouFilter", strFieldValueGroup)
                        .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        .AddWithValue("@FieldValue", strFieldValue)
                    End With
                    Using dtrZMDB = cmdZMDB.ExecuteReader
                        ' Any row means a non-deleted entry with the same name exists for this
                        ' group and client. The method leaves before writing, and the Using blocks
                        ' close the connection.
                        If dtrZMDB.HasRows = True Then
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", strFieldValue & " existiert bereits in diesem Kataster", "Ok")
                            Exit Sub
                        End If
                    End Using
                End Using


                ' Grouping by group and client with HAVING on both returns at most one row. The
                ' maximum also includes deleted rows, because this query does not filter on
                ' isDeleted.
                Dim strSQL As String = "SELECT Max(tblFieldValue.FieldIdentity) AS MaxvonFieldIdentity
                    FROM tblFieldValue
                    GROUP BY tblFieldValue.[Group], tblFieldValue.ClientID
                    HAVING (((tblFieldValue.[Group])=@GroupFilter) AND ((tblFieldValue.ClientID)=@ClientID))"
                ' Stays 0 when the group has no rows yet. Otherwise it is the maximum plus 1, so a
                ' maximum of 7 gives 8.
                Dim lngFieldIdentity As Long
                Using cmdRollen = New SqlCommand(strSQL, conZMDB)
                    With cmdRollen
                        .Parameters.AddWithValue("@GroupFilter", strFieldValueGroup)
                        .Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID

                        Using dtrRollen As SqlDataReader = .ExecuteReader
                            'höchste Kennung ermitteln
                            While dtrRollen.Read = True
                                lngFieldIdentity = dtrRollen("MaxvonFieldIdentity") + 1
                            End While
                        End Using
                    End With
                End Using
                ' The colour is stored as the brush's ToString text, in #AARRGGBB form, which
                ' BrushConverter parses back in LoadElements.
                SetFieldValue(btnColor.Background.ToString, strFieldValue, lngActClientID, lngFieldIdentity, 0, strFieldValueGroup, , , conZMDB)
            ElseIf ByteStatus = 2 Then
                ' Edit path: the row ID comes from the hidden field that MI_Edit_Click filled.
                ' Name and colour are written by two separate updates on the same connection.
                Dim lngFieldValueID As Long = UC_FieldValueID.Content.children(0).text
                UpdateFieldValue(lngFieldValueID, , , , , , , , , "FieldValue", strFieldValue, False, conZMDB)
                UpdateFieldValue(lngFieldValueID, , , , , , , , , "secondFieldValue", btnColor.Background.ToString, False, conZMDB)
            End If
        End Using
        'Aktualisieren der Auflistung
        boolRefreshMainWindow = True
        ' Reloading clears the search box and shows the new state before switching back to the
        ' list tab.
        LoadElements()
        MATC.SelectedIndex = 0
    End Sub


    ''' <summary>
    ''' After confirmation, it blocks deletion when any tblObject row of the current cadastre and
    ''' client references this entry. Objects reference it by FieldIdentity (tag index 3), but
    ''' deletion uses the FieldValueID (tag index 0).
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Objektart löschen", "Möchten Sie diese Objektart wirklich löschen?", "Ja", "Nein") Then
            Using conZMDB = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Dim lngObjectKatasterID As Long = DicMainPages(lngActDBObjectID).GetActObjectKatasterID

                'Check if ObjectArt was used, than delete not possible
                Dim strSQL As String = "SELECT tblObject.ObjectArtID
            FROM tblObject INNER JOIN tblObjectKataster ON tblObject.ObjectKatasterID = tblObjectKataster.ObjectKatasterID
            GROUP BY tblObject.ObjectArtID, tblObjectKataster.ObjectKatasterID, tblObjectKataster.ClientID
            HAVING (((tblObject.ObjectArtID)=@ObjectArtID) AND ((tblObjectKataster.ObjectKatasterID)=@KatasterID) AND ((tblObjectKataster.ClientID)=@ClientID))"

                Using cmdDBA As New SqlCommand(strSQL, conZMDB)

                    With cmdDBA.Parameters
                        ' Tag index 3 is the FieldIdentity, the value stored in
                        ' tblObject.ObjectArtID.
                        .AddWithValue("@ObjectArtID", sender.tag(3))
                        .Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        .AddWithValue("@KatasterID", lngObjectKatasterID)
                    End With
                    Using dtrDBA As SqlDataReader = cmdDBA.ExecuteReader
                        'prüfen ob Eintrag gefunden wurde
                        If dtrDBA.HasRows = True Then
                            'Objektart besitzt Count > 0 dann beléght und kann nicht entfernt werden
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Objektart kann nicht gelöscht werden, da diese bereits bebucht wurde!", "Ok")
                            Exit Sub
                        End If
                    End Using
                End Using
                ' Deletes by FieldValueID. This path does not set boolRefreshMainWindow.
                Functions.DeleteFieldValue(sender.tag(0), "", "", "", "", "", "", "", "", conZMDB)
            End Using
            LoadElements()
        End If
    End Sub
    ''' <summary>
    ''' The sender is either the edit menu item or the card itself; both carry the same tag list
    ''' from LoadElements.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        ' Mode 2 makes SaveData update the row whose ID is written into UC_FieldValueID below.
        ByteStatus = 2
        MATC.SelectedIndex = 1
        'Setzt  Daten in die Textfelder
        UC_Objektart.Content.children(0).text = sender.tag(1)
        UC_FieldValueID.Content.children(0).text = sender.tag(0)
        'set Color
        If Len(sender.tag(2)) > 0 Then
            Dim Color As SolidColorBrush = New Media.BrushConverter().ConvertFromString(sender.tag(2))
            btnColor.Background = Color
        End If
    End Sub
End Class
