' Handles the salutation, billing-data and contact-search logic of the customer page. The
' salutation dropdown is filled from tblFieldValue when it is clicked. Picking an entry runs
' SetAnredetyp, which switches the layout between a private person and an organisation.
' CheckDublette and CheckBTDifferences compare the form's name and address fields with other
' customers in tblKunden and with the billing (BT) fields. SetBTValues loads the billing fields
' from the database while MainPagePropertys.boolAllowChanges is raised. The contact list is
' filtered by a search box through a one-second DispatcherTimer debounce. Every database call
' opens its own connection from the shared strAct* settings and uses MainPagePropertys.lngActID as
' the current customer number.
Imports Microsoft.VisualBasic.FileIO
Imports cyneren.base
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports MahApps.Metro.Controls
Imports System.Text.RegularExpressions

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

#Region "Properties"
#End Region

    ''' <summary>
    ''' Search box for the contact list; Search does nothing while it is Nothing, and
    ''' TxtSearch_TextChanged reads its text to choose the timer interval.
    ''' </summary>
    Private TxtSearch_Ansprechpartner As System.Windows.Controls.TextBox



    ''' <summary>
    ''' Returns True when another customer of the current client has the same trimmed name, street
    ''' and postal code/city; the query only runs when a changed field's title is one of the address
    ''' titles.
    ''' </summary>
    Private Function CheckDublette() As Boolean
        Dim boolReturn As Boolean = False
        'START DUBLETTENPRÜFUNG

        'Solange dieser Verpflichtend ist, können wir auf die Ergebnisprüfung verzichten
        For i = 0 To MainPagePropertys.lstCheckChanges.Count - 1
            ' The field title is found by walking three parents up from the changed control to a
            ' StackPanel whose first child is a UC_TextblockTitle; lower-casing makes the title
            ' match case-insensitive.
            Dim strText As String = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_Text.ToLower
            ' A pending change to clientid or isdeleted returns False at once, even if address
            ' fields changed as well.
            If strText = "clientid" OrElse strText = "isdeleted" Then
                Return boolReturn
            End If
        Next


        For i = 0 To MainPagePropertys.lstCheckChanges.Count - 1
            Dim strText As String = CType(CType(MainPagePropertys.lstCheckChanges(i).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_Text.ToLower
            ' The query runs once for each matching changed entry, and any hit sets the result to
            ' True; later runs never reset it to False.
            If strText = "plz und ort" OrElse strText = "straße und hausnummer" OrElse strText = "adresszusatz" Then
                ' ISNULL(LTRIM(RTRIM(...)),'') on both sides makes NULL and blank equal and
                ' ignores outer spaces, so ' Hauptstr. 1 ' matches 'Hauptstr. 1'.
                Dim sqlstr As String = "SELECT 1
                    FROM tblKunden
                    WHERE [ClientID] = @ClientID and Kundennummer<>@Kundennummer
                    AND ISNULL(LTRIM(RTRIM([Name])),'')         = ISNULL(LTRIM(RTRIM(@Name)),'')
                    AND ISNULL(LTRIM(RTRIM([Straße])),'')       = ISNULL(LTRIM(RTRIM(@Strasse)),'')
                    AND ISNULL(LTRIM(RTRIM([PLZ und Ort])),'')  = ISNULL(LTRIM(RTRIM(@PLZOrt)),'');"

                Using MainConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Using sc As New SqlCommand(sqlstr, MainConnection)
                        sc.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                        ' Nz turns a Nothing control text into "" before it is sent as a
                        ' parameter.
                        sc.Parameters.AddWithValue("@PLZOrt", Functions.Nz(UC_PLZundOrt.Content.children(0).text, ""))
                        sc.Parameters.AddWithValue("@Strasse", Functions.Nz(UC_Straße.Content.children(0).text, ""))
                        sc.Parameters.AddWithValue("@Name", Functions.Nz(UC_Name.Content.children(0).text, ""))
                        ' Excluding the current Kundennummer keeps a saved customer from matching
                        ' its own row.
                        sc.Parameters.AddWithValue("@Kundennummer", MainPagePropertys.lngActID)

                        Using sdr As SqlDataReader = sc.ExecuteReader()
                            ' Only the existence of a row matters; SELECT 1 returns no usable
                            ' data.
                            If sdr.HasRows Then
                                boolReturn = True
                            End If
                        End Using
                    End Using
                End Using
            End If
        Next
        Return boolReturn
    End Function

    ''' <summary>
    ''' Returns True when the billing name, postal code or city differ from the values taken from
    ''' the customer fields, compared after normalising.
    ''' </summary>
    Private Function CheckBTDifferences() As Boolean
        Dim boolReturn As Boolean = False


        ' Normalize trims, collapses whitespace runs to one space and upper-cases, e.g. "  max
        ' Muster " becomes "MAX MUSTER"; Nothing becomes "", so Nothing and empty compare equal.
        Dim Normalize As Func(Of String, String) = Function(s As String) If(s Is Nothing, String.Empty, Regex.Replace(s.Trim(), "\s+", " ").ToUpperInvariant())
        Dim IsEqual As Func(Of String, String, Boolean) = Function(a As String, b As String) Normalize(a) = Normalize(b)

        ' IsOrganisation also returns True for an empty salutation, so a blank Anrede is compared
        ' the organisation way.
        Dim bordOrganisation As Boolean = If(IsOrganisation(TeBlo_Anrede.Text), True, False)

        ' ===== RG-Vorderseite (Name) laut Ihren Vorgaben =====
        Dim OldBT_Rechnungsname As String = UC_BT_Name.Content.children(0).text
        Dim NewBT_Vorname As String = UC_Vorname.Content.children(0).text
        Dim NewBT_Nachname As String = UC_NachName.Content.children(0).text
        Dim NewBT_Adresszusatz As String = UC_Adresszusatz.Content.children(0).text
        ' For organisations UC_Name holds the company name; for persons the same control is
        ' labelled Adresszusatz by SetAnredetyp.
        Dim NewKD_Name As String = UC_Name.Content.children(0).text

        ' ===== RG-Vorderseite Plz/Ort =====
        Dim NewKD_PLZundOrt As String = UC_PLZundOrt.Content.children(0).text
        Dim NewKD_PLZ As String = String.Empty
        Dim NewKD_Ort As String = String.Empty
        ' A blank PLZundOrt leaves both the postal code and the city empty.
        If Not String.IsNullOrWhiteSpace(NewKD_PLZundOrt) Then
            Dim PlzOrt = Regex.Replace(NewKD_PLZundOrt.Trim(), "\s+", " ")
            ' Postal code first: "12345 Berlin" gives PLZ "12345" and Ort "Berlin"; only 4 or 5
            ' digits count as a postal code.
            Dim m = Regex.Match(PlzOrt, "^(?<plz>\d{4,5})\s+(?<ort>.+)$")
            If m.Success Then
                NewKD_PLZ = m.Groups("plz").Value
                NewKD_Ort = m.Groups("ort").Value
            Else
                ' Postal code last, with a lazy city group: "Bad Soden 65812" gives Ort "Bad
                ' Soden" and PLZ "65812".
                m = Regex.Match(PlzOrt, "^(?<ort>.+?)\s+(?<plz>\d{4,5})$")
                If m.Success Then
                    NewKD_PLZ = m.Groups("plz").Value
                    NewKD_Ort = m.Groups("ort").Value
                Else
                    ' Text matching neither pattern, e.g. "D-12345 Berlin", leaves PLZ empty and
                    ' becomes the city.
                    NewKD_Ort = PlzOrt ' Fallback: kompletter String als Ort
                End If
            End If
        End If

        ' ===== Alte/neue Lieferdaten =====
        Dim OldBT_PLZ As String = UC_BT_Postleitzahl.Content.children(0).text
        Dim OldBT_Ort As String = UC_BT_Stadt.Content.children(0).text

        ' ===== Gegenüberstellung (nur die von Ihnen angegebenen Punkte) =====
        If bordOrganisation = True Then
            ' ### ORGANISATION ###
            ' 1) Rechnungsname (RG-Vorderseite) vs. BT_Name
            If Not IsEqual(OldBT_Rechnungsname, NewKD_Name) Then boolReturn = True
        Else
            ' ### NICHT-ORGANISATION ###
            ' 1) RG-Vorderseite (Vorname + Nachname + Adresszusatz) vs. BT_Name
            Dim brOld As New List(Of String)
            ' Blank parts are skipped, so "Anna", "" and "c/o Meier" join to "Anna c/o Meier"
            ' without a double space.
            If Not String.IsNullOrWhiteSpace(NewBT_Vorname) Then brOld.Add(NewBT_Vorname)
            If Not String.IsNullOrWhiteSpace(NewBT_Nachname) Then brOld.Add(NewBT_Nachname)
            If Not String.IsNullOrWhiteSpace(NewBT_Adresszusatz) Then brOld.Add(NewBT_Adresszusatz)
            Dim sRgVorderseiteName As String = String.Join(" ", brOld)
            ' The joined person name is compared with the billing name under the same
            ' normalisation.
            If Not IsEqual(sRgVorderseiteName, OldBT_Rechnungsname) Then boolReturn = True
        End If

        ' 2) PlZ/Ort (RG-Vorderseite, getrennt) vs. BT_PLZ / BT_Ort
        If Not String.IsNullOrWhiteSpace(NewKD_PLZ) OrElse Not String.IsNullOrWhiteSpace(OldBT_PLZ) Then
            ' Postal codes are compared only when at least one side has a value.
            If Not IsEqual(NewKD_PLZ, OldBT_PLZ) Then boolReturn = True
        End If
        If Not String.IsNullOrWhiteSpace(NewKD_Ort) OrElse Not String.IsNullOrWhiteSpace(OldBT_Ort) Then
            ' Cities follow the same rule as postal codes, so a parsed city with a blank billing
            ' city counts as a difference.
            If Not IsEqual(NewKD_Ort, OldBT_Ort) Then boolReturn = True
        End If
        ' True means at least one of the name, postal-code or city comparisons differs.
        Return boolReturn
    End Function

    ''' <summary>
    ''' Each keystroke stops the previous timer and creates a new one, which debounces the search.
    ''' Empty text uses a zero interval, so the list is shown again at once; otherwise the search
    ''' waits one second after the last keystroke.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch_Ansprechpartner.Text & "") = 0 Then
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New Windows.Threading.DispatcherTimer() With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' The handler is attached after Start, but the DispatcherTimer ticks on the same
        ' dispatcher, so the first tick still reaches SearchFields.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf Me.SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each pause in typing trigger exactly one search.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()
        Call Search()
    End Sub

    Private Sub Search()
        If Not IsNothing(TxtSearch_Ansprechpartner) Then
            ' Each child of SP_Ansprechpartner is cast to UC_ElementAssigned, so the panel must
            ' hold only that control type.
            For Each uce As UC_ElementAssigned In SP_Ansprechpartner.Children
                ' Case-insensitive substring match on title or subtitle; entries that match
                ' neither are collapsed rather than removed.
                If InStr(uce.UC_Title.ToLower, TxtSearch_Ansprechpartner.Text.ToLower) > 0 Or InStr(uce.UC_SubTitle.ToLower, TxtSearch_Ansprechpartner.Text.ToLower) > 0 Then
                    uce.Visibility = Visibility.Visible
                Else
                    uce.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Sub MI_EditRabatte_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the discounts page through SwitchLockScreen for the current module.
        Call SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_Rabatte.xaml", True)
    End Sub

#Region "Funktionen"
    ''' <summary>
    ''' Rebuilds the salutation dropdown from the current client's tblFieldValue rows in group
    ''' ValtaRel_Anredetyp; clearing first keeps repeated clicks from adding duplicates.
    ''' </summary>
    Private Sub SetAnredetypen()
        DDB_Anrede.Items.Clear()
        Dim sqlstr = "select * from tblFieldValue where [Group]=@Anredetyp AND ClientID=@ClientID"
        Using MainConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sc As New SqlCommand(sqlstr, MainConnection)
                sc.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                sc.Parameters.AddWithValue("@Anredetyp", "ValtaRel_Anredetyp")
                Using scr As SqlDataReader = sc.ExecuteReader
                    Do While scr.Read
                        Dim MeI As New Windows.Controls.MenuItem With {.Header = "Einzelperson (" & scr.Item("FieldValue") & ")", .Icon = "Medien/Images/account_gray_32px.png", .Template = Me.FindResource("Template_DDBMenuItem")}
                        ' Tag layout: index 0 is FieldValueID, 1 is FieldValue, 2 is
                        ' thirdFieldValue or "", and 3 is secondFieldValue or Nothing;
                        ' Anredetyp_Click reads index 1.
                        Dim strTag As New List(Of String) From {CStr(scr.Item("FieldValueID")), CStr(scr.Item("FieldValue")), CStr(Functions.Nz(scr.Item("thirdFieldValue"), "")), Functions.Nz(scr.Item("secondFieldValue"), Nothing)}
                        MeI.Tag = strTag
                        ' Only the exact literal "Firma / Verein / Sonstiges" is shown as
                        ' Organisation; IsOrganisation and SetVornameNachname test the same
                        ' literal.
                        If scr.Item("FieldValue") = "Firma / Verein / Sonstiges" Then
                            MeI.Icon = "Medien/Images/organisation_gray_16px.png"
                            MeI.Header = "Organisation (" & scr.Item("FieldValue") & ")"
                        End If
                        AddHandler MeI.Click, AddressOf Anredetyp_Click
                        DDB_Anrede.Items.Add(MeI)
                    Loop
                End Using
            End Using
        End Using
    End Sub

    Private Sub btnAddLieferanschriften_Click(sender As Object, e As RoutedEventArgs)
    End Sub


    Private Sub Anredetyp_Click(sender As Object, e As RoutedEventArgs)
        ' Writes the chosen FieldValue into the Anrede field, then applies the matching layout.
        UC_Anrede.Content.children(0).text = sender.tag(1)
        SetAnredetyp(sender.tag(1))
    End Sub

    ''' <summary>
    ''' Returns True for the organisation literal and for an empty or Nothing text, because
    ''' Len(Nothing) is 0; any other salutation returns False.
    ''' </summary>
    Private Function IsOrganisation(Anrede As String) As Boolean
        Dim boolReturn As Boolean = False
        If Len(Anrede) > 0 Then
            If Anrede = "Firma / Verein / Sonstiges" Then
                boolReturn = True
            End If
        Else
            boolReturn = True
        End If
        Return boolReturn
    End Function

    ''' <summary>
    ''' Reads the stored salutation of the current customer; with no row the result stays "", and a
    ''' NULL column gives Nothing through Nz, which SetAnredetyp turns into the organisation
    ''' literal.
    ''' </summary>
    Private Function GetAnrede() As String
        Dim anrede As String = ""
        Dim sqlstr As String = "SELECT Anrede FROM tblKunden WHERE Kundennummer=@Kundennummer"
        Using MainConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sc As New SqlCommand(sqlstr, MainConnection)
                sc.Parameters.AddWithValue("@Kundennummer", MainPagePropertys.lngActID)
                Using scr As SqlDataReader = sc.ExecuteReader
                    If scr.Read Then anrede = Functions.Nz(scr("Anrede"), Nothing)
                End Using
            End Using
        End Using
        Return anrede
    End Function

    Private Sub SetAnredetyp(Anrede As String)
        ' Only Nothing is replaced; an empty string passes through, and IsOrganisation still
        ' treats it as an organisation.
        If IsNothing(Anrede) Then Anrede = "Firma / Verein / Sonstiges"
        TeBlo_Anrede.Text = Anrede
        SetVornameNachname(Anrede)
        If IsOrganisation(Anrede) Then
            SP_Adresszusatz.Visibility = Visibility.Collapsed
            SP_Name.Visibility = Visibility.Visible
            brdColorVorschau.Background = clsThememanager.Default_Blue_Light
            ColorGradientStop.Color = clsThememanager.Color_Default_Blue_Light3
            GrVornameNachname.Visibility = Visibility.Collapsed
            ' The organisation layout hides the first-name/last-name grid and gives the freed
            ' height to the name field (164 instead of 97).
            UC_Name.Height = 164
            System.Windows.Forms.Application.DoEvents()
            UCTitle_Name.UC_IsAllowNullVisibility = Visibility.Visible
            UCTitle_Vorname.UC_IsAllowNullVisibility = Visibility.Collapsed
            UCTitle_NachName.UC_IsAllowNullVisibility = Visibility.Collapsed
            ' The same UC_Name control is relabelled Firmenname here and Adresszusatz in the
            ' person branch, and its required marker is switched to match.
            UCTitle_Name.UC_Text = "Firmenname"
            Img_Anrede.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/organisation_gray_16px.png"))
            Img_RG.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/organisation_blue_32px.png"))
            SV_Privat.Visibility = Visibility.Collapsed
            SV_Organisation.Visibility = Visibility.Visible
        Else
            SP_Adresszusatz.Visibility = Visibility.Visible
            SP_Name.Visibility = Visibility.Collapsed
            brdColorVorschau.Background = clsThememanager.Default_Green
            ColorGradientStop.Color = clsThememanager.Color_Default_Green_Light1
            UC_Name.Height = 97
            GrVornameNachname.Visibility = Visibility.Visible
            System.Windows.Forms.Application.DoEvents()
            UCTitle_Name.UC_IsAllowNullVisibility = Visibility.Collapsed
            UCTitle_Vorname.UC_IsAllowNullVisibility = Visibility.Visible
            UCTitle_NachName.UC_IsAllowNullVisibility = Visibility.Visible
            UCTitle_Name.UC_Text = "Adresszusatz"
            Img_Anrede.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/account_gray_16px.png"))
            Img_RG.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/account_green_32px.png"))
            SV_Privat.Visibility = Visibility.Visible
            SV_Organisation.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Disables and dims the first-name/last-name grid only for the exact organisation literal; an
    ''' empty salutation keeps it enabled.
    ''' </summary>
    Private Sub SetVornameNachname(Anrede As String)
        If Anrede = "Firma / Verein / Sonstiges" Then
            GrVornameNachname.IsEnabled = False
            GrVornameNachname.Opacity = 0.5
        Else
            GrVornameNachname.IsEnabled = True
            GrVornameNachname.Opacity = 1
        End If
    End Sub

    Private Sub btnAcceptKDName_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' When e-invoicing is used, adds name, country, routing ID and mail to lstBTPflichtfelder and
    ''' shows their required markers; each call appends the controls again.
    ''' </summary>
    Private Sub SetBTPflichtfelder()
        If UseERechnung Then
            lstBTPflichtfelder.Add(UC_BT_Name)
            UC_BT_Teblo_Name.UC_IsAllowNullVisibility = Visibility.Visible
            lstBTPflichtfelder.Add(UC_BT_Land)
            UC_BT_Teblo_Land.UC_IsAllowNullVisibility = Visibility.Visible
            lstBTPflichtfelder.Add(UC_BT_LeitwegID)
            UC_BT_Teblo_LeitwegID.UC_IsAllowNullVisibility = Visibility.Visible
            lstBTPflichtfelder.Add(UC_BT_Mail)
            UC_TeBlo_Mail.UC_IsAllowNullVisibility = Visibility.Visible
        End If
    End Sub

