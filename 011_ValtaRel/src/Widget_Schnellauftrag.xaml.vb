' Provides a quick-entry box for a task text. The add button is enabled only while the box holds
' text. After a yes/no confirmation, the text is inserted as a row of tblAuftragsErinnerung with
' today's date, the current user and the client, then the box is cleared and the portal's widgets
' are refreshed.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlTypes

Public Class Widget_Schnellauftrag

    Private lngWidgetID As Long = 21

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' The text box is reached as the first child of the content, so this cast depends on that
        ' layout.
        AddHandler CType(tb_Auftragstext.Content.children(0), System.Windows.Controls.TextBox).TextChanged, AddressOf SomethingChanged
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        DeleteWidget(lngWidgetID)
    End Sub


    Private Sub SomethingChanged(sender As Object, e As TextChangedEventArgs)
        ' Appending an empty string makes a Nothing text count as length 0.
        If Len(CType(sender, System.Windows.Controls.TextBox).Text & "") > 0 Then
            AddQuickAuftrag.IsEnabled = True
        Else
            AddQuickAuftrag.IsEnabled = False
        End If
    End Sub

    Private Async Sub AddQuickAuftrag_Click(sender As Object, e As RoutedEventArgs)
        Dim ErstelleDateienResult = Await ShowMessageBox(CurrentWindow, "Auftrag anlegen", "Möchten Sie den Auftrag jetzt anlegen?", "Ja", "Nein", "", "", 0)
        If ErstelleDateienResult = True Then
            Dim AddData As New Dictionary(Of String, String)
            ' Text and date values are wrapped in single quotes, while the numeric values below
            ' are passed bare.
            AddData.Add("MerkDatum", "'" & Now.Date & "'")
            AddData.Add("Name", "'" & lngActUserID & "'")
            ' Doubling single quotes keeps the text inside its SQL literal, e.g. O'Neil becomes
            ' 'O''Neil'.
            AddData.Add("Auftrag", "'" & Replace(CStr(tb_Auftragstext.Content.children(0).text), "'", "''") & "'")
            AddData.Add("ClientID", lngActClientID)
            AddData.Add("Status", 6)
            AddData.Add("AuftrUnterscheid", 1)
            AddData.Add("ErledigungsTermin", "'" & Now.Date & "'")
            cyneren.base.SQL.InsertInto("tblAuftragsErinnerung", AddData, cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1))
            ' Clearing the text fires TextChanged, which disables the add button again.
            tb_Auftragstext.Content.children(0).text = ""
            Page_Portal_Global.SetWidgets()
        End If
    End Sub

End Class
