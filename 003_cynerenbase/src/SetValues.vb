' Fills WPF ComboBoxes with lookup lists read from SQL Server, plus one variant that reads through
' OLE DB, and writes two account and setup values back to the database. Each SetComboSource_*
' method builds a SELECT, most of them filtered by client and many by year, and passes it to the
' private SetSource. SetSource runs the query, binds the rows as a DataView, stores the Tag and
' both member paths on the ComboBox, and tries to keep the previous selection. SetSource opens the
' connection itself when needed and closes it only in that case, while SetComboSource_MDB and
' SetLoginPassword expect an open connection. Nearly all errors are caught and swallowed, so a
' failed load leaves the ComboBox as it was.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Controls

''' <summary>
''' All members are Shared and the class keeps no fields, so calls need no instance and share
''' nothing except the connections passed in.
''' </summary>
Public Class SetValues

    Public Shared Sub SetBackendPathInTable(strActBackendPath As String, Conn_SQL As SqlConnection)
        Try
            ' Single quotes are doubled so the path stays inside the SQL literal. The UPDATE has
            ' no WHERE clause, so every row of tblCynerenClientActual gets the path. Any error is
            ' swallowed, and the caller gets no signal.
            SQL.ExecuteSQLString("UPDATE tblCynerenClientActual SET Backendpfad = '" & Replace(strActBackendPath, "'", "''") & "'", Conn_SQL, 0, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shared core of every SQL Server combo method. The DisplayMemberPath and SelectedValuePath
    ''' passed in must name columns or aliases the query returns, for example "KFZ" and
    ''' "Kennzeichen" for the vehicle list; otherwise the ComboBox shows and returns nothing useful.
    ''' </summary>
    Private Shared Sub SetSource(ByVal cbo As ComboBox, ByVal strSQL As String, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        ' Records whether this call opened the connection, so the Finally block closes only
        ' connections it opened itself.
        Dim IsOpen As Boolean = False
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                IsOpen = True
            Catch ex As Exception
                ' When the connection cannot be opened, the method returns before touching cbo, so
                ' the ComboBox keeps its old items, Tag and selection.
                Exit Sub
            End Try
        End If

        Try
            Dim dt As DataTable
            ' The whole result set is loaded into the DataTable before cbo is changed, so a
            ' failing query jumps to the Catch with the ComboBox still showing its previous items.
            Using command As New SqlCommand(strSQL, Conn_SQL)
                Using reader As SqlDataReader = command.ExecuteReader()
                    dt = New DataTable()
                    dt.Load(reader)
                End Using
            End Using

            ' The selection is read before ItemsSource is replaced, because replacing the source
            ' can clear it.
            Dim objExistingSelectedValue = cbo.SelectedValue
            cbo.ItemsSource = dt.DefaultView
            cbo.Tag = Tag
            cbo.DisplayMemberPath = strDisplayMemberPath
            cbo.SelectedValuePath = strSelectedValuePath
            ' The old value is selected again only when some row of the new list holds the same
            ' value in the SelectedValuePath column; if no row matches, the ComboBox has no
            ' selection. When nothing was selected before, nothing is restored.
            If Not IsNothing(objExistingSelectedValue) Then
                cbo.SelectedValue = objExistingSelectedValue
            End If
        Catch ex As Exception

        Finally
            ' The connection is closed only when this call opened it. A connection the caller
            ' had already opened stays open for further use.
            If IsOpen Then Conn_SQL.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Public entry for caller-written SQL; it only forwards to SetSource, so the same open, close
    ''' and error rules apply, and the caller is responsible for the SQL text.
    ''' </summary>
    Public Shared Sub SetComboSource(ByVal cbo As ComboBox, ByVal strSQL As String, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Lists each person of the client once, and only when the person is not deleted, has a name,
    ''' belongs to one of the given groups, and has a validity period that covers the whole span
    ''' from GueltigVon to GueltigBis.
    ''' </summary>
    Public Shared Sub SetComboSource_Personaldaten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                                   ByVal lngClientID As Long, Conn_SQL As SqlConnection, Optional strPersonengruppe As String = "Personal", Optional GueltigVon As DateTime = Nothing, Optional GueltigBis As DateTime = Nothing)

        ' Omitted dates arrive as DateTime.MinValue and are replaced with the current time.
        If GueltigVon = DateTime.MinValue Then GueltigVon = Now
        If GueltigBis = DateTime.MinValue Then GueltigBis = Now

        ' Several groups can be passed already joined with the separator ',' as in
        ' "Personal','Fremd", which splits into Personal and Fremd. A Nothing argument becomes ""
        ' and yields IN (''), which matches only an empty group name.
        Dim arrPersonengruppen As String() = If(strPersonengruppe, "").Split(New String() {"','"}, StringSplitOptions.None)
        ' Each part has its single quotes doubled after the split, so a group "A'B" is written as
        ' 'A''B' and the rejoined IN list stays well formed.
        For i As Integer = 0 To arrPersonengruppen.Length - 1
            arrPersonengruppen(i) = Replace(arrPersonengruppen(i), "'", "''")
        Next

        ' A row qualifies when GültigVon is on or before GueltigVon and GültigBis is on or after
        ' GueltigBis. With both dates defaulted to Now, this means valid at this moment. GROUP BY
        ' collapses several qualifying rows of one person, such as several validity periods, into
        ' one entry.
        Dim strSQL As String = "SELECT [PersNr], NameVorname
        FROM vw_Personaldaten 
        WHERE (GültigVon <=  '" & Functions.FormatDateToSQLDate(GueltigVon) & "') AND (GültigBis >= '" & Functions.FormatDateToSQLDate(GueltigBis) & "') AND (NameVorname Is not null) AND (IsDeleted=0) AND Personengruppe IN ('" & String.Join("','", arrPersonengruppen) & "') AND (ClientID= " & lngClientID & ") 
        GROUP BY [PersNr], NameVorname
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Same person list, but filtered only by client and Year. Validity dates, deletion flag,
    ''' missing names and person group are not checked.
    ''' </summary>
    Public Shared Sub SetComboSource_Personaldaten_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                                   ByVal lngClientID As Long, ByVal lngYear As Long, Conn_SQL As SqlConnection)


        ' Without the date and group filters a person can match many rows; GROUP BY on PersNr and
        ' NameVorname still yields one entry per distinct pair.
        Dim strSQL As String = "SELECT [PersNr], NameVorname
        FROM vw_Personaldaten 
        WHERE ClientID= " & lngClientID & " AND Year=" & lngYear & "
        GROUP BY [PersNr], NameVorname
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' An omitted Year is Nothing, which for a Long is 0, so the query then asks for [Year] = 0.
    ''' Rows with Löschen set to anything other than 0 are left out.
    ''' </summary>
    Public Shared Sub SetComboSource_FahrzeugeUndGeräte(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        ' KFZ joins plate and description, for example plate "AB-123" with description "Traktor"
        ' gives "AB-123 (Traktor)". A null or empty description gives the plate alone.
        Dim strSQL As String = "SELECT Kennzeichen,
        CASE
        WHEN Fahrzeugbeschreibung IS NOT NULL AND Fahrzeugbeschreibung <> ''
        THEN Kennzeichen + ' (' + Fahrzeugbeschreibung + ')'
        ELSE Kennzeichen
        END AS KFZ
        FROM tblFahrzeugeUndGeräte
        WHERE ClientID = " & ClientID & " AND [Year] = " & Year & " AND Löschen=0
        ORDER BY Kennzeichen"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Filtered by client only, so vehicles of every year and those with Löschen set are listed
    ''' too.
    ''' </summary>
    Public Shared Sub SetComboSource_FahrzeugeUndGeräte_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT Kennzeichen,
        CASE
        WHEN Fahrzeugbeschreibung IS NOT NULL AND Fahrzeugbeschreibung <> ''
        THEN Kennzeichen + ' (' + Fahrzeugbeschreibung + ')'
        ELSE Kennzeichen
        END AS KFZ
        FROM tblFahrzeugeUndGeräte
        WHERE ClientID = " & ClientID & " 
        ORDER BY Kennzeichen"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Users are matched on LastClientID, so a user is listed for the client recorded as their last
    ''' one, and deleted users are excluded.
    ''' </summary>
    Public Shared Sub SetComboSource_Users(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT UserID, NTUser
        FROM tblUser
        WHERE LastClientID=" & lngClientID & " AND isDeleted=0 ORDER BY NTUser"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Status values are tblFieldValue rows of the group 'Auftragsstatus' for this client.
    ''' FieldIdentity and FieldValue are the columns the paths can name.
    ''' </summary>
    Public Shared Sub SetComboSource_Auftragsstatus(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblFieldValue.FieldIdentity, tblFieldValue.FieldValue
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])='Auftragsstatus') AND ((tblFieldValue.ClientID)=" & ClientID & "))
        ORDER BY tblFieldValue.FieldValue"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Keeps only non-deleted material rows of the given client and year whose KraftstoffID is 0.
    ''' An omitted Year becomes 0. Without ORDER BY, SQL Server returns rows in no guaranteed order.
    ''' </summary>
    Public Shared Sub SetComboSource_Material(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT vw_LagerMaterialJahressummen.Material, vw_LagerMaterialJahressummen.Kombo, vw_LagerMaterialJahressummen.LagerMatID, vw_LagerMaterialJahressummen.LagerID
        FROM vw_LagerMaterialJahressummen
        WHERE (((vw_LagerMaterialJahressummen.ClientID)=" & ClientID & ") AND ((vw_LagerMaterialJahressummen.[Year])=" & Year & ") AND ((vw_LagerMaterialJahressummen.isDeleted)=0) AND ((vw_LagerMaterialJahressummen.KraftstoffID)=0))"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Drops the Year and isDeleted conditions of SetComboSource_Material, so deleted rows and rows
    ''' of every year appear, still only with KraftstoffID 0.
    ''' </summary>
    Public Shared Sub SetComboSource_Material_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT vw_LagerMaterialJahressummen.Material, vw_LagerMaterialJahressummen.Kombo, vw_LagerMaterialJahressummen.LagerMatID, vw_LagerMaterialJahressummen.LagerID
        FROM vw_LagerMaterialJahressummen
        WHERE (((vw_LagerMaterialJahressummen.ClientID)=" & ClientID & ") AND ((vw_LagerMaterialJahressummen.KraftstoffID)=0))"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    Public Shared Sub SetComboSource_Materialgruppe(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection)
        ' ClientID is a Long, so & turns it into plain digits, for example 12 gives "ClientID =
        ' 12", with no quoting needed.
        Dim strSQL As String = "SELECT MatGruppID, Materialgruppe
        FROM tblMaterialgruppe
        WHERE ClientID = " & ClientID & "
        ORDER BY Materialgruppe"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Fuels of the client for one year, sorted by name; an omitted Year becomes 0 and then matches
    ''' only rows stored with Year 0.
    ''' </summary>
    Public Shared Sub SetComboSource_Kraftstoffe(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT KraftstoffID, Kraftstoff
        FROM tblKraftstoffe
        WHERE ClientID = " & ClientID & " AND [Year] = " & Year & "
        ORDER BY Kraftstoff"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Tank locations are filtered by client only and sorted by name.
    ''' </summary>
    Public Shared Sub SetComboSource_Tanklager(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT TanklagerID, Tanklager
        FROM tblTanklagerOrt
        WHERE ClientID = " & ClientID & "
        ORDER BY Tanklager"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The value column here is LieferantJD, so callers must pass that name as the
    ''' SelectedValuePath.
    ''' </summary>
    Public Shared Sub SetComboSource_Lieferanten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT LieferantJD, NameVorname
        FROM tblLieferanten
        WHERE ClientID = " & ClientID & "
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Ausdr1 joins plate and description with a space and has no null check. With SQL Server's
    ''' default null handling, a null description or plate makes Ausdr1 null, so that row shows
    ''' blank.
    ''' </summary>
    Public Shared Sub SetComboSource_Fremdgeräte(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT IDFremd, [Kennzeichen] + ' ' + [Fahrzeugbeschreibung] AS Ausdr1
        FROM tblFremdgeräte
        WHERE ClientID = " & ClientID & " AND [Year] = " & Year & "
        ORDER BY Kennzeichen"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The alias Kunde holds customer and class, for example customer "Muster" with class "K1"
    ''' gives "Muster (K1)", while Klasse stays available as the value column.
    ''' </summary>
    Public Shared Sub SetComboSource_Klasse(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT Klasse, Kunde + ' (' + Klasse + ')' AS Kunde
        FROM Klasse
        WHERE ClientID = " & ClientID & " AND [Year] = " & Year & "
        ORDER BY Kunde"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Structures of the client, filtered by client only; BauwID and Bauwerk are the returned
    ''' columns.
    ''' </summary>
    Public Shared Sub SetComboSource_Bauwerke(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT BauwID, Bauwerk
        FROM tblBauwerke
        WHERE ClientID = " & ClientID & "
        ORDER BY Bauwerk"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Storage types of the client, sorted by name; LagerArtID and Lagerart are the returned
    ''' columns.
    ''' </summary>
    Public Shared Sub SetComboSource_LagerArt(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                              ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT LagerArtID, Lagerart
        FROM tblLagerart 
        WHERE ClientID= " & lngClientID & " 
        ORDER BY Lagerart"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Rough categories of the client for one year; an omitted Year becomes 0.
    ''' </summary>
    Public Shared Sub SetComboSource_Grobeinteilung(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                              ByVal lngClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT GrobNr, Grobeinteilung
        FROM tblGrobeinteilung
        WHERE ClientID= " & lngClientID & " AND [Year] = " & Year & " 
        ORDER BY Grobeinteilung"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Business branches of the client; the display column is named NameVorname here as well.
    ''' </summary>
    Public Shared Sub SetComboSource_Betriebszweige(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                              ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT BetriebsID, NameVorname
        FROM tblBetriebszweige
        WHERE ClientID= " & lngClientID & " 
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Crews of the client, sorted by name, with KolID as the value column.
    ''' </summary>
    Public Shared Sub SetComboSource_Personalkolonne(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                              ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT KolID, Kolonne
        FROM tblPersonalkolonne
        WHERE ClientID= " & lngClientID & " 
        ORDER BY Kolonne"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Weather values from tblFieldValue, group 'Wetter'. FieldValue is the first column, and
    ''' without ORDER BY the list order is not guaranteed.
    ''' </summary>
    Public Shared Sub SetComboSource_Wetter(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String,
                                              ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblFieldValue.FieldValue, tblFieldValue.FieldIdentity
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])='Wetter') AND ((tblFieldValue.ClientID)=" & lngClientID & "))"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Reads every person group with no client filter. The only column is Personengruppe, so both
    ''' paths must name it.
    ''' </summary>
    Public Shared Sub SetComboSource_Personengruppe(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT Personengruppe
        FROM tblPersonengruppe
        ORDER BY Personengruppe"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' ProbNr is compared with '' and joined with text, so it is a string column. For example, "A1"
    ''' with activity "Mähen" gives "A1 (Mähen)". Rows with an empty ProbNr, or a null one since
    ''' that comparison is not true for null, are left out.
    ''' </summary>
    Public Shared Sub SetComboSource_Leistungsbereiche(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, ByVal lngYear As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT ProbNr, 
        CASE
        WHEN Tätigkeit IS NOT NULL AND Tätigkeit <> ''
        THEN ProbNr + ' (' + Tätigkeit + ')'
        ELSE ProbNr
        END AS Leistungsbereich
        FROM [tbl Leistungsbereiche]
        WHERE ClientID= " & lngClientID & " AND [Year] = " & lngYear & " AND ProbNr <> '' 
        ORDER BY ProbNr"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The same list filtered by client only, so rows of every year appear. Without DISTINCT, a
    ''' ProbNr stored in several rows appears once per row.
    ''' </summary>
    Public Shared Sub SetComboSource_Leistungsbereiche_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, ByVal lngYear As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT ProbNr, 
        CASE
        WHEN Tätigkeit IS NOT NULL AND Tätigkeit <> ''
        THEN ProbNr + ' (' + Tätigkeit + ')'
        ELSE ProbNr
        END AS Leistungsbereich
        FROM [tbl Leistungsbereiche]
        WHERE ClientID= " & lngClientID & " AND ProbNr <> '' 
        ORDER BY ProbNr"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Orders come from a view and are filtered by client, with AuftragsErinnID as value and Kombo
    ''' as display text.
    ''' </summary>
    Public Shared Sub SetComboSource_Aufträge(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT AuftragsErinnID, Kombo
        FROM vw_Aufträge_ohne_Prüftermine
        WHERE ClientID= " & lngClientID & "
        ORDER BY Kombo"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Same as SetComboSource_Aufträge, plus the condition AuftrUnterscheid = 1000.
    ''' </summary>
    Public Shared Sub SetComboSource_Aufträge_Ressourcenmanager(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT AuftragsErinnID, Kombo
        FROM vw_Aufträge_ohne_Prüftermine
        WHERE ClientID= " & lngClientID & " AND AuftrUnterscheid  = 1000
        ORDER BY Kombo"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Reads all personnel master rows with no client filter. The value column name contains a
    ''' space, so the SelectedValuePath must be "Pers Nr".
    ''' </summary>
    Public Shared Sub SetComboSource_Lohnzuschlaege(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT [Pers Nr],NameVorname
        FROM vw_StammdatenPersonal
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Keeps non-deleted sections of the client whose SchnittID is null or '0' and whose name is
    ''' not empty. LEN ignores trailing spaces, so names made only of blanks are excluded too.
    ''' </summary>
    Public Shared Sub SetComboSource_NKAbschnitte(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT Abschnitt, NKAbschnittID
        FROM [tbl NK Abschnitte]
	    WHERE [tbl NK Abschnitte].IsDeleted=0 AND ([tbl NK Abschnitte].SchnittID IS NUll or [tbl NK Abschnitte].SchnittID='0') AND [tbl NK Abschnitte].ClientID = " & lngClientID & " AND LEN([tbl NK Abschnitte].Abschnitt)>0
        ORDER BY Abschnitt"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Same as SetComboSource_NKAbschnitte without the IsDeleted condition, so deleted sections are
    ''' listed as well.
    ''' </summary>
    Public Shared Sub SetComboSource_NKAbschnitte_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT Abschnitt, NKAbschnittID
        FROM [tbl NK Abschnitte]
	    WHERE ([tbl NK Abschnitte].SchnittID IS NUll or [tbl NK Abschnitte].SchnittID='0') AND [tbl NK Abschnitte].ClientID = " & lngClientID & " AND LEN([tbl NK Abschnitte].Abschnitt)>0
        ORDER BY Abschnitt"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Only cost centres with Art = 1 for the client and year; an omitted Year becomes 0. The list
    ''' is sorted by code, not by the KST text.
    ''' </summary>
    Public Shared Sub SetComboSource_Kostenstellen(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT concat(convert(nvarchar,VerwKostenstCode), + ' ' + VerwKostenstBeschreib) AS KST, VerwKostenstID
        FROM tblVerwKostenstelle
        WHERE ClientID=" & lngClientID & " AND [Year]=" & Year & " AND Art = 1
        ORDER BY VerwKostenstCode"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Reads cost centres of every client and year, keeping rows whose Art is not 2 or is null.
    ''' </summary>
    Public Shared Sub SetComboSource_Kostenstellen2_WithoutFilters(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, Conn_SQL As SqlConnection, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT tblVerwKostenstelle.VerwKostenstID, [VerwKostenstCode] + ' ' + [VerwkostenstBeschreib] AS VerwBeschr, tblVerwKostenstelle.MandantID
        FROM tblVerwKostenstelle
        WHERE (((tblVerwKostenstelle.Art)<>2 Or (tblVerwKostenstelle.Art) Is Null))
        ORDER BY tblVerwKostenstelle.VerwKostenstCode"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The Art condition is the complement of SetComboSource_Sachkonto: for one client and year,
    ''' each row with Art = 2 goes to that list and every other row, including null Art, comes here.
    ''' </summary>
    Public Shared Sub SetComboSource_Kostenstellen2(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal lngClientID As Long, ByVal Year As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblVerwKostenstelle.VerwKostenstID, [VerwKostenstCode] + ' ' + [VerwkostenstBeschreib] AS VerwBeschr, tblVerwKostenstelle.MandantID
        FROM tblVerwKostenstelle
        WHERE ((Art <> 2) OR (Art IS NULL)) AND (ClientID = " & lngClientID & ") AND (Year = " & Year & ")
        ORDER BY tblVerwKostenstelle.VerwKostenstCode"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Here the connection comes before ClientID and year, unlike most sibling methods, so
    ''' positional calls must follow this order.
    ''' </summary>
    Public Shared Sub SetComboSource_Kostentraeger(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal Conn_SQL As SqlConnection, ByVal lngClientID As Long, ByVal lngYear As Long)
        ' The three inner self-joins walk VerwParentID up three levels within the same Year and
        ' ClientID. A category is listed only when its parent, grandparent and great-grandparent
        ' all exist.
        Dim strSQL As String = "SELECT tblVerwKategorie.VerwHauhsID, [tblVerwKategorie].[VerwCode] + ' ' + [tblVerwKategorie].[VerwBeschreib] AS KostentrCode
        FROM ((tblVerwKategorie INNER JOIN tblVerwKategorie AS tblVerwKategorie_1 ON (tblVerwKategorie.Year = tblVerwKategorie_1.Year) AND (tblVerwKategorie.ClientID = tblVerwKategorie_1.ClientID) AND (tblVerwKategorie.[VerwParentID] = tblVerwKategorie_1.VerwHauhsID)) 
        INNER JOIN tblVerwKategorie AS tblVerwKategorie_2 ON (tblVerwKategorie_1.Year = tblVerwKategorie_2.Year) AND (tblVerwKategorie_1.ClientID = tblVerwKategorie_2.ClientID) AND (tblVerwKategorie_1.VerwParentID = tblVerwKategorie_2.VerwHauhsID)) 
        INNER JOIN tblVerwKategorie AS tblVerwKategorie_3 ON (tblVerwKategorie_2.Year = tblVerwKategorie_3.Year) AND (tblVerwKategorie_2.ClientID = tblVerwKategorie_3.ClientID) AND (tblVerwKategorie_2.VerwParentID = tblVerwKategorie_3.VerwHauhsID)
        WHERE (tblVerwKategorie.ClientID = " & lngClientID & ") AND (tblVerwKategorie.Year = " & lngYear & ") AND (tblVerwKategorie.IsDeleted = 0)
        ORDER BY [tblVerwKategorie].[VerwCode] + ' ' + [tblVerwKategorie].[VerwBeschreib]"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Rows with Art = 2 for the client and year; like SetComboSource_Kostentraeger, the connection
    ''' is passed before the client and year.
    ''' </summary>
    Public Shared Sub SetComboSource_Sachkonto(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal Conn_SQL As SqlConnection, ByVal lngClientID As Long, ByVal lngYear As Long)
        Dim strSQL As String = "SELECT tblVerwKostenstelle.VerwKostenstID, [VerwKostenstCode] + ' ' + [VerwkostenstBeschreib] AS VerwBeschr, tblVerwKostenstelle.MandantID
        FROM tblVerwKostenstelle
        WHERE (((tblVerwKostenstelle.Art)=2) AND ((tblVerwKostenstelle.ClientID)=" & lngClientID & ") AND ((tblVerwKostenstelle.Year)=" & lngYear & "))
        ORDER BY tblVerwKostenstelle.VerwKostenstCode"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)

    End Sub

    ''' <summary>
    ''' This overload takes no client and runs the same query as SetComboSource_Lohnzuschlaege. The
    ''' overload with a ClientID reads tblLieferanten instead, so the argument list decides which
    ''' table is used.
    ''' </summary>
    Public Shared Sub SetComboSource_Lieferanten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT [Pers Nr],NameVorname
        FROM vw_StammdatenPersonal
        ORDER BY NameVorname"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The condition [Name] &lt;&gt; N'' removes empty names and, since comparisons with null are
    ''' not true, null names as well.
    ''' </summary>
    Public Shared Sub SetComboSource_Kunden(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT Kundennummer, [Name]
        FROM tblKunden
        WHERE (ClientID = " & ClientID & ") AND (IsDeleted = 0) AND ([Name] <> N'')
        ORDER BY [Name]"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Returns three columns, so the paths can choose Priorität or Zustand to display. Rows without
    ''' a priority are excluded, and the order is not guaranteed.
    ''' </summary>
    Public Shared Sub SetComboSource_Prioritäten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblPrioritäten.ZustandsID, tblPrioritäten.Priorität, tblPrioritäten.Zustand
        FROM tblPrioritäten
        WHERE tblPrioritäten.ClientID=" & ClientID & " AND Priorität is not null"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Order types are tblFieldValue rows of the group 'AuftragsArt' for this client, without a
    ''' defined order.
    ''' </summary>
    Public Shared Sub SetComboSource_Auftragsart(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblFieldValue.FieldIdentity, tblFieldValue.FieldValue
        FROM tblFieldValue
        WHERE (((tblFieldValue.ClientID)=" & ClientID & ") AND ((tblFieldValue.[Group])='AuftragsArt'))"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The group key is the name followed by "|ObjectArt", for example "Bäume" gives
    ''' 'Bäume|ObjectArt', with quotes in the name doubled. FieldValue &gt; N'' drops empty and null
    ''' values.
    ''' </summary>
    Public Shared Sub SetComboSource_Kataster_ObjektArten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, ByVal Katastername As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT FieldIdentity, FieldValue
        FROM tblFieldValue
        WHERE [Group]='" & Replace(Katastername, "'", "''") & "|ObjectArt' AND ClientID=" & ClientID & " AND FieldValue > N''
        GROUP BY FieldIdentity, FieldValue
        ORDER BY FieldValue"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Unlike the object types, this key adds the prefix "Kataster_", as in
    ''' 'Kataster_Bäume|Kontrollart'. It returns FieldValueID rather than FieldIdentity and leaves
    ''' out 'Ersterfassung'.
    ''' </summary>
    Public Shared Sub SetComboSource_Kataster_KontrollArten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal ClientID As Long, ByVal Katastername As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT FieldValueID, FieldValue
        FROM tblFieldValue
        WHERE [Group]='Kataster_" & Replace(Katastername, "'", "''") & "|Kontrollart' AND ClientID=" & ClientID & " AND FieldValue<>'Ersterfassung'
        GROUP BY FieldValueID, FieldValue
        ORDER BY FieldValue"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' The query has no WHERE clause, so every row of tblZuschlagsarten is listed, in no guaranteed
    ''' order.
    ''' </summary>
    Public Shared Sub SetComboSource_Zuschlagsarten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection, Optional ByVal CLientID As Long = Nothing, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT tblZuschlagsarten.ZuschlagsArtID, tblZuschlagsarten.Zuschlagsart
        FROM tblZuschlagsarten"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' Pay particularities of one client. BesonderZuschl and BesonderBeschreibung are the returned
    ''' columns, in no guaranteed order.
    ''' </summary>
    Public Shared Sub SetComboSource_Lohnbesonderheiten(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection, ByVal CLientID As Long, Optional Year As Long = Nothing)
        Dim strSQL As String = "SELECT tblLohzuschlägeBesonderheiten.BesonderZuschl, tblLohzuschlägeBesonderheiten.BesonderBeschreibung FROM tblLohzuschlägeBesonderheiten
        WHERE ClientID=" & CLientID & ""
        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' All processing types with no client filter. The description is the first column and the ID
    ''' the second.
    ''' </summary>
    Public Shared Sub SetComboSource_Lohnverarbeitung(ByVal cbo As ComboBox, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, Conn_SQL As SqlConnection)
        Dim strSQL As String = "SELECT tblLohnVerarbeitungen.VerarbeitBeschreibung, tblLohnVerarbeitungen.VerarbeitID
        FROM tblLohnVerarbeitungen
        ORDER BY tblLohnVerarbeitungen.VerarbeitBeschreibung"

        SetSource(cbo, strSQL, Tag, strDisplayMemberPath, strSelectedValuePath, Conn_SQL)
    End Sub

    ''' <summary>
    ''' OLE DB variant of SetSource. It neither opens nor closes MDBConn, so the connection must
    ''' already be open, or ExecuteReader throws and the Catch leaves the ComboBox unchanged. It
    ''' keeps no previous SelectedValue.
    ''' </summary>
    Public Shared Sub SetComboSource_MDB(ByVal cbo As ComboBox, ByVal strSQL As String, ByVal Tag As String, ByVal strDisplayMemberPath As String, ByVal strSelectedValuePath As String, ByVal MDBConn As OleDbConnection)
        Dim SelectedValue As Long
        Try
            Dim command As New OleDbCommand(strSQL, MDBConn)
            Dim reader As OleDbDataReader = command.ExecuteReader()
            command.Dispose()

            ' The reader is fully drained into the DataTable before it is closed, so the bound
            ' view keeps its rows after the reader is gone.
            Dim dt As New DataTable
            dt.Load(reader)
            reader.Close()

            cbo.ItemsSource = dt.DefaultView
            cbo.Tag = Tag
            cbo.DisplayMemberPath = strDisplayMemberPath
            cbo.SelectedValuePath = strSelectedValuePath
            If SelectedValue > -1 Then
                cbo.SelectedIndex = CInt(SelectedValue)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns "1" when the procedure yields at least one row, "-1" when running it throws, and
    ''' Nothing when it yields no rows.
    ''' </summary>
    Public Shared Function SetLoginPassword(Username As String, Password As String, Conn_SQL As SqlConnection) As String
        ' The batch declares @responseMessage itself and passes it as the OUTPUT argument of
        ' dbo.PW_set, so only @User and @PW need to be supplied.
        Dim strSQL As String = "DECLARE @responseMessage NVARCHAR(250);
        EXECUTE [dbo].[PW_set] @strNTUser = @User, @strPassword =@PW, @responseMessage = @responseMessage OUTPUT"
        Using command As New SqlCommand(strSQL, Conn_SQL)
            ' Username and password travel as parameters, so they never become part of the SQL
            ' text and need no quote handling.
            command.Parameters.AddWithValue("@User", Username)
            command.Parameters.AddWithValue("@PW", Password)

            Try
                ' The first row read returns "1" at once, so any further rows are not read.
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim ResponseMsg As String = CStr(reader(0))
                        Return CStr(1)
                    End While
                End Using
            Catch ex As Exception
                ' This also covers a closed Conn_SQL, because ExecuteReader then throws and this
                ' method never opens the connection.
                Return CStr(-1)
            End Try
        End Using
        ' Reached only when the reader returned no rows.
        Return Nothing
    End Function


End Class
