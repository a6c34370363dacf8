-- 011_ValtaRel, operations ("Betrieb" menu): work orders (Auftragsmanager), resources and stock issues
-- (Ressourcenmanager 1/2), day reports and the PWC time-clock import (TB_*), inspection dates (Prüftermine),
-- telematics (Einsatzmanager, Fahrzeugortung, Schadenmanager, Schadkatalog, Straßen-/Tourenzuweisung) and the
-- Aufmaß overview. Tables that 003's code names (tblAuftragserinnerung, tblTele*, tblObject* ...) are in
-- 003_cynerenbase.sql, master data (tblMaterial, tblKunden ...) in 011_ValtaRel_1_Stammdaten.sql.
-- The booking procedures answer in rows of (msgNumber, msgType, msgText): msgType 'ok' carries the ID in msgText,
-- 'warning' asks the user, 'error' stops the save.

-- ===================================================================================================
-- Day reports ([tbl Nachkalkulation], made by 001's file with the order, the read-in run and the cost sums the
-- operations pages write and read).
-- ===================================================================================================
-- a surcharge row's own ID and the staff booking in the making it came from (TB_Insert_Zuschl, TB_Save)
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblNachkLohnzuschläge' AND COLUMN_NAME = N'IDZuschlag')
ALTER TABLE dbo.[tblNachkLohnzuschläge] ADD IDZuschlag int NULL, KalkPersID int NULL
GO
-- an accident's documentation on its order (the Unfalldokumentation page's fields): place, times, damage, staff,
-- vehicles, material, to-dos
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblAuftragserinnerung' AND COLUMN_NAME = N'UnfallschadenNr')
ALTER TABLE dbo.tblAuftragserinnerung ADD
    [Datum] datetime NULL, [UnfallschadenNr] float NULL, [Unfallschadenort] nvarchar(255) NULL,
    [Betriebskilometer] float NULL, [Richtungsfahrbahn] nvarchar(255) NULL,
    [Schadenaufnehmender] nvarchar(255) NULL, [Temperatur] nvarchar(255) NULL,
    [Witterungsverhältnis] nvarchar(255) NULL, [Fahrbahnverhältnisse] nvarchar(255) NULL,
    [Zeitdoku1] nvarchar(255) NULL, [ZeitdokuVon1] nvarchar(255) NULL, [ZeitdokuBis1] nvarchar(255) NULL,
    [ZeitdokuStd1] nvarchar(255) NULL, [Zeitdoku2] nvarchar(255) NULL, [ZeitdokuVon2] nvarchar(255) NULL,
    [ZeitdokuBis2] nvarchar(255) NULL, [ZeitdokuStd2] nvarchar(255) NULL, [Zeitdoku3] nvarchar(255) NULL,
    [ZeitdokuVon3] nvarchar(255) NULL, [ZeitdokuBis3] nvarchar(255) NULL, [ZeitdokuStd3] nvarchar(255) NULL,
    [Schäden] nvarchar(max) NULL, [Unfallhergang] nvarchar(max) NULL, [Tätigkeiten] nvarchar(max) NULL,
    [Tätigkeiten2] nvarchar(max) NULL, [Pers1] nvarchar(255) NULL, [PersVon1] nvarchar(255) NULL,
    [PersBis1] nvarchar(255) NULL, [PersStd1] nvarchar(255) NULL, [Pers2] nvarchar(255) NULL,
    [PersVon2] nvarchar(255) NULL, [PersBis2] nvarchar(255) NULL, [PersStd2] nvarchar(255) NULL,
    [Pers3] nvarchar(255) NULL, [PersVon3] nvarchar(255) NULL, [PersBis3] nvarchar(255) NULL,
    [PersStd3] nvarchar(255) NULL, [KFZ1] nvarchar(255) NULL, [KFZVon1] nvarchar(255) NULL,
    [KFZBis1] nvarchar(255) NULL, [KFZStd1] nvarchar(255) NULL, [KFZ2] nvarchar(255) NULL,
    [KFZVon2] nvarchar(255) NULL, [KFZBis2] nvarchar(255) NULL, [KFZStd2] nvarchar(255) NULL,
    [KFZ3] nvarchar(255) NULL, [KFZVon3] nvarchar(255) NULL, [KFZBis3] nvarchar(255) NULL,
    [KFZStd3] nvarchar(255) NULL, [Mat1] nvarchar(255) NULL, [MatVon1] nvarchar(255) NULL,
    [MatBis1] nvarchar(255) NULL, [MatStd1] nvarchar(255) NULL, [Mat2] nvarchar(255) NULL,
    [MatVon2] nvarchar(255) NULL, [MatBis2] nvarchar(255) NULL, [MatStd2] nvarchar(255) NULL,
    [Mat3] nvarchar(255) NULL, [MatVon3] nvarchar(255) NULL, [MatBis3] nvarchar(255) NULL,
    [MatStd3] nvarchar(255) NULL, [ToDo1] nvarchar(255) NULL, [ToDoVon1] nvarchar(255) NULL,
    [ToDo2] nvarchar(255) NULL, [ToDoVon2] nvarchar(255) NULL, [ToDo3] nvarchar(255) NULL,
    [ToDoVon3] nvarchar(255) NULL
