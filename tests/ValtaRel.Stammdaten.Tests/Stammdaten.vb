' Test helper of the master-data pages: a connection to the stand-in as 011 makes it, a page's field (title with its
' tblSQLBuColumn ID beside an input control) for Mod_Save, the procedures called as the pages call them (a table-valued
' parameter filled through clsSQL_Proc), and a page's grid: its Base.db source run as UC_Flexi runs it and the row
' SetFields loads from it for the selected ID.
Imports System.Data.SqlClient
Imports System.IO

Public Module Stammdaten

    Public Const Mandant As Long = 5
    Public Const Jahr As Long = 2026

    ''' <summary>
    ''' A connection as 011 makes it, with the program's German culture and a German login language (dates in fields
    ''' are written as the culture shows them).
    ''' </summary>
    Public Function Verbinden(Db As SqlServerFixture) As SqlConnection
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
        strActServer = Db.Server : strActDatabase = SqlServerFixture.Database : strActSQLUser = "sa" : strActSQLPassword = ""
        lngActClientID = Mandant : lngActYear = Jahr : lngActUserID = 7 : strActUsername = "mmuster"
        strActSQLiteDatabase = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db")
        Application.Current.MainWindow = New MahApps.Metro.Controls.MetroWindow
        ' WPF registers its pack: addresses (images of the pages) as it loads
        If Not UriParser.IsKnownScheme("pack") Then UriParser.Register(New GenericUriParser(GenericUriParserOptions.GenericAuthority), "pack", -1)


        Dim conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        SQL.ExecuteSQLString("SET LANGUAGE Deutsch", conn)
        Return conn
    End Function

    ''' <summary>
    ''' A page as the menu opens it: the field definitions loaded as at the program's start (initializeBUColumns), then
    ''' the page built from its own XAML; its Initialized handler loads the grid and fills the fields from the first row,
    ''' then the work it queued (GoSetData's loaders) runs one at a time, as WPF runs it on the page's thread.
    ''' </summary>
    Public Function Seite(Of T As New)(conn As SqlConnection) As T
        Meldungen.Clear()
        DicPageUCs.Clear()
        initializeBUColumns(conn)
        Using Folge As New Dispatcherfolge
            Seite = New T
            Folge.Abarbeiten()
        End Using
    End Function

    ''' <summary>The inner control of a field (UC_TextboxText: its TextBox ...), as the pages reach it.</summary>
    Public Function Eingabe(Feld As UserControl) As Object
        Return CType(Feld.Content, Panel).Children(0)
    End Function

    ''' <summary>A private member of a page (its save function ...), awaited, its Async Subs and queued work run to their end
    ''' one at a time on this thread, as on WPF's UI thread.</summary>
    Public Function Aufruf(Seite As Object, Methode As String, ParamArray Parameter() As Object) As Object
        Dim Ergebnis As Object
        Using Folge As New Dispatcherfolge
            Ergebnis = Seite.GetType().GetMethod(Methode, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(Seite, Parameter)
            Folge.Abarbeiten(Bis:=TryCast(Ergebnis, Task))
        End Using
        If TypeOf Ergebnis Is Task Then CType(Ergebnis, Task).Wait() : Return Ergebnis.GetType().GetProperty("Result")?.GetValue(Ergebnis)
        Return Ergebnis
    End Function

    Public Function Wert(strSQL As String, conn As SqlConnection, ParamArray Parameter() As Object) As Object

        Using cmd As New SqlCommand(strSQL, conn)
            For i = 0 To Parameter.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(Parameter(i)), Parameter(i + 1))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>All result sets of a statement or procedure call (msgType rows, dependency rows ...).</summary>
    Public Function Ergebnisse(cmd As SqlCommand) As List(Of DataTable)
        Dim lst As New List(Of DataTable)
        Using rd = cmd.ExecuteReader()
            Do
                Dim dt As New DataTable
                For i = 0 To rd.FieldCount - 1
                    dt.Columns.Add(rd.GetName(i), GetType(Object))
                Next
                While rd.Read()
                    Dim v(rd.FieldCount - 1) As Object
                    rd.GetValues(v)
                    dt.Rows.Add(v)
                End While
                lst.Add(dt)
            Loop While rd.NextResult()
        End Using
        Return lst
    End Function

    ''' <summary>A statement with its parameters given as name, value, name, value ...</summary>
    Public Function Ergebnisse(strSQL As String, conn As SqlConnection, ParamArray Parameter() As Object) As List(Of DataTable)
        Using cmd As New SqlCommand(strSQL, conn)
            For i = 0 To Parameter.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(Parameter(i)), Parameter(i + 1))
            Next
            Return Ergebnisse(cmd)
        End Using
    End Function

    ''' <summary>
    ''' A procedure called as the pages call it: rows "ID|column|value" (GetSaveValues' pipe form) go into the table
    ''' type through clsSQL_Proc, split into the given columns (two columns: an insert type without the ID).
    ''' </summary>
    Public Function Prozedur(conn As SqlConnection, ProcName As String, TableTypeName As String, ProcParameterName As String,
                             Spalten As String(), Zeilen As IEnumerable(Of String), Optional MitUserID As Boolean = True) As List(Of DataTable)
        Dim Proc As New clsSQL_Proc With {.ProcName = ProcName, .TableTypeName = TableTypeName, .ProcParameterName = ProcParameterName}
        For i = 0 To Spalten.Length - 1
            Proc.DT.Columns.Add(Proc.CreateColumn(Spalten(i), If(i = 0 AndAlso Spalten.Length = 3, GetType(Integer), GetType(String))))
        Next
        Dim Teilzahl As Integer = Math.Max(3, Spalten.Length)
        For Each z In Zeilen
            Dim Teile() As String = Split(z, "|", Teilzahl)
            Proc.CreateRow()
            For i = 0 To Spalten.Length - 1
                Proc.SetRowValue(Spalten(i), Teile(i + Teilzahl - Spalten.Length))
            Next
            Proc.AddRow(Proc.DataRow)
        Next
        Using cmd As New SqlCommand(Proc.ProcName, conn)
            cmd.CommandType = CommandType.StoredProcedure
            Dim p = cmd.Parameters.AddWithValue(Proc.ProcParameterName, Proc.DT)
            p.SqlDbType = SqlDbType.Structured
            p.TypeName = Proc.TableTypeName
            If MitUserID Then cmd.Parameters.AddWithValue("@userID", lngActUserID)
            Return Ergebnisse(cmd)
        End Using
    End Function

    ''' <summary>The ID in the msgText of the 'ok' row of a save procedure (0 without one).</summary>
    Public Function NeueID(Meldungen As DataTable) As Long
        For Each r As DataRow In Meldungen.Rows
            If CStr(r("msgType")).ToLower = "ok" AndAlso IsNumeric(r("msgText")) Then Return CLng(r("msgText"))
        Next
        Return 0
    End Function

    ''' <summary>A page's field: the title with its column ID beside the input control holding Inhalt.</summary>
    Public Function Feld(ColumnID As Long, ColumnName As String, Eingabe As UserControl, Inhalt As FrameworkElement, Optional ColumnType As String = "8") As Object
        DicClsMainBUColumnDetails(ColumnID) = New BUColumnDetails With {.ColumnName = ColumnName, .ColumnType = ColumnType}
        Dim sp As New StackPanel
        sp.Children.Add(New UC_TextblockTitle With {.UC_ColumnID = ColumnID})
        Dim g As New Grid
        g.Children.Add(Inhalt)
        Eingabe.Content = g
        sp.Children.Add(Eingabe)
        Return Inhalt
    End Function

    Public Function Textfeld(ColumnID As Long, ColumnName As String, Text As String) As Object
        Return Feld(ColumnID, ColumnName, New UC_TextboxText, New TextBox With {.Text = Text})
    End Function

    ''' <summary>
    ''' A page's grid: its tblFlexiSource row (Base.db) with the placeholders replaced as GetFlexiTableSource does, run on
    ''' the SQL Server; the page's key column must be among the columns (tblFlexiColumns) and in the result.
    ''' </summary>
    Public Function Tabelle(SourceID As Long, IDField As String, conn As SqlConnection, Optional Geloeschte As Boolean = False) As DataTable
        Dim Quelle As String = Nothing
        Dim Spalten As New List(Of String), Schluessel As New List(Of String)
        Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase)
            lite.Open()
            Using cmd As New SQLiteCommand("SELECT " & If(Geloeschte, "DeletedSource", "Source") & " FROM tblFlexiSource WHERE FlexiSourceID = @ID", lite)
                cmd.Parameters.AddWithValue("@ID", SourceID)
                Quelle = CStr(cmd.ExecuteScalar())
            End Using
            Using cmd As New SQLiteCommand("SELECT ColumnName, PrimaryKey FROM tblFlexiColumns WHERE FlexiSourceID = @ID ORDER BY OrderPosition", lite)
                cmd.Parameters.AddWithValue("@ID", SourceID)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Spalten.Add(CStr(rd(0)))
                        If CBool(rd(1)) Then Schluessel.Add(CStr(rd(0)))
                    End While
                End Using
            End Using
        End Using
        Assert.Equal({IDField}, Schluessel.ToArray())
        Quelle = Replace(Replace(Quelle, "@ClientID", lngActClientID), "@Year", lngActYear)
        Quelle = Replace(Replace(Quelle, "@UserID", lngActUserID), "@DBObjectID", lngActDBObjectID)
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(Quelle, conn)
            da.Fill(dt)
        End Using
        For Each s In Spalten
            Assert.True(dt.Columns.Contains(s), "Spalte " & s & " fehlt in der Quelle " & SourceID)
        Next
        Return dt
    End Function

    ''' <summary>The grid row of a record (Nothing when the grid does not show it).</summary>
    Public Function Zeile(dt As DataTable, IDField As String, ID As Long) As DataRow
        Return dt.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) CLng(r(IDField)) = ID)
    End Function

    ''' <summary>
    ''' The row Mod_Fields.SetFields loads for a selected ID: the lower-cased source with TOP 1, its filter without the
    ''' ORDER BY and the ID added ("... where <filter> AND <IDField>=<ID>").
    ''' </summary>
    Public Function Laden(SourceID As Long, IDField As String, ID As Long, conn As SqlConnection) As DataRow
        Dim Quelle As String
        Using lite As New SQLiteConnection("Data Source=" & strActSQLiteDatabase)
            lite.Open()
            Using cmd As New SQLiteCommand("SELECT Source FROM tblFlexiSource WHERE FlexiSourceID = @ID", lite)
                cmd.Parameters.AddWithValue("@ID", SourceID)
                Quelle = CStr(cmd.ExecuteScalar())
            End Using
        End Using
        Quelle = Replace(Replace(Quelle, "@ClientID", lngActClientID), "@Year", lngActYear)
        Dim Teile = Split(Quelle.ToLower, "where")
        Dim Basis As String = Teile(0).Insert(Teile(0).IndexOf("select", StringComparison.OrdinalIgnoreCase) + 6, " TOP 1")
        Dim Filter As String = Teile(1)
        If InStr(Filter, "group by") > 0 Then
            Filter = Left(Filter, InStr(Filter, "group by") - 1)
        ElseIf InStr(Filter, "order by") > 0 Then
            Filter = Left(Filter, InStr(Filter, "order by") - 1)
        End If
        Dim dt As New DataTable
        Using da As New SqlDataAdapter(Basis & " WHERE " & Filter & " AND " & IDField & "=" & ID, conn)
            da.Fill(dt)
        End Using
        Assert.Equal(1, dt.Rows.Count)
        Return dt.Rows(0)
    End Function
End Module
