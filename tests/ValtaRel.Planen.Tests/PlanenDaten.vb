' Test helper: the SQL Server stand-in with database/ and the planner's sample rows (tests/Planer.Tests/Testdaten.sql:
' client 1001001, 2026, persons 123, 124, 125, absence types, the calendar, the Mon-Fri working days of type 1) and the
' rows of 011's planning (Planen.sql), their 2026 made the current year (which the planner's SQL reads); 011's globals
' after login, and a planning page opened as 011 opens it.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Public Class PlanenDaten
    Inherits SqlServerFixture

    Public Const Mandant As Long = 1001001
    Public Shared ReadOnly Jahr As Long = Date.Today.Year

    Public Sub New()
        Using c = Verbindung()
            For Each strDatei In {"Testdaten.sql", "Planen.sql"}
                ExecuteSQLString(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strDatei)).Replace("2026", CStr(Jahr)), c)
            Next
        End Using
    End Sub

    Public Function Verbindung() As SqlConnection
        Return MakeNewSQLConnection(Server, Database, "sa", "", 5, True)
    End Function

    ''' <summary>Runs a statement with the values as @p0, @p1, ...</summary>
    Public Shared Sub Sql(c As SqlConnection, strSQL As String, ParamArray Werte() As Object)
        Wert(c, strSQL, Werte)
    End Sub

    ''' <summary>The first value that a statement with the values as @p0, @p1, ... gives.</summary>
    Public Shared Function Wert(c As SqlConnection, strSQL As String, ParamArray Werte() As Object) As Object
        Using cmd As New SqlCommand(strSQL, c)
            For i = 0 To Werte.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Day intTag (0 = Monday) of the week from the month's intWoche-th Monday in Jahr.</summary>
    Public Shared Function Tag(intMonat As Integer, intWoche As Integer, Optional intTag As Integer = 0) As Date
        Dim d As New Date(CInt(Jahr), intMonat, 1)
        Return d.AddDays((8 - d.DayOfWeek) Mod 7 + 7 * (intWoche - 1) + intTag)
    End Function

    ''' <summary>011's globals after login (German machine, client 1001001, Jahr, user 1), on the page with this object ID.</summary>
    Public Sub Anmelden(DBObjectID As Long)
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        strActServer = Server : strActDatabase = Database : strActSQLUser = "sa" : strActSQLPassword = ""
        lngActClientID = Mandant : lngActYear = Jahr : lngActUserID = 1 : strActUsername = "mmuster"
        strActClientBundesland = "Bayern" : strActModul = "Planen" : lngActDBObjectID = DBObjectID : strActOpenArgs = ""
        Meldungen.Clear()
        DicMainPages.Clear()
    End Sub

    ''' <summary>
    ''' Opens a planning page as 011 does: the page's UC_PlanerGrid is built from its XAML, the page registers itself and
    ''' builds the grid at Page_Initialized (UC_Planer.BuildGrid), and the grid is shown (Loaded); what their Async Subs
    ''' (DeletePlanerError) await ends before the test goes on, as on WPF's UI thread.
    ''' </summary>
    Public Function Oeffnen(DBObjectID As Long) As UC_PlanerGrid
        Anmelden(DBObjectID)
        Dim uc As New UC_PlanerGrid
        DicMainPages(DBObjectID) = New PlanerPage With {.UC = uc}
        Using Folge As New Dispatcherfolge
            uc.BuildGrid(DBObjectID)
            XamlStandIn.Raise(uc, "UC_PlanerGrid.xaml", "Loaded")
            Folge.Abarbeiten()
        End Using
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