GO
-- who checks a road POI (the Straßenzuweisung's new-place dialog)
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblTelePOI' AND COLUMN_NAME = N'Kontrolleur')
ALTER TABLE dbo.tblTelePOI ADD Kontrolleur nvarchar(20) NULL
GO
-- the crew, care level and weather of a day report (the Leistungserfassung page's detail fields)
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachkalkulation' AND COLUMN_NAME = N'KolID')
ALTER TABLE dbo.[tbl Nachkalkulation] ADD KolID int NULL, Pflegestufe nvarchar(50) NULL, Wetter nvarchar(100) NULL
GO

-- ===================================================================================================
-- Auftragsmanager (67): approval departments and who belongs to them, order targets, the order views and the
-- booking procedures. Column names in the value tables are the tblSQLBuColumn names of the page's fields.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblAuftrGenehmAbteil') IS NULL
CREATE TABLE dbo.tblAuftrGenehmAbteil (
    AbteilID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AbteilName nvarchar(255) NULL,
    AbteilLevel int NOT NULL DEFAULT (0),
    ClientID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblAuftrBerechtigung') IS NULL
CREATE TABLE dbo.tblAuftrBerechtigung (
    BerechtID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PersNr nvarchar(20) NULL,
    AbteilID int NULL,
    GenehmVerantwortlicher bit NOT NULL DEFAULT (0),
    ClientID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblAuftragFür') IS NULL
CREATE TABLE dbo.[tblAuftragFür] (
    AuftrFuerID int NOT NULL PRIMARY KEY,
    AuftragFuer nvarchar(100) NULL
)
GO

-- The department of a user (by Windows user name) that routes orders on.
IF OBJECT_ID(N'dbo.vw_AuftragsGenehmigungPersonal') IS NULL
EXEC(N'CREATE VIEW dbo.vw_AuftragsGenehmigungPersonal AS
SELECT b.BerechtID, b.PersNr, b.AbteilID, a.AbteilName, a.AbteilLevel, b.GenehmVerantwortlicher, d.NTUser, d.ClientID
FROM dbo.tblAuftrBerechtigung b
    INNER JOIN dbo.tblAuftrGenehmAbteil a ON a.AbteilID = b.AbteilID
    INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = b.PersNr')
GO

-- Orders with their routing between approval departments: Status 1 = passed on (to a higher department),
-- 2 = handed back.
IF OBJECT_ID(N'dbo.vw_Aufträge_ohne_Prüftermine_Berechtigt') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Aufträge_ohne_Prüftermine_Berechtigt] AS
SELECT v.*, a.VonAbteilID, a.ZuAbteilID, a.GenehmBemerk, ISNULL(a.GenehmStatus, 0) AS Status
FROM dbo.[vw_Aufträge_ohne_Prüftermine] v
    INNER JOIN dbo.tblAuftragserinnerung a ON a.AuftragsErinnID = v.AuftragsErinnID')
GO

-- Sets the named columns of a new order (rows of column name and value) and answers with its ID.
IF TYPE_ID(N'dbo.tblt_Auftrag_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Auftrag_ValuesToInsert AS TABLE (auftragColumnName nvarchar(128) NOT NULL, auftragValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Auftrag_Values') IS NULL
CREATE TYPE dbo.tblt_Auftrag_Values AS TABLE (AuftragsErinnID int NOT NULL, auftragColumnName nvarchar(128) NOT NULL, auftragValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Auftrag_AuftragsErinnID') IS NULL
CREATE TYPE dbo.tblt_Auftrag_AuftragsErinnID AS TABLE (AuftragsErinnID int NOT NULL)
GO

-- Writes one column of one order from its text value (NULL for an empty value). The order's status comes by its
-- grid name AuftragsstatusID (the grid's Status is the routing status); a field only the grid's view has (BuchPers) is
-- not written.
IF OBJECT_ID(N'dbo.Auftrag_SetColumn') IS NOT NULL DROP PROCEDURE dbo.Auftrag_SetColumn
GO
CREATE PROCEDURE dbo.Auftrag_SetColumn @AuftragsErinnID int, @ColumnName nvarchar(128), @Value nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON;
    IF @ColumnName = N'AuftragsstatusID' SET @ColumnName = N'Status';
    IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblAuftragserinnerung' AND COLUMN_NAME = @ColumnName) RETURN;
    DECLARE @sql nvarchar(max) = N'UPDATE dbo.tblAuftragserinnerung SET [' + REPLACE(@ColumnName, N']', N']]') + N'] = NULLIF(@v, N'''') WHERE AuftragsErinnID = @id';
    EXEC sp_executesql @sql, N'@v nvarchar(max), @id int', @v = @Value, @id = @AuftragsErinnID;
END
GO

IF OBJECT_ID(N'dbo.Auftrag_INSERT') IS NOT NULL DROP PROCEDURE dbo.Auftrag_INSERT
GO
CREATE PROCEDURE dbo.Auftrag_INSERT @auftValuesToInsert dbo.tblt_Auftrag_ValuesToInsert READONLY, @userID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @auftValuesToInsert)
    BEGIN
        SELECT 1 AS msgNumber, N'error' AS msgType, N'Es wurden keine Werte übergeben.' AS msgText;
        RETURN;
    END
    INSERT INTO dbo.tblAuftragserinnerung (ClientID, [Timestamp]) VALUES (0, GETDATE());
    DECLARE @id int = SCOPE_IDENTITY();
    DECLARE @work TABLE (nr int IDENTITY(1,1), col nvarchar(128), val nvarchar(max));
    INSERT INTO @work (col, val) SELECT auftragColumnName, auftragValue FROM @auftValuesToInsert;
    DECLARE @nr int = 0, @col nvarchar(128), @val nvarchar(max);
    WHILE EXISTS (SELECT 1 FROM @work WHERE nr > @nr)
    BEGIN
        SELECT TOP 1 @nr = nr, @col = col, @val = val FROM @work WHERE nr > @nr ORDER BY nr;
        EXEC dbo.Auftrag_SetColumn @id, @col, @val;
    END
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@id AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Auftrag_Update') IS NOT NULL DROP PROCEDURE dbo.Auftrag_Update
GO
CREATE PROCEDURE dbo.Auftrag_Update @auftValuesToUpdate dbo.tblt_Auftrag_Values READONLY, @userID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @work TABLE (nr int IDENTITY(1,1), id int, col nvarchar(128), val nvarchar(max));
    INSERT INTO @work (id, col, val) SELECT AuftragsErinnID, auftragColumnName, auftragValue FROM @auftValuesToUpdate;
    DECLARE @missing int = (SELECT MIN(w.id) FROM @work w WHERE NOT EXISTS (SELECT 1 FROM dbo.tblAuftragserinnerung a WHERE a.AuftragsErinnID = w.id));
    IF @missing IS NOT NULL
    BEGIN
        SELECT 1 AS msgNumber, N'error' AS msgType, N'Der Auftrag ' + CAST(@missing AS nvarchar(20)) + N' wurde nicht gefunden.' AS msgText;
        RETURN;
    END
    DECLARE @nr int = 0, @id int, @col nvarchar(128), @val nvarchar(max);
    WHILE EXISTS (SELECT 1 FROM @work WHERE nr > @nr)
    BEGIN
        SELECT TOP 1 @nr = nr, @id = id, @col = col, @val = val FROM @work WHERE nr > @nr ORDER BY nr;
        EXEC dbo.Auftrag_SetColumn @id, @col, @val;
    END
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(MAX(id) AS nvarchar(20)) AS msgText FROM @work;
END
GO

-- An order booked in day reports keeps its accounting data (customer, cost unit/centre, account, VAT,
-- pre-costs, target): a change of those columns is an error.
IF OBJECT_ID(N'dbo.Auftrag_checkForDependencies') IS NOT NULL DROP PROCEDURE dbo.Auftrag_checkForDependencies
GO
CREATE PROCEDURE dbo.Auftrag_checkForDependencies @auftValuesToCheckForDepend dbo.tblt_Auftrag_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT 1 AS msgNumber, N'error' AS msgType,
           N'Der Auftrag ' + CAST(v.AuftragsErinnID AS nvarchar(20)) + N' ist bereits bebucht, ' + v.auftragColumnName + N' kann nicht mehr geändert werden.' AS msgText
    FROM @auftValuesToCheckForDepend v
    WHERE v.auftragColumnName IN (N'Kundennummer', N'VerwHauhsID', N'VerwKostenstID', N'SachkontoID', N'MWSt', N'Vorkkosten', N'AuftragFür')
      AND EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n WHERE n.AuftrErinnID = v.AuftragsErinnID);
END
GO

IF OBJECT_ID(N'dbo.Auftrag_Delete') IS NOT NULL DROP PROCEDURE dbo.Auftrag_Delete
GO
CREATE PROCEDURE dbo.Auftrag_Delete @auftIdsToDelete dbo.tblt_Auftrag_AuftragsErinnID READONLY, @userID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM @auftIdsToDelete d INNER JOIN dbo.[tbl Nachkalkulation] n ON n.AuftrErinnID = d.AuftragsErinnID)
    BEGIN
        SELECT 1 AS msgNumber, N'error' AS msgType, N'Der Auftrag ist in Tagesberichten gebucht und kann nicht gelöscht werden.' AS msgText;
        RETURN;
    END
    DELETE FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID IN (SELECT AuftragsErinnID FROM @auftIdsToDelete);
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- @tintUpdDel 4 copies an order (without its bookings); answers (new ID, message, type).
IF OBJECT_ID(N'dbo.Auftrag_Buchung') IS NOT NULL DROP PROCEDURE dbo.Auftrag_Buchung
GO
CREATE PROCEDURE dbo.Auftrag_Buchung @tintUpdDel tinyint, @intAuftragsErinnID int
AS
BEGIN
    SET NOCOUNT ON;
    IF @tintUpdDel <> 4 OR NOT EXISTS (SELECT 1 FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @intAuftragsErinnID)
    BEGIN
        SELECT 0 AS ID, N'Der Auftrag wurde nicht gefunden.' AS Meldung, N'error' AS Typ;
        RETURN;
    END
    INSERT INTO dbo.tblAuftragserinnerung (ClientID, Auftrag, Kategorie, Status, Name, Kundennummer, VerwHauhsID,
        VerwKostenstID, SachkontoID, BearbeiterID, Priorität, AuftrUnterscheid, AuftragFür, MWSt, Vorkkosten, ProbNr,
        AusfuehrDurch, MerkDatum, ErledigungsTermin, X, Y, [User], [Timestamp])
    SELECT ClientID, Auftrag, Kategorie, Status, Name, Kundennummer, VerwHauhsID,
        VerwKostenstID, SachkontoID, BearbeiterID, Priorität, AuftrUnterscheid, AuftragFür, MWSt, Vorkkosten, ProbNr,
        AusfuehrDurch, MerkDatum, ErledigungsTermin, X, Y, [User], GETDATE()
    FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @intAuftragsErinnID;
    DECLARE @id int = SCOPE_IDENTITY();
    SELECT @id AS ID, N'Auftrag ' + CAST(@id AS nvarchar(20)) + N' angelegt' AS Meldung, N'ok' AS Typ;
END
GO

-- Which fields of an order are fixed: 1 = made by another module (its description stays), 2 = booked in day
-- reports (its accounting data stay); no row when the order is free.
IF OBJECT_ID(N'dbo.Check_Auftrag_Stammdaten') IS NOT NULL DROP PROCEDURE dbo.Check_Auftrag_Stammdaten
GO
CREATE PROCEDURE dbo.Check_Auftrag_Stammdaten @AuftragsID int
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] WHERE AuftrErinnID = @AuftragsID)
        SELECT N'2' AS Sperre, N'Der Auftrag ist bereits in Tagesberichten gebucht.' AS Hinweis;
    ELSE IF EXISTS (SELECT 1 FROM dbo.tblAuftragserinnerung WHERE AuftragsErinnID = @AuftragsID
                    AND (ISNULL(QuelleDBObjectID, 0) > 0 OR ISNULL(KatObjGen, N'') <> N'' OR TeleEinsatzID IS NOT NULL))
        SELECT N'1' AS Sperre, N'Der Auftrag wurde aus einem anderen Modul erzeugt.' AS Hinweis;
END
GO

-- Discounts and surcharges of an order (Page_Rabatte, opened from the Auftragsmanager; RabRessourceArt
-- 'Auftrag'): the resources they can apply to, and per order (RabKategoriePK) and resource the percentage
-- (negative: discount) and whether it is shown on the invoice.
IF OBJECT_ID(N'dbo.tblRabattRessourcen') IS NULL
CREATE TABLE dbo.tblRabattRessourcen (
    RabResID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RabRessourceArt nvarchar(50) NOT NULL,
    RabRessource nvarchar(50) NOT NULL
)
GO
IF NOT EXISTS (SELECT 1 FROM dbo.tblRabattRessourcen)
INSERT INTO dbo.tblRabattRessourcen (RabRessourceArt, RabRessource) VALUES
    (N'Auftrag', N'Personal'), (N'Auftrag', N'Fahrzeuge'), (N'Auftrag', N'Material'),
    (N'Auftrag', N'Fremdkosten'), (N'Auftrag', N'Sonstiges'), (N'Auftrag', N'FreiLager')
GO

IF OBJECT_ID(N'dbo.tblRabattZuschlag') IS NULL
CREATE TABLE dbo.tblRabattZuschlag (
    RabZuschlID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RabResID int NOT NULL,
    RabKategorie nvarchar(50) NOT NULL,
    RabKategoriePK int NOT NULL,
    RabZuschlProz float NOT NULL DEFAULT (0),
    VisibleInRechnung bit NOT NULL DEFAULT (1)
)
GO

-- ===================================================================================================
-- Ressourcenmanager (1) and Ressourcen buchen (106): free stock issues of material, vehicles/devices and
-- articles, the billing reports that lock them, the stores of a material, and the price of an issue.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblfreieLagerausgabe') IS NULL
CREATE TABLE dbo.tblfreieLagerausgabe (
    FreieLagerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Datum datetime NULL,
    Material nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    Artikel nvarchar(255) NULL,
    LagerArtID int NOT NULL DEFAULT (0),
    Menge float NULL,
    RückstellMenge float NULL,
    Einheit nvarchar(50) NULL,
    EPreis decimal(18,4) NULL,
    Herausgeber nvarchar(20) NULL,
    Empfänger int NULL,
    Auftrag int NULL,
    SollZurück bit NOT NULL DEFAULT (0),
    geplRückgabeDatum datetime NULL,
    geplRückgabeTermin nvarchar(255) NULL,
    Rückgabe datetime NULL,
    VerwHausID int NULL,
    VerwKostenstID int NULL,
    DeleteTimeStampArtikel datetime NULL,
    [User] nvarchar(255) NULL,
    [Timestamp] datetime NULL,
    isChecked bit NOT NULL DEFAULT (0), -- the page's further fields: checked, its invoice, order, purpose, section, who deleted
    RechnID int NULL,
    AuftragserinnID int NULL,
    Zweck int NULL,
    Abschnitt int NULL,
    DeleteUserIDArtikel int NULL
)
GO

-- The stock of a material's store place per year: its receipts and issues (tblLager, "Zu/Abgänge"; one saved
-- without a store counts at the material's first store place) less the free issues from that store
-- (tblfreieLagerausgabe). 003's SetValues names it too; it stands here, after the tables it reads.
IF OBJECT_ID(N'dbo.vw_LagerMaterialJahressummen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_LagerMaterialJahressummen AS
SELECT lm.LagerMatID, lm.LagerID, lm.ClientID, lm.Material, y.[Year], m.Einheit, ISNULL(m.KraftstoffID, 0) AS KraftstoffID,
    ISNULL(m.[Delete], 0) AS isDeleted, lm.Material + N'' ('' + ISNULL(l.Lagerart, N'''') + N'')'' AS Kombo,
    ISNULL((SELECT SUM(z.Menge) FROM dbo.tblLager z
        WHERE z.ClientID = lm.ClientID AND z.Material = lm.Material AND z.[Year] = y.[Year] AND (z.LagerArtID = lm.LagerID
            OR z.LagerArtID IS NULL AND lm.LagerMatID = (SELECT MIN(e.LagerMatID) FROM dbo.tblLagerMaterial e WHERE e.ClientID = lm.ClientID AND e.Material = lm.Material))), 0)
    - ISNULL((SELECT SUM(f.Menge) FROM dbo.tblfreieLagerausgabe f
        WHERE f.ClientID = lm.ClientID AND f.Material = lm.Material AND f.LagerArtID = lm.LagerID AND f.[Year] = y.[Year]), 0) AS Restmeng
FROM dbo.tblLagerMaterial lm
    CROSS JOIN dbo.tblYear y
    LEFT JOIN dbo.tblMaterial m ON m.ClientID = lm.ClientID AND m.Material = lm.Material
    LEFT JOIN dbo.tblLagerart l ON l.ClientID = lm.ClientID AND l.LagerArtID = lm.LagerID')
GO

-- Stock issues billed in a cost statement (Kostenaufstellung); such an issue is locked ("gebl").
IF OBJECT_ID(N'dbo.tblAbrechnBerichte') IS NULL
CREATE TABLE dbo.tblAbrechnBerichte (
    AbrechnBerichtID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FreieLagerID int NULL,
    AuftragsErinnID int NULL,
    RechnNr nvarchar(50) NULL,
    ClientID int NULL,
    [Timestamp] datetime NULL
)
GO

-- The price of a material on @dateDatum: the internal price of tblEPreisHistorie valid then, else the material's
-- price (NULL without either); MaterialAbgang, MaterialRecalc and TB_Save price with it.
IF OBJECT_ID(N'dbo.MaterialEPreis') IS NOT NULL DROP FUNCTION dbo.MaterialEPreis
GO
CREATE FUNCTION dbo.MaterialEPreis (@intClientID int, @strMaterial nvarchar(255), @dateDatum datetime)
RETURNS decimal(18,4)
AS
BEGIN
    RETURN ISNULL((SELECT TOP 1 h.InternEPreis FROM dbo.tblEPreisHistorie h
                   WHERE h.ClientID = @intClientID AND h.Material = @strMaterial AND h.GueltigVon <= @dateDatum ORDER BY h.GueltigVon DESC),
                  (SELECT TOP 1 m.Euro FROM dbo.tblMaterial m WHERE m.ClientID = @intClientID AND m.Material = @strMaterial))
END
GO

-- The price of a material issue on @dateDatum (MaterialEPreis). With @nurPreisErmittlung = 1 only the price is given
-- back (one value).
IF OBJECT_ID(N'dbo.MaterialAbgang') IS NOT NULL DROP PROCEDURE dbo.MaterialAbgang
GO
CREATE PROCEDURE dbo.MaterialAbgang @strMaterial nvarchar(255), @strHerkunft nvarchar(50), @dateDatum datetime, @intClientID int,
    @dblBuchMenge float, @nurPreisErmittlung bit = 0, @intUserID int = NULL, @intBuchPK int = 0, @dblaktEPreis float = 0
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @EPreis decimal(18,4) = dbo.MaterialEPreis(@intClientID, @strMaterial, @dateDatum);
    IF @nurPreisErmittlung = 0 AND @intBuchPK > 0 AND @strHerkunft = N'Freie_Lagerausgabe'
        UPDATE dbo.tblfreieLagerausgabe SET EPreis = @EPreis, Menge = @dblBuchMenge WHERE FreieLagerID = @intBuchPK;
    SELECT ISNULL(@EPreis, 0) AS EPreis;
END
GO

-- After an issue of a material was saved or deleted: the issues from @dateInitDatum on get the price valid
-- on their date again; gives back how many were priced.
IF OBJECT_ID(N'dbo.MaterialRecalc') IS NOT NULL DROP PROCEDURE dbo.MaterialRecalc
GO
CREATE PROCEDURE dbo.MaterialRecalc @strMaterial nvarchar(255), @dateInitDatum datetime, @intClientID int, @intUserID int = NULL,
    @strHerkunft nvarchar(50) = N'Freie_Lagerausgabe'
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblfreieLagerausgabe
    SET EPreis = dbo.MaterialEPreis(ClientID, Material, Datum)
    WHERE ClientID = @intClientID AND Material = @strMaterial AND Datum >= @dateInitDatum;
    SELECT CAST(@@ROWCOUNT AS nvarchar(20));
END
GO

-- ===================================================================================================
-- Day reports in the making (tblKalkulation, KalkArtID 99 while being written) with their staff, surcharge,
-- vehicle/device and material bookings; TB_Save turns one into a day report ([tbl Nachkalkulation] with its
-- [tbl Nachk Personal], surcharge, [tbl Nachk Geräte] and [tbl Nachk Material] rows), TB_Delete removes the one in
-- the making (the day report stays). Callers: 011 Mod_PWC (PWC time-clock import) and 012's mobile day-report import
-- (ModImportTB). The TB_Insert_* procedures answer one row (new ID, message); ID 0 with the reason when nothing was
-- booked.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblKalkulation') IS NULL
CREATE TABLE dbo.tblKalkulation (
    KalkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [TimeStamp] datetime NULL,
    BestPflID int NULL,
    LBID int NULL,
    Bemerk nvarchar(max) NULL,
    KalkArtID int NULL,
    VerwKostID int NULL,
    KalkStatus int NULL,
    AuftrErinnID int NULL,
    VerantwID int NULL,
    VerwSachkID int NULL,
    Datum datetime NULL,
    VerwKTRID int NULL,
    NKAbschnittID int NULL,
    ClientID int NOT NULL,
    Leistung float NULL,
    UserID int NULL,
    [Year] int NULL,
    QuelleDBObjectID int NULL,
    EinleseVorgang nvarchar(255) NULL,
    InternBemerk nvarchar(255) NULL,
    TBStatus int NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalkPersonal') IS NULL
CREATE TABLE dbo.tblKalkPersonal (
    KalkPersID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    PersID int NULL,
    von datetime NULL,
    bis datetime NULL,
    Pause float NULL,
    Std float NULL,
    WegegeldID int NULL
)
GO

-- A person's time from a PWC booking (@dtVon/@dtBis as yyyyMMdd HH:mm:ss, @Pause in minutes).
IF OBJECT_ID(N'dbo.TB_Insert_Pers_PWC') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Pers_PWC
GO
CREATE PROCEDURE dbo.TB_Insert_Pers_PWC @KalkID int, @PersID int, @dtVon datetime, @dtBis datetime, @Pause float = 0
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblKalkPersonal (KalkID, PersID, von, bis, Pause, Std)
    VALUES (@KalkID, @PersID, @dtVon, @dtBis, @Pause, ROUND((DATEDIFF(minute, @dtVon, @dtBis) - ISNULL(@Pause, 0)) / 60.0, 2));
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkPersID, N'' AS Meldung;
END
GO

IF OBJECT_ID(N'dbo.tblKalkFuG') IS NULL
CREATE TABLE dbo.tblKalkFuG (
    KalkFuGID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    FuGID int NULL,
    FremdID int NULL,
    Std float NULL,
    RepBeschreibung nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalkMaterial') IS NULL
CREATE TABLE dbo.tblKalkMaterial (
    KalkMatID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    LagerMatID int NOT NULL,
    Menge float NULL
)
GO

-- A person's time on a day report in the making (@dtVon/@dtBis as yyyyMMdd HH:mm:ss, @Pause in hours):
-- hours = returnDeciStd(von, bis) less the pause. @PersID is tblPersonaldetails.PersID.
IF OBJECT_ID(N'dbo.TB_Insert_Pers') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Pers
GO
CREATE PROCEDURE dbo.TB_Insert_Pers @KalkID int, @PersID int, @dtVon datetime, @dtBis datetime, @Pause float = 0, @WegegeldID int = 0
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblPersonaldetails d INNER JOIN dbo.tblKalkulation k ON k.ClientID = d.ClientID
                   WHERE d.PersID = @PersID AND k.KalkID = @KalkID)
    BEGIN
        SELECT 0 AS KalkPersID, N'Person ' + ISNULL(CAST(@PersID AS nvarchar(20)), N'-') + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkPersonal (KalkID, PersID, von, bis, Pause, Std, WegegeldID)
    VALUES (@KalkID, @PersID, @dtVon, @dtBis, @Pause, ROUND(dbo.returnDeciStd(@dtVon, @dtBis) - ISNULL(@Pause, 0), 2), NULLIF(@WegegeldID, 0));
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkPersID, N'' AS Meldung;
END
GO

-- A wage surcharge (@LZ: tblLohnzuschläge.LohnzuschlagID) of @Std hours on a staff booking in the making.
IF OBJECT_ID(N'dbo.TB_Insert_Zuschl') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Zuschl
GO
CREATE PROCEDURE dbo.TB_Insert_Zuschl @LZ int, @Std float, @KalkPersID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblKalkPersonal WHERE KalkPersID = @KalkPersID)
    BEGIN
        SELECT 0 AS IDZuschlag, N'Personalbuchung ' + ISNULL(CAST(@KalkPersID AS nvarchar(20)), N'-') + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    DECLARE @ID int = (SELECT ISNULL(MAX(IDZuschlag), 0) + 1 FROM dbo.[tblNachkLohnzuschläge]);
    INSERT INTO dbo.[tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge, IDZuschlag, KalkPersID)
    VALUES (0, @LZ, @Std, @ID, @KalkPersID);
    SELECT @ID AS IDZuschlag, N'' AS Meldung;
END
GO

-- A vehicle/device (@FUGID) or an external device (@FremdID) with its hours on a day report in the making.
IF OBJECT_ID(N'dbo.TB_Insert_FuG') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_FuG
GO
CREATE PROCEDURE dbo.TB_Insert_FuG @FUGID int = 0, @FremdID int = 0, @Std float, @KalkID int, @RepBeschreibung nvarchar(255) = N''
AS
BEGIN
    SET NOCOUNT ON;
    IF ISNULL(@FUGID, 0) <> 0 AND NOT EXISTS (SELECT 1 FROM dbo.[tblFahrzeugeundGeräte] WHERE FuGID = @FUGID)
    BEGIN
        SELECT 0 AS KalkFuGID, N'Fahrzeug ' + CAST(@FUGID AS nvarchar(20)) + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkFuG (KalkID, FuGID, FremdID, Std, RepBeschreibung)
    VALUES (@KalkID, NULLIF(@FUGID, 0), NULLIF(@FremdID, 0), @Std, @RepBeschreibung);
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkFuGID, N'' AS Meldung;
END
GO

-- A material of a store (@LagerMatID, see vw_StammdatenMaterialmitLager) and its amount on a day report in the making.
IF OBJECT_ID(N'dbo.TB_Insert_Mat') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Mat
GO
CREATE PROCEDURE dbo.TB_Insert_Mat @LagerMatID int, @KalkID int, @amount float
AS
BEGIN
    SET NOCOUNT ON;
    IF ISNULL(@LagerMatID, 0) = 0
    BEGIN
        SELECT 0 AS KalkMatID, N'Material nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkMaterial (KalkID, LagerMatID, Menge) VALUES (@KalkID, @LagerMatID, @amount);
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkMatID, N'' AS Meldung;
END
GO

-- The vehicles of a day report (TB_Save, Leistungserfassung).
IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NULL
CREATE TABLE dbo.[tbl Nachk Geräte] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Stunden float NULL,
    KM float NULL,
    Euro decimal(18,4) NULL,
    Gesamt decimal(18,2) NULL,
    Repariert bit NOT NULL DEFAULT (0),
    Ersatzteile nvarchar(255) NULL,
    Ersatzteilkosten decimal(18,2) NULL,
    Reparaturbeschreibung nvarchar(max) NULL
)
GO

-- Writes the day report of one tblKalkulation row (header with its section's name for 011 Orte's statistics and the
-- Pers Nr of its responsible person VerantwID, a PersID, as [erstellt von]; staff rows with their surcharges, vehicles,
-- material) and marks the row as written (KalkArtID 1); gives back the sheet number.
-- Each row gets its cost as the recalculations give it (staff and vehicles: PersonalCostsRecalc/FahrzeugCostsRecalc of
-- this report; material: its amount at MaterialEPreis of the day), and the report its totals (Tagesbericht_Summen).
IF OBJECT_ID(N'dbo.TB_Save') IS NOT NULL DROP PROCEDURE dbo.TB_Save
GO
CREATE PROCEDURE dbo.TB_Save @KalkID int
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, [TimeStamp], Benutzer, Bemerkung, AuftrErinnID,
        NKAbschnittID, [NK-Abschnitt], LBID, KalkID, EinleseVorgang, [erstellt von])
    SELECT k.ClientID, ISNULL(k.[Year], YEAR(k.Datum)), l.ProbNr, k.Datum, GETDATE(), u.NTUser, LEFT(k.Bemerk, 255), NULLIF(k.AuftrErinnID, 0),
        k.NKAbschnittID, a.Abschnitt, k.LBID, k.KalkID, k.EinleseVorgang, v.[Pers Nr]
    FROM dbo.tblKalkulation k
        LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.LBID = k.LBID
        LEFT JOIN dbo.[tbl NK Abschnitte] a ON a.NKAbschnittID = k.NKAbschnittID
        LEFT JOIN dbo.tblUser u ON u.UserID = k.UserID
        LEFT JOIN dbo.[tbl Personaldaten] v ON v.PersID = k.VerantwID
    WHERE k.KalkID = @KalkID;
    DECLARE @BlattNr int = SCOPE_IDENTITY();
    INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis, Pause, WegegeldID)
    SELECT @BlattNr, d.[Pers Nr], p.Std, p.von, p.bis, p.Pause, p.WegegeldID
    FROM dbo.tblKalkPersonal p
        INNER JOIN dbo.tblKalkulation k ON k.KalkID = p.KalkID
        INNER JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID AND d.ClientID = k.ClientID AND d.[Year] = ISNULL(k.[Year], YEAR(k.Datum))
    WHERE p.KalkID = @KalkID;
    UPDATE dbo.[tblNachkLohnzuschläge] SET ID = (SELECT MAX(np.ID) FROM dbo.[tbl Nachk Personal] np
            INNER JOIN dbo.tblKalkPersonal p ON p.von = np.von AND p.bis = np.bis
            INNER JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID AND d.[Pers Nr] = np.Name
        WHERE np.[Blatt Nr] = @BlattNr AND p.KalkPersID = [tblNachkLohnzuschläge].KalkPersID)
    WHERE KalkPersID IN (SELECT KalkPersID FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID);
    INSERT INTO dbo.[tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Stunden)
    SELECT @BlattNr, g.Kennzeichen, f.Std
    FROM dbo.tblKalkFuG f INNER JOIN dbo.[tblFahrzeugeundGeräte] g ON g.FuGID = f.FuGID
    WHERE f.KalkID = @KalkID;
    INSERT INTO dbo.[tbl Nachk Material] ([Blatt Nr], Material, LagerArtID, Menge, Euro)
    SELECT @BlattNr, lm.Material, lm.LagerID, m.Menge, ROUND(ISNULL(m.Menge, 0) * ISNULL(dbo.MaterialEPreis(k.ClientID, lm.Material, k.Datum), 0), 2)
    FROM dbo.tblKalkMaterial m INNER JOIN dbo.tblLagerMaterial lm ON lm.LagerMatID = m.LagerMatID
        INNER JOIN dbo.tblKalkulation k ON k.KalkID = m.KalkID
    WHERE m.KalkID = @KalkID;
    UPDATE dbo.tblKalkulation SET KalkArtID = 1 WHERE KalkID = @KalkID;
    DECLARE @ClientID int, @Datum datetime;
    SELECT @ClientID = ClientID, @Datum = Datum FROM dbo.[tbl Nachkalkulation] WHERE [Blatt Nr] = @BlattNr;
    EXEC dbo.PersonalCostsRecalc @vonDatum = @Datum, @bisDatum = @Datum, @intClientID = @ClientID, @BlattNr = @BlattNr;
    EXEC dbo.FahrzeugCostsRecalc @vonDatum = @Datum, @bisDatum = @Datum, @intClientID = @ClientID, @BlattNr = @BlattNr;
    SELECT @BlattNr AS [Blatt Nr];
END
GO

-- Removes a day report in the making with its bookings (the imports clear their earlier runs' rows with it); a day
-- report TB_Save wrote from it stays, with the surcharges it took over.
IF OBJECT_ID(N'dbo.TB_Delete') IS NOT NULL DROP PROCEDURE dbo.TB_Delete
GO
CREATE PROCEDURE dbo.TB_Delete @KalkID int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.[tblNachkLohnzuschläge] WHERE ISNULL(ID, 0) = 0 AND KalkPersID IN (SELECT KalkPersID FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID);
    DELETE FROM dbo.tblKalkMaterial WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkFuG WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkulation WHERE KalkID = @KalkID;
END
GO

-- ===================================================================================================
-- PWC (96): the time-clock bookings (tblPZE_Zeiten: transponder, time, K kommen / G gehen, IP "Ort|ProbNr"; one
-- without "|", such as Tisoware's, has no Ort) and
-- per person, day and work number the first coming and last leaving time; TB_Bezug 1 once a day report was
-- written from it (EinleseVorgang = ID).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblPZE_Zeiten') IS NULL
CREATE TABLE dbo.tblPZE_Zeiten (
    PZEID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Transponder nvarchar(50) NULL,
    Date_Time datetime NULL,
    Kennung nvarchar(1) NULL,
    IP nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.vw_PZEZeiten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_PZEZeiten AS
SELECT g.*, CASE WHEN EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n WHERE n.EinleseVorgang = CAST(g.ID AS nvarchar(20))) THEN 1 ELSE 0 END AS TB_Bezug
FROM (SELECT d.[Pers Nr], d.ClientID, MIN(z.PZEID) AS ID, CAST(CAST(z.Date_Time AS date) AS datetime) AS PZEDatum,
        MIN(CASE WHEN z.Kennung = ''K'' THEN z.Date_Time END) AS PZE_K, MAX(CASE WHEN z.Kennung = ''G'' THEN z.Date_Time END) AS PZE_G,
        ROUND(DATEDIFF(minute, MIN(CASE WHEN z.Kennung = ''K'' THEN z.Date_Time END), MAX(CASE WHEN z.Kennung = ''G'' THEN z.Date_Time END)) / 60.0, 2) AS BruttoStd,
        ISNULL(MIN(CASE WHEN z.Kennung = ''K'' THEN LEFT(z.IP, NULLIF(CHARINDEX(''|'', z.IP), 0) - 1) END), MIN(LEFT(z.IP, NULLIF(CHARINDEX(''|'', z.IP), 0) - 1))) AS PWC_Ort,
        SUBSTRING(z.IP, CHARINDEX(''|'', z.IP) + 1, 100) AS PWC_ArbNr
    FROM dbo.tblPZE_Zeiten z
        INNER JOIN dbo.tblPersonaldetails d ON d.Transponder = z.Transponder AND d.[Year] = YEAR(z.Date_Time)
    GROUP BY d.[Pers Nr], d.ClientID, CAST(z.Date_Time AS date), SUBSTRING(z.IP, CHARINDEX(''|'', z.IP) + 1, 100)) g')
GO

-- ===================================================================================================
-- Leistungserfassung (10): the vehicles, third-party devices and material of a day report, and per person and
-- day the booked hours against the target hours (tblArbeitszeitTypPersNr).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblNachkFremdgeräte') IS NULL
CREATE TABLE dbo.[tblNachkFremdgeräte] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    [FremdGeräte Std] float NULL,
    Euro decimal(18,4) NULL,
    GesamtFremdGeräte decimal(18,2) NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Nachk Material') IS NULL
CREATE TABLE dbo.[tbl Nachk Material] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Material nvarchar(255) NULL,
    LagerArtID int NULL,
    Menge float NULL,
    Euro decimal(18,4) NULL,
    GesamtMaterial decimal(18,2) NULL
)
GO

-- The totals of day reports as the Leistungserfassung page reads them: a staff, vehicle or material row's GesamtPersonal,
-- Gesamt, GesamtMaterial is its cost (Euro; a repair's spare parts stay apart in Ersatzteilkosten), the report's
-- PersonalEuro, LKWEuro (all its vehicles) and MaterialEuro their sums; for the reports of the client (of every client
-- with NULL) between the dates, or of those only the one @BlattNr. TB_Save and the cost recalculations end with it.
IF OBJECT_ID(N'dbo.Tagesbericht_Summen') IS NOT NULL DROP PROCEDURE dbo.Tagesbericht_Summen
GO
CREATE PROCEDURE dbo.Tagesbericht_Summen @intClientID int, @vonDatum datetime, @bisDatum datetime, @BlattNr int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Berichte TABLE ([Blatt Nr] int PRIMARY KEY);
    INSERT INTO @Berichte SELECT [Blatt Nr] FROM dbo.[tbl Nachkalkulation]
    WHERE (@intClientID IS NULL OR ClientID = @intClientID) AND Datum >= @vonDatum AND Datum <= @bisDatum AND (@BlattNr IS NULL OR [Blatt Nr] = @BlattNr);
    UPDATE dbo.[tbl Nachk Personal] SET GesamtPersonal = Euro WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte);
    UPDATE dbo.[tbl Nachk Geräte] SET Gesamt = Euro WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte);
    UPDATE dbo.[tbl Nachk Material] SET GesamtMaterial = Euro WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte);
    UPDATE dbo.[tbl Nachkalkulation]
    SET PersonalEuro = (SELECT SUM(p.GesamtPersonal) FROM dbo.[tbl Nachk Personal] p WHERE p.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]),
        LKWEuro = (SELECT SUM(g.Gesamt) FROM dbo.[tbl Nachk Geräte] g WHERE g.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr]),
        MaterialEuro = (SELECT SUM(m.GesamtMaterial) FROM dbo.[tbl Nachk Material] m WHERE m.[Blatt Nr] = [tbl Nachkalkulation].[Blatt Nr])
    WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM @Berichte);
