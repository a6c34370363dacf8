-- Schema used only by 005 EvtaTix's reports: the monthly payroll summary (143), the order sheets (90/126/91) and their
-- costs, the object sheet's values and pictures (89/160/161), the telematics reports (142, 173-175, 179-183, 188) and the
-- e-invoice jobs (999). Orders, vehicles, objects, media and telematics deployments are 003_cynerenbase.sql's tables;
-- persons, calendar and day reports 001_Planer.sql's; wage surcharges and working times 011_ValtaRel_3_Planen.sql's.

-- ===================================================================================================
-- Payroll summary (rptLohndatenzusammenfassung and its subreports). The report writes one row per user into
-- tmptblMonatLohnPersNr_A (person, payroll month and its first/last day), then Lohn_Abrechnung works out that
-- person's month into tmptblLohnMonatSummen (hours, leave and overtime by Thema), tmptblLohnMonatWochenÜStd (the
-- month's calendar weeks) and tmptblLohnMonatRBBerechnung (the on-call rows).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tmptblMonatLohnPersNr_A') IS NULL
CREATE TABLE dbo.tmptblMonatLohnPersNr_A (
    UserID int NOT NULL,
    [Pers Nr] nvarchar(20) NULL,
    [Nach u Vorname] nvarchar(255) NULL,
    Monat nvarchar(50) NULL,
    Mon int NULL,
    ClientID int NULL,
    [Year] int NULL,
    VonDatum datetime NULL,
    BisDatum datetime NULL,
    Mitteilung nvarchar(max) NULL -- note printed under the person's sums (subrptZusatztext)
)
GO

IF OBJECT_ID(N'dbo.tmptblLohnMonatSummen') IS NULL
CREATE TABLE dbo.tmptblLohnMonatSummen (
    UserID int NOT NULL,
    PersNr nvarchar(20) NULL,
    Thema nvarchar(100) NULL,
    Menge float NULL
)
GO

IF OBJECT_ID(N'dbo.tmptblLohnMonatRBBerechnung') IS NULL
CREATE TABLE dbo.tmptblLohnMonatRBBerechnung (
    UserID int NOT NULL,
    PersNr nvarchar(20) NULL,
    Thema nvarchar(100) NULL, -- the on-call area
    Bezeichnung nvarchar(100) NULL,
    Std float NULL,
    Einheit nvarchar(20) NULL,
    IntervallStart datetime NULL,
    IntervallEnde datetime NULL,
    Menge float NULL
)
GO

-- Per calendar week (KW) of the month its days in the month (VonDatum-BisDatum) with their worked, target and difference
-- hours, the on-call hours among them (ArbRBStd) and the paid ones (BezStd: paid overtime has no account, 0); where the
-- week runs into the next month, that part's worked and target hours (IstStdFolgeWoche, SollStdFolgeWoche).
IF OBJECT_ID(N'dbo.tmptblLohnMonatWochenÜStd') IS NULL
CREATE TABLE dbo.[tmptblLohnMonatWochenÜStd] (
    UserID int NOT NULL,
    PersNr nvarchar(20) NULL,
    KW int NULL,
    VonDatum datetime NULL,
    BisDatum datetime NULL,
    IstStd float NULL,
    SollStd float NULL,
    DiffStd float NULL,
    ArbRBStd float NULL,
    BezStd float NULL,
    IstStdFolgeWoche float NULL,
    SollStdFolgeWoche float NULL
)
GO

-- The payroll month of @month/@year: its first and last day and its name ("MM/yyyy").
IF OBJECT_ID(N'dbo.getLohnAbrechnMonat') IS NOT NULL DROP FUNCTION dbo.getLohnAbrechnMonat
GO
CREATE FUNCTION dbo.getLohnAbrechnMonat (@month int, @year int, @clientID int)
RETURNS TABLE
AS
RETURN (SELECT DATEFROMPARTS(@year, @month, 1) AS vonDatum, EOMONTH(DATEFROMPARTS(@year, @month, 1)) AS bisDatum,
    RIGHT('0' + CAST(@month AS nvarchar(2)), 2) + '/' + CAST(@year AS nvarchar(4)) AS AbrechnMonat)
GO

-- Hours as "H:MM" (negative hours with a leading "-").
IF OBJECT_ID(N'dbo.ConvertHoursToHHMM') IS NOT NULL DROP FUNCTION dbo.ConvertHoursToHHMM
GO
CREATE FUNCTION dbo.ConvertHoursToHHMM (@Stunden float)
RETURNS nvarchar(20)
AS
BEGIN
    DECLARE @Minuten int = ROUND(ABS(ISNULL(@Stunden, 0)) * 60, 0)
    RETURN CASE WHEN @Stunden < 0 THEN '-' ELSE '' END + CAST(@Minuten / 60 AS nvarchar(10)) + ':' + RIGHT('0' + CAST(@Minuten % 60 AS nvarchar(2)), 2)
