-- needed by 011 admin buttons Recalc_Personalkosten / Recalc_Fahrzeugkosten (PersonalCostsRecalc,
-- FahrzeugCostsRecalc): the internal price valid from a day, per staff number or number plate
IF OBJECT_ID(N'dbo.tblEPreisHistorie') IS NULL
CREATE TABLE dbo.tblEPreisHistorie (
    HistID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    PersNr nvarchar(20) NULL,
    Kennzeichen nvarchar(50) NULL,
    Material nvarchar(255) NULL,
    GueltigVon datetime NOT NULL,
    GueltigBis datetime NULL,
    InternEPreis float NULL,
    ExternEPreis float NULL
)
GO

-- needed by 006 GalriTix (device group of a vehicle in the sensor view vw_TeleEinsatzPunktSensorDaten)
IF OBJECT_ID(N'dbo.tblGerätegruppe') IS NULL
CREATE TABLE dbo.[tblGerätegruppe] (
    GeräteGrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL,
    Gerätegruppe nvarchar(255) NULL,
    TeleEinsatzTypID int NULL,
    TeleRefGeräteGruppen int NULL
)
GO