END
GO

-- Per person and day of the day reports: worked (Ist) and target (Soll) hours; for 005's time recording (144) also the
-- day's year, month, weekday and holiday, the first start and last end (K/G, hh:mm), and the on-call hours (RB:
-- Rufbereitschaft, booked on a Leistungsbereich with Besonderheiten 7, as 001's planner sums them).
IF OBJECT_ID(N'dbo.vw_PersTagSollIst') IS NULL
EXEC(N'CREATE VIEW dbo.vw_PersTagSollIst AS
SELECT i.Nam, i.PersNr, i.ClientID, i.[Date], i.SummevonStd, i.SummevonStd AS GesamtIstStd, ISNULL(s.NettoStd, 0) AS NettoStd,
    i.SummevonStd - ISNULL(s.NettoStd, 0) AS Diff, CASE WHEN i.SummevonStd > ISNULL(s.NettoStd, 0) THEN i.SummevonStd - ISNULL(s.NettoStd, 0) ELSE 0 END AS ÜStunden,
    YEAR(i.[Date]) AS [Year], MONTH(i.[Date]) AS [Month], k.DayName, k.Feiertag, CONVERT(nvarchar(5), i.Kommt, 108) AS K,
    CONVERT(nvarchar(5), i.Geht, 108) AS G, i.RB
FROM (SELECT np.Name AS PersNr, n.ClientID, n.Datum AS [Date], MAX(ISNULL(p.Name, N'''') + N'' '' + ISNULL(p.Vorname, N'''')) AS Nam, SUM(np.Std) AS SummevonStd,
          MIN(np.von) AS Kommt, MAX(np.bis) AS Geht, SUM(CASE WHEN l.Besonderheiten = 7 THEN ISNULL(np.Std, 0) ELSE 0 END) AS RB
      FROM dbo.[tbl Nachk Personal] np
          INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = np.[Blatt Nr]
          LEFT JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = np.Name AND p.ClientID = n.ClientID AND p.[Year] = n.[Year]
          LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]
      GROUP BY np.Name, n.ClientID, n.Datum) i
    LEFT JOIN (SELECT PersNr, Datum, SUM(NettoStd) AS NettoStd FROM dbo.tblArbeitszeitTypPersNr GROUP BY PersNr, Datum) s
        ON s.PersNr = i.PersNr AND s.Datum = i.[Date]
    LEFT JOIN dbo.tblKalenderdetails k ON k.[Date] = i.[Date]')
GO

-- ===================================================================================================
-- Prüftermine (132): inspection types and the inspection dates of vehicles/devices. PrüfStatusID 1 = open,
-- 2 = done; nächsterPrüftermin is the month due as MMYY. Prueftermine_Buchung answers rows of (ID or -1/-99,
-- text); mode @tintUpdDel 0 new, 1 change, 2 delete, 3 done and the next date written.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblPrüfarten') IS NULL
CREATE TABLE dbo.[tblPrüfarten] (
    PrüfID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Prüfart nvarchar(255) NULL,
    alle int NOT NULL DEFAULT (1),
    Intervall nvarchar(20) NULL,
    KMService int NULL,
    BetrStdService int NULL,
    Farbe nvarchar(20) NULL,
    Vorlauftage int NOT NULL DEFAULT (30)
)
GO

IF OBJECT_ID(N'dbo.tblFahrzeugPrüfTermine') IS NULL
CREATE TABLE dbo.[tblFahrzeugPrüfTermine] (
    PrüfTerminID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    PrüfID int NULL,
    PrüfTermin datetime NULL,
    nächsterPrüftermin nvarchar(4) NULL,
    PrüfStatusID int NOT NULL DEFAULT (1),
    BetrStd int NULL,
    KM int NULL,
    Notiz nvarchar(max) NULL,
    ErledigtVon nvarchar(20) NULL,
    ErledigtAm datetime NULL,
    [User] nvarchar(255) NULL,
    [Timestamp] datetime NULL,
    AuftragsErinnID int NULL
)
GO

IF OBJECT_ID(N'dbo.vw_Prüftermine') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Prüftermine] AS
SELECT t.PrüfTerminID, t.ClientID, t.Kennzeichen, f.Fahrzeugbeschreibung, f.FuGID, f.BetriebsID, ISNULL(f.Löschen, 0) AS FZGelöscht,
    t.PrüfID, a.Prüfart, a.alle AS IntervallinJahren, a.KMService, a.BetrStdService, a.Farbe,
    t.PrüfStatusID, CASE t.PrüfStatusID WHEN 1 THEN N''offen'' ELSE N''erledigt'' END AS Prüfstatus,
    t.PrüfTermin AS AktPrüftermin, t.PrüfTermin AS AktPrüfDatum, t.PrüfTermin AS NächstPrüfdatum,
    MONTH(t.PrüfTermin) AS PrüfMon, YEAR(t.PrüfTermin) AS PrüfJahr, DATENAME(month, t.PrüfTermin) AS Monat,
    DATEDIFF(day, GETDATE(), t.PrüfTermin) AS TagebisTermin,
    CASE WHEN t.PrüfStatusID = 1 AND t.PrüfTermin < GETDATE() THEN N''überfällig''
         WHEN t.PrüfStatusID = 1 AND DATEDIFF(day, GETDATE(), t.PrüfTermin) <= a.Vorlauftage THEN N''fällig in '' + CAST(DATEDIFF(day, GETDATE(), t.PrüfTermin) AS nvarchar(10)) + N'' Tagen'' END AS Warnung,
    t.KM, t.BetrStd, f.aktKMStand, f.aktBetrStand, t.KM - f.aktKMStand AS KMBisTermin, t.BetrStd - f.aktBetrStand AS BetrStdBisTermin,
    t.ErledigtVon, t.ErledigtAm, t.Notiz, t.nächsterPrüftermin, 18 AS DBObjectID, t.AuftragsErinnID, b.NameVorname AS Betriebszweig, t.Notiz AS Kurznotiz
FROM dbo.[tblFahrzeugPrüfTermine] t
    LEFT JOIN dbo.[tblPrüfarten] a ON a.PrüfID = t.PrüfID
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.Kennzeichen = t.Kennzeichen AND f.ClientID = t.ClientID AND f.[Year] = YEAR(GETDATE())
    LEFT JOIN dbo.tblBetriebszweige b ON b.BetriebsID = f.BetriebsID')
GO

IF TYPE_ID(N'dbo.tblt_Prueftermine_Buchung_Parameter_ValidationResult') IS NULL
CREATE TYPE dbo.tblt_Prueftermine_Buchung_Parameter_ValidationResult AS TABLE (errorNumber int NOT NULL, errorText nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Prueftermine_getUnresolvedMaintenenceEntriesResult') IS NULL
CREATE TYPE dbo.tblt_Prueftermine_getUnresolvedMaintenenceEntriesResult AS TABLE (PrüfTerminID int, Kennzeichen nvarchar(50),
    Fahrzeugbeschreibung nvarchar(255), aktKMStand int, aktBetrStand int, KMBisTermin int, BetrStdBisTermin int, dataMissing bit)
GO

-- The findings on a booking (rows of number and text into the caller's #Prueftermine_Buchung_Parameter_ValidationResults,
-- made from the table type); @throwError 1 raises the first one instead.
IF OBJECT_ID(N'dbo.Prueftermine_Buchung_Parameter_Validation') IS NOT NULL DROP PROCEDURE dbo.Prueftermine_Buchung_Parameter_Validation
GO
CREATE PROCEDURE dbo.Prueftermine_Buchung_Parameter_Validation @intPrüfTerminID int = 0, @tintUpdDel tinyint, @strKennzeichen nvarchar(255) = NULL,
    @datPrüfTermin date = NULL, @intPrüfID int = 0, @intPrüfstatusID int = 1, @intBetrStd int = NULL, @intkm int = NULL, @intClientID int = NULL,
    @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @found TABLE (errorNumber int, errorText nvarchar(max));
    IF @tintUpdDel IN (0, 1)
    BEGIN
        IF ISNULL(@strKennzeichen, N'') = N''
            INSERT INTO @found VALUES (1, N'Bitte wählen Sie ein Fahrzeug/Gerät.');
        IF NOT EXISTS (SELECT 1 FROM dbo.[tblPrüfarten] WHERE PrüfID = @intPrüfID)
            INSERT INTO @found VALUES (2, N'Bitte wählen Sie eine Prüfart.');
        IF @datPrüfTermin IS NULL AND @intBetrStd IS NULL AND @intkm IS NULL
            INSERT INTO @found VALUES (3, N'Bitte geben Sie einen Termin, Kilometer oder Betriebsstunden an.');
        IF EXISTS (SELECT 1 FROM dbo.[tblFahrzeugPrüfTermine] WHERE ClientID = @intClientID AND Kennzeichen = @strKennzeichen AND PrüfID = @intPrüfID
                   AND PrüfStatusID = 1 AND PrüfTerminID <> @intPrüfTerminID)
            INSERT INTO @found VALUES (4, N'Für ' + ISNULL(@strKennzeichen, N'') + N' gibt es bereits einen offenen Prüftermin dieser Prüfart.');
    END
    IF @tintUpdDel = 2 AND EXISTS (SELECT 1 FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @intPrüfTerminID AND PrüfStatusID = 2)
        INSERT INTO @found VALUES (5, N'Erledigte Prüftermine können nicht gelöscht werden.');
    IF @throwError = 1 AND EXISTS (SELECT 1 FROM @found)
    BEGIN
        DECLARE @text nvarchar(max) = (SELECT TOP 1 errorText FROM @found ORDER BY errorNumber);
        RAISERROR(@text, 16, 1);
        RETURN;
    END
    INSERT INTO #Prueftermine_Buchung_Parameter_ValidationResults (errorNumber, errorText) SELECT errorNumber, errorText FROM @found;
END
GO

IF OBJECT_ID(N'dbo.Prueftermine_Buchung') IS NOT NULL DROP PROCEDURE dbo.Prueftermine_Buchung
GO
CREATE PROCEDURE dbo.Prueftermine_Buchung @intPrüfTerminID int, @tintUpdDel tinyint, @strKennzeichen nvarchar(255) = NULL,
    @datPrüfTermin date = NULL, @intPrüfID int = 0, @intPrüfstatusID int = 1, @intBetrStd int = NULL, @intkm int = NULL,
    @strNotiz nvarchar(max) = NULL, @intClientID int = NULL, @strUsername nvarchar(255) = NULL,
    @erledigtPersNr nvarchar(20) = NULL, @erledigtDatum date = NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF @tintUpdDel = 0
    BEGIN
        INSERT INTO dbo.[tblFahrzeugPrüfTermine] (ClientID, Kennzeichen, PrüfID, PrüfTermin, nächsterPrüftermin, PrüfStatusID, BetrStd, KM, Notiz, [User], [Timestamp])
        VALUES (@intClientID, @strKennzeichen, @intPrüfID, @datPrüfTermin, RIGHT(N'0' + CAST(MONTH(@datPrüfTermin) AS nvarchar(2)), 2) + RIGHT(CAST(YEAR(@datPrüfTermin) AS nvarchar(4)), 2),
            ISNULL(@intPrüfstatusID, 1), @intBetrStd, @intkm, @strNotiz, @strUsername, GETDATE());
        SELECT CAST(SCOPE_IDENTITY() AS int) AS ID, N'Prüftermin angelegt' AS Meldung;
        RETURN;
    END
    IF NOT EXISTS (SELECT 1 FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @intPrüfTerminID)
    BEGIN
        SELECT -99 AS ID, N'Der Prüftermin wurde nicht gefunden.' AS Meldung;
        RETURN;
    END
    IF @tintUpdDel = 1
    BEGIN
        UPDATE dbo.[tblFahrzeugPrüfTermine]
        SET Kennzeichen = @strKennzeichen, PrüfID = @intPrüfID, PrüfTermin = @datPrüfTermin, PrüfStatusID = ISNULL(@intPrüfstatusID, PrüfStatusID),
            nächsterPrüftermin = RIGHT(N'0' + CAST(MONTH(@datPrüfTermin) AS nvarchar(2)), 2) + RIGHT(CAST(YEAR(@datPrüfTermin) AS nvarchar(4)), 2),
            BetrStd = @intBetrStd, KM = @intkm, Notiz = @strNotiz, [User] = @strUsername, [Timestamp] = GETDATE()
        WHERE PrüfTerminID = @intPrüfTerminID;
        SELECT @intPrüfTerminID AS ID, N'Prüftermin gespeichert' AS Meldung;
        RETURN;
    END
    IF @tintUpdDel = 2
    BEGIN
        IF EXISTS (SELECT 1 FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @intPrüfTerminID AND PrüfStatusID = 2)
        BEGIN
            SELECT -1 AS ID, N'Erledigte Prüftermine können nicht gelöscht werden.' AS Meldung;
            RETURN;
        END
        DELETE FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @intPrüfTerminID;
        SELECT 0 AS ID, N'Prüftermin gelöscht' AS Meldung;
        RETURN;
    END
    IF @tintUpdDel = 3
    BEGIN
        -- done on @erledigtDatum; the next date follows after the interval of the inspection type (years)
        DECLARE @alle int = (SELECT a.alle FROM dbo.[tblFahrzeugPrüfTermine] t INNER JOIN dbo.[tblPrüfarten] a ON a.PrüfID = t.PrüfID WHERE t.PrüfTerminID = @intPrüfTerminID);
        DECLARE @next date = DATEADD(year, ISNULL(@alle, 1), ISNULL(@erledigtDatum, CAST(GETDATE() AS date)));
        UPDATE dbo.[tblFahrzeugPrüfTermine] SET PrüfStatusID = 2, ErledigtVon = @erledigtPersNr, ErledigtAm = @erledigtDatum,
            BetrStd = ISNULL(@intBetrStd, BetrStd), KM = ISNULL(@intkm, KM), [User] = @strUsername, [Timestamp] = GETDATE()
        WHERE PrüfTerminID = @intPrüfTerminID;
        INSERT INTO dbo.[tblFahrzeugPrüfTermine] (ClientID, Kennzeichen, PrüfID, PrüfTermin, nächsterPrüftermin, PrüfStatusID, Notiz, [User], [Timestamp])
        SELECT ClientID, Kennzeichen, PrüfID, @next, RIGHT(N'0' + CAST(MONTH(@next) AS nvarchar(2)), 2) + RIGHT(CAST(YEAR(@next) AS nvarchar(4)), 2), 1, Notiz, @strUsername, GETDATE()
        FROM dbo.[tblFahrzeugPrüfTermine] WHERE PrüfTerminID = @intPrüfTerminID;
        SELECT CAST(SCOPE_IDENTITY() AS int) AS ID, N'Prüftermin fortgeschrieben' AS Meldung;
        RETURN;
    END
    SELECT -1 AS ID, N'Unbekannte Buchungsart.' AS Meldung;
END
GO

-- Whether writing an inspection as done needs the current operating hours (column 0) and mileage (column 1).
IF OBJECT_ID(N'dbo.Prueftermine_Buchung_getNeededFortschreibenInfo') IS NOT NULL DROP PROCEDURE dbo.Prueftermine_Buchung_getNeededFortschreibenInfo
GO
CREATE PROCEDURE dbo.Prueftermine_Buchung_getNeededFortschreibenInfo @intPrüfTerminID int
AS
BEGIN
    SET NOCOUNT ON;
    SELECT ISNULL(a.BetrStdService, 0) AS BetrStdNeeded, ISNULL(a.KMService, 0) AS KMNeeded
    FROM dbo.[tblFahrzeugPrüfTermine] t INNER JOIN dbo.[tblPrüfarten] a ON a.PrüfID = t.PrüfID
    WHERE t.PrüfTerminID = @intPrüfTerminID;
END
GO

-- Open km/hour based inspections of a client (and business line) into the caller's
-- #Prueftermine_getUnresolvedMaintenenceEntriesResults; dataMissing when the vehicle has no current reading.
IF OBJECT_ID(N'dbo.Prueftermine_getUnresolvedMaintenenceEntries') IS NOT NULL DROP PROCEDURE dbo.Prueftermine_getUnresolvedMaintenenceEntries
GO
CREATE PROCEDURE dbo.Prueftermine_getUnresolvedMaintenenceEntries @intClientID int, @intBetriebsID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO #Prueftermine_getUnresolvedMaintenenceEntriesResults (PrüfTerminID, Kennzeichen, Fahrzeugbeschreibung, aktKMStand, aktBetrStand, KMBisTermin, BetrStdBisTermin, dataMissing)
    SELECT PrüfTerminID, Kennzeichen, Fahrzeugbeschreibung, aktKMStand, aktBetrStand, KMBisTermin, BetrStdBisTermin,
        CASE WHEN (KMService > 0 AND aktKMStand IS NULL) OR (BetrStdService > 0 AND aktBetrStand IS NULL) THEN 1 ELSE 0 END
    FROM dbo.[vw_Prüftermine]
    WHERE ClientID = @intClientID AND PrüfStatusID = 1 AND (ISNULL(KMService, 0) > 0 OR ISNULL(BetrStdService, 0) > 0)
      AND (@intBetriebsID IS NULL OR BetriebsID = @intBetriebsID);
END
GO

-- ===================================================================================================
-- Telematics (Einsatzmanager 64 Telematik / 73 Streckenkontrolle, Fahrzeugortung 65, Schadenmanager 169):
-- deployments with their vehicle, the driver, the GPS points, the tracking of a day, the kinds of work done.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.vw_TeleEinsatzDaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzDaten AS
SELECT e.TeleEinsatzID, e.Datum, e.Von, e.Bis, CAST(NULL AS float) AS Standz, e.Dist, DATEDIFF(minute, e.Von, e.Bis) AS GesamtDauer,
    e.Sole, CAST(NULL AS float) AS SolemengeInLiter, e.Salz, CAST(NULL AS nvarchar(50)) AS Güte, CAST(NULL AS nvarchar(255)) AS Geraete,
    CAST(NULL AS nvarchar(255)) AS SonstGeometrien, e.Strassen, CAST(NULL AS nvarchar(255)) AS Subunternehmer, e.Personal, e.Kennzeichen,
    f.Fahrzeugbeschreibung, CAST(NULL AS nvarchar(50)) AS FzMedesNr, e.InternStatus, e.Dateiname, CAST(NULL AS nvarchar(255)) AS DauArchiveFile,
    CAST(NULL AS datetime) AS DauCreated, CAST(NULL AS datetime) AS DauExported, CAST(NULL AS nvarchar(255)) AS DauReasonNotExported,
    e.TeleEinsatzTypID, t.EinsatzTyp AS TeleEinsatzTyp, st.EinsatzStatusTyp, CAST(NULL AS nvarchar(255)) AS ClientDescription, CAST(NULL AS nvarchar(50)) AS StellenNr, e.ClientID,
    e.[Year], CAST(NULL AS nvarchar(50)) AS Baulast, CAST(NULL AS int) AS TeleVersionID, CAST(NULL AS nvarchar(50)) AS SNMobilteil, e.ExportStatus,
    e.Dist AS CalcDist, e.FUGID,
    (SELECT COUNT(*) FROM dbo.vw_TeleSchaeden s WHERE s.TeleEinsatzID = e.TeleEinsatzID) AS Anz_Schadpunkte
FROM dbo.tblTeleEinsatz e
    LEFT JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = e.TeleEinsatzTypID
    LEFT JOIN dbo.tblTeleEinsatzStatusTypStatic st ON st.TeleEinsatzStatusTypID = e.TeleEinsatzStatusTypID
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = e.FUGID')
GO

-- The driver of an Einsatz: Personal ("Name, Vorname (nr)") without its number, and the person of that name.
IF OBJECT_ID(N'dbo.vw_TeleEinsatzPersonal') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzPersonal AS
SELECT e.TeleEinsatzID, e.FahrerName, e.ClientID, p.PersNr AS FahrerPersNr
FROM (SELECT TeleEinsatzID, ClientID, [Year], RTRIM(LEFT(Personal, CHARINDEX(''('', Personal + ''('') - 1)) AS FahrerName FROM dbo.tblTeleEinsatz) e
    LEFT JOIN dbo.vw_Personaldaten p ON p.NameVorname = e.FahrerName AND p.ClientID = e.ClientID AND p.[Year] = e.[Year]')
GO

-- One row per GPS point of an Einsatz with its type and road section (also 006's Telematik points).
IF OBJECT_ID(N'dbo.vw_TeleEinsatzPunktDaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzPunktDaten AS
SELECT g.TeleGPSID, g.TeleEinsatzID, g.Zeitstempel, g.Zeitstempel AS von, g.Zeitstempel AS bis, t.EinsatzTyp, g.Hoehe AS HöheNN,
       g.Geschwindigkeit AS KMh, g.KM, g.Station, g.X, g.Y, g.Ortsbezeichnung, e.ClientID, a.Klasse, a.Zwischen, a.[NK-Abschnitt]
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
    LEFT JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = g.TeleEinsatzTypID
    LEFT JOIN dbo.[tbl NK Abschnitte] a ON a.SchnittID = g.StrassenID AND a.IsDeleted = 0')
GO

IF OBJECT_ID(N'dbo.vw_TeleEinsatzArtenMengen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzArtenMengen AS
SELECT e.TeleEinsatzID, t.EinsatzTyp, g.TeleGPSID
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
    LEFT JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = e.TeleEinsatzTypID')
GO

-- The track of the vehicles: their GPS points by day.
IF OBJECT_ID(N'dbo.vw_TeleTracking') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleTracking AS
SELECT g.TeleGPSID AS TeleTrackingID, g.Zeitstempel AS Zeit, CAST(CAST(g.Zeitstempel AS date) AS datetime) AS Datum, g.X AS x, g.Y AS y, g.Geschwindigkeit AS KMh, g.Hoehe AS Höhe,
    e.Kennzeichen, e.FUGID AS FuGID, e.TeleEinsatzTypID, n.Abschnitt AS [NK-Abschnitt], g.Ortsbezeichnung AS Zusatzinfo,
    t.EinsatzTyp AS Einsatztyp, e.ClientID, ISNULL(e.[Year], YEAR(g.Zeitstempel)) AS [Year]
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
    LEFT JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = e.TeleEinsatzTypID
    LEFT JOIN dbo.[tbl NK Abschnitte] n ON n.NKAbschnittID = g.NKAbschnittID')
GO

-- An Ergänzung of a damage stretch, on the point that ends it (@BisTeleGPSID; vw_TeleSchaeden reads it there): stored
-- once in tblTeleBemerkungen and read on the point as sensor 159; a further one is added to the remark there.
IF OBJECT_ID(N'dbo.Create_Streck_Bemerkungen') IS NOT NULL DROP PROCEDURE dbo.Create_Streck_Bemerkungen
GO
CREATE PROCEDURE dbo.Create_Streck_Bemerkungen @BisTeleGPSID int, @Bemerkung nvarchar(max), @intUserID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF ISNULL(@Bemerkung, N'') = N'' RETURN;
    UPDATE tb SET TeleBemerkung = tb.TeleBemerkung + N' ' + @Bemerkung
    FROM dbo.tblTeleBemerkungen tb
        INNER JOIN dbo.tblTeleSensorWert sw ON sw.SensorWert = tb.TeleBemerkID AND sw.TeleSensorID = 159
        INNER JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSGeraetID = sw.TeleGPSGeraetID
    WHERE gr.TeleGPSID = @BisTeleGPSID;
    IF @@ROWCOUNT > 0 RETURN;
    DECLARE @geraet int = (SELECT TOP 1 TeleGPSGeraetID FROM dbo.tblTeleGPSGeraet WHERE TeleGPSID = @BisTeleGPSID ORDER BY TeleGPSGeraetID);
    IF @geraet IS NULL
    BEGIN
        INSERT INTO dbo.tblTeleGPSGeraet (TeleGPSID) VALUES (@BisTeleGPSID);
        SET @geraet = SCOPE_IDENTITY();
    END
    INSERT INTO dbo.tblTeleBemerkungen (TeleBemerkung) VALUES (@Bemerkung);
    INSERT INTO dbo.tblTeleSensorWert (TeleGPSGeraetID, TeleSensorID, SensorWert) VALUES (@geraet, 159, SCOPE_IDENTITY());
END
GO

-- After orders were made from damage points ("SK" route checks): the orders of the client without a position get
-- the position of their point, without a section the section of their point.
IF OBJECT_ID(N'dbo.Auftrag_SK_Update') IS NOT NULL DROP PROCEDURE dbo.Auftrag_SK_Update
GO
CREATE PROCEDURE dbo.Auftrag_SK_Update @intClientID int
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblAuftragserinnerung
    SET X = (SELECT g.X FROM dbo.tblTeleGPS g WHERE g.TeleGPSID = tblAuftragserinnerung.TeleEinsatzID),
        Y = (SELECT g.Y FROM dbo.tblTeleGPS g WHERE g.TeleGPSID = tblAuftragserinnerung.TeleEinsatzID)
    WHERE ClientID = @intClientID AND TeleEinsatzID IS NOT NULL AND ISNULL(X, 0) = 0 AND ISNULL(Y, 0) = 0;
    UPDATE dbo.tblAuftragserinnerung
    SET StraßenID = (SELECT n.Abschnitt FROM dbo.tblTeleGPS g INNER JOIN dbo.[tbl NK Abschnitte] n ON n.NKAbschnittID = g.NKAbschnittID
                     WHERE g.TeleGPSID = tblAuftragserinnerung.TeleEinsatzID)
    WHERE ClientID = @intClientID AND TeleEinsatzID IS NOT NULL AND ISNULL(StraßenID, N'') = N'';
END
GO

-- The road sections a user picked for a report (SubPage_Einsatzmanager_Strassenfilter, bulk copied):
-- StrassenFilterPK the section's Schnitt (TelePOIID).
IF OBJECT_ID(N'dbo.tmptblTeleStrassenFilterIDUser') IS NULL
CREATE TABLE dbo.tmptblTeleStrassenFilterIDUser (
    UserID int NOT NULL,
    StrassenFilterPK int NOT NULL
)
GO

-- ===================================================================================================
-- Schadkatalog (95): the damage catalogue (levels 0..5) edited through value tables; rows (msgNumber, msgType,
-- msgText) with msgType 'Ok'/'ok' and the ID in msgText.
-- ===================================================================================================
IF TYPE_ID(N'dbo.tblt_Stramot_teleKat_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Stramot_teleKat_ValuesToInsert AS TABLE (teleKatColumnName nvarchar(128) NOT NULL, telekatValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Stramot_teleKat_Values') IS NULL
CREATE TYPE dbo.tblt_Stramot_teleKat_Values AS TABLE (telekatalogId int NOT NULL, teleKatColumnName nvarchar(128) NOT NULL, telekatValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Stramot_teleKatIds') IS NULL
CREATE TYPE dbo.tblt_Stramot_teleKatIds AS TABLE (telekatalogId int NOT NULL)
GO
IF TYPE_ID(N'dbo.tblt_Stramot_getKatalogResult') IS NULL
CREATE TYPE dbo.tblt_Stramot_getKatalogResult AS TABLE (TeleKatalogID int, ProbNr nvarchar(20), TeleKatalogParentID int, TeleKatalogGruppeID int,
    Name nvarchar(255), Kurzname nvarchar(255), GueltigAb datetime)
GO

IF OBJECT_ID(N'dbo.Stramot_SetColumn') IS NOT NULL DROP PROCEDURE dbo.Stramot_SetColumn
GO
CREATE PROCEDURE dbo.Stramot_SetColumn @TeleKatalogID int, @ColumnName nvarchar(128), @Value nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @sql nvarchar(max) = N'UPDATE dbo.tblTeleKatalog SET [' + REPLACE(@ColumnName, N']', N']]') + N'] = @v WHERE TeleKatalogID = @id';
    EXEC sp_executesql @sql, N'@v nvarchar(max), @id int', @v = @Value, @id = @TeleKatalogID;
END
GO

IF OBJECT_ID(N'dbo.Stramot_insertKatalog') IS NOT NULL DROP PROCEDURE dbo.Stramot_insertKatalog
GO
CREATE PROCEDURE dbo.Stramot_insertKatalog @teleKatToInsert dbo.tblt_Stramot_teleKat_ValuesToInsert READONLY
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblTeleKatalog (GueltigAb) VALUES (CAST(GETDATE() AS date));
    DECLARE @id int = SCOPE_IDENTITY();
    DECLARE @work TABLE (nr int IDENTITY(1,1), col nvarchar(128), val nvarchar(max));
    INSERT INTO @work (col, val) SELECT teleKatColumnName, telekatValue FROM @teleKatToInsert;
    DECLARE @nr int = 0, @col nvarchar(128), @val nvarchar(max);
    WHILE EXISTS (SELECT 1 FROM @work WHERE nr > @nr)
    BEGIN
        SELECT TOP 1 @nr = nr, @col = col, @val = val FROM @work WHERE nr > @nr ORDER BY nr;
        EXEC dbo.Stramot_SetColumn @id, @col, @val;
    END
    UPDATE dbo.tblTeleKatalog SET TeleKatalogHash = CAST(TeleKatalogParentID AS nvarchar(20)) + N'|' + ISNULL(Name, N'') WHERE TeleKatalogID = @id;
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@id AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Stramot_updateKatalog') IS NOT NULL DROP PROCEDURE dbo.Stramot_updateKatalog
GO
CREATE PROCEDURE dbo.Stramot_updateKatalog @ToUpdate dbo.tblt_Stramot_teleKat_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @work TABLE (nr int IDENTITY(1,1), id int, col nvarchar(128), val nvarchar(max));
    INSERT INTO @work (id, col, val) SELECT telekatalogId, teleKatColumnName, telekatValue FROM @ToUpdate;
    DECLARE @nr int = 0, @id int, @col nvarchar(128), @val nvarchar(max);
    WHILE EXISTS (SELECT 1 FROM @work WHERE nr > @nr)
    BEGIN
        SELECT TOP 1 @nr = nr, @id = id, @col = col, @val = val FROM @work WHERE nr > @nr ORDER BY nr;
        EXEC dbo.Stramot_SetColumn @id, @col, @val;
    END
    SELECT 0 AS msgNumber, N'Ok' AS msgType, CAST(MAX(id) AS nvarchar(20)) AS msgText FROM @work;
END
GO

-- A copy of an entry (without its children) beside it; one row with the new ID.
IF OBJECT_ID(N'dbo.Stramot_copyKatalog') IS NOT NULL DROP PROCEDURE dbo.Stramot_copyKatalog
GO
CREATE PROCEDURE dbo.Stramot_copyKatalog @ToCopy dbo.tblt_Stramot_teleKatIds READONLY
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblTeleKatalog (ProbNr, TeleKatalogParentID, TeleKatalogGruppeID, Name, Kurzname, TeleKatalogHash, Verarbeitung, IsDeleted, GueltigAb)
    SELECT ProbNr, TeleKatalogParentID, TeleKatalogGruppeID, Name + N' (Kopie)', Kurzname, TeleKatalogHash, Verarbeitung, 0, CAST(GETDATE() AS date)
    FROM dbo.tblTeleKatalog WHERE TeleKatalogID IN (SELECT telekatalogId FROM @ToCopy);
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(SCOPE_IDENTITY() AS nvarchar(20)) AS msgText;
END
GO

-- Deletes the entries and everything below them.
IF OBJECT_ID(N'dbo.Stramot_deleteKatalog') IS NOT NULL DROP PROCEDURE dbo.Stramot_deleteKatalog
GO
CREATE PROCEDURE dbo.Stramot_deleteKatalog @toDelete dbo.tblt_Stramot_teleKatIds READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblTeleKatalog WHERE TeleKatalogID IN (SELECT telekatalogId FROM @toDelete);
    WHILE EXISTS (SELECT 1 FROM dbo.tblTeleKatalog c WHERE c.TeleKatalogParentID <> -1
                  AND NOT EXISTS (SELECT 1 FROM dbo.tblTeleKatalog p WHERE p.TeleKatalogID = c.TeleKatalogParentID))
        DELETE FROM dbo.tblTeleKatalog WHERE TeleKatalogParentID <> -1
            AND TeleKatalogParentID NOT IN (SELECT TeleKatalogID FROM dbo.tblTeleKatalog);
END
GO

-- The entries valid on @validForDate (not deleted, valid from then or earlier) into the caller's
-- #Stramot_getKatalogValidForDateResults.
IF OBJECT_ID(N'dbo.Stramot_getKatalogValidForDate') IS NOT NULL DROP PROCEDURE dbo.Stramot_getKatalogValidForDate
GO
CREATE PROCEDURE dbo.Stramot_getKatalogValidForDate @validForDate datetime
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO #Stramot_getKatalogValidForDateResults (TeleKatalogID, ProbNr, TeleKatalogParentID, TeleKatalogGruppeID, Name, Kurzname, GueltigAb)
    SELECT TeleKatalogID, ProbNr, TeleKatalogParentID, TeleKatalogGruppeID, Name, Kurzname, GueltigAb
    FROM dbo.tblTeleKatalog WHERE IsDeleted = 0 AND (GueltigAb IS NULL OR GueltigAb <= @validForDate);
END
GO

-- Entries that end above the last level (@maxRank) without an entry below them.
IF OBJECT_ID(N'dbo.Stramot_getIncompleteKatalogEntries') IS NOT NULL DROP PROCEDURE dbo.Stramot_getIncompleteKatalogEntries
GO
CREATE PROCEDURE dbo.Stramot_getIncompleteKatalogEntries @maxRank int = 5, @validForDate datetime = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT k.TeleKatalogID, k.Name, k.TeleKatalogGruppeID
    FROM dbo.tblTeleKatalog k
    WHERE k.IsDeleted = 0 AND k.TeleKatalogGruppeID < @maxRank AND (@validForDate IS NULL OR k.GueltigAb IS NULL OR k.GueltigAb <= @validForDate)
      AND NOT EXISTS (SELECT 1 FROM dbo.tblTeleKatalog c WHERE c.TeleKatalogParentID = k.TeleKatalogID AND c.IsDeleted = 0)
    ORDER BY k.TeleKatalogID;
END
GO

-- ===================================================================================================
-- Tourenzuweisung (98): winter-service tours and the road sections assigned to them in order.
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblWDTouren') IS NULL
CREATE TABLE dbo.tblWDTouren (
    TourID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    TourNr int NULL,
    TourName nvarchar(255) NULL,
    TourBemerk nvarchar(max) NULL,
    TourKM float NULL,
    Farbe nvarchar(20) NULL
)
GO
IF OBJECT_ID(N'dbo.tblWDTourenStrecken') IS NULL
CREATE TABLE dbo.tblWDTourenStrecken (
    TStreckID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TourID int NOT NULL,
    Abschnitt nvarchar(50) NULL,
    Einheit nvarchar(50) NULL,
    Menge float NULL, -- the quantity of the section on the tour (MainPage_Orte, tab Touren; Tourenzuweisung)
    AuftragserinnID int NULL, -- the order (tblAuftragsErinnerung)
    Sorting int NULL,
    ClientID int NULL,
    Bemerkungen nvarchar(max) NULL,
    HaltungsID int NULL, -- the sewer section of the stretch (tblNK_Haltung)
    Beginn nvarchar(255) NULL,
    Ende nvarchar(255) NULL
)
GO
-- The sewer sections (Haltungen) of a section (tbl NK Abschnitte) with their measurements (the tour's sort subpage).
IF OBJECT_ID(N'dbo.tblNK_Haltung') IS NULL
CREATE TABLE dbo.tblNK_Haltung (
    HaltungID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NKAbschnittID int NULL,
    Durchm float NULL,
    Ansicht nvarchar(255) NULL,
    HoeheG1 float NULL,
    HoeheG2 float NULL,
    Hoehe3 float NULL,
    HoeheG4 float NULL,
    LHZO1 float NULL,
    LHZO2 float NULL,
    LHZO3 float NULL,
    LHZO4 float NULL,
    LHZO5 float NULL,
    LHZO6 float NULL,
    LHZO7 float NULL,
    LHZO8 float NULL,
    LHZO9 float NULL,
    LHZO10 float NULL
)
GO
-- A tour's stretches with their section (by its name, as the stretch holds it): RechNKAbschnittID its id.
IF OBJECT_ID(N'dbo.tblWDTourenStrecken_View') IS NULL
EXEC(N'CREATE VIEW dbo.tblWDTourenStrecken_View AS
SELECT s.TStreckID, s.TourID, s.HaltungsID, n.NKAbschnittID AS RechNKAbschnittID, n.Abschnitt, s.Beginn, s.Ende, s.Sorting, s.ClientID
FROM dbo.tblWDTourenStrecken s
    LEFT JOIN dbo.[tbl NK Abschnitte] n ON n.ClientID = s.ClientID AND n.Abschnitt = s.Abschnitt')
GO

-- ===================================================================================================
-- Aufmaßübersicht (185): the quantities of the day reports booked on orders, by what they are billed on (the kind of
-- work of a device group, the department code of the staff, 'Sonst. Kosten' for material with its price).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.vw_LVKosten_Wasser_Brandenburg') IS NULL
EXEC(N'CREATE VIEW dbo.vw_LVKosten_Wasser_Brandenburg AS
SELECT ROW_NUMBER() OVER (ORDER BY x.Zeitraum, x.AuftragserinnID, x.Art, x.ID) AS LaufendeNr, x.*
FROM (
    SELECT 1 AS Art, g.ID, n.AuftrErinnID AS AuftragserinnID, ks.VerwKostenstCode, a.FreiAuftNr AS LVPosition_A, gg.GerätegruppeEinsatzart AS LVPosition_B,
        ISNULL(a.Ortsbeschr, a.StraßenID) AS Ort, n.Bemerkung, n.Datum AS Zeitraum, gg.GerätegruppeEinsatzart AS Abrechnungsgrundlage, N''Std.'' AS Einheit,
        g.Stunden AS Menge, CAST(NULL AS decimal(18,4)) AS Eur, g.Gesamt AS RechnKosten, CAST(NULL AS nvarchar(50)) AS RechnNr, n.[Year], n.ClientID
    FROM dbo.[tbl Nachk Geräte] g
        INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr]
        INNER JOIN dbo.tblAuftragserinnerung a ON a.AuftragsErinnID = n.AuftrErinnID
        LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = a.VerwKostenstID
        LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.Kennzeichen = g.Kennzeichen AND f.ClientID = n.ClientID AND f.[Year] = n.[Year]
        LEFT JOIN dbo.[tblGerätegruppe] gg ON gg.GeräteGrID = f.GeräteGrID
    UNION ALL
    SELECT 2, p.ID, n.AuftrErinnID, ks.VerwKostenstCode, a.FreiAuftNr, vb.VerwFachberCode, ISNULL(a.Ortsbeschr, a.StraßenID), n.Bemerkung, n.Datum,
        vb.VerwFachberCode, N''Std.'', p.Std, NULL, p.GesamtPersonal, NULL, n.[Year], n.ClientID
    FROM dbo.[tbl Nachk Personal] p
        INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = p.[Blatt Nr]
        INNER JOIN dbo.tblAuftragserinnerung a ON a.AuftragsErinnID = n.AuftrErinnID
        LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = a.VerwKostenstID
        LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.Name AND d.ClientID = n.ClientID AND d.[Year] = n.[Year]
        LEFT JOIN dbo.tblVerwFachbereiche vb ON vb.VerwFachberID = d.VerwFachberID AND vb.ClientID = n.ClientID
    UNION ALL
    SELECT 3, m.ID, n.AuftrErinnID, ks.VerwKostenstCode, a.FreiAuftNr, m.Material, ISNULL(a.Ortsbeschr, a.StraßenID), n.Bemerkung, n.Datum,
        N''Sonst. Kosten'', mt.Einheit, m.Menge, m.GesamtMaterial / NULLIF(m.Menge, 0), m.GesamtMaterial, NULL, n.[Year], n.ClientID
    FROM dbo.[tbl Nachk Material] m
        INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = m.[Blatt Nr]
        INNER JOIN dbo.tblAuftragserinnerung a ON a.AuftragsErinnID = n.AuftrErinnID
        LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = a.VerwKostenstID
        LEFT JOIN dbo.tblMaterial mt ON mt.ClientID = n.ClientID AND mt.Material = m.Material
) x')
GO

-- needed by 006 GalriTix (TelePOI info, Telematik points of an Einsatz)
-- Road sections of TelePOIs (Schnitt = TelePOIID); Zugewiesen = 1 with the section the TelePOI is assigned to
-- (RefNKAbschnID, a reference place) in Abschnitt.
IF OBJECT_ID(N'dbo.vw_TeleAbschnitt') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleAbschnitt AS
SELECT n.SchnittID AS Schnitt, n.NKAbschnittID, n.ClientID, n.Klasse, n.Zwischen, n.[NK-Abschnitt],
       ISNULL(r.Abschnitt, n.Abschnitt) AS Abschnitt, CASE WHEN r.NKAbschnittID IS NULL THEN 0 ELSE 1 END AS Zugewiesen
FROM dbo.[tbl NK Abschnitte] n
    LEFT JOIN dbo.[tbl NK Abschnitte] r ON r.NKAbschnittID = n.RefNKAbschnID AND r.NKAbschnittID <> n.NKAbschnittID
WHERE n.SchnittID IS NOT NULL AND n.IsDeleted = 0')
GO

-- ===================================================================================================
-- Kataster (the register's page, "Kataster-<register>"): the grid of all generations and the older filter
-- model of the page's own next-visit rule.
-- ===================================================================================================
-- The grid of all generations (UC_Flexi, FlexiStatus 3) reads [tmptblFlexi<KatasterName>_<ClientID>] in place
-- of the register's grid table [vw_Flexi<KatasterName>_<ClientID>] (003 KatasterFlexi_Update): the same columns,
-- one row per object and generation, Akt_Generation the row's generation, the control and field values those of
-- that generation. It is built anew each time.
IF OBJECT_ID(N'dbo.KatasterFlexi_GenerationsDetails') IS NOT NULL DROP PROCEDURE dbo.KatasterFlexi_GenerationsDetails
GO
CREATE PROCEDURE dbo.KatasterFlexi_GenerationsDetails
    @strKatasterName nvarchar(100),
    @intClientID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @KatasterID int, @StandardID int;
    SELECT TOP 1 @KatasterID = k.ObjectKatasterID, @StandardID = k.ObjectKatasterStandardID
    FROM dbo.tblObjectServerKontrollField f
        INNER JOIN dbo.tblObjectKataster k ON k.ClientID = f.ClientID AND k.ObjectKatasterStandardID = f.ObjectKatasterStandardID
    WHERE f.KatasterName = @strKatasterName AND f.ClientID = @intClientID;
    IF @KatasterID IS NULL RETURN;
    DECLARE @Table nvarchar(300) = QUOTENAME(N'tmptblFlexi' + @strKatasterName + N'_' + CAST(@intClientID AS nvarchar(20)));
    EXEC dbo.KatasterFlexi_Build @KatasterID, @StandardID, @intClientID, @strKatasterName, @Table, 1;
END
GO

-- The filters of the page's own next-visit rule (MainPage_Kataster.GetNextVisitDate, which no code calls; the
-- register's rule is 003's Kataster.GetNextVisitDate on tblFlexiFilter): a filter's SQL text
-- (MobileSQLFilter, naming the grid table's columns) and its field conditions (FieldNameID: negative for the
-- head fields, else tblObjectServerKontrollField.ObjectKontrollFieldID), joined by ObjectFilterID from
-- tblObjectNextVisitOffsetDays.
IF OBJECT_ID(N'dbo.tblObjectFilter') IS NULL
CREATE TABLE dbo.tblObjectFilter (
    ObjectFilterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    checkObjectSQL nvarchar(max) NULL,
    MobileSQLFilter nvarchar(max) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectFilterDetail') IS NULL
CREATE TABLE dbo.tblObjectFilterDetail (
    ObjectFilterDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectFilterID int NOT NULL,
    FieldNameID int NOT NULL,
    FieldValue nvarchar(max) NULL,
    useAnd bit NOT NULL DEFAULT (1)
)
GO

-- ===================================================================================================
-- Grünflächenmanager (82), Bestandszuweisung (97), Orte (22): the objects kept on a road section (tblBestand:
-- Abschnitt and Bauwerk by their names, as the pages' combo boxes give them; its size in the Bauwerk's Einheit),
-- the care passes of a performance area (tblLeistungPflegegang) and how much of an object each pass covers and how
-- often (tblBestandsPflege, "Pflegegänge verwalten"; GesamtMenge = quantity × passes).
-- vw_GruenflaechenManagement_Soll_Ist: one row (RNr) per object and care pass, with its section and the section's
-- geography; SollMenge the pass's GesamtMenge, Menge (done) its quantity for each day report of the pass's
-- performance area on the section in the year; Sort 1 done, 2 begun, 3 open (its first digit colours the badge).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblBestand') IS NULL
CREATE TABLE dbo.tblBestand (
    Bestandsnr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Abschnitt nvarchar(255) NULL,
    Bauwerk nvarchar(255) NULL,
    [Größe/Menge] float NULL
)
GO

IF OBJECT_ID(N'dbo.tblLeistungPflegegang') IS NULL
CREATE TABLE dbo.tblLeistungPflegegang (
    LeistungPflegegangID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    ProbNr int NOT NULL,
    Sorting int NULL,
    Description nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblBestandsPflege') IS NULL
CREATE TABLE dbo.tblBestandsPflege (
    BestandsPflegeID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BestandsNr int NOT NULL,
    LeistungPflegegangID int NOT NULL,
    BestPflMenge float NULL,
    AnzDurchgang int NULL,
    GesamtMenge AS (BestPflMenge * AnzDurchgang),
    [Year] int NULL
)
GO

IF OBJECT_ID(N'dbo.vw_GruenflaechenManagement_Soll_Ist') IS NULL
EXEC(N'CREATE VIEW dbo.vw_GruenflaechenManagement_Soll_Ist AS
SELECT x.RNr, x.ClientID, x.[Year], x.NKAbschnittID, x.Abschnitt, x.NKGeography, x.Bestandsnr, x.Bauwerk, x.Einheit, x.ProbNr, x.Tätigkeit,
    x.SollMenge, x.Menge,
    CASE WHEN x.Menge >= x.SollMenge THEN N''1 erledigt'' WHEN x.Menge > 0 THEN N''2 begonnen'' ELSE N''3 offen'' END AS Sort
FROM (SELECT bp.BestandsPflegeID AS RNr, b.ClientID, lp.[Year], nk.NKAbschnittID, nk.Abschnitt, nk.NKGeography, b.Bestandsnr, b.Bauwerk, bw.Einheit,
          lp.ProbNr, l.Tätigkeit, ISNULL(bp.GesamtMenge, 0) AS SollMenge,
          ISNULL(bp.BestPflMenge, 0) * (SELECT COUNT(*) FROM dbo.[tbl Nachkalkulation] n
              WHERE n.ClientID = b.ClientID AND n.[Year] = lp.[Year] AND n.ProbNr = lp.ProbNr AND n.NKAbschnittID = nk.NKAbschnittID) AS Menge
      FROM dbo.tblBestandsPflege bp
          INNER JOIN dbo.tblBestand b ON b.Bestandsnr = bp.BestandsNr
          INNER JOIN dbo.[tbl NK Abschnitte] nk ON nk.ClientID = b.ClientID AND nk.Abschnitt = b.Abschnitt
          INNER JOIN dbo.tblLeistungPflegegang lp ON lp.LeistungPflegegangID = bp.LeistungPflegegangID
          LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = lp.ProbNr AND l.ClientID = lp.ClientID AND l.[Year] = lp.[Year]
          LEFT JOIN dbo.tblBauwerke bw ON bw.ClientID = b.ClientID AND bw.Bauwerk = b.Bauwerk) x')
GO

-- ===================================================================================================
-- Einsatzmanager (64/73): the stretches of a deployment, each from one GPS point to another (VonTeleGPSID ..
-- BisTeleGPSID of tblTeleGPS) with the distance driven and the standing time in seconds, from which the page's
-- start puts Dauer, Distanz, Standzeit and Bis back on tblTeleEinsatz (RepairTeleEinsatzzeiten) and admin mode
-- finds deployments whose stretches take in points of another (GetAllBrokenEinsatzIDs); and the status a deployment
-- is given (fctChangeTeleEinsatzstatus: EinsatzNr the TeleEinsatzID, Einsatzstatus the status type's text).
-- ===================================================================================================
IF OBJECT_ID(N'dbo.tblTeleEinsatzZeit') IS NULL
CREATE TABLE dbo.tblTeleEinsatzZeit (
    TeleEinsatzZeitID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleEinsatzID int NOT NULL,
    VonTeleGPSID int NOT NULL,
    BisTeleGPSID int NOT NULL,
    Distanz float NULL,
    Standzeit int NULL
)
GO

IF OBJECT_ID(N'dbo.tblMedes_CynerenEinsatzmanager') IS NULL
CREATE TABLE dbo.tblMedes_CynerenEinsatzmanager (
    EinsatzmanagerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EinsatzNr int NOT NULL,
    Einsatzstatus nvarchar(100) NULL
)
GO

-- ===================================================================================================
-- Data fields of the Betrieb pages (Auftragsmanager, Unfälle, Unfalldokumentation, Ressourcenmanager 2,
-- Bestandszuweisung, Leistungserfassung, Straßenzuweisung and their dialogs): each field's title in the page's XAML
-- names its tblSQLBuColumn row (Mod_Fields, Mod_Save). ColumnName is the column as the page's grid source and its save
-- name it; ColumnType as Mod_Save reads it: 1 yes/no, 4 number, 8 date, 0 text.
-- ===================================================================================================
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1200)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1200, N'tblAuftragserinnerung');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID = 1200)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (1200001, 1200, N'AuftragsstatusID', 4, N'Auftragsstatus', 1),
 (1200002, 1200, N'X', 4, N'X', 1),
 (1200003, 1200, N'Y', 4, N'Y', 1),
 (1200004, 1200, N'User', 0, N'Erstellt von', 0),
 (1200005, 1200, N'Erledigt', 1, N'Erledigt', 1),
 (1200006, 1200, N'TeleEinsatzID', 4, N'Schadpunkt', 1),
 (1200007, 1200, N'Timestamp', 8, N'Erstellt am', 0),
 (1200008, 1200, N'AuftragsErinnID', 4, N'Auftragsnummer', 0),
 (1200009, 1200, N'MerkDatum', 8, N'Merkdatum', 1),
 (1200010, 1200, N'Name', 0, N'Name', 1),
 (1200011, 1200, N'Auftrag', 0, N'Auftrag', 1),
 (1200012, 1200, N'AuftragsDatum', 8, N'Auftragsdatum', 1),
 (1200013, 1200, N'FreiAuftNr', 0, N'Freie Auftragsnummer', 1),
 (1200014, 1200, N'Kategorie', 4, N'Kategorie', 1),
 (1200015, 1200, N'AuftrUnterscheid', 4, N'Auftragsart', 1),
 (1200016, 1200, N'Ortsbeschr', 0, N'Ortsbeschreibung', 1),
 (1200017, 1200, N'ProbNr', 0, N'Leistungsbereich', 1),
 (1200018, 1200, N'AusfuehrDurch', 0, N'Ausführung durch', 1),
 (1200019, 1200, N'BuchPers', 0, N'Gebuchtes Personal', 0),
 (1200020, 1200, N'ErledigungsTermin', 8, N'Termin', 1),
 (1200021, 1200, N'ErledigtAm', 8, N'Erledigt am', 1),
 (1200022, 1200, N'Priorität', 4, N'Priorität', 1),
 (1200023, 1200, N'BearbeiterID', 4, N'Sachbearbeiter', 1),
 (1200024, 1200, N'AnsprechPartner', 0, N'Ansprechpartner', 1),
 (1200025, 1200, N'What3Words', 0, N'What3Words', 1),
 (1200026, 1200, N'Sonstiges', 0, N'Sonstiges', 1),
 (1200027, 1200, N'MWSt', 4, N'MwSt.', 1),
 (1200028, 1200, N'Vorkkosten', 4, N'Vorkosten', 1),
 (1200029, 1200, N'AuftragFür', 4, N'Auftrag für', 1),
 (1200030, 1200, N'Kundennummer', 4, N'Kunde', 1),
 (1200031, 1200, N'VerwHauhsID', 4, N'Kostenträger', 1),
 (1200032, 1200, N'SachkontoID', 4, N'Sachkonto', 1),
 (1200033, 1200, N'VerwKostenstID', 4, N'Kostenstelle', 1),
 -- Unfälle (SaveData writes the table's own columns) and its new-record dialog (Pflichtangaben)
 (1200034, 1200, N'Status', 4, N'Status', 1),
 (1200035, 1200, N'Terminwunsch', 0, N'Terminwunsch', 1),
 (1200036, 1200, N'StraßenID', 0, N'Ort', 1),
 (1200037, 1200, N'Tätigkeit', 0, N'Arbeit', 1),
 (1200038, 1200, N'Kennzeichen', 0, N'Fahrzeug', 1),
 (1200039, 1200, N'Ortsbezeichnung', 0, N'Ortsbezeichnung', 1);
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuColumnID = 1200040)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar, Pflichtfeld) VALUES
 (1200040, 1200, N'Name', 0, N'Name', 1, 1),
 (1200041, 1200, N'MerkDatum', 8, N'Datum', 1, 1),
 (1200042, 1200, N'AuftragsDatum', 8, N'Auftragsdatum', 1, 1),
 (1200043, 1200, N'Auftrag', 0, N'Unfall', 1, 1);
GO
-- Ressourcenmanager 2 (the free stock issues); its resource fields keep the numbers the page's code names
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1201)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1201, N'tblfreieLagerausgabe');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID = 1201)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (1201001, 1201, N'Datum', 8, N'Datum', 1),
 (1254346648, 1201, N'Kennzeichen', 0, N'Ressource (Fahrzeuge)', 1),
 (1440239291, 1201, N'Material', 0, N'Ressource (Material)', 1),
 (-1856673822, 1201, N'Artikel', 0, N'Ressource (Artikel)', 1),
 (1201002, 1201, N'Einheit', 0, N'Einheit', 1),
 (1201003, 1201, N'Menge', 4, N'Menge', 1),
 (1201004, 1201, N'EPreis', 4, N'E-Preis', 1),
 (1201005, 1201, N'Gesamt', 4, N'Gesamt', 0),
 (1201006, 1201, N'RückstellMenge', 4, N'Rückstellmenge', 0),
 (1201007, 1201, N'Herausgeber', 0, N'Herausgeber', 1),
 (1201008, 1201, N'Empfänger', 4, N'Empfänger', 1),
 (1201009, 1201, N'SollZurück', 1, N'Soll zurück', 1),
 (1201010, 1201, N'geplRückgabeDatum', 8, N'Geplante Rückgabe', 1),
 (1201011, 1201, N'Rückgabe', 8, N'Rückgabe', 1),
 (1201012, 1201, N'AuftragserinnID', 4, N'Auftrag', 1),
 (1201013, 1201, N'geplRückgabeTermin', 0, N'Rückgabetermin', 1),
 (1201014, 1201, N'LagerArtID', 4, N'Lager', 0),
 (1201015, 1201, N'isChecked', 1, N'Geprüft', 1),
 (1201016, 1201, N'Auftrag', 4, N'Auftragsnummer', 0),
 (1201017, 1201, N'RechnID', 4, N'Rechnung', 0),
 (1201018, 1201, N'FreieLagerID', 4, N'Nr.', 0),
 (1201019, 1201, N'Timestamp', 8, N'Erstellt am', 0),
 (1201020, 1201, N'Zweck', 4, N'Zweck', 1),
 (1201021, 1201, N'Abschnitt', 4, N'Abschnitt', 1),
 (1201022, 1201, N'DeleteTimeStampArtikel', 8, N'Gelöscht am', 0),
 (1201023, 1201, N'ClientID', 4, N'Mandant', 0),
 (1201024, 1201, N'Year', 4, N'Jahr', 0),
 (1201025, 1201, N'DeleteUserIDArtikel', 4, N'Gelöscht von', 0),
 (1201026, 1201, N'User', 0, N'Erstellt von', 0);
GO
-- Leistungserfassung (the day reports)
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1202)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1202, N'tbl Nachkalkulation');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID = 1202)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (1202001, 1202, N'Datum', 8, N'Datum', 1),
 (1202002, 1202, N'erstellt von', 0, N'Verantwortlicher', 1),
 (1202003, 1202, N'ProbNr', 4, N'Tätigkeit', 1),
 (1202004, 1202, N'AuftrErinnID', 4, N'Auftrag', 1),
 (1202005, 1202, N'NKAbschnittID', 4, N'Ort', 1),
 (1202006, 1202, N'KolID', 4, N'Kolonne', 1),
 (1202007, 1202, N'Pflegestufe', 0, N'Pflegestufe', 1),
 (1202008, 1202, N'Wetter', 0, N'Wetter', 1);
GO
-- Bestandszuweisung (the stock of a section); the save's duplicate check names Bauwerk and Abschnitt by their numbers
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1203)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1203, N'tblBestand');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID = 1203)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (857924641, 1203, N'Bauwerk', 0, N'Bauwerk', 1),
 (1203001, 1203, N'Größe/Menge', 4, N'Größe/Menge', 1),
 (1203002, 1203, N'Einheit', 0, N'Einheit', 0),
 (-1247849715, 1203, N'Abschnitt', 0, N'Abschnitt', 1);
GO
-- Straßenzuweisung (the sections, their road POI's buffer); the page's save tells the fields by their titles
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1204)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1204, N'tbl NK Abschnitte'), (1205, N'tblTelePOI');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID = 1204)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (1204001, 1204, N'User', 0, N'Erstellt von', 0),
 (1204002, 1204, N'Timestamp', 8, N'Erstellt am', 0),
 (1204003, 1204, N'NKAbschnittID', 4, N'Nr.', 0),
 (1204004, 1204, N'SchnittID', 0, N'Schnitt', 0),
 (1204005, 1204, N'Klasse', 0, N'Klasse', 1),
 (1204006, 1204, N'Zwischen', 0, N'Ort', 1),
 (1204007, 1204, N'NK-Abschnitt', 0, N'Ortsdetail', 1),
 (1204008, 1204, N'RefNKAbschnID', 4, N'Referenzort', 1),
 (1204009, 1204, N'Kunde', 4, N'Kunde', 1),
 (1205001, 1205, N'PufferMeter', 4, N'Puffermeter', 1),
 (1205002, 1205, N'GueltigAb', 8, N'Gültig ab', 0);