END
GO

-- Works out the month of the user's row in tmptblMonatLohnPersNr_A: worked hours (IstStd, the day reports' staff
-- hours), target hours (SollStd, the working-time model's hours), their difference, the month's leave (days) and overtime
-- (hours) from vw_Salden_Monatsstand (UVormonat: the rest of the month before with the year's entitlement in January;
-- ÜStdRest: the overtime of the month before, ÜStandFolgemonat: what is carried into the next month; paid overtime has
-- no account, 0), the same hours per calendar week of the month, and the month's on-call rows (a Leistungsbereich with
-- Besonderheiten 7, Rufbereitschaft), each with its start, end and hours, one day each.
IF OBJECT_ID(N'dbo.Lohn_Abrechnung') IS NOT NULL DROP PROCEDURE dbo.Lohn_Abrechnung
GO
CREATE PROCEDURE dbo.Lohn_Abrechnung @intClientID int, @UserID int, @bitLohnweitergabe bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @PersNr nvarchar(20), @Von datetime, @Bis datetime, @Ist float, @Soll float,
        @UVormonat float, @UVerbraucht float, @URest float, @UeVormonat float, @UeGemacht float, @UeAbgef float, @UeRest float;
    SELECT TOP 1 @PersNr = [Pers Nr], @Von = VonDatum, @Bis = BisDatum FROM dbo.tmptblMonatLohnPersNr_A WHERE UserID = @UserID;
    DELETE FROM dbo.tmptblLohnMonatSummen WHERE UserID = @UserID;
    DELETE FROM dbo.[tmptblLohnMonatWochenÜStd] WHERE UserID = @UserID;
    DELETE FROM dbo.tmptblLohnMonatRBBerechnung WHERE UserID = @UserID;
    SELECT @Ist = ISNULL(SUM(np.Std), 0)
    FROM dbo.[tbl Nachk Personal] np INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
    WHERE np.Name = @PersNr AND n.ClientID = @intClientID AND n.Datum BETWEEN @Von AND @Bis;
    SELECT @Soll = ISNULL(SUM(NettoStd), 0) FROM dbo.vw_Arbeitszeiten
    WHERE PersNr = @PersNr AND ClientID = @intClientID AND [Date] BETWEEN @Von AND @Bis;
    SELECT @UVormonat = UrlaubVormonat + UrlaubAnspruch, @UVerbraucht = UrlaubGenommen, @URest = UrlaubRest,
        @UeVormonat = ÜStdVormonat, @UeGemacht = ÜStdZugang, @UeAbgef = ÜStdAbgang, @UeRest = ÜStdRest
    FROM dbo.vw_Salden_Monatsstand WHERE PersNr = @PersNr AND ClientID = @intClientID AND [Year] = YEAR(@Von) AND [Month] = MONTH(@Von);
    INSERT INTO dbo.tmptblLohnMonatSummen (UserID, PersNr, Thema, Menge)
    VALUES (@UserID, @PersNr, 'IstStd', @Ist), (@UserID, @PersNr, 'SollStd', @Soll), (@UserID, @PersNr, 'DiffStd', @Ist - @Soll),
        (@UserID, @PersNr, 'UVormonat', @UVormonat), (@UserID, @PersNr, 'UVerbraucht', @UVerbraucht), (@UserID, @PersNr, 'URest', @URest),
        (@UserID, @PersNr, 'ÜStdRest', @UeVormonat), (@UserID, @PersNr, 'ÜStdgemacht', @UeGemacht), (@UserID, @PersNr, 'ÜStdabgef', @UeAbgef),
        (@UserID, @PersNr, 'ÜStdausbezahlt', 0), (@UserID, @PersNr, 'ÜStandFolgemonat', @UeRest);
    INSERT INTO dbo.[tmptblLohnMonatWochenÜStd] (UserID, PersNr, KW, VonDatum, BisDatum, IstStd, SollStd, DiffStd, ArbRBStd, BezStd, IstStdFolgeWoche, SollStdFolgeWoche)
    SELECT @UserID, @PersNr, KW, VonDatum, BisDatum, IstStd, SollStd, IstStd - SollStd, ArbRBStd, 0, IstStdFolgeWoche, SollStdFolgeWoche
    FROM (SELECT k.KW, MIN(k.[Date]) AS VonDatum, MAX(IIF(k.[Date] <= @Bis, k.[Date], NULL)) AS BisDatum,
              SUM(IIF(k.[Date] <= @Bis, ISNULL(i.SummevonStd, 0), 0)) AS IstStd, SUM(IIF(k.[Date] <= @Bis, ISNULL(a.NettoStd, 0), 0)) AS SollStd,
              SUM(IIF(k.[Date] <= @Bis, ISNULL(i.RB, 0), 0)) AS ArbRBStd,
              SUM(IIF(k.[Date] > @Bis, ISNULL(i.SummevonStd, 0), 0)) AS IstStdFolgeWoche, SUM(IIF(k.[Date] > @Bis, ISNULL(a.NettoStd, 0), 0)) AS SollStdFolgeWoche
          FROM dbo.tblKalenderdetails k
              LEFT JOIN dbo.vw_PersTagSollIst i ON i.PersNr = @PersNr AND i.ClientID = @intClientID AND i.[Date] = k.[Date]
              LEFT JOIN (SELECT [Date], SUM(NettoStd) AS NettoStd FROM dbo.vw_Arbeitszeiten WHERE PersNr = @PersNr AND ClientID = @intClientID
                         GROUP BY [Date]) a ON a.[Date] = k.[Date]
          WHERE k.[Date] BETWEEN @Von AND DATEADD(day, 6, @Bis)
          GROUP BY k.KW
          HAVING MIN(k.[Date]) <= @Bis) w;
    INSERT INTO dbo.tmptblLohnMonatRBBerechnung (UserID, PersNr, Thema, Bezeichnung, Std, Einheit, IntervallStart, IntervallEnde, Menge)
    SELECT @UserID, @PersNr, l.Leistungsbereich, l.Leistungsbereich, np.Std, 'Tage', np.von, np.bis, 1
    FROM dbo.[tbl Nachk Personal] np
        INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
    WHERE np.Name = @PersNr AND n.ClientID = @intClientID AND n.Datum BETWEEN @Von AND @Bis AND l.Besonderheiten = 7;
