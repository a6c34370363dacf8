-- 011_ValtaRel: the login (Page_Login) checks user name and password through 003's clsCheck.CheckLogin,
-- which runs dbo.PW_login_adv, then the client of the user (tblUser.LastClientID or tblUserClientAccess)
-- and clsCheck.CheckUsername. Passwords are set through SetValues.SetLoginPassword (dbo.PW_set).
-- (tblUser itself is in 001_Planer.sql.)
ALTER TABLE dbo.tblUser ADD isDeleted bit NOT NULL DEFAULT (0)
GO
ALTER TABLE dbo.tblUser ADD [Password] nvarchar(128) NULL
GO

IF OBJECT_ID(N'dbo.tblUserClientAccess') IS NULL
CREATE TABLE dbo.tblUserClientAccess (
    UserClientAccessID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    ClientID int NOT NULL
)
GO

IF OBJECT_ID(N'dbo.PW_set') IS NOT NULL DROP PROCEDURE dbo.PW_set
GO
CREATE PROCEDURE dbo.PW_set
    @strNTUser nvarchar(100),
    @strPassword nvarchar(128),
    @responseMessage nvarchar(250) = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblUser SET [Password] = @strPassword WHERE NTUser = @strNTUser;
    IF @@ROWCOUNT = 0 SET @responseMessage = N'bad_user' ELSE SET @responseMessage = N'Success';
    SELECT @responseMessage;
END
GO

IF OBJECT_ID(N'dbo.PW_login_adv') IS NOT NULL DROP PROCEDURE dbo.PW_login_adv
GO
CREATE PROCEDURE dbo.PW_login_adv
    @strNTUser nvarchar(100),
    @strPassword nvarchar(128)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT UserID FROM dbo.tblUser WHERE NTUser = @strNTUser AND [Password] = @strPassword AND isDeleted = 0;
END
GO

-- Mod_Save.SaveData writes the old value of each changed field here before it updates a record.
IF OBJECT_ID(N'dbo.tblUpdateHistory') IS NULL
CREATE TABLE dbo.tblUpdateHistory (
    UpdateHistoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ColumnID bigint NOT NULL,
    DS_PKID bigint NOT NULL,
    OldValue nvarchar(max) NULL,
    UserID int NULL,
    [Timestamp] datetime NULL
)
GO

-- needed by 011 Stammdaten (the Flexi grids of the master-data pages): UC_Flexi.CreateList copies a source's
-- columns from Base.db (Mod_Flexi.RefreshFlexiColumnsForSQL) and joins them with the users' own column settings;
-- the users' saved filters (SearchAndGetAutoFilter, page_flexifilter).
IF OBJECT_ID(N'dbo.tblFlexiColumns') IS NULL
CREATE TABLE dbo.tblFlexiColumns (
    FlexiColIDPK int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ColumnName nvarchar(255) NOT NULL,
    MaxWidth int NULL,
    OrderPosition int NULL,
    Format nvarchar(100) NULL,
    DefaultWidth int NULL,
    Foreground nvarchar(50) NULL,
    FlexiColumnID int NOT NULL,
    ColumnCaption nvarchar(255) NULL,
    ColumnType nvarchar(50) NULL,
    [Check] bit NOT NULL DEFAULT (0),
    Show bit NOT NULL DEFAULT (1),
    PrimaryKey bit NOT NULL DEFAULT (0),
    Locked bit NOT NULL DEFAULT (0),
    Visible bit NOT NULL DEFAULT (1),
    MinWidth int NULL,
    FontWeight nvarchar(50) NULL,
    FlexiSourceID int NOT NULL,
    ColumnAlignment int NULL,
    FromTableName nvarchar(255) NULL,
    [Function] nvarchar(255) NULL,
    AllowChangeVisibility bit NOT NULL DEFAULT (1),
    Formel nvarchar(max) NULL,
    BUColumnID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblFlexiColumnUserSettings') IS NULL
CREATE TABLE dbo.tblFlexiColumnUserSettings (
    FlexiColumnUserSettingID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    FlexiColumnID int NOT NULL,
    OrderPosition int NULL,
    DefaultWidth int NULL,
    Show int NULL
)
GO

IF OBJECT_ID(N'dbo.tblFlexiFilter') IS NULL
CREATE TABLE dbo.tblFlexiFilter (
    FlexiFilterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL,
    UserID int NULL,
    DBObjectID int NULL,
    Modul nvarchar(255) NULL,
    Filtername nvarchar(255) NULL,
    FilterDetails nvarchar(max) NULL,
    FilterComplete nvarchar(max) NULL,
    SortString nvarchar(max) NULL,
    Enabled bit NOT NULL DEFAULT (0)
)
GO
