-- Schema used by 012 ZalneLix's jobs that run here: the SmartCity import/export (ModSmartCity.vb) and the
-- text import (ModFunktionen.vb; its column definitions, tblSQLBuColumn, come with 003_cynerenbase.sql).
-- tblFieldValue (SmartCity status record, order status list) and tblAuftragserinnerung (work orders: the SmartCity
-- import adds one row per file, the export reads one row) come with 003_cynerenbase.sql.

-- Mobile day reports (ModImportTB): the store material the app books by its number (TBID).
IF OBJECT_ID(N'dbo.vw_StammdatenMaterialmitLager') IS NULL
EXEC(N'CREATE VIEW dbo.vw_StammdatenMaterialmitLager AS
SELECT lm.LagerMatID, lm.ClientID, lm.LagerID, lm.Material, m.TBID, m.Einheit, lm.Bestand
FROM dbo.tblLagerMaterial lm
    INNER JOIN dbo.tblMaterial m ON m.ClientID = lm.ClientID AND m.Material = lm.Material')
GO

-- Text export of an interface (ModExport): the rows of @stmtQuery as text, one line per row (LF between lines), the
-- values of a row joined by @delimiter, and with @includeHeader the column names as the first line.
IF OBJECT_ID(N'dbo.Cyneren_queryToText') IS NOT NULL DROP PROCEDURE dbo.Cyneren_queryToText
GO
CREATE PROCEDURE dbo.Cyneren_queryToText @stmtQuery nvarchar(max), @includeHeader bit = 0, @delimiter nvarchar(10) = N';',
    @textOut nvarchar(max) = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @t nvarchar(128) = N'tmptblQueryToText_' + CAST(@@SPID AS nvarchar(10));
    DECLARE @sql nvarchar(max) = N'DROP TABLE IF EXISTS ' + @t;
    EXEC (@sql);
    SET @sql = N'SELECT * INTO ' + @t + N' FROM (' + @stmtQuery + N') AS q';
    EXEC (@sql);
    DECLARE @i int = 1, @n int, @col nvarchar(128), @expr nvarchar(max) = N'', @head nvarchar(max) = N'', @body nvarchar(max);
    SELECT @n = COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @t;
    WHILE @i <= @n
    BEGIN
        SELECT @col = COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @t AND ORDINAL_POSITION = @i;
        IF @i > 1 SET @expr = @expr + N' + @d + ';
        SET @expr = @expr + N'ISNULL(CAST([' + @col + N'] AS nvarchar(max)), N'''')';
        SET @head = @head + CASE WHEN @i > 1 THEN @delimiter ELSE N'' END + @col;
        SET @i = @i + 1;
    END
    SET @sql = N'SELECT @out = STRING_AGG(' + @expr + N', CHAR(10)) FROM ' + @t;
    EXEC sp_executesql @sql, N'@d nvarchar(10), @out nvarchar(max) OUTPUT', @d = @delimiter, @out = @body OUTPUT;
    SET @sql = N'DROP TABLE IF EXISTS ' + @t;
    EXEC (@sql);
    SET @textOut = CASE WHEN @includeHeader = 1 THEN @head + CASE WHEN @body IS NULL THEN N'' ELSE CHAR(10) + @body END ELSE ISNULL(@body, N'') END;
END
GO

-- The journal of exported rows (tblSchnittJournal, 011_ValtaRel.sql): the first column of every row of an
-- interface's journal query, with the time.
IF OBJECT_ID(N'dbo.Cyneren_wirteQueryToTblSchnittJournal') IS NOT NULL DROP PROCEDURE dbo.Cyneren_wirteQueryToTblSchnittJournal
GO
CREATE PROCEDURE dbo.Cyneren_wirteQueryToTblSchnittJournal @stmtQuery nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @t nvarchar(128) = N'tmptblSchnittJournal_' + CAST(@@SPID AS nvarchar(10)), @col nvarchar(128);
    DECLARE @sql nvarchar(max) = N'DROP TABLE IF EXISTS ' + @t;
    EXEC (@sql);
    SET @sql = N'SELECT * INTO ' + @t + N' FROM (' + @stmtQuery + N') AS q';
    EXEC (@sql);
    SELECT @col = COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @t AND ORDINAL_POSITION = 1;
    SET @sql = N'INSERT INTO dbo.tblSchnittJournal (SchnittKey, ExportDatum) SELECT CAST([' + @col + N'] AS nvarchar(255)), GETDATE() FROM ' + @t
        + N'; DROP TABLE IF EXISTS ' + @t;
    EXEC (@sql);
END
GO

-- Tisoware import (20): the text import writes the time-clock and absence rows of the Tisoware files into
-- tblSchnittstelle_Tisoware; Schnittstelle_Tisoware_PZE turns the new coming/leaving times into time-clock bookings
-- (tblPZE_Zeiten, by the person's transponder); it and Schnittstelle_Tisoware_Fehlz_Warn log a warning for each new
-- coming/leaving row (no booking) and absence row of an unknown person; both mark the rows they have done.
IF OBJECT_ID(N'dbo.tblSchnittstelle_Tisoware') IS NULL
CREATE TABLE dbo.tblSchnittstelle_Tisoware (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL,
    PersNr nvarchar(20) NULL,
    Datum datetime NULL,
    Kommen datetime NULL,
    Gehen datetime NULL,
    Fehlzeit nvarchar(100) NULL,
    PZEVerarbeitet bit NOT NULL DEFAULT (0),
    FehlzVerarbeitet bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.Schnittstelle_Tisoware_PZE') IS NOT NULL DROP PROCEDURE dbo.Schnittstelle_Tisoware_PZE
GO
CREATE PROCEDURE dbo.Schnittstelle_Tisoware_PZE
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblPZE_Zeiten (Transponder, Date_Time, Kennung, IP)
    SELECT d.Transponder, t.Kommen, N'K', N'Tisoware' FROM dbo.tblSchnittstelle_Tisoware t
        INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = t.PersNr AND d.ClientID = t.ClientID AND d.[Year] = YEAR(t.Kommen)
    WHERE t.PZEVerarbeitet = 0 AND t.Kommen IS NOT NULL
    UNION ALL
    SELECT d.Transponder, t.Gehen, N'G', N'Tisoware' FROM dbo.tblSchnittstelle_Tisoware t
        INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = t.PersNr AND d.ClientID = t.ClientID AND d.[Year] = YEAR(t.Gehen)
    WHERE t.PZEVerarbeitet = 0 AND t.Gehen IS NOT NULL;
    INSERT INTO dbo.tblCynerenErrorLog (DateTimeOfError, ErrorNumber, ErrorState, ErrorInfo, SourceProcedure, SourceModule)
    SELECT GETDATE(), 1, N'Tisoware', N'Warnung: Kommen/Gehen am ' + CONVERT(nvarchar(10), ISNULL(t.Kommen, t.Gehen), 104)
        + N' für unbekannte Personalnummer ' + ISNULL(t.PersNr, N'-'), N'Schnittstelle_Tisoware_PZE', N'ZalneLix'
    FROM dbo.tblSchnittstelle_Tisoware t
    WHERE t.PZEVerarbeitet = 0 AND (t.Kommen IS NOT NULL OR t.Gehen IS NOT NULL)
        AND NOT EXISTS (SELECT 1 FROM dbo.tblPersonaldetails d WHERE d.[Pers Nr] = t.PersNr AND d.ClientID = t.ClientID AND d.[Year] = YEAR(ISNULL(t.Kommen, t.Gehen)));
    UPDATE dbo.tblSchnittstelle_Tisoware SET PZEVerarbeitet = 1 WHERE PZEVerarbeitet = 0 AND (Kommen IS NOT NULL OR Gehen IS NOT NULL);
END
GO

IF OBJECT_ID(N'dbo.Schnittstelle_Tisoware_Fehlz_Warn') IS NOT NULL DROP PROCEDURE dbo.Schnittstelle_Tisoware_Fehlz_Warn
GO
CREATE PROCEDURE dbo.Schnittstelle_Tisoware_Fehlz_Warn
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblCynerenErrorLog (DateTimeOfError, ErrorNumber, ErrorState, ErrorInfo, SourceProcedure, SourceModule)
    SELECT GETDATE(), 1, N'Tisoware', N'Warnung: Fehlzeit ' + ISNULL(t.Fehlzeit, N'') + N' am ' + CONVERT(nvarchar(10), t.Datum, 104)
        + N' für unbekannte Personalnummer ' + ISNULL(t.PersNr, N'-'), N'Schnittstelle_Tisoware_Fehlz_Warn', N'ZalneLix'
    FROM dbo.tblSchnittstelle_Tisoware t
    WHERE t.FehlzVerarbeitet = 0 AND t.Fehlzeit IS NOT NULL
        AND NOT EXISTS (SELECT 1 FROM dbo.[tbl Personaldaten] p WHERE p.[Pers Nr] = t.PersNr AND p.ClientID = t.ClientID AND p.[Year] = YEAR(t.Datum));
    UPDATE dbo.tblSchnittstelle_Tisoware SET FehlzVerarbeitet = 1 WHERE FehlzVerarbeitet = 0 AND Fehlzeit IS NOT NULL;
END
GO
