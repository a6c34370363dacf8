' The admin area's statements (Verwaltung), as the pages send them, against the stand-in with sample rows: the
' load of Einstellungen (licences, devices, users, services, admin buttons from Base.db, mail senders),
' Benutzerverwaltung (users, groups), Benutzerberichte, Berichte (favourite reports), Benutzerprotokoll and the
' page check every page runs (Base_Modul_UserCheck); then what the admin buttons run.
Imports System.Data.SqlClient

''' <summary>
''' Runs the admin pages' statements and procedures against the fixture's SQL Server database, plus
''' two queries on Base.db; xUnit gives all tests of the class one SqlServerFixture, and each test
''' opens its own connection and inserts the rows it asserts on.
''' </summary>
Public Class AdminTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' The shared fixture; its Server is passed to every connection, and the database name comes
    ''' from the shared SqlServerFixture.Database.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>
    ''' Base.db is looked up beside the test assembly's file, not in the current directory.
    ''' </summary>
    Private Shared ReadOnly BaseDb As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(AdminTests).Assembly.Location), "Base.db")

    <Fact>
    Public Sub Verwaltungsseiten_laden()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' IDENTITY_INSERT lets the rows keep the fixed IDs 7 and 8 that the access, log and
            ' group rows below refer to; user 7 is active, user 8 is deleted, and both have client
            ' 5.
            SQL.ExecuteSQLString("SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser, LastClientID, isDeleted) VALUES (7, 'mmuster', 5, 0), (8, 'alt', 5, 1); SET IDENTITY_INSERT tblUser OFF", conn)
            SQL.ExecuteSQLString("INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (7, 5), (8, 5)", conn)
            SQL.ExecuteSQLString("INSERT INTO tblLogUser ([User], eingelogged) VALUES ('mmuster', GETDATE())", conn)
            ' The same 143 goes in DBObjectID, DinobObjectID and CynerenObjectID, so the report
            ' access join on DinobObjectID and the page log join on CynerenObjectID both find this
            ' object.
            SQL.ExecuteSQLString("INSERT INTO tblSQLObject (DBObjectID, DinobObjectID, CynerenObjectID, ObjectMenuDescription) VALUES (143, 143, 143, 'Bericht Personal')", conn)
            ' The object ID is given as the text '143'.
            SQL.ExecuteSQLString("INSERT INTO tblUserObjectAccess (UserID, ObjectID) VALUES (7, '143')", conn)

            ' Einstellungen (MainSettings.Parameter/.Backendpfad, .SQLInfos): users signed in / with access, modules, devices, services.
            Assert.Equal(1, CInt(Lies(conn, "SELECT COUNT([User]) AS Expr1" & vbNewLine & "FROM tblLogUser" & vbNewLine & "GROUP BY AuftragsUser" & vbNewLine & "HAVING (AuftragsUser = 0)").Rows(0)(0)))
            ' Only user 7 counts: both users have client 5, but user 8 has isDeleted = 1, so the
            ' single group for client 5 holds 1.
            Assert.Equal(1, CInt(Lies(conn, "SELECT Count(tblUser.UserID) AS AnzahlvonUserID" & vbNewLine &
                "FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID" & vbNewLine &
                "WHERE (((tblUser.isDeleted)=0))" & vbNewLine & "GROUP BY tblUserClientAccess.ClientID" & vbNewLine &
                "HAVING (((tblUserClientAccess.ClientID)=@p0))", 5).Rows(0)(0)))
            ' No client rows were added, and COUNT without GROUP BY still yields one row, so the
            ' result is 0 rather than empty.
            Assert.Equal(0, CInt(Lies(conn, "SELECT COUNT(*) AS Anz" & vbNewLine & "FROM dbo.tblClient " & vbNewLine & "WHERE Level = 1;").Rows(0)(0)))
            ' No licence rows exist for customer 1, so the licence list is empty.
            Assert.Equal(0, Zeilen(conn, "SELECT tblSQLCustomerLicence.CustomerLicenceModulQuantities,tblSQLLicenceModul.DBLicenceModul
                FROM dbo.tblSQLCustomerLicence
                INNER JOIN dbo.tblSQLLicenceModul ON tblSQLLicenceModul.DBLicenceModulID = tblSQLCustomerLicence.DBLicenceModulID
                WHERE tblSQLCustomerLicence.CustomerID = @p0 AND tblSQLCustomerLicence.CustomerLicenceModulQuantities>0
                ORDER BY tblSQLLicenceModul.DBLicenceModul", 1))
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblsFehler" & vbNewLine & "ORDER by sFehlTimestamp DESC"))
            ' Deleting an error row that does not exist affects nothing and must not fail.
            Lies(conn, "DELETE FROM tblsFehler WHERE sFehlerID=@p0", 1)
            Assert.Equal(0, Zeilen(conn, "SELECT DISTINCT FieldValue,secondFieldValue, thirdFieldValue,fourthFieldValue FROM dbo.tblFieldValue WHERE [group]='service_Heartbeat' AND ClientID=@p0", 5))
            ' The mail senders (SubPage_Settings_Mailtest) with the default categories (InsertDefaultMailKategorien).
            SQL.InsertInto("tblMailKategorien", New Dictionary(Of String, String) From {{"MailSichtbarkeit", "'Privat'"}, {"MailKategorie", "'Privat'"}, {"ClientID", "5"}}, conn)
            ' The values handed to InsertInto are SQL literals, hence the inner quotes; the
            ' category Privat of client 5 is then found exactly once.
            Assert.Equal(1, Zeilen(conn, "SELECT MailKategorieID FROM tblMailKategorien WHERE MailSichtbarkeit=@p0 AND MailKategorie=@p1 AND ClientID=@p2", "Privat", "Privat", 5))
            SQL.InsertInto("tblMailAbsender", New Dictionary(Of String, String) From {{"MailBezeichnung", "'Büro'"}, {"MailAbsenderAdresse", "'buero@muster.example'"},
                {"MailPort", "587"}, {"MailServer", "'smtp.muster.example'"}, {"MailUserName", "'buero'"}, {"MailPassword", "''"}, {"ClientID", "5"}, {"UserID", "7"}}, conn)
            ' The highest MailAbsenderID is taken as the new sender's ID; this holds only while no
            ' other sender is added in between.
            Dim lngAbsender = CLng(Lies(conn, "SELECT Max(MailAbsenderID) AS NewID" & vbNewLine & "FROM tblMailAbsender").Rows(0)(0))
            ' Category ID 1 is assumed to be the category inserted above, the first in its table;
            ' the join assert below fails if it got another ID.
            SQL.InsertInto("tblMailZuordnung", New Dictionary(Of String, String) From {{"MailKategorieID", "1"}, {"MailAbsenderID", lngAbsender}}, conn)
            Assert.Equal(1, Zeilen(conn, "SELECT * FROM tblMailAbsender WHERE (tblMailAbsender.ClientID = @p0)", 5))
            ' Sender, link and category joined back give the category name Privat for this sender.
            Assert.Equal("Privat", Lies(conn, "SELECT tblMailKategorien.MailKategorie
                FROM tblMailAbsender INNER JOIN (tblMailKategorien INNER JOIN tblMailZuordnung ON tblMailKategorien.MailKategorieID = tblMailZuordnung.MailKategorieID) ON tblMailAbsender.MailAbsenderID = tblMailZuordnung.MailAbsenderID
                WHERE (((tblMailAbsender.MailAbsenderID)=@p0))", lngAbsender).Rows(0)(0))

            ' Benutzerverwaltung: active users of the client, groups with their members.
            Dim strBenutzer = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
                FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
                GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID
                HAVING (((tblUser.isDeleted)=@p0) AND ((tblUserClientAccess.ClientID)=@p1)) order by NTUser"
            ' @p0 is isDeleted and @p1 the client: with 0 and 5 the first row is mmuster.
            Assert.Equal("mmuster", Lies(conn, strBenutzer, 0, 5).Rows(0)("NTUser"))
            ' With isDeleted 1 the same query lists the deleted user alt.
            Assert.Equal("alt", Lies(conn, strBenutzer, 1, 5).Rows(0)("NTUser"))
            ' The group name must be free before it is added.
            Assert.Equal(0, Zeilen(conn, "SELECT GroupDescription FROM tblUserGroup WHERE GroupDescription=@p0", "Bauhof"))
            SQL.InsertInto("tblUserGroup", New Dictionary(Of String, String) From {{"datCreate", "'" & FormatDateToSQLDateTime(Now) & "'"}, {"GroupDescription", "'Bauhof'"}}, conn)
            ' The newest group by datCreate is the one just made; its UserGroupID links the member
            ' below.
            Dim lngGruppe = CLng(Lies(conn, "SELECT * FROM tblUserGroup ORDER BY datCreate Desc").Rows(0)("UserGroupID"))
            SQL.InsertInto("tblUserGroupMember", New Dictionary(Of String, String) From {{"UserGroupID", lngGruppe}, {"UserID", "7"}}, conn)
            ' One member row for the new group.
            Assert.Equal(1, CInt(Lies(conn, "SELECT Count(tblUserGroupMember.UserID) AS AnzahlvonUserID FROM tblUserGroupMember GROUP BY tblUserGroupMember.UserGroupID HAVING (((tblUserGroupMember.UserGroupID)=@p0))", lngGruppe).Rows(0)(0)))
            ' User 7 is listed as the group's active member of client 5.
            Assert.Equal(1, Zeilen(conn, "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
                FROM (tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID) INNER JOIN tblUserGroupMember ON tblUser.UserID = tblUserGroupMember.UserID
                GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID, tblUserGroupMember.UserGroupID
                HAVING (((tblUser.isDeleted)=0) AND ((tblUserClientAccess.ClientID)=@p0) AND ((tblUserGroupMember.UserGroupID)=@p1))", 5, lngGruppe))
            ' The edit tab's member checkboxes as the page's SaveData writes them: user 7 unchecked, then checked again.
            Dim strMitglied = Anweisung("SubPage_Benutzerverwaltung_Gruppen.xaml.vb", "DELETE FROM tblUserGroupMember").Replace("@UserGroupID", "@p0").Replace("@UserID", "@p1").Replace("@IsChecked", "@p2")
            ' The page's parameter names were renamed to @p0 through @p2 to match the order of the
            ' values passed here; with IsChecked False the statement removes user 7 from the
            ' group.
            Lies(conn, strMitglied, lngGruppe, 7, False)
            Assert.Equal(0, Zeilen(conn, "SELECT UserID FROM tblUserGroupMember WHERE UserGroupID=@p0", lngGruppe))
            ' With IsChecked True it adds him back, so the group has one member again.
            Lies(conn, strMitglied, lngGruppe, 7, True)
            Assert.Equal(1, Zeilen(conn, "SELECT UserID FROM tblUserGroupMember WHERE UserGroupID=@p0", lngGruppe))

            ' Benutzerberichte: which report objects the user may see.
            Assert.Equal(1, Zeilen(conn, "SELECT DBObjectID
                FROM tblUserObjectAccess INNER JOIN tblSQLObject ON tblUserObjectAccess.ObjectID = tblSQLObject.DinobObjectID
                WHERE (((tblSQLObject.DBObjectID)=@p0) AND ((tblUserObjectAccess.UserID)=@p1))", 143, 7))

            ' Berichte (Page_ReportFlexi): its table of favourites made at page start, a favourite added and counted.
            Dim strFavTabelle = "IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='tblDBUserFavReports' AND xtype='U')
                BEGIN
                CREATE TABLE tblDBUserFavReports (ReportPosition INT, ReportName NVARCHAR(255), UserID INT, DBUserFavReportID INT IDENTITY(1,1) PRIMARY KEY, DBReportID INT);
                END"
            ' Run twice: IF NOT EXISTS makes the second run a no-op, as it must be when every page
            ' start repeats it.
            Lies(conn, strFavTabelle)
            Lies(conn, strFavTabelle)
            ' Report 12, Stundenzettel, becomes user 7's favourite at position 1.
            Lies(conn, "INSERT INTO tblDBUserFavReports (DBReportID, ReportName, UserID, ReportPosition) VALUES (@p0, @p1, @p2, @p3)", 12, "Stundenzettel", 7, 1)
            Assert.Equal(1, CInt(Lies(conn, "SELECT COUNT(*) As Count FROM tblDBUserFavReports Where UserID = @p0", 7).Rows(0)(0)))

            ' Every page a non-admin opens (Mod_PageSettings) is logged; Benutzerprotokoll counts per module.
            SQL.ExecuteSQLString(" EXECUTE dbo.[Base_Modul_UserCheck] @intUserID= 7, @intDBObjectID = 143, @intClientID = 5", conn)
            ' Counts openings per logged object, most-opened first and at most 50; the LEFT JOIN
            ' on CynerenObjectID keeps objects without a description, which are shown with the
            ' placeholder text.
            Dim Protokoll = Lies(conn, "SELECT TOP (50) L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>') AS ObjectMenuDescription, COUNT(*) AS Anzahl
                FROM dbo.tblCynerenUserObjectLog AS L
                LEFT JOIN dbo.tblSQLObject AS S ON S.CynerenObjectID = L.ObjectID
                GROUP BY L.ObjectID, ISNULL(S.ObjectMenuDescription, '<ohne Beschreibung>')
                ORDER BY Anzahl DESC")
            ' Base_Modul_UserCheck logged user 7 opening object 143, and its description comes
            ' through the join.
            Assert.Equal("Bericht Personal", Protokoll.Rows(0)("ObjectMenuDescription"))
        End Using

        ' From Base.db: the admin buttons of Einstellungen, the users' page list, the report categories.
        Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(BaseDb, "", True)
            ' Only the visible admin commands, in category, position and title order.
            Using cmd As New SQLiteCommand("SELECT *
                FROM tblDBAdminCommands
                WHERE Visible=1
                ORDER BY tblDBAdminCommands.Kategorie, tblDBAdminCommands.OrderPosition, tblDBAdminCommands.Title", lite)
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader())
                ' 21 is the number of visible rows in the Base.db beside the tests; it must change
                ' whenever that file does.
                Assert.Equal(21, dt.Rows.Count)
            End Using
            ' Top-level report categories (ParentID 0) that are visible outside admin mode,
            ' ordered by Position.
            Using cmd As New SQLiteCommand("SELECT * FROM tblDBReports
                WHERE Visible=1 AND OnlyAdminMode=0 AND ParentID=0
                ORDER BY Position", lite)
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader())
                ' Each row becomes ID|Name: categories 10 and 11, in that order.
                Assert.Equal({"10|Alle Berichte", "11|Favoriten"}, dt.AsEnumerable().Select(Function(r) r("DBReportID") & "|" & r("Name")))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Benutzerverwaltung's new user (SubPage_Benutzerverwaltung_Benutzer.SaveData): its fields as the page adds them
    ''' (003's SQL.InsertInto, no UserID), its client and password (the name) by the page's statements; it logs in as
    ''' Page_Login checks it and is in the page's list.
    ''' </summary>
    <Fact>
    Public Sub Neuer_Benutzer_mit_Telefon_und_Mail_meldet_sich_an()
        ' The page's code file, from which Anweisung reads the statements.
        Const Seite = "SubPage_Benutzerverwaltung_Benutzer.xaml.vb"
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' No UserID is given, so the identity column numbers the user; LastClientID 12 is also
            ' the client of the access row below.
            SQL.InsertInto("tblUser", New Dictionary(Of String, String) From {{"datCreate", "'" & FormatDateToSQLDateTime(Now) & "'"},
                {"LastYear", 2026}, {"IsDeleted", 0}, {"Telefon", "'0815 4711'"}, {"HideStartup", 0}, {"NTUser", "'emuster'"},
                {"Mail", "'e.muster@example.org'"}, {"LastName", "'Muster'"}, {"ChristianName", "'Erika'"}, {"Timeout", "0"}, {"LastClientID", 12}}, conn)
            ' The page's INSERT, with its named parameters renamed to @p0 and @p1 for the values
            ' emuster and 12.
            Lies(conn, Anweisung(Seite, "INSERT INTO tblUserClientAccess").Replace("@NTUser", "@p0").Replace("@ClientID", "@p1"), "emuster", 12)
            ' Hashes the name as the password, so CheckLogin below can succeed.
            SQL.ExecuteSQLString("EXEC PW_set @strNTUser = N'emuster',@strPassword = N'emuster'", conn)

            ' CheckLogin gives the UserID that the later checks use.
            Dim lngUser = clsCheck.CheckLogin("emuster", "emuster", conn)
            ' Telefon and Mail are read back in that column order.
            Assert.Equal({"0815 4711", "e.muster@example.org"}, Lies(conn, "SELECT Telefon, Mail FROM tblUser WHERE UserID = @p0", lngUser).Rows(0).ItemArray)
            ' The client comes back as 12, typed Long.
            Assert.Equal(12L, GetValues.GetClientIDByUserID(lngUser, conn))
            Assert.True(clsCheck.CheckUsername("emuster", 12, conn))
            ' The page's own list query, with client 12 and isDeleted 0, has the new user in its
            ' first row.
            Assert.Equal(lngUser, CLng(Lies(conn, Anweisung(Seite, "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate").Replace("@ClientID", "@p0").Replace("@IsDeleted", "@p1"), 12, 0).Rows(0)("UserID")))
        End Using
    End Sub

    <Fact>
    Public Sub Adminbefehle_laufen()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            ' Three years for the calendar to be built for.
            SQL.ExecuteSQLString("INSERT INTO tblYear ([Year]) VALUES (2025), (2026), (2027)", conn)
            ' User 9 gets no HashPW, so the default-password step below must give him one.
            SQL.ExecuteSQLString("SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser, LastClientID) VALUES (9, 'neu', 5); SET IDENTITY_INSERT tblUser OFF", conn)
            SQL.ExecuteSQLString("INSERT INTO tblBUVersion DEFAULT VALUES", conn)

            ' Statistiken aktualisieren, Indizes reorganisieren, BU-Version löschen.
            SQL.ExecuteSQLString("exec sp_updatestats", conn, 0, Nothing)
            ' Called as a stored procedure with a 100-second timeout, longer than SqlCommand's
            ' default of 30 seconds.
            Using cmd As New SqlCommand("Cyneren_MaintainIndexes", conn) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 100}
                cmd.ExecuteNonQuery()
            End Using
            ' The BU version row inserted above is removed, leaving 0 rows.
            SQL.ExecuteSQLString("DELETE FROM tblBUVersion", conn, 0, Nothing)
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblBUVersion"))

            ' Kalenderdetails neu berechnen: emptied, then each year of tblYear and the next one, in 011's German session
            ' and in an English one; the days as the readers read them, and Infocenter's month list of 2026 from them.
            For Each Sprache In {"Deutsch", "us_english"}
                ' SET LANGUAGE also changes DATEFIRST and the language of DATENAME for the
                ' session, yet both runs expect the same German names and ISO weeks, so the
                ' calendar must not depend on the session language.
                SQL.ExecuteSQLString("SET LANGUAGE " & Sprache, conn, 0, Nothing)
                ' TRUNCATE empties the table, so each language builds the calendar from nothing.
                SQL.ExecuteSQLString("TRUNCATE TABLE tblKalenderdetails", conn, 0, Nothing)
                For Each Jahr As DataRow In Lies(conn, "SELECT * FROM tblYear").Rows
                    ' Once for each year in tblYear: 2025, 2026 and 2027.
                    SQL.ExecuteSQLString("EXECUTE dbo.checkKalender @intyear = " & Jahr("Year") & "", conn, 0, Nothing)
                Next
                ' Then for the year after the current one; this may repeat a year already built.
                SQL.ExecuteSQLString("EXECUTE dbo.checkKalender @intyear = " & Year(Now()) + 1 & "", conn, 0, Nothing)
                ' 2025 is not a leap year, so it has one row per day: 365.
                Assert.Equal(365, Zeilen(conn, "SELECT [Date] FROM tblKalenderdetails WHERE YEAR([Date]) = 2025"))
                ' Worked example: 29 Dec 2025 is a Monday in ISO week 1 of 2026 (KWYear 2026,
                ' month 12, quarter 4); 19 Dec 2026 is a Saturday in week 51; 1 Jan 2027 is a
                ' Friday in week 53 of 2026, since 2026 starts on a Thursday and so has 53 weeks.
                Assert.Equal({"Mo 1 2026 12 4 Dezember", "Sa 51 2026 12 4 Dezember", "Fr 53 2026 1 1 Januar"},
                    Lies(conn, "SELECT DayName, KW, KWYear, [Month], Quarter, MonthName FROM tblKalenderdetails WHERE [Date] IN ('20251229', '20261219', '20270101') ORDER BY [Date]").AsEnumerable().Select(Function(r) String.Join(" ", r.ItemArray)))
                ' MonthNames has a thirteenth entry for 13-month calendars, hence Take(12); rows
                ' are sorted by numeric month before being compared with Januar through Dezember.
                Assert.Equal(New Globalization.CultureInfo("de-DE").DateTimeFormat.MonthNames.Take(12),
                    Lies(conn, Anweisung("MainPage_Infocenter.xaml.vb", "SELECT tblKalenderdetails.Month, tblKalenderdetails.MonthName").Replace("@Year", "@p0"), 2026).AsEnumerable().OrderBy(Function(r) CInt(r("Month"))).Select(Function(r) CStr(r("MonthName"))))
            Next

            ' Personal- und Fahrzeugkosten neu berechnen: the costs from the price valid on the day.
            SQL.ExecuteSQLString("INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], Datum) VALUES (5, 2025, '20250310')", conn)
            ' The sheet just inserted has the highest Blatt Nr.
            Dim lngBlatt = CLng(Lies(conn, "SELECT MAX([Blatt Nr]) FROM [tbl Nachkalkulation]").Rows(0)(0))
            Lies(conn, "INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std) VALUES (@p0, '123', 8)", lngBlatt)
            Lies(conn, "INSERT INTO [tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Stunden) VALUES (@p0, 'AB-C 1', 2)", lngBlatt)
            ' Two prices for person 123: 20 from 2024-01-01 and 30.5 from 2025-03-01; the sheet's
            ' date, 2025-03-10, falls under the second.
            SQL.ExecuteSQLString("INSERT INTO tblEPreisHistorie (ClientID, PersNr, GueltigVon, InternEPreis) VALUES (5, '123', '20240101', 20), (5, '123', '20250301', 30.5)", conn)
            SQL.ExecuteSQLString("INSERT INTO tblEPreisHistorie (ClientID, Kennzeichen, GueltigVon, InternEPreis) VALUES (5, 'AB-C 1', '20250101', 12)", conn)
            ' Both recalculations cover all of 2025, which includes the sheet's date.
            SQL.ExecuteSQLString("EXECUTE dbo.[PersonalCostsRecalc]  @strPersNr= '123', @vonDatum = '" & FormatDateToSQLDate(#1/1/2025#) & "', @bisDatum = '" & FormatDateToSQLDate(#12/31/2025#) & "',  @intClientID = 5", conn, 0, Nothing)
            SQL.ExecuteSQLString("EXECUTE dbo.[FahrzeugCostsRecalc] @vonDatum = '" & FormatDateToSQLDate(#1/1/2025#) & "', @bisDatum = '" & FormatDateToSQLDate(#12/31/2025#) & "',  @intClientID = 5", conn, 0, Nothing)
            ' 8 hours at 30.5 give 244; the older price of 20 would have given 160.
            Assert.Equal(244.0, CDbl(Lies(conn, "SELECT Euro FROM [tbl Nachk Personal] WHERE [Blatt Nr] = @p0", lngBlatt).Rows(0)(0)))
            ' 2 hours at 12 give 24.
            Assert.Equal(24.0, CDbl(Lies(conn, "SELECT Euro FROM [tbl Nachk Geräte] WHERE [Blatt Nr] = @p0", lngBlatt).Rows(0)(0)))

            ' Erste Kataster-Generation aktualisieren.
            SQL.ExecuteSQLString("INSERT INTO tblObject (ObjectKatasterID, ActualGeneration) VALUES (1, 0), (1, 0)", conn)
            ' Object 1 has inspections of generations 1 and 2; object 2 has none.
            SQL.ExecuteSQLString("INSERT INTO tblObjectKontrolle (ObjectID, Generation) VALUES (1, 1), (1, 2)", conn)
            ' The procedure returns 1 as text.
            Assert.Equal("1", ExecuteStoredProcedure("Kataster_FillFirstGenValues", conn, Nothing, 0, ""))
            ' Rows of group KatasterCheck in tblFieldValue are removed after the run.
            SQL.ExecuteSQLString("DELETE FROM tblFieldValue
            WHERE [Group] = 'KatasterCheck'", conn, 0, Nothing)
            ' Object 1 gets its highest inspected generation, 2; object 2, without inspections,
            ' gets 1.
            Assert.Equal({"1|2", "2|1"}, Lies(conn, "SELECT ObjectID, ActualGeneration FROM tblObject ORDER BY ObjectID").AsEnumerable().Select(Function(r) r(0) & "|" & r(1)))

            ' Standardpasswörter: every user without a password gets his name as password.
            For Each Benutzer As DataRow In Lies(conn, "SELECT NTUser FROM tblUser WHERE HashPW IS NULL").Rows
                ' Name and password are passed as parameters, so names with quotes need no
                ' escaping.
                Using cmd As New SqlCommand("EXEC [dbo].[PW_set]
                @strNTUser = @Username,
                @strPassword = @PW", conn)
                    cmd.Parameters.AddWithValue("@Username", Benutzer("NTUser"))
                    cmd.Parameters.AddWithValue("@PW", Benutzer("NTUser"))
                    cmd.ExecuteNonQuery()
                End Using
            Next
            ' No user is left without a hash, user 9 included.
            Assert.Equal(0, Zeilen(conn, "SELECT NTUser FROM tblUser WHERE HashPW IS NULL"))
            ' User 9 now logs in with his name as password, and CheckLogin gives 9.
            Assert.Equal(9L, clsCheck.CheckLogin("neu", "neu", conn))

            ' A next number as Mod_PageSettings asks it for a new store (here of a table without rows of client 6).
            Assert.Equal("1", SQL.GetSingleStringFromSQL("EXECUTE getNextNumber @strTable = '[tblMailKategorien]', @strField = '[MailKategorieID]', @intClientID = 6, @intYear = 0, @boolIsNumber = 0", conn, 0))
        End Using
    End Sub
End Class
