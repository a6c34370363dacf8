' Sums a vehicle's yearly costs from the database and handles two toolbar clicks of the vehicles
' page. The cost functions take client and year from lngActClientID and lngActYear; the fuel
' function takes its year as a parameter instead. Each one runs SUM queries on the open connection
' passed in, turns a NULL sum into "0" and converts the result to Double. None of them awaits
' anything, so each completes synchronously. Save-and-next saves the record, then either reports
' failure or clears the form for the next entry.
Imports ValtaRel.Fahrzeuge
Imports MahApps.Metro
Imports System.Data.SqlClient
Imports System.Windows
Imports Syncfusion
Imports Syncfusion.Data
Imports Syncfusion.UI.Xaml.Grid
Imports MahApps.Metro.Controls.Dialogs
Imports ValtaRel.Klassen
Imports ValtaRel.Mod_Funktionen
Imports ValtaRel.Mod_Standard

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Repair total for the plate in lngActYear: staff euros plus gross extra costs, e.g. 120 +
    ''' 30.5 = 150.5. Exceptions are passed on to the caller.
    ''' </summary>
    Private Async Function GetGesamtkosten(Kennzeichen As String, SQLConn As SqlConnection) As Task(Of Double)
        ' Quotes in the plate are doubled so it stays a single SQL literal. When no rows match,
        ' SUM yields NULL, which Nz maps to "0".
        Dim strPersonalkosten As String = cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL($"SELECT SUM(personaleuro) from vw_Fahrzeugreparaturen
            WHERE Kennzeichen='{Replace(Kennzeichen, "'", "''")}' AND " &
                        $"ClientID={lngActClientID} AND [Year]= {lngActYear}" & "", SQLConn, 0), "0")

        Dim strZusatzkosten As String = cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL($"select SUM(Brutto) from vw_FahrzeugreparaturenZusatz
            WHERE Kennzeichen='{Replace(Kennzeichen, "'", "''")}' and " &
            $"ClientID={lngActClientID} AND [Year]= {lngActYear}" & "", SQLConn, 0), "0")

        ' CDbl parses the strings with the current culture, so a non-numeric result throws here.
        Return CDbl(strPersonalkosten) + CDbl(strZusatzkosten)
    End Function
    Private Async Function GetGesamtkostenVorjahr(Kennzeichen As String, SQLConn As SqlConnection) As Task(Of Double)
        ' Any failure, from a query or a conversion, is swallowed and the function returns 0. A
        ' failed query therefore looks the same as a year without costs.
        Try
            Dim strPersonalkosten As String = cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL($"SELECT SUM(personaleuro) from vw_Fahrzeugreparaturen
            WHERE Kennzeichen='{Replace(Kennzeichen, "'", "''")}' AND " &
                            $"ClientID={lngActClientID} AND [Year]= {lngActYear - 1}" & "", SQLConn, 0), "0")

            ' Same queries as GetGesamtkosten with the year one lower. Here the extra costs sum
            ' the euro column rather than Brutto.
            Dim strZusatzkosten As String = cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL($"select SUM(euro) from vw_FahrzeugreparaturenZusatz
            WHERE Kennzeichen='{Replace(Kennzeichen, "'", "''")}' and " &
                $"ClientID={lngActClientID} AND [Year]= {lngActYear - 1}" & "", SQLConn, 0), "0")
            Return CDbl(strPersonalkosten) + CDbl(strZusatzkosten)
        Catch : End Try
        Return 0
    End Function
    Private Async Function GetGesamtkosten_Tankungen(Year As Long, Kennzeichen As String, SQLConn As SqlConnection) As Task(Of Double)
        Try

            ' Reads tblTanken directly for the year passed in, not lngActYear. Errors and NULL
            ' sums both end as 0.
            Return CDbl(cyneren.base.Functions.Nz(cyneren.base.SQL.GetSingleStringFromSQL($"SELECT Sum(tblTanken.Kosten) AS SummevonKosten
            FROM tblTanken
            WHERE (((tblTanken.Kennzeichen)='{Replace(Kennzeichen, "'", "''")}') AND ((tblTanken.ClientID)={lngActClientID}) AND ((tblTanken.Year)={Year}))", SQLConn, 0), "0"))
        Catch : End Try
        Return 0
    End Function

#Region "Seiteneinstellungen_Klick"
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Einstellungen", "Zu diesem Modul gibt es zurzeit keine Seiteneinstellungen!", "Ok", "", "", "", 0)
    End Sub

#End Region

#Region "btnSaveAndNext_Click"
    Private Async Sub btnSaveAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' The flag is set before saving and reset only when the save fails. After a successful
        ' save it stays True.
        MainPagePropertys.boolSaveAndNext = True
        Dim id = Await SaveWithoutLockScreen()
        ' An id of zero or less means nothing was stored. The generic red message appears only
        ' when strCheckBeforeSave is empty.
        If id <= 0 Then
            MainPagePropertys.boolSaveAndNext = False
            If Len(strCheckBeforeSave) = 0 Then
                ShowStatusInfo("Datensatz nicht gespeichert", "Red", 1, False)
            End If

            Exit Sub
        Else
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
            ' After a successful save the form is reset to a new record and the save buttons are
            ' updated, ready for the next entry.
            SetFields_ToNew(Me, False, Nothing, MTC, MainPagePropertys.DGFlexi)
            ShowPageSaveButton(True, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, UC_Flexi, 0L)
        End If
    End Sub
#End Region
End Class
