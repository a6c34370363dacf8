' Zeiterfassung (101): a person's time-clock day shows in the grid; the week sums (SubPage_Zeiterfassung_Wochensummen,
' opened for the marked cell) show its hours under the day's calendar week; its correction page (SubPage_Zeiterfassung_
' Korrektur) writes the new time, recalculates the sheet and the day's wage (Lohn_TagBerechnen: the hours over the
' working-time model as overtime) and redraws the grid; deleting is refused here.
Public Class ZeiterfassungTests
    Implements IClassFixture(Of PlanenDaten)

    Private ReadOnly Db As PlanenDaten

    Public Sub New(Fixture As PlanenDaten)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Zeiten_korrigieren()
        Dim Mittwoch = PlanenDaten.Tag(3, 1, 2)
        Dim uc = Db.Oeffnen(101)
        Assert.StartsWith("  8.5        |", PlanenDaten.Zelle(uc, "124", Mittwoch))
        PlanenDaten.Markieren(uc, "124", Mittwoch)

        Using Folge As New Dispatcherfolge
            Dim Summen As New SubPage_Zeiterfassung_Wochensummen
            Folge.Abarbeiten()
            Using c = Db.Verbindung()
                Assert.Equal("KW " & PlanenDaten.Wert(c, "SELECT KW FROM tblKalenderdetails WHERE [Date] = @p0", Mittwoch), Summen.KW.Text)
            End Using
            Assert.Equal("Arbeitsstunden: 08:30", CType(Summen.SPMain.Children.Single(), UC_ElementAssigned).UC_SubTitle)
        End Using

        Dim Seite As New SubPage_Zeiterfassung_Korrektur
        Dim Bis As StackPanel = CType(Seite.SPMain.Children.Single(), StackPanel).Children(1)
        CType(Bis.Children(1), UC_TimePicker).Content.Children(0).SelectedDateTime = #5:00:00 PM#
        PlanenDaten.Ausloesen(Seite, "btnSave_Click", Nothing)
        Using c = Db.Verbindung()
            Assert.Equal(10.0, PlanenDaten.Wert(c, "SELECT Std FROM [tbl Nachk Personal] WHERE Name = @p0", "124"))
            Assert.Equal(2.0, PlanenDaten.Wert(c, "SELECT z.InklUmgZuschläge FROM [tblNachkLohnzuschläge] z INNER JOIN [tbl Nachk Personal] np ON np.ID = z.ID WHERE np.Name = @p0", "124"))
        End Using
        Assert.StartsWith("  10        |", PlanenDaten.Zelle(uc, "124", Mittwoch))
        Assert.Equal(3, uc.GetPlanerDT().Rows.Count)

        uc.DGMain.GetSelectedCells.Clear()
        PlanenDaten.Markieren(uc, "124", Mittwoch)
        PlanenDaten.Ausloesen(uc, "DeleteBuchung", Nothing)
        Assert.Equal("Löschen nicht möglich: Das Löschen ist hier nicht möglich", Meldungen.Last())
    End Sub

    <Fact>
    Public Sub Wochensummen_mit_Namenszelle()
        Dim Mittwoch = PlanenDaten.Tag(3, 1, 2)
        Dim uc = Db.Oeffnen(101)
        PlanenDaten.Markieren(uc, "124", Mittwoch)
        ' the person's name cell marked as well: it names no day, the sums are the day's week
        uc.DGMain.SelectCell(uc.DGMain.GetSelectedCells(0).RowData, uc.DGMain.Columns.First(Function(c) c.MappingName = "Name"))
        Using Folge As New Dispatcherfolge
            Dim Summen As New SubPage_Zeiterfassung_Wochensummen
            Folge.Abarbeiten()
            Using c = Db.Verbindung()
                Assert.Equal("KW " & PlanenDaten.Wert(c, "SELECT KW FROM tblKalenderdetails WHERE [Date] = @p0", Mittwoch), Summen.KW.Text)
            End Using
            Assert.StartsWith("Arbeitsstunden: ", CType(Summen.SPMain.Children.Single(), UC_ElementAssigned).UC_SubTitle)
        End Using
        ' and the correction page opens for the day's booking
        Assert.Single(New SubPage_Zeiterfassung_Korrektur().SPMain.Children)
    End Sub
End Class
