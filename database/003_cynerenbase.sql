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
-- (Log.WriteIntoCynerenErrorLog's columns; ErrorNumber for 011's Write_Log)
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
    ObjectID int NULL
)
GO
