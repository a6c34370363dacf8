-- Schema used by 012 ZalneLix's jobs that run here: the SmartCity import/export (ModSmartCity.vb) and the
-- column definitions of the text import (ModFunktionen.vb through 003's GetBUValues).
-- tblFieldValue (SmartCity status record, order status list) comes with 003_cynerenbase.sql.

-- Work orders: the SmartCity import adds one row per file, the export reads one row.
IF OBJECT_ID(N'dbo.tblAuftragserinnerung') IS NULL
CREATE TABLE dbo.tblAuftragserinnerung (
    AuftragsErinnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    TeleEinsatzID bigint NULL,
    [Timestamp] datetime NULL,
    Merkdatum datetime NULL,
    Auftrag nvarchar(max) NULL,
    Status int NULL,
    Kategorie nvarchar(255) NULL,
    X bigint NULL,
    Y bigint NULL,
    Name nvarchar(255) NULL,
    QuelleDBObjectID int NULL,
    [User] nvarchar(255) NULL
)
GO

-- Tables and columns an import interface writes to (tblDBSchnittstellenDetail.ColumnID = BuColumnID).
-- ColumnType: 1 boolean, 3/5/6 text, 4/7 decimal/single, 8 date, 10 number (empty = 0), else text.
IF OBJECT_ID(N'dbo.tblSQLBuTable') IS NULL
CREATE TABLE dbo.tblSQLBuTable (
    BuTableID int NOT NULL PRIMARY KEY,
    Tablename nvarchar(255) NOT NULL
)
GO

IF OBJECT_ID(N'dbo.tblSQLBuColumn') IS NULL
CREATE TABLE dbo.tblSQLBuColumn (
    BuColumnID bigint NOT NULL PRIMARY KEY,
    BuTableID int NOT NULL,
    ColumnName nvarchar(255) NOT NULL,
    ColumnType tinyint NOT NULL DEFAULT (0)
)
GO

-- needed by 006 GalriTix (Aufträge layer: done date and due date of an order)
ALTER TABLE dbo.tblAuftragserinnerung ADD ErledigtAm datetime NULL
GO
ALTER TABLE dbo.tblAuftragserinnerung ADD ErledigungsTermin datetime NULL
GO
