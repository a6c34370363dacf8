' Loads the booking picked in the free stock issue grid into the page's edit fields. It first asks
' before discarding unsaved edits, then reads the row by its ID from tmptblFreieLagerausgabe and
' refreshes its media. It sets the year and type context, fills the fields and locks them for
' settled records or restricted categories. Page-level state (rowValues, intYear, strType,
' boolPendingChange, boolBlocked, strInfoText) links this handler to CheckType, SetType,
' FillFields and BlockUnblockFields, so rowValues and intYear are set before those calls.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports cyneren.base
Imports System.Windows.Threading
Imports System.IO.Compression
Imports OsmSharp.Streams.Filters
Imports System.Data.OleDb
Imports System.Windows.Markup
Imports System.Data.SqlTypes
Imports ClosedXML
Imports MahApps.Metro.Controls.Dialogs

Partial Public Class MainPage_Ressourcenmanager
    Inherits System.Windows.Controls.Page



#Region "Grid Events"
#Region "Page Mode"
    Private Async Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Skips selection changes raised while the grid is being reloaded, so they do not load a
        ' record.
        If boolReloading = True Then Exit Sub
        ' Acts only when exactly one row is selected; an empty or multiple selection leaves the
        ' form as it is.
        If Me.DGFlexi.SelectedItems.Count = 1 Then
            'Abfangen ob Daten bearbeitet wurden und gespeichert werden müssen.
            If boolPendingChange = True Then
                Dim strMsg As String = "Es gibt nicht gespeicherte Änderungen am aktuellen Datensatz." & vbNewLine _
                & "Wenn sie fortfahren gehen diese Daten verloren."
                Dim RetMsg = Await Mod_Funktionen.ShowMessageBox(Mod_Funktionen.CurrentWindow, "Speichern",
                                                                 strMsg, "Ok", "Abbrechen", "", "", 0)
                ' Cancelling the dialog exits here and keeps the pending edits in the form.
                If RetMsg = False Then Exit Sub
                boolPendingChange = False
            Else
            End If
            ' Pumps the message loop four times so the dialog closing and UI updates are processed
            ' before the record loads.
            For i = 0 To 3
                System.Windows.Forms.Application.DoEvents()
            Next
            'Hier alle benötigten Daten aus dem aktuellen Datensatz holen.
            'Damit die Vergleiche nicht immer 2 mal statt finden, werden die Daten in Variablen gespeichert.
            'Alle Flags:
            boolFromNew = False
            boolElementFromList = True
            boolMaterialBlock = False
            'Datensatz aus Datenbank holen:

            Dim strSQL As String = "SELECT FreieLagerID, DatDate, RealDate, Ressource, EPreis, Einheit, Menge, "
            strSQL &= " Herausgeber, Empfänger, AuftragsNR, SollZurück, geplRückgabeDatum, geplRückgabe, RückgabeAm,"
            strSQL &= " Kostenträger, Kostenstelle, actYear, datTimestamp, blockedFlag, strMonthName"
            ' CLng lets only a numeric ID into the SQL text; a non-numeric value throws before any
            ' query runs.
            strSQL &= " FROM tmptblFreieLagerausgabe WHERE FreieLagerID = " & CLng(Me.DGFlexi.SelectedItem("freieLagerID"))

            ' Only row 0 of the result is used, so the ID is expected to match exactly one record.
            rowValues = SQL.GetValuesFromSQL(strSQL, SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer,
                                                                                    Mod_Funktionen.strActDatabase,
                                                                                    Mod_Funktionen.strActSQLUser,
                                                                                    Mod_Funktionen.strActSQLPassword, 5, False, True, Nothing, -1), 0)

            'Bilder laden:
            If Me.DGFlexi.SelectedItems.Count > 0 Then
                ' Column 0 is FreieLagerID, following the SELECT order.
                strFreieLagerID = rowValues(0).itemArray(0)
                Me.UC_Media.SearchMedia(Me.MainPagePropertys.lngAreaID, strFreieLagerID, Nothing, TabControl_More, False, True, True)
                'sofern MediaControl angezeigt wird, dieses aktuaslisieren.
                If Me.TabControl_More.SelectedIndex = 2 Then
                    ' If the media tab (index 2) is open, switching to tab 1 and back makes it
                    ' show the new record's media.
                    Me.TabControl_More.SelectedIndex -= 1
                    System.Windows.Forms.Application.DoEvents()
                    Me.TabControl_More.SelectedIndex += 1
                End If
            End If

            'Jahres kontext ermitteln.
            intYear = rowValues(0).itemArray(16)
            ' CheckType and SetType run after intYear is taken from column 16 (actYear).
            CheckType()
            SetType()

            Me.cb_Ressource.Content.children(0).ItemsSource = dtRessource.DefaultView
            'Felder ausfüllen:
            FillFields()

            'Prüfen ob der Datensatz gesperrt (abgerechnet) ist:

            If "frei" = rowValues(0).itemArray(18) Then
                ' Column 18 is blockedFlag; only the exact text "frei" leaves the record editable,
                ' and any other value locks it.
                boolBlocked = False
            Else
                boolBlocked = True
            End If

            'Ggf. deaktivieren:
            If boolBlocked = True Then
                ' False disables the fields, True enables them.
                BlockUnblockFields(False)
                strInfoText = "Abgerechnete Datensätze können nicht verändert werden."
            Else
                BlockUnblockFields(True)
            End If

            'Einschränkungen bei Material:

            If strType = "M" Then
                boolMaterialBlock = True
                Me.tb_Menge.IsEnabled = False
                Me.tb_EPreis.IsEnabled = False
                Me.tb_Einheit.IsEnabled = False
                Me.cb_Ressource.IsEnabled = False
                ' A message that is already set, such as the settled-record notice, is kept
                ' instead of the material notice.
                If strInfoText = "" Then
                    strInfoText = "Buchungen aus der Kategorie Material können nachträglich nicht verändert werden." & vbNewLine &
                    "Im Zweifelsfall sollte der Eintrag gelöscht/neu angelegt werden. "
                End If
            End If

            'Einschränkung bei Fremddienstleistungen:

            If strType = "F" Then
                Me.tb_Einheit.IsEnabled = False
                Me.tb_EPreis.IsEnabled = False
            End If

            ' Cleared last so the newly loaded record starts with no pending changes and hidden
            ' save and abort buttons.
            boolPendingChange = False
            Me.btnSave.Visibility = Visibility.Collapsed
            Me.btnAbort.Visibility = Visibility.Collapsed

        Else
        End If
    End Sub
#End Region
#End Region
End Class
