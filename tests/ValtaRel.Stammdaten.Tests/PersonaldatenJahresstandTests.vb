' Personaldaten (9): the person groups the page offers (003 SetComboSource_Personengruppe; a new person gets
' 'Personal'), and the year's leave and overtime boxes (SetUrlaub, SetUeberstunden), their statements read from the
' files: the carry-over and the entitlement, less a leave day the planner booked.
Imports LiveCharts.Wpf

Public Class PersonaldatenJahresstandTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Personengruppen_Urlaub_und_Ueberstunden_des_Jahres()
        Using conn = Verbinden(Db)
            Assert.Contains("Personal", Ergebnisse(Anweisung("SetValues.vb", "FROM tblPersonengruppe"), conn)(0).Rows.Cast(Of DataRow).Select(Function(x) CStr(x(0))))

            Wert("INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname) VALUES (N'U1', @C, @J, N'Muster', N'Max');
                INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], Urlaubsanspruch) VALUES (N'U1', @C, @J, 30);
                INSERT INTO [tblÜberstundenVorjahr] (Name, ClientID, [Year], UTage, ÜStd) VALUES (N'U1', @C, @J, 2, 5.5);
                INSERT INTO tblKalenderdetails ([Date]) VALUES ('20260105'), ('20260210');
                INSERT INTO tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten) VALUES (2, @C, N'Urlaub');
                INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, Besonderheiten) VALUES (902, @C, @J, N'Urlaub', 2);
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (@C, @J, 902, '20260210');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'U1', 8 FROM [tbl Nachkalkulation];", conn, "@C", Mandant, "@J", Jahr)
            Dim Urlaub = Ergebnisse(Anweisung("MainPage_Personaldaten.RahmenzeitUrlaub.xaml.vb", "SELECT Vorjahr,Anspruch"), conn, "@ClientID", Mandant, "@Year", Jahr, "@PersNr", "U1")(0).Rows(0)
            Assert.Equal({2.0, 30.0, 1.0, 31.0}, Urlaub.ItemArray.Select(Function(v) CDbl(v)))
            Dim Ueberstunden = Ergebnisse(Anweisung("MainPage_Personaldaten.UeberstundenWegegeld.xaml.vb", "SELECT Ü,Gearbt"), conn, "@ClientID", Mandant, "@Year", Jahr, "@PersNr", "U1")(0).Rows(0)
            Assert.Equal({5.5, 0.0, 0.0, 5.5}, Ueberstunden.ItemArray.Select(Function(v) CDbl(v)))
        End Using
    End Sub

    <Fact>
    Public Sub Monatsdiagramm_bei_fehlerhafter_Abfrage_und_Diagrammtyp()
        ' the leave/overtime chart (UC_Statistik_LineChart): a failing statement must not escape its Async Sub (which
        ' ends the program); type 1 (the page's calls) stays a column chart, type 2 draws a line
        Verbinden(Db).Dispose()
        Using Folge As New Dispatcherfolge
            Dim Chart As New UC_Statistik_LineChart
            Chart.SetStatistik("SELECT MonthName, Wert FROM tblGibtEsNicht", "MonthName", "MonthName", "Wert", 1, " Tage", 2, False)
            Folge.Abarbeiten()
            Assert.Empty(Chart.LineChart.Series)
            For Each Typ In {1, 2}
                Chart.SetStatistik("SELECT N'Januar' AS MonthName, 3 AS Wert", "MonthName", "MonthName", "Wert", CByte(Typ), " Tage", 2, False)
                Folge.Abarbeiten()
                Assert.Equal(If(Typ = 1, GetType(ColumnSeries), GetType(LineSeries)), Chart.LineChart.Series.Single().GetType())
            Next
        End Using
    End Sub
End Class
