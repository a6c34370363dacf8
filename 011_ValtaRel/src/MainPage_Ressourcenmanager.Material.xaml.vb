' Validates and prices material bookings and starts new ones for this resource page. The warehouse
' check counts stock entries for the selected material under the current client. The price lookup
' sends a pipe-separated string to a late-bound access object and writes the result into the
' unit-price box. The lookup also shares state across calls through boolOnlyInfo, lngBuchPK and
' boolElementFromList. A new booking first asks before discarding pending changes, then clears the
' grid and fields and opens the new-booking subpage.
Imports System.Data.SqlClient
Imports System.Windows.Media.Animation
Imports MahApps.Metro.Controls.Dialogs
Imports cyneren.base
Imports cyneren.base.SQL

Partial Public Class MainPage_Ressourcenmanager
    Inherits System.Windows.Controls.Page

    Private Async Sub CheckMaterialLager()
        ' Quotes in the material are doubled for the SQL literal. Only a count of zero warns and
        ' clears the selection; one or more passes silently.
        Dim lngLagerCount As Long
        ' The connection lives only for the count query and is disposed before any dialog is
        ' awaited.
        Using conLager As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, False, True, Nothing, -1)
            lngLagerCount = SQL.GetSingleIntFromSQL("SELECT COUNT(LagerMatID) FROM dbo.tblLagerMaterial WHERE Material= '" & Replace(CStr(cb_Ressource.Content.children(0).SelectedValue), "'", "''") & "' AND ClientID = " & lngActClientID & "", conLager, 0)
        End Using
        If lngLagerCount = 0 Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Es kann nur Material gebucht werden, dass auch einem Lager zugeordnet wurde!", "Ok", "", "", "", 0)
            cb_Ressource.Content.children(0).SelectedValue = Nothing
        End If
    End Sub
    Public Async Sub GetCynerenMatEpreis()
        ' With boolOnlyInfo set, the booking key passed to the lookup becomes -6666.
        If boolOnlyInfo Then
            lngBuchPK = -6666
        End If
        If timerSearchNow IsNot Nothing Then timerSearchNow.Stop()
        ' Without a selection, the price box is left unchanged.
        If boolError OrElse IsNothing(cb_Ressource.Content.children(0).SelectedItem) Then Exit Sub

        ' A selection taken from the list outside new mode is consumed once: the flag is reset and
        ' only the next change triggers a lookup.
        If boolElementFromList And boolFromNew = False Then
            boolElementFromList = False
            Exit Sub
        End If

        Dim ac As Object
        Dim strArbeit As String
        Dim Run As Object
        Dim boolNeedAlert As Boolean
        Dim dblEVKSpecial As Double
        Dim dblKMStandSpecial As Double

        '--Epreis vorlesen--
        ac = Mod_Ressourcenmanager_Funktionen.GetAccessObject

        If ac Is Nothing Then
            tb_EPreis.Content.children(0).Text = ""
            Exit Sub
        End If

        boolNeedAlert = False
        Dim exLookup As Exception = Nothing
        Try
            tb_EPreis.Content.children(0).Text = ""
            strArbeit = cb_Ressource.Content.children(0).Text.ToString & "|" & Convert.ToDouble(tb_Menge.Content.children(0).Text) & "|" & lngBuchPK & "|Freie_Lagerausgabe|" & dblEVKSpecial & "|" & Now.Date & "|" & False & ""
            strArbeit &= "|" & True & "|" & dblKMStandSpecial & "|" & False & "|" & boolOnlyInfo
            Run = ac.Run("interop_getMatEPreis_Neu", strArbeit)
            tb_EPreis.Content.children(0).Text = Run.ToString
        Catch ex As Exception
            exLookup = ex
        Finally
            ' Runs on every path, so each later call also replaces lngBuchPK with -6666.
            boolOnlyInfo = True
            ' An empty result counts as a missing price only when no exception occurred.
            If exLookup Is Nothing AndAlso tb_EPreis.Content.children(0).Text = "" Then
                boolNeedAlert = True
            End If
        End Try

        ' The exception is kept and shown here because Visual Basic does not allow Await inside
        ' Catch or Finally.
        If exLookup IsNot Nothing Then
            Await ShowMessageBox(CurrentWindow, "Fehler", exLookup.Message, "Ok", "", "", "", 0)
        End If

        If boolNeedAlert Then
            Await ShowMessageBox(CurrentWindow, "Hinweis", "Das Material kann nicht gebucht werden, da kein Preis angegeben wurde." & vbNewLine & "Tragen Sie den Preis bitte in den Materialstammdaten ein und versuchen es dann erneut.", "Ok", "", "", "", 0)
        End If
    End Sub
    Private Async Sub NewBuchung()
        If boolPendingChange Then
            ' Only Ok discards the pending changes; any other answer leaves the current record
            ' untouched.
            If Await ShowMessageBox(CurrentWindow, "Speichern", "Es gibt nicht gespeicherte Änderungen am aktuellen Datensatz." & vbNewLine & "Wenn sie fortfahren gehen diese Daten verloren.", "Ok", "Abbrechen", "", "", 0) Then
                boolPendingChange = False
            Else
                Exit Sub
            End If
        End If
        boolSpecialNewAuftrag = False

        DGFlexi.UnselectAll()
        ClearFields()

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Ressourcenmanager/SubPage_Ressourcenmanager_Neu.xaml", True)
    End Sub

End Class