END
GO

-- Per person and day the hours between the first start and the last end that are not booked (breaks and
-- interruptions), from the day reports' staff rows.
IF OBJECT_ID(N'dbo.vw_TagesPauseUnterbrechung') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TagesPauseUnterbrechung AS
SELECT np.Name, n.ClientID, n.[Year], n.Datum,
    ROUND(DATEDIFF(minute, MIN(np.von), MAX(np.bis)) / 60.0 - SUM(ISNULL(np.Std, 0)), 2) AS UnterbrechPause
FROM dbo.[tbl Nachk Personal] np
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
WHERE np.von IS NOT NULL AND np.bis IS NOT NULL
GROUP BY np.Name, n.ClientID, n.[Year], n.Datum')
GO

-- ===================================================================================================
-- Orders: the booked staff hours of an order with their price (rptAuftragKostenaufstellung, the invoice
-- tables; staff hours carry no flag of their own and always show on the invoice: VisibleInRechnung 1), and the gross
-- costs of an order per year (rptAuftragsblatt, rptUnfallblatt).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.vw_AuftragsAbrechnBuchungen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_AuftragsAbrechnBuchungen AS
SELECT a.AuftragsErinnID, ISNULL(a.FreiAuftNr, CAST(a.AuftragsErinnID AS nvarchar(20))) AS Auftragsnummer, a.ClientID, n.[Year], n.Datum,
    N''Personal'' AS Art, ISNULL(p.Name, N'''') + N'' '' + ISNULL(p.Vorname, N'''') AS Nam, N''Std'' AS Einheit, np.Std,
    CASE WHEN ISNULL(np.Std, 0) <> 0 THEN ROUND(ISNULL(np.Euro, 0) / np.Std, 2) ELSE 0 END AS RabEPreis,
    ISNULL(np.Euro, 0) AS RabGesamtPreis, ISNULL(a.MWSt, 0) AS AuftrMwSt,
    n.ProbNr, l.Leistungsbereich AS ProbNrBeschreibung, l.Leistungsbereich AS Tätigkeit, CAST(1 AS bit) AS VisibleInRechnung
FROM dbo.[tbl Nachk Personal] np
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
    INNER JOIN dbo.tblAuftragserinnerung a ON a.AuftragsErinnID = n.AuftrErinnID
    LEFT JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = np.Name AND p.ClientID = n.ClientID AND p.[Year] = n.[Year]
    LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]')
GO

