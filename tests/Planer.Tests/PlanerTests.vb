Imports System.IO

' The module state of the planer is shared, so the tests run one after another.
<Collection("Planer")>
Public Class PlanerTests

    <Fact>
    Public Sub Start_ReadsCommandLineAndSettings_AndWaitsForLoginWithoutArguments()
        ' The settings file is written into the test binaries' folder because the server, database
        ' and client ID asserts expect exactly its values; the Finally removes it so it cannot
        ' affect later runs.
        Dim strIni As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.ini")
        File.WriteAllLines(strIni, {"Server = 127.0.0.1,14330", "Database=planer", "ClientID=1001002"})
        Try
            ' The arguments are taken by position, as the asserts show: grid mode, a date inside
            ' the shown range, the year, the client and the personnel number.
            InitializePlaner({"0", "15.03.2026", "2026", "1001001", "123"})
            Assert.False(boolAwaitLogin)
            Assert.Equal(0, intPARGridMode)
            Assert.Equal(1001001, intPARClient)
            Assert.Equal("123", strPARPersNr)
            Assert.Equal(2026, intShownYear)
            Assert.Equal("127.0.0.1,14330", strSQLServer)
            Assert.Equal("planer", strSQLDatabase)
            Assert.Equal(1001002, intConfiGClientID)
            Assert.True(dateStart <= New Date(2026, 3, 15) AndAlso dateEnd >= New Date(2026, 3, 15))

            ' With a single argument the planer waits for a login, grid mode is expected to be 8,
            ' and the client falls back to the settings file's ClientID, 1001002.
            InitializePlaner({"999"})
            Assert.True(boolAwaitLogin)
            Assert.Equal(8, intPARGridMode)
            Assert.Equal(1001002, intPARClient)
        Finally
            File.Delete(strIni)
        End Try
    End Sub

    <Fact>
    Public Sub MonthView_ShowsChosenMonthWithItsNeighbours()
        boolTimeframeYear = False
        dateStart = New Date(2026, 7, 10)
        ' SetDates moves the start to the first day of the month before and the end to the last
        ' day of the month after: 10 July gives 1 June to 31 August, with 1 July as the middle.
        SetDates()
        Assert.Equal(New Date(2026, 6, 1), dateStart)
        Assert.Equal(New Date(2026, 7, 1), dateMid)
        Assert.Equal(New Date(2026, 8, 31), dateEnd)

        dateStart = New Date(2026, 1, 20)
        ' January does not reach back into the previous year: the start stays 1 January and the
        ' window runs forward to 31 March.
        SetDates()
        Assert.Equal(New Date(2026, 1, 1), dateStart)
        Assert.Equal(New Date(2026, 3, 31), dateEnd)

        boolTimeframeYear = True
        ' In the year timeframe, the start left at 1 January by the previous call gives 31
        ' December as the end.
        SetDates()
        Assert.Equal(New Date(2026, 12, 31), dateEnd)
    End Sub

    <Fact>
    Public Sub Settings_AreSavedAndRestored_ZoomStaysInRange()
        dblZoom = 0.8 : strSortColumn = "Name" : strSortDirection = "DESC" : boolShowPersonCount = True
        ' True saves and False restores; every value is overwritten in between, so the asserts can
        ' pass only if the values were read back.
        UseSettings(True)
        dblZoom = 1 : strSortColumn = "" : strSortDirection = "" : boolShowPersonCount = False
        UseSettings(False)
        Assert.Equal(0.8, dblZoom, 3)
        Assert.Equal("Name", strSortColumn)
        Assert.Equal("DESC", strSortDirection)
        Assert.True(boolShowPersonCount)

        dblZoom = 1.5
        ' CalculateZoom clamps 1.5 down to 1.2, and the calendar column width of 30 is derived
        ' from that clamped value.
        CalculateZoom()
        Assert.Equal(1.2, dblZoom, 3)
        Assert.Equal(30, intCalendarColWidth)
    End Sub

    <Fact>
    Public Sub Export_ColumnLetters()
        ' Column numbers start at 1: 26 is the last single letter, 27 gives "AA" and 52 gives
        ' "AZ".
        Assert.Equal("A", ColumnName(1))
        Assert.Equal("Z", ColumnName(26))
        Assert.Equal("AA", ColumnName(27))
        Assert.Equal("AZ", ColumnName(52))
    End Sub

    <Fact>
    Public Sub AbsenceButtons_TextContrastsWithColour()
        ' Dark navy gets white text and pale yellow gets black text.
        Assert.Equal(colorCynerenWhite, darkSwap(Color.FromArgb(0, 0, 128)))
        Assert.Equal(colorCynerenBlack, darkSwap(Color.FromArgb(255, 255, 200)))
    End Sub

End Class
