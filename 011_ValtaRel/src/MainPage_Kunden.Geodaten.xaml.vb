' Sets the Geography value of the selected customer rows by geocoding each row's street and
' postal-code/city fields through the map control. The user confirms first, and selections over
' 100 rows need a second confirmation. The loop geocodes one row at a time and awaits each result,
' while a mini loading indicator shows progress. Every successful hit is written to tblKunden over
' one shared SQL connection.
Imports ClosedXML
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports System.Drawing
Imports System.Windows.Interop
Imports System.Data.SqlClient
Imports cyneren.base.Functions
Imports cyneren.base

Partial Public Class MainPage_Kunden

    Public Async Sub SetGeoData()
        If Await ShowMessageBox(CurrentWindow,
                                "Geoinformationen setzen",
                                "Sollen die Geoinformationen bei den selektierten Datensätzen nun anhand den hinterlegten Adressdaten gesetzt werden?",
                                "Ja",
                                "Nein", "", "", 0) = True Then
            ' Geocoding is awaited row by row, so large selections are slow. Declining this prompt
            ' ends the method before the loading indicator appears.
            If Me.MainPagePropertys.DGFlexi.SelectedItems.Count > 100 Then
                'erstmal fragen
                If Await ShowMessageBox(Mod_Funktionen.CurrentWindow,
                                        "Hinweis",
                                        "Es wurden viele Datensätze ausgewählt. Das Setzen der Werte kann daher einige Zeit dauern." & vbNewLine & "Möchten Sie trotzdem fortfahren?",
                                        "Ja", "Nein", "", "", 0) = False Then
                    'Nein
                    Exit Sub
                End If
            End If

            Mod_Funktionen.SetLoadingMainWindowMini(True, "Geoinformationen werden verarbeitet...", 30, True)

            Dim intMax As Integer = Me.MainPagePropertys.DGFlexi.SelectedItems.Count
            Dim intStep As Integer = 0

            ' The connection is opened once and used for every row's update. The Using block
            ' disposes it after the loop.
            Dim sqlCon_ As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using sqlCon_
                For i = 0 To Me.MainPagePropertys.DGFlexi.SelectedItems.Count - 1

                    Dim lngTableID As Long = CLng(Me.MainPagePropertys.DGFlexi.SelectedItems(i).row(Me.MainPagePropertys.strTableIDField))

                    Dim strStreet As String = cyneren.base.Functions.Nz(Me.MainPagePropertys.DGFlexi.SelectedItems(i).row("Straße"), Nothing)
                    Dim strCity As String = cyneren.base.Functions.Nz(Me.MainPagePropertys.DGFlexi.SelectedItems(i).row("PLZ und Ort"), Nothing)

                    ' Len returns 0 for Nothing, so a row missing either address part is skipped
                    ' without a geocoding call.
                    If Len(strStreet) > 0 And Len(strCity) > 0 Then

                        ' The percentage is based on the row's position in the whole selection.
                        ' For example, row index 2 of 3 gives 3/3*100 = 100, and index 0 gives
                        ' CInt(33.33) = 33.
                        intStep = CInt((i + 1) / intMax * 100)

                        Dim point = Await Me.UC_Map.GeocodeAddressAsync((strStreet & ", " & strCity).Trim())
                        If IsNothing(point) = False Then
                            ' Progress text changes only when geocoding returns a point.
                            Mod_Funktionen.SetLoadingMainWindowMini(True, "wird verarbeitet... (" & intStep & "%)", 30, True)

                            'geotype erstellen
                            Dim strGeoType As String = Me.UC_Map.CreateGeoType(point)

                            'in datenbank speichern
                            Dim dctNew As New Dictionary(Of String, String)
                            dctNew.Add("Geography", strGeoType)

                            ' The update is keyed by the row's ID field and writes only the
                            ' Geography column.
                            SQL.UpdateTable("tblKunden", Me.MainPagePropertys.strTableIDField, lngTableID, "", dctNew, sqlCon_)
                        End If
                    End If
                Next
            End Using

            Mod_Funktionen.SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
        End If
    End Sub

End Class
