' Test helper: the SQL Server stand-in with database/ and the planner's sample rows (tests/Planer.Tests/Testdaten.sql:
' client 1001001, 2026, persons 123, 124, 125, absence types, the calendar, the Mon-Fri working days of type 1), plus what
' 011's planning adds: the calendar's week year/month/quarter, working-time models 1 (8 h) and 2, a frame-time model,
' a shift, 124's daily report of 04.03., the overtime surcharge, and January's payroll closed.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Public Class PlanenDaten
    Inherits SqlServerFixture

    Public Const Mandant As Long = 1001001
    Public Const Jahr As Long = 2026

    Public Sub New()
        Using c = Verbindung()
            ExecuteSQLString(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testdaten.sql")), c)
            ExecuteSQLString("UPDATE tblKalenderdetails SET KWYear = YEAR([Date]), [Month] = MONTH([Date]), Quarter = DATEPART(quarter, [Date])", c)
            ExecuteSQLString("UPDATE tblHolidayCalendar SET Ferien = N'Schulferien'", c)
            Sql(c, "INSERT INTO tblArbeitszeitTyp (ClientID, Typ, UhrzeitVon, UhrzeitBis, NettoStd, Pause, HexFarbe) VALUES
                (@p0, N'Normal', '18991230 07:00', '18991230 15:30', 8, 0.5, N'#FF2E8B57'), (@p0, N'Früh', '18991230 06:00', '18991230 12:00', 6, 0, N'#FFFF8000');
                INSERT INTO tblRahmenZeitTyp (ClientID, Typ, UhrzeitVon, UhrzeitBis, HexFarbe) VALUES (@p0, N'Tag', '18991230 06:00', '18991230 18:00', N'#FF4682B4');
                INSERT INTO tblSchichtBeschreib (SchichtID, ClientID, Schichtbeschreibung, Farbe, Kurzbez) VALUES (1, @p0, N'Frühschicht', 65535, N'F');
                INSERT INTO tblSchichtTermine (ClientID, Name, Tag, Level, Schichtbeschreibung) VALUES (@p0, N'123', '20260302', 1, 1);
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, Antrag) VALUES (@p0, @p1, 100, '20260304', 0);
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis) VALUES (SCOPE_IDENTITY(), N'124', 8.5, '18991230 07:00', '18991230 16:00');
                INSERT INTO [tblLohnzuschläge] (LohnzuschlagID, ClientID, [Year], Lohnzuschlag, ÜStdAbfeiern) VALUES (1, @p0, @p1, N'Überstunden', N'Überstunden abfeiern');
                INSERT INTO tblLohnErledigt (ClientID, [Year], Monat) VALUES (@p0, @p1, 1)", Mandant, Jahr)
        End Using
    End Sub

    Public Function Verbindung() As SqlConnection
        Return MakeNewSQLConnection(Server, Database, "sa", "", 5, True)
    End Function

    ''' <summary>Runs a statement with the values as @p0, @p1, ...</summary>
    Public Shared Sub Sql(c As SqlConnection, strSQL As String, ParamArray Werte() As Object)
        Using cmd As New SqlCommand(strSQL, c)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function Wert(c As SqlConnection, strSQL As String, ParamArray Werte() As Object) As Object
        Using cmd As New SqlCommand(strSQL, c)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>011's globals after login (German machine, client 1001001, 2026, user 1), on the page with this object ID.</summary>
    Public Sub Anmelden(DBObjectID As Long)
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        strActServer = Server : strActDatabase = Database : strActSQLUser = "sa" : strActSQLPassword = ""
        lngActClientID = Mandant : lngActYear = Jahr : lngActUserID = 1 : strActUsername = "mmuster"
        strActClientBundesland = "Bayern" : strActModul = "Planen" : lngActDBObjectID = DBObjectID
        Meldungen.Clear()
        DicMainPages.Clear()
    End Sub

    ''' <summary>
    ''' Opens a planning page as 011 does: the page's UC_PlanerGrid is built from its XAML, the page registers itself and
    ''' builds the grid at Page_Initialized (UC_Planer.BuildGrid), and the grid is shown (Loaded).
    ''' </summary>
    Public Function Oeffnen(DBObjectID As Long) As UC_PlanerGrid
        Anmelden(DBObjectID)
        Dim uc As New UC_PlanerGrid
        DicMainPages(DBObjectID) = New PlanerPage With {.UC = uc}
        uc.BuildGrid(DBObjectID)
        XamlStandIn.Raise(uc, "UC_PlanerGrid.xaml", "Loaded")
        Return uc
    End Function

    ''' <summary>The person's row and the day's column of the grid, selected as the user clicks them.</summary>
    Public Shared Sub Markieren(uc As UC_PlanerGrid, PersNr As String, Tag As Date)
        Dim Zeile = uc.GetPlanerDT().DefaultView.Cast(Of DataRowView).First(Function(r) CStr(r(0)) = PersNr)
        uc.DGMain.SelectCell(Zeile, uc.DGMain.Columns.First(Function(c) c.MappingName = Tag.ToString("ddMMyyyy")))
    End Sub

    ''' <summary>The text of the person's cell on the day.</summary>
    Public Shared Function Zelle(uc As UC_PlanerGrid, PersNr As String, Tag As Date) As String
        Return CStr(uc.GetPlanerDT().Rows.Cast(Of DataRow).First(Function(r) CStr(r(0)) = PersNr)(Tag.ToString("ddMMyyyy")))
    End Function

    ''' <summary>Runs one of the grid's own event handlers (a menu item's Click, a key press), as WPF calls it.</summary>
    Public Shared Sub Ausloesen(uc As Object, Handler As String, sender As Object)
        uc.GetType().GetMethod(Handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(uc, {sender, New RoutedEventArgs})
    End Sub
End Class
