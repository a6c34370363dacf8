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

-- needed by 012 ZalneLix (mobile day reports): materials (TBID: the number the mobile app books), the area's
-- LBID, activity and wage surcharge, and a surcharge's processing (-100: allocation, moved into KM).
IF OBJECT_ID(N'dbo.tblMaterial') IS NULL
CREATE TABLE dbo.tblMaterial (
    TBID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Material nvarchar(255) NULL,
    Einheit nvarchar(50) NULL,
    Euro float NULL,
    [Delete] bit NOT NULL DEFAULT (0)
)
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Leistungsbereiche' AND COLUMN_NAME = N'LBID')
ALTER TABLE dbo.[tbl Leistungsbereiche] ADD LBID int NULL, Tätigkeit nvarchar(255) NULL, VerwHauhsID int NULL, LohnzuschlID int NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblLohnzuschläge' AND COLUMN_NAME = N'Verarbeitung')
ALTER TABLE dbo.[tblLohnzuschläge] ADD Verarbeitung int NULL
GO
