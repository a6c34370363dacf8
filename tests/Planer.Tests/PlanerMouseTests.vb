Imports System.Reflection

''' <summary>
''' The grid as a user works it: the grid's own mouse handling (header click, right-click on a
''' selection) and the entries of its right-click menu, then the rows in the stand-in's database.
''' </summary>
<Collection("Planer")>
Public Class PlanerMouseTests
    Private ReadOnly fx As PlanerFixture

    Public Sub New(fixture As PlanerFixture)
        fx = fixture
        ' All Planer-collection tests share one fixture and form and change its globals (for
        ' example, grid mode 8), so they are reset for each test.
        fx.Verbinden()
        ' Dates such as dd.MM.yyyy are parsed with German rules on the thread that runs this test.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' Counts booked days: the person's rows are joined to their sheets and to the same year's
    ''' performance areas whose Besonderheiten equals the absence type.
    ''' </summary>
    Private Function Tage(strPersNr As String, intFehlID As Integer) As Integer
        Return CInt(fx.Wert("SELECT COUNT(*) FROM [tbl Nachk Personal] np INNER JOIN [tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]" &
                            " INNER JOIN [tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.[Year] = n.[Year] WHERE np.Name = '" & strPersNr & "' AND l.Besonderheiten = " & intFehlID))
    End Function

    ''' <summary>
    ''' Data rows start at intFirstRowINdex, because the rows above it include the search row. A
    ''' Pers Nr that is not found gives -1, and indexing with -1 then throws.
    ''' </summary>
    Private Shared Function Zeile(strPersNr As String) As Integer
        For r As Integer = intFirstRowINdex To grid.RowCount - 1
            If CStr(grid(0, r).Value) = strPersNr Then Return r
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Only sets Selected on each cell and raises no SelectionChanged call.
    ''' </summary>
    Private Shared Sub Markiere(strPersNr As String, ParamArray tage() As String)
        grid.ClearSelection()
        For Each t In tage
            grid(grid.Columns(t).Index, Zeile(strPersNr)).Selected = True
        Next
    End Sub

    ''' <summary>A click of the grid at the cell's middle: the grid's mouse-down and mouse-up, then the queued work.</summary>
    Private Shared Sub Klick(button As MouseButtons, strTag As String, intRow As Integer)
        ' Clicking the middle of the cell's display rectangle makes the grid's hit test land
        ' inside that cell.
        Dim rect = grid.GetCellDisplayRectangle(grid.Columns(strTag).Index, intRow, False)
        Dim e As New MouseEventArgs(button, 1, rect.X + rect.Width \ 2, rect.Y + rect.Height \ 2, 0)
        For Each strName In {"OnMouseDown", "OnMouseUp"}
            ' Calling the protected handlers runs the grid's own mouse handling and the form's
            ' handlers on those events.
            GetType(DataGridView).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {e})
        Next
        ' Processes the messages the handlers queued before the test checks the result.
        Application.DoEvents()
    End Sub

    Private Shared Function Eintrag(strText As String) As ToolStripItem
        ' Single throws when no entry, or more than one entry, has this text.
        Return grid.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = strText)
    End Function

    <Fact>
    Public Sub Menu_Loeschen_DeletesTheSelectedDays()
        Markiere("124", fx.Tag(1, 2, 1), fx.Tag(1, 2, 2)) ' Tuesday and Wednesday
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(14), 0)
        Assert.Equal(2, Tage("124", 14))

        Markiere("124", fx.Tag(1, 2, 1), fx.Tag(1, 2, 2))
        ' Builds the menu for the current grid mode, so Eintrag can find "Löschen".
        fx.Form.showModeContext()
        Eintrag("Löschen").PerformClick()
        Assert.Equal(0, Tage("124", 14))
        Assert.Equal(0, Tage("124", 1)) ' nothing booked as sickness instead
    End Sub

    <Fact>
    Public Sub RightClickOnARange_KeepsIt_MenuBooksEveryDay()
        Dim drei = {fx.Tag(1, 3, 1), fx.Tag(1, 3, 2), fx.Tag(1, 3, 3)} ' Tuesday to Thursday
        Markiere("123", drei)
        ' A right-click inside the selection keeps all three cells selected, so the menu entry
        ' books each of them.
        Klick(MouseButtons.Right, drei(1), Zeile("123"))
        Eintrag("Sonderurlaub").PerformClick()
        Assert.Equal(3, Tage("123", 14))

        Markiere("123", drei)
        changeGrid.FillSelected(999, 1)
        Assert.Equal(0, Tage("123", 14))
    End Sub

    <Fact>
    Public Sub HeaderClick_SelectsTheDayOfEveryPerson_ColumnBooking()
        ' Row 2 acts as the day's header; clicking it selects that day's cell for all three
        ' persons.
        Klick(MouseButtons.Left, fx.Tag(1, 1, 3), 2) ' the header of a Thursday
        Assert.Equal(3, grid.SelectedCells.Count)
        changeGrid.FillSelected(Steuerung.arrayFehlzeiten(0).IndexOf(14), 0)
        Assert.Equal(3, Tage("123", 14) + Tage("124", 14) + Tage("125", 14))

        Dim listTag As New ArrayList
        For Each strPersNr In {"123", "124", "125"}
            listTag.Add(New ArrayList From {strPersNr, fx.Tag(1, 1, 3), 14})
        Next
        changeGrid.ColumnToSQL(listTag, True)
        Assert.Equal(0, Tage("123", 14) + Tage("124", 14) + Tage("125", 14))
    End Sub

    <Fact>
    Public Sub Start_FocusesTheStartDate()
        boolMonthChosen = False
        ' boolMonthChosen False leaves the start date to decide where the grid scrolls.
        InitializePlaner({"0", "01.03." & fx.Jahr, CStr(fx.Jahr), "1001001", "123"})
        FocusGrid(grid)
        ' The grid scrolls so the 1 March column sits 15 columns right of the first one shown; if
        ' its index is 100, the first shown column is 85.
        Assert.Equal(grid.Columns(fx.Jahr & "-03-01").Index - 15, grid.FirstDisplayedScrollingColumnIndex)
    End Sub
End Class
