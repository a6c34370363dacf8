-- 011_ValtaRel planning ("Planen": Arbeitszeiten 121, Rahmenarbeitszeiten 130, Antragsplanung 122, Schichtplanung 120,
-- Personalplanung 77, Zeiterfassung 101, Urlaub und Überstunden 197): time models, their bookings per person and day,
-- the bookings view and the per-client/year source views of the planning grid, the booking, check and wage procedures,
-- and the leave/overtime balances. Persons, absences and daily reports are 001_Planer.sql's tables.

-- Columns 011's planning reads on 001's tables (the calendar's KWYear, Month and Quarter: 011_ValtaRel.sql).
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblHolidayCalendar' AND COLUMN_NAME = N'Ferien')
    ALTER TABLE dbo.tblHolidayCalendar ADD Ferien nvarchar(100) NULL
GO
-- Daily report times: the time clock's own from/to before a correction (bis is added in 011_ValtaRel_2_Betrieb.sql).
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachk Personal' AND COLUMN_NAME = N'oldvon')
    ALTER TABLE dbo.[tbl Nachk Personal] ADD oldvon datetime NULL, oldbis datetime NULL
GO

-- Working-time models (Zeitmodelle); times of day on the base date 30.12.1899, Deleted = deactivated.
IF OBJECT_ID(N'dbo.tblArbeitszeitTyp') IS NULL
CREATE TABLE dbo.tblArbeitszeitTyp (
    TypID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Typ nvarchar(100) NULL,
    UhrzeitVon datetime NULL,
    UhrzeitBis datetime NULL,
    NettoStd float NULL,
    Pause float NULL,
    Farbe int NULL,
    HexFarbe nvarchar(9) NULL,
    Deleted bit NOT NULL DEFAULT 0,
    [Timestamp] datetime NULL,
    UserID int NULL
)
GO

-- Frame-time models (Rahmenarbeitszeiten) and their days per person.
IF OBJECT_ID(N'dbo.tblRahmenZeitTyp') IS NULL
CREATE TABLE dbo.tblRahmenZeitTyp (
    TypID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Typ nvarchar(100) NULL,
    UhrzeitVon datetime NULL,
    UhrzeitBis datetime NULL,
    NettoStd float NULL,
    Pause float NULL,
    Farbe int NULL,
    HexFarbe nvarchar(9) NULL,
    [Timestamp] datetime NULL,
    UserID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblRahmenzeitTypPersNr') IS NULL
CREATE TABLE dbo.tblRahmenzeitTypPersNr (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PersNr nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    Datum datetime NOT NULL,
    TypID int NULL
)
GO

-- Time shifts (summer/winter time): hours added to the working times between BeginnDatum and EndeDatum.
IF OBJECT_ID(N'dbo.tblArbeitszeitUmstellung') IS NULL
CREATE TABLE dbo.tblArbeitszeitUmstellung (
    WinterzeitID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VonDatum nvarchar(5) NULL,
    BisDatum nvarchar(5) NULL,
    BeginnDatum datetime NULL,
    EndeDatum datetime NULL,
    Verschiebung float NULL
)
GO

-- Bookings the booking procedures refused (PlanerArt as vw_Planer_Buchungen); UserID 0: found by AZ_Check/RAZ_Check.
IF OBJECT_ID(N'dbo.tblPlanerError') IS NULL
CREATE TABLE dbo.tblPlanerError (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NULL,
    PlanerArt nvarchar(50) NULL,
    ClientID int NULL,
    PersNr nvarchar(20) NULL,
    Datum datetime NULL,
    Fehlermeldung nvarchar(255) NULL,
    [Timestamp] datetime NULL
)
GO

-- Leave days and overtime carried over from the previous year (isAutoUebernahme 1) or corrected by hand; Name = Pers Nr.
IF OBJECT_ID(N'dbo.tblÜberstundenVorjahr') IS NULL
CREATE TABLE dbo.[tblÜberstundenVorjahr] (
    ÜID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    UTage float NULL,
    ÜStd float NULL,
    Bemerkung nvarchar(255) NULL,
    isAutoUebernahme bit NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Corrections of time-clock stamps (by transponder): the old stamp, the new one, who changed it when.
IF OBJECT_ID(N'dbo.tblPZEKorrektur') IS NULL
CREATE TABLE dbo.tblPZEKorrektur (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Transponder nvarchar(50) NULL,
    OldKennung nvarchar(50) NULL,
    OldDateTime datetime NULL,
    NewDateTime datetime NULL,
    ChangeUser nvarchar(100) NULL,
    ChangeTime datetime NULL
)
GO

-- Persons to copy a model to (SubPage_Arbeitszeiten_Kopieren).
IF TYPE_ID(N'dbo.tblt_AZ_PersNr') IS NULL
CREATE TYPE dbo.tblt_AZ_PersNr AS TABLE (persNr nvarchar(50) NOT NULL, clientId int NOT NULL)
GO

-- Hours between two times (bis before von: across midnight).
IF OBJECT_ID(N'dbo.returnDeciStd') IS NOT NULL DROP FUNCTION dbo.returnDeciStd
GO
CREATE FUNCTION dbo.returnDeciStd (@von datetime, @bis datetime)
RETURNS float
AS
BEGIN
    DECLARE @Minuten int = DATEDIFF(minute, @von, @bis)
    IF @Minuten < 0 SET @Minuten = @Minuten + 1440
    RETURN ROUND(@Minuten / 60.0, 4)
END
GO

-- Working time per person and day (001's columns, and the model's times and pause).
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'vw_Arbeitszeiten' AND COLUMN_NAME = N'TypID')
EXEC(N'ALTER VIEW dbo.vw_Arbeitszeiten AS
SELECT k.[Date], a.PersNr, p.ClientID, p.[Year], ISNULL(a.NettoStd, t.NettoStd) AS NettoStd, k.Feiertag,
       ISNULL(p.Löschen, 0) AS Löschen, a.TypID, t.UhrzeitVon, t.UhrzeitBis, ISNULL(t.Pause, 0) AS Pause,
       ISNULL(p.Name, N'''') + N'' '' + ISNULL(p.Vorname, N'''') AS Nam, k.DayName, MONTH(k.[Date]) AS [Month]
FROM dbo.tblArbeitszeitTypPersNr a
    INNER JOIN dbo.tblKalenderdetails k ON k.[Date] = a.Datum
    INNER JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = a.PersNr AND p.[Year] = YEAR(a.Datum) AND (a.ClientID IS NULL OR a.ClientID = p.ClientID)
    LEFT JOIN dbo.tblArbeitszeitTyp t ON t.TypID = a.TypID')
GO

-- Every booking of the planning grids, one row per person and day (DS_PK: the value a source view's day cell holds).
-- PlanerArt: Personalplaner (absences), Anträge (requested absences), Arbeitszeit, Rahmenzeit, Schichtplaner, PZE
-- (the day's time-clock reports). KurzBez is the cell text, LangBez the cell info, Beschreibung2 a time shift in hours;
-- a shift's colour number (RRGGBB) is given as its hex colour too.
IF OBJECT_ID(N'dbo.vw_Planer_Buchungen') IS NOT NULL DROP VIEW dbo.vw_Planer_Buchungen
GO
CREATE VIEW dbo.vw_Planer_Buchungen AS
SELECT np.ID AS DS_PK, n.Datum, np.Name AS strPK, f.FehlzeitenID AS IntPK, f.Kurzbez AS KurzBez, ISNULL(f.Fehlzeiten, N'') AS LangBez,
       f.HexFarbe, ISNULL(f.Farbe, 0) AS Farbe, IIF(n.Antrag = 1, 122, 77) AS DBObjectID, n.Bemerkung AS Beschreibung, CAST(NULL AS nvarchar(50)) AS Beschreibung2,
       n.[Year], n.ClientID, IIF(n.Antrag = 1, N'Anträge', N'Personalplaner') AS PlanerArt, f.FehlzeitenID AS TypID
FROM dbo.[tbl Nachkalkulation] n
    INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
    INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
    INNER JOIN dbo.tblFehlzeiten f ON f.FehlzeitenID = l.Besonderheiten AND f.ClientID = n.ClientID
UNION ALL
SELECT a.ID, a.Datum, a.PersNr, ISNULL(a.TypID, 0), CAST(t.NettoStd AS nvarchar(10)),
       ISNULL(t.Typ + N' ' + CONVERT(nvarchar(5), t.UhrzeitVon, 108) + N' - ' + CONVERT(nvarchar(5), t.UhrzeitBis, 108), N''),
       t.HexFarbe, ISNULL(t.Farbe, 0), 121, CAST(NULL AS nvarchar(255)), CAST(u.Verschiebung AS nvarchar(50)),
       YEAR(a.Datum), a.ClientID, N'Arbeitszeit', a.TypID
FROM dbo.tblArbeitszeitTypPersNr a
    INNER JOIN dbo.tblArbeitszeitTyp t ON t.TypID = a.TypID
    LEFT JOIN dbo.tblArbeitszeitUmstellung u ON u.ClientID = a.ClientID AND a.Datum BETWEEN u.BeginnDatum AND u.EndeDatum
UNION ALL
SELECT r.ID, r.Datum, r.PersNr, ISNULL(r.TypID, 0), LEFT(t.Typ, 4),
       ISNULL(t.Typ + N' ' + CONVERT(nvarchar(5), t.UhrzeitVon, 108) + N' - ' + CONVERT(nvarchar(5), t.UhrzeitBis, 108), N''),
       t.HexFarbe, ISNULL(t.Farbe, 0), 130, NULL, NULL, YEAR(r.Datum), r.ClientID, N'Rahmenzeit', r.TypID
FROM dbo.tblRahmenzeitTypPersNr r
    INNER JOIN dbo.tblRahmenZeitTyp t ON t.TypID = r.TypID
UNION ALL
SELECT s.ID, s.Tag, s.Name, ISNULL(s.Schichtbeschreibung, 0), b.Kurzbez, ISNULL(b.Schichtbeschreibung, N''),
       N'#' + RIGHT(N'00000' + FORMAT(ISNULL(b.Farbe, 0) & 16777215, 'X'), 6), ISNULL(b.Farbe, 0), 120, NULL, NULL, YEAR(s.Tag), s.ClientID, N'Schichtplaner', s.Schichtbeschreibung
FROM dbo.tblSchichtTermine s
    INNER JOIN dbo.tblSchichtBeschreib b ON b.SchichtID = s.Schichtbeschreibung AND b.ClientID = s.ClientID
UNION ALL
SELECT MIN(np.ID), n.Datum, np.Name, MIN(n.[Blatt Nr]), CAST(ROUND(SUM(np.Std), 2) AS nvarchar(10)),
       CONVERT(nvarchar(5), MIN(np.von), 108) + N' - ' + CONVERT(nvarchar(5), MAX(np.bis), 108),
       N'#8e8e93', 0, 101, NULL, NULL, n.[Year], n.ClientID, N'PZE', 0
FROM dbo.[tbl Nachkalkulation] n
    INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
    INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
WHERE ISNULL(l.Besonderheiten, 0) = 0
GROUP BY n.Datum, np.Name, n.[Year], n.ClientID
GO

-- Makes a planning grid's source view vw_<Kuerzel>_Source_<client>_<year>: one row per person of the client and year
-- (PersNr first, Name, crew, branch, @Spalten, Year, ClientID), then one column per day of @YearKalender named
-- dd.MM.yyyy holding the DS_PK of that day's @PlanerArt booking in vw_Planer_Buchungen.
IF OBJECT_ID(N'dbo.Planer_create_vw_Source') IS NOT NULL DROP PROCEDURE dbo.Planer_create_vw_Source
GO
CREATE PROCEDURE dbo.Planer_create_vw_Source @Kuerzel nvarchar(10), @PlanerArt nvarchar(50), @YearKalender int, @YearBuchung int, @clientID int,
    @Spalten nvarchar(max) = N''
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @View nvarchar(128) = N'vw_' + @Kuerzel + N'_Source_' + CAST(@clientID AS nvarchar(20)) + N'_' + CAST(@YearKalender AS nvarchar(4))
    DECLARE @Tag datetime = DATEFROMPARTS(@YearKalender, 1, 1), @SQL nvarchar(max) = N''
    WHILE YEAR(@Tag) = @YearKalender
    BEGIN
        SET @SQL = @SQL + N', MAX(CASE WHEN b.Datum = ''' + CONVERT(nvarchar(8), @Tag, 112) + N''' THEN b.DS_PK END) AS [' + CONVERT(nvarchar(10), @Tag, 104) + N']'
        SET @Tag = DATEADD(day, 1, @Tag)
    END
    IF OBJECT_ID(@View) IS NOT NULL EXEC(N'DROP VIEW dbo.[' + @View + N']')
    SET @SQL = N'CREATE VIEW dbo.[' + @View + N'] AS
SELECT p.[Pers Nr] AS PersNr, p.Name + N'', '' + p.Vorname AS Name, MAX(k.Kolonne) AS Kolonne, MAX(bz.NameVorname) AS Betriebszweig' + @Spalten + N',
       p.[Year], p.ClientID' + @SQL + N'
FROM dbo.[tbl Personaldaten] p
    LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
    LEFT JOIN dbo.tblPersonalKolonne k ON k.KolID = d.KolID AND k.ClientID = p.ClientID
    LEFT JOIN dbo.tblBetriebszweige bz ON bz.BetriebsID = d.BetriebsID AND bz.ClientID = p.ClientID
    LEFT JOIN dbo.vw_Planer_Buchungen b ON b.strPK = p.[Pers Nr] AND b.ClientID = p.ClientID AND b.[Year] = ' + CAST(@YearBuchung AS nvarchar(4)) + N'
        AND b.PlanerArt = N''' + @PlanerArt + N'''
WHERE p.ClientID = ' + CAST(@clientID AS nvarchar(20)) + N' AND p.[Year] = ' + CAST(@YearKalender AS nvarchar(4)) + N'
    AND ISNULL(p.Löschen, 0) = 0 AND ISNULL(d.Personengruppe, N'''') <> N''Außer Dienst''
GROUP BY p.[Pers Nr], p.Name, p.Vorname, p.[Year], p.ClientID'
    EXEC(@SQL)
END
GO

-- Personalplanung (77): absences, with the leave entitlement plus carry-over (tblÜberstundenVorjahr) and the sick days of the booking year.
IF OBJECT_ID(N'dbo.PP_create_vw_Source') IS NOT NULL DROP PROCEDURE dbo.PP_create_vw_Source
GO
CREATE PROCEDURE dbo.PP_create_vw_Source @YearKalender int, @YearBuchung int, @clientID int
AS
BEGIN
    SET NOCOUNT ON
    EXEC dbo.Planer_create_vw_Source N'PP', N'Personalplaner', @YearKalender, @YearBuchung, @clientID,
        N', MAX(ISNULL(d.Urlaubsanspruch, 0))
        + (SELECT ISNULL(SUM(v.UTage), 0) FROM dbo.[tblÜberstundenVorjahr] v WHERE v.[Name] = p.[Pers Nr] AND v.ClientID = p.ClientID AND v.[Year] = p.[Year]) AS UTage_Max, COUNT(CASE WHEN b.TypID = 1 THEN 1 END) AS KTage_Jahr'
END
GO

-- Schichtplanung (120): shifts.
IF OBJECT_ID(N'dbo.SP_create_vw_source') IS NOT NULL DROP PROCEDURE dbo.SP_create_vw_source
GO
CREATE PROCEDURE dbo.SP_create_vw_source @YearKalender int, @clientID int
AS
    EXEC dbo.Planer_create_vw_Source N'SP', N'Schichtplaner', @YearKalender, @YearKalender, @clientID
GO

-- Arbeitszeiten (121): working-time models.
IF OBJECT_ID(N'dbo.AZ_create_vw_source') IS NOT NULL DROP PROCEDURE dbo.AZ_create_vw_source
GO
CREATE PROCEDURE dbo.AZ_create_vw_source @YearKalender int, @clientID int
AS
    EXEC dbo.Planer_create_vw_Source N'AZ', N'Arbeitszeit', @YearKalender, @YearKalender, @clientID
GO

-- Antragsplanung (122): requested absences.
IF OBJECT_ID(N'dbo.AT_create_vw_source') IS NOT NULL DROP PROCEDURE dbo.AT_create_vw_source
GO
CREATE PROCEDURE dbo.AT_create_vw_source @YearKalender int, @clientID int
AS
    EXEC dbo.Planer_create_vw_Source N'AT', N'Anträge', @YearKalender, @YearKalender, @clientID
GO

-- Zeiterfassung (101): the days' time-clock reports.
IF OBJECT_ID(N'dbo.PZE_create_vw_source') IS NOT NULL DROP PROCEDURE dbo.PZE_create_vw_source
GO
CREATE PROCEDURE dbo.PZE_create_vw_source @YearKalender int, @clientID int
AS
    EXEC dbo.Planer_create_vw_Source N'PZE', N'PZE', @YearKalender, @YearKalender, @clientID
GO

-- Rahmenarbeitszeiten (130): frame-time models.
IF OBJECT_ID(N'dbo.RAZ_create_vw_source') IS NOT NULL DROP PROCEDURE dbo.RAZ_create_vw_source
GO
CREATE PROCEDURE dbo.RAZ_create_vw_source @YearKalender int, @clientID int
AS
    EXEC dbo.Planer_create_vw_Source N'RAZ', N'Rahmenzeit', @YearKalender, @YearKalender, @clientID
GO

-- Books the working-time model @intTypID for a person on every day from @datvonDatum to @datbisDatum (NULL: to the
-- year's end); @intboolDelete = 1 deletes the days' models instead; @copyFromPersNr copies that person's models (0: a
-- free day) from @datvonDatum to the year's end, and with @copyDatumTo repeats the days from/to up to @copyDatumTo.
-- A day whose month's payroll is closed (Check_Lohn_Erledigt) is refused unless @boolAdminMode, and the refusal written
-- to tblPlanerError.
-- Result, one row per day: ID, Datum (dd.MM.yyyy), PersNr, IntPK (TypID), KurzBez, LangBez, HexFarbe, DBObjectID,
-- Fehler (0 done, 1 refused), Beschreibung (the refusal), Beschreibung2 ('error' when refused); a booked day gets a new ID.
IF OBJECT_ID(N'dbo.AZ_Buchung') IS NOT NULL DROP PROCEDURE dbo.AZ_Buchung
GO
CREATE PROCEDURE dbo.AZ_Buchung @intClientID int, @intYear int, @strPerNr nvarchar(20), @datvonDatum datetime, @datbisDatum datetime = NULL,
    @intTypID int = NULL, @intUserID int = NULL, @boolAdminMode bit = 0, @intboolDelete int = 0, @copyFromPersNr nvarchar(20) = NULL,
    @copyDatumTo datetime = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Ergebnis TABLE (ID int, Datum datetime, TypID int, Fehler int, Meldung nvarchar(255))
    DECLARE @Von datetime = @datvonDatum, @Bis datetime = ISNULL(@datbisDatum, DATEFROMPARTS(YEAR(@datvonDatum), 12, 31))
    DECLARE @Muster int = DATEDIFF(day, @Von, @Bis) + 1, @Tag datetime = @Von, @Typ int, @ID int, @Meldung nvarchar(255)
    IF @copyFromPersNr IS NOT NULL AND @copyDatumTo IS NOT NULL SELECT @Tag = DATEADD(day, 1, @Bis), @Bis = @copyDatumTo
    WHILE @Tag <= @Bis
    BEGIN
        SELECT @Typ = @intTypID, @ID = NULL
        IF @copyFromPersNr IS NOT NULL
            SELECT @Typ = (SELECT MAX(TypID) FROM dbo.tblArbeitszeitTypPersNr WHERE PersNr = @copyFromPersNr AND ClientID = @intClientID
                AND Datum = IIF(@copyDatumTo IS NULL, @Tag, DATEADD(day, DATEDIFF(day, @Von, @Tag) % @Muster, @Von)))
        SELECT @ID = MAX(ID) FROM dbo.tblArbeitszeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
        IF ISNULL(@boolAdminMode, 0) = 0 AND dbo.Check_Lohn_Erledigt(@intClientID, @strPerNr, @Tag) = 0
        BEGIN
            SET @Meldung = N'Der Lohn für ' + RIGHT(N'0' + CAST(MONTH(@Tag) AS nvarchar(2)), 2) + N'.' + CAST(YEAR(@Tag) AS nvarchar(4)) + N' ist bereits abgerechnet.'
            INSERT INTO @Ergebnis VALUES (ISNULL(@ID, 0), @Tag, @Typ, 1, @Meldung)
            INSERT INTO dbo.tblPlanerError (UserID, PlanerArt, ClientID, PersNr, Datum, Fehlermeldung, [Timestamp])
            VALUES (@intUserID, N'Arbeitszeit', @intClientID, @strPerNr, @Tag, @Meldung, GETDATE())
        END
        ELSE IF @intboolDelete = 1
        BEGIN
            IF @ID IS NOT NULL
            BEGIN
                DELETE FROM dbo.tblArbeitszeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
                INSERT INTO @Ergebnis VALUES (@ID, @Tag, @Typ, 0, N'')
            END
        END
        ELSE IF @Typ IS NOT NULL
        BEGIN
            DELETE FROM dbo.tblArbeitszeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
            INSERT INTO dbo.tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, TypID, NettoStd)
            VALUES (@strPerNr, @intClientID, @Tag, @Typ, ISNULL((SELECT NettoStd FROM dbo.tblArbeitszeitTyp WHERE TypID = @Typ), 0))
            INSERT INTO @Ergebnis VALUES (SCOPE_IDENTITY(), @Tag, @Typ, 0, N'')
        END
        SET @Tag = DATEADD(day, 1, @Tag)
    END
    SELECT e.ID, CONVERT(nvarchar(10), e.Datum, 104) AS Datum, @strPerNr AS PersNr, ISNULL(e.TypID, 0) AS IntPK, ISNULL(b.KurzBez, N'') AS KurzBez,
           ISNULL(b.LangBez, N'') AS LangBez, ISNULL(b.HexFarbe, N'#404040') AS HexFarbe, 121 AS DBObjectID, e.Fehler, e.Meldung AS Beschreibung,
           IIF(e.Fehler = 1, N'error', N'') AS Beschreibung2
    FROM @Ergebnis e
        LEFT JOIN dbo.vw_Planer_Buchungen b ON b.DS_PK = e.ID AND b.PlanerArt = N'Arbeitszeit' AND e.Fehler = 0
    ORDER BY e.Datum
END
GO

-- As AZ_Buchung, for the frame-time models (tblRahmenzeitTypPersNr, DBObjectID 130).
IF OBJECT_ID(N'dbo.RAZ_Buchung') IS NOT NULL DROP PROCEDURE dbo.RAZ_Buchung
GO
CREATE PROCEDURE dbo.RAZ_Buchung @intClientID int, @intYear int, @strPerNr nvarchar(20), @datvonDatum datetime, @datbisDatum datetime = NULL,
    @intTypID int = NULL, @intUserID int = NULL, @boolAdminMode bit = 0, @intboolDelete int = 0, @copyFromPersNr nvarchar(20) = NULL,
    @copyDatumTo datetime = NULL
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Ergebnis TABLE (ID int, Datum datetime, TypID int, Fehler int, Meldung nvarchar(255))
    DECLARE @Von datetime = @datvonDatum, @Bis datetime = ISNULL(@datbisDatum, DATEFROMPARTS(YEAR(@datvonDatum), 12, 31))
    DECLARE @Muster int = DATEDIFF(day, @Von, @Bis) + 1, @Tag datetime = @Von, @Typ int, @ID int, @Meldung nvarchar(255)
    IF @copyFromPersNr IS NOT NULL AND @copyDatumTo IS NOT NULL SELECT @Tag = DATEADD(day, 1, @Bis), @Bis = @copyDatumTo
    WHILE @Tag <= @Bis
    BEGIN
        SELECT @Typ = @intTypID, @ID = NULL
        IF @copyFromPersNr IS NOT NULL
            SELECT @Typ = (SELECT MAX(TypID) FROM dbo.tblRahmenzeitTypPersNr WHERE PersNr = @copyFromPersNr AND ClientID = @intClientID
                AND Datum = IIF(@copyDatumTo IS NULL, @Tag, DATEADD(day, DATEDIFF(day, @Von, @Tag) % @Muster, @Von)))
        SELECT @ID = MAX(ID) FROM dbo.tblRahmenzeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
        IF ISNULL(@boolAdminMode, 0) = 0 AND dbo.Check_Lohn_Erledigt(@intClientID, @strPerNr, @Tag) = 0
        BEGIN
            SET @Meldung = N'Der Lohn für ' + RIGHT(N'0' + CAST(MONTH(@Tag) AS nvarchar(2)), 2) + N'.' + CAST(YEAR(@Tag) AS nvarchar(4)) + N' ist bereits abgerechnet.'
            INSERT INTO @Ergebnis VALUES (ISNULL(@ID, 0), @Tag, @Typ, 1, @Meldung)
            INSERT INTO dbo.tblPlanerError (UserID, PlanerArt, ClientID, PersNr, Datum, Fehlermeldung, [Timestamp])
            VALUES (@intUserID, N'Rahmenzeit', @intClientID, @strPerNr, @Tag, @Meldung, GETDATE())
        END
        ELSE IF @intboolDelete = 1
        BEGIN
            IF @ID IS NOT NULL
            BEGIN
                DELETE FROM dbo.tblRahmenzeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
                INSERT INTO @Ergebnis VALUES (@ID, @Tag, @Typ, 0, N'')
            END
        END
        ELSE IF @Typ IS NOT NULL
        BEGIN
            DELETE FROM dbo.tblRahmenzeitTypPersNr WHERE PersNr = @strPerNr AND ClientID = @intClientID AND Datum = @Tag
            INSERT INTO dbo.tblRahmenzeitTypPersNr (PersNr, ClientID, Datum, TypID) VALUES (@strPerNr, @intClientID, @Tag, @Typ)
            INSERT INTO @Ergebnis VALUES (SCOPE_IDENTITY(), @Tag, @Typ, 0, N'')
        END
        SET @Tag = DATEADD(day, 1, @Tag)
    END
    SELECT e.ID, CONVERT(nvarchar(10), e.Datum, 104) AS Datum, @strPerNr AS PersNr, ISNULL(e.TypID, 0) AS IntPK, ISNULL(b.KurzBez, N'') AS KurzBez,
           ISNULL(b.LangBez, N'') AS LangBez, ISNULL(b.HexFarbe, N'#404040') AS HexFarbe, 130 AS DBObjectID, e.Fehler, e.Meldung AS Beschreibung,
           IIF(e.Fehler = 1, N'error', N'') AS Beschreibung2
    FROM @Ergebnis e
        LEFT JOIN dbo.vw_Planer_Buchungen b ON b.DS_PK = e.ID AND b.PlanerArt = N'Rahmenzeit' AND e.Fehler = 0
    ORDER BY e.Datum
END
GO

-- Copies a person's working-time (frame-time) models from @fromDate to @toDate to the persons in @replicateFor;
-- returns the persons (PersNr) whose days could not be copied because a month's payroll is closed.
IF OBJECT_ID(N'dbo.AZ_copyArbTypPers') IS NOT NULL DROP PROCEDURE dbo.AZ_copyArbTypPers
GO
CREATE PROCEDURE dbo.AZ_copyArbTypPers @persNr nvarchar(50), @clientId int, @fromDate date, @toDate date, @replicateFor dbo.tblt_AZ_PersNr READONLY
AS
BEGIN
    SET NOCOUNT ON
    SELECT r.persNr AS PersNr FROM @replicateFor r
    WHERE EXISTS (SELECT 1 FROM dbo.tblLohnErledigt l WHERE l.ClientID = @clientId AND (l.PersNr IS NULL OR l.PersNr = r.persNr)
                      AND DATEFROMPARTS(l.[Year], l.Monat, 1) BETWEEN DATEFROMPARTS(YEAR(@fromDate), MONTH(@fromDate), 1) AND @toDate)
    DELETE a FROM dbo.tblArbeitszeitTypPersNr a INNER JOIN @replicateFor r ON r.persNr = a.PersNr AND r.clientId = a.ClientID
    WHERE a.Datum BETWEEN @fromDate AND @toDate AND dbo.Check_Lohn_Erledigt(@clientId, a.PersNr, a.Datum) = 1
    INSERT INTO dbo.tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, TypID, NettoStd)
    SELECT r.persNr, @clientId, a.Datum, a.TypID, a.NettoStd
    FROM dbo.tblArbeitszeitTypPersNr a CROSS JOIN @replicateFor r
    WHERE a.PersNr = @persNr AND a.ClientID = @clientId AND a.Datum BETWEEN @fromDate AND @toDate
        AND dbo.Check_Lohn_Erledigt(@clientId, r.persNr, a.Datum) = 1
END
GO

IF OBJECT_ID(N'dbo.RAZ_copyRahmenArbTypPers') IS NOT NULL DROP PROCEDURE dbo.RAZ_copyRahmenArbTypPers
GO
CREATE PROCEDURE dbo.RAZ_copyRahmenArbTypPers @persNr nvarchar(50), @clientId int, @fromDate date, @toDate date, @replicateFor dbo.tblt_AZ_PersNr READONLY
AS
BEGIN
    SET NOCOUNT ON
    SELECT r.persNr AS PersNr FROM @replicateFor r
    WHERE EXISTS (SELECT 1 FROM dbo.tblLohnErledigt l WHERE l.ClientID = @clientId AND (l.PersNr IS NULL OR l.PersNr = r.persNr)
                      AND DATEFROMPARTS(l.[Year], l.Monat, 1) BETWEEN DATEFROMPARTS(YEAR(@fromDate), MONTH(@fromDate), 1) AND @toDate)
    DELETE a FROM dbo.tblRahmenzeitTypPersNr a INNER JOIN @replicateFor r ON r.persNr = a.PersNr AND r.clientId = a.ClientID
    WHERE a.Datum BETWEEN @fromDate AND @toDate AND dbo.Check_Lohn_Erledigt(@clientId, a.PersNr, a.Datum) = 1
    INSERT INTO dbo.tblRahmenzeitTypPersNr (PersNr, ClientID, Datum, TypID)
    SELECT r.persNr, @clientId, a.Datum, a.TypID
    FROM dbo.tblRahmenzeitTypPersNr a CROSS JOIN @replicateFor r
    WHERE a.PersNr = @persNr AND a.ClientID = @clientId AND a.Datum BETWEEN @fromDate AND @toDate
        AND dbo.Check_Lohn_Erledigt(@clientId, r.persNr, a.Datum) = 1
END
GO

-- Removes the client's working-time days of the year whose model no longer exists (TypID 0/NULL: a free day) or
-- whose person is not in the year.
IF OBJECT_ID(N'dbo.AZ_Aufraeumen') IS NOT NULL DROP PROCEDURE dbo.AZ_Aufraeumen
GO
CREATE PROCEDURE dbo.AZ_Aufraeumen @intClientID int, @intYear int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.tblArbeitszeitTypPersNr
    WHERE ClientID = @intClientID AND YEAR(Datum) = @intYear
        AND ((ISNULL(TypID, 0) <> 0 AND NOT EXISTS (SELECT 1 FROM dbo.tblArbeitszeitTyp t WHERE t.TypID = tblArbeitszeitTypPersNr.TypID))
             OR NOT EXISTS (SELECT 1 FROM dbo.[tbl Personaldaten] p WHERE p.[Pers Nr] = tblArbeitszeitTypPersNr.PersNr
                                AND p.ClientID = tblArbeitszeitTypPersNr.ClientID AND p.[Year] = @intYear))
END
GO

-- Notes (tblPlanerError, UserID 0) the year's working times that lie outside the person's frame time of the day.
IF OBJECT_ID(N'dbo.AZ_Check') IS NOT NULL DROP PROCEDURE dbo.AZ_Check
GO
CREATE PROCEDURE dbo.AZ_Check @intAZYear int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.tblPlanerError WHERE ISNULL(UserID, 0) = 0 AND PlanerArt = N'Arbeitszeit' AND YEAR(Datum) = @intAZYear
    INSERT INTO dbo.tblPlanerError (UserID, PlanerArt, ClientID, PersNr, Datum, Fehlermeldung, [Timestamp])
    SELECT 0, N'Arbeitszeit', a.ClientID, a.PersNr, a.Datum, N'Die Arbeitszeit liegt außerhalb der Rahmenarbeitszeit.', GETDATE()
    FROM dbo.tblArbeitszeitTypPersNr a
        INNER JOIN dbo.tblArbeitszeitTyp t ON t.TypID = a.TypID
        INNER JOIN dbo.tblRahmenzeitTypPersNr r ON r.PersNr = a.PersNr AND r.ClientID = a.ClientID AND r.Datum = a.Datum
        INNER JOIN dbo.tblRahmenZeitTyp rt ON rt.TypID = r.TypID
    WHERE YEAR(a.Datum) = @intAZYear AND (t.UhrzeitVon < rt.UhrzeitVon OR t.UhrzeitBis > rt.UhrzeitBis)
END
GO

-- Notes (tblPlanerError, UserID 0) the year's working days without a frame time.
IF OBJECT_ID(N'dbo.RAZ_Check') IS NOT NULL DROP PROCEDURE dbo.RAZ_Check
GO
CREATE PROCEDURE dbo.RAZ_Check @intAZYear int
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM dbo.tblPlanerError WHERE ISNULL(UserID, 0) = 0 AND PlanerArt = N'Rahmenzeit' AND YEAR(Datum) = @intAZYear
    INSERT INTO dbo.tblPlanerError (UserID, PlanerArt, ClientID, PersNr, Datum, Fehlermeldung, [Timestamp])
    SELECT 0, N'Rahmenzeit', a.ClientID, a.PersNr, a.Datum, N'Für diesen Tag ist keine Rahmenarbeitszeit hinterlegt.', GETDATE()
    FROM dbo.tblArbeitszeitTypPersNr a
    WHERE YEAR(a.Datum) = @intAZYear AND ISNULL(a.TypID, 0) <> 0
        AND NOT EXISTS (SELECT 1 FROM dbo.tblRahmenzeitTypPersNr r WHERE r.PersNr = a.PersNr AND r.ClientID = a.ClientID AND r.Datum = a.Datum)
END
GO

-- Marks a daily report sheet as changed after its times were corrected.
IF OBJECT_ID(N'dbo.updateNachkEntry') IS NOT NULL DROP PROCEDURE dbo.updateNachkEntry
GO
CREATE PROCEDURE dbo.updateNachkEntry @PARintBlattNr int
AS
    UPDATE dbo.[tbl Nachkalkulation] SET [TimeStamp] = GETDATE() WHERE [Blatt Nr] = @PARintBlattNr
GO

-- The day's overtime of a person: worked hours (daily reports) minus the working-time model's hours, booked as the
-- client's overtime surcharge (tblLohnzuschläge.ÜStdAbfeiern 'Überstunden abfeiern') on the day's first report.
IF OBJECT_ID(N'dbo.Lohn_TagBerechnen') IS NOT NULL DROP PROCEDURE dbo.Lohn_TagBerechnen
GO
CREATE PROCEDURE dbo.Lohn_TagBerechnen @strPersNR nvarchar(20), @dateDatum datetime, @intClientID int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Zuschlag int, @ErsteID int, @Ist float, @Soll float
    SELECT @Zuschlag = MIN(LohnzuschlagID) FROM dbo.[tblLohnzuschläge]
    WHERE ClientID = @intClientID AND [Year] = YEAR(@dateDatum) AND ÜStdAbfeiern = N'Überstunden abfeiern'
    SELECT @ErsteID = MIN(np.ID), @Ist = SUM(np.Std)
    FROM dbo.[tbl Nachkalkulation] n
        INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
    WHERE n.ClientID = @intClientID AND n.Datum = @dateDatum AND np.Name = @strPersNR AND ISNULL(l.Besonderheiten, 0) = 0
    SELECT @Soll = ISNULL(SUM(NettoStd), 0) FROM dbo.tblArbeitszeitTypPersNr WHERE PersNr = @strPersNR AND ClientID = @intClientID AND Datum = @dateDatum
    DELETE FROM dbo.[tblNachkLohnzuschläge] WHERE Lohnzuschlag = @Zuschlag AND ID IN (
        SELECT np.ID FROM dbo.[tbl Nachkalkulation] n INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
        WHERE n.ClientID = @intClientID AND n.Datum = @dateDatum AND np.Name = @strPersNR)
    IF @Zuschlag IS NOT NULL AND @ErsteID IS NOT NULL AND ROUND(@Ist - @Soll, 4) <> 0
        INSERT INTO dbo.[tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge) VALUES (@ErsteID, @Zuschlag, ROUND(@Ist - @Soll, 4))
END
GO

-- Leave (days) and overtime (hours) per person and month of the year: the previous month's rest (month 1: the carry-over
-- and corrections of tblÜberstundenVorjahr), the entitlement (month 1), leave taken (absence 2, requests included), overtime added (the
-- overtime surcharge Lohn_TagBerechnen books) and taken off (absence 3), and the rest; there is no additional account.
IF OBJECT_ID(N'dbo.vw_Salden_Monatsstand') IS NOT NULL DROP VIEW dbo.vw_Salden_Monatsstand
GO
CREATE VIEW dbo.vw_Salden_Monatsstand AS
SELECT s.PersID, s.PersNr, s.ClientID, s.[Year], s.[Month], s.Personengruppe, s.Löschen,
       s.UVortrag + IIF(s.[Month] > 1, s.UAnspruch, 0) - s.UVorher AS UrlaubVormonat,
       IIF(s.[Month] = 1, s.UAnspruch, 0) AS UrlaubAnspruch,
       s.UMonat AS UrlaubGenommen,
       s.UVortrag + s.UAnspruch - s.UVorher - s.UMonat AS UrlaubRest,
       s.ÜVortrag + s.ZugangVorher - s.AbgangVorher AS ÜStdVormonat,
       s.ZugangMonat AS ÜStdZugang,
       s.AbgangMonat AS ÜStdAbgang,
       s.ÜVortrag + s.ZugangVorher - s.AbgangVorher + s.ZugangMonat - s.AbgangMonat AS ÜStdRest,
       0.0 AS Zugang_Zusatzkonto, 0.0 AS Abgang_Zusatzkonto, 0.0 AS Rest_Zusatzkonto, 0.0 AS Lfd_Zusatzkonto
FROM (SELECT p.PersID, p.[Pers Nr] AS PersNr, p.ClientID, p.[Year], m.[Month], ISNULL(d.Personengruppe, N'') AS Personengruppe,
             ISNULL(p.Löschen, 0) AS Löschen, ISNULL(d.Urlaubsanspruch, 0) AS UAnspruch,
             (SELECT ISNULL(SUM(v.UTage), 0) FROM dbo.[tblÜberstundenVorjahr] v WHERE v.[Name] = p.[Pers Nr] AND v.ClientID = p.ClientID AND v.[Year] = p.[Year]) AS UVortrag,
             (SELECT ISNULL(SUM(v.ÜStd), 0) FROM dbo.[tblÜberstundenVorjahr] v WHERE v.[Name] = p.[Pers Nr] AND v.ClientID = p.ClientID AND v.[Year] = p.[Year]) AS ÜVortrag,
             (SELECT COUNT(*) FROM dbo.vw_Planer_Buchungen b WHERE b.PlanerArt IN (N'Personalplaner', N'Anträge') AND b.TypID = 2 AND b.strPK = p.[Pers Nr]
                  AND b.ClientID = p.ClientID AND b.[Year] = p.[Year] AND MONTH(b.Datum) < m.[Month]) AS UVorher,
             (SELECT COUNT(*) FROM dbo.vw_Planer_Buchungen b WHERE b.PlanerArt IN (N'Personalplaner', N'Anträge') AND b.TypID = 2 AND b.strPK = p.[Pers Nr]
                  AND b.ClientID = p.ClientID AND b.[Year] = p.[Year] AND MONTH(b.Datum) = m.[Month]) AS UMonat,
             (SELECT ISNULL(SUM(z.InklUmgZuschläge), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tblNachkLohnzuschläge] z ON z.ID = np.ID
                  INNER JOIN dbo.[tblLohnzuschläge] lz ON lz.LohnzuschlagID = z.Lohnzuschlag AND lz.ClientID = n.ClientID AND lz.[Year] = n.[Year]
              WHERE lz.ÜStdAbfeiern = N'Überstunden abfeiern' AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.[Year] = p.[Year]
                  AND MONTH(n.Datum) < m.[Month]) AS ZugangVorher,
             (SELECT ISNULL(SUM(z.InklUmgZuschläge), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tblNachkLohnzuschläge] z ON z.ID = np.ID
                  INNER JOIN dbo.[tblLohnzuschläge] lz ON lz.LohnzuschlagID = z.Lohnzuschlag AND lz.ClientID = n.ClientID AND lz.[Year] = n.[Year]
              WHERE lz.ÜStdAbfeiern = N'Überstunden abfeiern' AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.[Year] = p.[Year]
                  AND MONTH(n.Datum) = m.[Month]) AS ZugangMonat,
             (SELECT ISNULL(SUM(np.Std), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
              WHERE l.Besonderheiten = 3 AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.[Year] = p.[Year]
                  AND MONTH(n.Datum) < m.[Month]) AS AbgangVorher,
             (SELECT ISNULL(SUM(np.Std), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
              WHERE l.Besonderheiten = 3 AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.[Year] = p.[Year]
                  AND MONTH(n.Datum) = m.[Month]) AS AbgangMonat
      FROM dbo.[tbl Personaldaten] p
          LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
          INNER JOIN (SELECT DISTINCT YEAR([Date]) AS [Year], MONTH([Date]) AS [Month] FROM dbo.tblKalenderdetails) m ON m.[Year] = p.[Year]) s
GO

-- needed by 001 (the planner's negative leave/overtime notice) and 011 (UC_UrlaubUeberstunden's cards): per person and
-- calendar day of the year, from vw_Salden_Monatsstand's sources: the carry-over (tblÜberstundenVorjahr), the entitlement,
-- the day's leave (absence 2, requests included), overtime added (the overtime surcharge) and taken off (absence 3); paid overtime has no
-- account here (0); and the running leave and overtime balances up to the day.
IF OBJECT_ID(N'dbo.vw_TagesSalden') IS NOT NULL DROP VIEW dbo.vw_TagesSalden
GO
CREATE VIEW dbo.vw_TagesSalden AS
SELECT s.PersNr, s.ClientID, s.[Year], s.[Date], s.UVorjahr, s.UAnspruch, s.UGenommen, s.ÜVorjahr, s.ÜStdgemacht, s.ÜStdAbgefeiert,
       0.0 AS ÜStdbezahlt,
       s.UVorjahr + s.UAnspruch - SUM(s.UGenommen) OVER (PARTITION BY s.PersNr, s.ClientID, s.[Year] ORDER BY s.[Date]) AS lfdUrlaubSumme,
       s.ÜVorjahr + SUM(s.ÜStdgemacht - s.ÜStdAbgefeiert) OVER (PARTITION BY s.PersNr, s.ClientID, s.[Year] ORDER BY s.[Date]) AS lfdÜStdSumme
FROM (SELECT p.[Pers Nr] AS PersNr, p.ClientID, p.[Year], k.[Date], ISNULL(d.Urlaubsanspruch, 0) AS UAnspruch,
             (SELECT ISNULL(SUM(v.UTage), 0) FROM dbo.[tblÜberstundenVorjahr] v WHERE v.[Name] = p.[Pers Nr] AND v.ClientID = p.ClientID AND v.[Year] = p.[Year]) AS UVorjahr,
             (SELECT ISNULL(SUM(v.ÜStd), 0) FROM dbo.[tblÜberstundenVorjahr] v WHERE v.[Name] = p.[Pers Nr] AND v.ClientID = p.ClientID AND v.[Year] = p.[Year]) AS ÜVorjahr,
             (SELECT COUNT(*) FROM dbo.vw_Planer_Buchungen b WHERE b.PlanerArt IN (N'Personalplaner', N'Anträge') AND b.TypID = 2 AND b.strPK = p.[Pers Nr]
                  AND b.ClientID = p.ClientID AND b.Datum = k.[Date]) AS UGenommen,
             (SELECT ISNULL(SUM(z.InklUmgZuschläge), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tblNachkLohnzuschläge] z ON z.ID = np.ID
                  INNER JOIN dbo.[tblLohnzuschläge] lz ON lz.LohnzuschlagID = z.Lohnzuschlag AND lz.ClientID = n.ClientID AND lz.[Year] = n.[Year]
              WHERE lz.ÜStdAbfeiern = N'Überstunden abfeiern' AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.Datum = k.[Date]) AS ÜStdgemacht,
             (SELECT ISNULL(SUM(np.Std), 0) FROM dbo.[tbl Nachkalkulation] n
                  INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = n.[Blatt Nr]
                  INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
              WHERE l.Besonderheiten = 3 AND np.Name = p.[Pers Nr] AND n.ClientID = p.ClientID AND n.Datum = k.[Date]) AS ÜStdAbgefeiert
      FROM dbo.[tbl Personaldaten] p
          LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
          INNER JOIN dbo.tblKalenderdetails k ON YEAR(k.[Date]) = p.[Year]) s
GO

-- needed by 005 EvtaTix (payroll summary 143, wage types) and 011 (Lohnzuschläge page): the wage surcharges booked
-- on the day reports' staff rows, per person and day.
IF OBJECT_ID(N'dbo.vw_Lohnzuschlagsbuchungen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Lohnzuschlagsbuchungen AS
SELECT np.Name AS PersNr, n.ClientID, n.[Year], n.Datum, n.[Blatt Nr], z.Lohnzuschlag, z.Lohnzuschlag AS LohnzuschlagID,
    l.Lohnzuschlag AS Ansicht, l.Lohnzuschlag AS Zuschlagsart, N''Std'' AS Einheit, z.InklUmgZuschläge, z.InklUmgZuschläge AS Stunden, l.Schlüssel
FROM dbo.[tblNachkLohnzuschläge] z
    INNER JOIN dbo.[tbl Nachk Personal] np ON np.ID = z.ID
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
    LEFT JOIN dbo.[tblLohnzuschläge] l ON l.LohnzuschlagID = z.Lohnzuschlag AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]')
GO

-- needed by 011 Personaldaten (9), the leave and overtime boxes: a person's year from vw_Salden_Monatsstand:
-- leave carried over (Vorjahr), entitlement, taken and rest (days); overtime carried over (Ü), added (Gearbt), taken
-- off (Abgef) and rest (hours).
IF OBJECT_ID(N'dbo.vw_Salden_Jahresstand') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Salden_Jahresstand AS
SELECT s.PersID, s.PersNr, s.ClientID, s.[Year], s.Vorjahr, s.Anspruch, s.Genommen, s.Vorjahr + s.Anspruch - s.Genommen AS RestUrlaub,
    s.Ü, s.Gearbt, s.Abgef, s.Ü + s.Gearbt - s.Abgef AS Rest
FROM (SELECT PersID, PersNr, ClientID, [Year], SUM(IIF([Month] = 1, UrlaubVormonat, 0)) AS Vorjahr, SUM(UrlaubAnspruch) AS Anspruch,
          SUM(UrlaubGenommen) AS Genommen, SUM(IIF([Month] = 1, ÜStdVormonat, 0)) AS Ü, SUM(ÜStdZugang) AS Gearbt, SUM(ÜStdAbgang) AS Abgef
      FROM dbo.vw_Salden_Monatsstand
      GROUP BY PersID, PersNr, ClientID, [Year]) s')
GO
