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

-- needed by 011 Betrieb (Einsatzmanager, Flexi filter): the rows of a module a user has picked (filtered) in the grid.
IF OBJECT_ID(N'dbo.tmptblFlexiFilterIDUser') IS NULL
CREATE TABLE dbo.tmptblFlexiFilterIDUser (
    FlexiFilterIDUserID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    FlexiFilterPK bigint NOT NULL,
    FlexiFilterModulID int NULL
)
GO
