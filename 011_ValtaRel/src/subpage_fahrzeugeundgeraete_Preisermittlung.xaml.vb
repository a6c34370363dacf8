' Edit page for price data whose values are saved to tblMaterial under the ID field TBID. On
' initialization it sets up the price history control and loads the field settings (collecting
' required fields into lstPflichtfelder) while a short-lived SQL connection is open. Saving passes
' the active main page's state (current ID, new and copy flags, area and change list) to SaveData.
' A positive result resets that state, and in every case the lock screen is released afterwards,
' as Abort also does.
Imports System.Data.SqlClient
Imports System.Windows
Imports cyneren.base

Public Class SubPage_FahrzeugeUndGeraete_Preisermittlung
    ''' <summary>
    ''' Filled by SetAllFieldSettings_NEW with the fields this page requires.
    ''' </summary>
    Dim lstPflichtfelder As New List(Of Object)
    Dim strModulname As String = "Material"
    Dim strTablename As String = "tblMaterial"
    Dim strTableIDField As String = "TBID"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        UC_Preishistorie.SetPreishistorie(1, "InternEPreis")

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'FieldSetting holen 
            Mod_Fields.SetAllFieldSettings_NEW(Me, lstPflichtfelder, Me)

            'Combobox Einträge setzten
            SetComboboxen(SQLConn)
        End Using
    End Sub

    Public Sub SetComboboxen(SQLConn As SqlConnection)

    End Sub
#Region "Button Stuff"
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        ShowLoading_Page(True, brdLoading)

        Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            'Funktion aufrufen welche Speichert 
            Dim lngID As Long = SaveData(strTablename, strTableIDField, DicMainPages(lngActDBObjectID).MainPagePropertys.lngactid, DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew, DicMainPages(lngActDBObjectID).MainPagePropertys.boolCopy, DicMainPages(lngActDBObjectID).MainPagePropertys.lngAreaID, DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges, strActModul, lngActSourceID, lngActDBObjectID, False, True, SQLConn, True)
            ' Only a positive ID counts as success; otherwise the change list and new flag stay
            ' unchanged, so the same changes are still pending.
            If lngID > 0 Then
                'Changes List Leeren
                DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges.Clear()
                'New Remove
                DicMainPages(lngActDBObjectID).MainPagePropertys.boolnew = False
                'Save Button Aus 
                Mod_Fields.ShowPageSaveButton(False, DicMainPages(lngActDBObjectID), False, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
            End If

            If lngID > 0 Then
                Mod_Funktionen.ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            Else
                Mod_Funktionen.ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
            End If

        End Using
        ' Runs after the Using block has closed the connection and whether or not the save
        ' succeeded, so a failed save also leaves the lock screen.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)

        ShowLoading_Page(False, brdLoading)
    End Sub
#End Region
    ''' <summary>
    ''' Resets the fields of this page through SetFields_Reset.
    ''' </summary>
    Private Sub ResetFields()
        SetFields_Reset(Me)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString(), False)

    End Sub
End Class
