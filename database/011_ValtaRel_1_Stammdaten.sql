-- 011_ValtaRel master data (owner: helper t23). The sections below were added by other parts under
-- "-- needed by"; the owner unions them with its own definitions.

-- needed by 011 Betrieb (Ressourcenmanager, PWC/Leistungserfassung, Aufmaß): materials and their price history.
IF OBJECT_ID(N'dbo.tblMaterial') IS NULL
CREATE TABLE dbo.tblMaterial (
    TBID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Material nvarchar(255) NOT NULL,
    Einheit nvarchar(50) NULL,
    EPreis decimal(18,4) NULL,
    KraftstoffID int NOT NULL DEFAULT (0),
    [Delete] bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblEPreisHistorie') IS NULL
CREATE TABLE dbo.tblEPreisHistorie (
    HistID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Material nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    PersNr nvarchar(20) NULL,
    InternEPreis decimal(18,4) NULL,
    ExternEPreis decimal(18,4) NULL,
    GueltigVon datetime NULL,
    GueltigBis datetime NULL,
    ProzZuschlag float NULL
)
GO

-- needed by 011 Betrieb (Aufmaßübersicht): device groups with their kind of work and rate, and the code of a
-- department (the personnel rate group of the Aufmaß workbook).
IF OBJECT_ID(N'dbo.tblGerätegruppe') IS NULL
CREATE TABLE dbo.[tblGerätegruppe] (
    GeräteGrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Gerätegruppe nvarchar(255) NULL,
    GerätegruppeEinsatzart nvarchar(255) NULL,
    GeraeteGruppenEuro decimal(18,2) NULL,
    TeleEinsatzTypID int NULL, -- 006: the device group's kind of Einsatz in the sensor view
    TeleRefGeräteGruppen int NULL
)
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblVerwFachbereiche' AND COLUMN_NAME = N'VerwFachberCode')
ALTER TABLE dbo.tblVerwFachbereiche ADD VerwFachberCode nvarchar(50) NULL
GO
