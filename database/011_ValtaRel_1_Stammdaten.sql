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
