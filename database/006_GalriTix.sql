-- Tables of 006_GalriTix's start: the licence tier check (MainWindow.2 CheckVersion reads which GIS tier rows,
-- ObjectID 2147359792/93/94 = Lite/Basic/Pro, the customer holds) and the 2-second poll for update requests that
-- 011_ValtaRel writes (MainWindow Timer_CheckShellParameter).
IF OBJECT_ID(N'dbo.tblKundenObjectServer') IS NULL
CREATE TABLE dbo.tblKundenObjectServer (
    ObjectID int NOT NULL PRIMARY KEY
)
GO

IF OBJECT_ID(N'dbo.tblGISShellParameter') IS NULL
CREATE TABLE dbo.tblGISShellParameter (
    ShellParameterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Parameter nvarchar(100) NULL,
    [Values] nvarchar(max) NULL,
    [User] nvarchar(100) NULL,
    ClientID int NULL,
    Timestamp datetime NULL
)
GO
