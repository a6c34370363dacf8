' Reads map entries and module data from SQL Server into shared DataTables and dictionaries and
' turns them into ArcGIS Runtime graphics overlays, which are appended to lstActOverlay.
' Thread_FillStartParameter fills DataTable_GISKarteninfos, the Aufträge, Kataster, telematik and
' TelePOI data for modules that have entries for the current Windows user or marked public, and
' the tracking data, so it must finish before Thread_LoadPOIs runs. Thread_LoadPOIs draws plain
' map entries for one Tag itself and passes module entries, keyed by ForeignKey, to the matching
' private loader. RefreshAuftragsfarben rewrites stored marker colours, and Thread_FlushMemory
' trims process memory.
Imports System.Data.SqlClient
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.Tasks
Imports Esri.ArcGISRuntime.UI
Imports System.Windows.Media
Imports DotSpatial.Data
Imports System.ComponentModel
Imports cyneren.base
Imports System.Runtime.InteropServices

Module ModThreads

    ''' <summary>
    ''' Declares the kernel32 SetProcessWorkingSetSize entry point with IntPtr sizes, so the value
    ''' -1 used by Thread_FlushMemory reaches Windows as a pointer-sized value in both 32- and
    ''' 64-bit processes.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="SetProcessWorkingSetSize", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function SetProcessWorkingSetSize(process As IntPtr, minimumWorkingSetSize As IntPtr, maximumWorkingSetSize As IntPtr) As Integer
    End Function


    ''' <summary>
    ''' Forces a full garbage collection and lets pending finalizers run, so that objects they
    ''' release can be collected, then asks Windows to trim the working set of this process. Passing
    ''' -1 as both minimum and maximum asks Windows to remove as many pages as possible; pages are
    ''' brought back in when they are touched again. The return value of the API call is ignored.
    ''' </summary>
    Public Sub Thread_FlushMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' The P/Invoke is only attempted on the Windows NT platform family, where kernel32
        ' provides this function.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
        End If
    End Sub
    ''' <summary>
    ''' Recomputes MarkerColor for the Aufträge map entries visible to the current user. Each row's
    ''' ForeignKey goes to Auftraege.GetAuftragsstatus, the resulting status goes to
    ''' Colors.GetAuftragsColors, and the brush text is written back through SQL.UpdateTable, keyed
    ''' by KartInfoID, one row at a time while the reader walks the result.
    ''' </summary>
    Public Sub RefreshAuftragsfarben()
        Dim strSQL As String = ""
        Dim SQLDR As SqlClient.SqlDataReader = Nothing

        ' AND binds tighter than OR, so this matches (own row AND Modul 'Aufträge') OR (Modul
        ' 'Aufträge' AND State 'public'), with no ClientID condition. Column 0 is KartInfoID and
        ' column 1 is the ForeignKey of the Auftrag.
        strSQL = "SELECT KartInfoID, ForeignKey
        FROM tblGISKartenInfos
	    WHERE ([User] = @User) AND (Modul = 'Aufträge') OR (Modul = 'Aufträge') AND (State = 'public')"

        Dim myCmd As New SqlClient.SqlCommand(strSQL, conn_SQL)
        myCmd.Parameters.AddWithValue("@User", Environment.UserName)
        SQLDR = myCmd.ExecuteReader()

        While SQLDR.Read
            ' The colour depends only on the Auftrag's status at this moment, so two map entries
            ' for the same Auftrag receive the same colour.
            Dim AuftragColor As System.Windows.Media.SolidColorBrush = cyneren.base.Colors.GetAuftragsColors(Auftraege.GetAuftragsstatus(SQLDR.GetValue(1), conn_SQL), 1001001, Nothing)
            Dim SqlUpDate As New Dictionary(Of String, String)

            ' SolidColorBrush.ToString gives the colour as '#AARRGGBB', and the dictionary value
            ' carries its own single quotes, so the column name MarkerColor maps to text such as
            ' '#FF00FF00' including the quotes.
            SqlUpDate.Add("MarkerColor", "'" & AuftragColor.ToString & "'")
            SQL.UpdateTable("tblGISKarteninfos", "KartInfoID", CLng(SQLDR.GetValue(0)), "", SqlUpDate, conn_SQL)
        End While

        ' Cancelling the command before closing the reader stops the server from sending rows not
        ' yet read, so Close does not have to read through them. Every reader in this module is
        ' finished in this same order.
        myCmd.Cancel()
        SQLDR.Close()
    End Sub

    ''' <summary>
    ''' Startup loader that decides which module data the current Windows user needs and fills the
    ''' shared tables and dictionaries that Thread_LoadPOIs and the private Load methods read by
    ''' column index. The sections reuse strSQL, myCmd and SQLDR, and each reader is cancelled and
    ''' closed before the next command runs on conn_SQL. A section whose flag stays False, or whose
    ''' key list comes back empty, does not reassign its table, so the previous contents stay in
    ''' place.
    ''' </summary>
    Public Sub Thread_FillStartParameter()
        Dim strSQL As String = ""
        Dim SQLDR As SqlClient.SqlDataReader = Nothing
        Dim myCmd As SqlClient.SqlCommand
        ' One flag per module. Each is set only from HasRows of its probe query below and gates
        ' one loading section further down.
        Dim AddTelemtation As Boolean = False
        Dim AddTelePOI As Boolean = False
        Dim AddKataster As Boolean = False
        Dim AddTracking As Boolean = False
        ' Reset for each Einsatz in the telematik loop, so after the loop it holds the mode of the
        ' last Einsatz checked. Its value is also appended to every DicTeleInfo entry written in
        ' that Einsatz's pass.
        Dim Trackingmodus As Boolean = False
        Dim AddAufträge As Boolean = False

        'ObjectServerKontrollField Tabelle als Tabelle kopiern, da einige Verfahrens- und Aggregationsfunktionen nicht funzen 
        strSQL = "DROP Table tblFieldSettings"
        myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        ' Dropping tblFieldSettings lets the Kataster section rebuild it from current data. When
        ' the table does not exist the exception is swallowed and the run continues.
        Try
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Modul: Kataster
        strSQL = "SELECT Modul
        FROM tblGISKartenInfos
	    WHERE ([User] = @User) AND (Modul = 'Kataster') OR (Modul = 'Kataster') AND (State = 'public')"

        myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        myCmd.Parameters.AddWithValue("@User", Environment.UserName)
        SQLDR = myCmd.ExecuteReader()
        ' Only whether any row exists matters; the selected column is not read. The same probe
        ' pattern follows for the other modules.
        If SQLDR.HasRows Then
            AddKataster = True
        End If

        myCmd.Cancel()
        SQLDR.Close()

        'Modul: Aufträge
        strSQL = "SELECT KartInfoID
        FROM tblGISKartenInfos
	    WHERE ([User] = @User) AND (Modul = 'Aufträge') OR (Modul = 'Aufträge') AND (State = 'public')"

        myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        myCmd.Parameters.AddWithValue("@User", Environment.UserName)
        SQLDR = myCmd.ExecuteReader()
        If SQLDR.HasRows Then
            AddAufträge = True
        End If

        myCmd.Cancel()
        SQLDR.Close()

        'Modul: Telematik / Streckenkontrolle
        strSQL = "SELECT Modul
        FROM tblGISKartenInfos
        WHERE (([User] = @User) OR (State = 'public')) AND ((Modul = 'Telematik') OR (Modul = 'Streckenkontrolle'))"

        ' This probe puts the user/public test in parentheses, so it matches a Telematik or
        ' Streckenkontrolle entry owned by the current user or marked public. One flag covers both
        ' module names.
        myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        myCmd.Parameters.AddWithValue("@User", Environment.UserName)
        SQLDR = myCmd.ExecuteReader()
        If SQLDR.HasRows Then
            AddTelemtation = True
        End If
        myCmd.Cancel()
        SQLDR.Close()

        'Modul = "TelePOI"
        strSQL = "SELECT Modul
        FROM tblGISKartenInfos
        WHERE (([User] = @User) OR (State = 'public')) AND (Modul = 'TelePOI')"

        myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
        myCmd.Parameters.AddWithValue("@User", Environment.UserName)
        SQLDR = myCmd.ExecuteReader()
        If SQLDR.HasRows Then
            AddTelePOI = True
        End If
        myCmd.Cancel()
        SQLDR.Close()

        ' DataTable_GISKarteninfos is loaded whatever the module flags say, because
        ' Thread_LoadPOIs draws plain map entries from it even when no module applies.
        LoadGISKarteninfos()

        If AddAufträge = True Then
            'List is necessary, because some tables can generate two entries (grouping)
            Dim AuftragListe As New List(Of Long)
            ' Collects each distinct ForeignKey once, followed by a comma. For keys 12, 7, 12 the
            ' list holds 12 and 7 and the filter text becomes '12,7,'.
            Dim AuftragsIDFilter As String = ""

            ' Unlike the probe above, this query adds the active client, which is inserted into
            ' the SQL text as a number, and groups the user/public test in parentheses. It can
            ' therefore return no rows even though the probe found some.
            strSQL = "SELECT ForeignKey, [User], State
            FROM tblGISKartenInfos
            WHERE (Modul = 'Aufträge') AND (ClientID = " & lngActClientID & ") AND (([User] = @User) OR (State = 'public'))"

            myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
            myCmd.Parameters.AddWithValue("@User", Environment.UserName)
            SQLDR = myCmd.ExecuteReader()
            While SQLDR.Read
                ' The list keeps keys in first-seen order and rejects repeats, so each key appears
                ' once in the filter text.
                If AuftragListe.Contains(CLng(SQLDR.GetValue(0))) = False Then
                    AuftragListe.Add(CLng(SQLDR.GetValue(0)))
                    AuftragsIDFilter &= SQLDR.GetValue(0) & ","
                End If
            End While
            myCmd.Cancel()
            SQLDR.Close()

            ' The filter is trimmed and the table reloaded only when at least one key was read;
            ' the trim turns '12,7,' into '12,7'. With fewer than 20000 keys, that list goes into
            ' the HAVING ... IN clause. Otherwise the clause is left out, and every Auftrag with a
            ' map entry and an Auftragsstatus value is loaded.
            If AuftragListe.Count > 0 Then
            'letztes Komma löschen
            AuftragsIDFilter = Left(AuftragsIDFilter, Len(AuftragsIDFilter) - 1)

            ' Die aktuell benötigten Stammdatenwerte werden live abgefragt
            If AuftragListe.Count < 20000 Then

                'nur die nötigsten Stamm- und GIS-Info
                strSQL = "SELECT tblAuftragserinnerung.AuftragsErinnID, tblGISKartenInfos.Breitengrad, tblGISKartenInfos.Laengengrad, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name AS Pers, tblAuftragserinnerung.MerkDatum, tblAuftragserinnerung.Auftrag, tblFieldValue.FieldValue AS Auftragsstatus, tblAuftragserinnerung.ErledigtAm, tblAuftragserinnerung.ErledigungsTermin, tblAuftragserinnerungKategorien.Bauwerk AS Kategorie
                FROM tblAuftragserinnerung INNER JOIN tblGISKartenInfos ON tblAuftragserinnerung.AuftragsErinnID = tblGISKartenInfos.ForeignKey LEFT OUTER JOIN tblAuftragserinnerungKategorien ON tblAuftragserinnerung.Kategorie = tblAuftragserinnerungKategorien.KatKontrID LEFT OUTER JOIN [tbl Personaldaten] ON tblAuftragserinnerung.Name = [tbl Personaldaten].[Pers Nr] LEFT OUTER JOIN tblFieldValue ON tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity
                WHERE (tblFieldValue.[Group] = 'Auftragsstatus')
                GROUP BY tblAuftragserinnerung.AuftragsErinnID, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name, tblAuftragserinnerung.MerkDatum, tblAuftragserinnerung.Auftrag, tblFieldValue.FieldValue, tblAuftragserinnerung.ErledigtAm, tblAuftragserinnerung.ErledigungsTermin, tblAuftragserinnerungKategorien.Bauwerk, tblGISKartenInfos.Breitengrad, tblGISKartenInfos.Laengengrad
                HAVING (tblAuftragserinnerung.AuftragsErinnID in (" & AuftragsIDFilter & "))"
            Else
                ' Same columns as the filtered query, but without the IN filter. LoadAufträge
                ' still draws only the IDs present in its dictionary. Columns: 0 AuftragsErinnID,
                ' 1 Breitengrad, 2 Laengengrad, 3 Pers, 4 MerkDatum, 5 Auftrag, 6 Auftragsstatus,
                ' 7 ErledigtAm, 8 ErledigungsTermin, 9 Kategorie.
                strSQL = "SELECT tblAuftragserinnerung.AuftragsErinnID, tblGISKartenInfos.Breitengrad, tblGISKartenInfos.Laengengrad, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name AS Pers, tblAuftragserinnerung.MerkDatum, tblAuftragserinnerung.Auftrag, tblFieldValue.FieldValue AS Auftragsstatus, tblAuftragserinnerung.ErledigtAm, tblAuftragserinnerung.ErledigungsTermin, tblAuftragserinnerungKategorien.Bauwerk AS Kategorie
                FROM tblAuftragserinnerung INNER JOIN tblGISKartenInfos ON tblAuftragserinnerung.AuftragsErinnID = tblGISKartenInfos.ForeignKey LEFT OUTER JOIN tblAuftragserinnerungKategorien ON tblAuftragserinnerung.Kategorie = tblAuftragserinnerungKategorien.KatKontrID LEFT OUTER JOIN [tbl Personaldaten] ON tblAuftragserinnerung.Name = [tbl Personaldaten].[Pers Nr] LEFT OUTER JOIN tblFieldValue ON tblAuftragserinnerung.Status = tblFieldValue.FieldIdentity
                WHERE (tblFieldValue.[Group] = 'Auftragsstatus')
		        GROUP BY tblAuftragserinnerung.AuftragsErinnID, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name, tblAuftragserinnerung.MerkDatum, tblAuftragserinnerung.Auftrag, tblFieldValue.FieldValue, tblAuftragserinnerung.ErledigtAm, tblAuftragserinnerung.ErledigungsTermin, tblAuftragserinnerungKategorien.Bauwerk, tblGISKartenInfos.Breitengrad, tblGISKartenInfos.Laengengrad"
            End If

            ' The WHERE on the left-joined tblFieldValue drops Aufträge whose Status has no
            ' 'Auftragsstatus' field value. GROUP BY over every selected column folds identical
            ' rows produced by several map entries per Auftrag into one.
            DataTable_Aufträge = New DataTable
            ' SqlDataAdapter.Fill opens and closes the connection itself only if it is closed; an
            ' open conn_SQL is used as it is.
            DataAdapter_Aufträge = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
            DataAdapter_Aufträge.Fill(DataTable_Aufträge)
            End If

        End If

        'GIS und Stammdaten für Kataster laden
        If AddKataster = True Then
            ' SELECT ... INTO creates tblFieldSettings as a real table. It holds non-deleted
            ' control fields whose parameter has a Typ, one row per distinct combination of the
            ' selected columns.
            Dim strCreateTable As String = " SELECT tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ AS Type, tblObjectServerKontrollParameter.DefaultValue, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.ObjectGroup, tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.TabIndex, tblObjectServerKontrollField.ClientID 
            INTO tblFieldSettings
            FROM tblObjectServerKontrollField INNER JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
            WHERE (((tblObjectServerKontrollField.Deleted)=0))
            GROUP BY  tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.KatasterKategorie, tblObjectServerKontrollField.LabelCaption, tblObjectServerKontrollField.FieldName, tblObjectServerKontrollParameter.Typ, tblObjectServerKontrollParameter.DefaultValue, tblObjectServerKontrollField.ObjectKontrollFieldID, tblObjectServerKontrollField.ObjectKatasterStandardID, tblObjectServerKontrollField.ObjectGroup, tblObjectServerKontrollField.SortCategory, tblObjectServerKontrollField.TabIndex, tblObjectServerKontrollField.ClientID
            HAVING (((tblObjectServerKontrollParameter.Typ) Is Not Null))
            ORDER BY tblObjectServerKontrollField.KatasterName, tblObjectServerKontrollField.TabIndex"

            ' The INFORMATION_SCHEMA check makes the creation conditional. After the DROP at the
            ' start it finds no table and runs SELECT INTO; if the table survived the DROP, the
            ' existing table is kept and SELECT INTO is not attempted.
            strSQL = "IF NOT (EXISTS (SELECT * 
            FROM INFORMATION_SCHEMA.TABLES 
            WHERE TABLE_SCHEMA = 'dbo' 
            AND  TABLE_NAME = 'tblFieldSettings'))
            BEGIN
                " & strCreateTable & "
            END"

            myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
            myCmd.ExecuteNonQuery()

            Dim KatasterListe As New List(Of Long)
            Dim KatasterIDFilter As String = ""
            ' Collects each Kataster ForeignKey, an ObjectID, once for the active client and for
            ' entries of the current user or marked public, building the comma list exactly as for
            ' Aufträge.
            strSQL = "SELECT ForeignKey, [User], State
            FROM tblGISKartenInfos
            WHERE (Modul = 'Kataster') AND (ClientID = " & lngActClientID & ") AND (([User] = @User) OR (State = 'public'))"

            myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
            myCmd.Parameters.AddWithValue("@User", Environment.UserName)
            SQLDR = myCmd.ExecuteReader()
            While SQLDR.Read
                If KatasterListe.Contains(CLng(SQLDR.GetValue(0))) = False Then
                    KatasterListe.Add(CLng(SQLDR.GetValue(0)))
                    KatasterIDFilter &= SQLDR.GetValue(0) & ","
                End If
            End While
            myCmd.Cancel()
            SQLDR.Close()


            ' The filter is non-empty only if at least one key was read; its trailing comma is
            ' then removed as in the Aufträge section.
            If Len(KatasterIDFilter & "") > 0 Then
                'letztes Komma löschen
                KatasterIDFilter = Left(KatasterIDFilter, Len(KatasterIDFilter) - 1)

                ' Below 20000 keys the object query is restricted to those ObjectIDs with IN;
                ' otherwise all objects of the active client are loaded. Columns: 0 ObjectID, 1
                ' Laenge, 2 Breite, 3 GPSString, 4 FieldValue, 5 Pers, 6 NextVisitDate, 7
                ' ActualGeneration, 8 ObjectKatasterStandardID, 9 Generation, 10 secondFieldValue,
                ' 11 firstDate, 12 externObjectID, 13 Kilometer, 14 Abschnitt, 15 Group.
                If KatasterListe.Count < 20000 Then
                    ' The inner joins keep only objects that have a control row for their
                    ' ActualGeneration, a staff record, a Kataster and an NK section. HAVING keeps
                    ' ObjectArt field values, the active client for staff and sections, and staff
                    ' rows whose Year equals Now.Year, so an object whose controller has no record
                    ' for the current year is not loaded.
                    strSQL = "SELECT tblObject.ObjectID, tblObject.Laenge, tblObject.Breite, tblObject.GPSString, tblFieldValue.FieldValue, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name AS Pers, tblObject.NextVisitDate, tblObject.ActualGeneration, tblObjectKataster.ObjectKatasterStandardID, tblObjectKontrolle.Generation, tblFieldValue.secondFieldValue, tblObject.firstDate, tblObject.externObjectID, tblObject.Kilometer, [tbl NK Abschnitte].Abschnitt, tblFieldValue.[Group]
                    FROM tblObject INNER JOIN tblFieldValue ON tblObject.ObjectArtID = tblFieldValue.FieldIdentity INNER JOIN tblObjectKontrolle ON tblObjectKontrolle.Generation = tblObject.ActualGeneration AND tblObject.ObjectID = tblObjectKontrolle.ObjectID INNER JOIN [tbl Personaldaten] ON tblObjectKontrolle.PersNr = [tbl Personaldaten].[Pers Nr] INNER JOIN tblObjectKataster ON tblObject.ObjectKatasterID = tblObjectKataster.ObjectKatasterID INNER JOIN [tbl NK Abschnitte] ON tblObject.NKAbschnittID = [tbl NK Abschnitte].NKAbschnittID
                    GROUP BY tblObject.ObjectID, tblObject.Laenge, tblObject.Breite, tblObject.GPSString, tblFieldValue.FieldValue, tblFieldValue.[Group], [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name, tblObject.NextVisitDate, tblObject.ActualGeneration, tblObjectKataster.ObjectKatasterStandardID, tblObjectKontrolle.Generation, [tbl Personaldaten].ClientID, tblFieldValue.secondFieldValue, tblObject.firstDate, tblObject.externObjectID, tblObject.Kilometer, [tbl NK Abschnitte].ClientID, [tbl NK Abschnitte].Abschnitt, tblFieldValue.[Group], [tbl Personaldaten].[Year]
                    HAVING (tblFieldValue.[Group] LIKE '%|ObjectArt') AND (tblObject.ObjectID in (" & KatasterIDFilter & ")) AND ([tbl Personaldaten].ClientID = " & lngActClientID & ") AND ([tbl NK Abschnitte].ClientID = " & lngActClientID & ") AND ([tbl Personaldaten].[Year] = " & Now.Year & ")"

                Else
                    strSQL = "SELECT tblObject.ObjectID, tblObject.Laenge, tblObject.Breite, tblObject.GPSString, tblFieldValue.FieldValue, [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name AS Pers, tblObject.NextVisitDate, tblObject.ActualGeneration, tblObjectKataster.ObjectKatasterStandardID, tblObjectKontrolle.Generation, tblFieldValue.secondFieldValue, tblObject.firstDate, tblObject.externObjectID, tblObject.Kilometer, [tbl NK Abschnitte].Abschnitt, tblFieldValue.[Group]
                    FROM tblObject INNER JOIN tblFieldValue ON tblObject.ObjectArtID = tblFieldValue.FieldIdentity INNER JOIN tblObjectKontrolle ON tblObjectKontrolle.Generation = tblObject.ActualGeneration AND tblObject.ObjectID = tblObjectKontrolle.ObjectID INNER JOIN [tbl Personaldaten] ON tblObjectKontrolle.PersNr = [tbl Personaldaten].[Pers Nr] INNER JOIN tblObjectKataster ON tblObject.ObjectKatasterID = tblObjectKataster.ObjectKatasterID INNER JOIN [tbl NK Abschnitte] ON tblObject.NKAbschnittID = [tbl NK Abschnitte].NKAbschnittID
                    GROUP BY tblObject.ObjectID, tblObject.Laenge, tblObject.Breite, tblObject.GPSString, tblFieldValue.FieldValue, tblFieldValue.[Group], [tbl Personaldaten].Vorname + ' ' + [tbl Personaldaten].Name, tblObject.NextVisitDate, tblObject.ActualGeneration, tblObjectKataster.ObjectKatasterStandardID, tblObjectKontrolle.Generation, [tbl Personaldaten].ClientID, tblFieldValue.secondFieldValue, tblObject.firstDate, tblObject.externObjectID, tblObject.Kilometer, [tbl NK Abschnitte].ClientID, [tbl NK Abschnitte].Abschnitt, tblFieldValue.[Group], [tbl Personaldaten].[Year]
                    HAVING (tblFieldValue.[Group] LIKE '%|ObjectArt') AND ([tbl Personaldaten].ClientID = " & lngActClientID & ") AND ([tbl NK Abschnitte].ClientID = " & lngActClientID & ") AND ([tbl Personaldaten].[Year] = " & Now.Year & ")"
                End If

                ' DataTable_Kataster is replaced only inside this branch, so with no Kataster keys
                ' LoadKataster still sees the previous table.
                DataTable_Kataster = New DataTable
                DataAdapter_Kataster = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
                DataAdapter_Kataster.Fill(DataTable_Kataster)

            End If
        End If

        'GIS Info für Telematik laden
        If AddTelemtation = True Then
            ' Einsatz numbers are the ForeignKey values of map entries with Modul 'Telematik' for
            ' the active client. This query has no user or public condition, and it selects only
            ' the 'Telematik' module name.
            Dim EinsatzList As New List(Of Long)

            strSQL = "SELECT tblGISKarteninfos.ForeignKey
            FROM tblGISKarteninfos
            WHERE (((tblGISKarteninfos.Modul)='Telematik') AND ((tblGISKarteninfos.ClientID)=" & lngActClientID & "))"

            myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
            SQLDR = myCmd.ExecuteReader()
            While SQLDR.Read
                If EinsatzList.Contains(CLng(SQLDR.GetValue(0))) = False Then
                    EinsatzList.Add(SQLDR.GetValue(0))
                End If
            End While
            myCmd.Cancel()
            SQLDR.Close()

            'darstellungstyp eins (Punkt) und zwei (Strecke) ermitteln
            For Counter = 0 To EinsatzList.Count - 1

                ' Reset for each Einsatz, so one Einsatz's mode does not carry over into the next.
                Trackingmodus = False
                strSQL = "SELECT Unterscheid
                FROM tblDorsatec_CynerenEinsatzmanager
                WHERE (EinsatzNr = " & EinsatzList(Counter) & ") AND (ClientID = " & lngActClientID & ")"

                myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
                SQLDR = myCmd.ExecuteReader()
                While SQLDR.Read
                    ' A single row with Unterscheid 2 is enough, and later rows cannot clear the
                    ' flag again. Without such a row the point-view query is used.
                    If SQLDR.GetValue(0) = 2 Then
                        Trackingmodus = True
                    End If
                End While
                myCmd.Cancel()
                SQLDR.Close()


                'Im trackingmodus
                If Trackingmodus = True Then
                    'Stramot auch bei Trackingview
                    strSQL = "SELECT DISTINCT tblTeleGPS.TeleGPSID, tblTeleGPS.Zeitstempel, tblTeleEinsatzTypStatic.EinsatzTyp, tblTeleGPS.Hoehe, tblTeleGPS.Geschwindigkeit, tblTeleGPS.KM, tblTeleGPS.Station, vw_TeleAbschnitt.Klasse, vw_TeleAbschnitt.[Zwischen], vw_TeleAbschnitt.[NK-Abschnitt], tblTelePOI.POIName, Sensor.Beschreibung, Sensor.Einheit, Sensor.Wert AS SensorWert, Sensor.Gerätegruppe, tblTeleGPS.TeleEinsatzID
                    FROM tblTelePOI RIGHT JOIN (((tblTeleGPS LEFT JOIN vw_TeleAbschnitt ON tblTeleGPS.StrassenID = vw_TeleAbschnitt.Schnitt) INNER JOIN tblTeleEinsatzTypStatic ON tblTeleGPS.TeleEinsatzTypID = tblTeleEinsatzTypStatic.TeleEinsatzTyp) LEFT JOIN (SELECT tblTeleGPS.TeleGPSID, 'Stramot' AS Beschreibung, '' AS Einheit, '' AS Gerätegruppe, [Kat4].[Kurzname] + '|' + [Kat3].[Kurzname] + '|' + [Kat2].[Kurzname] + '|' + [Kat1].[Kurzname] + '|' + [tblTelekatalog].[Kurzname] AS Wert
                    FROM ((((((tblTeleSensorWert INNER JOIN tblTeleGPSGeraet ON tblTeleSensorWert.TeleGPSGeraetID = tblTeleGPSGeraet.TeleGPSGeraetID) INNER JOIN tblTeleKatalog ON tblTeleSensorWert.SensorWert = tblTeleKatalog.TeleKatalogID) INNER JOIN tblTeleKatalog AS Kat1 ON tblTeleKatalog.TeleKatalogParentID = Kat1.TeleKatalogID) INNER JOIN tblTeleKatalog AS Kat2 ON Kat1.TeleKatalogParentID = Kat2.TeleKatalogID) INNER JOIN tblTeleKatalog AS Kat3 ON Kat2.TeleKatalogParentID = Kat3.TeleKatalogID) INNER JOIN tblTeleKatalog AS Kat4 ON Kat3.TeleKatalogParentID = Kat4.TeleKatalogID) INNER JOIN tblTeleGPS ON tblTeleGPSGeraet.TeleGPSID = tblTeleGPS.TeleGPSID
                    WHERE (((tblTeleSensorWert.TeleSensorID)=158) AND ((tblTeleKatalog.TeleKatalogGruppeID)=4))) AS Sensor ON tblTeleGPS.TeleGPSID = Sensor.TeleGPSID) ON tblTelePOI.TelePOIID = tblTeleGPS.POIID
                    WHERE (((tblTeleGPS.TeleEinsatzID)=" & EinsatzList(Counter) & "))"

                    'Der normale Punkt
                Else
                    ' Both queries return the same 16 columns in the same order: TeleGPSID,
                    ' Zeitstempel, EinsatzTyp, Hoehe, Geschwindigkeit, KM, Station, Klasse,
                    ' Zwischen, NK-Abschnitt, POIName, Beschreibung, Einheit, SensorWert,
                    ' Gerätegruppe, TeleEinsatzID. The loop below relies on that order. The point
                    ' view returns an empty POIName, while the tracking query reads POIName from
                    ' tblTelePOI and builds its sensor value by joining Kurzname from a catalogue
                    ' entry and four parent levels with '|'.
                    strSQL = "SELECT vw_TeleEinsatzPunktDaten.TeleGPSID, vw_TeleEinsatzPunktDaten.Zeitstempel, vw_TeleEinsatzPunktDaten.EinsatzTyp, vw_TeleEinsatzPunktDaten.HöheNN AS Hoehe, vw_TeleEinsatzPunktDaten.KMh AS Geschwindigkeit, vw_TeleEinsatzPunktDaten.KM, vw_TeleEinsatzPunktDaten.Station, vw_TeleEinsatzPunktDaten.Klasse, vw_TeleEinsatzPunktDaten.[Zwischen], vw_TeleEinsatzPunktDaten.[NK-Abschnitt], '' AS POIName, vw_TeleEinsatzPunktSensorDaten.Beschreibung, vw_TeleEinsatzPunktSensorDaten.Einheit, vw_TeleEinsatzPunktSensorDaten.SensorWert, vw_TeleEinsatzPunktSensorDaten.Gerätegruppe, vw_TeleEinsatzPunktDaten.TeleEinsatzID
                    FROM vw_TeleEinsatzPunktDaten LEFT JOIN vw_TeleEinsatzPunktSensorDaten ON (vw_TeleEinsatzPunktDaten.TeleGPSID = vw_TeleEinsatzPunktSensorDaten.TeleGPSID) AND (vw_TeleEinsatzPunktDaten.TeleEinsatzID = vw_TeleEinsatzPunktSensorDaten.TeleEinsatzID)
                    WHERE (((vw_TeleEinsatzPunktDaten.TeleEinsatzID)=" & EinsatzList(Counter) & "))"
                End If

                myCmd = New SqlClient.SqlCommand(strSQL, conn_SQL)
                Try
                    SQLDR = myCmd.ExecuteReader()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                While SQLDR.Read
                    ' DicTeleInfo is keyed by TeleGPSID, and its value is columns 1 to 15 plus the
                    ' Trackingmodus flag, joined with '|'. After Split, index 1 is EinsatzTyp and
                    ' index 12 is SensorWert, which LoadTelematik reads. A point returned several
                    ' times, once per sensor row, keeps only its first row here. An ID already
                    ' stored by an earlier Einsatz or an earlier run is not overwritten.
                    If Not DicTeleInfo.ContainsKey(SQLDR.GetValue(0)) Then
                        DicTeleInfo.Add(SQLDR.GetValue(0), SQLDR.GetValue(1) & "|" & SQLDR.GetValue(2) & "|" & SQLDR.GetValue(3) & "|" & SQLDR.GetValue(4) & "|" & SQLDR.GetValue(5) & "|" & SQLDR.GetValue(6) & "|" & SQLDR.GetValue(7) & "|" & SQLDR.GetValue(8) & "|" & SQLDR.GetValue(9) & "|" & SQLDR.GetValue(10) & "|" & SQLDR.GetValue(11) & "|" & SQLDR.GetValue(12) & "|" & SQLDR.GetValue(13) & "|" & SQLDR.GetValue(14) & "|" & SQLDR.GetValue(15) & "|" & Trackingmodus)
                    Else
                        ' Repeated TeleGPSIDs keep all 16 columns plus the flag. Unlike
                        ' DicTeleInfo values, element 0 is the ID itself and every other field
                        ' sits one position further on.
                        AryMultiTeleGPSID.Add(SQLDR.GetValue(0) & "|" & SQLDR.GetValue(1) & "|" & SQLDR.GetValue(2) & "|" & SQLDR.GetValue(3) & "|" & SQLDR.GetValue(4) & "|" & SQLDR.GetValue(5) & "|" & SQLDR.GetValue(6) & "|" & SQLDR.GetValue(7) & "|" & SQLDR.GetValue(8) & "|" & SQLDR.GetValue(9) & "|" & SQLDR.GetValue(10) & "|" & SQLDR.GetValue(11) & "|" & SQLDR.GetValue(12) & "|" & SQLDR.GetValue(13) & "|" & SQLDR.GetValue(14) & "|" & SQLDR.GetValue(15) & "|" & Trackingmodus)
                    End If
                End While

                myCmd.Cancel()
                SQLDR.Close()

            Next

            Dim FUGID_Filter As String
            Dim Einsatz_Filter As String

            FUGID_Filter = ""
            Einsatz_Filter = ""

            ' Builds the comma list of all Einsatz numbers; for example, 5 and 9 give '5,9,'
            ' before the trailing comma is trimmed.
            For Counter = 0 To EinsatzList.Count - 1
                Einsatz_Filter &= EinsatzList(Counter) & ","
            Next

            ' With no Einsatz numbers, the legend, telematik table and sensor data are not
            ' reloaded and keep their previous contents.
            If Len(Einsatz_Filter & "") > 0 Then
                'letztes Komma löschen
                Einsatz_Filter = Left(Einsatz_Filter, Len(Einsatz_Filter) - 1)

                'Legenden-Liste
                strSQL = "SELECT vw_TeleStatistik.TeleEinsatzID, vw_TeleStatistik.EinsatzTyp, vw_TeleStatistik.km, vw_TeleStatistik.Std
                FROM vw_TeleStatistik
                WHERE (((vw_TeleStatistik.TeleEinsatzID) In (" & Einsatz_Filter & ")))"

                ' DataTable_Legende holds the vw_TeleStatistik rows of the listed Einsätze, with
                ' the columns TeleEinsatzID, EinsatzTyp, km and Std.
                DataTable_Legende = New DataTable
                DataAdapter_Legende = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
                DataAdapter_Legende.Fill(DataTable_Legende)

                'Telematik Daten laden
                strSQL = "SELECT tblTeleGPS.TeleEinsatzID, tblTeleGPS.TeleGPSID, tblTeleGPS.X, tblTeleGPS.Y, tblTeleGPS.Zeitstempel, tblFahrzeugeundGeräte.Kennzeichen, tblTeleGPS.Hoehe
                FROM tblTeleGPS INNER JOIN tblTeleEinsatz ON tblTeleGPS.TeleEinsatzID = tblTeleEinsatz.TeleEinsatzID INNER JOIN tblFahrzeugeundGeräte ON tblTeleEinsatz.FUGID = tblFahrzeugeundGeräte.FuGID
                WHERE tblTeleGPS.TeleEinsatzID IN (" & Einsatz_Filter & ")
                ORDER BY tblTeleGPS.TeleGPSID"

                ' Column order is fixed for LoadTelematik and LoadTracking: 0 TeleEinsatzID, 1
                ' TeleGPSID, 2 X, 3 Y, 4 Zeitstempel, 5 Kennzeichen, 6 Hoehe. Sorting by TeleGPSID
                ' sets the order in which line vertices are added later.
                DataTable_Telematik = New DataTable
                DataAdapter_Telematik = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
                DataAdapter_Telematik.Fill(DataTable_Telematik)

                ' Sensor data is loaded only when the last Einsatz of the loop above was not in
                ' Trackingmodus.
                If Trackingmodus = False Then
                    LoadSensorik(Einsatz_Filter)
                End If

            End If

        End If

        'TelePOI laden
        If AddTelePOI = True Then
            ' The parameterless overload only fills DataTable_TelePOI; drawing is done by the
            ' overload that takes a dictionary and an overlay.
            LoadTelePOI()
        End If

        'Tracking
        If ByteVersion >= 2 Then
            ' Tracking depends on ByteVersion being at least 2, not on any map entry.
            AddTracking = True
        End If


        If AddTracking = True Then
            ' The cutoff is six months before now, written as 'yyyyMMdd HH:mm:ss', a literal that
            ' SQL Server reads the same way under any language setting. Only tracking rows newer
            ' than the cutoff are loaded, ordered by time.
            Dim DateTracking As String = Format(Now.AddMonths(-6), "yyyyMMdd HH:mm:ss")
            strSQL = "SELECT tblTeleTracking.TeleTrackingID, tblTeleTracking.Zeitstempel, tblTeleTracking.X, tblTeleTracking.Y, tblTeleTracking.Geschwindigkeit, tblTeleTracking.Hoehe, tblFahrzeugeundGeräte.Kennzeichen, tblTeleTrackingGeraet.FuGID, tblTeleTracking.TeleEinsatzTypID, tblTeleTracking.StrassenID, tblTeleTrackingGeraet.Zusatzinfo 
            FROM tblFahrzeugeundGeräte INNER JOIN (tblTeleTracking INNER JOIN tblTeleTrackingGeraet ON tblTeleTracking.TeleTrackingID = tblTeleTrackingGeraet.TeleTrackingID) ON tblFahrzeugeundGeräte.FuGID = tblTeleTrackingGeraet.FuGID
            WHERE (((tblTeleTracking.ClientID)=" & lngActClientID & ")) AND (tblTeleTracking.Zeitstempel > '" & DateTracking & "')
            ORDER BY tblTeleTracking.Zeitstempel"

            DataTable_Tracking = New DataTable
            DataAdapter_Tracking = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
            DataAdapter_Tracking.Fill(DataTable_Tracking)

            ' DicTrackingInfo maps TeleTrackingID to columns 1 to 10 joined with '|': Zeitstempel,
            ' X, Y, Geschwindigkeit, Hoehe, Kennzeichen, FuGID, TeleEinsatzTypID, StrassenID,
            ' Zusatzinfo. An ID already present, from an earlier row or an earlier run, keeps its
            ' first value.
            For CounterTracking = 0 To DataTable_Tracking.Rows.Count - 1
                If Not DicTrackingInfo.ContainsKey(DataTable_Tracking.Rows(CounterTracking)(0)) Then
                    DicTrackingInfo.Add(DataTable_Tracking.Rows(CounterTracking)(0), DataTable_Tracking.Rows(CounterTracking)(1) & "|" & DataTable_Tracking.Rows(CounterTracking)(2) & "|" & DataTable_Tracking.Rows(CounterTracking)(3) & "|" & DataTable_Tracking.Rows(CounterTracking)(4) & "|" & DataTable_Tracking.Rows(CounterTracking)(5) & "|" & DataTable_Tracking.Rows(CounterTracking)(6) & "|" & DataTable_Tracking.Rows(CounterTracking)(7) & "|" & DataTable_Tracking.Rows(CounterTracking)(8) & "|" & DataTable_Tracking.Rows(CounterTracking)(9) & "|" & DataTable_Tracking.Rows(CounterTracking)(10))
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Fills DataTable_GISKarteninfos. Thread_LoadPOIs reads its columns by position: 0 KartInfoID,
    ''' 1 Title, 2 MarkerArt, 3 TipText, 4 Markerinfos, 5 MarkerColor, 6 GPSString, 7 Breitengrad, 8
    ''' Laengengrad, 9 MarkerSize, 10 Modul, 11 ForeignKey, 12 opacity, 13 User, 14 Timestamp, 15
    ''' State, 16 Geograpy. Reordering the SELECT list shifts every one of those indexes.
    ''' </summary>
    Public Sub LoadGISKarteninfos()
        Dim strSQL As String

        ' AND binds tighter than OR, so the filter reads (ClientID = active AND User = current) OR
        ' State = 'public'. Public entries are therefore returned without the ClientID condition.
        strSQL = "SELECT KartInfoID, Title, MarkerArt, TipText, Markerinfos, MarkerColor, GPSString, Breitengrad, Laengengrad, MarkerSize, Modul, ForeignKey, opacity, [User], Timestamp, State, Geograpy
        FROM tblGISKartenInfos
        WHERE (ClientID = " & lngActClientID & ") AND ([User] = @User) OR (State = 'public')"

        DataTable_GISKarteninfos = New DataTable
        DataAdapter_GISKarteninfos = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
        ' The user name goes in as the @User parameter of the adapter's select command, while the
        ' client ID is already part of the SQL text.
        DataAdapter_GISKarteninfos.SelectCommand.Parameters.AddWithValue("@User", Environment.UserName)
        DataAdapter_GISKarteninfos.Fill(DataTable_GISKarteninfos)

    End Sub

    ''' <summary>
    ''' Loads every TelePOI with its NK-section validity for the active client. The left join to
    ''' tblGISKartenInfos keeps POIs without a map entry, leaving MarkerSize and opacity null, and a
    ''' POI valid for several sections appears once per section. Columns: 0 TelePOIID, 1 geomString,
    ''' 2 Zwischen, 3 Klasse, 4 GueltigAb, 5 MarkerSize, 6 opacity, 7 NK-Abschnitt, 8 Kunde, 9
    ''' RefNKAbschnID, 10 POIGeography, 11 POIGeographyArea, 12 PufferMeter.
    ''' </summary>
    Public Sub LoadTelePOI()

        Dim strSQL As String
        strSQL = "SELECT tblTelePOI.TelePOIID, tblTelePOI.geomString, [tbl NK Abschnitte].Zwischen, [tbl NK Abschnitte].Klasse, tblTelePOI.GueltigAb, tblGISKartenInfos.MarkerSize, tblGISKartenInfos.opacity, [tbl NK Abschnitte].[NK-Abschnitt], [tbl NK Abschnitte].Kunde, [tbl NK Abschnitte].RefNKAbschnID, POIGeography, POIGeographyArea, PufferMeter
        FROM tblTelePOI INNER JOIN tblTelePOINKGueltig ON tblTelePOI.TelePOIID = tblTelePOINKGueltig.TelePOIID INNER JOIN [tbl NK Abschnitte] ON tblTelePOINKGueltig.NKAbschnittID = [tbl NK Abschnitte].NKAbschnittID LEFT OUTER JOIN tblGISKartenInfos ON tblTelePOI.TelePOIID = tblGISKartenInfos.ForeignKey
        WHERE ([tbl NK Abschnitte].ClientID = " & lngActClientID & ")"


        DataTable_TelePOI = New DataTable
        DataAdapter_TelePOI = New SqlClient.SqlDataAdapter(strSQL, conn_SQL)
        DataAdapter_TelePOI.Fill(DataTable_TelePOI)

    End Sub

    ''' <summary>
    ''' Builds one overlay for the map entries whose Title equals Tag. Entries of Kataster,
    ''' Telematik, Streckenkontrolle, Aufträge or TelePOI are not drawn here: their ForeignKey goes
    ''' into dic with the value 'MarkerArt|MarkerSize|MarkerColor|State', e.g. '1|8|#FF0000|public'.
    ''' After the loop, the loader chosen by the Modul of the last matching entry draws them into
    ''' the same overlay. Other entries are drawn directly from GPSString or from the coordinate
    ''' columns. The overlay is named 'Karteninfo_' plus Tag.
    ''' </summary>
    Public Sub Thread_LoadPOIs(ByVal Tag As String)
        Dim darstellungstyp As Long
        Dim radius As Byte = 0
        Dim transparenz As Double = 0
        Dim farbe As String = ""
        ' gpstyp holds the extent of the geometry being built and anchors line and polygon labels;
        ' it is not reset between rows.
        Dim gpstyp As Esri.ArcGISRuntime.Geometry.Geometry = Nothing
        Dim MKategorie As String = ""
        Dim lbl As String = ""

        Dim dic As New Dictionary(Of Long, String)

        'GraphicsOverlay für alle Punkte, Linien und Area
        Dim OVDynamic As New GraphicsOverlay With {
            .RenderingMode = GraphicsRenderingMode.Static}

        Dim OVDynamic_PolygonGeographyType As GraphicsOverlay


        ' The area overlay exists only in admin mode. It is hidden when the map is zoomed out
        ' beyond 1:15000 and is only filled for TelePOI entries.
        If boolAdminMode = True Then
            OVDynamic_PolygonGeographyType = New GraphicsOverlay With {
            .MinScale = 15000,
            .RenderingMode = GraphicsRenderingMode.Static}
        End If

        ' Rows are visited in table order, which decides which entry wins for a repeated
        ' ForeignKey and which row is the last match.
        For CounterGIS = 0 To DataTable_GISKarteninfos.Rows.Count - 1

            ' Rows without a Title are skipped. Concatenating vbNullString turns a DBNull value
            ' into an empty string, so Len can test it.
            If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(1) & vbNullString) <> 0 Then

                'Anhand des Tags werden nur die passenden Layer gelesen
                If DataTable_GISKarteninfos.Rows(CounterGIS)(1) = Tag Then

                    ' MKategorie is still empty only for the first matching row, so
                    ' RemoveTelePOIArea runs once per call, and not at all when no row matches
                    ' Tag.
                    If Len(MKategorie & "") = 0 Then
                        'altes Telemetationsoverlay leeren, um die einleseschwelle niedrig zu halten
                        RemoveTelePOIArea()
                    End If

                    ' Each matching row overwrites Modul, type, opacity, size, colour and label.
                    ' After the loop they hold the values of the last matching row, which pick the
                    ' module loader and the overlay opacity.
                    MKategorie = DataTable_GISKarteninfos.Rows(CounterGIS)(10)
                    darstellungstyp = DataTable_GISKarteninfos.Rows(CounterGIS)(2)

                    If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(12) & vbNullString) > 0 Then
                        ' opacity is stored as a percentage: 60 becomes 0.6, and an empty value
                        ' gives full opacity 1.
                        transparenz = DataTable_GISKarteninfos.Rows(CounterGIS)(12) / 100
                    Else
                        transparenz = 1
                    End If

                    ' MarkerSize is assigned to a Byte, so it must lie between 0 and 255.
                    radius = DataTable_GISKarteninfos.Rows(CounterGIS)(9)
                    farbe = DataTable_GISKarteninfos.Rows(CounterGIS)(5)
                    ' lbl is taken from column 15, State, and is carried into dic and into the
                    ' attribute strings.
                    lbl = DataTable_GISKarteninfos.Rows(CounterGIS)(15)

                    If (MKategorie = "Kataster" Or MKategorie = "Telematik" Or MKategorie = "Streckenkontrolle" Or MKategorie = "Aufträge" Or MKategorie = "TelePOI") Then
                        ' Only the first row per ForeignKey is kept, so a later entry for the same
                        ' object with other symbol settings is ignored.
                        If dic.ContainsKey(CLng(DataTable_GISKarteninfos.Rows(CounterGIS)(11))) = False Then
                            dic.Add(CLng(DataTable_GISKarteninfos.Rows(CounterGIS)(11)), darstellungstyp & "|" & radius & "|" & farbe & "|" & lbl)
                        End If
                    Else

                        ' Any MarkerArt value other than 1, 2 or 3, including 0, draws nothing for
                        ' the row.
                        Select Case darstellungstyp
                            '     intGPSTyp: 0 keine GPS-Information
                            '1: POINT
                            '2: LINESTRING
                            '3: POLYGON
                            'https://developers.google.com/kml/documentation/kmlreference

                            Case 1
                                ' When a GPSString is present, it takes precedence over the
                                ' Breitengrad and Laengengrad columns. It is split on spaces into
                                ' 'x,y' tokens, so '11.5,48.1 11.6,48.2' yields two points; empty
                                ' tokens from doubled spaces are skipped.
                                If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(6) & vbNullString) > 0 Then

                                    Dim splitString = Split(DataTable_GISKarteninfos.Rows(CounterGIS)(6), " ")
                                    For Counter = 0 To splitString.Count - 1

                                        If Len(splitString(Counter) & "") > 0 Then
                                            'Koordinaten extrahieren
                                            Dim splitPoint = Split(splitString(Counter), ",")
                                            ' The first value of a pair becomes X and the second
                                            ' Y, in WGS84. Dots are replaced by commas before
                                            ' CDbl, which follows the current culture, so '11.5'
                                            ' reads as 11.5 only where the comma is the decimal
                                            ' separator.
                                            Dim mapCoord As New MapPoint(CDbl(Replace(splitPoint(0), ".", ",")), CDbl(Replace(splitPoint(1), ".", ",")), SpatialReferences.Wgs84)

                                            ' FromHtml accepts '#RRGGBB' codes and named colours
                                            ' such as 'gray'. The circle diameter is MarkerSize.
                                            Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))
                                            If boolDrawPointOutline = True Then
                                                ' The grey outline is 0.5 wide here and 1 wide in
                                                ' the coordinate branch below.
                                                Symbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("#727272"), 0.5)
                                            End If
                                            Dim Punkt As New Graphic(mapCoord, Symbol)
                                            ' The attribute is keyed by KartInfoID and holds
                                            ' columns 0 to 12 and 15 joined with '|'. After Split,
                                            ' Modul is at index 10 and State at index 13; columns
                                            ' 13, 14 and 16 are left out.
                                            Punkt.Attributes.Add(DataTable_GISKarteninfos.Rows(CounterGIS)(0), DataTable_GISKarteninfos.Rows(CounterGIS)(0) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(1) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(2) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(3) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(4) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(5) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(6) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(7) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(8) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(9) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(10) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(11) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(12) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(15))
                                            OVDynamic.Graphics.Add(Punkt)

                                            'Label
                                            If boolDrawTextsymbol = True Then
                                                If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(3) & vbNullString) > 0 Then
                                                    ' TipText becomes the label, drawn black on white at
                                                    ' size 9. It is lifted by half the marker size plus
                                                    ' one, so size 8 gives an offset of 5.
                                                    Dim Text As New TextSymbol(DataTable_GISKarteninfos.Rows(CounterGIS)(3), System.Drawing.Color.Black, 9, 0, 1)
                                                    Text.BackgroundColor = System.Drawing.Color.White
                                                    Text.OffsetY = radius / 2 + 1

                                                    Dim textgraphic_Point As New Graphic(mapCoord, Text)
                                                    OVDynamic.Graphics.Add(textgraphic_Point)
                                                End If
                                            End If
                                        End If
                                    Next
                                Else
                                    ' Without a GPSString, the point is built from the columns:
                                    ' Laengengrad (column 8) becomes X and Breitengrad (column 7)
                                    ' becomes Y.
                                    If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(8) & vbNullString) <> 0 Or Len(DataTable_GISKarteninfos.Rows(CounterGIS)(7) & vbNullString) <> 0 Then
                                        'Koordinaten extrahieren
                                        Dim mapCoord As New MapPoint(CDbl(Replace(DataTable_GISKarteninfos.Rows(CounterGIS)(8), ".", ",")), CDbl(Replace(DataTable_GISKarteninfos.Rows(CounterGIS)(7), ".", ",")), SpatialReferences.Wgs84)
                                        Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))
                                        If boolDrawPointOutline = True Then
                                            Symbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("#727272"), 1)
                                        End If

                                        Dim Punkt As New Graphic(mapCoord, Symbol)
                                        Punkt.Attributes.Add(DataTable_GISKarteninfos.Rows(CounterGIS)(0), DataTable_GISKarteninfos.Rows(CounterGIS)(0) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(1) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(2) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(3) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(4) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(5) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(6) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(7) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(8) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(9) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(10) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(11) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(12) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(15))

                                        OVDynamic.Graphics.Add(Punkt)

                                        If boolDrawTextsymbol = True Then
                                            If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(3) & vbNullString) > 0 Then
                                                Dim Text As New TextSymbol(DataTable_GISKarteninfos.Rows(CounterGIS)(3), System.Drawing.Color.Black, 9, 0, 1)
                                                Text.BackgroundColor = System.Drawing.Color.White
                                                Text.OffsetY = radius / 2 + 1

                                                Dim textgraphic_Point As New Graphic(mapCoord, Text)
                                                OVDynamic.Graphics.Add(textgraphic_Point)
                                            End If
                                        End If
                                    End If
                                End If

                            Case 2

                                If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(6) & vbNullString) > 0 Then
                                    ' '(' and ')' are turned into '|' and the text is split there,
                                    ' so every bracketed group, and the text around it, is a
                                    ' separate candidate path. A non-blank path needs at least two
                                    ' space-separated tokens to become a polyline.
                                    Dim Strings = Split(Replace(Replace(DataTable_GISKarteninfos.Rows(CounterGIS)(6), "(", "|"), ")", "|"), "|")

                                    For TeleGPSCounter = 0 To Strings.Count - 1
                                        If Len(Trim(Strings(TeleGPSCounter)) & vbNullString) <> 0 Then

                                            Dim KoordinatenString = Split(Replace(Replace(Strings(TeleGPSCounter), "(", ""), ")", ""), " ")

                                            If KoordinatenString.Length >= 2 Then

                                                Dim Liniebuilder As New PolylineBuilder(SpatialReferences.Wgs84)
                                                For KoordCounter = 0 To KoordinatenString.Count - 1

                                                    Dim mapPunkt = Split(KoordinatenString(KoordCounter), ",")

                                                    'wenn zwei Koordinaten vorhanden sind
                                                    If mapPunkt.Count = 2 Then
                                                        'Prüfung, ob Koordinaten gefüllt sind
                                                        If Len(mapPunkt(1) & vbNullString) <> 0 And Len(mapPunkt(0) & vbNullString) <> 0 Then
                                                            'Koordinaten extrahieren
                                                            Dim mapCoord As New MapPoint(Replace(mapPunkt(1), ".", ","), Replace(mapPunkt(0), ".", ","))

                                                            'Koordinaten zur linie hinzufügen
                                                            Liniebuilder.AddPoint(New MapPoint(mapCoord.Y, mapCoord.X))
                                                            ' The pair is read as (second, first) and then
                                                            ' swapped back, so in each 'a,b' token a becomes X
                                                            ' and b becomes Y. gpstyp is refreshed to this
                                                            ' path's extent after every added vertex, and the
                                                            ' label below uses it.
                                                            gpstyp = Liniebuilder.Extent
                                                        End If
                                                    End If
                                                Next

                                                Dim Polyline As Polyline = Liniebuilder.ToGeometry
                                                ' The line width is MarkerSize, the same value used
                                                ' as the point diameter.
                                                Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), radius)

                                                Dim Linie As New Graphic(Polyline, LineSymbol)
                                                Linie.Attributes.Add(DataTable_GISKarteninfos.Rows(CounterGIS)(0), DataTable_GISKarteninfos.Rows(CounterGIS)(0) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(1) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(2) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(3) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(4) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(5) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(6) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(7) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(8) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(9) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(10) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(11) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(12) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(15))

                                                OVDynamic.Graphics.Add(Linie)

                                                'Label
                                                If boolDrawTextsymbol = True Then
                                                    If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(3) & vbNullString) > 0 Then
                                                        Dim Text As New TextSymbol(DataTable_GISKarteninfos.Rows(CounterGIS)(3), System.Drawing.Color.Black, 9, 0, 1)
                                                        Text.BackgroundColor = System.Drawing.Color.White
                                                        Text.OffsetY = radius / 2

                                                        ' The label uses the path's extent envelope as its
                                                        ' geometry, offset by half the size with no extra
                                                        ' unit.
                                                        Dim textgraphic_Linie As New Graphic(gpstyp, Text)
                                                        OVDynamic.Graphics.Add(textgraphic_Linie)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                            Case 3

                                ' Polygon text starts from GPSString; Nz turns a null into an
                                ' empty string.
                                Dim geoType As String = Functions.Nz(DataTable_GISKarteninfos.Rows(CounterGIS)(6), "")

                                'altes raster
                                If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(16).ToString & vbNullString) > 0 Then
                                    Try
                                        geoType = CalcGeoType(DataTable_GISKarteninfos.Rows(CounterGIS)(16))(4)
                                    Catch ex As Exception
                                    End Try
                                End If

                                ' An empty result draws nothing, which is what happens for a point
                                ' geography.
                                If Len(geoType) <> 0 Then

                                    Dim StringsPolygon = Split(Replace(Replace(geoType, "(", "|"), ")", "|"), "|")

                                    For PolygonCounter = 0 To StringsPolygon.Count - 1
                                        If Len(Trim(StringsPolygon(PolygonCounter)) & vbNullString) <> 0 Then

                                            Dim PolygonString = Split(Replace(Replace(StringsPolygon(PolygonCounter), "(", ""), ")", ""), " ")

                                            ' A ring needs more than two tokens, that is, at least
                                            ' three vertices.
                                            If PolygonString.Length > 2 Then
                                                Dim Polygonbuilder As New PolygonBuilder(SpatialReferences.Wgs84)
                                                For KoordCounter = 0 To PolygonString.Count - 1
                                                    Dim mapPunkt = Split(PolygonString(KoordCounter), ",")

                                                    'wenn zwei Koordinaten vorhanden sind
                                                    If mapPunkt.Count = 2 Then
                                                        'Prüfung, ob Koordinaten gefüllt sind
                                                        If Len(mapPunkt(1) & vbNullString) <> 0 And Len(mapPunkt(0) & vbNullString) <> 0 Then
                                                            'Koordinaten extrahieren
                                                            Dim mapCoord As New MapPoint(Replace(mapPunkt(1), ".", ","), Replace(mapPunkt(0), ".", ","))

                                                            ' Vertices whose X is not a number are left out of
                                                            ' the ring.
                                                            If mapCoord.X.ToString <> "NaN" Then
                                                                Polygonbuilder.AddPoint(New MapPoint(mapCoord.Y, mapCoord.X))
                                                                gpstyp = Polygonbuilder.Extent
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                Dim Polyline As Polygon = Polygonbuilder.ToGeometry
                                                Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), radius)
                                                ' The polygon is filled with a diagonal cross hatch
                                                ' in MarkerColor and outlined with a line of width
                                                ' MarkerSize.
                                                Dim FillSymbol As SimpleFillSymbol = New SimpleFillSymbol(SimpleFillSymbolStyle.DiagonalCross, System.Drawing.ColorTranslator.FromHtml(farbe), LineSymbol)
                                                Dim Polygon As New Graphic(Polyline, FillSymbol)
                                                Polygon.Attributes.Add(DataTable_GISKarteninfos.Rows(CounterGIS)(0), DataTable_GISKarteninfos.Rows(CounterGIS)(0) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(1) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(2) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(3) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(4) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(5) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(6) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(7) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(8) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(9) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(10) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(11) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(12) & "|" & DataTable_GISKarteninfos.Rows(CounterGIS)(15))

                                                OVDynamic.Graphics.Add(Polygon)

                                                If boolDrawTextsymbol = True Then
                                                    If Len(DataTable_GISKarteninfos.Rows(CounterGIS)(3) & vbNullString) > 0 Then
                                                        Dim Text As New TextSymbol(DataTable_GISKarteninfos.Rows(CounterGIS)(3), System.Drawing.Color.Black, 9, 0, 1)
                                                        Text.BackgroundColor = System.Drawing.Color.White
                                                        Text.OffsetY = radius / 2
                                                        ' ScaleSymbols is set on the whole overlay as soon
                                                        ' as one polygon label is drawn, so it affects every
                                                        ' graphic in the overlay, not only this label.
                                                        OVDynamic.ScaleSymbols = True

                                                        Dim textgraphic_Polygon As New Graphic(gpstyp, Text)
                                                        OVDynamic.Graphics.Add(textgraphic_Polygon)
                                                    End If
                                                End If

                                            End If
                                        End If
                                    Next
                                End If


                        End Select
                    End If
                End If
            End If
        Next


        ' The loader is chosen from the Modul of the last matching row, and that loader receives
        ' the whole dic.
        If MKategorie = "Kataster" Then

            If dic.Count > 0 Then
                LoadKataster(dic, OVDynamic)
            End If

        ElseIf MKategorie = "Telematik" Or MKategorie = "Streckenkontrolle" Then
            If dic.Count > 0 Then
                LoadTelematik(dic, OVDynamic)
            End If

        ElseIf MKategorie = "Aufträge" Then
            If dic.Count > 0 Then
                LoadAufträge(dic, OVDynamic)
            End If

        ElseIf MKategorie = "TelePOI" Then
            If dic.Count > 0 Then
                ' In admin mode, TelePOI entries also get their area polygons on the separate
                ' overlay, which is named 'TelePOI_Area' and added to lstActOverlay before the
                ' main overlay.
                LoadTelePOI(dic, OVDynamic)

                If boolAdminMode = True Then

                    LoadTelePOIGeographyType(dic, OVDynamic_PolygonGeographyType)
                    OVDynamic_PolygonGeographyType.Id = "TelePOI_Area"
                    lstActOverlay.Add(OVDynamic_PolygonGeographyType)

                End If

            End If
        End If

        ' The Id makes the overlay identifiable by Tag. Opacity is the last matching row's value,
        ' or 0 when no row matched, since transparenz starts at 0.
        OVDynamic.Id = "Karteninfo_" & Tag
        OVDynamic.Opacity = transparenz

        ' boolLoadDynamicGraphics overrides the Static rendering mode set when the overlay was
        ' created.
        If boolLoadDynamicGraphics = True Then
            OVDynamic.RenderingMode = GraphicsRenderingMode.Dynamic
        Else
            OVDynamic.RenderingMode = GraphicsRenderingMode.Static
        End If

        If IsNothing(OVDynamic) = False Then
            lstActOverlay.Add(OVDynamic)
        End If

    End Sub

    ''' <summary>
    ''' Converts a SqlGeography into a list of five strings: a type code (1 point, 2 line, 3
    ''' polygon), the value labelled PufferGrösse (15 for points, 5 otherwise), longitude and
    ''' latitude for points, and the path text 'long,lat long,lat' for lines and polygons. Parts
    ''' that do not apply are empty strings. Null or empty input gives an empty list, as does any
    ''' other geometry type name.
    ''' </summary>
    Private Function CalcGeoType(GeoType) As List(Of String)
        Dim RückgabeListe As New List(Of String)

        If IsNothing(GeoType) = False Then
            If Len(GeoType.ToString) > 0 Then
                'Prüfung, ob Datenfeld sqlGeographypoint enthält
                If GeoType.GetType().Name = "SqlGeography" Then
                Else
                    ' A non-SqlGeography value is reported, and the function returns Nothing; the
                    ' caller's Try then keeps the GPSString text.
                    MsgBox("Der Tabellenfeld-Typ ist nicht 'SqlGeography'!" & vbNewLine & "Die Typen müssen zurückgesetzt und neu gerechnet werden.")
                    Exit Function
                End If

                ' The call is late-bound because the parameter is untyped. The lower-cased type
                ' name picks the branch, so 'Polygon' matches 'polygon'.
                Select Case GeoType.STGeometryType().Value.tolower

                    Case "point"
                        ' GetGeographyType_Point returns 'lat|long', so element 1 of the split
                        ' (long) is added before element 0 (lat).
                        Dim puffer = GetGeographyType_Point(GeoType)
                        ' The integers are stored as text in the list, so 1 becomes '1'.
                        RückgabeListe.Add(1) 'Datentyp
                        RückgabeListe.Add(15) 'PufferGrösse
                        RückgabeListe.Add(Split(puffer, "|")(1)) 'lon
                        RückgabeListe.Add(Split(puffer, "|")(0)) 'lat
                        RückgabeListe.Add("") 'nicht vorhanden

                    Case "linestring"
                        Dim puffer = GetGeographyType_Line(GeoType)
                        RückgabeListe.Add(2) 'Datentyp
                        RückgabeListe.Add(5) 'PufferGrösse
                        RückgabeListe.Add("") 'nicht vorhanden
                        RückgabeListe.Add("") 'nicht vorhanden
                        RückgabeListe.Add(puffer)

                    Case "polygon"
                        Dim puffer = GetGeographyType_Polygon(GeoType)
                        RückgabeListe.Add(3) 'Datentyp
                        RückgabeListe.Add(5) 'PufferGrösse
                        RückgabeListe.Add("") 'nicht vorhanden
                        RückgabeListe.Add("") 'nicht vorhanden
                        RückgabeListe.Add(puffer)

                End Select
            End If
        End If
        Return RückgabeListe
    End Function
    ''' <summary>
    ''' Returns the first point as 'lat|long' with dots as decimal separators; CStr follows the
    ''' current culture, so the Replace turns 48,1 into '48.1'. A null geography returns Nothing.
    ''' </summary>
    Private Function GetGeographyType_Point(ByVal Type) As String

        Dim sqlPoint = CType(Type, Microsoft.SqlServer.Types.SqlGeography)
        Dim n = sqlPoint.STGeometryType().Value

        If Not sqlPoint.IsNull Then
            Dim point = sqlPoint.STPointN(1)
            Return Replace(CStr(point.Lat), ",", ".") & "|" & Replace(CStr(point.Long), ",", ".")

        End If
    End Function
    ''' <summary>
    ''' Writes each point as 'long,lat' with dots, separated by spaces, and drops the trailing
    ''' space. Points (lat 48.1, long 11.5) and (48.2, 11.6) give '11.5,48.1 11.6,48.2', which is
    ''' the token format the line and polygon parsers in Thread_LoadPOIs read. A null geography
    ''' returns Nothing.
    ''' </summary>
    Private Function GetGeographyType_Line(ByVal Type) As String

        Dim sqlPath As String = ""
        Dim sqlPoint = CType(Type, Microsoft.SqlServer.Types.SqlGeography)
        Dim n = sqlPoint.STGeometryType().Value

        Dim Liniebuilder As New PolylineBuilder(SpatialReferences.Wgs84)

        If Not sqlPoint.IsNull Then
            ' Write the path.
            For i As Integer = 0 To sqlPoint.STNumPoints().Value - 1
                ' STPointN is 1-based, hence i + 1 in a 0-based loop.
                Dim point = sqlPoint.STPointN(i + 1)

                sqlPath = sqlPath & Replace(point.Long.ToString(), ",", ".") & "," & Replace(point.Lat.ToString(), ",", ".") & " "

            Next
            If Len(sqlPath & "") > 0 Then
                sqlPath = Left(sqlPath, Len(sqlPath) - 1)
            End If

            Return sqlPath
        End If
    End Function
    ''' <summary>
    ''' Produces the same 'long,lat long,lat' text as GetGeographyType_Line, in STPointN order. A
    ''' closed ring repeats its first point as its last.
    ''' </summary>
    Private Function GetGeographyType_Polygon(ByVal Type) As String

        Dim sqlPath As String = ""
        Dim sqlPoint = CType(Type, Microsoft.SqlServer.Types.SqlGeography)
        Dim n = sqlPoint.STGeometryType().Value

        Dim Liniebuilder As New PolylineBuilder(SpatialReferences.Wgs84)

        If Not sqlPoint.IsNull Then
            ' Write the path.
            For i As Integer = 0 To sqlPoint.STNumPoints().Value - 1
                Dim point = sqlPoint.STPointN(i + 1)

                sqlPath = sqlPath & Replace(point.Long.ToString(), ",", ".") & "," & Replace(point.Lat.ToString(), ",", ".") & " "

            Next
            If Len(sqlPath & "") > 0 Then
                sqlPath = Left(sqlPath, Len(sqlPath) - 1)
            End If

            Return sqlPath
        End If
    End Function

    ''' <summary>
    ''' Draws Kataster objects from DataTable_Kataster whose ObjectID is a key of dic and whose
    ''' ObjectArt group belongs to the Kataster of the first dic key. Symbol settings come from the
    ''' dic value 'type|size|colour|label'. As in the other loaders, attribute index 2 is the type,
    ''' 5 the colour, 6 the module name, 12 the fixed '100' and 13 the label.
    ''' </summary>
    Private Sub LoadKataster(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)
        'Anzahl der Records
        Dim KatasterCounter As Integer = 0
        Dim StrGetKataster As String

        ' KatName is looked up once, from the first key the dictionary enumerates. Objects of
        ' another Kataster that are also in dic fail the group test below and are not drawn.
        StrGetKataster = "SELECT tblObjectServerKontrollField.KatasterName
        FROM (tblObject INNER JOIN tblObjectKataster ON tblObject.ObjectKatasterID = tblObjectKataster.ObjectKatasterID) INNER JOIN tblObjectServerKontrollField ON tblObjectKataster.ObjectKatasterStandardID = tblObjectServerKontrollField.ObjectKatasterStandardID
        WHERE (((tblObject.ObjectID)=" & dic.Keys(0) & "))
        GROUP BY tblObjectServerKontrollField.KatasterName"

        Dim cmd = New SqlClient.SqlCommand(StrGetKataster, conn_SQL)
        cmd.CommandText = StrGetKataster
        ' ExecuteScalar returns the first column of the first row. With no row, KatName is Nothing
        ' and the group test compares against '|ObjectArt' alone.
        Dim KatName As String = cmd.ExecuteScalar

        For Counter = 0 To DataTable_Kataster.Rows.Count - 1

            'Wenn übergebene Liste die Objekt ID enthält und die Stammdaten-Tabelle passende Kataster ObjectID's enthält
            If dic.ContainsKey(CLng(DataTable_Kataster.Rows(Counter)(0))) = True _
        AndAlso DataTable_Kataster.Rows(Counter)(15) = KatName & "|ObjectArt" Then

                ' The Group column must equal the name plus '|ObjectArt': a KatName 'A' matches
                ' only the group 'A|ObjectArt'.
                Dim Feldwerte() As String = Split(dic.Item(CLng(DataTable_Kataster.Rows(Counter)(0))), "|")
                ' Type and size are Byte, so the dic values must be whole numbers from 0 to 255.
                Dim darstellungstyp As Byte = Feldwerte(0)
                Dim radius As Byte = Feldwerte(1)
                Dim farbe As String = Feldwerte(2)
                Dim lbl As String = Feldwerte(3)

                ' A colour of '0' or an empty colour falls back to the named colour gray.
                If farbe = "0" Or Len(farbe & "") = 0 Then
                    farbe = "gray"
                End If

                Select Case darstellungstyp

                    '     intGPSTyp: 0 keine GPS-Information
                    '1: POINT
                    '2: LINESTRING
                    '3: POLYGON


                    Case 1

                        ' Laenge (column 1) becomes X and Breite (column 2) becomes Y, and both
                        ' must be non-empty. The MapPoint constructor converts the comma-replaced
                        ' strings to Double under the current culture.
                        If Len(DataTable_Kataster.Rows(Counter)(1) & vbNullString) > 0 And Len(DataTable_Kataster.Rows(Counter)(2) & vbNullString) > 0 Then

                            'Koordinaten extrahieren

                            Dim mapCoord As New MapPoint(Replace(DataTable_Kataster.Rows(Counter)(1), ".", ","), Replace(DataTable_Kataster.Rows(Counter)(2), ".", ","), SpatialReferences.Wgs84)

                            Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))

                            If boolDrawPointOutline = True Then
                                Symbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("#727272"), 0.5)
                            End If

                            Dim Punkt As New Graphic(mapCoord, Symbol)
                            ' Attribute layout:
                            ' ObjectID|FieldValue|type|ObjectID|Pers|colour|Kataster|NextVisitDate|ActualGeneration|StandardID|firstDate|externObjectID|100|label|Kilometer|Abschnitt.
                            Punkt.Attributes.Add(DataTable_Kataster.Rows(Counter)(0), DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(4) & "|" & darstellungstyp & "|" & DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(5) & "|" & farbe & "|Kataster|" & DataTable_Kataster.Rows(Counter)(6) & "|" & DataTable_Kataster.Rows(Counter)(7) & "|" & DataTable_Kataster.Rows(Counter)(8) & "|" & DataTable_Kataster.Rows(Counter)(11) & "|" & DataTable_Kataster.Rows(Counter)(12) & "|100|" & lbl & "|" & DataTable_Kataster.Rows(Counter)(13) & "|" & DataTable_Kataster.Rows(Counter)(14) & "")

                            Overlay.Graphics.Add(Punkt)

                            'Label
                            If boolDrawTextsymbol Then
                                ' Kataster labels show the ObjectID rather than a tip text.
                                Dim Text As New TextSymbol(DataTable_Kataster.Rows(Counter)(0), System.Drawing.Color.Black, 9, 0, 1)
                                Text.BackgroundColor = System.Drawing.Color.White
                                Text.OffsetY = radius / 2 + 1

                                Dim textgraphic_Point As New Graphic(mapCoord, Text)
                                Overlay.Graphics.Add(textgraphic_Point)
                            End If

                        End If

                    Case 2

                        ' Lines are parsed from GPSString (column 3) the same way as in
                        ' Thread_LoadPOIs: bracketed groups become paths, and each 'a,b' token
                        ' becomes a vertex with a as X.
                        Dim Strings = Split(Replace(Replace(DataTable_Kataster.Rows(Counter)(3), "(", "|"), ")", "|"), "|")

                        For Pointcounter = 0 To Strings.Count - 1
                            If Len(Trim(Strings(Pointcounter)) & vbNullString) <> 0 Then

                                Dim KoordinatenString = Split(Replace(Replace(Strings(Pointcounter), "(", ""), ")", ""), " ")

                                If KoordinatenString.Length >= 2 Then

                                    Dim Liniebuilder As New PolylineBuilder(SpatialReferences.Wgs84)
                                    For KoordCounter = 0 To KoordinatenString.Count - 1

                                        Dim mapPunkt = Split(KoordinatenString(KoordCounter), ",")

                                        'wenn zwei Koordinaten vorhanden sind
                                        If mapPunkt.Count = 2 Then
                                            'Prüfung, ob Koordinaten gefüllt sind
                                            If Len(mapPunkt(1) & vbNullString) <> 0 And Len(mapPunkt(0) & vbNullString) <> 0 Then
                                                'Koordinaten extrahieren
                                                Dim mapCoord As New MapPoint(Replace(mapPunkt(1), ".", ","), Replace(mapPunkt(0), ".", ","))

                                                'Koordinaten zur linie hinzufügen
                                                Liniebuilder.AddPoint(New MapPoint(mapCoord.Y, mapCoord.X))

                                            End If
                                        End If
                                    Next

                                    Dim Polyline As Polyline = Liniebuilder.ToGeometry
                                    Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), radius)

                                    Dim Linie As New Graphic(Polyline, LineSymbol)
                                    Linie.Attributes.Add(DataTable_Kataster.Rows(Counter)(0), DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(4) & "|" & darstellungstyp & "|" & DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(5) & "|" & farbe & "|Kataster|" & DataTable_Kataster.Rows(Counter)(6) & "|" & DataTable_Kataster.Rows(Counter)(7) & "|" & DataTable_Kataster.Rows(Counter)(8) & "|" & DataTable_Kataster.Rows(Counter)(11) & "|" & DataTable_Kataster.Rows(Counter)(12) & "|100|" & lbl & "|" & DataTable_Kataster.Rows(Counter)(13) & "|" & DataTable_Kataster.Rows(Counter)(14) & "")
                                    Overlay.Graphics.Add(Linie)

                                    'Label
                                    If boolDrawTextsymbol Then
                                        Dim Text As New TextSymbol(DataTable_Kataster.Rows(Counter)(0), System.Drawing.Color.Black, 9, 0, 1)
                                        Text.BackgroundColor = System.Drawing.Color.White

                                        ' The line label is anchored at the extent of this path's
                                        ' builder.
                                        Dim textgraphic_Linie As New Graphic(Liniebuilder.Extent, Text)
                                        Overlay.Graphics.Add(textgraphic_Linie)
                                    End If
                                End If
                            End If

                        Next


                    Case 3
                        ' Rows without a GPSString go straight to the next row.
                        If Len(DataTable_Kataster.Rows(Counter)(3) & vbNullString) = 0 Then
                            Continue For
                        End If

                        Dim StringsPolygon = Split(Replace(Replace(DataTable_Kataster.Rows(Counter)(3), "(", "|"), ")", "|"), "|")

                        For PolygonCounter = 0 To StringsPolygon.Count - 1
                            If Len(Trim(StringsPolygon(PolygonCounter)) & vbNullString) <> 0 Then

                                Dim PolygonString = Split(Replace(Replace(StringsPolygon(PolygonCounter), "(", ""), ")", ""), " ")

                                If PolygonString.Length > 2 Then

                                    Dim Polygonbuilder As New PolygonBuilder(SpatialReferences.Wgs84)

                                    For KoordCounter = 0 To PolygonString.Count - 1
                                        Dim mapPunkt = Split(PolygonString(KoordCounter), ",")

                                        'wenn zwei Koordinaten vorhanden sind
                                        If mapPunkt.Count = 2 Then
                                            'Prüfung, ob Koordinaten gefüllt sind
                                            If Len(mapPunkt(1) & vbNullString) <> 0 And Len(mapPunkt(0) & vbNullString) <> 0 Then
                                                'Koordinaten extrahieren
                                                Dim mapCoord As New MapPoint(Replace(mapPunkt(1), ".", ","), Replace(mapPunkt(0), ".", ","))

                                                Polygonbuilder.AddPoint(New MapPoint(mapCoord.Y, mapCoord.X))
                                            End If
                                        End If
                                    Next

                                    Dim Polyline As Polygon = Polygonbuilder.ToGeometry
                                    Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), radius)
                                    Dim FillSymbol As SimpleFillSymbol = New SimpleFillSymbol(SimpleFillSymbolStyle.DiagonalCross, System.Drawing.ColorTranslator.FromHtml(farbe), LineSymbol)
                                    Dim Polygon As New Graphic(Polyline, FillSymbol)
                                    Polygon.Attributes.Add(DataTable_Kataster.Rows(Counter)(0), DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(4) & "|" & darstellungstyp & "|" & DataTable_Kataster.Rows(Counter)(0) & "|" & DataTable_Kataster.Rows(Counter)(5) & "|" & farbe & "|Kataster|" & DataTable_Kataster.Rows(Counter)(6) & "|" & DataTable_Kataster.Rows(Counter)(7) & "|" & DataTable_Kataster.Rows(Counter)(8) & "|" & DataTable_Kataster.Rows(Counter)(11) & "|" & DataTable_Kataster.Rows(Counter)(12) & "|100|" & lbl & "|" & DataTable_Kataster.Rows(Counter)(13) & "|" & DataTable_Kataster.Rows(Counter)(14) & "")

                                    Overlay.Graphics.Add(Polygon)

                                    If boolDrawTextsymbol Then

                                        Dim Text As New TextSymbol(DataTable_Kataster.Rows(Counter)(0), System.Drawing.Color.Black, 9, 0, 1)
                                        Text.BackgroundColor = System.Drawing.Color.White
                                        Text.OffsetY = radius / 2

                                        Dim textgraphic_Polygon As New Graphic(Polygonbuilder.Extent, Text)
                                        Overlay.Graphics.Add(textgraphic_Polygon)
                                    End If

                                End If
                            End If
                        Next

                End Select

                KatasterCounter += 1
            End If

        Next
    End Sub

    ''' <summary>
    ''' Draws telematik GPS points of the Einsätze in dic from DataTable_Telematik. Type 1 draws one
    ''' coloured circle per point. Type 2 collects the points of all matching Einsätze into a single
    ''' grey polyline, drawn after the loop. Point colour follows the EinsatzTyp stored in
    ''' DicTeleInfo for that TeleGPSID, and one label with the first dic key is placed at the first
    ''' point or line extent.
    ''' </summary>
    Private Sub LoadTelematik(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)
        Dim ZeitstempelGeometry As Esri.ArcGISRuntime.Geometry.Geometry = Nothing
        Dim darstellungstyp, radius As Byte, farbe As String = "", lbl As String = ""
        Dim GraphicLineBuilder As New PolylineBuilder(SpatialReferences.Wgs84) 'daten werden als Linie dargestellt

        'Schleife baut einzelne Punkte und Linien
        For TelematikCounter As Integer = 0 To DataTable_Telematik.Rows.Count - 1

            ' Column 0 of DataTable_Telematik is TeleEinsatzID and column 1 is TeleGPSID, so
            ' tmpTeleEinsatzID holds the Einsatz number and tmpTeleGPSID the GPS point ID. The dic
            ' lookup below is therefore per Einsatz and the DicTeleInfo lookup per GPS point,
            ' which matches how both dictionaries were keyed.
            Dim tmpTeleEinsatzID As Long = DataTable_Telematik.Rows(TelematikCounter)(0)
            Dim tmpTeleGPSID As Long = DataTable_Telematik.Rows(TelematikCounter)(1)
            ' tmpTeledatenInfo stays empty when the point is missing from DicTeleInfo; the empty
            ' string then receives its own default colour entry.
            Dim tmpTeledatenInfo As String = ""

            'Prüfung, ob die Telematikliste die TeleGPSID enthält
            If dic.ContainsKey(tmpTeleEinsatzID) = True Then

                Dim Feldwerte() As String = Split(dic.Item(tmpTeleEinsatzID), "|")
                ' Type, size and label come from the Einsatz's dic value. The colour at index 2 is
                ' not used, because colours come from DicTeleEinsatzTypColors.
                darstellungstyp = Feldwerte(0)
                radius = Feldwerte(1)
                lbl = Feldwerte(3)


                'Checken, ob Dokupunkt
                If DicTeleInfo.ContainsKey(tmpTeleGPSID) = True Then
                    ' Index 1 of the DicTeleInfo value is EinsatzTyp; index 12 is SensorWert.
                    tmpTeledatenInfo = Split(DicTeleInfo.Item(tmpTeleGPSID), "|")(1)
                    If tmpTeledatenInfo = "Dokumentation" Then
                        If Len(Split(DicTeleInfo.Item(tmpTeleGPSID), "|")(12) & vbNullString) > 0 Then
                            ' A documentation point with a sensor value is drawn three times
                            ' larger, so size 4 gives 12. The product must fit in a Byte, so only
                            ' sizes up to 85 can be tripled.
                            radius = radius * 3
                        Else
                            ' A documentation point without a sensor value takes the
                            ' 'Kontrollfahrt/Leerfahrt' colour. Because its name has changed, it
                            ' also gets no outline below.
                            tmpTeledatenInfo = "Kontrollfahrt/Leerfahrt"
                        End If
                    End If
                End If

                ' Unknown EinsatzTyp names get the grey #737373 brush, which is stored so later
                ' points of the same type reuse it.
                If Not DicTeleEinsatzTypColors.ContainsKey(tmpTeledatenInfo) Then
                    DicTeleEinsatzTypColors.Add(tmpTeledatenInfo, CType((New BrushConverter).ConvertFrom("#737373"), SolidColorBrush))
                End If
                Dim BrushPoint = DicTeleEinsatzTypColors.Item(tmpTeledatenInfo)
                ' Only the RGB channels are copied, so the brush's alpha is dropped and the marker
                ' is fully opaque.
                Dim drawcolor = System.Drawing.Color.FromArgb(CInt(BrushPoint.Color.R), CInt(BrushPoint.Color.G), CInt(BrushPoint.Color.B))

                Select Case darstellungstyp

                    '     intGPSTyp: 0 keine GPS-Information
                    '1: POINT
                    '2: LINESTRING
                    '3: POLYGON

                    Case 1

                        ' Column 3 becomes X and column 2 becomes Y, each divided by 6000000: a
                        ' stored 69000000 gives 11.5 and 288000000 gives 48. The division converts
                        ' the comma-replaced text under the current culture.
                        Dim mapCoord As New MapPoint(Replace(DataTable_Telematik.Rows(TelematikCounter)(3), ".", ",") / 6000000, Replace(DataTable_Telematik.Rows(TelematikCounter)(2), ".", ",") / 6000000, SpatialReferences.Wgs84)

                        Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, drawcolor, radius)

                        Dim Punkt As New Graphic(mapCoord, Symbol)

                        ' Attribute layout:
                        ' TeleGPSID|TeleEinsatzID|type|TipText|Beschreibung|#FF00FF00|Telematik|Zeitstempel|Kennzeichen|5|test|test|100|label.
                        ' The literal texts sit where the other loaders put their own fields.
                        Punkt.Attributes.Add(DataTable_Telematik.Rows(TelematikCounter)(1), DataTable_Telematik.Rows(TelematikCounter)(1) & "|" & DataTable_Telematik.Rows(TelematikCounter)(0) & "|" & darstellungstyp & "|TipText|Beschreibung|#FF00FF00|Telematik|" & DataTable_Telematik.Rows(TelematikCounter)(4).ToString & "|" & DataTable_Telematik.Rows(TelematikCounter)(5) & "|5|test|test|100|" & lbl & "")

                        If IsNothing(ZeitstempelGeometry) Then
                            ' The first point drawn anchors the Einsatz label.
                            ZeitstempelGeometry = mapCoord
                        End If

                        'Dokupunkte heraus heben 
                        If tmpTeledatenInfo = "Dokumentation" Then
                            ' Only points still named 'Dokumentation', that is, those with a
                            ' sensor value, get the grey outline. Both branches add the graphic.
                            Symbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("#727272"), 2)

                            Overlay.Graphics.Add(Punkt)
                        Else
                            Overlay.Graphics.Add(Punkt)
                        End If

                    Case 2
                        ' For lines, the division is done first, and the result is turned into
                        ' text with commas and converted back. The vertices have no spatial
                        ' reference of their own.
                        GraphicLineBuilder.AddPoint(New MapPoint(Replace(DataTable_Telematik.Rows(TelematikCounter)(3) / 6000000, ".", ","), Replace(DataTable_Telematik.Rows(TelematikCounter)(2) / 6000000, ".", ",")))

                        If IsNothing(ZeitstempelGeometry) Then
                            ' After the first vertex, the extent is an envelope of zero size at
                            ' that vertex.
                            ZeitstempelGeometry = GraphicLineBuilder.Extent
                        End If
                End Select

            End If

        Next

        'Linie zeichnen
        If GraphicLineBuilder.Parts.Count > 0 Then

            'darstellung erst nach Ende des ladens
            farbe = "Gray"
            ' The polyline is drawn once, after all rows, in gray and with the size of the last
            ' matching row. With several Einsätze in dic, all their points form one path in
            ' TeleGPSID order.
            Dim SysLine As Esri.ArcGISRuntime.Geometry.Polyline = GraphicLineBuilder.ToGeometry
            Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))

            'einsatzid
            Dim Linie As New Graphic(SysLine, LineSymbol)
            ' The line's attributes come from the first row of DataTable_Telematik, whichever
            ' Einsatz that row belongs to.
            Linie.Attributes.Add(DataTable_Telematik.Rows(0)(1), DataTable_Telematik.Rows(0)(1) & "|" & DataTable_Telematik.Rows(0)(0) & "|" & darstellungstyp & "|TipText|Beschreibung|#FF00FF00|Telematik|" & DataTable_Telematik.Rows(0)(4).ToString & "|" & DataTable_Telematik.Rows(0)(5) & "|5|test|test|100|" & lbl & "")

            If IsNothing(ZeitstempelGeometry) Then
                ZeitstempelGeometry = GraphicLineBuilder.Extent
            End If

            Overlay.Graphics.Add(Linie)
        End If

        'START-ZeitstempelPunkt erstellen
        If boolDrawTextsymbol Then
            ' The label text is the first dic key, so one Einsatz number labels the whole call.
            Dim Text As New TextSymbol(dic.Keys(0), System.Drawing.Color.Black, 9, 0, 1)
            Text.BackgroundColor = System.Drawing.Color.White
            Text.OffsetY = radius / 2

            Dim textgraphic_Polygon As New Graphic(ZeitstempelGeometry, Text)
            Overlay.Graphics.Add(textgraphic_Polygon)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as LoadTelematik on DataTable_Telematik, with two differences:
    ''' documentation points with a sensor value are doubled in size instead of tripled, and they
    ''' get no outline.
    ''' </summary>
    Private Sub LoadTracking(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)
        Dim ZeitstempelGeometry As Esri.ArcGISRuntime.Geometry.Geometry = Nothing
        Dim darstellungstyp, radius As Byte, farbe As String = "", lbl As String = ""
        Dim GraphicLineBuilder As New PolylineBuilder(SpatialReferences.Wgs84) 'daten werden als Linie dargestellt

        'Schleife baut einzelne Punkte und Linien
        For TelematikCounter As Integer = 0 To DataTable_Telematik.Rows.Count - 1

            Dim tmpTeleEinsatzID As Long = DataTable_Telematik.Rows(TelematikCounter)(0)
            Dim tmpTeleGPSID As Long = DataTable_Telematik.Rows(TelematikCounter)(1)
            Dim tmpTeledatenInfo As String = ""

            'Prüfung, ob die Telematikliste die TeleGPSID enthält
            If dic.ContainsKey(tmpTeleEinsatzID) = True Then

                Dim Feldwerte() As String = Split(dic.Item(tmpTeleEinsatzID), "|")
                darstellungstyp = Feldwerte(0)
                radius = Feldwerte(1)
                lbl = Feldwerte(3)

                tmpTeledatenInfo = Split(DicTeleInfo.Item(tmpTeleGPSID), "|")(1)

                'Checken, ob Dokupunkt
                If DicTeleInfo.ContainsKey(tmpTeleGPSID) = True Then
                    If tmpTeledatenInfo = "Dokumentation" Then
                        If Len(Split(DicTeleInfo.Item(tmpTeleGPSID), "|")(12) & vbNullString) > 0 Then
                            ' Doubling keeps sizes up to 127 within a Byte; size 4 becomes 8.
                            radius = radius * 2
                        Else
                            tmpTeledatenInfo = "Kontrollfahrt/Leerfahrt"
                        End If
                    End If
                End If

                If Not DicTeleEinsatzTypColors.ContainsKey(tmpTeledatenInfo) Then
                    DicTeleEinsatzTypColors.Add(tmpTeledatenInfo, CType((New BrushConverter).ConvertFrom("#737373"), SolidColorBrush))
                End If
                Dim BrushPoint = DicTeleEinsatzTypColors.Item(tmpTeledatenInfo)
                Dim drawcolor = System.Drawing.Color.FromArgb(CInt(BrushPoint.Color.R), CInt(BrushPoint.Color.G), CInt(BrushPoint.Color.B))

                Select Case darstellungstyp

                    '     intGPSTyp: 0 keine GPS-Information
                    '1: POINT
                    '2: LINESTRING
                    '3: POLYGON

                    Case 1

                        ' Same conversion as in LoadTelematik: column 3 divided by 6000000 becomes
                        ' X, and column 2 divided by 6000000 becomes Y.
                        Dim mapCoord As New MapPoint(Replace(DataTable_Telematik.Rows(TelematikCounter)(3), ".", ",") / 6000000, Replace(DataTable_Telematik.Rows(TelematikCounter)(2), ".", ",") / 6000000, SpatialReferences.Wgs84)

                        Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, drawcolor, radius)

                        Dim Punkt As New Graphic(mapCoord, Symbol)
                        Punkt.Attributes.Add(DataTable_Telematik.Rows(TelematikCounter)(1), DataTable_Telematik.Rows(TelematikCounter)(1) & "|" & DataTable_Telematik.Rows(TelematikCounter)(0) & "|" & darstellungstyp & "|TipText|Beschreibung|#FF00FF00|Telematik|" & DataTable_Telematik.Rows(TelematikCounter)(4).ToString & "|" & DataTable_Telematik.Rows(TelematikCounter)(5) & "|5|test|test|100|" & lbl & "")

                        If IsNothing(ZeitstempelGeometry) Then
                            ZeitstempelGeometry = mapCoord
                        End If

                        Overlay.Graphics.Add(Punkt)

                    Case 2
                        GraphicLineBuilder.AddPoint(New MapPoint(Replace(DataTable_Telematik.Rows(TelematikCounter)(3) / 6000000, ".", ","), Replace(DataTable_Telematik.Rows(TelematikCounter)(2) / 6000000, ".", ",")))

                        If IsNothing(ZeitstempelGeometry) Then
                            ZeitstempelGeometry = GraphicLineBuilder.Extent
                        End If

                End Select
            End If
        Next

        'Linie zeichnen
        If GraphicLineBuilder.Parts.Count > 0 Then

            'darstellung erst nach Ende des ladens
            farbe = "Gray"
            Dim SysLine As Esri.ArcGISRuntime.Geometry.Polyline = GraphicLineBuilder.ToGeometry
            Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))

            'einsatzid
            Dim Linie As New Graphic(SysLine, LineSymbol)
            Linie.Attributes.Add(DataTable_Telematik.Rows(0)(1), DataTable_Telematik.Rows(0)(1) & "|" & DataTable_Telematik.Rows(0)(0) & "|" & darstellungstyp & "|TipText|Beschreibung|#FF00FF00|Telematik|" & DataTable_Telematik.Rows(0)(4).ToString & "|" & DataTable_Telematik.Rows(0)(5) & "|5|test|test|100|" & lbl & "")

            If IsNothing(ZeitstempelGeometry) Then
                ZeitstempelGeometry = GraphicLineBuilder.Extent
            End If

            Overlay.Graphics.Add(Linie)
        End If

        boolDrawTextsymbol = False

        'START-ZeitstempelPunkt erstellen
        If boolDrawTextsymbol Then
            Dim Text As New TextSymbol(dic.Keys(0), System.Drawing.Color.Black, 9, 0, 1)
            Text.BackgroundColor = System.Drawing.Color.White
            Text.OffsetY = radius / 2

            Dim textgraphic_Polygon As New Graphic(ZeitstempelGeometry, Text)
            Overlay.Graphics.Add(textgraphic_Polygon)
        End If
    End Sub
    ''' <summary>
    ''' Draws Aufträge from DataTable_Aufträge whose AuftragsErinnID is a key of dic. Only type 1
    ''' produces a point; rows with other types are counted but draw nothing.
    ''' </summary>
    Private Sub LoadAufträge(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)
        'Anzahl der Records
        Dim AuftragCounter = 0

        For Counter = 0 To DataTable_Aufträge.Rows.Count - 1

            'Wenn übergebene Liste die Objekt ID enthält und die Stammdaten-Tabelle passende Auftrag ID's enthält
            If dic.ContainsKey(CLng(DataTable_Aufträge.Rows(Counter)(0))) = True Then

                'Auftrag ID liegt vor
                Dim Feldwerte() As String = Split(dic.Item(CLng(DataTable_Aufträge.Rows(Counter)(0))), "|")
                Dim darstellungstyp As Byte = Feldwerte(0)
                Dim radius As Byte = Feldwerte(1)
                Dim farbe As String = Feldwerte(2)
                Dim lbl As String = Feldwerte(3)

                If darstellungstyp = 1 Then
                    'Punktgeometrie
                    'Coordinate and features are not matching
                    'Create point with no spatial reference, then project it
                    'https://gis.stackexchange.com/questions/26508/arcgis-coordinates-and-features-are-not-matching
                    'http://www.esri.com/library/whitepapers/pdfs/shapefile.pdf
                    If Len(DataTable_Aufträge.Rows(Counter)(1) & vbNullString) > 0 And Len(DataTable_Aufträge.Rows(Counter)(2) & vbNullString) > 0 Then

                        'Koordinaten extrahieren
                        Dim mapCoord As MapPoint
                        ' InStr returns the 1-based position of a dot, or 0. A dot in Laengengrad
                        ' marks decimal degrees, which are used as they are; a plain number is
                        ' divided by 6000000, so 69000000 gives 11.5. Breitengrad follows the same
                        ' choice without being checked itself.
                        If InStr(DataTable_Aufträge.Rows(Counter)(2), ".") Then
                            ' Laengengrad (column 2) becomes X and Breitengrad (column 1) becomes
                            ' Y.
                            mapCoord = New MapPoint(Replace(CType(DataTable_Aufträge.Rows(Counter)(2), String), ".", ","), Replace(CType(DataTable_Aufträge.Rows(Counter)(1), String), ".", ","), SpatialReferences.Wgs84)
                        Else
                            mapCoord = New MapPoint(Replace(CType(DataTable_Aufträge.Rows(Counter)(2), String), ".", ",") / 6000000, Replace(CType(DataTable_Aufträge.Rows(Counter)(1), String), ".", ",") / 6000000, SpatialReferences.Wgs84)
                        End If

                        Dim Symbol As New SimpleMarkerSymbol(SimpleMarkerSymbolStyle.Circle, System.Drawing.ColorTranslator.FromHtml(farbe), CDbl(radius))
                        If boolDrawPointOutline = True Then
                            Symbol.Outline = New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("#727272"), 0.5)
                        End If
                        Dim Punkt As New Graphic(mapCoord, Symbol)
                        ' Attribute layout:
                        ' ID|Pers|type|MerkDatum|Auftrag|colour|Aufträge|Auftragsstatus|Kategorie|size|ErledigtAm|ErledigungsTermin|100|label.
                        Punkt.Attributes.Add(DataTable_Aufträge.Rows(Counter)(0), DataTable_Aufträge.Rows(Counter)(0) & "|" & DataTable_Aufträge.Rows(Counter)(3) & "|" & darstellungstyp & "|" & DataTable_Aufträge.Rows(Counter)(4) & "|" & DataTable_Aufträge.Rows(Counter)(5) & "|" & farbe & "|Aufträge|" & DataTable_Aufträge.Rows(Counter)(6) & "|" & DataTable_Aufträge.Rows(Counter)(9) & "|" & radius & "|" & DataTable_Aufträge.Rows(Counter)(7) & "|" & DataTable_Aufträge.Rows(Counter)(8) & "|100|" & lbl & "")

                        Overlay.Graphics.Add(Punkt)

                        'Label
                        If boolDrawTextsymbol Then
                            ' The label shows the Auftrag ID.
                            Dim Text As New TextSymbol(DataTable_Aufträge.Rows(Counter)(0), System.Drawing.Color.Black, 9, 0, 1)
                            Text.BackgroundColor = System.Drawing.Color.White
                            Text.OffsetY = radius / 2 + 1

                            Dim textgraphic_Point As New Graphic(mapCoord, Text)
                            Overlay.Graphics.Add(textgraphic_Point)
                        End If
                    End If
                End If

                AuftragCounter += 1
            End If

        Next
    End Sub


    ''' <summary>
    ''' Draws TelePOIs from DataTable_TelePOI whose TelePOIID is a key of dic; only type 2 (line) is
    ''' drawn, from geomString. Any exception ends the whole loop and is shown in a message box, so
    ''' POIs after the failing row are not drawn.
    ''' </summary>
    Private Sub LoadTelePOI(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)

        'Anzahl der Records
        Dim LoadedRecords As Integer = 0
        ' ChangeDate is declared outside the loop, so a row without GueltigAb reuses the previous
        ' row's date, or the default Date if no row has set one yet.
        Dim ChangeDate As Date
        Dim darstellungstyp, radius As Byte, lbl As String, farbe As String

        Try
            For Counter = 0 To DataTable_TelePOI.Rows.Count - 1

                'Wenn übergebene Liste die Objekt ID enthält und die Stammdaten-Tabelle passende Teleplan ObjectID's enthält
                If dic.ContainsKey(CLng(DataTable_TelePOI.Rows(Counter)(0))) = True Then
                    Dim Feldwerte() As String = Split(dic.Item(CLng(DataTable_TelePOI.Rows(Counter)(0))), "|")
                    darstellungstyp = Feldwerte(0)
                    radius = Feldwerte(1)
                    farbe = Feldwerte(2)
                    lbl = Feldwerte(3)

                    'Datum in kurzdarstellung konvertieren
                    If Len(DataTable_TelePOI.Rows(Counter)(4) & vbNullString) > 0 Then
                        ' Converting through ToShortDateString drops the time part of GueltigAb.
                        ChangeDate = CDate(CDate(DataTable_TelePOI.Rows(Counter)(4)).ToShortDateString)
                    End If

                    ' Unlike LoadKataster, only the exact value '0' is replaced here; an empty
                    ' colour is left as it is.
                    If farbe = "0" Then
                        farbe = "gray"
                    End If

                    If darstellungstyp = 2 Then
                        'Linie
                        Dim CounterPairOffset As Integer = 0
                        ' geomString loses its first four characters, and the rest is split on '|'
                        ' into alternating values that the loop joins pairwise into 'a,b ' tokens.
                        ' After the four characters, '11.5|48.1|11.6|48.2' becomes '11.5,48.1
                        ' 11.6,48.2 '.
                        Dim LineStrings = Right(DataTable_TelePOI.Rows(Counter)(1), Len(DataTable_TelePOI.Rows(Counter)(1)) - 4)
                        Dim LineChar() As String = Split(LineStrings, "|")
                        LineStrings = ""
                        For Counterline = 0 To LineChar.Count - 1
                            ' Counterline + CounterPairOffset equals twice Counterline, so each
                            ' pass takes the next pair. The loop stops once the next pair would
                            ' start at or past the last element, leaving a trailing odd value
                            ' unused: with five values, pairs 0–1 and 2–3 are taken and value 4 is
                            ' not.
                            LineStrings = LineStrings & LineChar(Counterline + CounterPairOffset) & "," & LineChar(Counterline + CounterPairOffset + 1) & " "
                            CounterPairOffset = CounterPairOffset + 1

                            If CounterPairOffset + Counterline + 1 >= LineChar.Count - 1 Then
                                Exit For
                            End If

                        Next
                        ' The joined text no longer contains '|', so this split yields one path,
                        ' and one polyline is built per POI row.
                        Dim Strings = Split(LineStrings, "|")
                        For counterpath As Integer = 0 To Strings.Length - 1

                            If Len(Trim(Strings(counterpath)) & vbNullString) <> 0 Then

                                Dim KoordinatenString = Split(Replace(Replace(Strings(counterpath), "(", ""), ")", ""), " ")

                                If KoordinatenString.Length >= 2 Then

                                    Dim Liniebuilder As New PolylineBuilder(SpatialReferences.Wgs84)
                                    For KoordCounter = 0 To KoordinatenString.Count - 1

                                        Dim mapPunkt = Split(KoordinatenString(KoordCounter), ",")

                                        'wenn zwei Koordinaten vorhanden sind
                                        If mapPunkt.Count = 2 Then
                                            'Prüfung, ob Koordinaten gefüllt sind
                                            If Len(mapPunkt(1) & vbNullString) <> 0 And Len(mapPunkt(0) & vbNullString) <> 0 Then
                                                'Koordinaten extrahieren
                                                Dim mapCoord As New MapPoint(Replace(mapPunkt(1), ".", ","), Replace(mapPunkt(0), ".", ","))

                                                'Koordinaten zur linie hinzufügen
                                                Liniebuilder.AddPoint(New MapPoint(mapCoord.Y, mapCoord.X))
                                            End If
                                        End If

                                    Next

                                    ' After the double swap, in each 'a,b' token a becomes X and b
                                    ' becomes Y, the same convention as in Thread_LoadPOIs.
                                    Dim Polyline As Polyline = Liniebuilder.ToGeometry
                                    Dim LineSymbol As New SimpleLineSymbol(SimpleLineSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml(farbe), radius)

                                    Dim Linie As New Graphic(Polyline, LineSymbol)
                                    ' Attribute layout:
                                    ' ID|ID|type|Klasse|ChangeDate|colour|TelePOI|NK-Abschnitt|Kunde|MarkerSize|Zwischen|RefNKAbschnID|opacity|label.
                                    ' Index 12 carries the stored opacity instead of the fixed
                                    ' '100' used by the other loaders.
                                    Linie.Attributes.Add(DataTable_TelePOI.Rows(Counter)(0), DataTable_TelePOI.Rows(Counter)(0) & "|" & DataTable_TelePOI.Rows(Counter)(0) & "|" & darstellungstyp & "|" & DataTable_TelePOI.Rows(Counter)(3) & "|" & ChangeDate & "|" & farbe & "|TelePOI|" & DataTable_TelePOI.Rows(Counter)(7) & "|" & DataTable_TelePOI.Rows(Counter)(8) & "|" & DataTable_TelePOI.Rows(Counter)(5) & "|" & DataTable_TelePOI.Rows(Counter)(2) & "|" & DataTable_TelePOI.Rows(Counter)(9) & "|" & DataTable_TelePOI.Rows(Counter)(6) & "|" & lbl & "")

                                    Overlay.Graphics.Add(Linie)
                                End If
                            End If
                        Next
                    End If
                    LoadedRecords += 1
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' For each TelePOI in dic, opens a separate connection, calls Telematik.UpdateGeography on it
    ''' and closes it again. It then draws POIGeographyArea (column 11) of the row already loaded in
    ''' DataTable_TelePOI as a solid SlateGray polygon without outline.
    ''' </summary>
    Private Sub LoadTelePOIGeographyType(ByVal dic As Dictionary(Of Long, String), ByVal Overlay As GraphicsOverlay)

        For Counter = 0 To DataTable_TelePOI.Rows.Count - 1

            If dic.ContainsKey(CLng(DataTable_TelePOI.Rows(Counter)(0))) = True Then

                'Verbindung zur SQL-Server-Datenbank herstellen
                Dim conn_sql_Map As SqlConnection = SQL.MakeNewSQLConnection(strServer, strDatabase, strUser, strPassword, 5, False, True)
                conn_sql_Map.Open()
                cyneren.base.Telematik.UpdateGeography(conn_sql_Map, True, 10, 0)
                conn_sql_Map.Close()

                ' Both columns are cast directly to SqlGeography, so the POI row must carry
                ' geography values in columns 10 and 11.
                Dim sqlPoint = CType(DataTable_TelePOI.Rows(Counter)(10), Microsoft.SqlServer.Types.SqlGeography)
                Dim sqlPoly = CType(DataTable_TelePOI.Rows(Counter)(11), Microsoft.SqlServer.Types.SqlGeography)

                Dim PolygonBuilder As New PolygonBuilder(SpatialReferences.Wgs84)

                If Not sqlPoly.IsNull Then

                    ' Write the path.
                    For i As Integer = 0 To sqlPoly.STNumPoints().Value - 1
                        Dim point = sqlPoly.STPointN(i + 1)
                        ' Longitude becomes X and latitude becomes Y, and every point of the
                        ' geography goes into one polygon builder.
                        Dim polypunkt As New MapPoint(point.Long, point.Lat)
                        'Achtung neue Punkt Instanz erstellen! Weil sonst weiden die Punkte doppelt hinzugefügt
                        PolygonBuilder.AddPoint(New MapPoint(polypunkt.X, polypunkt.Y))

                    Next

                    Dim geoPolygon As Polygon = PolygonBuilder.ToGeometry
                    ' FromHtml resolves the known colour name 'SlateGray'; passing Nothing as the
                    ' outline draws the fill without a border.
                    Dim Symbol As New SimpleFillSymbol(SimpleFillSymbolStyle.Solid, System.Drawing.ColorTranslator.FromHtml("SlateGray"), Nothing)
                    Dim Polygon As New Graphic(geoPolygon, Symbol)
                    ' Opacity is set on the whole overlay, so 0.6 applies to every area polygon in
                    ' it.
                    Overlay.Opacity = 0.6
                    Overlay.Graphics.Add(Polygon)
                End If
            End If

        Next


    End Sub


End Module
