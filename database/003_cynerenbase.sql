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
    KatKontrID int NULL,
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
    k.Bauwerk AS AuftrKategorie, a.KatKontrID, a.Erledigt, a.ErledigtAm, a.ErledigungsTermin, a.MerkDatum,
    ISNULL(a.AuftragsDatum, a.[Timestamp]) AS AuftragsDatum, p.Priorität AS PrioText, p.PrioZahl, a.FreiAuftNr,
    a.StraßenID AS Abschnitt, a.Name, a.ProbNr, a.Kundennummer, a.VerwHauhsID, a.VerwKostenstID, a.SachkontoID,
    a.AuftrUnterscheid, a.AuftragFür, a.MWSt, a.Vorkkosten, a.KatObjGen, a.TeleEinsatzID, a.[User] AS ErstelltVon,
    a.[User] AS ErstelltName, a.X, a.Y,
    CAST(a.AuftragsErinnID AS nvarchar(20)) + N'' | '' + ISNULL(a.Auftrag, N'''') AS Kombo
FROM dbo.tblAuftragserinnerung a
    LEFT JOIN dbo.tblFieldValue s ON s.[Group] = N''Auftragsstatus'' AND s.ClientID = a.ClientID AND s.FieldIdentity = a.Status
    LEFT JOIN dbo.tblAuftragserinnerungKategorien k ON k.KatKontrID = a.KatKontrID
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
ALTER TABLE dbo.tblPersonaldetails ADD PersID int NULL, Transponder nvarchar(50) NULL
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
