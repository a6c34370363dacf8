' Infocenter (76) and the portal's widgets that read views, with the statements they send: the calendar of a month
' (MainPage_Infocenter.Fill), a day's details (SetCalenderInfos) and the Infocenter widget read vw_Infocenter (open
' orders, open inspection dates, the client's own dates from SubPage_Infocenter_Neu); the widget HeatmapLeistungen
' sums the day reports' hours per weekday (vw_Tagesberichtübersicht).
Imports System.Data.SqlClient

Public Class InfocenterWidgetsTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Termine_des_Infocenters_und_Leistungen_je_Wochentag()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' User 7 gets access to objects 67 and 76, since every view row is joined on
            ' tblUserObjectAccess; on 4 March there is one open and one done reminder, the open
            ' one bound to @p0.
            Lies(conn, "INSERT INTO tblUserObjectAccess (UserID, ObjectID) VALUES (7, '67'), (7, '76');
                INSERT INTO tblAuftragserinnerung (ClientID, [Year], Auftrag, Erledigt, MerkDatum) VALUES (5, 2026, @p0, 0, '20260304'), (5, 2026, N'erledigt', 1, '20260304')", "Hecke schneiden")
            ' a date of the client as SubPage_Infocenter_Neu saves it
            SQL.ExecuteSQLString("INSERT INTO tblFieldValue ( [Group], secondFieldValue, FieldValue, ClientID ) 
                SELECT 'InfoCenter' AS Ausdr1, '" & "05.03.2026" & "' AS Ausdr2, '" & "Sitzung" & "' AS Ausdr3, " & 5 & " AS Ausdr4", conn)

            Dim Monat As New List(Of String)
            ' The month view covers the month before and after as well (2, 3, 4 for March), and
            ' DISTINCT with GROUP BY folds entries of the same day and module into one calendar
            ' line.
            Using MyCommand As New SqlCommand("SELECT DISTINCT vw_Infocenter.Termin, vw_Infocenter.Modul, vw_Infocenter.Sort
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @ClientID
            AND vw_Infocenter.[Year] = @Year
            AND MONTH(vw_Infocenter.Termin) IN (@MonthBefore, @Month, @MonthAfter)
            GROUP BY vw_Infocenter.Modul, vw_Infocenter.Sort, vw_Infocenter.Termin
            ORDER BY vw_Infocenter.Sort", conn)
                MyCommand.Parameters.Add("@ClientID", SqlDbType.BigInt).Value = 5
                MyCommand.Parameters.Add("@Year", SqlDbType.BigInt).Value = 2026
                MyCommand.Parameters.Add("@MonthBefore", SqlDbType.Int).Value = 2
                MyCommand.Parameters.Add("@Month", SqlDbType.Int).Value = 3
                MyCommand.Parameters.Add("@MonthAfter", SqlDbType.Int).Value = 4
                Using MyReader = MyCommand.ExecuteReader
                    While MyReader.Read
                        ' Each line is "dd.MM. Modul", e.g. "04.03. Offene Aufträge".
                        Monat.Add(CDate(MyReader("Termin")).ToString("dd.MM.") & " " & MyReader("Modul"))
                    End While
                End Using
            End Using
            ' The 4 March reminder appears as Offene Aufträge and the client's 5 March date as
            ' Termine, in the order of the view's Sort.
            Assert.Equal({"04.03. Offene Aufträge", "05.03. Termine"}, Monat)

            ' The day is the half-open range from 5 March up to but not including 6 March.
            Dim Tag = Lies(conn, "SELECT DISTINCT vw_Infocenter.Modul, vw_Infocenter.Auftrag, vw_Infocenter.Sort, vw_Infocenter.Termin
            FROM vw_Infocenter
            INNER JOIN tblUserObjectAccess ON vw_Infocenter.DinobObjectID = tblUserObjectAccess.ObjectID
            WHERE vw_Infocenter.ClientID = @p0
            AND vw_Infocenter.[Year] = @p1
            AND vw_Infocenter.Termin >= @p2
            AND vw_Infocenter.Termin < @p3
            ORDER BY vw_Infocenter.Sort, vw_Infocenter.Modul, vw_Infocenter.Termin", 5, 2026, New Date(2026, 3, 5), New Date(2026, 3, 6))
            ' The client's date carries its text "Sitzung" in the Auftrag column.
            Assert.Equal("Termine|Sitzung", Tag.Rows(0)("Modul") & "|" & Tag.Rows(0)("Auftrag"))
            ' the widget's and the day details' own statements list user 7's date for user 7 only, not for user 9
            For Each Seite In {"Widget_Infocenter.xaml.vb|SELECT DISTINCT vw_Infocenter.Modul|@TerminVon|@TerminBis", "MainPage_Infocenter.xaml.vb|@DateFrom|@DateFrom|@DateTo"}
                ' Each entry is "file|opening text|from-name|to-name"; the statement is taken from
                ' the page's file and its named parameters renamed to @p0–@p4, so Zeilen can bind
                ' client 5, year 2026, the day range and the user by position.
                Dim t = Seite.Split("|"c), Sql = Anweisung(t(0), t(1)).Replace("@ClientID", "@p0").Replace("@Year", "@p1").Replace(t(2), "@p2").Replace(t(3), "@p3").Replace("@UserID", "@p4")
                ' Zeilen counts rows: user 7 has access and sees the one date, while user 9 has no
                ' tblUserObjectAccess row and sees none.
                Assert.Equal({1, 0}, {7, 9}.Select(Function(u) Zeilen(conn, Sql, 5, 2026, New Date(2026, 3, 5), New Date(2026, 3, 6), u)))
            Next

            ' HeatmapLeistungen: a Wednesday's day report with 3 + 2 staff hours, none of the absence area
            Lies(conn, "INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich) VALUES (1, 5, 2026, N'Grünpflege'), (2, 5, 2026, N'Allgemein Fehlzeiten');
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, 1, '20260304');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'1', 3 FROM [tbl Nachkalkulation];
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'2', 2 FROM [tbl Nachkalkulation];
                INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum) VALUES (5, 2026, 2, '20260305');
                INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) SELECT MAX([Blatt Nr]), N'1', 8 FROM [tbl Nachkalkulation]")
            ' DATEFIRST 1 numbers Monday as 1, so Wednesday 4 March 2026 is weekday 3; the
            ' Thursday report lies in "Allgemein Fehlzeiten" and is filtered out.
            Dim Wochentage = Lies(conn, "SET DATEFIRST 1;

        SELECT
            DATEPART(WEEKDAY, Datum) AS Wochentag,
            SUM(ISNULL(Leistung, 0)) AS Leistung,
            COUNT(*) AS Anzahl
        FROM dbo.vw_Tagesberichtübersicht
        WHERE [Year] = @p0
          AND ClientID = @p1
          AND Arbeitsort <> N'Allgemein Fehlzeiten'
          AND Datum IS NOT NULL
        GROUP BY DATEPART(WEEKDAY, Datum)
        ORDER BY DATEPART(WEEKDAY, Datum);", 2026, 5)
            ' Only weekday 3 remains, with 3 + 2 = 5 hours from one row; CDbl prints the sum as
            ' "5" whatever its decimal scale.
            Assert.Equal({"3 5 1"}, Wochentage.AsEnumerable().Select(Function(r) r("Wochentag") & " " & CDbl(r("Leistung")) & " " & r("Anzahl")))
        End Using
    End Sub
End Class