IF OBJECT_ID(N'dbo.vw_Auftragskosten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Auftragskosten AS
SELECT AuftragsErinnID, [Year], SUM(RabGesamtPreis) AS NettoKosten,
    ROUND(SUM(RabGesamtPreis * (1 + AuftrMwSt / 100.0)), 2) AS BruttoKosten
FROM dbo.vw_AuftragsAbrechnBuchungen
GROUP BY AuftragsErinnID, [Year]')
GO

-- ===================================================================================================
-- Object register: the current values of an object's inspection with the captions, categories and order of
-- their fields (subrptObjectCurrent, subrptObjectDetails), and the photos of the inspections (tblObjectPhoto, where
-- 003's DragAndDrop keeps them, with the file's path as GetMedia puts it together: subrptPictures, object sheet 89).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.vw_ObjectValuesUebersetzt') IS NULL
EXEC(N'CREATE VIEW dbo.vw_ObjectValuesUebersetzt AS
SELECT k.ObjectID, k.ObjectKontrollID, k.Generation, r.ObjectkontrollDetailID AS ObjectKontrollDetailID, r.isActual, d.[Value],
    d.ObjectKontrollFieldID, f.LabelCaption, f.TabIndex, f.ObjectKontrollCategoryID, f.KatasterKategorie, f.ObjectGroup, f.SortCategory
FROM dbo.tblObjectKontrolle k
    INNER JOIN dbo.tblObjectKontrollRelation r ON r.ObjectKontrollID = k.ObjectKontrollID
    INNER JOIN dbo.tblObjectKontrollDetail d ON d.ObjectKontrollDetailID = r.ObjectkontrollDetailID
    LEFT JOIN dbo.tblObjectServerKontrollField f ON f.ObjectKontrollFieldID = d.ObjectKontrollFieldID')
GO

IF OBJECT_ID(N'dbo.vw_Kataster_Dokumente') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Kataster_Dokumente AS
SELECT p.ObjectKontrollID, p.ObjectPhotoID, (SELECT TOP 1 Backendpfad FROM dbo.tblDinobClientActual) + N''KE\'' + REPLACE(c.ClientDescription, N'' '', N'''')
        + N''\'' + CASE p.FileType WHEN N''Photo'' THEN N''Bilder'' WHEN N''Document'' THEN N''Dokumente'' WHEN N''Video'' THEN N''Videos'' ELSE N''Unknown'' END
        + N''\'' + p.relativPath + N''\'' + RIGHT(N''000000'' + CAST(p.ObjectPhotoID AS nvarchar(20)), 6)
        + CASE WHEN p.FileType = N''Photo'' THEN N''O'' ELSE N'''' END + N''.'' + p.Extension AS ZusammengesetzteSpalte,
    p.FileType, p.[Note], p.isDeleted
FROM dbo.tblObjectPhoto p
    INNER JOIN dbo.tblObjectKontrolle k ON k.ObjectKontrollID = p.ObjectKontrollID
    INNER JOIN dbo.tblObject o ON o.ObjectID = k.ObjectID
    INNER JOIN dbo.tblObjectKataster ka ON ka.ObjectKatasterID = o.ObjectKatasterID
    LEFT JOIN dbo.tblClient c ON c.ClientID = ka.ClientID')
GO

-- ===================================================================================================
-- Telematics reports. Each tele_Report_getData_* procedure writes the deployments the user picked
-- (tmptblFlexiFilterIDUser rows naming tblTeleEinsatz IDs) into the four tables whose names the report passes:
-- one: the header per deployment, two: two rows of column texts (catalogue, unit; 40 columns) for the report's header,
-- three: the rows of the report grouped as the procedure's name says, four: their sum. The summation reports
-- (179-182) pass no fourth table: their sum is the "Gesamt" row of table three.
-- ===================================================================================================
-- Column names handed to teleGetReportData by rptEinsatzbericht.
IF TYPE_ID(N'dbo.tblt_columnNames') IS NULL
CREATE TYPE dbo.tblt_columnNames AS TABLE (columnName nvarchar(255) NULL)
GO

-- The deployment report's data (rptEinsatzbericht, TelematikData.LoadTeleData) for the deployments in @teleEinsatzIds:
-- one: the key figures, a row each: the values of one sensor from the devices of one device group, named
--   <GeräteGrID>_<TeleSensorID>_<ClientID> (its column in three), with the group's kind of work (GerätegruppeEinsatzart),
--   the sensor as its place in the group (Sort), caption, unit, decimal places and format;
-- two: the deployments' header (vehicle, start, end, staff);
-- three: a row per deployment (start, end, duration, distance, the Baulast number of the road of its first point, the
--   streets) with the sum of each key figure's values (SensorWert / Umrechnung).
-- Given back as three result sets, or written into the three tables the report names. The report hands no
-- @groupByColumns: a row per deployment.
IF OBJECT_ID(N'dbo.teleGetReportData') IS NOT NULL DROP PROCEDURE dbo.teleGetReportData
GO
CREATE PROCEDURE dbo.teleGetReportData
    @teleEinsatzIds dbo.tblt_teleEinsatzIds READONLY,
    @groupByColumns dbo.tblt_columnNames READONLY,
    @tmpTableResultSetOne nvarchar(255) = NULL,
    @tmpTableResultSetTwo nvarchar(255) = NULL,
    @tmpTableResultSetThree nvarchar(255) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT g.TeleEinsatzID, f.GeräteGrID, s.TeleSensorID,
        CAST(f.GeräteGrID AS nvarchar(20)) + N'_' + CAST(s.TeleSensorID AS nvarchar(20)) + N'_' + CAST(e.ClientID AS nvarchar(20)) AS Kennzahl,
        w.SensorWert / ISNULL(NULLIF(s.Umrechnung, 0), 1) AS Wert
    INTO #Werte
    FROM dbo.tblTeleGPS g
        INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
        INNER JOIN dbo.tblTeleGPSGeraet d ON d.TeleGPSID = g.TeleGPSID
        INNER JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = d.FuGID
        INNER JOIN dbo.tblTeleSensorWert w ON w.TeleGPSGeraetID = d.TeleGPSGeraetID
        INNER JOIN dbo.tblTeleSensorStatic s ON s.TeleSensorID = w.TeleSensorID
    WHERE g.TeleEinsatzID IN (SELECT TeleEinsatzID FROM @teleEinsatzIds) AND f.GeräteGrID IS NOT NULL;

    SELECT k.Kennzahl AS GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID, k.Kennzahl AS ColumnName,
        gg.GerätegruppeEinsatzart, k.TeleSensorID AS Sort, s.Beschreibung, s.Einheit, 2 AS DezimalStellen, N'N2' AS FormatString
    INTO #Spalten
    FROM (SELECT DISTINCT Kennzahl, GeräteGrID, TeleSensorID FROM #Werte) k
        INNER JOIN dbo.tblTeleSensorStatic s ON s.TeleSensorID = k.TeleSensorID
        LEFT JOIN dbo.[tblGerätegruppe] gg ON gg.GeräteGrID = k.GeräteGrID;

    SELECT e.TeleEinsatzID, f.Kennzeichen, e.Von, e.Bis, e.Personal
    INTO #Kopf
    FROM dbo.tblTeleEinsatz e
        LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = e.FUGID
    WHERE e.TeleEinsatzID IN (SELECT TeleEinsatzID FROM @teleEinsatzIds);

    SELECT e.TeleEinsatzID, e.Von AS VonZeit, e.Bis AS BisZeit, e.Dauer, e.Distanz AS Strecke,
        (SELECT TOP 1 pd.POIDetail FROM dbo.tblTeleGPS g
            INNER JOIN dbo.tblTelePOIDetail pd ON pd.TelePOIID = g.StrassenID
            INNER JOIN dbo.tblTelePOIDetailTyp t ON t.TelePOIDetailTypID = pd.TelePOIDetailTypID AND t.TelePOIDetailTyp = N'BaulastNummer'
         WHERE g.TeleEinsatzID = e.TeleEinsatzID ORDER BY g.TeleGPSID) AS Baulast,
        e.StreetString AS Straße
    INTO #Einsatz
    FROM dbo.tblTeleEinsatz e
    WHERE e.TeleEinsatzID IN (SELECT TeleEinsatzID FROM @teleEinsatzIds);

    DECLARE @Spalten nvarchar(max) = N'', @Kennzahl nvarchar(100) = N'';
    WHILE 1 = 1
    BEGIN
        SET @Kennzahl = (SELECT MIN(ColumnName) FROM #Spalten WHERE ColumnName > @Kennzahl);
        IF @Kennzahl IS NULL BREAK;
        SET @Spalten = @Spalten + N', (SELECT SUM(w.Wert) FROM #Werte w WHERE w.TeleEinsatzID = d.TeleEinsatzID AND w.Kennzahl = N'''
            + @Kennzahl + N''') AS [' + @Kennzahl + N']';
    END

    IF @tmpTableResultSetOne IS NULL
    BEGIN
        SELECT * FROM #Spalten ORDER BY GerätegruppeEinsatzart, Sort;
        SELECT * FROM #Kopf ORDER BY TeleEinsatzID;
        EXEC (N'SELECT d.*' + @Spalten + N' FROM #Einsatz d ORDER BY d.TeleEinsatzID');
        RETURN;
    END
    EXEC (N'DROP TABLE IF EXISTS ' + @tmpTableResultSetOne + N'; DROP TABLE IF EXISTS ' + @tmpTableResultSetTwo
        + N'; DROP TABLE IF EXISTS ' + @tmpTableResultSetThree + N';');
    EXEC (N'SELECT * INTO ' + @tmpTableResultSetOne + N' FROM #Spalten');
    EXEC (N'SELECT * INTO ' + @tmpTableResultSetTwo + N' FROM #Kopf');
    EXEC (N'SELECT d.*' + @Spalten + N' INTO ' + @tmpTableResultSetThree + N' FROM #Einsatz d');
END
GO

-- Each deployment's own values (s): its header's staff (Personal) and products (salt, brine: Salz/Sole > 0), the share of
-- its GPS points matched to a road (Streckenguete), and from its first point (as teleGetReportData takes the Baulast)
-- the Baulast number of its road (its BaulastNummer detail) and the road's section: Zwischen and NK-Abschnitt, and
-- OD the place the point lies in (Ortsbezeichnung). @Gruppierung is the grouping expression of table three over e
-- (deployment), g (vehicle) and s.
IF OBJECT_ID(N'dbo.tele_Report_fill') IS NOT NULL DROP PROCEDURE dbo.tele_Report_fill
GO
CREATE PROCEDURE dbo.tele_Report_fill @userId int, @Gruppe nvarchar(255), @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255),
    @Gruppierung nvarchar(255) = N'ISNULL(e.StreetString, N'''')'
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @sql nvarchar(max), @Quelle nvarchar(max);
    SET @Quelle = N'FROM dbo.tblTeleEinsatz e INNER JOIN dbo.tmptblFlexiFilterIDUser f ON f.FlexiFilterPK = e.TeleEinsatzID AND f.UserID = '
        + CAST(@userId AS nvarchar(20)) + N' LEFT JOIN dbo.[tblFahrzeugeundGeräte] g ON g.FuGID = e.FUGID '
        + N'INNER JOIN (SELECT d.TeleEinsatzID, d.Personal, (SELECT TOP 1 pd.POIDetail FROM dbo.tblTelePOIDetail pd INNER JOIN dbo.tblTelePOIDetailTyp t '
        + N'ON t.TelePOIDetailTypID = pd.TelePOIDetailTypID AND t.TelePOIDetailTyp = N''BaulastNummer'' WHERE pd.TelePOIID = p.StrassenID) AS Baulast, nk.Zwischen, '
        + N'nk.[NK-Abschnitt] AS NKAbschnitt, p.Ortsbezeichnung AS OD, CASE WHEN d.Salz > 0 AND d.Sole > 0 THEN N''Salz, Sole'' '
        + N'WHEN d.Salz > 0 THEN N''Salz'' WHEN d.Sole > 0 THEN N''Sole'' END AS Produkte, (SELECT CAST(ROUND(100.0 * COUNT(x.StrassenID) '
        + N'/ NULLIF(COUNT(*), 0), 0) AS int) FROM dbo.tblTeleGPS x WHERE x.TeleEinsatzID = d.TeleEinsatzID) AS Streckenguete '
        + N'FROM dbo.tblTeleEinsatz d LEFT JOIN dbo.tblTeleGPS p ON p.TeleGPSID = (SELECT MIN(y.TeleGPSID) FROM dbo.tblTeleGPS y WHERE y.TeleEinsatzID = d.TeleEinsatzID) '
        + N'LEFT JOIN dbo.[tbl NK Abschnitte] nk ON nk.NKAbschnittID = p.NKAbschnittID) s '
        + N'ON s.TeleEinsatzID = e.TeleEinsatzID';
    SET @sql = N'DROP TABLE IF EXISTS ' + @tmpTableResultSetOne + N'; DROP TABLE IF EXISTS ' + @tmpTableResultSetTwo
        + N'; DROP TABLE IF EXISTS ' + @tmpTableResultSetThree + ISNULL(N'; DROP TABLE IF EXISTS ' + @tmpTableResultSetFour, N'') + N';';
    EXEC (@sql);
    SET @sql = N'SELECT e.TeleEinsatzID, g.Kennzeichen AS Fahrzeugname, e.Von AS startDatum, e.Von AS startZeit, e.Bis AS endZeit, '
        + N'CAST(e.TeleEinsatzStatusTypID AS nvarchar(20)) AS Einsatzstatus, s.Streckenguete, '
        + N's.Personal, g.Fahrzeugbeschreibung AS Geraete, s.Produkte, '
        + N'e.StreetString AS Stelle INTO ' + @tmpTableResultSetOne + N' ' + @Quelle;
    EXEC (@sql);
    -- the header texts of the report's columns (it has up to 40): group, distance, duration, standing time, then empty
    DECLARE @i int = 5, @Titel nvarchar(max) = N'SELECT N''' + REPLACE(@Gruppe, '''', '''''') + N''' AS [1], N''Strecke'' AS [2], N''Einsatz'' AS [3], N''Standzeit'' AS [4]',
        @Einheit nvarchar(max) = N'SELECT N''' + REPLACE(@Gruppe, '''', '''''') + N''', N''km'', N''min'', N''min''';
    WHILE @i <= 40
    BEGIN
        SET @Titel = @Titel + N', N'''' AS [' + CAST(@i AS nvarchar(3)) + N']';
        SET @Einheit = @Einheit + N', N''''';
        SET @i = @i + 1;
    END
    SET @sql = @Titel + N' INTO ' + @tmpTableResultSetTwo + N'; INSERT INTO ' + @tmpTableResultSetTwo + N' ' + @Einheit;
    EXEC (@sql);
    SET @sql = N'SELECT ' + @Gruppierung + N' AS Gruppe, ROUND(SUM(ISNULL(e.Distanz, 0)), 2) AS Strecke, SUM(ISNULL(e.Dauer, 0)) AS Einsatz, '
        + N'SUM(ISNULL(e.Standzeit, 0)) AS Standzeit INTO ' + @tmpTableResultSetThree + N' ' + @Quelle + N' GROUP BY ' + @Gruppierung;
    EXEC (@sql);
    IF @tmpTableResultSetFour IS NULL
        SET @sql = N'INSERT INTO ' + @tmpTableResultSetThree + N' (Gruppe, Strecke, Einsatz, Standzeit) SELECT N''Gesamt'', ROUND(SUM(Strecke), 2), SUM(Einsatz), SUM(Standzeit) FROM '
            + @tmpTableResultSetThree;
    ELSE
        SET @sql = N'SELECT N''Gesamt'' AS Gruppe, ROUND(SUM(Strecke), 2) AS Strecke, SUM(Einsatz) AS Einsatz, SUM(Standzeit) AS Standzeit INTO '
            + @tmpTableResultSetFour + N' FROM ' + @tmpTableResultSetThree;
    EXEC (@sql);
END
GO

IF OBJECT_ID(N'dbo.tele_Report_getData_detailReportByBaulastZwischenAndNkAbschnitt') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_detailReportByBaulastZwischenAndNkAbschnitt
GO
CREATE PROCEDURE dbo.tele_Report_getData_detailReportByBaulastZwischenAndNkAbschnitt @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Baulast / Zwischenwert / Abschnitt', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'CONCAT(s.Baulast, N'' / '', s.Zwischen, N'' / '', s.NKAbschnitt)'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_detailReportByBaulast') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_detailReportByBaulast
GO
CREATE PROCEDURE dbo.tele_Report_getData_detailReportByBaulast @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Baulastträger', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'ISNULL(s.Baulast, N'''')'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_detailReportByBaulastAndZwischen') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_detailReportByBaulastAndZwischen
GO
CREATE PROCEDURE dbo.tele_Report_getData_detailReportByBaulastAndZwischen @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Baulast / Zwischenwert', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'CONCAT(s.Baulast, N'' / '', s.Zwischen)'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_detailReportByBaulastZwischenAndOD') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_detailReportByBaulastZwischenAndOD
GO
CREATE PROCEDURE dbo.tele_Report_getData_detailReportByBaulastZwischenAndOD @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Baulast / Zwischenwert / OD', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'CONCAT(s.Baulast, N'' / '', s.Zwischen, N'' / '', s.OD)'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_detailReportGroupByBaulastAndStreet') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_detailReportGroupByBaulastAndStreet
GO
CREATE PROCEDURE dbo.tele_Report_getData_detailReportGroupByBaulastAndStreet @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Baulast / Straße', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'CONCAT(s.Baulast, N'' / '', e.StreetString)'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_filterReportBystreet') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_filterReportBystreet
GO
CREATE PROCEDURE dbo.tele_Report_getData_filterReportBystreet @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255)
AS
EXEC dbo.tele_Report_fill @userId, N'Straße', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_summationReportByBaulast') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_summationReportByBaulast
GO
CREATE PROCEDURE dbo.tele_Report_getData_summationReportByBaulast @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255) = NULL
AS
EXEC dbo.tele_Report_fill @userId, N'Baulastträger', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'ISNULL(s.Baulast, N'''')'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_summationReportByVehicle') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_summationReportByVehicle
GO
CREATE PROCEDURE dbo.tele_Report_getData_summationReportByVehicle @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255) = NULL
AS
EXEC dbo.tele_Report_fill @userId, N'Fahrzeug', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour, N'g.Kennzeichen'
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_summationReportByStreet') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_summationReportByStreet
GO
CREATE PROCEDURE dbo.tele_Report_getData_summationReportByStreet @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255) = NULL
AS
EXEC dbo.tele_Report_fill @userId, N'Straße', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour
GO
IF OBJECT_ID(N'dbo.tele_Report_getData_summationReportByProduct') IS NOT NULL DROP PROCEDURE dbo.tele_Report_getData_summationReportByProduct
GO
CREATE PROCEDURE dbo.tele_Report_getData_summationReportByProduct @userId int, @tmpTableResultSetOne nvarchar(255),
    @tmpTableResultSetTwo nvarchar(255), @tmpTableResultSetThree nvarchar(255), @tmpTableResultSetFour nvarchar(255) = NULL
AS
EXEC dbo.tele_Report_fill @userId, N'Produkt', @tmpTableResultSetOne, @tmpTableResultSetTwo, @tmpTableResultSetThree, @tmpTableResultSetFour,
    N'ISNULL(s.Produkte, N'''')'
GO

-- ===================================================================================================
-- E-invoice jobs (999): one job per invoice that 011 prepares for the report (OutputMode 2: PDF beside the
-- e-invoice XML; JobStatus NULL/0 open, 1 exported, 2 failed), and the captions of the invoice's fields per
-- report profile (branch).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.Reporting_InvoiceReportJob') IS NULL
CREATE TABLE dbo.Reporting_InvoiceReportJob (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CreatedByUserId int NOT NULL,
    CreatedAt datetime NULL,
    ClientID int NULL,
    InvoiceReportProfileId int NULL,
    OutputMode int NULL,
    JobStatus int NULL,
    ErrorMessage nvarchar(max) NULL,
    FinishedAt datetime NULL,
    OutputPath nvarchar(1000) NULL,
    EInvoiceXmlPath nvarchar(1000) NULL,
    InvoiceNumber nvarchar(50) NULL,
    OrderNumber nvarchar(50) NULL,
    Auftrag nvarchar(max) NULL,
    CustomerNameSnapshot nvarchar(255) NULL,
    KundeKomplettName nvarchar(255) NULL,
    KundeStrasse nvarchar(255) NULL,
    KundePLZ_Ort nvarchar(255) NULL,
    Name nvarchar(255) NULL,
    Telefon nvarchar(100) NULL,
    Mail nvarchar(255) NULL,
    BillingMode int NULL,
    CustomerBillingDetailMode int NULL,
    InvoiceGroupId nvarchar(50) NULL,
    InvoiceGroupName nvarchar(255) NULL,
    OrderListSnapshot nvarchar(max) NULL,
    ShowInvoiceQrCode int NULL,
    PaymentDueDays int NULL,
    VehicleDisplayMode int NULL,
    PersonnelDisplayMode int NULL,
    TableSubreportMode int NULL,
    StaticPage2Mode int NULL,
    StaticPage2Path nvarchar(1000) NULL,
    StaticPage2Text nvarchar(max) NULL,
    FooterMode int NULL,
    FooterContent nvarchar(max) NULL,
    LogoMode int NULL,
    LogoPath nvarchar(1000) NULL,
    FollowPageLogoMode int NULL,
    FollowPageLogoPath nvarchar(1000) NULL,
    TextAboveTable nvarchar(max) NULL,
    TextBelowTable nvarchar(max) NULL,
    FreeText1 nvarchar(max) NULL,
    FreeText2 nvarchar(max) NULL,
    PeriodFrom datetime NULL, -- the invoice's period (rptInvoice's header: from - to)
    PeriodTo datetime NULL
)
GO

IF OBJECT_ID(N'dbo.Reporting_InvoiceReportFieldCaption') IS NULL
CREATE TABLE dbo.Reporting_InvoiceReportFieldCaption (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ReportProfileId int NOT NULL,
    FieldType int NOT NULL,
    Caption nvarchar(255) NULL
)
GO
