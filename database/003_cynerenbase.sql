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

-- needed by 011 start, login and admin pages (Mod_Startup.vb:79, Page_Login.xaml.vb:696, MainPage_Benutzerberichte,
-- MainPage_Admin_UserLog, admin buttons RefreshFirstKatasterGeneration / DeleteKatasterdaten, the error log Write_Log)
ALTER TABLE dbo.tblClient ADD [Level] int NULL
GO
ALTER TABLE dbo.tblClient ADD ClientDescription nvarchar(255) NULL
GO
IF OBJECT_ID(N'dbo.tblSQLObject') IS NULL
CREATE TABLE dbo.tblSQLObject (
    DBObjectID int NOT NULL PRIMARY KEY,
    DinobObjectID int NULL,
    CynerenObjectID int NULL,
    ObjectMenuDescription nvarchar(255) NULL
)
GO
IF OBJECT_ID(N'dbo.tblObject') IS NULL
CREATE TABLE dbo.tblObject (
    ObjectID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterID int NULL,
    ActualGeneration int NULL,
    deleteDate datetime NULL,
    deleteUserID int NOT NULL DEFAULT (0)
)
GO
IF OBJECT_ID(N'dbo.tblObjectKontrolle') IS NULL
CREATE TABLE dbo.tblObjectKontrolle (
    ObjectKontrollID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectID int NOT NULL,
    Generation int NULL
)
GO
-- (Log.WriteIntoCynerenErrorLog's columns; ErrorNumber, SQLStatement, ErrorOberflaeche for Write_Log)
IF OBJECT_ID(N'dbo.tblCynerenErrorLog') IS NULL
CREATE TABLE dbo.tblCynerenErrorLog (
    ErrorLogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DateTimeOfError datetime NULL,
    ErrorNumber int NULL,
    ErrorState nvarchar(max) NULL,
    ErrorInfo nvarchar(max) NULL,
    NTUser nvarchar(255) NULL,
    UserID int NULL,
    SourceProcedure nvarchar(255) NULL,
    SourceModule nvarchar(255) NULL,
    ObjectID int NULL,
    SQLStatement nvarchar(max) NULL,
    ErrorOberflaeche nvarchar(max) NULL -- the text the user sees (012's mobile day-report import: the sheet's data)
)
GO

-- needed by 005 EvtaTix (order sheets 90/126, accident sheet 91) and 012 ZalneLix (SmartCity, mobile day reports):
-- work orders with their category and priority (as 011 Betrieb's), and the texts the order sheets print;
-- InterneAuftrArt 0 an order, 1 an accident.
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
    [Timestamp] datetime NULL,
    InterneAuftrArt int NOT NULL DEFAULT (0),
    Auftragsart nvarchar(255) NULL,
    Tätigkeit nvarchar(255) NULL,
    Ortsbeschr nvarchar(max) NULL,
    Sonstiges nvarchar(max) NULL,
    AnsprechPartner nvarchar(255) NULL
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

-- Orders apart from the inspection dates (category 'Prüftermine'), with their status, category and priority texts,
-- and the texts of the order sheets (customer, cost centre, done or not).
IF OBJECT_ID(N'dbo.vw_Aufträge_ohne_Prüftermine') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Aufträge_ohne_Prüftermine] AS
SELECT a.AuftragsErinnID, a.ClientID, a.[Year], a.Auftrag, s.FieldValue AS Auftragsstatus, a.Status AS AuftragsstatusID,
    k.Bauwerk AS AuftrKategorie, a.KatKontrID, a.Erledigt, a.ErledigtAm, a.ErledigungsTermin, a.MerkDatum,
    ISNULL(a.AuftragsDatum, a.[Timestamp]) AS AuftragsDatum, p.Priorität AS PrioText, p.PrioZahl, a.FreiAuftNr,
    a.StraßenID AS Abschnitt, a.Name, a.ProbNr, a.Kundennummer, a.VerwHauhsID, a.VerwKostenstID, a.SachkontoID,
    a.AuftrUnterscheid, a.AuftragFür, a.AuftragFür AS AuftragFuer, a.MWSt, a.Vorkkosten, a.KatObjGen, a.TeleEinsatzID,
    a.[User] AS ErstelltVon, a.[User] AS ErstelltName, a.X, a.Y,
    CAST(a.AuftragsErinnID AS nvarchar(20)) + N'' | '' + ISNULL(a.Auftrag, N'''') AS Kombo,
    a.InterneAuftrArt, a.Auftragsart, a.Tätigkeit, a.Ortsbeschr, a.Sonstiges, a.AusfuehrDurch AS Ausführer,
    a.Kostenträger, a.UnfallKM, a.AnsprechPartner, CAST(NULL AS nvarchar(20)) AS AnsprechAnrede,
    CAST(NULL AS nvarchar(20)) AS SachbAnrede, a.Name AS SachbName, ku.Name AS KundeKomplettName,
    a.Kostenträger AS KTR_Code, a.Kostenträger AS KTR_Beschreib,
    ks.VerwKostenstCode AS VerwKST, ks.VerwKostenstBeschreib AS VerwKSTBeschreib,
    vk.VerwCode AS Sachk, vk.VerwBeschreib AS SachkBeschreib,
    CAST(NULL AS nvarchar(max)) AS BuchPers, CAST(NULL AS nvarchar(max)) AS BuchGerät, CAST(NULL AS nvarchar(max)) AS BuchMat,
    CASE WHEN a.Erledigt = 1 THEN N''erledigt'' ELSE N''offen'' END AS strErledigt
FROM dbo.tblAuftragserinnerung a
    LEFT JOIN dbo.tblFieldValue s ON s.[Group] = N''Auftragsstatus'' AND s.ClientID = a.ClientID AND s.FieldIdentity = a.Status
    LEFT JOIN dbo.tblAuftragserinnerungKategorien k ON k.KatKontrID = a.KatKontrID
    LEFT JOIN dbo.[tblPrioritäten] p ON p.ZustandsID = a.Priorität
    LEFT JOIN dbo.tblKunden ku ON ku.Kundennummer = a.Kundennummer
    LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = a.VerwKostenstID
    LEFT JOIN dbo.tblVerwKategorie vk ON vk.VerwHauhsID = a.SachkontoID
WHERE ISNULL(k.Bauwerk, N'''') <> N''Prüftermine''')
GO

-- needed by 005 EvtaTix (telematics reports 142 ...): the vehicles/devices, the deployments, and the rows a user
-- picked in a grid (FlexiFilterPK: the picked row's key).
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

IF OBJECT_ID(N'dbo.tblTeleEinsatz') IS NULL
CREATE TABLE dbo.tblTeleEinsatz (
    TeleEinsatzID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    FUGID int NULL,
    Von datetime NULL,
    Bis datetime NULL,
    Dauer int NULL,
    Distanz float NULL,
    Standzeit int NULL,
    StreetString nvarchar(max) NULL,
    TeleEinsatzStatusTypID int NULL,
    TeleVersionID int NULL,
    [Timestamp] datetime NULL,
    [User] nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tmptblFlexiFilterIDUser') IS NULL
CREATE TABLE dbo.tmptblFlexiFilterIDUser (
    UserID int NOT NULL,
    FlexiFilterPK bigint NOT NULL,
    FlexiFilterModulID bigint NULL,
    FlexiFilterModul nvarchar(255) NULL
)
GO

-- needed by 012 ZalneLix (mobile day reports): road sections, and the travel allowance of a person
-- (tblWegegeldPersonal) that getWegegeldID looks up for a day's staff row.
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

IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblPersonaldetails' AND COLUMN_NAME = N'PersID')
ALTER TABLE dbo.tblPersonaldetails ADD PersID int NULL, Transponder nvarchar(50) NULL
GO
-- a person's ID and "Name Vorname" (GetValues.GetPersNameVorname, the day reports' error texts)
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

IF OBJECT_ID(N'dbo.tblWegegeldPersonal') IS NULL
CREATE TABLE dbo.tblWegegeldPersonal (
    WegePersID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    WegegeldID int NOT NULL,
    km float NULL,
    KMKosten decimal(18,2) NULL
)
GO

-- The travel allowance (WegegeldID) of the person with @intPersID (tblPersonaldetails.PersID) on @datDate, 0 if the
-- person has none. @strProbNr: the day report's area (not used to choose).
IF OBJECT_ID(N'dbo.getWegegeldID') IS NOT NULL DROP PROCEDURE dbo.getWegegeldID
GO
CREATE PROCEDURE dbo.getWegegeldID @intPersID int, @intClientID int, @datDate datetime, @strProbNr nvarchar(50) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT ISNULL((SELECT TOP 1 w.WegegeldID FROM dbo.tblWegegeldPersonal w
        INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = w.[Pers Nr] AND d.ClientID = w.ClientID
        WHERE d.PersID = @intPersID AND w.ClientID = @intClientID AND d.[Year] = YEAR(@datDate)), 0) AS WegegeldID;
END
GO

-- needed by 005 EvtaTix (the pictures of order, object and vehicle sheets): files attached to a record (AreaID the
-- area, ID or StrID the record).
IF OBJECT_ID(N'dbo.tblDragAndDrop') IS NULL
CREATE TABLE dbo.tblDragAndDrop (
    PrimaryKey int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AreaID int NOT NULL,
    ID bigint NULL,
    StrID nvarchar(100) NULL,
    ClientID int NULL,
    FullPath nvarchar(max) NULL,
    relativPath nvarchar(500) NULL,
    FileType nvarchar(20) NULL,
    Extension nvarchar(10) NULL,
    [Note] nvarchar(max) NULL,
    FileSize bigint NULL,
    Width int NULL,
    Height int NULL,
    IsReference bit NOT NULL DEFAULT (0),
    VisibleReport bit NOT NULL DEFAULT (0),
    DocCatID int NULL,
    Username nvarchar(100) NULL,
    createDate datetime NULL
)
GO

-- needed by 005 EvtaTix (object sheet 89: the values of an inspection): the values and their link to the inspection.
IF OBJECT_ID(N'dbo.tblObjectKontrollDetail') IS NULL
CREATE TABLE dbo.tblObjectKontrollDetail (
    ObjectKontrollDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollFieldID int NOT NULL,
    [Value] nvarchar(max) NULL,
    DeleteUserID int NULL,
    DeleteTimeStamp datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrollRelation') IS NULL
CREATE TABLE dbo.tblObjectKontrollRelation (
    ObjectKontrollRelationID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollID int NOT NULL,
    ObjectkontrollDetailID int NOT NULL,
    isActual bit NOT NULL DEFAULT (1),
    isMobile bit NOT NULL DEFAULT (0)
)
GO
