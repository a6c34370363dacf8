' These are the grid and toolbar handlers of the cadastre page. Selecting a grid row copies its
' generation and ObjectID into page state, reloads the fields and geodata, unlocks editing and
' schedules the data timer. A lookup in the order-reminder tables enables or disables the
' create-order menu item. The New and Save handlers first check tblFieldValue for this cadastre's
' object types or control types, and only call New_Data or Save_Data when at least one exists.
' Otherwise they show a message, switch to the first tab and flash the matching panel.
Imports System.Data.SqlClient

Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports cyneren.base
Imports ValtaRel.clsConst
Imports ValtaRel.clsThememanager


Partial Public Class MainPage_Kataster
    Inherits Page

    ''' <summary>
    ''' boolAllowChanges is True only while this handler runs and is set back to False at its end.
    ''' </summary>
    Private Async Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        MainPagePropertys.boolAllowChanges = True

        ' When boolDontAllowSelectionChange is set, nothing is loaded, but DicIsActual is still
        ' cleared and the border sketch is still hidden.
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' CLng throws if the column holds DBNull or a non-numeric value.
                lngActGeneration = CLng(MainPagePropertys.DGFlexi.SelectedItem("Akt_Generation"))
                lngActID = CLng(MainPagePropertys.DGFlexi.SelectedItem("ObjectID"))

                LoadKatasterFields(0)

                ' Initial Geodaten
                InitialTimerShowGeodatenWithFlexi()
                ' After a new selection, the highest generation is taken to be the row's active
                ' generation.
                lngMaxGeneration = lngActGeneration

                LockKataster(False)

                SetPagePrecedureTimer(TimerSetData)
            End If
        End If

        ' This runs on every selection change, including an empty or blocked one.
        DicIsActual.Clear()

        UC_Map.ShowBorderSketch(False)

        'Reset changes flag
        MainPagePropertys.boolAllowChanges = False
    End Sub

    ''' <summary>
    ''' Looks up the order reminder for the selected object, the client and the current generation.
    ''' The key has the form "short name|ObjectID|generation", so short name K, object 42 and
    ''' generation 3 give "K|42|3".
    ''' </summary>
    Private Async Sub CheckKatasterAufträge()
        If MainPagePropertys.DGFlexi.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        ' If the generation is still 0 it is read from the grid, and any failure is swallowed,
        ' which leaves it at 0.
        If lngActGeneration = 0 Then
            'hier getanswert Akt_Generation holen 
            Try
                lngActGeneration = CLng(MainPagePropertys.DGFlexi.SelectedItem("Akt_Generation"))
            Catch ex As Exception

            End Try

        End If

        Dim lngObjectID As Long = CLng(MainPagePropertys.DGFlexi.SelectedItem("ObjectID"))
        ' TOP (1) with ORDER BY ObjectKontrollID DESC picks the reminder linked to the newest
        ' control row.
        Dim strSQL As String = "SELECT TOP (1) tblAuftragserinnerung.AuftragsErinnID, tblAuftragserinnerung.KatObjGen
        FROM tblObjectKontrolle INNER JOIN tblAuftragserinnerung ON tblObjectKontrolle.AuftragsErinnID = tblAuftragserinnerung.AuftragsErinnID
        WHERE (tblObjectKontrolle.ObjectID = @ObjectID) AND (tblAuftragserinnerung.ClientID = @ClientID) AND (tblAuftragserinnerung.KatObjGen=@KatObjGen)
        GROUP BY tblAuftragserinnerung.AuftragsErinnID, tblObjectKontrolle.ObjectKontrollID, tblAuftragserinnerung.KatObjGen
        ORDER BY tblObjectKontrolle.ObjectKontrollID DESC"

        Dim lngAuftragsid As Long
        Using thisConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As SqlCommand = New SqlCommand(strSQL, thisConnection)
                SQLCommand.Parameters.AddWithValue("@ObjectID", lngObjectID)
                SQLCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                SQLCommand.Parameters.AddWithValue("@KatObjGen", strActKatasterShortName & "|" & lngObjectID & "|" & lngActGeneration)
                Using reader As SqlDataReader = Await SQLCommand.ExecuteReaderAsync()
                    ' At most one row comes back, and if none does, lngAuftragsid stays 0.
                    Do While reader.Read
                        lngAuftragsid = CLng(reader.GetValue(0))
                    Loop
                End Using
            End Using
        End Using


        MI_CreateAuftrag.Header = "Auftrag erstellen"
        ' Any reminder found disables the menu item and dims it to half opacity.
        If lngAuftragsid > 0 Then
            MI_CreateAuftrag.IsEnabled = False
            MI_CreateAuftrag.Opacity = 0.5
        Else
            MI_CreateAuftrag.IsEnabled = True
            MI_CreateAuftrag.Opacity = 1
        End If
    End Sub

    Private Async Sub BtnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the cadastre settings subpage through SwitchLockScreen.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Kataster/SubPage_Kataster_Settings.xaml", True)
    End Sub

    Private Async Sub BtnNew_Click(sender As Object, e As RoutedEventArgs)
        ' Object types are stored under the group "<short name>|ObjectArt" for the current client.
        Dim strSQL As String = "SELECT FieldIdentity, FieldValue
        FROM tblFieldValue
        WHERE [Group]=@Group AND ClientID=@ClientID
        GROUP BY FieldIdentity, FieldValue
        ORDER BY FieldValue"

        Using thisConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As SqlCommand = New SqlCommand(strSQL, thisConnection)
                SQLCommand.Parameters.AddWithValue("@Group", strActKatasterShortName & "|ObjectArt")
                SQLCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                Using reader As SqlDataReader = SQLCommand.ExecuteReader()
                    If reader.HasRows = False Then
                        ' The tab switch and the flashing of SP_Objektart happen only when the
                        ' dialog returns True.
                        If Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Der Speichervorgang kann nicht abgeschlossen werden, da in diesem Kataster (" & strActKatasterShortName & ") noch keine Objektarten angelegt wurden." & vbCrLf & "Objektarten können über das Stift-Symbol angelegt oder bearbeitet werden.", "Ok", "", "", "", 0) Then
                            MTC.SelectedIndex = 0
                            SetBlinkObject(clsThememanager.Color_Default_Red, SP_Objektart, 1)
                        End If
                    Else
                        ' A multi-selection is cleared before a new record is created.
                        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
                            MainPagePropertys.DGFlexi.SelectedIndex = -1
                        End If
                        New_Data(sender, Nothing)
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Async Sub BtnAbort_Click(sender As Object, e As RoutedEventArgs)
        ' On confirmation, pending changes in DicCheckChanges are dropped, the grid column is
        ' refreshed and the save button is hidden. Declining leaves everything unchanged.
        If Await ShowMessageBox(CurrentWindow, "Abbrechen", "Möchten Sie wirklich abbrechen?", "Ja", "Nein", "", "", 0) Then
            DicCheckChanges.Clear()
            RefreshSingleFlexiColumn()
            ShowSaveButton(False)
        End If
    End Sub

    Private Async Sub BtnSaveOhneFeststellung_Click(sender As Object, e As RoutedEventArgs)
        ' 'Ersterfassung' is excluded, so a cadastre whose only control type is Ersterfassung
        ' counts as having none.
        Dim strSQL As String = "SELECT FieldValueID, FieldValue
        FROM tblFieldValue
        WHERE [Group]=@Group AND ClientID=@ClientID AND FieldValue<>'Ersterfassung'
        GROUP BY FieldValueID, FieldValue
        ORDER BY FieldValue"

        Using thisConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLCommand As SqlCommand = New SqlCommand(strSQL, thisConnection)
                ' Unlike the object-type group in BtnNew_Click, this group name carries the
                ' "Kataster_" prefix.
                SQLCommand.Parameters.AddWithValue("@Group", "Kataster_" & strActKatasterShortName & "|Kontrollart")
                SQLCommand.Parameters.AddWithValue("@ClientID", lngActClientID)
                Using reader As SqlDataReader = SQLCommand.ExecuteReader()
                    If reader.HasRows = False Then
                        If Await ShowMessageBox(CurrentWindow, "Speichern nicht möglich", "Der Speichervorgang kann nicht abgeschlossen werden, da in diesem Kataster (" & strActKatasterShortName & ") noch keine Kontrollarten angelegt wurden." & vbCrLf & "Kontrollarten können über das Stift-Symbol angelegt oder bearbeitet werden.", "Ok", "", "", "", 0) Then
                            MTC.SelectedIndex = 0
                            SetBlinkObject(clsThememanager.Color_Default_Red, UC_KontrollartTitle, 1)
                        End If
                    Else
                        ' Save_Data is reached only when at least one control type other than
                        ' Ersterfassung exists.
                        Save_Data(sender, Nothing)
                    End If
                End Using
            End Using
        End Using
    End Sub

End Class
