' Runs when a resource is picked: it clears and re-enables the quantity, unit and unit-price
' cells, then fills unit and price according to strType. For "M" (material) the unit comes from
' the material table and unit and price are locked; "A" items take unit and price from the
' selected item's own text; for "F" (vehicles) the unit is fixed to "Std" and the price is read
' per client and intYear. It then clears boolPendingChange.
Imports System.Data.SqlClient
Imports cyneren.base
Imports Syncfusion.UI.Xaml.Grid.Cells

Partial Public Class MainPage_Ressourcenmanager
    Inherits System.Windows.Controls.Page

#Region "Dieses Mal nur als Plütze in der DGV Zelle"

    Private Async Sub Ressource_SelectionChanged()
        ' Each cell hosts its editor as Content.children(0); resetting first keeps values from the
        ' previous selection from surviving an early exit.
        tb_Menge.Content.children(0).Text = ""
        tb_EPreis.Content.children(0).Text = ""
        tb_Einheit.Content.children(0).Text = ""
        tb_Einheit.IsEnabled = True
        tb_Menge.IsEnabled = True
        tb_EPreis.IsEnabled = True
        strInfoText = ""

        ' With nothing selected the cells stay empty and enabled, and boolPendingChange keeps its
        ' value because this exit skips the last step.
        If IsNothing(cb_Ressource.Content.children(0).SelectedItem) Then Exit Sub

        ' One connection serves the lookups for "M" and "F"; "A" needs no query.
        Using objSQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            Select Case strType
                Case "M"
                    Call CheckMaterialLager()
                    tb_Einheit.IsEnabled = False
                    tb_EPreis.IsEnabled = False
                    ' Doubling single quotes keeps the selected name inside the SQL string
                    ' literal.
                    strSQL = "SELECT Einheit FROM dbo.tblMaterial WHERE ClientID = " & lngActClientID & " AND Material = '" & Replace(Convert.ToString(cb_Ressource.Content.children(0).SelectedValue), "'", "''") & "'"
                    tb_Einheit.Content.children(0).Text = SQL.GetSingleStringFromSQL(strSQL, objSQLConnection)
                    If tb_Einheit.Content.children(0).Text = "" Or tb_Menge.Content.children(0).Text = "0" Then
                        ' This exit also skips clearing boolPendingChange.
                        Await ShowMessageBox(CurrentWindow, "Hinweis", "Das Material kann nicht gebucht werden, da keine Einheit angegeben wurde." & vbCrLf & "Tragen Sie die Einheit bitte in den Materialstammdaten ein und versuchen es dann erneut.")
                        Exit Sub
                    End If
                Case "A"
                    Dim strZwischenZelleValue As String
                    ' The item's first column is expected to hold "name (unit | price €)", the price as CONCAT writes
                    ' it: "X (Std | 12.5000 €)" gives unit "Std" and price "12,5000" in the user's number format (German).
                    strZwischenZelleValue = cb_Ressource.Content.children(0).SelectedItem(0).ToString.Split("(")(1)
                    tb_Einheit.Content.children(0).Text = Trim(strZwischenZelleValue.Split("|")(0))
                    tb_EPreis.Content.children(0).Text = Replace(Trim(Replace(strZwischenZelleValue.Split("|")(1), "€)", "")), ".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                Case "F"
                    tb_Einheit.IsEnabled = False
                    tb_EPreis.IsEnabled = False
                    tb_Einheit.Content.children(0).Text = "Std"
                    If strIntExt = "intern" Then
                        strSQL = "SELECT Preis FROM dbo.tblFahrzeugeundGeräte WHERE Kennzeichen = '" & Replace(Convert.ToString(cb_Ressource.Content.children(0).SelectedValue), "'", "''") & "' AND ClientID = " & lngActClientID & " AND Year = " & intYear & ""
                    Else
                        strSQL = "SELECT Preis FROM dbo.tblFahrzeugeundGeräte WHERE Kennzeichen = '" & Replace(Convert.ToString(cb_Ressource.Content.children(0).SelectedValue), "'", "''") & "' AND ClientID = " & lngActClientID & " AND Year = " & intYear & ""
                    End If
                    tb_EPreis.Content.children(0).Text = SQL.GetSingleStringFromSQL(strSQL, objSQLConnection)
                    ' OrElse keeps CDec from seeing an empty string; a price such as "0,00" is
                    ' treated as missing too. Unlike "M" there is no exit here, so the flag is
                    ' still cleared.
                    If tb_EPreis.Content.children(0).Text = "" OrElse CDec(tb_EPreis.Content.children(0).Text) = 0 Then
                        Await ShowMessageBox(CurrentWindow, "Hinweis", "Das Fahrzeug kann nicht gebucht werden, da kein Preis angegeben wurde." & vbCrLf & "Tragen Sie den Preis bitte in den Fahrzeugstammdaten nach und versuchen es dann erneut.")
                    End If
            End Select
        End Using

        boolPendingChange = False

    End Sub

#End Region

End Class
