' Derives hourly internal and external prices for a vehicle or device from the price entry fields,
' and opens the price recalculation and price change subpages after a permission check.
' CheckPreisermittlung reads the numeric inputs, validates them, writes both prices back as
' two-decimal text and then calls SetPreisermittlung. The two Open methods each open a connection,
' check the current user's rights, and only then switch to their subpage.
Imports System.Data.SqlClient
Imports ValtaRel.Mod_Funktionen
Imports Syncfusion.Data
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.Windows.Controls.RichTextBoxAdv
Imports System.Data.OleDb
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page


    Private Async Sub CheckPreisermittlung()

        ' Each input is taken from the text of the first child of its host control, with 0 as the
        ' fallback; the percentage is not part of the later zero check, so 0 makes the external
        ' price equal the internal one.
        Dim dblVerkehfaktor As Double = cyneren.base.Functions.Nz(UC_txtProzente.Content.children(0).text, 0)
        Dim dblAnschaffungspreis As Double = cyneren.base.Functions.Nz(UC_Anschaffungspreis.Content.children(0).text, 0)
        Dim dblNutzungsdauer As Double = cyneren.base.Functions.Nz(UC_NutzungsdauerJahre.Content.children(0).text, 0)
        Dim dblBetriebsstd As Double = cyneren.base.Functions.Nz(UC_BetriebsstdJahr.Content.children(0).text, 0)
        Dim dblBetsrwarkosten As Double = cyneren.base.Functions.Nz(UC_BetriebsstoffeStd.Content.children(0).text, 0)
        Dim dblReparaturKosten As Double = cyneren.base.Functions.Nz(UC_ReparaturJahr.Content.children(0).text, 0)

        Dim dblRestwert As Double = GetRestwert(UC_Kennzeichen.Content.children(0).text)
        Dim dblInternerpreis As Double
        Dim dblExternerpreis As Double

        ' Runs before any division by Nutzungsdauer or Betriebsstd, and returns before any price
        ' field is written.
        If (dblAnschaffungspreis = 0) Or (dblNutzungsdauer = 0) Or (dblBetriebsstd = 0) Or (dblBetsrwarkosten = 0) Or (dblReparaturKosten = 0) Then
            Await ShowMessageBox(CurrentWindow, "Preisermittlung nicht möglich", "Es wurden nicht alle Felder für die Preisermittlung gefüllt!", "Ok", "", "", "", 0)
            Return
        End If

        ' With no Restwert, the purchase price share is left out and only the repair cost is
        ' divided by hours, e.g. 20 + 1000 / 500 = 22.00.
        If dblRestwert = 0 Then
            dblInternerpreis = Math.Round(dblBetsrwarkosten + dblReparaturKosten / dblBetriebsstd, 2, MidpointRounding.AwayFromZero)
        Else
            ' Example: 50000 / 10 / 500 = 10, plus 20, plus 1000 / 500 = 2, gives 32.00.
            dblInternerpreis = Math.Round(dblAnschaffungspreis / dblNutzungsdauer / dblBetriebsstd + dblBetsrwarkosten + (dblReparaturKosten) / dblBetriebsstd, 2, MidpointRounding.AwayFromZero)
        End If
        ' The percentage is added on top of the internal price, e.g. 32 / 100 * 15 + 32 = 36.80.
        dblExternerpreis = Math.Round((dblInternerpreis / 100) * dblVerkehfaktor + dblInternerpreis, 2, MidpointRounding.AwayFromZero)

        UC_Preis.Content.children(0).text = dblInternerpreis.ToString("F2")
        UC_Extern.Content.children(0).text = dblExternerpreis.ToString("F2")

        SetPreisermittlung()

    End Sub


    Async Sub OpenRecalcPreise()

        ' The connection is used only for the permission check; Exit Sub inside Using still
        ' disposes it.
        Using SQLConn1 As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword,, True)

            If cyneren.base.Functions.CheckBenutzerberechtigung(lngActUserID, cyneren.base.Functions.GetDinobObjectID(140, SQLConn1), SQLConn1) = False Then
                Await ShowMessageBox(CurrentWindow, "Zugriff nicht möglich", "Dieses Modul ist für Sie entweder nicht freigegeben oder Sie verfügen nicht über ausreichende Benutzerberechtigungen.")
                Exit Sub
            End If

            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_FahrzeugeUndGeraete_PreiseNachrechnen.xaml")

        End Using

    End Sub

    Async Sub OpenChangePreise()

        ' Same permission check as OpenRecalcPreise, leading to the price change subpage.
        Using SQLConn1 As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword,, True)

            If cyneren.base.Functions.CheckBenutzerberechtigung(lngActUserID, cyneren.base.Functions.GetDinobObjectID(140, SQLConn1), SQLConn1) = False Then
                Await ShowMessageBox(CurrentWindow, "Zugriff nicht möglich", "Dieses Modul ist für Sie entweder nicht freigegeben oder Sie verfügen nicht über ausreichende Benutzerberechtigungen.")
                Exit Sub
            End If

            SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_FahrzeugeUndGeraete_PreiseAendern.xaml")

        End Using

    End Sub

End Class
