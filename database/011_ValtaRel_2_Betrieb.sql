-- needed by 011 admin buttons Recalc_Personalkosten / Recalc_Fahrzeugkosten (PersonalCostsRecalc,
-- FahrzeugCostsRecalc): the costs of the staff and vehicle bookings of a sheet of [tbl Nachkalkulation]
ALTER TABLE dbo.[tbl Nachk Personal] ADD Euro float NULL
GO
IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NULL
CREATE TABLE dbo.[tbl Nachk Geräte] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Stunden float NULL,
    Euro float NULL
)
GO
