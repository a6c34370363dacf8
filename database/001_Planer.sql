-- 001_Planer: tables, views, functions and procedures of the staff/request planner (columns as the planner's SQL uses them).
-- tblFieldValue, tblCynerenClientActual and tblYear are shared with 003 and come from its schema file.

IF OBJECT_ID(N'dbo.tblFehlzeiten') IS NULL
CREATE TABLE dbo.tblFehlzeiten (
    FehlzeitenID int NOT NULL,
    ClientID int NOT NULL,
    Fehlzeiten nvarchar(100) NULL,
    Farbe int NULL,
    HexFarbe nvarchar(9) NULL,
    Kurzbez nvarchar(10) NULL,
    bookEveryDay bit NULL,
    isAntragTyp bit NULL,
    Schnittstelle bit NULL -- 1: synchronised by an interface, the planner may not book or delete it
)
GO

IF OBJECT_ID(N'dbo.tblKalenderdetails') IS NULL
CREATE TABLE dbo.tblKalenderdetails (
    [Date] datetime NOT NULL PRIMARY KEY,
    MonthName nvarchar(20) NULL,
    KW int NULL,
    DayName nvarchar(20) NULL,
    Feiertag nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblHolidayCalendar') IS NULL
CREATE TABLE dbo.tblHolidayCalendar (
    Bundesland nvarchar(50) NULL,
    FerienVon datetime NULL,
    FerienBis datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblUser') IS NULL
CREATE TABLE dbo.tblUser (
    UserID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011's user pages insert without it
    NTUser nvarchar(100) NULL,
    LastClientID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblUserObjectAccess') IS NULL
CREATE TABLE dbo.tblUserObjectAccess (
    UserID int NOT NULL,
    ObjectID nvarchar(50) NOT NULL,
    Modus tinyint NULL -- 1: the user may only read the module (011 CheckIsModulLesend)
)
GO

IF OBJECT_ID(N'dbo.tbl Personaldaten') IS NULL
CREATE TABLE dbo.[tbl Personaldaten] (
    PersID int IDENTITY(1,1) NOT NULL, -- 011 (vw_Salden_Monatsstand, GetPersIDFromPersNr)
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Name nvarchar(100) NULL,
    Vorname nvarchar(100) NULL,
    EMail_geschaeftlich nvarchar(200) NULL,
    Löschen bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblPersonaldetails') IS NULL
CREATE TABLE dbo.tblPersonaldetails (
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    NTUser nvarchar(100) NULL,
    KolID int NULL,
    BetriebsID int NULL,
    VerwFachberID int NULL,
    Tätigkeit nvarchar(100) NULL,
    Kostenstelle nvarchar(50) NULL,
    Personengruppe nvarchar(50) NULL,
    Kommentar nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    PersSpecialSchalter nvarchar(20) NULL,
    Geburtstag datetime NULL,
    [beschäftigt seit] datetime NULL,
    Freisetzung datetime NULL,
    Euro decimal(18,4) NULL, -- the person's price (internal, external; a new person's empty price is saved as 0,0001)
    PersExtern decimal(18,4) NULL,
    Urlaubsanspruch float NULL,
    Resturlaub float NULL,
    ÜStdVortrag float NULL,
    RessourceNr int NULL -- the person's Telematik-Nr. (011's Einsatzmanager finds the driver by it)
)
GO

IF OBJECT_ID(N'dbo.tblBetriebszweige') IS NULL
CREATE TABLE dbo.tblBetriebszweige (
    BetriebsID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011's lookup editors insert without it
    ClientID int NOT NULL,
    NameVorname nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblPersonalKolonne') IS NULL
CREATE TABLE dbo.tblPersonalKolonne (
    KolID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011's lookup editors insert without it
    ClientID int NOT NULL,
    Kolonne nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblVerwFachbereiche') IS NULL
CREATE TABLE dbo.tblVerwFachbereiche (
    VerwFachberID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011's lookup editors insert without it
    ClientID int NOT NULL,
    VerwFachberBeschreib nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblArbeitszeitTypPersNr') IS NULL
CREATE TABLE dbo.tblArbeitszeitTypPersNr (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011 (MainPage_Personaldaten, the working-time bookings)
    PersNr nvarchar(20) NOT NULL,
    ClientID int NULL,
    Datum datetime NOT NULL,
    TypID int NULL, -- working-time type; NULL or 0: a free day
    NettoStd float NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Leistungsbereiche') IS NULL
CREATE TABLE dbo.[tbl Leistungsbereiche] (
    LBID int NULL, -- 003 GetValues.GetLBIDByProbNr
    ProbNr int NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Leistungsbereich nvarchar(100) NULL,
    Besonderheiten int NULL -- tblFehlzeiten.FehlzeitenID of an absence area (7: Rufbereitschaft), else 0/NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Nachkalkulation') IS NULL
CREATE TABLE dbo.[tbl Nachkalkulation] (
    [Blatt Nr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    ProbNr int NULL,
    Datum datetime NULL,
    [TimeStamp] datetime NULL,
    Benutzer nvarchar(100) NULL,
    Antrag bit NULL, -- 1: a request (Antragsplaner / deputy), shown in the open requests
    Bemerkung nvarchar(255) NULL,
    [NK-Abschnitt] nvarchar(255) NULL -- the section's name ([tbl NK Abschnitte].Abschnitt; 011 Orte's statistics)
)
GO

IF OBJECT_ID(N'dbo.tbl Nachk Personal') IS NULL
CREATE TABLE dbo.[tbl Nachk Personal] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Name nvarchar(20) NULL,
    Std float NULL,
    von datetime NULL,
    SchichtID int NULL,
    KrankFlag int NULL, -- answer to the 42-sick-days question: 1 yes, 2 no
    WegegeldID int NULL -- travel allowance booked (003 GetValues.getWegegeldID)
)
GO

-- Day reports as 011's operations pages write and read them (005's views read them too): the order, the read-in run
-- and the cost sums.
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachkalkulation' AND COLUMN_NAME = N'AuftrErinnID')
ALTER TABLE dbo.[tbl Nachkalkulation] ADD AuftrErinnID int NULL, NKAbschnittID int NULL, LBID int NULL, KalkID int NULL,
    EinleseVorgang nvarchar(255) NULL, [User] nvarchar(255) NULL, PersonalEuro decimal(18,2) NULL, MaterialEuro decimal(18,2) NULL,
    FremdEuro decimal(18,2) NULL, MTWEuro decimal(18,2) NULL, UniEuro decimal(18,2) NULL, LKWEuro decimal(18,2) NULL,
    VerwHauhsID int NULL, [erstellt von] nvarchar(20) NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachk Personal' AND COLUMN_NAME = N'bis')
ALTER TABLE dbo.[tbl Nachk Personal] ADD bis datetime NULL, Pause float NULL, GesamtPersonal decimal(18,2) NULL, Euro decimal(18,2) NULL,
    Zuschläge decimal(18,2) NULL, Zuschlagsstunden float NULL, KM float NULL
GO

IF OBJECT_ID(N'dbo.tblBesonderheiten') IS NULL
CREATE TABLE dbo.tblBesonderheiten (
    BesonderheitenID int NOT NULL,
    ClientID int NOT NULL,
    Besonderheiten nvarchar(100) NULL,
    Typ nvarchar(50) NULL, -- 'Fehlzeit': counts no hours on public holidays
    ohneLohnFortz bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblLohnzuschläge') IS NULL
CREATE TABLE dbo.[tblLohnzuschläge] (
    LohnzuschlagID int IDENTITY(1,1) NOT NULL PRIMARY KEY, -- 011's Lohnzuschläge page (Mod_Save.SaveData) inserts without it
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Lohnzuschlag nvarchar(100) NULL,
    ÜStdAbfeiern nvarchar(50) NULL
)
GO

IF OBJECT_ID(N'dbo.tblNachkLohnzuschläge') IS NULL
CREATE TABLE dbo.[tblNachkLohnzuschläge] (
    ID int NOT NULL, -- [tbl Nachk Personal].ID
    Lohnzuschlag int NOT NULL,
    InklUmgZuschläge float NULL
)
GO

IF OBJECT_ID(N'dbo.tblSchichtBeschreib') IS NULL
CREATE TABLE dbo.tblSchichtBeschreib (
    SchichtID int NOT NULL,
    ClientID int NOT NULL,
    Schichtbeschreibung nvarchar(100) NULL,
    Farbe int NULL,
    Kurzbez nvarchar(10) NULL,
    SchichtAktiv1 bit NULL,
    SchichtAktiv2 bit NULL,
    SchichtAktiv3 bit NULL,
    SchichtAktiv4 bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblSchichtTermine') IS NULL
CREATE TABLE dbo.tblSchichtTermine (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Name nvarchar(20) NOT NULL, -- Pers Nr
    Tag datetime NOT NULL,
    Level int NULL,
    Schichtbeschreibung int NULL, -- tblSchichtBeschreib.SchichtID
    PlanArt int NULL
)
GO

-- Months whose payroll is closed (Check_Lohn_Erledigt); PersNr NULL closes the month for everyone.
IF OBJECT_ID(N'dbo.tblLohnErledigt') IS NULL
CREATE TABLE dbo.tblLohnErledigt (
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Monat int NOT NULL,
    PersNr nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.vw_Personaldaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Personaldaten AS
SELECT p.[Pers Nr] AS PersNr, p.ClientID, p.[Year], p.Name, p.Vorname, p.EMail_geschaeftlich, p.EMail_geschaeftlich AS EMail, p.Löschen, d.NTUser, u.UserID,
    p.PersID, p.Name + N'', '' + p.Vorname AS NameVorname, ISNULL(p.Löschen, 0) AS IsDeleted, d.Personengruppe, d.KolID, d.BetriebsID,
    p.Vorname + N'' '' + p.Name AS VorNam, p.[Year] - YEAR(d.Geburtstag) AS [Alter],
    ISNULL(d.[beschäftigt seit], ''19000101'') AS GültigVon, ISNULL(d.Freisetzung, ''99991231'') AS GültigBis, d.Euro, d.PersExtern, d.RessourceNr
FROM dbo.[tbl Personaldaten] p
    LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
    LEFT JOIN dbo.tblUser u ON u.NTUser = d.NTUser')
GO

-- Target hours per person and day (working-time types of tblArbeitszeitTypPersNr).
IF OBJECT_ID(N'dbo.vw_Arbeitszeiten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Arbeitszeiten AS
SELECT k.[Date], a.PersNr, p.ClientID, p.[Year], ISNULL(a.NettoStd, 0) AS NettoStd, ISNULL(k.Feiertag, '''') AS Feiertag, ISNULL(p.Löschen, 0) AS Löschen
FROM dbo.tblArbeitszeitTypPersNr a
    INNER JOIN dbo.tblKalenderdetails k ON k.[Date] = a.Datum
    INNER JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = a.PersNr AND p.[Year] = YEAR(a.Datum) AND (a.ClientID IS NULL OR a.ClientID = p.ClientID)')
GO

-- vw_TagesSalden (the running leave and overtime balances) comes with 011_ValtaRel_3_Planen.sql, from the carry-over
-- table and the planner bookings 011 keeps there.

-- 1 while the payroll of the month of @Datum is open for the person, 0 once it is closed.
IF OBJECT_ID(N'dbo.Check_Lohn_Erledigt') IS NOT NULL DROP FUNCTION dbo.Check_Lohn_Erledigt
GO
CREATE FUNCTION dbo.Check_Lohn_Erledigt (@ClientID int, @PersNr nvarchar(20), @Datum datetime)
RETURNS bit
AS
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.tblLohnErledigt WHERE ClientID = @ClientID AND [Year] = YEAR(@Datum) AND Monat = MONTH(@Datum)
               AND (PersNr IS NULL OR PersNr = @PersNr))
        RETURN 0
    RETURN 1
END
GO

-- 1 when the performance area is an absence or standby (Besonderheiten set), 0 for a daily report.
IF OBJECT_ID(N'dbo.isFehlZeitOrRB') IS NOT NULL DROP FUNCTION dbo.isFehlZeitOrRB
GO
CREATE FUNCTION dbo.isFehlZeitOrRB (@ProbNr int, @ClientID int, @Year int)
RETURNS int
AS
BEGIN
    IF EXISTS (SELECT 1 FROM dbo.[tbl Leistungsbereiche] WHERE ProbNr = @ProbNr AND ClientID = @ClientID AND [Year] = @Year
               AND ISNULL(Besonderheiten, 0) <> 0)
        RETURN 1
    RETURN 0
END
GO

-- PW_login_adv / PW_set (login and password change) come with 011_ValtaRel.sql, shared with 003/011.

-- Balances of one absence type for one person into tblOptionals_<client> (2 leave, 3 overtime,
-- 12 flexitime, 1 sickness, 14 special leave), counted up to @DateTo (default: end of the year), requests included;
-- leave and overtime start from the carry-over in tblÜberstundenVorjahr (created in 011_ValtaRel_3_Planen.sql).
IF OBJECT_ID(N'dbo.Planer_updateTblOptionals') IS NOT NULL DROP PROCEDURE dbo.Planer_updateTblOptionals
GO
CREATE PROCEDURE dbo.Planer_updateTblOptionals @FehlID int, @PersNr nvarchar(20), @ClientID int, @Year int, @DateTo datetime = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Table nvarchar(100) = N'tblOptionals_' + CAST(@ClientID AS nvarchar(20))
    IF OBJECT_ID(@Table) IS NULL OR @FehlID < 0 RETURN 0
    DECLARE @YearEnd datetime = DATEFROMPARTS(@Year, 12, 31)
    IF @DateTo IS NULL SET @DateTo = @YearEnd
    DECLARE @TageJahr float, @TageDat float, @TageAlle float, @StdJahr float, @StdDat float, @Max float, @Vortrag float, @Set nvarchar(max)
    SELECT @TageJahr = SUM(IIF(n.Datum <= @YearEnd, 1, 0)), @TageDat = SUM(IIF(n.Datum <= @DateTo, 1, 0)), @TageAlle = COUNT(*),
           @StdJahr = SUM(IIF(n.Datum <= @YearEnd, np.Std, 0)), @StdDat = SUM(IIF(n.Datum <= @DateTo, np.Std, 0))
    FROM dbo.[tbl Nachkalkulation] n
        INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
    WHERE np.Name = @PersNr AND n.ClientID = @ClientID AND n.Datum >= DATEFROMPARTS(@Year, 1, 1) AND l.Besonderheiten = @FehlID
    SELECT @Max = ISNULL(Urlaubsanspruch, 0) FROM dbo.tblPersonaldetails WHERE [Pers Nr] = @PersNr AND ClientID = @ClientID AND [Year] = @Year
    SELECT @Max = ISNULL(@Max, 0) + ISNULL(SUM(UTage), 0), @Vortrag = ISNULL(SUM(ÜStd), 0)
    FROM dbo.[tblÜberstundenVorjahr] WHERE [Name] = @PersNr AND ClientID = @ClientID AND [Year] = @Year
    SELECT @TageJahr = ISNULL(@TageJahr, 0), @TageDat = ISNULL(@TageDat, 0), @TageAlle = ISNULL(@TageAlle, 0),
           @StdJahr = ISNULL(@StdJahr, 0), @StdDat = ISNULL(@StdDat, 0), @Max = ISNULL(@Max, 0), @Vortrag = ISNULL(@Vortrag, 0)
    SET @Set = CASE @FehlID
        WHEN 2 THEN N'UTage_Max = ' + STR(@Max, 10, 2) + N', UTageRest_Jahr = ' + STR(@Max - @TageJahr, 10, 2)
                  + N', UTageRest_Alle = ' + STR(@Max - @TageAlle, 10, 2) + N', UTageRest_Dat = ' + STR(@Max - @TageDat, 10, 2)
        WHEN 3 THEN N'ÜStd_Vortrag = ' + STR(@Vortrag, 10, 2) + N', ÜStdRest_Jahr = ' + STR(@Vortrag - @StdJahr, 10, 2)
                  + N', ÜStdRest_Dat = ' + STR(@Vortrag - @StdDat, 10, 2)
        WHEN 12 THEN N'GZ_Std_Jahr = ' + STR(@StdJahr, 10, 2) + N', GZ_Std_Dat = ' + STR(@StdDat, 10, 2)
        WHEN 1 THEN N'K_Tage_Jahr = ' + STR(@TageJahr, 10, 2) + N', K_Std_Dat = ' + STR(@StdDat, 10, 2)
        WHEN 14 THEN N'SU_Tage_Jahr = ' + STR(@TageJahr, 10, 2) END
    IF @Set IS NULL RETURN 0
    SET @Set = N'UPDATE dbo.' + @Table + N' SET ' + @Set + N' WHERE [Pers Nr] = @p'
    EXEC sp_executesql @Set, N'@p nvarchar(20)', @p = @PersNr
    RETURN 0
END
GO

-- All balances of all persons of the client for @Year, counted up to @DateTo.
IF OBJECT_ID(N'dbo.Planer_fillTblOptionals') IS NOT NULL DROP PROCEDURE dbo.Planer_fillTblOptionals
GO
CREATE PROCEDURE dbo.Planer_fillTblOptionals @lngClientID int, @intYear int, @DateTo datetime = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @PersNr nvarchar(20) = N''
    WHILE 1 = 1
    BEGIN
        SET @PersNr = (SELECT MIN([Pers Nr]) FROM dbo.tblPersonaldetails WHERE ClientID = @lngClientID AND [Year] = @intYear AND [Pers Nr] > @PersNr)
        IF @PersNr IS NULL BREAK
        EXEC dbo.Planer_updateTblOptionals 2, @PersNr, @lngClientID, @intYear, @DateTo
        EXEC dbo.Planer_updateTblOptionals 3, @PersNr, @lngClientID, @intYear, @DateTo
        EXEC dbo.Planer_updateTblOptionals 12, @PersNr, @lngClientID, @intYear, @DateTo
        EXEC dbo.Planer_updateTblOptionals 1, @PersNr, @lngClientID, @intYear, @DateTo
        EXEC dbo.Planer_updateTblOptionals 14, @PersNr, @lngClientID, @intYear, @DateTo
    END
    RETURN 0
END
GO

-- tblOptionals_<client>: one row per person of the current year with the fixed columns, then the
-- balances up to today. Column order: the planner's option menu groups end at WD_Gebiet,
-- UTageRest_Dat, ÜStdRest_Dat, GZ_Std_Dat and K_Std_Dat; the rest go to "Sonstiges".
IF OBJECT_ID(N'dbo.Planer_CreateTblOptionals') IS NOT NULL DROP PROCEDURE dbo.Planer_CreateTblOptionals
GO
CREATE PROCEDURE dbo.Planer_CreateTblOptionals @lngClientID int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Table nvarchar(100) = N'tblOptionals_' + CAST(@lngClientID AS nvarchar(20))
    DECLARE @Year int = YEAR(GETDATE())
    DECLARE @Today datetime = CAST(GETDATE() AS date)
    DECLARE @SQL nvarchar(max)
    IF OBJECT_ID(@Table) IS NOT NULL EXEC(N'DROP TABLE dbo.' + @Table)
    SET @SQL = N'CREATE TABLE dbo.' + @Table + N' ([Pers Nr] nvarchar(20) NOT NULL, Name nvarchar(200) NULL,
        Kolonne nvarchar(100) NULL, Betriebszweig nvarchar(100) NULL, Tätigkeit nvarchar(100) NULL, Kostenstelle nvarchar(50) NULL,
        Gruppe nvarchar(50) NULL, Kommentar nvarchar(255) NULL, WD_Gebiet nvarchar(100) NULL,
        UTage_Max float NULL, UTageRest_Jahr float NULL, UTageRest_Alle float NULL, UTageRest_Dat float NULL,
        ÜStd_Vortrag float NULL, ÜStdRest_Jahr float NULL, ÜStdRest_Dat float NULL,
        GZ_Std_Jahr float NULL, GZ_Std_Dat float NULL, K_Tage_Jahr float NULL, K_Std_Dat float NULL, SU_Tage_Jahr float NULL)'
    EXEC(@SQL)
    SET @SQL = N'INSERT INTO dbo.' + @Table + N' ([Pers Nr], Name, Kolonne, Betriebszweig, Tätigkeit, Kostenstelle, Gruppe, Kommentar, WD_Gebiet)
        SELECT p.[Pers Nr], p.Name + '' '' + p.Vorname, k.Kolonne, b.NameVorname, d.Tätigkeit, d.Kostenstelle, d.Personengruppe, d.Kommentar, v.VerwFachberBeschreib
        FROM dbo.[tbl Personaldaten] p
            INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
            LEFT JOIN dbo.tblPersonalKolonne k ON k.KolID = d.KolID AND k.ClientID = p.ClientID
            LEFT JOIN dbo.tblBetriebszweige b ON b.BetriebsID = d.BetriebsID AND b.ClientID = p.ClientID
            LEFT JOIN dbo.tblVerwFachbereiche v ON v.VerwFachberID = d.VerwFachberID AND v.ClientID = p.ClientID
        WHERE p.ClientID = @c AND p.[Year] = @y AND ISNULL(p.Löschen, 0) = 0 AND ISNULL(d.Personengruppe, '''') <> ''Außer Dienst'''
    EXEC sp_executesql @SQL, N'@c int, @y int', @c = @lngClientID, @y = @Year
    EXEC dbo.Planer_fillTblOptionals @lngClientID, @Year, @Today
    RETURN 0
END
GO

-- Takes a person's absences off one day: the person's rows on that day's sheets of absence areas (Besonderheiten
-- other than 0 and 7, standby), and those of the sheets that are left without a row; other day reports stay.
IF OBJECT_ID(N'dbo.Planer_FehlzeitEntfernen') IS NOT NULL DROP PROCEDURE dbo.Planer_FehlzeitEntfernen
GO
CREATE PROCEDURE dbo.Planer_FehlzeitEntfernen @PersNr nvarchar(20), @ClientID int, @Tag datetime
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Berichte TABLE ([Blatt Nr] int PRIMARY KEY)
    INSERT INTO @Berichte SELECT DISTINCT n.[Blatt Nr] FROM dbo.[tbl Nachkalkulation] n
        INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
    WHERE np.Name = @PersNr AND n.ClientID = @ClientID AND n.Datum = @Tag AND ISNULL(l.Besonderheiten, 0) NOT IN (0, 7)
    DELETE FROM dbo.[tbl Nachk Personal] WHERE Name = @PersNr AND [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte)
    DELETE FROM dbo.[tbl Nachkalkulation] WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte)
        AND NOT EXISTS (SELECT 1 FROM dbo.[tbl Nachk Personal] np WHERE np.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr])
END
GO

-- Books absence type @PARlngFehlzeitID for a person on every working day from/to (either order):
-- one sheet in [tbl Nachkalkulation] (the type's performance area) with one [tbl Nachk Personal]
-- row holding the day's target hours (from 00:00, bis after those hours); an absence already on that day is replaced.
-- Return: 0 booked, 5 no performance area for the type, 9 synchronised type, 8 no working time in
-- the range, 1 a request of another type is on one of the days, 7 more than 42 sick days (ask first).
IF OBJECT_ID(N'dbo.Planer_PP_Buchen') IS NOT NULL DROP PROCEDURE dbo.Planer_PP_Buchen
GO
CREATE PROCEDURE dbo.Planer_PP_Buchen @PARstrPersNr nvarchar(20), @PARlngClientID int, @PARlngFehlzeitID int, @PARstrUsername nvarchar(100),
    @PARdateVon datetime, @PARdateBis datetime, @PARintFlagKrankheit int = 0, @PARintAntrag int = 0, @PARstrBemerkung nvarchar(255) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Von datetime = IIF(@PARdateVon <= @PARdateBis, @PARdateVon, @PARdateBis)
    DECLARE @Bis datetime = IIF(@PARdateVon <= @PARdateBis, @PARdateBis, @PARdateVon)
    DECLARE @Year int = YEAR(@Von), @ProbNr int, @EveryDay bit, @Tag datetime, @Std float, @Frei int, @Blatt int, @Anzahl int = 0
    IF EXISTS (SELECT 1 FROM dbo.tblFehlzeiten WHERE FehlzeitenID = @PARlngFehlzeitID AND ClientID = @PARlngClientID AND Schnittstelle = 1) RETURN 9
    SELECT TOP (1) @ProbNr = ProbNr FROM dbo.[tbl Leistungsbereiche] WHERE ClientID = @PARlngClientID AND [Year] = @Year AND Besonderheiten = @PARlngFehlzeitID
    IF @ProbNr IS NULL RETURN 5
    SELECT @EveryDay = ISNULL(bookEveryDay, 0) FROM dbo.tblFehlzeiten WHERE FehlzeitenID = @PARlngFehlzeitID AND ClientID = @PARlngClientID
    IF EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                   INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
               WHERE np.Name = @PARstrPersNr AND n.ClientID = @PARlngClientID AND n.Datum BETWEEN @Von AND @Bis AND n.Antrag = 1
                     AND l.Besonderheiten <> @PARlngFehlzeitID)
        RETURN 1
    IF @PARlngFehlzeitID = 1 AND ISNULL(@PARintFlagKrankheit, 0) = 0
        AND (SELECT COUNT(*) FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                 INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
             WHERE np.Name = @PARstrPersNr AND n.ClientID = @PARlngClientID AND n.[Year] = @Year AND l.Besonderheiten = 1
                   AND NOT n.Datum BETWEEN @Von AND @Bis) + DATEDIFF(day, @Von, @Bis) + 1 > 42
        RETURN 7
    SET @Tag = @Von
    WHILE @Tag <= @Bis
    BEGIN
        SELECT @Std = NULL, @Frei = NULL
        SELECT @Std = ISNULL(a.NettoStd, 0), @Frei = IIF(ISNULL(a.TypID, 0) = 0 OR ISNULL(k.Feiertag, '') <> '', 1, 0)
        FROM dbo.tblArbeitszeitTypPersNr a LEFT JOIN dbo.tblKalenderdetails k ON k.[Date] = a.Datum
        WHERE a.PersNr = @PARstrPersNr AND a.Datum = @Tag AND (a.ClientID IS NULL OR a.ClientID = @PARlngClientID)
        IF @EveryDay = 1 OR (@Frei = 0)
        BEGIN
            EXEC dbo.Planer_FehlzeitEntfernen @PARstrPersNr, @PARlngClientID, @Tag
            INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, [TimeStamp], Benutzer, Antrag, Bemerkung)
            VALUES (@PARlngClientID, @Year, @ProbNr, @Tag, GETDATE(), @PARstrUsername, @PARintAntrag, @PARstrBemerkung)
            SET @Blatt = SCOPE_IDENTITY()
            INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis, KrankFlag)
            VALUES (@Blatt, @PARstrPersNr, ISNULL(@Std, 0), @Tag, DATEADD(minute, ROUND(ISNULL(@Std, 0) * 60, 0), @Tag), @PARintFlagKrankheit)
            SET @Anzahl = @Anzahl + 1
        END
        SET @Tag = DATEADD(day, 1, @Tag)
    END
    IF @Anzahl = 0 RETURN 8
    RETURN 0
END
GO

-- A request (Antragsplaner, or a booking with a deputy): booked like Planer_PP_Buchen, marked as request.
IF OBJECT_ID(N'dbo.Planer_Antrag_buchen') IS NOT NULL DROP PROCEDURE dbo.Planer_Antrag_buchen
GO
CREATE PROCEDURE dbo.Planer_Antrag_buchen @PARstrPersNr nvarchar(20), @PARlngClientID int, @PARlngFehlzeitID int, @PARstrUsername nvarchar(100),
    @PARdateVon datetime, @PARdateBis datetime, @PARintFlagKrankheit int = 0, @PARstrStellvertreter nvarchar(255) = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @ret int
    EXEC @ret = dbo.Planer_PP_Buchen @PARstrPersNr, @PARlngClientID, @PARlngFehlzeitID, @PARstrUsername, @PARdateVon, @PARdateBis,
        @PARintFlagKrankheit, 1, @PARstrStellvertreter
    RETURN @ret
END
GO

-- Deletes the absences of a person on one day. Return: 0 deleted, 9 synchronised type, 2 a wage surcharge is booked on it.
IF OBJECT_ID(N'dbo.Planer_deleteEntry') IS NOT NULL DROP PROCEDURE dbo.Planer_deleteEntry
GO
CREATE PROCEDURE dbo.Planer_deleteEntry @PARaktdate datetime, @PARstrPersNr nvarchar(20), @PARlngClientID int
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                   INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
                   INNER JOIN dbo.tblFehlzeiten f ON f.FehlzeitenID = l.Besonderheiten AND f.ClientID = n.ClientID
               WHERE np.Name = @PARstrPersNr AND n.ClientID = @PARlngClientID AND n.Datum = @PARaktdate AND f.Schnittstelle = 1)
        RETURN 9
    IF EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                   INNER JOIN dbo.[tblNachkLohnzuschläge] z ON z.ID = np.ID
                   INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
               WHERE np.Name = @PARstrPersNr AND n.ClientID = @PARlngClientID AND n.Datum = @PARaktdate AND ISNULL(l.Besonderheiten, 0) <> 0)
        RETURN 2
    EXEC dbo.Planer_FehlzeitEntfernen @PARstrPersNr, @PARlngClientID, @PARaktdate
    RETURN 0
END
GO

-- Open requests per person, month and type: name, number of days, period, Pers Nr, first day (yyyy-mm-dd), month.
IF OBJECT_ID(N'dbo.Planer_GetAntraege') IS NOT NULL DROP PROCEDURE dbo.Planer_GetAntraege
GO
CREATE PROCEDURE dbo.Planer_GetAntraege @lngClientID int, @intYear int, @KolID int = NULL
AS
BEGIN
    SET NOCOUNT ON
    SELECT p.Name + ' ' + p.Vorname + ' (' + f.Kurzbez + ')' AS Name, CAST(COUNT(*) AS nvarchar(10)) + ' Tag(e)' AS Anzahl,
           CONVERT(nvarchar(10), MIN(n.Datum), 104) + IIF(MAX(n.Datum) > MIN(n.Datum), ' - ' + CONVERT(nvarchar(10), MAX(n.Datum), 104), '') AS Zeitraum,
           np.Name AS PersNr, CONVERT(nvarchar(10), MIN(n.Datum), 23) AS Datum, MONTH(MIN(n.Datum)) AS Monat
    FROM dbo.[tbl Nachkalkulation] n
        INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
        INNER JOIN dbo.tblFehlzeiten f ON f.FehlzeitenID = l.Besonderheiten AND f.ClientID = n.ClientID
        INNER JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = np.Name AND p.ClientID = n.ClientID AND p.[Year] = n.[Year]
        LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = np.Name AND d.ClientID = n.ClientID AND d.[Year] = n.[Year]
    WHERE n.ClientID = @lngClientID AND n.[Year] = @intYear AND n.Antrag = 1 AND (@KolID IS NULL OR d.KolID = @KolID)
    GROUP BY p.Name, p.Vorname, f.Kurzbez, np.Name, MONTH(n.Datum)
    ORDER BY MIN(n.Datum)
END
GO