-- its new-place dialog (Pflichtangaben)
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuColumnID = 1205003)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar, Pflichtfeld) VALUES
 (1205003, 1205, N'TelePOIID', 4, N'POI-Nr.', 1, 1),
 (1205004, 1205, N'POITypID', 4, N'Art', 1, 1),
 (1205005, 1205, N'Kontrolleur', 0, N'Kontrolleur', 1, 1),
 (1205006, 1205, N'Abschnitt', 0, N'Ortsdetail', 1, 1);
GO
-- Unfalldokumentation (an accident's documentation on its order)
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuColumnID = 1200044)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar) VALUES
 (1200044, 1200, N'Datum', 8, N'Datum', 1),
 (1200045, 1200, N'UnfallschadenNr', 4, N'Unfallschaden-Nr.', 1),
 (1200046, 1200, N'Unfallschadenort', 0, N'Schadenort', 1),
 (1200047, 1200, N'Betriebskilometer', 4, N'Betriebskilometer', 1),
 (1200048, 1200, N'Richtungsfahrbahn', 0, N'Richtungsfahrbahn', 1),
 (1200049, 1200, N'Schadenaufnehmender', 0, N'Schadenaufnehmender', 1),
 (1200050, 1200, N'Temperatur', 0, N'Temperatur', 1),
 (1200051, 1200, N'Witterungsverhältnis', 0, N'Witterung', 1),
 (1200052, 1200, N'Fahrbahnverhältnisse', 0, N'Fahrbahnverhältnisse', 1),
 (1200053, 1200, N'Zeitdoku1', 0, N'Zeit 1', 1),
 (1200054, 1200, N'ZeitdokuVon1', 0, N'von', 1),
 (1200055, 1200, N'ZeitdokuBis1', 0, N'bis', 1),
 (1200056, 1200, N'ZeitdokuStd1', 0, N'Std.', 0),
 (1200057, 1200, N'Zeitdoku2', 0, N'Zeit 2', 1),
 (1200058, 1200, N'ZeitdokuVon2', 0, N'von', 1),
 (1200059, 1200, N'ZeitdokuBis2', 0, N'bis', 1),
 (1200060, 1200, N'ZeitdokuStd2', 0, N'Std.', 0),
 (1200061, 1200, N'Zeitdoku3', 0, N'Zeit 3', 1),
 (1200062, 1200, N'ZeitdokuVon3', 0, N'von', 1),
 (1200063, 1200, N'ZeitdokuBis3', 0, N'bis', 1),
 (1200064, 1200, N'ZeitdokuStd3', 0, N'Std.', 0),
 (1200065, 1200, N'Schäden', 0, N'Schäden', 1),
 (1200066, 1200, N'Unfallhergang', 0, N'Unfallhergang', 1),
 (1200067, 1200, N'Tätigkeiten', 0, N'Tätigkeiten', 1),
 (1200068, 1200, N'Tätigkeiten2', 0, N'Tätigkeiten 2', 1),
 (1200069, 1200, N'Pers1', 0, N'Personal 1', 1),
 (1200070, 1200, N'PersVon1', 0, N'von', 1),
 (1200071, 1200, N'PersBis1', 0, N'bis', 1),
 (1200072, 1200, N'PersStd1', 0, N'Std.', 0),
 (1200073, 1200, N'Pers2', 0, N'Personal 2', 1),
 (1200074, 1200, N'PersVon2', 0, N'von', 1),
 (1200075, 1200, N'PersBis2', 0, N'bis', 1),
 (1200076, 1200, N'PersStd2', 0, N'Std.', 0),
 (1200077, 1200, N'Pers3', 0, N'Personal 3', 1),
 (1200078, 1200, N'PersVon3', 0, N'von', 1),
 (1200079, 1200, N'PersBis3', 0, N'bis', 1),
 (1200080, 1200, N'PersStd3', 0, N'Std.', 0),
 (1200081, 1200, N'KFZ1', 0, N'Fahrzeug 1', 1),
 (1200082, 1200, N'KFZVon1', 0, N'von', 1),
 (1200083, 1200, N'KFZBis1', 0, N'bis', 1),
 (1200084, 1200, N'KFZStd1', 0, N'Std.', 0),
 (1200085, 1200, N'KFZ2', 0, N'Fahrzeug 2', 1),
 (1200086, 1200, N'KFZVon2', 0, N'von', 1),
 (1200087, 1200, N'KFZBis2', 0, N'bis', 1),
 (1200088, 1200, N'KFZStd2', 0, N'Std.', 0),
 (1200089, 1200, N'KFZ3', 0, N'Fahrzeug 3', 1),
 (1200090, 1200, N'KFZVon3', 0, N'von', 1),
 (1200091, 1200, N'KFZBis3', 0, N'bis', 1),
 (1200092, 1200, N'KFZStd3', 0, N'Std.', 0),
 (1200093, 1200, N'Mat1', 0, N'Material 1', 1),
 (1200094, 1200, N'MatVon1', 0, N'von', 1),
 (1200095, 1200, N'MatBis1', 0, N'bis', 1),
 (1200096, 1200, N'MatStd1', 0, N'Std.', 0),
 (1200097, 1200, N'Mat2', 0, N'Material 2', 1),
 (1200098, 1200, N'MatVon2', 0, N'von', 1),
 (1200099, 1200, N'MatBis2', 0, N'bis', 1),
 (1200100, 1200, N'MatStd2', 0, N'Std.', 0),
 (1200101, 1200, N'Mat3', 0, N'Material 3', 1),
 (1200102, 1200, N'MatVon3', 0, N'von', 1),
 (1200103, 1200, N'MatBis3', 0, N'bis', 1),
 (1200104, 1200, N'MatStd3', 0, N'Std.', 0),
 (1200105, 1200, N'ToDo1', 0, N'ToDo 1', 1),
 (1200106, 1200, N'ToDoVon1', 0, N'von', 1),
 (1200107, 1200, N'ToDo2', 0, N'ToDo 2', 1),
 (1200108, 1200, N'ToDoVon2', 0, N'von', 1),
 (1200109, 1200, N'ToDo3', 0, N'ToDo 3', 1),
 (1200110, 1200, N'ToDoVon3', 0, N'von', 1);
