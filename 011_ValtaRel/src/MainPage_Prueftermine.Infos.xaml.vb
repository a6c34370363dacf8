' Fills the info area of the inspection-date page from SQL Server: a completion line, a warning
' indicator and a vehicle tooltip. Each method opens its own connection with the same stored
' server and credential fields and reads a view asynchronously. The completion and warning methods
' both read the text of the status control and the current record id from MainPagePropertys. They
' only touch their own controls, so they can run in any order.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports ClosedXML.Excel
Imports DinoBase.LoginWin
Imports DotSpatial.Data
Imports mshtml
Imports cyneren.base

Partial Public Class MainPage_Prueftermine
    Inherits Page

    ''' <summary>
    ''' Async Sub returns no task, so callers cannot await it, and exceptions surface on the UI
    ''' context.
    ''' </summary>
    Private Async Sub LoadErledigtInfos()
        ' Cleared first so an open record, or one without completion data, shows nothing from a
        ' previously viewed record.
        TeBloErledigtInfos.Text = ""
        ' The status control's first child holds the status text, and a null text counts as not
        ' open.
        If Functions.Nz(UC_Auftragsstatus.Content.children(0).text, "") = "offen" Then
            Exit Sub
        End If
        Dim strQuery As String = "SELECT ErledigtVon, ErledigtAm FROM vw_Prüftermine WHERE (PrüfTerminID = " & MainPagePropertys.lngActID & ") AND (NOT (ErledigtVon IS NULL))"
        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strQuery, cnn)
                Using dr As SqlDataReader = Await cmd.ExecuteReaderAsync
                    ' Each row overwrites the text, so if several rows match, the last one read is
                    ' shown.
                    Do While Await dr.ReadAsync
                        TeBloErledigtInfos.Text = "Von " & dr("ErledigtVon") & " am " & dr("ErledigtAm")
                    Loop
                End Using
            End Using
        End Using
    End Sub

    Private Async Sub LoadWarningInfos()
        ' Hidden by default and shown only when at least one row has a non-null Warnung, so a null
        ' warning keeps it hidden.
        UC_WarningInfos.Visibility = Visibility.Collapsed
        ' Warnings are skipped for completed records, just as completion details are skipped for
        ' open ones.
        If Functions.Nz(UC_Auftragsstatus.Content.children(0).text, "") = "erledigt" Then
            Exit Sub
        End If
        Dim strQuery As String = "SELECT Warnung FROM vw_Prüftermine WHERE (PrüfTerminID = " & MainPagePropertys.lngActID & ") AND (NOT (Warnung IS NULL))"
        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlCommand(strQuery, cnn)
                Using dr As SqlDataReader = Await cmd.ExecuteReaderAsync
                    If dr.HasRows Then
                        UC_WarningInfos.Visibility = Visibility.Visible
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Async Sub SetTooltips_KFZ()
        Dim StrList As New List(Of String)
        Using cnn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' strSQL is declared outside this method, so this assignment replaces whatever text it
            ' held before.
            strSQL = "SELECT Kennzeichen,Fahrzeugbeschreibung,Fahrgestellnummer,Hersteller,FUGID FROM vw_FahrzeugundGeräte " &
                     "WHERE Kennzeichen=@Kennzeichen AND ClientID=@ClientID AND Year=@Year"
            Using cmdKFZ As New SqlCommand(strSQL, cnn)
                ' With no plate selected, an empty string is sent, which clears the tooltip
                ' unless a row has an empty plate.
                cmdKFZ.Parameters.Add("@Kennzeichen", SqlDbType.NVarChar).Value = If(CStr(UC_Kennzeichen.Content.children(0).selectedValue), "")
                ' Plate matches are limited to the active client and year, so the same plate in
                ' another year or client is not shown.
                cmdKFZ.Parameters.Add("@Year", SqlDbType.Int).Value = lngActYear
                cmdKFZ.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                Using drKFZ As SqlDataReader = Await cmdKFZ.ExecuteReaderAsync
                    ' Each matching row adds four lines: plate, description, chassis number and
                    ' manufacturer.
                    Do While Await drKFZ.ReadAsync
                        StrList.Add(Functions.Nz(drKFZ("Kennzeichen"), Nothing))
                        StrList.Add("Beschreibung: " & Functions.Nz(drKFZ("Fahrzeugbeschreibung"), Nothing))
                        StrList.Add("Fahrgestellnummer: " & Functions.Nz(drKFZ("Fahrgestellnummer"), Nothing))
                        StrList.Add("Hersteller: " & Functions.Nz(drKFZ("Hersteller"), Nothing))
                        Dim lngFUGID As Long = drKFZ("FUGID")
                    Loop
                End Using
            End Using
            ' When nothing matches, the existing tooltip is cleared so it cannot
            ' still show an earlier vehicle.
            If StrList.Count > 0 Then
                Dim spTT As New StackPanel
                spTT.Orientation = Orientation.Vertical
                spTT.Margin = New Thickness(5)
                For tt = 0 To StrList.Count - 1
                    Dim tb As New TextBlock With {.Text = StrList.Item(tt)}
                    ' Only index 0 gets the heading style. With two matching rows there are eight
                    ' lines, and only the first row's plate is styled as the heading.
                    If tt = 0 Then
                        tb.FontSize = 18
                        tb.TextAlignment = TextAlignment.Center
                        tb.Margin = New Thickness(0, 0, 0, 5)
                    End If
                    spTT.Children.Add(tb)
                Next
                SP_KFZ.ToolTip = spTT
            Else
                SP_KFZ.ToolTip = Nothing
            End If
        End Using
    End Sub

End Class
