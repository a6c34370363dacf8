-- Schema used by 003 cyneren.base's SQL helpers (SQL.vb, Functions.vb, GetValues.vb, SetValues.vb).
-- Loaded by the SQL Server stand-in (stubs/SqlServer) into every new database, files in name order.

IF OBJECT_ID(N'dbo.tblFieldValue') IS NULL
CREATE TABLE dbo.tblFieldValue (
    FieldValueID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FieldValue nvarchar(max) NULL,
    secondFieldValue nvarchar(max) NULL,
    thirdFieldValue nvarchar(max) NULL,
    fourthFieldValue nvarchar(max) NULL,
    ClientID int NULL,
    FieldIdentity int NULL,
    isDeleted bit NOT NULL DEFAULT (0),
    [Group] nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblCynerenClientActual') IS NULL
CREATE TABLE dbo.tblCynerenClientActual (
    ClientActualID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CynerenKunde nvarchar(255) NULL,
    Bundesland nvarchar(100) NULL,
    Backendpfad nvarchar(500) NULL
)
GO

IF OBJECT_ID(N'dbo.tblDinobClientActual') IS NULL
CREATE TABLE dbo.tblDinobClientActual (
    ClientActualID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DinobKunde nvarchar(255) NULL,
    Bundesland nvarchar(100) NULL,
    Backendpfad nvarchar(500) NULL
)
GO

IF OBJECT_ID(N'dbo.tblClient') IS NULL
CREATE TABLE dbo.tblClient (
    ClientID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Client nvarchar(255) NULL,
    FirstYear int NULL
)
GO

IF OBJECT_ID(N'dbo.tblYear') IS NULL
CREATE TABLE dbo.tblYear (
    [Year] int NOT NULL PRIMARY KEY
)
GO

-- needed by 011 Betrieb (Auftragsmanager, Ressourcenmanager, Prüftermine): work orders, their categories and
-- priorities. Status is the order status (tblFieldValue group 'Auftragsstatus', FieldIdentity); GenehmStatus
-- the routing between approval departments (1 passed on, 2 handed back).
IF OBJECT_ID(N'dbo.tblAuftragserinnerung') IS NULL
CREATE TABLE dbo.tblAuftragserinnerung (
    AuftragsErinnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Auftrag nvarchar(max) NULL,
    AuftragsDatum datetime NULL,
    Kategorie nvarchar(255) NULL,
    Status int NULL,
    Erledigt bit NOT NULL DEFAULT (0),
    ErledigtAm datetime NULL,
    ErledigungsTermin datetime NULL,
    MerkDatum datetime NULL,
    Name nvarchar(255) NULL,
    AusfuehrDurch nvarchar(20) NULL,
    ProbNr nvarchar(20) NULL,
    Kundennummer int NULL,
    VerwHauhsID int NULL,
    VerwKostenstID int NULL,
    SachkontoID int NULL,
    BearbeiterID int NULL,
    Priorität int NULL,
    AuftrUnterscheid int NULL,
    AuftragFür int NULL,
    MWSt decimal(5,2) NULL,
    Vorkkosten decimal(18,2) NULL,
    Kostenträger nvarchar(255) NULL,
    FreiAuftNr nvarchar(50) NULL,
    StraßenID nvarchar(50) NULL,
    Ortsbeschr nvarchar(255) NULL,
    UnfallKM float NULL,
    KatObjGen nvarchar(255) NULL,
    TeleEinsatzID bigint NULL,
    QuelleDBObjectID int NULL,
    VonAbteilID int NULL,
    ZuAbteilID int NULL,
    GenehmBemerk nvarchar(max) NULL,
    GenehmStatus int NULL,
    KeinSchaden bit NOT NULL DEFAULT (0),
    X bigint NULL,
    Y bigint NULL,
    Geography varbinary(max) NULL,
    [User] nvarchar(255) NULL,
    [Timestamp] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblAuftragserinnerungKategorien') IS NULL
CREATE TABLE dbo.tblAuftragserinnerungKategorien (
    KatKontrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bauwerk nvarchar(255) NULL,
    ClientID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblPrioritäten') IS NULL
CREATE TABLE dbo.[tblPrioritäten] (
    ZustandsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Priorität nvarchar(100) NULL,
    PrioZahl int NULL,
    ClientID int NULL
)
GO

-- Orders apart from the inspection dates (category 'Prüftermine'), with their status, category and priority texts.
IF OBJECT_ID(N'dbo.vw_Aufträge_ohne_Prüftermine') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Aufträge_ohne_Prüftermine] AS
SELECT a.AuftragsErinnID, a.ClientID, a.[Year], a.Auftrag, s.FieldValue AS Auftragsstatus, a.Status AS AuftragsstatusID,
    k.Bauwerk AS AuftrKategorie, a.Kategorie, a.Erledigt, a.ErledigtAm, a.ErledigungsTermin, a.MerkDatum,
    ISNULL(a.AuftragsDatum, a.[Timestamp]) AS AuftragsDatum, p.Priorität AS PrioText, p.PrioZahl, a.FreiAuftNr,
    a.StraßenID AS Abschnitt, a.Ortsbeschr, a.Name, a.ProbNr, a.Kundennummer, a.VerwHauhsID, a.VerwKostenstID, a.SachkontoID,
    a.AuftrUnterscheid, a.AuftragFür, a.MWSt, a.Vorkkosten, a.KatObjGen, a.TeleEinsatzID, a.[User] AS ErstelltVon,
    a.[User] AS ErstelltName, a.X, a.Y,
    CAST(a.AuftragsErinnID AS nvarchar(20)) + N'' | '' + ISNULL(a.Auftrag, N'''') AS Kombo
FROM dbo.tblAuftragserinnerung a
    LEFT JOIN dbo.tblFieldValue s ON s.[Group] = N''Auftragsstatus'' AND s.ClientID = a.ClientID AND s.FieldIdentity = a.Status
    LEFT JOIN dbo.tblAuftragserinnerungKategorien k ON CAST(k.KatKontrID AS nvarchar(20)) = a.Kategorie
    LEFT JOIN dbo.[tblPrioritäten] p ON p.ZustandsID = a.Priorität
WHERE ISNULL(k.Bauwerk, N'''') <> N''Prüftermine''')
GO

-- needed by 011 Betrieb (Ressourcenmanager, Aufmaß): stores, vehicles/devices, customers, cost units and centres,
-- and the stock of a material per store and year (opening stock less the year's free issues from that store).
IF OBJECT_ID(N'dbo.tblLagerart') IS NULL
CREATE TABLE dbo.tblLagerart (
    LagerArtID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Lagerart nvarchar(255) NULL,
    Farbe nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.tblFahrzeugeundGeräte') IS NULL
CREATE TABLE dbo.[tblFahrzeugeundGeräte] (
    FuGID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Kennzeichen nvarchar(50) NULL,
    Fahrzeugbeschreibung nvarchar(255) NULL,
    GeräteGrID int NULL,
    BetriebsID int NULL,
    aktKMStand int NULL,
    aktBetrStand int NULL,
    Preis decimal(18,4) NULL,
    Extern decimal(18,4) NULL,
    Löschen bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblKunden') IS NULL
CREATE TABLE dbo.tblKunden (
    Kundennummer int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Name nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblVerwKategorie') IS NULL
CREATE TABLE dbo.tblVerwKategorie (
    VerwHauhsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VerwCode nvarchar(50) NULL,
    VerwBeschreib nvarchar(255) NULL,
    VerwEbene int NULL,
    isDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblVerwKostenstelle') IS NULL
CREATE TABLE dbo.tblVerwKostenstelle (
    VerwKostenstID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VerwKostenstCode nvarchar(50) NULL,
    VerwKostenstBeschreib nvarchar(255) NULL,
    Art int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.vw_LagerMaterialJahressummen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_LagerMaterialJahressummen AS
SELECT lm.LagerMatID, lm.LagerID, lm.ClientID, lm.Material, y.[Year], m.Einheit, ISNULL(m.KraftstoffID, 0) AS KraftstoffID,
    ISNULL(m.[Delete], 0) AS isDeleted, lm.Material + N'' ('' + ISNULL(l.Lagerart, N'''') + N'')'' AS Kombo,
    lm.Bestand - ISNULL((SELECT SUM(f.Menge) FROM dbo.tblfreieLagerausgabe f
        WHERE f.ClientID = lm.ClientID AND f.Material = lm.Material AND f.LagerArtID = lm.LagerID AND f.[Year] = y.[Year]), 0) AS Restmeng
FROM dbo.tblLagerMaterial lm
    CROSS JOIN dbo.tblYear y
    LEFT JOIN dbo.tblMaterial m ON m.ClientID = lm.ClientID AND m.Material = lm.Material
    LEFT JOIN dbo.tblLagerart l ON l.LagerArtID = lm.LagerID')
GO

-- needed by 011 Betrieb (PWC, Leistungserfassung, Telematik): road sections, the ID of a service area, and the
-- staff ID and time-clock transponder of a person (vw_Personaldaten gives them with the name).
IF OBJECT_ID(N'dbo.tbl NK Abschnitte') IS NULL
CREATE TABLE dbo.[tbl NK Abschnitte] (
    NKAbschnittID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Abschnitt nvarchar(50) NULL,
    STRABS_NR nvarchar(50) NULL,
    VerwKostStellID int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Leistungsbereiche' AND COLUMN_NAME = N'LBID')
ALTER TABLE dbo.[tbl Leistungsbereiche] ADD LBID int NULL, Tätigkeit nvarchar(255) NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblPersonaldetails' AND COLUMN_NAME = N'PersID')
ALTER TABLE dbo.tblPersonaldetails ADD PersID int NULL, Transponder nvarchar(50) NULL, Euro decimal(18,2) NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'vw_Personaldaten' AND COLUMN_NAME = N'PersID')
BEGIN
    DROP VIEW dbo.vw_Personaldaten;
    EXEC(N'CREATE VIEW dbo.vw_Personaldaten AS
SELECT p.[Pers Nr] AS PersNr, p.ClientID, p.[Year], p.Name, p.Vorname, p.EMail_geschaeftlich, p.Löschen, d.NTUser, u.UserID,
    d.PersID, ISNULL(p.Name, N'''') + N'' '' + ISNULL(p.Vorname, N'''') AS NameVorname, d.Personengruppe
FROM dbo.[tbl Personaldaten] p
    LEFT JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = p.[Pers Nr] AND d.ClientID = p.ClientID AND d.[Year] = p.[Year]
    LEFT JOIN dbo.tblUser u ON u.NTUser = d.NTUser');
END
GO

-- needed by 011 Betrieb (Einsatzmanager, Fahrzeugortung, Schadenmanager, Schadkatalog): deployments and their GPS
-- points, the device readings of a point (sensor 158: a damage catalogue entry, 159: a remark), the damage catalogue
-- (levels 0..5 by group), deployment remarks and their procedures, and the damage points with their catalogue path.
IF OBJECT_ID(N'dbo.tblTeleEinsatzTypStatic') IS NULL
CREATE TABLE dbo.tblTeleEinsatzTypStatic (
    TeleEinsatzTypID int NOT NULL PRIMARY KEY,
    TeleEinsatzTyp nvarchar(100) NULL,
    Farbe nvarchar(20) NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleEinsatzStatusTypStatic') IS NULL
CREATE TABLE dbo.tblTeleEinsatzStatusTypStatic (
    TeleEinsatzStatusTypID int NOT NULL PRIMARY KEY,
    TeleEinsatzStatusTyp nvarchar(100) NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleEinsatz') IS NULL
CREATE TABLE dbo.tblTeleEinsatz (
    TeleEinsatzID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    TeleEinsatzTypID int NULL,
    TeleEinsatzStatusTypID int NULL,
    FUGID int NULL,
    Kennzeichen nvarchar(50) NULL,
    Personal nvarchar(255) NULL,
    Strassen nvarchar(max) NULL,
    Datum datetime NULL,
    Von datetime NULL,
    Bis datetime NULL,
    Dist float NULL,
    Sole float NULL,
    Salz float NULL,
    Dateiname nvarchar(255) NULL,
    InternStatus int NULL,
    ExportStatus int NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleGPS') IS NULL
CREATE TABLE dbo.tblTeleGPS (
    TeleGPSID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleEinsatzID int NULL,
    Zeit datetime NULL,
    X bigint NULL,
    Y bigint NULL,
    KMh float NULL,
    Höhe float NULL,
    NKAbschnittID int NULL,
    Ortsbezeichnung nvarchar(255) NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleGPSGeraet') IS NULL
CREATE TABLE dbo.tblTeleGPSGeraet (
    TeleGPSGeraetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleGPSID int NOT NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleSensorWert') IS NULL
CREATE TABLE dbo.tblTeleSensorWert (
    TeleSensorWertID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleGPSGeraetID int NOT NULL,
    TeleSensorID int NOT NULL,
    SensorWert bigint NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleBemerkungen') IS NULL
CREATE TABLE dbo.tblTeleBemerkungen (
    TeleBemerkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleBemerkung nvarchar(max) NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleEinsatzBemerkungen') IS NULL
CREATE TABLE dbo.tblTeleEinsatzBemerkungen (
    TeleEinsatzBemerkungenID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleEinsatzID int NOT NULL,
    TeleEinsatzBemerkungen nvarchar(max) NULL,
    UserID int NULL,
    [Timestamp] datetime NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleKatalogGruppe') IS NULL
CREATE TABLE dbo.tblTeleKatalogGruppe (
    TeleKatalogGruppeID int NOT NULL PRIMARY KEY,
    TeleKatalogGruppe nvarchar(100) NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleKatalog') IS NULL
CREATE TABLE dbo.tblTeleKatalog (
    TeleKatalogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProbNr nvarchar(20) NULL,
    TeleKatalogParentID int NOT NULL DEFAULT (-1),
    TeleKatalogGruppeID int NOT NULL DEFAULT (0),
    Name nvarchar(255) NULL,
    Kurzname nvarchar(255) NULL,
    TeleKatalogHash nvarchar(max) NULL,
    Verarbeitung int NULL,
    IsDeleted bit NOT NULL DEFAULT (0),
    GueltigAb datetime NULL
)
GO

IF TYPE_ID(N'dbo.tblt_teleEinsatzIds') IS NULL
CREATE TYPE dbo.tblt_teleEinsatzIds AS TABLE (TeleEinsatzID int NOT NULL)
GO
IF TYPE_ID(N'dbo.tblt_tele_ValuesEinsatzBemerkungen') IS NULL
CREATE TYPE dbo.tblt_tele_ValuesEinsatzBemerkungen AS TABLE (teleEinsatzId int NOT NULL, einsatzBemerkungenColumnName nvarchar(128) NOT NULL, einsatzBemerkungenValue nvarchar(max) NULL)
GO
-- The remark of a deployment: insert, change (only the column TeleEinsatzBemerkungen) and delete; @throwError 1
-- raises a problem as an error, else it is answered as a row (msgNumber, msgType, msgText).
IF OBJECT_ID(N'dbo.tele_insert_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_insert_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_insert_EinsatzBemerkungen @bemerkValuesToInsert dbo.tblt_tele_ValuesEinsatzBemerkungen READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM @bemerkValuesToInsert v INNER JOIN dbo.tblTeleEinsatzBemerkungen b ON b.TeleEinsatzID = v.teleEinsatzId)
    BEGIN
        IF @throwError = 1 RAISERROR(N'Der Einsatz hat bereits eine Bemerkung.', 16, 1);
        ELSE SELECT 1 AS msgNumber, N'error' AS msgType, N'Der Einsatz hat bereits eine Bemerkung.' AS msgText;
        RETURN;
    END
    INSERT INTO dbo.tblTeleEinsatzBemerkungen (TeleEinsatzID, TeleEinsatzBemerkungen, UserID, [Timestamp])
    SELECT teleEinsatzId, einsatzBemerkungenValue, @userId, GETDATE() FROM @bemerkValuesToInsert WHERE einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen';
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(SCOPE_IDENTITY() AS nvarchar(20)) AS msgText;
END
GO
IF OBJECT_ID(N'dbo.tele_update_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_update_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_update_EinsatzBemerkungen @bemerkValuesToUpdate dbo.tblt_tele_ValuesEinsatzBemerkungen READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblTeleEinsatzBemerkungen
    SET TeleEinsatzBemerkungen = (SELECT TOP 1 v.einsatzBemerkungenValue FROM @bemerkValuesToUpdate v
                                  WHERE v.teleEinsatzId = tblTeleEinsatzBemerkungen.TeleEinsatzID AND v.einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen'),
        UserID = @userId, [Timestamp] = GETDATE()
    WHERE TeleEinsatzID IN (SELECT teleEinsatzId FROM @bemerkValuesToUpdate WHERE einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen');
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO
IF OBJECT_ID(N'dbo.tele_delete_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_delete_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_delete_EinsatzBemerkungen @bemerkIdsToDelete dbo.tblt_teleEinsatzIds READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @bemerkIdsToDelete);
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- A damage point: a GPS point with a catalogue reading (sensor 158); Gruppe0..5 are the names of the entry and its
-- parents by catalogue level, TeleBemerkung the remark (sensor 159), the order made from it (TeleEinsatzID = point).
IF OBJECT_ID(N'dbo.vw_TeleSchaeden') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleSchaeden AS
SELECT e.TeleEinsatzID, g.TeleGPSID, g.TeleGPSID AS BisTeleGPSID, e.ClientID, ISNULL(e.[Year], YEAR(g.Zeit)) AS [Year],
    g.Zeit AS VonSchadenZeit, g.Zeit AS BisSchadenZeit, g.Ortsbezeichnung, g.X, g.Y,
    CASE WHEN k.TeleKatalogGruppeID < 5 THEN 1 ELSE 0 END AS SchadpunktFehlerhaft,
    COALESCE(CASE WHEN k.TeleKatalogGruppeID = 0 THEN k.Name END, CASE WHEN p1.TeleKatalogGruppeID = 0 THEN p1.Name END, CASE WHEN p2.TeleKatalogGruppeID = 0 THEN p2.Name END, CASE WHEN p3.TeleKatalogGruppeID = 0 THEN p3.Name END, CASE WHEN p4.TeleKatalogGruppeID = 0 THEN p4.Name END, CASE WHEN p5.TeleKatalogGruppeID = 0 THEN p5.Name END) AS Gruppe0,
    COALESCE(CASE WHEN k.TeleKatalogGruppeID = 1 THEN k.Name END, CASE WHEN p1.TeleKatalogGruppeID = 1 THEN p1.Name END, CASE WHEN p2.TeleKatalogGruppeID = 1 THEN p2.Name END, CASE WHEN p3.TeleKatalogGruppeID = 1 THEN p3.Name END, CASE WHEN p4.TeleKatalogGruppeID = 1 THEN p4.Name END) AS Gruppe1,
    COALESCE(CASE WHEN k.TeleKatalogGruppeID = 2 THEN k.Name END, CASE WHEN p1.TeleKatalogGruppeID = 2 THEN p1.Name END, CASE WHEN p2.TeleKatalogGruppeID = 2 THEN p2.Name END, CASE WHEN p3.TeleKatalogGruppeID = 2 THEN p3.Name END) AS Gruppe2,
    COALESCE(CASE WHEN k.TeleKatalogGruppeID = 3 THEN k.Name END, CASE WHEN p1.TeleKatalogGruppeID = 3 THEN p1.Name END, CASE WHEN p2.TeleKatalogGruppeID = 3 THEN p2.Name END) AS Gruppe3,
    COALESCE(CASE WHEN k.TeleKatalogGruppeID = 4 THEN k.Name END, CASE WHEN p1.TeleKatalogGruppeID = 4 THEN p1.Name END) AS Gruppe4,
    CASE WHEN k.TeleKatalogGruppeID = 5 THEN k.Name END AS Gruppe5,
    (SELECT TOP 1 b.TeleBemerkung FROM dbo.tblTeleGPSGeraet gb INNER JOIN dbo.tblTeleSensorWert wb ON wb.TeleGPSGeraetID = gb.TeleGPSGeraetID
        INNER JOIN dbo.tblTeleBemerkungen b ON b.TeleBemerkID = wb.SensorWert WHERE gb.TeleGPSID = g.TeleGPSID AND wb.TeleSensorID = 159) AS TeleBemerkung,
    a.AuftragsErinnID, s.FieldValue AS AuftrStatus
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
    INNER JOIN dbo.tblTeleGPSGeraet gg ON gg.TeleGPSID = g.TeleGPSID
    INNER JOIN dbo.tblTeleSensorWert w ON w.TeleGPSGeraetID = gg.TeleGPSGeraetID AND w.TeleSensorID = 158
    INNER JOIN dbo.tblTeleKatalog k ON k.TeleKatalogID = w.SensorWert
    LEFT JOIN dbo.tblTeleKatalog p1 ON p1.TeleKatalogID = k.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog p2 ON p2.TeleKatalogID = p1.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog p3 ON p3.TeleKatalogID = p2.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog p4 ON p4.TeleKatalogID = p3.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog p5 ON p5.TeleKatalogID = p4.TeleKatalogParentID
    LEFT JOIN dbo.tblAuftragserinnerung a ON a.TeleEinsatzID = g.TeleGPSID
    LEFT JOIN dbo.tblFieldValue s ON s.[Group] = N''Auftragsstatus'' AND s.ClientID = a.ClientID AND s.FieldIdentity = a.Status')
GO

IF OBJECT_ID(N'dbo.vw_NKAbschnitte') IS NULL
EXEC(N'CREATE VIEW dbo.vw_NKAbschnitte AS
SELECT NKAbschnittID, ClientID, Abschnitt, STRABS_NR, VerwKostStellID, IsDeleted FROM dbo.[tbl NK Abschnitte]')
GO

-- needed by 011 Betrieb (Kataster): a register per client (its standard ID) and the register's fields by name
IF OBJECT_ID(N'dbo.tblObjectKataster') IS NULL
CREATE TABLE dbo.tblObjectKataster (
    ObjectKatasterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterStandardID int NOT NULL,
    ClientID int NOT NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectServerKontrollField') IS NULL
CREATE TABLE dbo.tblObjectServerKontrollField (
    ObjectKontrollFieldID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    KatasterName nvarchar(100) NOT NULL,
    ObjectKatasterStandardID int NOT NULL,
    OwnEObjectID bit NOT NULL DEFAULT (0)
)
GO