GO

-- ===================================================================================================
-- Data fields of the Betrieb pages Tourenzuweisung (98), Prüftermine (132) and the Infocenter's new-entry dialog
-- (SubPage_Infocenter_Neu; the Infocenter, Aufmaßübersicht, PWC and Page_Preise have no data field in their XAML):
-- each field's title in the page's XAML names its tblSQLBuColumn row (Mod_Fields, Mod_Save). ColumnName is the column
-- as the page's grid source and its save name it (the Prüftermin's date is the grid's AktPrüfDatum through
-- tblFlexiColumns.BUColumnID); ColumnType as Mod_Save reads it: 1 yes/no, 4 number, 8 date, 0 text. The numbers
-- Tourenzuweisung's code names (TourID, Abschnitt, Sorting) keep their value; its tour title's colour is the tour's
-- Farbe (GetTourColor reads the column its UC_EditColorColumnID names).
-- ===================================================================================================
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1300)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1300, N'tblWDTourenStrecken'), (1301, N'tblFahrzeugPrüfTermine'), (1302, N'tblFieldValue'),
 (1303, N'tblWDTouren');
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID BETWEEN 1300 AND 1303)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Pflichtfeld) VALUES
 (-711971661, 1300, N'TourID', 4, N'Tour', 1),
 (345315901, 1300, N'Abschnitt', 0, N'Abschnitt', 0),
 (1300001, 1300, N'Menge', 4, N'Menge', 0),
 (1300002, 1300, N'Einheit', 0, N'Einheit', 0),
 (-1308071238, 1300, N'Sorting', 4, N'Reihenfolge', 0),
 (1300003, 1300, N'Bemerkungen', 0, N'Bemerkungen', 0),
 (1301001, 1301, N'PrüfTerminID', 4, N'Prüftermin', 0),
 (1301002, 1301, N'AuftragsErinnID', 4, N'Auftrag', 0),
 (1301003, 1301, N'Kennzeichen', 0, N'Kennzeichen', 1),
 (1301004, 1301, N'PrüfID', 4, N'Prüfart', 1),
 (1301005, 1301, N'Prüfstatus', 0, N'Status', 0),
 (1301006, 1301, N'PrüfTermin', 8, N'Termin', 0),
 (1301007, 1301, N'KM', 4, N'Kilometer', 0),
 (1301008, 1301, N'BetrStd', 4, N'Betriebsstunden', 0),
 (1301009, 1301, N'Notiz', 0, N'Kurznotiz', 0),
 (1302001, 1302, N'secondFieldValue', 8, N'Datum', 1),
 (1302002, 1302, N'FieldValue', 0, N'Beschreibung', 1),
 (1303001, 1303, N'Farbe', 0, N'Farbe', 0);
GO