#End Region

    Private Sub DDB_Anrede_Click(sender As Object, e As RoutedEventArgs)
        ' The dropdown is reloaded from the database on every click, so edits in tblFieldValue
        ' show without reopening the page.
        Call SetAnredetypen()
    End Sub

    ''' <summary>
    ''' Fills each billing field with GetKundenBusinessTermValue, keyed by the control's Tag, the
    ''' current customer and Now, over one shared connection. boolAllowChanges is True while the
    ''' fields are loaded and is reset in Finally even after an error.
    ''' </summary>
    Private Sub SetBTValues()
        If UseERechnung Then
            Try
                MainPagePropertys.boolAllowChanges = True
                Dim uccBTPflichtfelder As New List(Of UserControl)
                uccBTPflichtfelder.Add(UC_BT_Name)
                uccBTPflichtfelder.Add(UC_BT_StraßeUndHausnummer)
                uccBTPflichtfelder.Add(UC_BT_Postleitzahl)
                uccBTPflichtfelder.Add(UC_BT_Stadt)
                uccBTPflichtfelder.Add(UC_BT_Land)
                uccBTPflichtfelder.Add(UC_BT_Bundesland)
                uccBTPflichtfelder.Add(UC_BT_Mail)
                uccBTPflichtfelder.Add(UC_BT_Ansprechpartner)
                uccBTPflichtfelder.Add(UC_BT_Telefon)
                uccBTPflichtfelder.Add(UC_BT_LeitwegID)
                Using MainConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    For i = 0 To uccBTPflichtfelder.Count - 1
                        Dim uc As Object = uccBTPflichtfelder(i)
                        Dim strValue = GetKundenBusinessTermValue(uc.Tag, MainPagePropertys.lngActID, Now, MainConnection)

                        If TypeOf uc Is UC_Combobox Then
                            Dim cbo As ComboBox = uc.content.children(0)
                            ' The selection is cleared first, so a value with no matching item
                            ' leaves the combobox empty instead of showing an old choice.
                            cbo.SelectedIndex = -1
                            For ix = 0 To cbo.Items.Count - 1
                                'Wen UC_Combobox abgefragt wird dann wird der Schlüsseldatensatz geprüft und nicht iten(1)! \ DBnull.value wäre ein Zahl aber kein NULL. Deswegen wird [hier] gesetzt.
                                If cbo.Items(ix).row.itemarray(0) = strValue Then
                                    cbo.SelectedIndex = ix
                                    Exit For
                                End If
                            Next
                        Else
                            ' Controls that are not comboboxes take the value directly as their
                            ' text.
                            uc.content.children(0).text = strValue
                        End If
                    Next
                End Using
            Catch ex As Exception
                ' An error only shows its message; fields loaded before the failure keep their new
                ' values.
                MessageBox.Show(ex.Message)
            Finally
                MainPagePropertys.boolAllowChanges = False
            End Try
        End If
    End Sub

End Class
