Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Starts the SQL Server stand-in with database/ and the rows of Testdaten.sql, opens the planner's
''' main form and loads the staff planner (mode 0) for client 1001001, 2026, person 123, the way the
''' form's constructor does after a command-line start.
''' </summary>
Public Class PlanerFixture
    Implements IDisposable

    Public ReadOnly Sql As New SqlServerFixture()
    Public ReadOnly Form As Personalplaner

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE") ' the planner's users
        Using c As New SqlConnection(ConnectionString), cmd As New SqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testdaten.sql")), c)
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

    ''' <summary>Planner globals as InitializePlaner sets them for "0 01.03.2026 2026 1001001 123".</summary>
    Public Sub Verbinden()
        strSQLServer = Sql.Server : strSQLDatabase = SqlServerFixture.Database
        intPARGridMode = 0 : intPARClient = 1001001 : intPARBusYear = 2026 : intShownYear = 2026 : strPARPersNr = "123"
        boolAwaitLogin = False : boolTimeframeYear = True : dateStart = New Date(2026, 3, 1)
        SetDates()
    End Sub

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
                    fx.Form.GetType().GetMethod("SelectCell2", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fx.Form, Nothing)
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
        Assert.True(grid.Columns.Contains("2026-03-02"))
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
            Markiere("125", "2026-03-03")
            Assert.Equal("123", CStr(grid(0, grid.SelectedCells(0).RowIndex).Value))
        Finally
            intPARGridMode = 0
            Functions.Reload(fx.Form.gridPlaner, fx.Form.lblWaitMSG)
        End Try
    End Sub

    <Fact>
    Public Sub B_BookRangeFromMenu_ThenDelete_UpdatesBalance()
        ' Mon 2 to Sun 8 March, flexitime (menu entry of type 12): five working days of 8 hours.
        Markiere("124", "2026-03-02", "2026-03-03", "2026-03-04", "2026-03-05", "2026-03-06", "2026-03-07", "2026-03-08")
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(12), 0)
        Assert.Equal(5, Tage("124", 12))
        Assert.Equal(40.0, CDbl(fx.Wert("SELECT GZ_Std_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '124'")))

        Markiere("124", "2026-03-02", "2026-03-03", "2026-03-04", "2026-03-05", "2026-03-06", "2026-03-07", "2026-03-08")
        changeGrid.FillSelected(999, 1) ' "Löschen"
        Assert.Equal(0, Tage("124", 12))
    End Sub

    <Fact>
    Public Sub B_ColumnBooking_BooksEveryPersonOfTheDay()
        changeGrid.ToSQL(Auswahl(14, "123@2026-06-10", "124@2026-06-10", "125@2026-06-10"), False, 0)
        Assert.Equal(1, Tage("123", 14))
        Assert.Equal(1, Tage("125", 14))
        changeGrid.ColumnToSQL(Auswahl(14, "123@2026-06-10", "124@2026-06-10", "125@2026-06-10"), True)
        Assert.Equal(0, Tage("123", 14) + Tage("124", 14) + Tage("125", 14))
    End Sub

    <Fact>
    Public Sub B_RefusedBookings_GiveTheirCodes()
        ' Payroll of April closed: CheckLohnAbgerechnet stops the booking.
        fx.Wert("INSERT INTO tblLohnErledigt (ClientID, [Year], Monat) VALUES (1001001, 2026, 4)")
        strSavedPersNr = "125"
        Assert.True(CheckLohnAbgerechnet(New Date(2026, 4, 15)))
        Assert.False(CheckLohnAbgerechnet(New Date(2026, 5, 15)))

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
        Assert.Equal(8, Buchen(2, "20260905", "20260906"))  ' weekend only: no working time
        Assert.Equal(9, Buchen(20, "20260907", "20260907")) ' type synchronised by an interface
        Assert.Equal(5, Buchen(99, "20260907", "20260907")) ' type without performance area
        Assert.Equal(7, Buchen(1, "20260901", "20261030"))  ' more than 42 sick days: ask first
        Assert.Equal(0, Tage("125", 1))
    End Sub

    <Fact>
    Public Sub C_CarryForward_RepeatsTheWeekPattern()
        ' Flexitime on Monday 2 March, then the week Mon-Sun is carried forward to 22 March.
        Markiere("125", "2026-03-02")
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(12), 0)
        changeGrid.DeleteandReload() ' as the reload thread does after a booking
        Markiere("125", "2026-03-02", "2026-03-03", "2026-03-04", "2026-03-05", "2026-03-06", "2026-03-07", "2026-03-08")
        changeGrid.Fortschreiben2("22.03.2026")
        Assert.Equal(3, Tage("125", 12))
        Assert.Equal(1, CInt(fx.Wert("SELECT COUNT(*) FROM [tbl Nachkalkulation] WHERE Datum = '20260316'")))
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
            Assert.Contains(texte, Function(t) t.Contains("02.03"))
        End Using
        File.Delete(strXlsx)
    End Sub

    <Fact>
    Public Sub D_Recalculation_UpdatesTheBalanceColumns()
        ' A booking written elsewhere; "recalculate all" brings the overtime balance 4 - 8 = -4.
        fx.Wert("EXEC Planer_PP_Buchen '125', 1001001, 3, 'test', '20260706', '20260706'")
        Assert.Equal(4.0, CDbl(fx.Wert("SELECT ÜStdRest_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '125'")))
        ThreadSteuerung.UpdateSelectedOptionals()
        Assert.Equal(-4.0, CDbl(fx.Wert("SELECT ÜStdRest_Jahr FROM tblOptionals_1001001 WHERE [Pers Nr] = '125'")))
    End Sub

End Class
