' Runs data-maintenance SQL at startup and lets the user deactivate or reactivate selected
' records. ExecStartUpProcedures runs its update, inserts, reassignment and stored procedures in a
' fixed order on one connection, then fills the year dropdowns. GetPlausiPreise shows or hides two
' indicator images for the record in MainPagePropertys.lngActID. DeleteFlexiRow and Restore write
' "True" or "False" into the first child of UC_Löschen and then call SaveWithoutLockScreen, which
' reports success through a return value above zero.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports cyneren.base
Imports ValtaRel.Global_Variables
Imports ValtaRel.Mod_Enumeratoren
Imports ValtaRel.Mod_Funktionen

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits Page
    Private Async Sub ExecStartUpProcedures()
        Try
            ' One connection serves every step and the dropdown fillers, and it is disposed only
            ' after both dropdowns are filled.
            Using cn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Each startup step has its own Catch, so one failing statement does not
                ' stop the later ones, except that the parking update is skipped when an insert
                ' fails. Only connection errors and the year dropdowns reach the
                ' outer MsgBox.
                Dim blnInsertFailed As Boolean = False
                ' Fills VerwKostenstID only where it is NULL or 0, matching on ClientID, Year and
                ' cost centre code and limited to Art 0 or 1, so rows that are already linked keep
                ' their ID.
                Try
                    SQL.ExecuteSQLString("UPDATE tblFahrzeugeundGeräte
                    SET tblFahrzeugeundGeräte.VerwKostenstID = tblVerwKostenstelle.VerwKostenstID
                    FROM dbo.tblFahrzeugeundGeräte INNER JOIN dbo.tblVerwKostenstelle ON tblVerwKostenstelle.ClientID = tblFahrzeugeundGeräte.ClientID AND tblVerwKostenstelle.Year = tblFahrzeugeundGeräte.Year AND tblVerwKostenstelle.VerwKostenstCode = tblFahrzeugeundGeräte.Kostenstelle
                    WHERE ISNULL(tblFahrzeugeundGeräte.VerwKostenstID,0)= 0 AND (tblVerwKostenstelle.Art = 0 or tblVerwKostenstelle.Art = 1)", cn, 0, Nothing)

                Catch ex As Exception

                End Try

                ' Copies each assignment row's Frontgerät into a new row with Geräte set, for the
                ' current calendar year only. The LEFT JOIN to Gebucht combined with
                ' "Gebucht.Geräte IS NULL" acts as an anti-join: a row with the same ClientID,
                ' ProbNr, Fahrzeug and device is not inserted again. For example, vehicle X with
                ' ProbNr 5 and Frontgerät Y adds (Y, 5, client, X) on the first run and nothing on
                ' later runs.
                Try
                    SQL.ExecuteSQLString("INSERT INTO dbo.tblWDFzZuordnung ( Geräte,ProbNr, ClientID, Fahrzeug)
		            SELECT tblWDFzZuordnung.Frontgerät, tblWDFzZuordnung.ProbNr, tblFahrzeugeundGeräte.ClientID, tblWDFzZuordnung.Fahrzeug
		            FROM dbo.tblWDFzZuordnung INNER JOIN dbo.tblFahrzeugeundGeräte ON tblFahrzeugeundGeräte.ClientID = tblWDFzZuordnung.ClientID 
			        AND tblWDFzZuordnung.Fahrzeug = tblFahrzeugeundGeräte.Kennzeichen LEFT JOIN (SELECT tblWDFzZuordnung.Geräte, tblWDFzZuordnung.ProbNr, tblFahrzeugeundGeräte.ClientID, tblWDFzZuordnung.Fahrzeug
				    FROM dbo.tblWDFzZuordnung
				    INNER JOIN dbo.tblFahrzeugeundGeräte ON tblFahrzeugeundGeräte.ClientID = tblWDFzZuordnung.ClientID AND tblWDFzZuordnung.Geräte = tblFahrzeugeundGeräte.Kennzeichen
				    WHERE tblWDFzZuordnung.ProbNr IS NOT NULL AND tblFahrzeugeundGeräte.Year = YEAR(GETDATE()) AND tblWDFzZuordnung.Geräte IS NOT NULL) AS Gebucht 
				    ON Gebucht.ClientID = tblWDFzZuordnung.ClientID AND Gebucht.ProbNr = tblWDFzZuordnung.ProbNr AND Gebucht.Geräte = tblWDFzZuordnung.Frontgerät AND tblWDFzZuordnung.Fahrzeug = Gebucht.Fahrzeug
		            WHERE tblWDFzZuordnung.ProbNr IS NOT NULL AND tblFahrzeugeundGeräte.Year =  YEAR(GETDATE()) AND tblWDFzZuordnung.Frontgerät IS NOT NULL AND Gebucht.Geräte IS Null", cn, 0, Nothing)
                Catch ex As Exception
                    blnInsertFailed = True

                End Try
                ' Same expansion for Aufbaugerät, with the same duplicate check. A failure here
                ' also sets blnInsertFailed.
                Try
                    SQL.ExecuteSQLString("INSERT INTO dbo.tblWDFzZuordnung ( Geräte,ProbNr, ClientID, Fahrzeug)
		            SELECT tblWDFzZuordnung.Aufbaugerät, tblWDFzZuordnung.ProbNr, tblFahrzeugeundGeräte.ClientID, tblWDFzZuordnung.Fahrzeug
		            FROM dbo.tblWDFzZuordnung
			        INNER JOIN dbo.tblFahrzeugeundGeräte ON tblFahrzeugeundGeräte.ClientID = tblWDFzZuordnung.ClientID 
			        AND tblWDFzZuordnung.Fahrzeug = tblFahrzeugeundGeräte.Kennzeichen
			        LEFT JOIN (SELECT tblWDFzZuordnung.Geräte, tblWDFzZuordnung.ProbNr, tblFahrzeugeundGeräte.ClientID, tblWDFzZuordnung.Fahrzeug
				    FROM dbo.tblWDFzZuordnung
				    INNER JOIN dbo.tblFahrzeugeundGeräte ON tblFahrzeugeundGeräte.ClientID = tblWDFzZuordnung.ClientID 
				    AND tblWDFzZuordnung.Geräte = tblFahrzeugeundGeräte.Kennzeichen
				    WHERE tblWDFzZuordnung.ProbNr IS NOT NULL AND tblFahrzeugeundGeräte.Year =  YEAR(GETDATE()) 
				    AND tblWDFzZuordnung.Geräte IS NOT NULL) AS Gebucht ON Gebucht.ClientID = tblWDFzZuordnung.ClientID AND Gebucht.ProbNr = tblWDFzZuordnung.ProbNr AND Gebucht.Geräte = tblWDFzZuordnung.Aufbaugerät AND tblWDFzZuordnung.Fahrzeug = Gebucht.Fahrzeug
                    WHERE tblWDFzZuordnung.ProbNr IS NOT NULL AND tblFahrzeugeundGeräte.Year =  YEAR(GETDATE()) AND tblWDFzZuordnung.Aufbaugerät IS NOT NULL AND Gebucht.Geräte IS NULL", cn, 0, Nothing)
                Catch ex As Exception
                    blnInsertFailed = True

                End Try

                ' The insert sources are rows with Geräte NULL joined to the vehicle table by
                ' their own ClientID. Moving them to 999999 only after both inserts succeeded
                ' keeps them in place for a later retry. "ClientID <> 999999" leaves rows that
                ' were already moved untouched.
                Try
                    If Not blnInsertFailed Then SQL.ExecuteSQLString("UPDATE dbo.tblWDFzZuordnung
		            SET tblWDFzZuordnung.ClientID = 999999
		            FROM dbo.tblWDFzZuordnung
		            WHERE tblWDFzZuordnung.Geräte IS NULL AND tblWDFzZuordnung.ClientID <> 999999", cn, 0, Nothing)
                Catch ex As Exception

                End Try

                ' Each procedure swallows its own error, so a failure in one does not stop the
                ' other or the dropdowns.
                Try
                    SQL.ExecuteSQLString("exec FahrzeugUndGeraete_aggregateKommentarAndSonstiges", cn, 0, Nothing)
                Catch ex As Exception

                End Try

                Try
                    SQL.ExecuteSQLString("exec FahrzeugUndGeraete_updatePrices", cn, 0, Nothing)
                Catch ex As Exception

                End Try

                ' These calls sit outside the inner Try blocks. An exception from the first one
                ' skips the second and is shown by the outer MsgBox.
                SetDDB_Year_Reparaturen(cn)
                SetDDB_Year_Tankungen(cn)

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads at most one row for the current ID. Each image becomes visible only when its column is
    ''' neither NULL nor empty. If no row is found, neither image's Visibility is changed.
    ''' </summary>
    Private Async Function GetPlausiPreise() As Task
        Dim strSQL As String = "SELECT TOP 1 PlausiInternPreis, PlausiExternPreis FROM vw_FahrzeugundGeräte WHERE FuGID=@FUGID"
        Using cn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd = New SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@FUGID", MainPagePropertys.lngActID)
                Using reader = Await cmd.ExecuteReaderAsync
                    If Await reader.ReadAsync Then
                        Dim PlausiPreis_Intern = If(reader.IsDBNull(0), "", reader.GetString(0))
                        Dim PlausiPreis_Extern = If(reader.IsDBNull(1), "", reader.GetString(1))
                        Img_PlausiIntern.Visibility = If(String.IsNullOrEmpty(PlausiPreis_Intern), Visibility.Collapsed, Visibility.Visible)
                        Img_PlausiExtern.Visibility = If(String.IsNullOrEmpty(PlausiPreis_Extern), Visibility.Collapsed, Visibility.Visible)
                    End If
                End Using
            End Using
        End Using

    End Function
    ''' <summary>
    ''' A declined confirmation exits before anything is written. Nothing here checks for an empty
    ''' selection, so the save runs even when no rows are selected.
    ''' </summary>
    Public Async Sub DeleteFlexiRow()
        If Await ShowMessageBox(CurrentWindow, "Deaktivieren", "Sollen die selektierten Datensätze wirklich deaktiviert werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        Dim lstDeleted As List(Of Long) = New List(Of Long)
        ' The selected IDs are gathered before the save so they can be removed from the Merkliste
        ' afterwards.
        For intcount As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            lstDeleted.Add(MainPagePropertys.DGFlexi.SelectedItems(intcount).row(MainPagePropertys.strTableIDField))
        Next
        UC_Löschen.Content.children(0).text = "True"
        Dim intret = Await SaveWithoutLockScreen()
        If intret > 0 Then
            ShowStatusInfo("Selektierte Datensätze wurden deaktiviert", "Green", 1, False)
        Else
            ShowStatusInfo("Selektierte Datensätze wurden nicht deaktiviert", "Red", 1, False)
        End If
        ' This runs only when the save succeeded. ReloadMerkliste is called once for each removed
        ' ID.
        If intret <= 0 Then Exit Sub
        For intcount As Integer = 0 To lstDeleted.Count - 1
            ' The Contains check limits the reload to IDs that were actually in the Merkliste.
            If MainPagePropertys.lstMerkliste.Contains(lstDeleted(intcount)) Then
                MainPagePropertys.lstMerkliste.Remove(lstDeleted(intcount))
                UC_Flexi.ReloadMerkliste()
            End If
        Next
    End Sub



    ''' <summary>
    ''' Unlike DeleteFlexiRow, this exits early when nothing is selected in the main grid.
    ''' </summary>
    Public Async Sub Restore()
        If UC_Flexi.GetDGMain().SelectedIndex = -1 Then Exit Sub
        If Await ShowMessageBox(CurrentWindow, "Aktivieren", "Sollen die selektierten Datensätze wirklich aktiviert werden?", "Ja", "Nein", "", "", 0) = False Then Exit Sub
        UC_Löschen.Content.children(0).text = "False"
        Dim intret = Await SaveWithoutLockScreen()
        If intret > 0 Then
            ShowStatusInfo("Selektierte Datensätze wurden aktiviert", "Green", 1, False)
        Else
            ShowStatusInfo("Selektierte Datensätze wurden nicht aktiviert", "Red", 1, False)
        End If
        ' The first row is reselected whether or not the save succeeded, but only if the grid
        ' still has items.
        Dim dgCurrent = UC_Flexi.GetDGMain()
        If dgCurrent.Items.Count > 0 Then dgCurrent.SelectedIndex = 0
    End Sub
End Class
