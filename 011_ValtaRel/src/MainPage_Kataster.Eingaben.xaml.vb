' Handles data entry on the cadastre page. It tracks unsaved edits in the master data and control
' data tabs, switches the save and abort buttons to match, and caches which control fields are
' flagged as current for an object. Each edit handler compares a field's value with its original
' in DicKatasterIDFields and keeps only the differing values in DicCheckChanges. ShowSaveButton is
' the single place that swaps the button sets and locks or unlocks the flexi grid. CheckIsActual
' fills its per-object cache on demand through FillIsActual_ActObjectID. A dispatcher timer delays
' map redraws when several grid rows are selected.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base
Imports System.Globalization.CultureInfo
Imports MahApps.Metro.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainPage_Kataster
    Inherits Page

    ''' <summary>
    ''' Reads every control-field row of one object in the current cadastre from SQL Server,
    ''' skipping deleted objects. It stores them in DicIsActual as
    ''' "ObjectID|FieldID|Generation|isActual" strings, the form that CheckIsActual splits. Rows are
    ''' grouped by consecutive ObjectID, and a key already in the dictionary is never overwritten.
    ''' </summary>
    Public Sub FillIsActual_ActObjectID(ByVal ObjectID As Long)
        Dim lstVorObjectID As New List(Of String)
        ' -1 means no row has been read yet, so the first row always starts the list.
        Dim lngVorObjectID As Long = -1

        Dim strSQL As String = "SELECT tblObject.ObjectID, tblObjectKontrollDetail.ObjectKontrollFieldID, tblObjectkontrolle.Generation, tblObjectKontrollRelation.isActual 
        FROM ((tblObjectKontrollRelation 
        INNER JOIN tblObjectKontrolle ON tblObjectKontrollRelation.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID)
        INNER JOIN tblObjectKontrollDetail ON tblObjectKontrollRelation.ObjectkontrollDetailID = tblObjectKontrollDetail.ObjectKontrollDetailID) 
        INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID 
        WHERE (tblObject.ObjectKatasterID = @ObjectKatasterID) AND (tblObject.deleteUserID = 0) AND (tblObject.ObjectID = @ObjectID) 
        ORDER BY tblObject.ObjectID"

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLComm As New SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.AddWithValue("@ObjectKatasterID", ActObjectKatasterID)
                SQLComm.Parameters.AddWithValue("@ObjectID", ObjectID)
                Using SQLReader As SqlDataReader = SQLComm.ExecuteReader
                    Do While SQLReader.Read
                        Dim lngActObjectID As Long = SQLReader.GetValue(0)
                        Dim strCommand As String = SQLReader.GetValue(0).ToString & "|" & SQLReader.GetValue(1).ToString & "|" & SQLReader.GetValue(2).ToString & "|" & SQLReader.GetValue(3).ToString

                        ' A row for the same object as the previous one is appended. A new
                        ' ObjectID stores the collected list and starts a fresh one. Because the
                        ' query filters on one ObjectID, all rows normally fall into a single
                        ' group.
                        If lngVorObjectID = -1 OrElse lngVorObjectID = lngActObjectID Then
                            lstVorObjectID.Add(strCommand)
                        Else

                            If Not DicIsActual.ContainsKey(lngVorObjectID) Then
                                DicIsActual.Add(lngVorObjectID, lstVorObjectID)
                            End If

                            lstVorObjectID = New List(Of String) From {strCommand}

                        End If
                        lngVorObjectID = lngActObjectID
                    Loop
                End Using
            End Using
        End Using

        ' Stores the last group once the reader is done. With no rows nothing is added, so
        ' CheckIsActual finds no key and returns False.
        If lstVorObjectID.Count > 0 Then
            If Not DicIsActual.ContainsKey(lngVorObjectID) Then
                DicIsActual.Add(lngVorObjectID, lstVorObjectID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tells whether a control field of an object is flagged isActual in a given generation.
    ''' Generation 1 or lower returns False without any query. The cache holds only the object asked
    ''' for last. Asking about another object clears it and reloads, so alternating between two
    ''' objects queries the database on every call.
    ''' </summary>
    Private Function CheckIsActual(ByVal objectID As Long, ByVal kontrollFieldID As Long, ByVal generation As Long) As Boolean

        If generation <= 1 Then
            Return False
        Else

            ' An empty cache means this is the first load. A cache holding another object is
            ' dropped, so the dictionary only ever carries the current object.
            If DicIsActual.Count = 0 Then
                FillIsActual_ActObjectID(objectID)
            ElseIf Not DicIsActual.ContainsKey(objectID) Then
                DicIsActual.Clear()
                FillIsActual_ActObjectID(objectID)
            End If

            If Not DicIsActual.ContainsKey(objectID) Then
                Return False
            Else

                ' Returns True when any cached row has this field ID and generation and its
                ' fourth part, the isActual flag, is True.
                For Each s As String In DicIsActual(objectID)
                    ' Example: the entry "42|7|3|True" with kontrollFieldID 7 and generation 3
                    ' returns True, while field 8 or generation 2 skips it. The match is done on
                    ' strings, so the IDs must equal their ToString form.
                    Dim splitStr() As String = s.Split(New Char() {"|"c})
                    If splitStr.Length >= 4 AndAlso
                    splitStr(1) = kontrollFieldID.ToString AndAlso
                    splitStr(2) = generation.ToString AndAlso
                    String.Equals(splitStr(3), Boolean.TrueString, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next

                Return False

            End If

        End If

    End Function

    ''' <summary>
    ''' All four master data handlers do nothing while MainPagePropertys.boolAllowChanges is True.
    ''' Otherwise they mark the master data as changed.
    ''' </summary>
    Public Sub DatePicker_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        ChangeKopfdaten()

    End Sub

    Private Sub DatePicker_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        ChangeKopfdaten()
    End Sub

    Private Sub Txt_KopfdatenTextChanged(sender As Object, e As TextChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub

        ChangeKopfdaten()

    End Sub

    Private Sub Cbo_KopfdatenSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub

        ChangeKopfdaten()

    End Sub

    ''' <summary>
    ''' Marks the master data as edited. It shows save and abort, greys out and disables the control
    ''' data tab so both tabs cannot be edited at once, and sets boolChangeKopfdaten, which KP_Leave
    ''' checks. Nothing happens while the delete view is shown.
    ''' </summary>
    Private Sub ChangeKopfdaten()
        If MainPagePropertys.boolShowDelete Then Exit Sub
        ShowSaveButton(True)

        MTI_Kontrolldaten.IsEnabled = False
        MTI_Kontrolldaten.Opacity = 0.5

        boolChangeKopfdaten = True

    End Sub

    ''' <summary>
    ''' Focus leaving the master data tab while its changes are unsaved makes the save button blink.
    ''' LostFocus also comes from each control inside the tab, so only a focus outside it counts.
    ''' </summary>
    Private Sub KP_Leave(sender As Object, e As RoutedEventArgs)
        If MTI_Kopfdaten.IsKeyboardFocusWithin OrElse Not boolChangeKopfdaten Then Exit Sub
        SetBlinkObject(clsThememanager.Color_Default_Red, btnSave, 1)
    End Sub

    ''' <summary>
    ''' The same for the control data tab and its unsaved field changes (DicCheckChanges).
    ''' </summary>
    Private Sub F2_Leave(sender As Object, e As RoutedEventArgs)
        If MTI_Kontrolldaten.IsKeyboardFocusWithin OrElse DicCheckChanges.Count = 0 Then Exit Sub
        SetBlinkObject(clsThememanager.Color_Default_Red, btnSave, 1)
    End Sub

    ''' <summary>
    ''' Tracks changes to a date field in the control data. The field's key is the Tag of the
    ''' VirtualizingStackPanel three parents up. That key indexes both DicKatasterIDFields, which
    ''' holds the loaded values, and DicCheckChanges, which holds pending values. A value that
    ''' differs from the loaded one is added or updated, and a value set back to the loaded one is
    ''' removed. Fields whose tag has no loaded value are not tracked.
    ''' </summary>
    Private Sub DP_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As Object = sender
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent.Parent.Parent

        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            If Not changedObject.Text = DicKatasterIDFields.Item(changedVSP.Tag) Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.Text)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.Text
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If
        End If

        ' The save button stays visible while any field anywhere still differs from its loaded
        ' value.
        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Does the same for the time picker, comparing SelectedDateTime with the loaded value through
    ''' late binding.
    ''' </summary>
    Private Sub DP_SelectedTimeChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of DateTime?))
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As Object = sender
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent.Parent.Parent

        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            If Not changedObject.SelectedDateTime = DicKatasterIDFields.Item(changedVSP.Tag) Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.SelectedDateTime)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.SelectedDateTime
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If
        End If

        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Example: loaded text "A" and typed "AB" adds the entry "AB", so the count is 1 and save is
    ''' shown. Typing back to "A" removes the entry, and save hides again if no other field differs.
    ''' </summary>
    Private Sub Txt_TextChanged(sender As Object, e As TextChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As Object = sender
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent.Parent.Parent
        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            If Not changedObject.Text = DicKatasterIDFields.Item(changedVSP.Tag) Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.Text)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.Text
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If
        End If

        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Toggle switches sit directly in the panel, so the tag comes from the immediate parent. The
    ''' loaded value is converted to Boolean before it is compared with IsOn.
    ''' </summary>
    Private Sub TS_Toggled(sender As Object, e As RoutedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As ToggleSwitch = CType(sender, ToggleSwitch)
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent
        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            Dim oldBoolValue As Boolean = DicKatasterIDFields.Item(changedVSP.Tag)
            If Not changedObject.IsOn = oldBoolValue Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.IsOn)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.IsOn
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If

        End If

        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same comparison to the text of a combo box.
    ''' </summary>
    Private Sub Cbo_TextChanged(sender As Object, e As TextChangedEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As Object = sender
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent.Parent.Parent
        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            If Not changedObject.Text = DicKatasterIDFields.Item(changedVSP.Tag) Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.Text)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.Text
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If
        End If

        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Runs the same comparison on every key release in a combo box.
    ''' </summary>
    Private Sub Cbo_KeyUp(sender As Object, e As KeyEventArgs)
        If MainPagePropertys.boolAllowChanges Then Exit Sub
        Dim changedObject As Object = sender
        Dim changedVSP As VirtualizingStackPanel = changedObject.Parent.Parent.Parent
        If DicKatasterIDFields.ContainsKey(changedVSP.Tag) Then
            If Not changedObject.Text = DicKatasterIDFields.Item(changedVSP.Tag) Then
                If Not DicCheckChanges.ContainsKey(changedVSP.Tag) Then
                    DicCheckChanges.Add(changedVSP.Tag, changedObject.Text)
                Else
                    DicCheckChanges.Item(changedVSP.Tag) = changedObject.Text
                End If
            Else
                DicCheckChanges.Remove(changedVSP.Tag)
            End If
        End If

        If DicCheckChanges.Count > 0 Then
            ShowSaveButton(True)
        Else
            ShowSaveButton(False)
        End If
    End Sub

    ''' <summary>
    ''' Schedules a map refresh from the flexi grid selection. The previous timer is stopped first,
    ''' so quick changes of selection end in one refresh. With several rows selected the refresh
    ''' waits 500 ms. With one row, a zero interval runs it on the next dispatcher pass. The refresh
    ''' is skipped when the map must not build views or the map is not allowed.
    ''' </summary>
    Private Sub InitialTimerShowGeodatenWithFlexi()
        If UC_Map.boolDontMakeView OrElse Not boolAllowUC_Map Then Exit Sub
        If Not TimerShowGeodatenWithFlexi Is Nothing Then TimerShowGeodatenWithFlexi.Stop()
        TimerShowGeodatenWithFlexi = New DispatcherTimer() With {
            .Interval = If(MainPagePropertys.DGFlexi.SelectedItems.Count > 1, New TimeSpan(0, 0, 0, 0, 500), New TimeSpan(0))
            }
        TimerShowGeodatenWithFlexi.Start()
        AddHandler TimerShowGeodatenWithFlexi.Tick, AddressOf LoadGeodatenWithFlexi
    End Sub

    ''' <summary>
    ''' Stops the timer so it fires only once, then draws the selected grid rows on the map, keyed
    ''' by their ObjectID column.
    ''' </summary>
    Private Sub LoadGeodatenWithFlexi(sender As Object, e As EventArgs)
        If Not IsNothing(sender) Then sender.stop()
        UC_Map.ShowGeodatenWithFlexi("ObjectID", MainPagePropertys.DGFlexi, "Karteninfo_")
    End Sub

    ''' <summary>
    ''' Runs only when the page becomes visible. Outside tablet mode the tablet dropdown is hidden.
    ''' In tablet mode it takes the page's visibility only for one specific user domain name.
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If CType(e.NewValue, Boolean) Then

            If boolTabletMode Then
                If System.Environment.UserDomainName.ToLower = "cyneren" Then
                    DDB_TabletMode.Visibility = Me.Visibility
                End If

            Else
                DDB_TabletMode.Visibility = Visibility.Hidden
            End If

            ' Looks up the module ID of the current cadastre in the local SQLite database.
            Dim SQLiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            lngActDBObjectID = SQLite.GetModulID(strActKatastername, SQLiteConn)
            SQLiteConn.Close()

            'SourceID
            strSQL = "SELECT ObjectKatasterStandardID
            FROM tblObjectServerKontrollField
            WHERE KatasterName=@KatasterName
            GROUP BY ObjectKatasterStandardID"

            Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLComm As New SqlCommand(strSQL, SQLConn)
                    SQLComm.Parameters.AddWithValue("@KatasterName", If(strActKatasterShortName, String.Empty))
                    Using SQLReader As SqlDataReader = SQLComm.ExecuteReader

                        Do While SQLReader.Read
                            ' The source ID is ObjectKatasterStandardID plus the client ID. If
                            ' several groups come back, the last one read wins. If none come back,
                            ' lngActSourceID keeps its previous value.
                            lngActSourceID = SQLReader.GetValue(0) + lngActClientID
                        Loop

                    End Using

                End Using
            End Using
            ' Applies the page settings after the IDs above are set.
            Mod_PageSettings.PageVisibleChange_ToVisible(MainPagePropertys)
        End If

    End Sub

    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function

    Public Function GetUC_Map() As UC_Map
        Return UC_Map
    End Function

    ''' <summary>
    ''' Resizes the flexi grid row, passing the clicked button along.
    ''' </summary>
    Private Sub ChangeFlexiRow(sender As Object, e As RoutedEventArgs)

        FlexiGrid_ResizeGrid(Row_Flexi, CType(sender, Button))

    End Sub

    ''' <summary>
    ''' The search control is enabled only on the tab at index 1. In tablet mode, tabs 1 and 2 show
    ''' the new/save/abort and search panels. Other tabs hide them unless the first tablet menu item
    ''' is checked, in which case they stay as they are.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        If MTC.SelectedIndex = 1 Then
            UC_Search.IsEnabled = True
        Else
            UC_Search.IsEnabled = False
        End If

        SetMTCForecolor(sender, Nothing)
        If boolTabletMode Then
            If MTC.SelectedIndex = "1" Or MTC.SelectedIndex = "2" Then
                SP_NewSaveAbort.Visibility = Visibility.Visible
                SP_Search.Visibility = Visibility.Visible
            ElseIf DDB_TabletMode.Items.Item(0).ischecked = False Then
                SP_NewSaveAbort.Visibility = Visibility.Hidden
                SP_Search.Visibility = Visibility.Hidden
            End If

        End If


    End Sub

    ''' <summary>
    ''' Returns the ObjectID column of the row selected in the flexi grid.
    ''' </summary>
    Public Function GetActObjectID() As Long

        Return MainPagePropertys.DGFlexi.SelectedItem("ObjectID")

    End Function


    ''' <summary>
    ''' Switches between the editing and browsing button sets. True shows save and abort, hides new
    ''' and save-without-finding, and disables the flexi grid so the selection cannot move away from
    ''' unsaved edits. False reverses this, re-enables the control data tab and clears
    ''' boolChangeKopfdaten, which ends a master data edit.
    ''' </summary>
    Public Sub ShowSaveButton(Show As Boolean)

        If Show = True Then
            btnAbort.Visibility = Visibility.Visible
            btnSave.Visibility = Visibility.Visible
            btnSaveOhneFeststellung.Visibility = Visibility.Hidden
            btnNew.Visibility = Visibility.Hidden
            UC_Flexi.IsEnabled = False
        Else
            btnAbort.Visibility = Visibility.Hidden
            btnSave.Visibility = Visibility.Hidden
            btnSaveOhneFeststellung.Visibility = Visibility.Visible
            btnNew.Visibility = Visibility.Visible
            Try
                UC_Flexi.IsEnabled = True
            Catch
            End Try

            MTI_Kontrolldaten.IsEnabled = True
            MTI_Kontrolldaten.Opacity = 1
            boolChangeKopfdaten = False

            ' Hides the border sketch on the map of the main page stored in DicMainPages under
            ' this page's lngDBObjectID.
            CType(DicMainPages.Item(MainPagePropertys.lngDBObjectID).getUC_Map, UC_Map).ShowBorderSketch(False)
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the master data panel, the field panel, new, save-without-finding and
    ''' the generation panel together. It then reloads the cadastre so the view matches the new
    ''' state.
    ''' </summary>
    Public Sub SetDeletePanel(boolState As Boolean)

        WP_Kopfdaten.IsEnabled = boolState
        WP_KatasterFields.IsEnabled = boolState
        btnNew.IsEnabled = boolState
        btnSaveOhneFeststellung.IsEnabled = boolState
        SP_GenerationPanel.IsEnabled = boolState

        ReloadKataster(Nothing, Nothing)

    End Sub

End Class
