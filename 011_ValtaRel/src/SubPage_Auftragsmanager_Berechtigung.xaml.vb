' Maintains which staff members of the current client and year belong to which approval
' department, stored as rows in tblAuftrBerechtigung that link a PersNr to an AbteilID.
' SetAbteilungen fills the department drop-down with live counts and a pseudo-entry tagged -1 for
' staff without a row. Abteilung_Click stores the chosen ID in TeBlo_Anrede.Tag, and LoadElements
' rebuilds the person list from that tag, giving each entry menus to move it, remove its
' permission or toggle the responsible star. Ctrl-click marks several entries, recognised by their
' blue border, and move and delete then act on all marked entries; afterwards the drop-down and
' the list are rebuilt.
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports MahApps.Metro.Controls
Imports Microsoft.SqlServer.Server
Imports System.Windows.Input

Public Class SubPage_Auftragsmanager_Berechtigung
    ''' <summary>
    ''' Inner text box of the UC_Search control, taken as the first child of its content in
    ''' SetHandler; Search reads its text.
    ''' </summary>
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Debounce timer for the search box. Each keystroke stops it and replaces it with a new
    ''' instance, so only the last timer started ever ticks.
    ''' </summary>
    Dim TimerSearchFlexiFields As New Threading.DispatcherTimer
    Dim cboAbteilung As ComboBox
    Dim intNichtZugeordnetCounter As Integer


    ''' <summary>
    ''' The order matters. SetHandler must run first because LoadElements clears the search text and
    ''' so raises TextChanged. SetAbteilungen must run before LoadElements because it sets
    ''' TeBlo_Anrede.Tag to -1 and fills DDB_Abteilungen, which LoadElements reads to build the move
    ''' menus. The first load therefore shows the unassigned staff.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SetHandler()
        SetAbteilungen()
        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            SetComboboxen(SQLConn)
        End Using
        LoadElements()
    End Sub

    Sub SetComboboxen(SQLConn As SqlConnection)
        Dim strSQL = "SELECT tblAuftrGenehmAbteil.AbteilName, tblAuftrGenehmAbteil.AbteilID
        FROM tblAuftrGenehmAbteil
        WHERE tblAuftrGenehmAbteil.ClientID = " & lngActClientID & "
        ORDER BY tblAuftrGenehmAbteil.AbteilLevel"

        SetValues.SetComboSource(Me.cboAbteilung, strSQL, "AbteilName|Text", "AbteilName", "AbteilID", SQLConn)
    End Sub
    ''' <summary>
    ''' Grabs the search text box from the template and subscribes it, so every edit goes through
    ''' the debounce timer.
    ''' </summary>
    Private Sub SetHandler()
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
    End Sub


    Private Sub Abteilung_SelectionChange(sender As Object, e As SelectionChangedEventArgs)
        LoadElements()
    End Sub

    ''' <summary>
    ''' Rebuilds SP_Elements for the department whose ID sits in TeBlo_Anrede.Tag (-1 means
    ''' unassigned). For each person it creates a UC_ElementAssigned whose drop-down holds a
    ''' "Verschieben nach" submenu with one entry per department, plus a delete entry in the
    ''' assigned case. It then updates the header text, the empty-state overlay and the count line.
    ''' </summary>
    Private Sub LoadElements()
        '--> Anzahl der geladenen Elemente wird angezeigt


        Me.SP_Elements.Children.Clear()
        ' Clearing the search box fires TextChanged, which starts a zero-interval timer; Search
        ' then runs with empty text and shows every new element.
        UC_Search.Content.children(0).text = ""

        ' Set either by SetAbteilungen (-1) or by Abteilung_Click (the clicked menu item's
        ' AbteilID).
        Dim ComboTag As Long = TeBlo_Anrede.Tag

        ' -1 is the pseudo-department for staff who have no row in tblAuftrBerechtigung.
        If ComboTag = -1 Then
            UCInfoLabel.Visibility = Visibility.Hidden
            ' The RIGHT JOIN keeps every personnel row, and the HAVING filter AbteilID IS NULL
            ' keeps only those without a permission row. Grouping on PersNr and name collapses
            ' duplicates, and staff in the 'Außer Dienst' group are excluded.
            strSQL = "SELECT vw_Personaldaten.PersNr, vw_Personaldaten.NameVorname
            FROM tblAuftrBerechtigung RIGHT JOIN vw_Personaldaten ON tblAuftrBerechtigung.PersNr = vw_Personaldaten.PersNr
            GROUP BY vw_Personaldaten.PersNr,vw_Personaldaten.NameVorname,tblAuftrBerechtigung.AbteilID,vw_Personaldaten.ClientID,vw_Personaldaten.Personengruppe,vw_Personaldaten.Year
            HAVING tblAuftrBerechtigung.AbteilID IS NULL AND vw_Personaldaten.ClientID = @ClientID AND vw_Personaldaten.Personengruppe <> 'Außer Dienst' AND vw_Personaldaten.Year = @Year
            ORDER BY NameVorname"
            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                    Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                        While SQLReader.Read
                            Dim PersNr As String = SQLReader("PersNr")
                            Dim Name As String = SQLReader("NameVorname")

                            ' The entry shows the person's name only; the subtitle stays empty, so
                            ' the search effectively matches on the name.
                            Dim UC As New UC_ElementAssigned With {.UC_Title = Name, .UC_SubTitle = "", .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_IsBorderVisibility = Visibility.Collapsed, .UC_ShowMouseOverEffect = True, .UC_IsImageVisibility = Visibility.Visible,
                           .UC_ImageSource = "pack://application:,,,/ValtaRel;component/Medien/Images/userimage_32px.png", .UC_ImageHeight = 24}
                            AddHandler UC.MouseDown, AddressOf UC_MouseDown

                            ' Container for the move targets; its submenu items are filled in the
                            ' loop below.
                            Dim NewDD As New MenuItem With {.Header = "Verschieben nach", .Template = FindResource("Template_DDBMenuItem")}
                            UC.ObjDDB.Items.Clear()
                            UC.ObjDDB.Items.Add(NewDD)


                            '--> Alle Abteilungen aus dem DDB auslesen und im Kontextmenü anzeigen, damit sie hin verschoben werden können
                            For i As Integer = 0 To DDB_Abteilungen.Items.Count - 1
                                ' Skips the Separator and the "Nicht zugeordnet" item (tag -1), so
                                ' only real departments become move targets.
                                If DDB_Abteilungen.Items(i).GetType().Name <> "Separator" Then
                                    If DDB_Abteilungen.Items(i).tag <> -1 Then
                                        Dim NewSubDD As New MenuItem With {.Header = DDB_Abteilungen.Items(i).header, .Template = FindResource("Template_DDBMenuItem")}
                                        Dim BerechtigungsTag As New BerechtigungsInfos
                                        BerechtigungsTag.Name = Name
                                        BerechtigungsTag.PersNr = PersNr
                                        BerechtigungsTag.OldAbteilID = ComboTag
                                        BerechtigungsTag.NewAbteilID = DDB_Abteilungen.Items(i).tag
                                        ' UC.Tag is overwritten on each pass and ends up holding
                                        ' the info for the last department. Multi-select moves
                                        ' only rely on its Name and PersNr, since the IDs are
                                        ' replaced from the clicked item.
                                        UC.Tag = BerechtigungsTag
                                        NewSubDD.Tag = BerechtigungsTag
                                        AddHandler NewSubDD.Click, AddressOf MI_ChangeAbteilung_Click
                                        NewDD.Items.Add(NewSubDD)
                                    End If
                                End If
                            Next

                            Me.SP_Elements.Children.Add(UC)
                        End While

                    End Using
                End Using
            End Using

            ' The header uses the separate distinct count query rather than the list size, e.g.
            ' "Nicht zugeordnet (12)".
            TeBlo_Anrede.Text = "Nicht zugeordnet (" & GetCounterNichtZugeordnet() & ")"
        Else
            UCInfoLabel.Visibility = Visibility.Visible
            ' Lists the permission rows of the selected department together with the person's name
            ' and responsible flag, excluding staff in the out-of-service group.
            strSQL = "SELECT tblAuftrBerechtigung.BerechtID, tblAuftrBerechtigung.GenehmVerantwortlicher, vw_Personaldaten.NameVorname, tblAuftrBerechtigung.PersNr
            FROM vw_Personaldaten INNER JOIN tblAuftrBerechtigung ON vw_Personaldaten.PersNr = tblAuftrBerechtigung.PersNr 
            WHERE (((tblAuftrBerechtigung.AbteilID) = @AbteilID) AND ((vw_Personaldaten.ClientID) = @ClientID) AND ((vw_Personaldaten.Personengruppe) <> 'außer Dienst') AND ((vw_Personaldaten.Year) = @Year))
            GROUP BY tblAuftrBerechtigung.BerechtID, tblAuftrBerechtigung.GenehmVerantwortlicher, vw_Personaldaten.NameVorname, tblAuftrBerechtigung.PersNr
            ORDER BY NameVorname"
            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    ' AddWithValue infers the parameter type from the Long ComboTag.
                    SQLCommand.Parameters.AddWithValue("@AbteilID", ComboTag)
                    SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear

                    Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                        While SQLReader.Read()
                            Dim PersNr As String = SQLReader("PersNr")
                            Dim Name As String = SQLReader("NameVorname")
                            ' Primary key of the permission row; move, delete and star updates all
                            ' address the row by this ID.
                            Dim BerechtID As Long = SQLReader("BerechtID")

                            Dim UC As New UC_ElementAssigned With {.UC_Title = Name, .UC_SubTitle = "", .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten", .UC_IsBorderVisibility = Visibility.Collapsed, .UC_ShowMouseOverEffect = True, .UC_IsImageVisibility = Visibility.Visible,
                           .UC_ImageSource = "pack://application:,,,/ValtaRel;component/Medien/Images/userimage_32px.png", .UC_ImageHeight = 24}
                            AddHandler UC.MouseDown, AddressOf UC_MouseDown

                            Dim NewDD As New MenuItem With {.Header = "Verschieben nach", .Template = FindResource("Template_DDBMenuItem")}

                            '--> Elemente die der zu löschenden Abteilung zugeordnet sind, können dort rausgelöscht werden
                            Dim NewDDDelete As New MenuItem With {.Header = "Berechtigung entfernen", .Tag = BerechtID & "|" & ComboTag, .Template = FindResource("Template_DDBMenuItem_Delete")}
                            AddHandler NewDDDelete.Click, AddressOf MI_DeleteBerechtigung_Click


                            UC.ObjDDB.Items.Clear()
                            UC.ObjDDB.Items.Add(NewDD)
                            UC.ObjDDB.Items.Add(NewDDDelete)

                            '--> Ist die Person als Verantwortlicher NA-Stelle eingestuft ?
                            '   In diesem Fall wird ein Stern eingeblendet
                            Dim oVerant As Boolean = Functions.Nz(SQLReader("GenehmVerantwortlicher"), 0)
                            ' The star's tag holds two strings: the BerechtID and the flag as
                            ' "True" or "False". SetStar reads and flips index 1.
                            Dim lObjTag As New List(Of String)
                            lObjTag.Add(BerechtID)
                            lObjTag.Add(oVerant)
                            ' A yellow star marks a responsible person and a grey star marks the
                            ' others. A null flag becomes False through Nz.
                            Dim imgStar As New Image With {.Height = 16, .Width = 16, .Tag = lObjTag, .Margin = New Thickness(0, 2.5, 5, 2.5)}
                            If oVerant Then
                                imgStar.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))
                            Else
                                imgStar.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstargray_32px.png"))
                            End If
                            AddHandler imgStar.MouseDown, AddressOf SetStar
                            UC.UC_IsImageVisibility = Visibility.Visible
                            UC.GrObjects_Right.Children.Add(imgStar)

                            For i As Integer = 0 To DDB_Abteilungen.Items.Count - 1
                                If DDB_Abteilungen.Items(i).GetType().Name <> "Separator" Then
                                    If DDB_Abteilungen.Items(i).tag <> -1 Then
                                        Dim NewSubDD As New MenuItem With {.Header = DDB_Abteilungen.Items(i).header, .Template = FindResource("Template_DDBMenuItem")}
                                        Dim BerechtigungsTag As New BerechtigungsInfos
                                        BerechtigungsTag.Name = Name
                                        BerechtigungsTag.PersNr = PersNr
                                        BerechtigungsTag.OldAbteilID = ComboTag
                                        BerechtigungsTag.NewAbteilID = DDB_Abteilungen.Items(i).tag
                                        BerechtigungsTag.BerechtID = BerechtID
                                        UC.Tag = BerechtigungsTag
                                        NewSubDD.Tag = BerechtigungsTag

                                        ' Moving to the department already shown is pointless, so
                                        ' that department is left out of the submenu.
                                        If BerechtigungsTag.OldAbteilID <> BerechtigungsTag.NewAbteilID Then
                                            AddHandler NewSubDD.Click, AddressOf MI_ChangeAbteilung_Click
                                            NewDD.Items.Add(NewSubDD)
                                        End If
                                    End If

                                End If

                            Next

                            Me.SP_Elements.Children.Add(UC)
                        End While

                    End Using
                End Using
            End Using

            ' Here the count is simply the number of entries just built, e.g. "Vertrieb (4)".
            TeBlo_Anrede.Text = GetAbteilName(ComboTag) & " (" & SP_Elements.Children.Count & ")"
        End If

        ' Shows the empty-state overlay when the query returned no rows.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Hidden
        End If
        TeBloAnzahl.Text = "Anzahl: " & Me.SP_Elements.Children.Count
    End Sub

    ''' <summary>
    ''' Moves people to the department named by the clicked submenu item. Persons with OldAbteilID
    ''' -1 get a new permission row; the others have the AbteilID of their existing row changed.
    ''' Afterwards the drop-down counts are rebuilt and the previously shown department is reloaded.
    ''' </summary>
    Private Sub MI_ChangeAbteilung_Click(Sender As Object, e As RoutedEventArgs)
        Dim SelectedElements As New List(Of UC_ElementAssigned)
        Dim ElementToChange As BerechtigungsInfos

        ' Entries count as selected when their border brush is Default_Blue, which UC_MouseDown
        ' sets on Ctrl-click.
        For Each Element As UC_ElementAssigned In SP_Elements.Children
            If Element.UC_BorderBrush.ToString = clsThememanager.Default_Blue.ToString Then SelectedElements.Add(Element)
        Next

        '--> Wenn es mehrere ausgewählte Elemente gibt, werden alle Elemente 
        If SelectedElements.Count > 0 Then
            For i = 0 To SelectedElements.Count - 1
                ' The clicked item's tag supplies the source and target department for every
                ' selected person.
                Dim tag As BerechtigungsInfos = Sender.tag
                ' The element's own tag supplies PersNr and BerechtID.
                ElementToChange = SelectedElements(i).Tag
                ElementToChange.OldAbteilID = tag.OldAbteilID
                ElementToChange.NewAbteilID = tag.NewAbteilID

                '--> wenn AbteilID = -1 --> Neuer Eintrag in Berechtigungstabelle 
                If ElementToChange.OldAbteilID = -1 Then
                    Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                        Dim dic As New Dictionary(Of String, String)
                        dic.Add("AbteilID", ElementToChange.NewAbteilID)
                        dic.Add("PersNr", "'" & ElementToChange.PersNr & "'")
                        SQL.InsertInto("tblAuftrBerechtigung", dic, SQLConnection)
                    End Using
                Else
                    Dim berechtID As Long = CType(ElementToChange.BerechtID, Long)
                    Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                        Dim newKeyValue As New Dictionary(Of String, String)
                        newKeyValue.Add("AbteilID", ElementToChange.NewAbteilID)
                        SQL.UpdateTable("tblAuftrBerechtigung", "BerechtID", berechtID, "", newKeyValue, SQLConn)
                    End Using
                End If

                SelectedElements(i).Tag = ElementToChange.OldAbteilID
            Next

        Else '--> Es ist nur ein Element ausgewählt
            ' Without a selection, the clicked item's tag already describes exactly one person and
            ' the target department.
            ElementToChange = Sender.Tag

            If ElementToChange.OldAbteilID = -1 Then
                Using SQLConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    Dim dic As New Dictionary(Of String, String)
                    dic.Add("AbteilID", ElementToChange.NewAbteilID)
                    dic.Add("PersNr", "'" & ElementToChange.PersNr & "'")
                    SQL.InsertInto("tblAuftrBerechtigung", dic, SQLConnection)
                End Using
            Else
                Dim berechtID As Long = CType(ElementToChange.BerechtID, Long)
                Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                    Dim newKeyValue As New Dictionary(Of String, String)
                    newKeyValue.Add("AbteilID", ElementToChange.NewAbteilID)
                    SQL.UpdateTable("tblAuftrBerechtigung", "BerechtID", berechtID, "", newKeyValue, SQLConn)
                End Using
            End If
        End If

        ' The sender's tag is set to the source department so Abteilung_Click reloads that view.
        ' For example, moving from department 3 to 5 reloads department 3. LoadElements then
        ' overwrites the header text that Abteilung_Click took from the submenu header.
        Sender.Tag = ElementToChange.OldAbteilID
        SetAbteilungen()
        Abteilung_Click(Sender, Nothing)
    End Sub

    ''' <summary>
    ''' Looks up a department name within the current client. It returns an empty string when the ID
    ''' does not exist, e.g. for -1.
    ''' </summary>
    Private Function GetAbteilName(AbteilID As Long) As String

        Dim RES As String = ""
        Dim strSQL As String = "select AbteilName from tblAuftrGenehmAbteil where AbteilID=@AbteilID and ClientID=@ClientID"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.AddWithValue("@AbteilID", AbteilID)
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                    If SQLReader.Read Then
                        RES = SQLReader("AbteilName")
                    End If
                End Using
            End Using
        End Using

        Return RES

    End Function

    ''' <summary>
    ''' Returns the name of the first department found for the given PersNr in the current client,
    ''' or an empty string. It runs on the caller's open connection.
    ''' </summary>
    Private Function GetAbteilung(PersNr As String, SQLConn As SqlConnection) As String
        Dim res As String = ""
        Dim abteilungQuery As String = "
        SELECT g.AbteilName
        FROM tblAuftrGenehmAbteil g
        JOIN tblAuftrBerechtigung b ON g.AbteilID = b.AbteilID
        WHERE b.PersNr = @PersNr AND g.ClientID = @ClientID"

        Using abteilungCommand As New SqlCommand(abteilungQuery, SQLConn)
            abteilungCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            abteilungCommand.Parameters.AddWithValue("@PersNr", PersNr)

            Using abteilungReader As SqlDataReader = abteilungCommand.ExecuteReader()
                If abteilungReader.Read() Then
                    res = abteilungReader("AbteilName")
                End If
            End Using
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Toggles the responsible flag of one permission row. It swaps the star image, keeps the new
    ''' state in the image's tag so the next click flips it again, and writes the flag to the
    ''' database at once.
    ''' </summary>
    Private Sub SetStar(sender As Object, e As MouseButtonEventArgs)
        ' The tag list stores strings, so both values are converted back here ("True"/"False" to
        ' Boolean).
        Dim BerechtID As Long = sender.tag(0)
        Dim GenehmVerantwortlicher As Boolean = sender.tag(1)
        GenehmVerantwortlicher = Not GenehmVerantwortlicher

        Dim img As Image = sender
        If GenehmVerantwortlicher Then
            img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))
        Else
            img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstargray_32px.png"))
        End If

        ' Stores the new state back into index 1 of the tag list as a string.
        sender.tag(1) = GenehmVerantwortlicher

        '--> Den aktuellen Wert in TAG sichern, damit die ÄNderungen gespeichert werden können

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Dim NewKeyValue As New Dictionary(Of String, String)
            ' CLng(True) is -1 in Visual Basic, so the value passed is "-1" or "0".
            NewKeyValue.Add("GenehmVerantwortlicher", CLng(GenehmVerantwortlicher))
            SQL.UpdateTable("tblAuftrBerechtigung", "BerechtID", BerechtID, "", NewKeyValue, SQLConn)
        End Using
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        SaveData()
    End Sub

    ''' <summary>
    ''' Hands the current module and page address to SwitchLockScreen with False.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Debounces filtering: non-empty text waits one second after the last keystroke, while empty
    ''' text filters on the next dispatcher pass. For example, typing "mei" quickly starts three
    ''' timers, but only the last one, started after "i", reaches its tick.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        '--> Wenn 0, dann sofort filtern

        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Threading.DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()

        ' The handler is attached after Start, but the tick is raised later on the dispatcher, so
        ' it is in place in time.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub


    ''' <summary>
    ''' Stopping the timer makes each debounce fire only once.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()

    End Sub

    ''' <summary>
    ''' Hides the entries whose title and subtitle both lack the search text, ignoring case. InStr
    ''' returns 0 when the text is absent; for an empty search text it returns 1, so every entry
    ''' becomes visible.
    ''' </summary>
    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each Element As UC_ElementAssigned In SP_Elements.Children
                If InStr(Element.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(Element.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    Element.Visibility = Visibility.Visible
                Else
                    Element.Visibility = Visibility.Collapsed
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Counts the distinct active staff of the current client and year who have no permission row.
    ''' It is used in the drop-down item and in the unassigned header; the result is 0 if nothing is
    ''' read.
    ''' </summary>
    Private Function GetCounterNichtZugeordnet() As Integer
        Dim ret As Integer

        Dim strSQL = "
        SELECT COUNT(DISTINCT vw_Personaldaten.PersNr) AS AnzahlOhneAbteilID
        FROM tblAuftrBerechtigung
        RIGHT JOIN vw_Personaldaten ON tblAuftrBerechtigung.PersNr = vw_Personaldaten.PersNr
        WHERE tblAuftrBerechtigung.AbteilID IS NULL AND vw_Personaldaten.Personengruppe <> 'Außer Dienst' AND vw_Personaldaten.ClientID = @ClientID AND vw_Personaldaten.Year = @Year"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                    If SQLReader.Read() Then
                        ret = SQLReader("AnzahlOhneAbteilID")
                    End If
                End Using
            End Using
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Rebuilds the department drop-down: first the "Nicht zugeordnet" entry tagged -1, then a
    ''' separator, then one entry per department of the client ordered by AbteilLevel, each labelled
    ''' with its live person count, e.g. "Einkauf (7)". Every entry routes to Abteilung_Click.
    ''' </summary>
    Private Sub SetAbteilungen()
        DDB_Abteilungen.Items.Clear()
        Dim nullMenuItem = New MenuItem With {.Header = "Nicht zugeordnet (" & GetCounterNichtZugeordnet() & ")", .Icon = "Medien/Icons/save2_16px.png", .Tag = -1, .Template = FindResource("Template_DDBMenuItem")}

        '--> dieses verwende ich beim Lade der Elemente!
        DDB_Abteilungen.Items.Add(nullMenuItem)
        AddHandler nullMenuItem.Click, AddressOf Abteilung_Click

        '--> Immer eine Spezial Menüitem mit den Parametern surf null drin, weil später die Liste leer sein kann
        TeBlo_Anrede.Tag = -1
        ' LoadElements skips this entry by its type name when building move targets.
        DDB_Abteilungen.Items.Add(New Separator With {.Template = Application.Current.FindResource("VsMenuSep")})

        Dim strSQL As String = "SELECT tblAuftrGenehmAbteil.AbteilName, tblAuftrGenehmAbteil.AbteilID
        FROM tblAuftrGenehmAbteil
        WHERE tblAuftrGenehmAbteil.ClientID = @ClientID
        ORDER BY tblAuftrGenehmAbteil.AbteilLevel"

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                    While SQLReader.Read
                        ' GetAbteilCount runs on the same connection while this reader is still
                        ' open.
                        Dim NewMIItem = New MenuItem With {.Header = SQLReader("AbteilName") & " (" & GetAbteilCount(SQLReader("AbteilID"), SQLConn) & ")", .Icon = "Medien/Icons/save2_16px.png", .Template = FindResource("Template_DDBMenuItem")}
                        ' The AbteilID is kept in the tag; LoadElements compares it with -1 and
                        ' copies it into BerechtigungsInfos.NewAbteilID.
                        NewMIItem.Tag = SQLReader("AbteilID")
                        AddHandler NewMIItem.Click, AddressOf Abteilung_Click
                        DDB_Abteilungen.Items.Add(NewMIItem)
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Counts the distinct active staff with a permission row for the given department, client and
    ''' year. It uses the caller's connection and returns 0 if no row is read.
    ''' </summary>
    Private Function GetAbteilCount(AbteilID As Long, SQLConn As SqlConnection) As Integer
        Dim ret As Integer

        Dim strSQL As String = "SELECT COUNT(DISTINCT vw_Personaldaten.PersNr) AS Anzahl
        FROM tblAuftrBerechtigung
        RIGHT JOIN vw_Personaldaten ON tblAuftrBerechtigung.PersNr = vw_Personaldaten.PersNr
        WHERE tblAuftrBerechtigung.AbteilID =@AbteilID AND vw_Personaldaten.Personengruppe <> 'Außer Dienst' AND vw_Personaldaten.ClientID = @ClientID AND vw_Personaldaten.Year = @Year"

        Using SQLCommand As New SqlCommand(strSQL, SQLConn)
            SQLCommand.Parameters.AddWithValue("@AbteilID", AbteilID)
            SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
            SQLCommand.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
            Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                If SQLReader.Read Then
                    ret = SQLReader("Anzahl")
                End If
            End Using
        End Using

        Return ret
    End Function

    ''' <summary>
    ''' Works for any sender with Header and Tag, such as the drop-down items and the move and
    ''' delete menu items. The tag becomes the department to load.
    ''' </summary>
    Private Sub Abteilung_Click(sender As Object, e As RoutedEventArgs)
        TeBlo_Anrede.Text = sender.header
        TeBlo_Anrede.Tag = sender.tag
        LoadElements()
    End Sub

    Private Sub CreateContextMenu()

    End Sub
    ''' <summary>
    ''' Data carried by each move menu item and each list entry. BerechtID stays 0 for unassigned
    ''' persons, and OldAbteilID -1 marks them for insertion.
    ''' </summary>
    Private Class BerechtigungsInfos
        Public Name As String
        Public PersNr As String
        Public NewAbteilID As Long
        Public OldAbteilID As Long
        Public BerechtID As Long
    End Class
    ''' <summary>
    ''' Ctrl-click toggles the clicked entry between selected (blue border and left marker) and
    ''' unselected. When at least one entry is selected, only the selected entries keep their edit
    ''' menu visible; with no selection all menus show again. A click without Ctrl clears every
    ''' selection.
    ''' </summary>
    Private Async Sub UC_MouseDown(sender As Object, e As MouseEventArgs)
        If (System.Windows.Input.Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
            Dim UC As UC_ElementAssigned = sender
            If UC.UC_BorderBrush.ToString = clsThememanager.Default_Blue.ToString Then
                UC.UC_BorderBrush = clsThememanager.BorderLine_GrayLight
                UC.UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
            Else
                UC.UC_BorderBrush = clsThememanager.Default_Blue
                UC.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
                UC.UC_LeftHinweisBorderBackground = clsThememanager.Default_Blue
            End If
            Dim MultiSelection As Boolean = False
            For Each element As UC_ElementAssigned In SP_Elements.Children
                If element.UC_IsLeftHinweisBorderVisibility = Visibility.Visible Then
                    element.UC_IsEditDDBVisibility = Visibility.Visible
                    MultiSelection = True
                Else
                    element.UC_IsEditDDBVisibility = Visibility.Hidden
                End If
            Next

            If MultiSelection = False Then
                For Each element As UC_ElementAssigned In SP_Elements.Children
                    element.UC_IsEditDDBVisibility = Visibility.Visible
                Next
            End If
        Else
            ' A plain click drops the multi-selection, so later menu actions apply to the clicked
            ' entry alone.
            For Each element As UC_ElementAssigned In SP_Elements.Children
                element.UC_BorderBrush = clsThememanager.BorderLine_GrayLight
                element.UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
                element.UC_IsEditDDBVisibility = Visibility.Visible
            Next
        End If

    End Sub

    ''' <summary>
    ''' Löscht einzelne oder mehrere Verknüpfungens
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e"></param>
    Private Async Sub MI_DeleteBerechtigung_Click(Sender As Object, e As RoutedEventArgs)
        ' Asks for confirmation first; a negative answer leaves everything unchanged.
        Dim oResult = Await ShowMessageBox(CurrentWindow, "Berechtigung entfernen", "Möchten Sie die Berechtigung wirklich entfernen?", "Ja", "Nein", "",, enumMessageStyle.Affirmative_and_Negative)

        If oResult Then

            '--> AbteilID sichern
            Dim AbteilID As Long = Split(Sender.tag, "|")(1)

            Dim SelectedElements As New List(Of UC_ElementAssigned)
            For Each Element As UC_ElementAssigned In SP_Elements.Children
                If Element.UC_BorderBrush.ToString = clsThememanager.Default_Blue.ToString Then SelectedElements.Add(Element)
            Next

            '--> Verbindung zwischen Personen und Abteilungen aufheben (= Löschen)

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                ' With marked entries, each marked entry's permission row is deleted by the
                ' BerechtID in its BerechtigungsInfos tag.
                If SelectedElements.Count > 0 Then '--> mehrere Elemente werden gelöscht

                    For i = 0 To SelectedElements.Count - 1
                        Dim BerechtID As Long = CType(SelectedElements(i).Tag, BerechtigungsInfos).BerechtID
                        SQL.Delete("tblAuftrBerechtigung", "BerechtID", BerechtID, SQLConn)
                    Next

                Else '--> nur ein Element wird gelöscht
                    ' Without a selection, only the row named in the clicked item's tag is
                    ' deleted.
                    Dim BerechtID As Long = Split(Sender.tag, "|")(0)
                    SQL.Delete("tblAuftrBerechtigung", "BerechtID", BerechtID, SQLConn)
                End If
            End Using

            '--> Anzeige aktualisieren
            Sender.Tag = AbteilID
            SetAbteilungen() '---> DDB Anzeige aktualisieren
            Abteilung_Click(Sender, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Validates the page with CheckBeforeSave and shows the returned message, stopping there if it
    ''' is not empty; otherwise it reloads the list.
    ''' </summary>
    Private Async Sub SaveData()
        Dim errMsg As String = CheckBeforeSave(Me, , True)

        If Len(errMsg) > 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", errMsg, "Ok",,)
            Exit Sub
        End If

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
        End Using

        LoadElements()

    End Sub

    ''' <summary>
    ''' After confirmation, deletes the tblPersonalkolonne row whose KolID is in tag(0), using
    ''' tag(1) as the display name in the messages. The row is deleted only if vw_Personaldaten has
    ''' no rows for that KolID and client; the list is reloaded in either case.
    ''' </summary>
    Private Async Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)
        Dim oResult = Await ShowMessageBox(CurrentWindow, "Kolonne löschen", "Möchten Sie " & sender.tag(1) & " wirklich löschen?", "Ja", "Nein", "",, enumMessageStyle.Affirmative_and_Negative)

        If oResult Then
            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
                Dim strSQL = "SELECT * FROM vw_Personaldaten WHERE KolID=@KolID AND ClientID=@ClientID"
                Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                    SQLCommand.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                    SQLCommand.Parameters.AddWithValue("@KolID", sender.tag(0))
                    Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader
                        ' Any matching personnel row blocks the deletion and triggers the error
                        ' message instead.
                        If SQLReader.HasRows = False Then
                            Using DeleteCommand As New SqlCommand("DELETE FROM tblPersonalkolonne WHERE KolID=@KolID", SQLConn)
                                DeleteCommand.Parameters.AddWithValue("@KolID", sender.tag(0))
                                DeleteCommand.ExecuteNonQuery()
                            End Using
                        Else
                            '--> Es wurde schon Kolonnenbewegungen ergangen - dementsprechend kann nicht gelöscht werden
                            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", sender.tag(1) & " wurde schon bebucht und kann nicht gelöscht werden.", "Ok",,)
                        End If
                    End Using
                End Using
            End Using
            LoadElements()
        End If

    End Sub
End Class
