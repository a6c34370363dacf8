' Shows a catalog tree from tblTeleKatalog as five levels side by side. A combo box picks a
' top-level entry, and each click on an entry fills the next level's StackPanel with that entry's
' children. Every entry is a UC_ElementAssigned whose Tag holds a string list of ID, group, parent
' ID and name, which the click and context-menu handlers read back. Adding, renaming, copying and
' soft-deleting run through stored procedures inside a transaction, after which the affected level
' is rebuilt and the counts refreshed. Each rebuild also runs CheckKatalog, which collects
' incomplete entries into lstWarnings and marks them in red.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports MahApps.Metro.Controls.Dialogs
Imports cyneren.base

Public Class MainPage_Schadkatalog

    Inherits Page

    ''' <summary>
    ''' Page descriptor handed to the shared page helpers at initialisation and whenever the page
    ''' becomes visible. Its lngDBObjectID is also the key passed to the own-notes function.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(95) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    ''' <summary>
    ''' ProbNr of the top-level entry chosen in the combo box. It is reset to empty on every
    ''' selection change and stays empty when no row matches. New entries are saved with this value,
    ''' and the duplicate check in btnAddEintrag_Click filters on it.
    ''' </summary>
    Private strActProbNr As String
    ''' <summary>
    ''' Top-level selector. It is not a named XAML element; Page_Initialized takes it from the first
    ''' child of UC_Gruppe0's content. Its SelectedValue is a TeleKatalogID, used as the parent of
    ''' level 1.
    ''' </summary>
    Private cboMainGroup As ComboBox
    ''' <summary>
    ''' Receives every descendant ID that GetIDs finds while walking down the tree, in depth-first
    ''' order.
    ''' </summary>
    Private lstDeleteIDs As New List(Of String)
    ''' <summary>
    ''' IDs to flag as incomplete. CheckKatalog clears it, GetStramotHash adds each entry on every
    ''' path it walks, and SetWarningNew marks the elements whose ID is in it.
    ''' </summary>
    Private lstWarnings As New List(Of Long)

    ''' <summary>
    ''' Attached to cboMainGroup in Page_Initialized. It first loads the ProbNr of the chosen
    ''' top-level entry, then lists that entry's children in level 1. Filling level 1 also clears
    ''' levels 2 to 5 through SetGruppe.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        strActProbNr = ""

        Dim obj As ComboBox = CType(sender, ComboBox)
        Dim lngCurrentID As Long
        ' When nothing is selected (RefreshPage sets the index to -1 for a moment), lngCurrentID
        ' stays 0, so level 1 is filled with entries whose parent ID is 0.
        If Not IsNothing(obj.SelectedValue) Then lngCurrentID = obj.SelectedValue

        Dim strSQL = "SELECT ProbNr FROM tblTeleKatalog
        WHERE TeleKatalogID=" & lngCurrentID & ""

        ' The loop keeps the value of the last row read. One row per ID is expected, and with no
        ' row strActProbNr stays empty.
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                    While SQLReader.Read
                        strActProbNr = SQLReader("probnr")
                    End While
                End Using
            End Using
        End Using

        ' Gruppe 1 Items setzen
        SetGruppe(1, lngCurrentID)
        ' Counts are refreshed after SetGruppe because it has emptied levels 2 to 5.
        SetAnzahl()

    End Sub

    ''' <summary>
    ''' Copies each group name from tblTeleKatalogGruppe into the header of the matching level,
    ''' chosen by the row's ID. Rows with an ID outside 1 to 5 are ignored, and a header with no
    ''' matching row keeps its previous text.
    ''' </summary>
    Private Sub SetGruppennamen()
        Dim strSQL As String = "SELECT * FROM tblTeleKatalogGruppe"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                    While SQLReader.Read

                        Select Case SQLReader("TeleKatalogGruppeID")

                            Case 1
                                TeBloGruppe_1.Text = SQLReader("TeleKatalogGruppe")

                            Case 2
                                TeBloGruppe_2.Text = SQLReader("TeleKatalogGruppe")

                            Case 3
                                TeBloGruppe_3.Text = SQLReader("TeleKatalogGruppe")

                            Case 4
                                TeBloGruppe_4.Text = SQLReader("TeleKatalogGruppe")

                            Case 5
                                TeBloGruppe_5.Text = SQLReader("TeleKatalogGruppe")

                        End Select
                    End While
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Delegates to the shared settings loader, keyed by the current module.
    ''' </summary>
    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)   'Einstellungen dieser Seite laden
    End Sub

    ''' <summary>
    ''' Empties all five levels and disables every add button. Nothing can be added until SetGruppe
    ''' fills a level and enables its button again.
    ''' </summary>
    Private Sub ResetGruppen()
        SP_Gruppe1.Children.Clear()
        SP_Gruppe2.Children.Clear()
        SP_Gruppe3.Children.Clear()
        SP_Gruppe4.Children.Clear()
        SP_Gruppe5.Children.Clear()

        btnAddEintrag_1.IsEnabled = False
        btnAddEintrag_2.IsEnabled = False
        btnAddEintrag_3.IsEnabled = False
        btnAddEintrag_4.IsEnabled = False
        btnAddEintrag_5.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Rebuilds level Gruppe with the children of ParentID. Deeper levels are cleared because their
    ''' contents belonged to the previous selection. Add buttons are enabled up to and including
    ''' Gruppe: for Gruppe 3, levels 4 and 5 are emptied and buttons 1 to 3 enabled. Any Gruppe
    ''' outside 1 to 5, such as 6 from a click on level 5, leaves the page untouched.
    ''' </summary>
    Private Sub SetGruppe(Gruppe As Integer, ParentID As Integer)
        Dim sp As StackPanel
        Select Case Gruppe
            Case 1
                sp = SP_Gruppe1

                SP_Gruppe2.Children.Clear()
                SP_Gruppe3.Children.Clear()
                SP_Gruppe4.Children.Clear()
                SP_Gruppe5.Children.Clear()

                btnAddEintrag_1.IsEnabled = True
                btnAddEintrag_2.IsEnabled = False
                btnAddEintrag_3.IsEnabled = False
                btnAddEintrag_4.IsEnabled = False
                btnAddEintrag_5.IsEnabled = False

            Case 2
                sp = SP_Gruppe2

                SP_Gruppe3.Children.Clear()
                SP_Gruppe4.Children.Clear()
                SP_Gruppe5.Children.Clear()

                btnAddEintrag_1.IsEnabled = True
                btnAddEintrag_2.IsEnabled = True
                btnAddEintrag_3.IsEnabled = False
                btnAddEintrag_4.IsEnabled = False
                btnAddEintrag_5.IsEnabled = False

            Case 3
                sp = SP_Gruppe3

                SP_Gruppe4.Children.Clear()
                SP_Gruppe5.Children.Clear()

                btnAddEintrag_1.IsEnabled = True
                btnAddEintrag_2.IsEnabled = True
                btnAddEintrag_3.IsEnabled = True
                btnAddEintrag_4.IsEnabled = False
                btnAddEintrag_5.IsEnabled = False

            Case 4
                sp = SP_Gruppe4

                SP_Gruppe5.Children.Clear()

                ' Button 5 is set twice here, and the later assignment wins. The result is buttons
                ' 1 to 4 enabled and 5 disabled, like the pattern of the other cases.
                btnAddEintrag_5.IsEnabled = True
                btnAddEintrag_1.IsEnabled = True
                btnAddEintrag_2.IsEnabled = True
                btnAddEintrag_3.IsEnabled = True
                btnAddEintrag_4.IsEnabled = True
                btnAddEintrag_5.IsEnabled = False

            Case 5
                sp = SP_Gruppe5

                btnAddEintrag_1.IsEnabled = True
                btnAddEintrag_2.IsEnabled = True
                btnAddEintrag_3.IsEnabled = True
                btnAddEintrag_4.IsEnabled = True
                btnAddEintrag_5.IsEnabled = True

            Case Else
                Exit Sub

        End Select

        ' The target level itself is emptied too, so a rebuild after an edit does not duplicate
        ' elements.
        sp.Children.Clear()

        Dim strSQL As String = ""

        ' Only admin mode reads soft-deleted rows from the database; the other query drops them
        ' with IsDeleted=0. Both sort by name.
        If boolAdminMode = True Then
            strSQL = "SELECT tblTeleKatalog.TeleKatalogID, tblTeleKatalog.ProbNr, tblTeleKatalog.TeleKatalogParentID, tblTeleKatalog.TeleKatalogGruppeID, tblTeleKatalog.Name, tblTeleKatalog.TeleKatalogHash, tblTeleKatalog.Kurzname, tblTeleKatalog.GueltigAb, tblTeleKatalog.IsDeleted
            FROM tblTeleKatalog
            WHERE tblTeleKatalog.TeleKatalogParentID=" & ParentID & " AND tblTeleKatalog.TeleKatalogGruppeID=" & Gruppe & "
            ORDER BY [Name]"

        Else
            strSQL = "SELECT tblTeleKatalog.TeleKatalogID, tblTeleKatalog.ProbNr, tblTeleKatalog.TeleKatalogParentID, tblTeleKatalog.TeleKatalogGruppeID, tblTeleKatalog.Name, tblTeleKatalog.TeleKatalogHash, tblTeleKatalog.Kurzname, tblTeleKatalog.GueltigAb, tblTeleKatalog.IsDeleted
            FROM tblTeleKatalog
            WHERE tblTeleKatalog.TeleKatalogParentID=" & ParentID & " AND tblTeleKatalog.TeleKatalogGruppeID=" & Gruppe & " AND tblTeleKatalog.IsDeleted=0
            ORDER BY [Name]"

        End If

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                Using SQLReader = SQLCommand.ExecuteReader
                    While SQLReader.Read

                        ' Überprüfen, ob Eintrag als gelöscht angezeigt werden soll
                        If Not ((Not CB_ShowDeleted.IsChecked).GetValueOrDefault AndAlso SQLReader("IsDeleted") = True) Then

                            ' Each element shows its edit drop-down, whose menu items are added
                            ' below.
                            Dim myUC As New UC_ElementAssigned With {.UC_Title = SQLReader("Name"), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_ShowMouseOverEffect = True, .UC_ElementBackground = clsThememanager.Default_Transparent, .Margin = New Thickness(2.5)}
                            If boolAdminMode = True Then
                                ' Admins additionally see the catalog ID as a red subtitle.
                                myUC.UC_SubTitle = "KatalogID: " & SQLReader("TeleKatalogID")
                                myUC.UC_SubTitleForeground = clsThememanager.Default_Red
                            End If

                            ' Ausgrauen, wenn gelöscht
                            If SQLReader("IsDeleted") = True Then
                                myUC.Opacity = 0.5
                            End If

                            ' Informationen zu UC speichern
                            Dim ParamList As New List(Of String)
                            ' Tag layout used throughout the page: index 0 ID, 1 group, 2 parent
                            ' ID, 3 name, all as strings. The handlers convert them back to
                            ' numbers implicitly. The same list is shared by the element and its
                            ' three menu items, so every handler reads the same indexes from
                            ' sender.Tag.
                            ParamList.Add(SQLReader("TeleKatalogID"))
                            ParamList.Add(SQLReader("TeleKatalogGruppeID"))
                            ParamList.Add(SQLReader("TeleKatalogParentID"))
                            ParamList.Add(SQLReader("Name"))
                            myUC.Tag = ParamList

                            ' Events
                            AddHandler myUC.MouseDown, AddressOf UC_MouseDown

                            ' Kontextmenu
                            ' Bearbeiten
                            Dim MI_Edit As New MenuItem With {.Header = "Bearbeiten", .Template = FindResource("Template_DDBMenuItem_Edit"), .Tag = ParamList}
                            ' ObjDDB is cast to ItemsControl so that menu items can be added to
                            ' it.
                            DirectCast(myUC.ObjDDB, ItemsControl).Items.Add(MI_Edit)
                            AddHandler MI_Edit.Click, AddressOf MI_Edit_Click

                            ' Kopieren
                            Dim MI_Copy As New MenuItem With {.Header = "Kopieren", .Icon = "/Medien/Icons/copy_32px.png", .Template = FindResource("Template_DDBMenuItem"), .Tag = ParamList}
                            DirectCast(myUC.ObjDDB, ItemsControl).Items.Add(MI_Copy)
                            AddHandler MI_Copy.Click, AddressOf MI_Copy_Click

                            ' Löschen
                            Dim MI_Delete As New MenuItem With {.Header = "Löschen", .Template = FindResource("Template_DDBMenuItem_Delete"), .Tag = ParamList}
                            DirectCast(myUC.ObjDDB, ItemsControl).Items.Add(MI_Delete)
                            AddHandler MI_Delete.Click, AddressOf MI_Delete_Click

                            sp.Children.Add(myUC)

                        End If

                    End While
                End Using
            End Using
        End Using

        ' Rechecks completeness after every rebuild. CheckKatalog is an Async Sub and is not
        ' awaited, so the red marks may appear after this method has returned.
        CheckKatalog()

    End Sub

    ''' <summary>
    ''' Returns the parent ID of an entry through a parameterised query. The result is 0 when the ID
    ''' has no row.
    ''' </summary>
    Private Function GetParentID(TeleKatalogID As Long) As Long

        Dim strSQL As String = "SELECT TeleKatalogParentID FROM tblTeleKatalog WHERE TeleKatalogID=@KatalogID"
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@KatalogID", TeleKatalogID)
                Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                    While SQLReader.Read
                        GetParentID = SQLReader("TeleKatalogParentID")
                    End While
                End Using
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Maps a level number 1 to 5 to its panel; any other value gives Nothing. btnAddEintrag_Click
    ''' relies on GetSP(0) returning Nothing to recognise level 1, whose parent comes from the combo
    ''' box.
    ''' </summary>
    Private Function GetSP(GruppenID As Long) As StackPanel

        GetSP = Nothing
        Select Case GruppenID
            Case 1
                Return SP_Gruppe1

            Case 2
                Return SP_Gruppe2

            Case 3
                Return SP_Gruppe3

            Case 4
                Return SP_Gruppe4

            Case 5
                Return SP_Gruppe5

        End Select

    End Function

    ''' <summary>
    ''' Selects the clicked element within its own level by walking every sibling. The clicked one
    ''' is coloured blue and its children are loaded into the next level; all others are reset. The
    ''' blue background is also the selection marker that btnAddEintrag_Click looks for.
    ''' </summary>
    Private Sub UC_MouseDown(sender As Object, e As MouseButtonEventArgs)

        Dim lngCurrentID As Long = sender.Tag(0)
        Dim lngGruppe As Long = sender.Tag(1)
        Dim lngParentID As Long = sender.Tag(2)

        Dim sp As StackPanel = GetSP(lngGruppe)

        For x = 0 To sp.Children.Count - 1
            ' Every child of these panels is placed there by SetGruppe as a UC_ElementAssigned,
            ' which is what this direct cast expects.
            Dim obj As UC_ElementAssigned = sp.Children(x)
            Dim thisID As Long = obj.Tag(0)
            Dim thisGruppe As Long = obj.Tag(1)
            Dim thisParentID As Long = obj.Tag(2)

            ' Hintergrundfarbe der Elemente anpassen und Folgegruppen befüllen
            If thisID = lngCurrentID Then
                obj.UC_ElementBackground = clsThememanager.Default_Blue
                obj.UC_TitleForeground = clsThememanager.Default_Blue
                ' For a click on level 5 this calls SetGruppe(6, …), which returns without
                ' changes.
                SetGruppe(lngGruppe + 1, thisID)
            Else
                obj.UC_ElementBackground = clsThememanager.Default_Transparent
                obj.UC_TitleForeground = clsThememanager.Default_Black
            End If

        Next

        SetAnzahl()
    End Sub

    ''' <summary>
    ''' Counts come from the panel children, so deleted rows hidden by the checkbox filter are not
    ''' counted.
    ''' </summary>
    Private Sub SetAnzahl()
        Anzahl_1.Text = "Anzahl: " & SP_Gruppe1.Children.Count
        Anzahl_2.Text = "Anzahl: " & SP_Gruppe2.Children.Count
        Anzahl_3.Text = "Anzahl: " & SP_Gruppe3.Children.Count
        Anzahl_4.Text = "Anzahl: " & SP_Gruppe4.Children.Count
        Anzahl_5.Text = "Anzahl: " & SP_Gruppe5.Children.Count

    End Sub

    ''' <summary>
    ''' Fills cboMainGroup with top-level entries, which have parent ID -1, valid for today. The
    ''' batch declares a table variable of the given type and recreates the temp table with its
    ''' shape. The procedure call sits between that and the final SELECT, so the SELECT returns
    ''' whatever the procedure leaves in the temp table. Name is displayed and TeleKatalogID becomes
    ''' the value. Errors are shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)
        Dim strSQL As String = "DECLARE @tmpRes AS tblt_Stramot_getKatalogResult;
        IF OBJECT_ID('tempdb..#Stramot_getKatalogValidForDateResults') IS NOT NULL
	    DROP TABLE #Stramot_getKatalogValidForDateResults;
        SELECT * INTO #Stramot_getKatalogValidForDateResults FROM @tmpRes;
        EXEC dbo.Stramot_getKatalogValidForDate @validForDate = '" & Functions.FormatDateToSQLDate(Now) & "';
        SELECT * FROM #Stramot_getKatalogValidForDateResults WHERE TeleKatalogParentID = -1;"
        Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
            Try
                SetValues.SetComboSource(cboMainGroup, strSQL, "Name|Text", "Name", "TeleKatalogID", SQLConn)
            Catch ex As Exception
                MessageBox.Show("Fehler: " & ex.Message)
            End Try
        End Using

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible is handled; hiding the page does nothing.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the page from the top. Deeper selections are not restored, so the user has to click
    ''' down the levels again.
    ''' </summary>
    Public Sub RefreshPage()

        ' Aktuell ausgewählten Eintrag merken
        Dim CurrentID As Long = cboMainGroup.SelectedIndex
        SetGruppennamen()

        ' Alle UCs entfernen
        ResetGruppen()

        ' ComboBox rückstellen
        cboMainGroup.SelectedIndex = -1
        cboMainGroup.SelectedIndex = CurrentID

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-notes function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        ' Hands the help drop-down to the shared helper, which builds its own-notes entries.
        SetDDB_OwnNotes(CType(sender, MahApps.Metro.Controls.DropDownButton))
    End Sub

    ''' <summary>
    ''' Builds a pipe-separated path from an entry up through its parents and records every visited
    ''' ID in lstWarnings. The loop runs bytGruppe + 1 times. The first pass writes
    ''' "Name|aktValue|", and later passes prepend "Name|". Example: C (parent B) under A under T
    ''' (parent -1), aktValue "", bytGruppe 5 gives "C||", "B|C||", "A|B|C||", then "T|A|B|C||". The
    ''' remaining passes query ID -1, find no row and change nothing. If the first lookup finds no
    ''' row, the result is Nothing.
    ''' </summary>
    Public Function GetStramotHash(lngTeleKatalogID As Long, straktValue As String, bytGruppe As Byte) As String
        Dim strTeleHash As String = Nothing
        Dim lngStartID As Long = lngTeleKatalogID
        If Not lstWarnings.Contains(lngStartID) Then
            lstWarnings.Add(lngStartID)
        End If
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' A start ID of -1 has no row to walk, so the result is just the value followed by a
            ' separator.
            If lngTeleKatalogID = -1 Then
                strTeleHash = straktValue & "|"
            Else
                For i As Integer = bytGruppe To 0 Step -1
                    Dim strSQL As String = "SELECT [Name], TeleKatalogParentID
                    FROM tblTeleKatalog
                    WHERE (((tblTeleKatalog.TeleKatalogID)=" & lngTeleKatalogID & "))"

                    ' Each reader is disposed before the next command runs on the same connection,
                    ' because a connection without MARS allows only one open reader.
                    Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                        Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                            While SQLReader.Read
                                lngTeleKatalogID = SQLReader("TeleKatalogParentID")
                                If i <> bytGruppe Then
                                    strTeleHash = SQLReader("Name") & "|" & strTeleHash
                                Else
                                    strTeleHash = SQLReader("Name") & "|" & straktValue & "|"
                                End If
                                ' Parent IDs are recorded as well, including -1 at the top. -1
                                ' matches no element, so it marks nothing.
                                If Not lstWarnings.Contains(lngTeleKatalogID) Then
                                    lstWarnings.Add(lngTeleKatalogID)
                                End If

                            End While
                        End Using
                    End Using
                Next
            End If
        End Using
        lngTeleKatalogID = lngStartID
        Return strTeleHash

    End Function

    ''' <summary>
    ''' Runs two passes over all five levels. The first clears every red mark, so entries that are
    ''' no longer listed lose it. The second marks every element whose ID appears in lst. Tag(0) is
    ''' a string and is converted to Long for the Contains lookup. Only elements currently shown are
    ''' affected; levels filled later get marked when their rebuild runs CheckKatalog again.
    ''' </summary>
    Private Sub SetWarningNew(lst As List(Of Long))

        Dim clrWarning As SolidColorBrush = clsThememanager.Default_Red
        Dim clrText As SolidColorBrush = clsThememanager.White
        Dim arr As New List(Of Panel) From {
            SP_Gruppe1,
            SP_Gruppe2,
            SP_Gruppe3,
            SP_Gruppe4,
            SP_Gruppe5
        }

        For Each a In arr

            ' Alle markierten zurücksetzen
            For Each uc In a.Children
                Dim UC_El As UC_ElementAssigned = TryCast(uc, UC_ElementAssigned)
                If Not UC_El Is Nothing Then
                    UC_El.UC_MouseOverColor = clsThememanager.Color_Default_Blue_Light3
                    UC_El.UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
                End If
            Next
        Next

        For Each a In arr

            ' Alle markierten setzen -> Achtung Subelemente
            For Each uc In a.Children
                Dim UC_El As UC_ElementAssigned = TryCast(uc, UC_ElementAssigned)
                If Not UC_El Is Nothing AndAlso Not lst Is Nothing AndAlso lst.Contains(UC_El.Tag(0)) Then
                    UC_El.UC_MouseOverColor = FindResource("Color_Default_Red_Light1")
                    UC_El.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
                    UC_El.UC_LeftHinweisBorderBackground = clrWarning
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' TOP 1 with descending order picks the latest GueltigAb on or before the date. With no such
    ''' row the function returns the default Date value.
    ''' </summary>
    Public Function GetTeleKatalogGueltigkeit(datDate As Date) As Date
        'Ermittelt Gültigkeitszeitraum eines Telematkatalogs, welcher vor dem angegebenen Zeitraum existiert
        Dim strSQL = "SELECT TOP 1 GueltigAb
        FROM tblTeleKatalog
        WHERE GueltigAb <= '" & Functions.FormatDateToSQLDate(datDate) & "'
        ORDER BY GueltigAb DESC"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                Using SQLReader = SQLCommand.ExecuteReader
                    While SQLReader.Read
                        GetTeleKatalogGueltigkeit = SQLReader("GueltigAb")
                    End While
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Depth-first walk that records every descendant of ID, starting at level GruppeID. Each child
    ''' is added before its own children, so for children 11 and 12 of ID 10 the order is 11, then
    ''' 11's descendants, then 12. Every recursion opens its own connection because the caller's
    ''' reader is still open.
    ''' </summary>
    Private Sub GetIDs(ID As Long, GruppeID As Long)
        Dim strSQL As String = "SELECT * FROM tblTeleKatalog
        WHERE TeleKatalogParentID = " & ID & " AND TeleKatalogGruppeID=" & GruppeID & ""

        Dim NewParentID As Long
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
            SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn),
            SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
            While SQLReader.Read
                NewParentID = SQLReader("TeleKatalogID")
                lstDeleteIDs.Add(NewParentID)
                GetIDs(NewParentID, GruppeID + 1)
            End While
        End Using

    End Sub

    Private Sub TeBloGruppe_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' The header's Text is the current group name and its Tag is passed as the group ID.
        EditGruppe(sender.text, sender.tag)
    End Sub

    ''' <summary>
    ''' Returns True when any group already has exactly this name, as compared by the database.
    ''' HasRows is enough because no row needs to be read.
    ''' </summary>
    Private Function CheckDublette(TeleKatalogGruppe As String)

        Dim strSQL As String = "SELECT TeleKatalogGruppe
        FROM tblTeleKatalogGruppe
        WHERE TeleKatalogGruppe=@TeleKatalogGruppe"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@TeleKatalogGruppe", TeleKatalogGruppe)
                Using SQLReader = SQLCommand.ExecuteReader
                    If SQLReader.HasRows Then
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Asks the stored procedure for incomplete entries (maxRank 5, valid today) and builds a
    ''' readable path for each one through GetStramotHash. That call also fills lstWarnings, which
    ''' was cleared first, so only the current result is marked. The info border then shows either
    ''' the warning with the list in its tooltip, or the all-complete state.
    ''' </summary>
    Private Async Sub CheckKatalog()
        Dim strWarningText As String = ""
        lstWarnings.Clear()
        Dim strSQL As String = "Stramot_getIncompleteKatalogEntries"
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1),
            SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
            SQLCommand.CommandType = CommandType.StoredProcedure
            SQLCommand.Parameters.AddWithValue("@maxRank", 5)
            SQLCommand.Parameters.AddWithValue("@validForDate", Functions.FormatDateToSQLDate(Now))
            Using SQLReader As SqlClient.SqlDataReader = Await SQLCommand.ExecuteReaderAsync
                While SQLReader.Read
                    ' Entries are separated by a line break, with none before the first.
                    If Len(strWarningText) > 0 Then strWarningText &= vbNewLine
                    strWarningText &= GetStramotHash(SQLReader("TeleKatalogID"), "", 5)
                End While
            End Using
        End Using

        SetWarningNew(lstWarnings)
        If Len(strWarningText) > 0 Then
            UC_infoBorder.UC_Title = "Es existieren unvollständige Katalogeinträge!"
            UC_infoBorder.UC_ImageSource = "/ValtaRel;component/Medien/Icons/warning_red_24px.png"
            Dim sp As New StackPanel
            sp.Children.Add(New TextBlock With {.Text = "Nachfolgende Einträge sind unvollständig", .TextAlignment = TextAlignment.Center, .FontWeight = FontWeights.SemiBold})
            ' With an empty aktValue each path ends in "||", which is removed before every
            ' remaining "|" becomes " - ". "T|A|B|C||" is shown as "T - A - B - C".
            sp.Children.Add(New TextBlock With {.Text = vbNewLine & Replace(Replace(strWarningText, "||", ""), "|", " - "), .TextAlignment = TextAlignment.Left, .FontWeight = FontWeights.Normal})
            UC_infoBorder.ToolTip = sp
        Else
            UC_infoBorder.UC_Title = "Die Einträge des Schadkatalogs sind vollständig"
            UC_infoBorder.UC_ImageSource = "/ValtaRel;component/Medien/Icons/check_green_24px.png"
            UC_infoBorder.ToolTip = ""
        End If
        SetWarningNew(lstWarnings)

    End Sub

    Private Sub CB_ShowDeleted_Click(sender As Object, e As RoutedEventArgs)
        ' Toggling the deleted filter needs a full rebuild, because SetGruppe applies it only
        ' while loading.
        RefreshPage()
    End Sub

    ''' <summary>
    ''' The sender is the menu item, whose Tag is the element's shared list. It asks for a new name,
    ''' prefilled with the current one, and then for confirmation. Only then does it call
    ''' SQL_Update, which returns the value the procedure reports on success. Declining the
    ''' confirmation jumps to Cancel and changes nothing.
    ''' </summary>
    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        Dim sOriginalName As String = sender.tag(3)

        ' Input-Dialog zum Bearbeiten anzeigen
        Dim NewGruppe As New LoginDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = sOriginalName,
            .NegativeButtonVisibility = True}

        Dim strNewName As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "'" & sender.tag(3) & "' umbenennen", "Bitte tragen Sie hier den neuen Namen ein.", NewGruppe)

        ' Comparing a string with Nothing in VB treats Nothing as an empty string, so both a
        ' cancelled dialog and an empty input skip the rename.
        If strNewName <> Nothing Then
            ' SQL-Statement zur Änderung ausführen
            Dim NewID As Long
            If Await ShowMessageBox(CurrentWindow, "'" & sender.tag(3) & "' umbenennen", "Möchten Sie den Eintrag '" & sender.tag(3) & "' wirklich in '" & strNewName & "' umbenennen?", "Ja", "Nein", "", "", 0) = True Then
                NewID = Await SQL_Update(sender.tag(0), strNewName, "")
            Else
                GoTo Cancel
            End If

            If NewID > 0 Then
                ' Dann Gruppen neu aufbauen
                SetGruppe(sender.tag(1), sender.tag(2))
                SetAnzahl()
                ShowStatusInfo("Eintrag erfolgreich aktualisiert", "Green", 1, False)
            Else
                ShowStatusInfo("Eintrag konnte nicht aktualisiert werden", "Red", 1, False)
            End If
        End If
Cancel:
    End Sub

    Private Async Sub MI_Copy_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "'" & sender.tag(3) & "' kopieren", "Möchten Sie wirklich eine Kopie des Eintrags '" & sender.tag(3) & "' erstellen?", "Ja", "Nein", "", "", 0) = True Then
            ' SQL_Copy returns 1 when the procedure returned at least one row and 0 otherwise,
            ' including on an exception.
            Dim NewID As Long = Await SQL_Copy(sender.tag(0))
            If NewID > 0 Then
                ' Dann Gruppen neu aufbauen
                SetGruppe(sender.tag(1), sender.tag(2))
                SetAnzahl()
                ShowStatusInfo("Eintrag erfolgreich kopiert", "Green", 1, False)
            Else
                ShowStatusInfo("Eintrag konnte nicht kopiert werden", "Red", 1, False)
            End If

        End If
    End Sub

    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "'" & sender.tag(3) & "' löschen", "Möchten Sie diesen Eintrag wirklich löschen?" & vbNewLine & "Alle untergeordneten Ebenen werden bei diesem Vorgang ebenfalls gelöscht.", "Ja", "Nein", "", "", 0) = True Then
            ' Deleting is a soft delete: SQL_Update only sets IsDeleted to 1, and the row stays
            ' visible to admins with the filter ticked.
            Dim NewID As Long = Await SQL_Update(sender.tag(0), "", "1")
            If NewID > 0 Then
                ' Dann Gruppen neu aufbauen
                SetGruppe(sender.tag(1), sender.tag(2))
                SetAnzahl()
                CheckKatalog()
                ShowStatusInfo("Eintrag erfolgreich gelöscht", "Green", 1, False)
            Else
                ShowStatusInfo("Eintrag konnte nicht gelöscht werden", "Red", 1, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The button's Tag is the level number, 1 to 5. The method loads the group name for the dialog
    ''' title and asks for a name. The parent comes from the combo box for level 1, or from the
    ''' blue-selected element of the level above. After a duplicate check with the same ProbNr,
    ''' parent and name, it saves through SQL_Save and rebuilds the level under that parent.
    ''' </summary>
    Private Async Sub btnAddEintrag_Click(sender As Object, e As RoutedEventArgs)
        Dim strGruppe As String = ""
        Dim strSQL As String = ""
        Dim lngParentID As Long

        strSQL = "SELECT * FROM tblTeleKatalogGruppe
        WHERE TeleKatalogGruppeID=" & sender.tag & ""

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                    While SQLReader.Read
                        strGruppe = SQLReader("TeleKatalogGruppe")
                        Dim lngGruppeID As Long = SQLReader("TeleKatalogGruppeID")
                    End While
                End Using
            End Using
        End Using

        ' Input-Dialog für den neuen Eintrag anzeigen
        Dim NewEintrag As New MetroDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False}

        Dim strNewName As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Eintrag zur Gruppe '" & strGruppe & "' hinzufügen", "Bitte tragen Sie hier den neuen Namen ein.", NewEintrag)

        If strNewName <> Nothing Then
            ' Übergeordneten Eintrag ermitteln
            Dim sp As StackPanel = GetSP(CLng(sender.tag) - 1)
            If IsNothing(sp) Then
                lngParentID = cboMainGroup.SelectedValue
            Else
                For x = 0 To sp.Children.Count - 1
                    Dim obj As UC_ElementAssigned = sp.Children(x)
                    ' Brushes are compared through ToString, which gives their colour text. A
                    ' match does not depend on both being the same brush instance. The blue
                    ' background is set only by UC_MouseDown on the selected element.
                    If obj.UC_ElementBackground.ToString = clsThememanager.Default_Blue.ToString Then
                        lngParentID = obj.Tag(0)
                        Exit For
                    End If
                Next
            End If

            ' Auf doppelten Eintrag prüfen
            strSQL = "SELECT * FROM tblTeleKatalog
        WHERE ProbNr=@ProbNr AND TeleKatalogParentID=" & lngParentID & " AND Name=@Name"

            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@ProbNr", If(strActProbNr, ""))
                    SQLCommand.Parameters.AddWithValue("@Name", strNewName)
                    Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                        If SQLReader.HasRows Then
                            Await ShowMessageBox(CurrentWindow, "Doppelter Eintrag", "Dieser Eintrag existiert bereits." & vbNewLine & "Bitte wählen Sie eine andere Bezeichnung.", "Ok", "", "", "", 0)
                            Exit Sub
                        End If
                    End Using
                End Using
            End Using

            ' A parent of 0 means no element above was selected or the combo box had no value.
            ' Nothing is saved in that case.
            If lngParentID = 0 Then
                MsgBox("Fehler2")
                Exit Sub
            End If

            Dim NewID As Long = Await SQL_Save(strActProbNr, sender.tag, lngParentID, strNewName)
            If NewID > 0 Then
                ' Dann Gruppen neu aufbauen
                SetGruppe(CLng(sender.tag), lngParentID)
                SetAnzahl()
                ' Level 5 adds trigger an explicit completeness check besides the one run inside
                ' SetGruppe.
                If sender.tag = 5 Then
                    CheckKatalog()
                End If
                ShowStatusInfo("Eintrag erfolgreich hinzugefügt", "Green", 1, False)
            Else
                ShowStatusInfo("Eintrag konnte nicht hinzugefügt werden", "Red", 1, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Button zur Ansicht der Seiten-Einstellungen
    ''' </summary>
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        'Seiteneinstellungen als Ganzes ist noch nicht unterstützt bzw. nicht nötig, jedoch gibt es Einstellungen, die für so viele Seiten kommen, dass sich ein Button auf allen Seiten lohnt
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    ''' <summary>
    ''' Inserts an entry by sending rows of (column name, value) in a table variable to the insert
    ''' procedure. Name and ProbNr go as parameters, while the IDs are inlined as quoted literals.
    ''' Kurzname receives the same value as Name, and 'Verarbeitung' is sent as '0', the default of
    ''' intSQLRes. The procedure answers with message rows: "ok" carries the new ID in msgText,
    ''' "warning" asks the user whether to continue, and "error" messages are collected. The type of
    ''' the last row read decides the result.
    ''' </summary>
    Private Async Function SQL_Save(ProbNr As String, TeleKatalogGruppeID As Long, TeleKatalogParentID As Long, Name As String) As Task(Of Long)
        Dim intSQLRes As Integer
        Dim strSaveState As String = ""
        Dim strMsgText As String = ""
        Dim CloseResult As Long

        Dim strSQL As String = ""

        Dim lstCols As New List(Of String)
        lstCols.Add("'ProbNr',@ProbNr")
        lstCols.Add("'TeleKatalogParentID','" & TeleKatalogParentID & "'")
        lstCols.Add("'TeleKatalogGruppeID','" & TeleKatalogGruppeID & "'")
        lstCols.Add("'Name',@Name")
        lstCols.Add("'Kurzname',@Name")
        lstCols.Add("'Verarbeitung','" & intSQLRes & "'")
        lstCols.Add("'IsDeleted','0'")
        Dim strValues As String = ""
        For i = 0 To lstCols.Count - 1
            strValues &= "(" & lstCols(i) & "),"
        Next
        ' Drops the trailing comma, for example giving
        ' "('ProbNr',@ProbNr),('TeleKatalogParentID','12'),…,('IsDeleted','0')".
        If Len(strValues) > 0 Then strValues = Left(strValues, Len(strValues) - 1)

        strSQL = "DECLARE @valToInsert dbo.tblt_Stramot_teleKat_ValuesToInsert
        INSERT INTO  @valToInsert(teleKatColumnName, telekatValue)
        VALUES " & strValues & "
	    EXEC dbo.Stramot_insertKatalog 
		@teleKatToInsert  = @valToInsert"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' BeginTransaction requires an open connection, so MakeNewSQLConnection must return
            ' one already opened.
            Dim SQLTr As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn, SQLTr)
                SQLCommand.Parameters.AddWithValue("@ProbNr", If(ProbNr, ""))
                SQLCommand.Parameters.AddWithValue("@Name", If(Name, ""))
                Try
                    Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                        While SQLReader.Read
                            Dim msgNumber As String = SQLReader("msgNumber")
                            strSaveState = SQLReader("msgType")
                            Select Case strSaveState.ToLower
                                Case "ok"
                                    If IsNumeric(SQLReader("msgText")) Then CloseResult = SQLReader("msgText")
                                Case "warning"
                                    strMsgText = SQLReader("msgText")
                                    ' The transaction stays open while the question is on screen.
                                    ' Answering No closes the reader first, since rolling back
                                    ' with an open reader on the connection fails, and then
                                    ' discards the insert.
                                    If Await ShowMessageBox(CurrentWindow, "Frage", strMsgText, "Ja", "Nein", "", "", 0) = False Then
                                        SQLReader.Close()
                                        SQLTr.Rollback()
                                        Return 0
                                    End If
                                Case "error"
                                    ' Several error rows are joined with line breaks and shown
                                    ' together in one dialog after the transaction ends.
                                    If Len(strMsgText) = 0 Then
                                        strMsgText = SQLReader("msgText")
                                    Else
                                        strMsgText &= vbCrLf & SQLReader("msgText")
                                    End If
                            End Select
                        End While
                    End Using
                    SQLTr.Commit()
                Catch ex As Exception
                    ' An exception becomes an "Error" state with its message, so the caller sees 0
                    ' and the user sees the text.
                    strSaveState = "Error"
                    strMsgText = ex.Message
                    SQLTr.Rollback()
                End Try
            End Using
        End Using
        Select Case strSaveState.ToLower
            Case "ok"
                Return CloseResult

            Case "error"
                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strMsgText, "Ok", "", "", "", 0)
                Return 0

            Case Else
                Return 0

        End Select

    End Function

    Private Async Function SQL_Update(TeleKatalogID As Long, Name As String, Optional IsDeletedValue As String = "") As Task(Of Long)
        Dim CloseResult As Long

        'SQL-Statement erstellen
        Dim strSQL As String = ""

        'Liste anlegen, Listeneintrag enthält alle Spalten, um Eintrag in DB zu erzeugen
        Dim lstCols As New List(Of List(Of String))
        If Len(IsDeletedValue) > 0 Then
            'Eintrag soll als gelöscht markiert werden
            lstCols.Add(New List(Of String) From {'TeleKatalogID, Spaltenname, Neuer Wert
                TeleKatalogID, "'IsDeleted'", "'" & IsDeletedValue & "'"
            })
        Else
            lstCols.Add(New List(Of String) From {'TeleKatalogID, Spaltenname, Neuer Wert
                TeleKatalogID, "'Name'", "@Name"
            })
            lstCols.Add(New List(Of String) From {'TeleKatalogID, Spaltenname, Neuer Wert
                TeleKatalogID, "'KurzName'", "@Name"
            })

        End If

        Dim strValues As String = ""
        For Each l In lstCols
            Dim strTmp As String = ""
            For Each val As String In l
                strTmp &= val & ","
            Next
            ' Each inner list becomes one parenthesised row, without the comma its loop appended
            ' last.
            strTmp = "(" & strTmp.TrimEnd(",") & ")"
            strValues &= strTmp & ","
        Next
        strValues = strValues.TrimEnd(",")

        strSQL = "DECLARE @valToUpdate dbo.tblt_Stramot_teleKat_Values;
        INSERT INTO  @valToUpdate(telekatalogId, teleKatColumnName, telekatValue)
        VALUES " & strValues & "
        EXEC dbo.Stramot_updateKatalog 
        @ToUpdate = @valToUpdate"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTr As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn, SQLTr)
                SQLCommand.Parameters.AddWithValue("@Name", If(Name, ""))
                Try
                    Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                        While SQLReader.Read
                            Dim msgNumber As String = SQLReader("msgNumber")
                            Select Case SQLReader("msgType")
                                Case "Ok"
                                    CloseResult = SQLReader("msgText")
                            End Select
                        End While
                    End Using

                    SQLTr.Commit()
                Catch ex As Exception
                    Dim strErrorText = ex.Message
                    SQLTr.Rollback()
                End Try
            End Using

        End Using

        Return CloseResult

    End Function

    ''' <summary>
    ''' Copies one entry through the copy procedure. Any returned row counts as success and yields
    ''' 1. No rows, or an exception that rolls back the transaction, yields 0.
    ''' </summary>
    Private Async Function SQL_Copy(TeleKatalogID As Long) As Task(Of Long)
        Dim ID As Long = TeleKatalogID

        Dim CloseResult As Long

        'SQL-Statement erstellen
        Dim strSQL As String = ""

        strSQL = "DECLARE @valToCopy dbo.tblt_Stramot_teleKatIds;
        INSERT INTO  @valToCopy(telekatalogId)
        VALUES (" & ID & ")
        EXEC dbo.Stramot_copyKatalog 
        @ToCopy = @valToCopy"

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTr As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn, SQLTr)
                Try
                    Using SQLReader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader
                        While SQLReader.Read
                            ' Eine Zeile zurückgegeben, wenn OK
                            CloseResult = 1
                        End While
                    End Using

                    SQLTr.Commit()
                Catch ex As Exception
                    Dim strErrorText = ex.Message
                    SQLTr.Rollback()
                End Try
            End Using

        End Using

        Return CloseResult

    End Function

    ''' <summary>
    ''' Runs the delete procedure for one ID and returns 1 after a commit, or 0 after a rollback
    ''' caused by an exception.
    ''' </summary>
    Private Async Function SQL_Delete(TeleKatalogID As Long) As Task(Of Long)
        Dim ID As Long = TeleKatalogID

        'SQL-Statement erstellen
        Dim strSQL As String = ""
        strSQL = "DECLARE @valToDelete dbo.tblt_Stramot_teleKatIds;
        INSERT INTO  @valToDelete(telekatalogId)
        VALUES (" & ID & ")
        EXEC dbo.Stramot_deleteKatalog 
        @toDelete = @valToDelete"

        Dim intReturn As Long

        'Neue Verbindung eröffnen
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim SQLTr As SqlClient.SqlTransaction = SQLConn.BeginTransaction(IsolationLevel.ReadCommitted)
            Using SQLCommand As New SqlClient.SqlCommand(strSQL, SQLConn, SQLTr)
                Try
                    SQLCommand.ExecuteNonQuery()

                    SQLTr.Commit()
                    intReturn = 1
                Catch ex As Exception
                    SQLTr.Rollback()
                    intReturn = 0
                End Try
            End Using
        End Using

        Return intReturn

    End Function

    ''' <summary>
    ''' Renames a level header's group. Cancel or empty input does nothing, and a name that already
    ''' exists anywhere is rejected. The new name is written as a SQL literal with its quotes
    ''' doubled, then all headers are reloaded from the table.
    ''' </summary>
    Private Async Sub EditGruppe(TeleKatalogGruppe As String, TeleKatalogGruppeID As Long)

        ' Input-Dialog zum Bearbeiten anzeigen
        Dim NewGruppe As New LoginDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = TeleKatalogGruppe,
            .NegativeButtonVisibility = True}

        Dim strNewName As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "'" & TeleKatalogGruppe & "' anpassen", "Bitte tragen Sie hier den neuen Namen ein.", NewGruppe)

        If strNewName <> Nothing Then
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' CheckDublette uses its own connection. Exit Sub inside this Using still disposes
                ' the connection opened above.
                If CheckDublette(strNewName) Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Diese Gruppe existiert bereits.", "Ok", "", "", "", 0)
                    Exit Sub
                Else

                    Dim ValuesList As New Dictionary(Of String, String) From {
                        {"TeleKatalogGruppe", "'" & strNewName.Replace("'", "''") & "'"},
                        {"TeleKatalogGruppeID", TeleKatalogGruppeID}
                        }
                    SQL.UpdateTable("tblTeleKatalogGruppe", "TeleKatalogGruppeID", TeleKatalogGruppeID, "", ValuesList, SQLConn)

                End If
            End Using

            SetGruppennamen()

            ShowStatusInfo("Eintrag gespeichert", "Green", 1, False)

        End If
    End Sub

    ''' <summary>
    ''' Wires up the page. The combo box is taken from UC_Gruppe0, and its handler is attached
    ''' before anything is selected. The headers are loaded and the levels emptied. If the combo
    ''' already holds items, selecting index 0 raises ComboBox_SelectionChanged, which fills level
    ''' 1. The loading indicator is switched off last.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        cboMainGroup = CType(UC_Gruppe0.Content.children(0), ComboBox)
        AddHandler cboMainGroup.SelectionChanged, AddressOf ComboBox_SelectionChanged

        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)

        SetGruppennamen()
        ResetGruppen()

        If cboMainGroup.Items.Count > 0 Then
            cboMainGroup.SelectedIndex = 0
        End If

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

End Class
