' Page that links a personnel number to one route-allowance entry and a kilometre value. On
' initialisation it takes the personnel number from the shared open-argument variable and fills
' the route combo box from tblWegegeld for the current client. Saving validates the page, inserts
' one row into tblWegegeldPersonal and closes the window. The caller sees an empty list after a
' save and Nothing after an abort.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports cyneren.base

Public Class SubPage_Personaldaten_Wegegeld

    Property ReturnedValue As List(Of String)
    Dim strPersNr As String

    Private Sub Page_Initialized(sender As Object, e As EventArgs)


        ' Zum Lesen der öffnenden Klasse 

        strPersNr = strActOpenArgs
        ' Cleared right after reading so a page opened later does not pick up this personnel
        ' number.
        strActOpenArgs = ""

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SetComboboxen(SQLConn)

        End Using


    End Sub
    Sub SetComboboxen(SQLConn As SqlClient.SqlConnection)


        Dim debugSQL As String
        debugSQL =
    "SELECT WegegeldID, Strecke, PrivDienstKFZ,Vergütung
        from tblWegegeld where ClientID=" & lngActClientID & ""
        ' The combo box shows Strecke and yields WegegeldID as its selected value.
        SetValues.SetComboSource(CType(UC_Wegegeld.Content.children(0), ComboBox), debugSQL, "Strecke|Text", "Strecke", "WegegeldID", SQLConn)


    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Schließt die Page
        ReturnedValue = Nothing
        CType(MainSubWindow_Global, Window).Close()


    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Pressing Return saves the page just like the save button.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' Any non-empty message from the check cancels the save.
        If Len(CheckBeforeSave(Me, False, True)) > 0 Then
            Exit Sub
        End If

        ' Text values are wrapped in quotes with embedded quotes doubled, so O'Neil becomes
        ' 'O''Neil'.
        Dim myValuesToChange As New Dictionary(Of String, String)
        ' Achtung: alle Textwerte mit ' (Hochkommata) übergeben, sonst wird eine leere Zeichenkette übertragen !!

        myValuesToChange.Add("KMKosten", "'" & Replace(CStr(UC_KM.Content.children(0).text), "'", "''") & "'")
        myValuesToChange.Add("Pers Nr", "'" & Replace(strPersNr, "'", "''") & "'")
        myValuesToChange.Add("WegegeldID", "'" & Replace(CStr(UC_Wegegeld.Content.children(0).selectedvalue), "'", "''") & "'")
        ' km takes the same field text as KMKosten.
        myValuesToChange.Add("km", "'" & Replace(CStr(UC_KM.Content.children(0).text), "'", "''") & "'")

        ' Numeric values are passed without quotes.
        myValuesToChange.Add("ClientID", lngActClientID)
        myValuesToChange.Add("WegeZeitAnpassModus", 0)

        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            SQL.InsertInto("tblWegegeldPersonal", myValuesToChange, SQLConn)
        End Using
        ' Leert die Liste der öffnenden Klasse 
        Dim strAktList As New List(Of String)
        ReturnedValue = strAktList

        CType(MainSubWindow_Global, Window).Close()

    End Sub


End Class
