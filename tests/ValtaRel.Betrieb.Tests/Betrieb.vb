' Shared by the page tests: one SQL Server stand-in for the assembly (the page globals point at it), the rows a
' test makes, and the grid sources of the shipped Base.db as UC_Flexi reads them (GetFlexiTableSource).
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO

<CollectionDefinition("Betrieb")>
Public Class BetriebCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class

Public MustInherit Class BetriebTest
    Protected ReadOnly Db As SqlServerFixture

    Protected Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        strActServer = Db.Server : strActDatabase = SqlServerFixture.Database : strActSQLUser = "sa" : strActSQLPassword = ""
        lngActUserID = 7 : strActUsername = "mmuster" : lngActYear = 2026
        strActSQLiteDatabase = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db")
        lstMessages.Clear() : lstStatusInfos.Clear()
        ' the program runs German, as its SQL Server does (dates written as text by Mod_Save)
        Globalization.CultureInfo.DefaultThreadCurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        ' the field definitions, as the program's start loads them (MainWindow)
        Using conn = Verbindung()
            initializeBUColumns(conn)
        End Using
    End Sub

    ''' <summary>A new client number for each test, so the rows of one test never meet those of another.</summary>
    Protected Shared Function NeuerMandant() As Long
        Static n As Long = 5000
        n += 1
        lngActClientID = n
        Return n
    End Function

    Protected Function Verbindung() As SqlConnection
        Return SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True, True)
    End Function

    ''' <summary>Runs T-SQL with @name parameters (values in pairs: "@name", value) and gives the first result set.</summary>
    Protected Function Abfrage(strSQL As String, ParamArray Werte() As Object) As DataTable
        Using conn = Verbindung(), cmd As New SqlCommand(strSQL, conn)
            For i = 0 To Werte.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(Werte(i)), If(Werte(i + 1), DBNull.Value))
            Next
            Dim dt As New DataTable
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Using
    End Function

    Protected Function Wert(strSQL As String, ParamArray Werte() As Object) As Object
        Dim dt = Abfrage(strSQL, Werte)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

    ''' <summary>Inserts one row ("Spalte", value pairs) and gives its identity.</summary>
    Protected Function Zeile(Tabelle As String, ParamArray Werte() As Object) As Long
        Dim cols As New List(Of String), pars As New List(Of Object)
        For i = 0 To Werte.Length - 1 Step 2
            cols.Add("[" & CStr(Werte(i)) & "]")
            pars.Add("@p" & (i \ 2)) : pars.Add(Werte(i + 1))
        Next
        Dim r = Wert("INSERT INTO " & Tabelle & " (" & String.Join(", ", cols) & ") VALUES (" &
                     String.Join(", ", Enumerable.Range(0, cols.Count).Select(Function(k) "@p" & k)) & "); SELECT CAST(SCOPE_IDENTITY() AS bigint)", pars.ToArray)
        Return If(IsDBNull(r) OrElse r Is Nothing, 0L, CLng(r))
    End Function

    ''' <summary>The grid statement of a page, as its grid runs it (UC_Flexi.Quelle).</summary>
    Protected Shared Function GridSource(SourceID As Long, DBObjectID As Long) As String
        Return UC_Flexi.Quelle(SourceID, DBObjectID)
    End Function

    ''' <summary>The inner control of a page's field (its text box, combo box, date picker, switch).</summary>
    Protected Shared Function Innen(Feld As Object) As Object
        Return Feld.Content.Children(0)
    End Function

    ''' <summary>An input field of a page: the user control whose Content panel holds the inner control.</summary>
    Protected Shared Function Eingabe(Of T As {System.Windows.Controls.UserControl, New})(Inhalt As Object) As T
        Dim uc As New T
        Dim g As New System.Windows.Controls.Grid
        g.Children.Add(Inhalt)
        uc.Content = g
        Return uc
    End Function

    ''' <summary>A page as the menu opens it: built from its XAML, then the loaders its Initialized handler queued (GoSetData)
    ''' run one at a time on this thread, as on WPF's UI thread.</summary>
    Protected Shared Function Seite(Of T As New)() As T
        Using Folge As New Dispatcherfolge
            Seite = New T
            Folge.Abarbeiten()
        End Using
    End Function

    ''' <summary>Calls a private member of a compiled page (an Async Function is awaited); its Async Subs and queued work run
    ''' to their end one at a time on this thread, as on WPF's UI thread.</summary>
    Protected Shared Function Rufe(Ziel As Object, Name As String, ParamArray Args() As Object) As Object
        Dim m = Ziel.GetType().GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        Dim r As Object
        Using Folge As New Dispatcherfolge
            r = m.Invoke(Ziel, Args)
            Folge.Abarbeiten(Bis:=TryCast(r, Task))
        End Using
        If TypeOf r Is Task Then
            CType(r, Task).Wait()
            Dim p = r.GetType().GetProperty("Result")
            Return If(p Is Nothing, Nothing, p.GetValue(r))
        End If
        Return r
    End Function
End Class
