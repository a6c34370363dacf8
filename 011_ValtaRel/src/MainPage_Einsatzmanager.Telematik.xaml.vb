' Drives the telematics part of the mission-manager page: keyboard and button handlers, chart
' queries, a delayed search over the damage list, and loaders that read missions, damage points
' and GPS details from SQL Server into page-level collections. Several queries join
' tmptblFlexiFilterIDUser, so they only see missions that the flexi filter has stored for the
' current user and module. Each database method opens its own connection through
' MakeNewSQLConnection and disposes it before returning. JumpToTeleGPSID runs LoadEinsatz first
' while the load button is still shown, so the point lookup and selection happen after that load.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClosedXML.Excel
Imports cyneren.base
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

#Region "GBL Mod Funktionen"

    Private Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, Nothing)
        ' Only the second tab (index 1) rebuilds the damage list. Other tabs just get their header
        ' colours updated.
        If TabControl_More.SelectedIndex = 1 Then SetSchaeden()
    End Sub

    Private Sub btn_LoadEinsatz_Click(sender As Object, e As RoutedEventArgs)
        LoadEinsatz()
    End Sub

    ''' <summary>
    ''' The border and its button are always shown or hidden together.
    ''' </summary>
    Private Sub SetLoadEinsatzButton(Show As Boolean)
        If Show Then
            brd_LoadEinsatz.Visibility = Visibility.Visible
            brd_LoadEinsatzButton.Visibility = Visibility.Visible
        Else
            brd_LoadEinsatz.Visibility = Visibility.Collapsed
            brd_LoadEinsatzButton.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, lngActDBObjectID)
    End Sub

    Private Sub MI_Straße_Click(sender As Object, e As RoutedEventArgs)
        Dim UC As New UC_ElementAssigned_Functions
        ' Counts GPS points per road label from the top 30 labels down. The label joins Klasse and
        ' Zwischen with a space, e.g. "B1" and "A" give "B1 A" and "B1" alone gives "B1". When
        ' both are blank the label is 'NZ'. The HAVING clause keeps only rows for the current DB
        ' object and user.
        Dim SQLCommandText As String = "SELECT TOP (30) COUNT(*) AS Anzahl, CASE WHEN ISNULL(RTRIM(Klasse), '') = '' AND ISNULL(RTRIM(Zwischen), '') = '' THEN 'NZ' ELSE ISNULL(RTRIM(Klasse), '') + CASE WHEN ISNULL(RTRIM(Klasse), '') <> '' AND ISNULL(RTRIM(Zwischen), '') <> '' THEN ' ' ELSE '' END + ISNULL(RTRIM(Zwischen), '') END AS Ort
        FROM tblTeleGPS INNER JOIN tmptblFlexiFilterIDUser ON tblTeleGPS.TeleEinsatzID = tmptblFlexiFilterIDUser.FlexiFilterPK LEFT OUTER JOIN tblTelePOI ON tblTeleGPS.StrassenID = tblTelePOI.TelePOIID LEFT OUTER JOIN vw_TeleAbschnitt ON tblTelePOI.TelePOIID = vw_TeleAbschnitt.Schnitt
        GROUP BY CASE WHEN ISNULL(RTRIM(Klasse), '') = '' AND ISNULL(RTRIM(Zwischen), '') = '' THEN 'NZ' ELSE ISNULL(RTRIM(Klasse), '') + CASE WHEN ISNULL(RTRIM(Klasse), '') <> '' AND ISNULL(RTRIM(Zwischen), '') <> '' THEN ' ' ELSE '' END + ISNULL(RTRIM(Zwischen), '') END, tmptblFlexiFilterIDUser.FlexiFilterModulID, tmptblFlexiFilterIDUser.UserID
        HAVING (tmptblFlexiFilterIDUser.FlexiFilterModulID = " & lngActDBObjectID & ") AND (tmptblFlexiFilterIDUser.UserID = " & lngActUserID & ")
        ORDER BY Anzahl DESC"
        ' The chart build is queued on the dispatcher rather than run inside the click handler.
        Dispatcher.InvokeAsync(Sub()
                                   UC.BuildAnalyse(SQLCommandText, "Ort", "Anzahl", "nach Straßen", SP_Analyse, TeBloAnalyseTitle, 30)
                               End Sub)
    End Sub

    Private Sub MI_Einsatzart_Click(sender As Object, e As RoutedEventArgs)
        Dim UC As New UC_ElementAssigned_Functions
        ' Counts mission types only for the mission in MainPagePropertys.lngActID, not for the
        ' whole filter set. The last BuildAnalyse argument is 0 here, whereas the street chart
        ' passes 30, matching its TOP (30).
        Dim SQLCommandText As String = "SELECT vw_TeleEinsatzArtenMengen.EinsatzTyp, Count(vw_TeleEinsatzArtenMengen.EinsatzTyp) AS AnzahlvonEinsatzTyp
        FROM vw_TeleEinsatzArtenMengen
        WHERE (((vw_TeleEinsatzArtenMengen.TeleEinsatzID)=" & MainPagePropertys.lngActID & "))
        GROUP BY vw_TeleEinsatzArtenMengen.EinsatzTyp
        ORDER BY Count(vw_TeleEinsatzArtenMengen.EinsatzTyp) DESC"
        Dispatcher.InvokeAsync(Sub()
                                   UC.BuildAnalyse(SQLCommandText, "EinsatzTyp", "AnzahlvonEinsatzTyp", "nach Einsatzart", SP_Analyse, TeBloAnalyseTitle, 0)
                               End Sub)
    End Sub

    Public Sub JumpToTeleGPSID(AuftragsErinnID As Object)
        ' The pending mission load runs before the GPS id is looked up and selected.
        If brd_LoadEinsatzButton.Visibility = Visibility.Visible Then LoadEinsatz()

        Dim lngTeleGPSID As Long

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            lngTeleGPSID = Telematik.GetTeleGPSIDFromAuftrag(MainPagePropertys.lngActID, AuftragsErinnID, SQLConn)
        End Using

        ' A result of zero or less leaves the current selection unchanged.
        If lngTeleGPSID > 0 Then SetPOISelection(lngTeleGPSID, False)
    End Sub

    Public Sub fctChangeTeleBemerkung(Bemerkung As String)

        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Only updates an existing remark row for the current mission. If none exists, zero
            ' rows change and nothing is inserted.
            strSQL = "UPDATE tblTeleEinsatzBemerkungen
            SET TeleEinsatzBemerkungen = @Bemerkung, TeleEinsatzID = " & MainPagePropertys.lngActID & "
            WHERE TeleEinsatzID =  " & MainPagePropertys.lngActID & ""

            Using SQLCmd As New SqlCommand(strSQL, SQLConn)
                ' A Nothing remark is stored as an empty string, not as NULL.
                SQLCmd.Parameters.AddWithValue("@Bemerkung", If(Bemerkung, ""))

                SQLCmd.ExecuteNonQuery()

            End Using

        End Using
        ' Refreshes the page so the changed remark is shown.
        btnRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only object 161 is checked. The default of 0 and every other id return True without a query.
    ''' For 161 the result is True when at least one selected mission has damage points in the flexi
    ''' source table.
    ''' </summary>
    Public Function DataExists(Optional DBObjectID As Long = 0) As Boolean
        Select Case DBObjectID
            Case 161
                Dim dtSource = CreateDTFromSP(GetFlexiTableSource(lngActSourceID, False))
                Dim boolDataExists As Boolean = False
                For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
                    Dim TeleEinsatzID As Long = MainPagePropertys.DGFlexi.SelectedItems(i).row("TeleEinsatzID")
                    ' Selected missions that have no row in the source table are skipped and stay
                    ' in the filter.
                    Dim drow = dtSource.Select("TeleEinsatzID = " & TeleEinsatzID & "").FirstOrDefault
                    If Not IsNothing(drow) Then
                        If CLng(drow("Anz_Schadpunkte")) > 0 Then
                            boolDataExists = True
                        Else
                            ' Missions without damage points are removed from the user's filter
                            ' table for the current object, not for the DBObjectID argument.
                            ' Example: with two selected missions counting 3 and 0 points, the
                            ' result is True and the second mission is removed.
                            DeleteFromFlexiFilterIDUser(TeleEinsatzID, lngActDBObjectID)
                        End If
                    End If
                Next
                Return boolDataExists
            Case Else
                Return True
        End Select
    End Function

    Private Sub UC_Flexi_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then LoadEinsatz()
    End Sub

    Private Sub UC_Map_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' Ctrl+Left and Ctrl+Right step the map marker back or forward by one.
        If e.Key = Key.Left AndAlso (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then MarkNextMarker(-1)
        If e.Key = Key.Right AndAlso (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then MarkNextMarker(1)
    End Sub

    ''' <summary>
    ''' Acts as a debounce. Each keystroke stops the previous timer and starts a new one, so a
    ''' search runs one second after the last change. Clearing the box uses a zero interval and
    ''' filters again at once.
    ''' </summary>
    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {
                 .Tag = sender,
                 .Interval = New TimeSpan(0, 0, 0)
             }
        Else
            TimerSearchFlexiFields = New System.Windows.Threading.DispatcherTimer() With {
                 .Tag = sender,
                 .Interval = New TimeSpan(0, 0, 1)
             }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping the timer makes each one fire only a single search.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    ''' <summary>
    ''' A case-insensitive substring match against the Tag of each entry's Border. Empty text makes
    ''' InStr return 1, so every entry is shown. Every child of SP_Schaeden must be a
    ''' UC_ElementAssigned whose content is a Border.
    ''' </summary>
    Private Sub Search()
        If Not IsNothing(TxtSearch) Then
            For Each PP As UC_ElementAssigned In SP_Schaeden.Children
                If InStr(CType(PP.Content, Border).Tag.ToString.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    PP.Visibility = Visibility.Visible
                Else
                    PP.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

#Region "Telematik"

    ''' <summary>
    ''' Only runs for Stramot. It rebuilds DicSchadenInfos from scratch, grouping damage records per
    ''' mission. Records from the year before lngActYear onward are included, e.g. lngActYear N
    ''' loads years N-1 and N.
    ''' </summary>
    Public Sub FillSchadenInfo()
        If boolStramot Then
            DicSchadenInfos.Clear()
            Dim SQLCommandText As String = "select TeleEinsatzID, TeleGPSID, BisTeleGPSID, AuftragsErinnID, AuftrStatus,TeleBemerkung, VonSchadenZeit,BisSchadenZeit,SchadpunktFehlerhaft, Gruppe0, Gruppe1, Gruppe2, Gruppe3, Gruppe4, Gruppe5 
        FROM vw_TeleSchaeden
        WHERE [year]>=@Year
        ORDER BY TeleGPSID"
            Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using SQLCmd As New SqlCommand(SQLCommandText, SQLConn)
                    SQLCmd.Parameters.AddWithValue("@Year", lngActYear - 1)
                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                        While SQLReader.Read
                            Dim lngTeleEinsatzID As Long = CLng(SQLReader("TeleEinsatzID"))
                            Dim SchadenInfo As SchadenInfo = New SchadenInfo With {
                            .TeleEinsatzID = lngTeleEinsatzID,
                            .TeleGPSID = SQLReader("TeleGPSID"),
                            .BisTeleGPSID = SQLReader("BisTeleGPSID"),
                            .AuftragsErinnID = If(IsDBNull(SQLReader("AuftragsErinnID")), 0, SQLReader("AuftragsErinnID")),
                            .AuftrStatus = If(IsDBNull(SQLReader("AuftrStatus")), "", SQLReader("AuftrStatus").ToString),
                            .TeleBemerkung = If(IsDBNull(SQLReader("TeleBemerkung")), "", SQLReader("TeleBemerkung").ToString),
                            .VonSchadenZeit = SQLReader("VonSchadenZeit"),
                            .Fehlerhaft = SQLReader("SchadpunktFehlerhaft"),
                            .BisSchadenZeit = SQLReader("BisSchadenZeit"),
                            .Gruppen = {If(IsDBNull(SQLReader("Gruppe0")), "", SQLReader("Gruppe0").ToString), If(IsDBNull(SQLReader("Gruppe1")), "", SQLReader("Gruppe1").ToString), If(IsDBNull(SQLReader("Gruppe2")), "", SQLReader("Gruppe2").ToString), If(IsDBNull(SQLReader("Gruppe3")), "", SQLReader("Gruppe3").ToString), If(IsDBNull(SQLReader("Gruppe4")), "", SQLReader("Gruppe4").ToString), If(IsDBNull(SQLReader("Gruppe5")), "", SQLReader("Gruppe5").ToString)}
                            }
                            ' Creates the list on the first record of a mission.
                            If Not DicSchadenInfos.ContainsKey(lngTeleEinsatzID) Then DicSchadenInfos(lngTeleEinsatzID) = New List(Of SchadenInfo)
                            DicSchadenInfos(lngTeleEinsatzID).Add(SchadenInfo)
                        End While
                    End Using
                End Using
            End Using
        End If
    End Sub

    Public Sub LoadTeleInfo(ByVal SQLConn As SqlConnection, ByVal lngActUserID As Integer, ByVal strActModul As String, ByVal DicTeleInfo_Neu As Dictionary(Of Long, List(Of String)))

        ' The sensor subquery walks four parent levels up the catalogue from the stored value. It
        ' builds a five-part path of short names separated by '|', with the topmost ancestor
        ' first.
        Dim strSQL As String =
            "SELECT DISTINCT g.TeleGPSID, g.Zeitstempel, t.EinsatzTyp, g.Hoehe, g.Geschwindigkeit, g.KM, g.Station, a.Klasse, a.Zwischen, a.[NK-Abschnitt], p.POIName, s.Beschreibung, s.Einheit, s.Wert AS SensorWert, s.Gerätegruppe, g.TeleEinsatzID
    FROM tblTeleGPS AS g LEFT JOIN ( SELECT gg.TeleGPSID, 'Stramot' AS Beschreibung, '' AS Einheit, '' AS Gerätegruppe, Kat4.Kurzname + '|' + Kat3.Kurzname + '|' + Kat2.Kurzname + '|' + Kat1.Kurzname + '|' + k.Kurzname AS Wert
        FROM tblTeleSensorWert sw
        INNER JOIN tblTeleGPSGeraet gg ON sw.TeleGPSGeraetID = gg.TeleGPSGeraetID
        INNER JOIN tblTeleKatalog k ON sw.SensorWert = k.TeleKatalogID
        INNER JOIN tblTeleKatalog AS Kat1 ON k.TeleKatalogParentID = Kat1.TeleKatalogID
        INNER JOIN tblTeleKatalog AS Kat2 ON Kat1.TeleKatalogParentID = Kat2.TeleKatalogID
        INNER JOIN tblTeleKatalog AS Kat3 ON Kat2.TeleKatalogParentID = Kat3.TeleKatalogID
        INNER JOIN tblTeleKatalog AS Kat4 ON Kat3.TeleKatalogParentID = Kat4.TeleKatalogID
        INNER JOIN tblTeleGPS g1 ON gg.TeleGPSID = g1.TeleGPSID
        WHERE sw.TeleSensorID = 158
          AND k.TeleKatalogGruppeID = 4
    ) AS s ON s.TeleGPSID = g.TeleGPSID
    LEFT JOIN vw_TeleAbschnitt AS a ON g.StrassenID = a.Schnitt
    INNER JOIN tblTeleEinsatzTypStatic AS t ON g.TeleEinsatzTypID = t.TeleEinsatzTyp
    INNER JOIN tmptblFlexiFilterIDUser AS f ON g.TeleEinsatzID = f.FlexiFilterPK
    LEFT JOIN tblTelePOI AS p ON g.POIID = p.TelePOIID
WHERE
    f.UserID = @UserID
    AND f.FlexiFilterModul = @Modul;"

        Using SQLCmd As New SqlCommand(strSQL, SQLConn)
            SQLCmd.CommandType = System.Data.CommandType.Text
            SQLCmd.Parameters.Add("@UserID", System.Data.SqlDbType.Int).Value = lngActUserID
            SQLCmd.Parameters.Add("@Modul", System.Data.SqlDbType.NVarChar, 50).Value = strActModul
            ' SequentialAccess requires the columns to be read in ascending order. The loop below
            ' reads column 0 first, then 1 to FieldCount-1, each once.
            Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader(CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess)
                ' An empty result leaves the caller's dictionary untouched.
                If Not SQLReader.HasRows Then Exit Sub
                Dim FieldCount As Integer = SQLReader.FieldCount

                While SQLReader.Read
                    If SQLReader.IsDBNull(0) Then Continue While
                    Dim TeleGPSID As Integer = SQLReader.GetInt32(0)
                    ' The dictionary is filled by the caller and keeps its existing entries. When
                    ' DISTINCT still returns several rows for one GPS id (for example several
                    ' sensor values), only the first row read is kept.
                    If DicTeleInfo_Neu.ContainsKey(TeleGPSID) Then Continue While
                    Dim lst As New List(Of String)(FieldCount)
                    ' Each list mirrors the column order of the SELECT, with the GPS id at index
                    ' 0.
                    lst.Add(TeleGPSID.ToString(CultureInfo.InvariantCulture))
                    For i As Integer = 1 To (FieldCount - 1)
                        If SQLReader.IsDBNull(i) Then
                            lst.Add("")
                        Else
                            Dim val As Object = SQLReader.GetValue(i)
                            Dim s = TryCast(val, IFormattable)
                            ' Numbers and dates are formatted with the invariant culture, so 12.5
                            ' is stored as "12.5" whatever the UI culture is.
                            Dim txt As String = If(s IsNot Nothing, s.ToString(Nothing, CultureInfo.InvariantCulture), val.ToString())
                            lst.Add(txt)
                        End If
                    Next
                    DicTeleInfo_Neu.Add(TeleGPSID, lst)
                End While
            End Using
        End Using
    End Sub

    Private Sub btnSchadenmanager_Click(sender As Object, e As RoutedEventArgs)
        Dim Cls As New ClsDynamicFunctions
        ' Closes any open page for function 169 before opening it again for the current mission.
        Cls.ClosePage("", 169)
        MakeFunction(169, MainPagePropertys.lngActID)
    End Sub

    ''' <summary>
    ''' Collects missions of the current year whose recorded GPS ranges (VonTeleGPSID to
    ''' BisTeleGPSID) contain a point belonging to another mission. Example: a range 100–200 that
    ''' contains GPS point 150 of a different mission puts that mission in the list.
    ''' </summary>
    Private Sub GetAllBrokenEinsatzIDs()
        ' A new list replaces the old one, so ids from an earlier call do not remain.
        lstBrokenEinsatzIDs = New List(Of Long)
        Dim cmdtext As String = "

	SET NOCOUNT ON;

	DECLARE @yearInternal INT = " & lngActYear & ";
	

	SELECT DISTINCT
		teleEinZeit.TeleEinsatzID
	FROM 
		tblTeleEinsatzZeit teleEinZeit
	INNER JOIN
		dbo.tblTeleEinsatz teleEin
	ON
		teleEin.TeleEinsatzID = teleEinZeit.TeleEinsatzID
		AND (
			teleEIn.Year = @yearInternal
			OR @yearInternal IS NULL
		)
	WHERE
		EXISTS(
			SELECT
				1
			FROM
				dbo.tblTeleGPS teleGPS
			WHERE
				teleGPS.TeleGPSID BETWEEN teleEinZeit.VonTeleGPSID AND teleEinZeit.BisTeleGPSID
				AND teleGPS.TeleEinsatzID != teleEinZeit.TeleEinsatzID
		);"
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCmd As SqlCommand = New SqlCommand(cmdtext, SQLConn)
                Using SQLDataReader As SqlDataReader = SQLCmd.ExecuteReader()
                    While SQLDataReader.Read()
                        ' DISTINCT in the query means each mission id is added once.
                        lstBrokenEinsatzIDs.Add(SQLDataReader("TeleEinsatzID"))
                    End While
                End Using
            End Using
        End Using
    End Sub

#End Region

End Class
