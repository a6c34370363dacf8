-- 011_ValtaRel planning ("Planen"): time models, working times and wage surcharges.

-- needed by 012 ZalneLix (mobile day reports): the hours between two times of day (over midnight when the end is
-- earlier than the start), as 011's planning computes them.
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

-- needed by 005 EvtaTix (payroll summary 143: the day's times): working-time models, and working time per person
-- and day with the model's times and pause.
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
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'vw_Arbeitszeiten' AND COLUMN_NAME = N'TypID')
BEGIN
    DROP VIEW dbo.vw_Arbeitszeiten;
    EXEC(N'CREATE VIEW dbo.vw_Arbeitszeiten AS
SELECT k.[Date], a.PersNr, p.ClientID, p.[Year], ISNULL(a.NettoStd, t.NettoStd) AS NettoStd, ISNULL(k.Feiertag, '''') AS Feiertag,
       ISNULL(p.Löschen, 0) AS Löschen, a.TypID, t.UhrzeitVon, t.UhrzeitBis, ISNULL(t.Pause, 0) AS Pause
FROM dbo.tblArbeitszeitTypPersNr a
    INNER JOIN dbo.tblKalenderdetails k ON k.[Date] = a.Datum
    INNER JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = a.PersNr AND p.[Year] = YEAR(a.Datum) AND (a.ClientID IS NULL OR a.ClientID = p.ClientID)
    LEFT JOIN dbo.tblArbeitszeitTyp t ON t.TypID = a.TypID')
END
GO

-- needed by 005 EvtaTix (payroll summary 143, wage types) and 011 (Lohnzuschläge page): the wage surcharges booked
-- on the day reports' staff rows, per person and day.
IF OBJECT_ID(N'dbo.vw_Lohnzuschlagsbuchungen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Lohnzuschlagsbuchungen AS
SELECT np.Name AS PersNr, n.ClientID, n.[Year], n.Datum, n.[Blatt Nr], z.Lohnzuschlag, z.Lohnzuschlag AS LohnzuschlagID,
    l.Lohnzuschlag AS Ansicht, l.Lohnzuschlag AS Zuschlagsart, N''Std'' AS Einheit, z.InklUmgZuschläge, z.InklUmgZuschläge AS Stunden
FROM dbo.[tblNachkLohnzuschläge] z
    INNER JOIN dbo.[tbl Nachk Personal] np ON np.ID = z.ID
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
    LEFT JOIN dbo.[tblLohnzuschläge] l ON l.LohnzuschlagID = z.Lohnzuschlag AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]')
GO
