Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Starts the SQL Server stand-in with database/ and the rows of Testdaten.sql, opens the planner's
''' main form and loads the staff planner (mode 0) for client 1001001, the current year (which the planner reads, and
''' which Testdaten.sql's 2026 becomes), person 123, the way the form's constructor does after a command-line start.
''' </summary>
Public Class PlanerFixture
    Implements IDisposable

    Public ReadOnly Sql As New SqlServerFixture()
    Public ReadOnly Form As Personalplaner
    Public ReadOnly Jahr As Integer = Date.Today.Year

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' the planner's users
        Using c As New SqlConnection(ConnectionString), cmd As New SqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testdaten.sql")).Replace("2026", CStr(Jahr)), c)
            c.Open()
            cmd.CommandTimeout = 300
            cmd.ExecuteNonQuery()
        End Using
        Form = Global.Planer.My.MyProject.Forms.Personalplaner ' no planner arguments: the login screen
        Verbinden()
        EnforcePermissions()
        CheckTblOptionals()
        Form.LoadPlaner()
        boolFinishedLoading = True
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return "Data Source=" & Sql.Server & ";Database=" & SqlServerFixture.Database & ";User ID=sa;Password=x"
        End Get
    End Property

    ''' <summary>Planner globals as InitializePlaner sets them for "0 01.03.<Jahr> <Jahr> 1001001 123".</summary>
    Public Sub Verbinden()
        strSQLServer = Sql.Server : strSQLDatabase = SqlServerFixture.Database
        intPARGridMode = 0 : intPARClient = 1001001 : intPARBusYear = Jahr : intShownYear = Jahr : strPARPersNr = "123"
        boolAwaitLogin = False : boolTimeframeYear = True : dateStart = New Date(Jahr, 3, 1)
        SetDates()
    End Sub

    ''' <summary>Day intTag (0 = Monday) of the week from the month's intWoche-th Monday in Jahr, as the grid's column name.</summary>
    Public Function Tag(intMonat As Integer, intWoche As Integer, Optional intTag As Integer = 0, Optional strFormat As String = "yyyy-MM-dd") As String
        Dim d As New Date(Jahr, intMonat, 1)
        Return d.AddDays((8 - d.DayOfWeek) Mod 7 + 7 * (intWoche - 1) + intTag).ToString(strFormat)
    End Function

    Public Function Wert(strSQL As String) As Object
        Using c As New SqlConnection(ConnectionString), cmd As New SqlCommand(strSQL, c)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Sql.Dispose()
    End Sub
End Class

<CollectionDefinition("Planer")>
Public Class PlanerCollection
    Implements ICollectionFixture(Of PlanerFixture)
End Class

<Collection("Planer")>
Public Class PlanerJobTests
    Private ReadOnly fx As PlanerFixture

    Public Sub New(fixture As PlanerFixture)
        fx = fixture
        fx.Verbinden()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    Private Function Tage(strPersNr As String, intFehlID As Integer) As Integer
        Return CInt(fx.Wert("SELECT COUNT(*) FROM [tbl Nachk Personal] np INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]" &
                            " INNER JOIN [tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.[Year] = n.[Year] WHERE np.Name = '" & strPersNr & "' AND l.Besonderheiten = " & intFehlID))
    End Function

    Private Shared Function Auswahl(intFehlID As Integer, ParamArray zellen() As String) As ArrayList
        ' As the planner collects a selection: Pers Nr, column name (day), absence type.
        Dim a As New ArrayList
        For Each z In zellen
            a.Add(New ArrayList From {z.Split("@"c)(0), z.Split("@"c)(1), intFehlID})
        Next
        Return a
    End Function

    ''' <summary>Selects days of one person in the grid as a mouse drag does (SelectionChanged per cell).</summary>
    Private Sub Markiere(strPersNr As String, ParamArray tage() As String)
        grid.ClearSelection()
        For r As Integer = intFirstRowINdex To grid.RowCount - 1
            If CStr(grid(0, r).Value) = strPersNr Then
                For Each t In tage
                    grid(grid.Columns(t).Index, r).Selected = True
                    fx.Form.GetType().GetMethod("gridPlaner_SelectionChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fx.Form, Nothing)
                Next
            End If
        Next
    End Sub

    <Fact>
    Public Sub A_Start_LoadsPersonsAndCalendar_LoginChecksPassword()
        Dim listPersNr As New List(Of String)
        For r As Integer = intFirstRowINdex To grid.RowCount - 1
            listPersNr.Add(CStr(grid(0, r).Value))
        Next
        Assert.Contains("123", listPersNr)
        Assert.Contains("125", listPersNr)
        Assert.True(grid.Columns.Contains(fx.Tag(3, 1)))
        Assert.False(boolReadOnly) ' user mmuster (Pers Nr 123) holds PlanerSchreiben
        Assert.Equal("Testkunde", strKunde)

        ' bt_login sends this.
        Assert.Equal("", GetSingleStringFromSQL("EXECUTE [dbo].[PW_login_adv] @strNTUser = N'mmuster', @strPassword = N'falsch'"))
        Assert.Equal("1", GetSingleStringFromSQL("EXECUTE [dbo].[PW_login_adv] @strNTUser = N'mmuster', @strPassword = N'geheim'"))
    End Sub

    <Fact>
    Public Sub A_RequestPlanner_SelectionMovesToTheApplicantsRow()
        intPARGridMode = 8 ' Antragsplaner of Pers Nr 123, loaded as at its start
        Try
            Functions.Reload(fx.Form.gridPlaner, fx.Form.lblWaitMSG)
            Markiere("125", fx.Tag(3, 1, 1))
            Assert.Equal("123", CStr(grid(0, grid.SelectedCells(0).RowIndex).Value))
        Finally
            intPARGridMode = 0
            Functions.Reload(fx.Form.gridPlaner, fx.Form.lblWaitMSG)
        End Try
    End Sub

    <Fact>
    Public Sub B_BookRangeFromMenu_ThenDelete_UpdatesBalance()
        ' The first week of March Mon to Sun, flexitime (menu entry of type 12): five working days of 8 hours.
        Dim woche = Enumerable.Range(0, 7).Select(Function(i) fx.Tag(3, 1, i)).ToArray()
        Markiere("124", woche)
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(12), 0)
        Assert.Equal(5, Tage("124", 12))
        Assert.Equal(40.0, CDbl(fx.Wert("SELECT GZ_Std_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '124'")))

        Markiere("124", woche)
        changeGrid.FillSelected(999, 1) ' "Löschen"
        Assert.Equal(0, Tage("124", 12))
    End Sub

    <Fact>
    Public Sub B_ColumnBooking_BooksEveryPersonOfTheDay()
        Dim zellen = {"123@", "124@", "125@"}.Select(Function(p) p & fx.Tag(6, 2, 2)).ToArray() ' a Wednesday in June
        changeGrid.ToSQL(Auswahl(14, zellen), False, 0)
        Assert.Equal(1, Tage("123", 14))
        Assert.Equal(1, Tage("125", 14))
        changeGrid.ColumnToSQL(Auswahl(14, zellen), True)
        Assert.Equal(0, Tage("123", 14) + Tage("124", 14) + Tage("125", 14))
    End Sub

    <Fact>
    Public Sub B_RefusedBookings_GiveTheirCodes()
        ' Payroll of April closed: CheckLohnAbgerechnet stops the booking.
        fx.Wert("INSERT INTO tblLohnErledigt (ClientID, [Year], Monat) VALUES (1001001, " & fx.Jahr & ", 4)")
        strSavedPersNr = "125"
        Assert.True(CheckLohnAbgerechnet(New Date(fx.Jahr, 4, 15)))
        Assert.False(CheckLohnAbgerechnet(New Date(fx.Jahr, 5, 15)))

        Dim Buchen = Function(intFehlID As Integer, strVon As String, strBis As String) As Integer
                         Using c As New SqlConnection(fx.ConnectionString), cmd As New SqlCommand("Planer_PP_Buchen", c)
                             cmd.CommandType = CommandType.StoredProcedure
                             cmd.Parameters.AddWithValue("@PARstrPersNr", "125") : cmd.Parameters.AddWithValue("@PARlngClientID", 1001001)
                             cmd.Parameters.AddWithValue("@PARlngFehlzeitID", intFehlID) : cmd.Parameters.AddWithValue("@PARstrUsername", "test")
                             cmd.Parameters.AddWithValue("@PARdateVon", strBis) : cmd.Parameters.AddWithValue("@PARdateBis", strVon)
                             cmd.Parameters.AddWithValue("@PARintFlagKrankheit", 0)
                             cmd.Parameters.Add("@ret", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                             c.Open() : cmd.ExecuteNonQuery()
                             Return CInt(cmd.Parameters("@ret").Value)
                         End Using
                     End Function
        Dim Sep = Function(intTag As Integer) fx.Tag(9, 1, intTag, "yyyyMMdd") ' September's first week from Monday
        Assert.Equal(8, Buchen(2, Sep(5), Sep(6)))  ' weekend only: no working time
        Assert.Equal(9, Buchen(20, Sep(0), Sep(0))) ' type synchronised by an interface
        Assert.Equal(5, Buchen(99, Sep(0), Sep(0))) ' type without performance area
        Assert.Equal(7, Buchen(1, fx.Jahr & "0901", fx.Jahr & "1030"))  ' more than 42 sick days: ask first
        Assert.Equal(0, Tage("125", 1))
    End Sub

    <Fact>
    Public Sub C_CarryForward_RepeatsTheWeekPattern()
        ' Flexitime on March's first Monday, then that week Mon-Sun is carried forward to the Sunday two weeks later.
        Markiere("125", fx.Tag(3, 1))
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(12), 0)
        changeGrid.DeleteandReload() ' as the reload thread does after a booking
        Markiere("125", Enumerable.Range(0, 7).Select(Function(i) fx.Tag(3, 1, i)).ToArray())
        changeGrid.Fortschreiben2(fx.Tag(3, 3, 6, "dd.MM.yyyy"))
        Assert.Equal(3, Tage("125", 12))
        Assert.Equal(1, CInt(fx.Wert("SELECT COUNT(*) FROM [tbl Nachkalkulation] WHERE Datum = '" & fx.Tag(3, 3, 0, "yyyyMMdd") & "'")))
    End Sub

    <Fact>
    Public Sub C_ColourEditor_RenamesTheAbsenceType()
        Dim Klick = Sub(strHandler As String) fx.Form.GetType().GetMethod(strHandler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fx.Form, {Nothing, EventArgs.Empty})
        Klick("btFarbwahl_Click_1") ' "Farbwahl": the list of types, the first one chosen
        Dim intFehlID As Integer = CInt(fx.Form.gridFarbwahl(0, 0).Value)
        fx.Form.tbName.Text = "Umbenannt"
        Klick("BtRename_Click")
        Klick("btCloseFarbwahl_Click")
        Assert.Equal("Umbenannt", fx.Wert("SELECT Fehlzeiten FROM tblFehlzeiten WHERE FehlzeitenID = " & intFehlID))
    End Sub

    <Fact>
    Public Sub C_ExcelExport_ShowsTheWorkbookWithNamesAndDays()
        ' Excel made visible shows the workbook: the stand-in saves it and writes its path.
        boolTimeframeYear = True
        Dim konsole As New StringWriter, alt = Console.Out
        Console.SetOut(konsole)
        Try
            exportGridToExcel()
        Finally
            Console.SetOut(alt)
        End Try
        Dim strXlsx = konsole.ToString().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last(Function(l) l.EndsWith(".xlsx"))
        Using wb As New ClosedXML.Excel.XLWorkbook(strXlsx)
            Dim texte = wb.Worksheet(1).CellsUsed().Select(Function(c) c.GetString().Trim()).ToList()
            Assert.Contains("Muster Max", texte)
            Assert.Contains(texte, Function(t) t.Contains(fx.Tag(3, 1, 0, "dd.MM")))
        End Using
        File.Delete(strXlsx)
    End Sub

    <Fact>
    Public Sub C_Search_TwoColumns_WithANotTerm()
        ' Pers Nr containing "12" and a name that does not contain "Muster", typed into the search row.
        Dim intSuche = intFirstRowINdex - 1
        Try
            grid(0, intSuche).Value = "12"
            grid(1, intSuche).Value = "<>Muster"
            Suche.Search(fx.Form, New KeyEventArgs(Keys.Shift))
            Dim listSichtbar = arrayRowSearch.Cast(Of Integer).Select(Function(r) CStr(grid(1, r).Value)).ToList()
            Assert.Equal(2, listSichtbar.Count)
            Assert.DoesNotContain("Muster Max", listSichtbar)
        Finally
            grid(0, intSuche).Value = "Suche..."
            grid(1, intSuche).Value = "Suche..."
            Suche.Search(fx.Form, New KeyEventArgs(Keys.Shift))
        End Try
    End Sub

    <Fact>
    Public Sub D_Recalculation_UpdatesTheBalanceColumns()
        ' A booking written elsewhere; "recalculate all" brings the overtime balance 4 - 8 = -4.
        Dim strTag = fx.Tag(7, 1, 0, "yyyyMMdd") ' July's first Monday
        fx.Wert("EXEC Planer_PP_Buchen '125', 1001001, 3, 'test', '" & strTag & "', '" & strTag & "'")
        Assert.Equal(4.0, CDbl(fx.Wert("SELECT ÜStdRest_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '125'")))
        ThreadSteuerung.UpdateSelectedOptionals()
        Assert.Equal(-4.0, CDbl(fx.Wert("SELECT ÜStdRest_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '125'")))
    End Sub

End Class
