-- Schema used by 012 ZalneLix's jobs that run here: the SmartCity import/export (ModSmartCity.vb) and the
-- column definitions of the text import (ModFunktionen.vb through 003's GetBUValues).
-- tblFieldValue (SmartCity status record, order status list) and tblAuftragserinnerung (work orders: the SmartCity
-- import adds one row per file, the export reads one row) come with 003_cynerenbase.sql.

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

