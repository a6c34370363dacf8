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

-- ===== Start and shell (MainWindow*, Page_Login, Page_Portal, widgets, ModNotifications) =====

-- The licence table: clsLicense.CheckLicense looks for the machine's key (licence key & product ending),
-- WriteLicense adds it, the settings page lists (MainSettings.Parameter) and deletes (MainSettings.Backendpfad) the rows.
-- The table ships empty: without a row for the machine the start stops at the licence page.
IF OBJECT_ID(N'dbo.tblsFehler') IS NULL
CREATE TABLE dbo.tblsFehler (
    sFehlerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    sFehler nvarchar(100) NOT NULL,
    sFehlBeschreib nvarchar(255) NULL,
    sFehlTimestamp datetime NULL
)
GO

-- tblUser's columns beside those of 001_Planer.sql: Page_Login's first user of a recovered database,
-- the user pages (Benutzerverwaltung), the transfer of staff to users (TransformUsersToNTUsers), the
-- timeout (Page_Timeout) and the users without a password (SetDefaultUserPasswords: HashPW IS NULL).
ALTER TABLE dbo.tblUser ADD LastYear int NULL
GO
ALTER TABLE dbo.tblUser ADD HideStartUp bit NOT NULL DEFAULT (0)
GO
ALTER TABLE dbo.tblUser ADD ChristianName nvarchar(100) NULL
GO
ALTER TABLE dbo.tblUser ADD LastName nvarchar(100) NULL
GO
ALTER TABLE dbo.tblUser ADD datCreate datetime NULL
GO
ALTER TABLE dbo.tblUser ADD createFrom int NULL
GO
ALTER TABLE dbo.tblUser ADD HashPW nvarchar(128) NULL
GO
ALTER TABLE dbo.tblUser ADD [Timeout] int NULL
GO
ALTER TABLE dbo.tblUser ADD Telefon nvarchar(100) NULL
GO
ALTER TABLE dbo.tblUser ADD Mail nvarchar(255) NULL
GO

-- A user's right to a program object (ObjectID: tblSQLObject.DinobObjectID) counts in the menu (CheckIsModulShow,
-- CheckIsModulAccess) only through the customer's row of that object, tblSQLObjectCustomer, which the start copies
-- from Base.db's tblDBObjectCustomer (Mod_DBTransfer).
ALTER TABLE dbo.tblUserObjectAccess ADD DBObjectCustomerID int NULL
GO

-- PW_set also fills HashPW, the column the program tests for "no password yet".
IF OBJECT_ID(N'dbo.PW_set') IS NOT NULL DROP PROCEDURE dbo.PW_set
GO
CREATE PROCEDURE dbo.PW_set
    @strNTUser nvarchar(100),
    @strPassword nvarchar(128),
    @responseMessage nvarchar(250) = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblUser SET [Password] = @strPassword, HashPW = @strPassword WHERE NTUser = @strNTUser;
    IF @@ROWCOUNT = 0 SET @responseMessage = N'bad_user' ELSE SET @responseMessage = N'Success';
    SELECT @responseMessage;
END
GO

-- Logged-in users: Mod_Funktionen.LogUser adds a row at sign-in and deletes the user's rows at sign-out;
-- the widgets, Page_LoggedUser and the settings page count and list them (AuftragsUser 0: a program user).
IF OBJECT_ID(N'dbo.tblLogUser') IS NULL
CREATE TABLE dbo.tblLogUser (
    CurID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [User] nvarchar(100) NOT NULL,
    eingelogged datetime NULL,
    ausgelogged datetime NULL,
    AuftragsUser bit NOT NULL DEFAULT (0)
)
GO

-- The notification centre (ModNotifications, UC_Notifications): one row per message, user and client;
-- the lengths are those ModNotifications cuts the values to.
IF OBJECT_ID(N'dbo.tblNotifications') IS NULL
CREATE TABLE dbo.tblNotifications (
    NotificationsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Title nvarchar(50) NOT NULL,
    SubTitle nvarchar(255) NULL,
    [Timestamp] datetime NULL,
    ImageSource nvarchar(255) NULL,
    DynamicFunction nvarchar(50) NULL,
    ActionID bigint NULL,
    ClientID int NOT NULL,
    UserID bigint NOT NULL
)
GO

-- Outdated services for the notification centre (Noti_CheckServices). The required version of each service
-- is the ValidFrom date that MainWindow.CheckServices copies from Base.db's tblServices into tblFieldValue
-- (group Dienst_Soll_Version, client 1000000: secondFieldValue = service, FieldValue = ValidFrom); each
-- running service reports in group service_Heartbeat (FieldValue = service, secondFieldValue = time,
-- thirdFieldValue = 'Servername: …', fourthFieldValue = 'Install-Pfad: …'). A service counts as outdated
-- when its last report is older than the date its required version is valid from.
IF OBJECT_ID(N'dbo.Dienste_CheckUpdate') IS NOT NULL DROP PROCEDURE dbo.Dienste_CheckUpdate
GO
CREATE PROCEDURE dbo.Dienste_CheckUpdate
    @ClientID int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT s.secondFieldValue AS DienstName,
           CONVERT(nvarchar(30), h.LetzteMeldung, 120) AS IstVersion,
           s.FieldValue AS SollVersion,
           REPLACE(h.Server, N'Servername: ', N'') AS ServerName,
           REPLACE(h.Pfad, N'Install-Pfad: ', N'') AS Installpfad
    FROM dbo.tblFieldValue AS s
    INNER JOIN (SELECT FieldValue AS Dienst, MAX(thirdFieldValue) AS Server, MAX(fourthFieldValue) AS Pfad,
                       MAX(TRY_CONVERT(datetime, secondFieldValue, 120)) AS LetzteMeldung
                FROM dbo.tblFieldValue
                WHERE [Group] = N'service_Heartbeat' AND (@ClientID IS NULL OR ClientID = @ClientID)
                GROUP BY FieldValue) AS h ON h.Dienst = s.secondFieldValue
    WHERE s.[Group] = N'Dienst_Soll_Version'
      AND h.LetzteMeldung < TRY_CONVERT(datetime, s.FieldValue, 120)
    ORDER BY s.secondFieldValue;
END
GO

-- The portal's widgets of each user (Page_Portal, Page_AddWidgets, MainWindow.CleanWidgets); the widget
-- list itself is Base.db's tblDBWidgets.
IF OBJECT_ID(N'dbo.tblDBUserWidgets') IS NULL
CREATE TABLE dbo.tblDBUserWidgets (
    DBUserWidgetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    DBWidgetID int NOT NULL,
    WidgetCaption nvarchar(255) NULL,
    PageName nvarchar(255) NULL,
    MenuPosition int NOT NULL DEFAULT (0)
)
GO

-- The portal's favourite menu entries of each user (Mod_CreateMenu, Page_Portal): a menu row of
-- tblSQLObjectMenu.
IF OBJECT_ID(N'dbo.tblDBUserFavMenu') IS NULL
CREATE TABLE dbo.tblDBUserFavMenu (
    DBUserFavMenuID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    DBObjectMenuID int NOT NULL,
    MenuPosition int NOT NULL DEFAULT (0)
)
GO

-- The default favourites Page_Login writes for the first user of a recovered database.
IF OBJECT_ID(N'dbo.tblUserFavoriteMenu') IS NULL
CREATE TABLE dbo.tblUserFavoriteMenu (
    UserFavoriteMenuID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    MenuStructureID int NOT NULL,
    ObjectID int NOT NULL,
    Position int NOT NULL DEFAULT (0)
)
GO

-- Base.db's menu on the server: Mod_DBTransfer.BaseDBtoMSSQL drops and makes it anew from Base.db's
-- tblDBObjectMenu at every start; here in the same form, for the portal's favourites before the first copy.
IF OBJECT_ID(N'dbo.tblSQLObjectMenu') IS NULL
CREATE TABLE dbo.tblSQLObjectMenu (
    DBObjectMenuID int NOT NULL PRIMARY KEY,
    DBObjectMenuParentID int NULL,
    DBObjectID int NULL,
    MenuName nvarchar(max) NULL,
    Visible bit NOT NULL DEFAULT (1),
    OnlyAdminMode bit NOT NULL DEFAULT (0)
)
GO

-- The dates of the Infocenter (MainPage_Infocenter, Widget_Infocenter): open orders by their due date (else
-- their reminder date), open inspection dates, and the client's own dates (group InfoCenter of tblFieldValue,
-- SubPage_Infocenter_Neu: secondFieldValue the date as dd.MM.yyyy, FieldValue the text). Modul is the category
-- the settings page lists, DinobObjectID the page a user needs access to (tblUserObjectAccess.ObjectID).
IF OBJECT_ID(N'dbo.vw_Infocenter') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Infocenter AS
SELECT ISNULL(a.ErledigungsTermin, a.MerkDatum) AS Termin, N''Offene Aufträge'' AS Modul, a.Auftrag, 1 AS Sort, 67 AS DinobObjectID,
    a.ClientID, YEAR(ISNULL(a.ErledigungsTermin, a.MerkDatum)) AS [Year]
FROM dbo.tblAuftragserinnerung a
WHERE a.Erledigt = 0 AND ISNULL(a.ErledigungsTermin, a.MerkDatum) IS NOT NULL
UNION ALL
SELECT p.AktPrüfDatum, N''Prüftermine'', p.Kennzeichen + N'': '' + ISNULL(p.Prüfart, N''''), 2, 132, p.ClientID, YEAR(p.AktPrüfDatum)
FROM dbo.[vw_Prüftermine] p
WHERE p.PrüfStatusID = 1 AND p.AktPrüfDatum IS NOT NULL
UNION ALL
SELECT TRY_CONVERT(datetime, f.secondFieldValue, 104), N''Termine'', f.FieldValue, 3, 76, f.ClientID, YEAR(TRY_CONVERT(datetime, f.secondFieldValue, 104))
FROM dbo.tblFieldValue f
WHERE f.[Group] = N''InfoCenter'' AND TRY_CONVERT(datetime, f.secondFieldValue, 104) IS NOT NULL')
GO

-- The day reports with their work place (the performance area) and their staff hours (widget
-- HeatmapLeistungen: the hours of the year by weekday, without the area "Allgemein Fehlzeiten").
IF OBJECT_ID(N'dbo.vw_Tagesberichtübersicht') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Tagesberichtübersicht] AS
SELECT n.[Blatt Nr], n.ClientID, n.[Year], n.Datum, n.ProbNr, ISNULL(l.Leistungsbereich, N'''') AS Arbeitsort,
    (SELECT SUM(np.Std) FROM dbo.[tbl Nachk Personal] np WHERE np.[Blatt Nr] = n.[Blatt Nr]) AS Leistung
FROM dbo.[tbl Nachkalkulation] n
    LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.ProbNr = n.ProbNr AND l.ClientID = n.ClientID AND l.[Year] = n.[Year]')
GO

-- The rows of a saved grid filter (page_flexifilter): one "field|choice|condition|value1|value2|sort|check|and/or"
-- text per row of the filter (tblFlexiFilter).
IF OBJECT_ID(N'dbo.tblFlexiFilterDetails') IS NULL
CREATE TABLE dbo.tblFlexiFilterDetails (
    FlexiFilterDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FlexiFilterID int NOT NULL,
    FilterDetail nvarchar(max) NULL
)
GO

-- ===== Admin area (Verwaltung: Einstellungen, Benutzerverwaltung, Benutzerberichte, Berichte, Benutzerprotokoll) =====

-- Licensed modules of the customer (MainSettings.Parameter): the module names come from Base.db's
-- tblDBLicenceModul (copied as tblSQLLicenceModul), the quantities per customer. Both ship empty.
IF OBJECT_ID(N'dbo.tblSQLLicenceModul') IS NULL
CREATE TABLE dbo.tblSQLLicenceModul (
    DBLicenceModulID int NOT NULL PRIMARY KEY,
    DBLicenceModul nvarchar(max) NULL
)
GO
IF OBJECT_ID(N'dbo.tblSQLCustomerLicence') IS NULL
CREATE TABLE dbo.tblSQLCustomerLicence (
    CustomerLicenceID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CustomerID int NOT NULL,
    DBLicenceModulID int NOT NULL,
    CustomerLicenceModulQuantities int NOT NULL DEFAULT (0)
)
GO

-- Mail senders of a client and the mail categories they serve (SubPage_Settings_Mailtest); the categories
-- are made by Mod_Funktionen.InsertDefaultMailKategorien.
IF OBJECT_ID(N'dbo.tblMailAbsender') IS NULL
CREATE TABLE dbo.tblMailAbsender (
    MailAbsenderID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MailBezeichnung nvarchar(255) NULL,
    MailAbsenderAdresse nvarchar(255) NULL,
    MailServer nvarchar(255) NULL,
    MailPort int NULL,
    MailUserName nvarchar(255) NULL,
    MailPassword nvarchar(255) NULL,
    ClientID int NULL,
    UserID int NULL
)
GO
IF OBJECT_ID(N'dbo.tblMailKategorien') IS NULL
CREATE TABLE dbo.tblMailKategorien (
    MailKategorieID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MailKategorie nvarchar(255) NOT NULL,
    MailSichtbarkeit nvarchar(50) NULL,
    ClientID int NULL
)
GO
IF OBJECT_ID(N'dbo.tblMailZuordnung') IS NULL
CREATE TABLE dbo.tblMailZuordnung (
    MailZuordnungID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MailAbsenderID int NOT NULL,
    MailKategorieID int NOT NULL
)
GO

-- Emptied by the admin buttons "BU-Version löschen" (SQL_DeleteBUVersion) and RepairImageGeoType.
IF OBJECT_ID(N'dbo.tblBUVersion') IS NULL
CREATE TABLE dbo.tblBUVersion (
    BUVersionID int IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO

-- User groups and their members (SubPage_Benutzerverwaltung_Gruppen).
IF OBJECT_ID(N'dbo.tblUserGroup') IS NULL
CREATE TABLE dbo.tblUserGroup (
    UserGroupID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GroupDescription nvarchar(255) NOT NULL,
    datCreate datetime NULL
)
GO
IF OBJECT_ID(N'dbo.tblUserGroupMember') IS NULL
CREATE TABLE dbo.tblUserGroupMember (
    UserGroupMemberID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserGroupID int NOT NULL,
    UserID int NOT NULL
)
GO

-- Which user opened which module (Benutzerprotokoll, MainPage_Admin_UserLog): written by
-- Base_Modul_UserCheck when a page loads.
IF OBJECT_ID(N'dbo.tblCynerenUserObjectLog') IS NULL
CREATE TABLE dbo.tblCynerenUserObjectLog (
    LogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    ObjectID int NOT NULL,
    ClientID int NULL,
    [Timestamp] datetime NULL
)
GO

-- Run by Mod_PageSettings.PageLoadStartParameter for every page a non-admin opens: records the opening
-- in tblCynerenUserObjectLog (the caller looks at no result).
IF OBJECT_ID(N'dbo.Base_Modul_UserCheck') IS NOT NULL DROP PROCEDURE dbo.Base_Modul_UserCheck
GO
CREATE PROCEDURE dbo.Base_Modul_UserCheck
    @intUserID int,
    @intDBObjectID int,
    @intClientID int
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblCynerenUserObjectLog (UserID, ObjectID, ClientID, [Timestamp])
    VALUES (@intUserID, @intDBObjectID, @intClientID, GETDATE());
END
GO

-- The next free number of a column (Mod_PageSettings: a new store's LagerArtID): the highest number in
-- @strField of @strTable (names passed bracketed) for the client, in @intYear when it is not 0, plus 1.
-- @boolIsNumber 1: the column is a number, else text holding a number. UC_TextblockTitle passes
-- @intObjectKontrollFieldID instead: the highest value of that field in tblObjectKontrollDetail plus 1.
IF OBJECT_ID(N'dbo.getNextNumber') IS NOT NULL DROP PROCEDURE dbo.getNextNumber
GO
CREATE PROCEDURE dbo.getNextNumber
    @strTable nvarchar(255) = NULL,
    @strField nvarchar(255) = NULL,
    @intClientID int = NULL,
    @intYear int = 0,
    @boolIsNumber bit = 1,
    @intObjectKontrollFieldID nvarchar(50) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    IF @intObjectKontrollFieldID IS NOT NULL
    BEGIN
        SELECT ISNULL(MAX(TRY_CAST(FieldValue AS bigint)), 0) + 1 AS NextNumber
        FROM dbo.tblObjectKontrollDetail WHERE ObjectKontrollFieldID = TRY_CAST(@intObjectKontrollFieldID AS int);
        RETURN;
    END
    DECLARE @sql nvarchar(max) = N'SELECT ISNULL(MAX(' +
        CASE WHEN @boolIsNumber = 1 THEN @strField ELSE N'TRY_CAST(' + @strField + N' AS bigint)' END +
        N'), 0) + 1 AS NextNumber FROM ' + @strTable + N' WHERE ClientID = ' + CAST(@intClientID AS nvarchar(20));
    IF ISNULL(@intYear, 0) <> 0 SET @sql = @sql + N' AND [Year] = ' + CAST(@intYear AS nvarchar(10));
    EXEC (@sql);
END
GO

-- "Indizes reorganisieren" (ReorganizeIndizies): reorganises every index of the database's tables.
IF OBJECT_ID(N'dbo.Cyneren_MaintainIndexes') IS NOT NULL DROP PROCEDURE dbo.Cyneren_MaintainIndexes
GO
CREATE PROCEDURE dbo.Cyneren_MaintainIndexes
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @sql nvarchar(max) = N'';
    SELECT @sql = @sql + N'ALTER INDEX ALL ON dbo.' + QUOTENAME(name) + N' REORGANIZE; ' FROM sys.tables;
    IF LEN(@sql) > 0 EXEC (@sql);
END
GO

-- The drives of the database files with their size and free share (MainSettings.SQLServer): Drive (letter),
-- TotalGB, PercentFree.
IF OBJECT_ID(N'dbo.Dinob_GetDiskFreeSpace') IS NOT NULL DROP PROCEDURE dbo.Dinob_GetDiskFreeSpace
GO
CREATE PROCEDURE dbo.Dinob_GetDiskFreeSpace
AS
BEGIN
    SET NOCOUNT ON;
    SELECT DISTINCT LEFT(vs.volume_mount_point, 1) AS Drive,
           CAST(vs.total_bytes / 1073741824.0 AS decimal(18, 2)) AS TotalGB,
           CAST(vs.available_bytes * 100.0 / vs.total_bytes AS decimal(5, 2)) AS PercentFree
    FROM sys.master_files AS mf
    CROSS APPLY sys.dm_os_volume_stats(mf.database_id, mf.file_id) AS vs;
END
GO

-- The calendar's week year, month and quarter, which 011's readers select by (written by checkKalender below).
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblKalenderdetails' AND COLUMN_NAME = N'KWYear')
    ALTER TABLE dbo.tblKalenderdetails ADD KWYear int NULL, [Month] int NULL, Quarter int NULL
GO

-- "Kalenderdetails neu berechnen" (SQL_RecalcKalenderdetails) empties tblKalenderdetails and runs this for
-- every year of tblYear and the next year: one row per day of @intyear that is missing, as the readers read it
-- whatever the session's language: the German month name, the ISO week (KW) and the year it belongs to (KWYear,
-- the year of its Thursday), DayName "Mo" ... "So".
IF OBJECT_ID(N'dbo.checkKalender') IS NOT NULL DROP PROCEDURE dbo.checkKalender
GO
CREATE PROCEDURE dbo.checkKalender
    @intyear int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Tag datetime = DATEFROMPARTS(@intyear, 1, 1), @Wochentag int;
    WHILE YEAR(@Tag) = @intyear
    BEGIN
        -- 1 = Monday ... 7 = Sunday, whatever SET DATEFIRST / SET LANGUAGE made the first day
        SET @Wochentag = (DATEPART(weekday, @Tag) + @@DATEFIRST - 2) % 7 + 1;
        IF NOT EXISTS (SELECT 1 FROM dbo.tblKalenderdetails WHERE [Date] = @Tag)
            INSERT INTO dbo.tblKalenderdetails ([Date], MonthName, KW, DayName, KWYear, [Month], Quarter)
            VALUES (@Tag, CHOOSE(MONTH(@Tag), N'Januar', N'Februar', N'März', N'April', N'Mai', N'Juni', N'Juli', N'August',
                        N'September', N'Oktober', N'November', N'Dezember'), DATEPART(iso_week, @Tag),
                    CHOOSE(@Wochentag, N'Mo', N'Di', N'Mi', N'Do', N'Fr', N'Sa', N'So'), YEAR(DATEADD(day, 4 - @Wochentag, @Tag)),
                    MONTH(@Tag), DATEPART(quarter, @Tag));
        SET @Tag = DATEADD(day, 1, @Tag);
    END
END
GO

-- "Personalkosten neu berechnen" (Recalc_Personalkosten): the costs (Euro) of the staff bookings of the
-- client between the dates, of one staff number or of all, from the internal price valid on the day
-- (tblEPreisHistorie), and the reports' totals (Tagesbericht_Summen); @BlattNr: of that day report only (TB_Save).
IF OBJECT_ID(N'dbo.PersonalCostsRecalc') IS NOT NULL DROP PROCEDURE dbo.PersonalCostsRecalc
GO
CREATE PROCEDURE dbo.PersonalCostsRecalc
    @strPersNr nvarchar(20) = NULL,
    @vonDatum datetime,
    @bisDatum datetime,
    @intClientID int,
    @BlattNr int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.[tbl Nachk Personal]
    SET Euro = ROUND(ISNULL([tbl Nachk Personal].Std, 0) * ISNULL((SELECT TOP (1) h.InternEPreis FROM dbo.tblEPreisHistorie AS h
                     WHERE h.ClientID = nk.ClientID AND h.PersNr = [tbl Nachk Personal].Name
                       AND h.GueltigVon <= nk.Datum AND (h.GueltigBis IS NULL OR h.GueltigBis >= nk.Datum)
                     ORDER BY h.GueltigVon DESC), 0), 2)
    FROM dbo.[tbl Nachk Personal] INNER JOIN dbo.[tbl Nachkalkulation] AS nk ON nk.[Blatt Nr] = [tbl Nachk Personal].[Blatt Nr]
    WHERE nk.ClientID = @intClientID AND nk.Datum >= @vonDatum AND nk.Datum <= @bisDatum
      AND (@strPersNr IS NULL OR [tbl Nachk Personal].Name = @strPersNr) AND (@BlattNr IS NULL OR nk.[Blatt Nr] = @BlattNr);
    EXEC dbo.Tagesbericht_Summen @intClientID, @vonDatum, @bisDatum, @BlattNr;
END
GO

-- Recalc_Fahrzeugkosten: the same for the vehicle bookings ([tbl Nachk Geräte]: hours times the internal
-- price of the number plate valid on the day).
IF OBJECT_ID(N'dbo.FahrzeugCostsRecalc') IS NOT NULL DROP PROCEDURE dbo.FahrzeugCostsRecalc
GO
CREATE PROCEDURE dbo.FahrzeugCostsRecalc
    @strKennzeichen nvarchar(50) = NULL,
    @vonDatum datetime,
    @bisDatum datetime,
    @intClientID int,
    @BlattNr int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.[tbl Nachk Geräte]
    SET Euro = ROUND(ISNULL([tbl Nachk Geräte].Stunden, 0) * ISNULL((SELECT TOP (1) h.InternEPreis FROM dbo.tblEPreisHistorie AS h
                     WHERE h.ClientID = nk.ClientID AND h.Kennzeichen = [tbl Nachk Geräte].Kennzeichen
                       AND h.GueltigVon <= nk.Datum AND (h.GueltigBis IS NULL OR h.GueltigBis >= nk.Datum)
                     ORDER BY h.GueltigVon DESC), 0), 2)
    FROM dbo.[tbl Nachk Geräte] INNER JOIN dbo.[tbl Nachkalkulation] AS nk ON nk.[Blatt Nr] = [tbl Nachk Geräte].[Blatt Nr]
    WHERE nk.ClientID = @intClientID AND nk.Datum >= @vonDatum AND nk.Datum <= @bisDatum
      AND (@strKennzeichen IS NULL OR [tbl Nachk Geräte].Kennzeichen = @strKennzeichen) AND (@BlattNr IS NULL OR nk.[Blatt Nr] = @BlattNr);
    EXEC dbo.Tagesbericht_Summen @intClientID, @vonDatum, @bisDatum, @BlattNr;
END
GO

-- "Erste Kataster-Generation aktualisieren" (RefreshFirstKatasterGeneration, also after DeleteKatasterdaten):
-- every object without a current generation gets its first one, or the highest generation of its controls;
-- Kataster.vb counts ActualGeneration up from there.
IF OBJECT_ID(N'dbo.Kataster_FillFirstGenValues') IS NOT NULL DROP PROCEDURE dbo.Kataster_FillFirstGenValues
GO
CREATE PROCEDURE dbo.Kataster_FillFirstGenValues
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblObject
    SET ActualGeneration = ISNULL((SELECT MAX(k.Generation) FROM dbo.tblObjectKontrolle AS k WHERE k.ObjectID = tblObject.ObjectID), 1)
    WHERE ActualGeneration IS NULL OR ActualGeneration = 0;
END
GO

-- The change log of master data (MainPage_Admin_ChangeLog, opened from a page's context menu): one row per change,
-- ChangeContext the procedure that made it (for vehicles FahrzeugUndGeraete_Insert/_Update), changeAction
-- i (new), u (changed) or d (deleted), the value before and after.
IF OBJECT_ID(N'dbo.tbl_Cyneren_changelog') IS NULL
CREATE TABLE dbo.tbl_Cyneren_changelog (
    ChangeLogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    changeTimestamp datetime NOT NULL DEFAULT (GETDATE()),
    userId int NULL,
    ChangeContext nvarchar(128) NOT NULL,
    changeAction nchar(1) NOT NULL,
    oldValue nvarchar(max) NULL,
    newValue nvarchar(max) NULL
)
GO

-- "Daten löschen (Telematik/Streckenkontrolle)" (clsDynamicAdminFunctions.DeleteTeleData): the deployments up to
-- and including @DeleteDateTo with their GPS points, devices, sensor values and remarks, and the tracking points
-- up to then. Deployments with damage points (Stramot sensor 158, the route checks) go only with @withSK = 1.
IF OBJECT_ID(N'dbo.Tele_Delete_OldData') IS NOT NULL DROP PROCEDURE dbo.Tele_Delete_OldData
GO
CREATE PROCEDURE dbo.Tele_Delete_OldData
    @DeleteDateTo datetime,
    @withSK int = 0
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @bis datetime = DATEADD(day, 1, CAST(@DeleteDateTo AS date));
    DECLARE @einsatz TABLE (TeleEinsatzID int PRIMARY KEY);
    INSERT INTO @einsatz (TeleEinsatzID)
    SELECT e.TeleEinsatzID FROM dbo.tblTeleEinsatz e
    WHERE ISNULL(e.Bis, ISNULL(e.Von, e.Datum)) < @bis
      AND (@withSK = 1 OR NOT EXISTS (SELECT 1 FROM dbo.tblTeleGPS g
            INNER JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSID = g.TeleGPSID
            INNER JOIN dbo.tblTeleSensorWert sw ON sw.TeleGPSGeraetID = gr.TeleGPSGeraetID AND sw.TeleSensorID = 158
            WHERE g.TeleEinsatzID = e.TeleEinsatzID));

    DELETE FROM dbo.tblTeleBemerkungen WHERE TeleBemerkID IN (SELECT sw.SensorWert FROM dbo.tblTeleSensorWert sw
        INNER JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSGeraetID = sw.TeleGPSGeraetID
        INNER JOIN dbo.tblTeleGPS g ON g.TeleGPSID = gr.TeleGPSID
        WHERE sw.TeleSensorID = 159 AND g.TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz));
    DELETE FROM dbo.tblTeleSensorWert WHERE TeleGPSGeraetID IN (SELECT gr.TeleGPSGeraetID FROM dbo.tblTeleGPSGeraet gr
        INNER JOIN dbo.tblTeleGPS g ON g.TeleGPSID = gr.TeleGPSID WHERE g.TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz));
    DELETE FROM dbo.tblTeleGPSGeraet WHERE TeleGPSID IN (SELECT TeleGPSID FROM dbo.tblTeleGPS WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz));
    DELETE FROM dbo.tblTeleGPS WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz);
    DELETE FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz);
    DELETE FROM dbo.tblTeleEinsatz WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @einsatz);

    DELETE FROM dbo.tblTeleTrackingGeraet WHERE TeleTrackingID IN (SELECT TeleTrackingID FROM dbo.tblTeleTracking WHERE Zeitstempel < @bis);
    DELETE FROM dbo.tblTeleTracking WHERE Zeitstempel < @bis;
END
GO

-- The user's value of a page property (Mod_PageSettings), per access of the user to a client.
IF OBJECT_ID(N'dbo.tblDBObjectUserProperty') IS NULL
CREATE TABLE dbo.tblDBObjectUserProperty (
    DBObjectUserPropertyID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DBObjectPropertyID int NOT NULL,
    UserClientAccessID int NOT NULL,
    UserPropertyValue nvarchar(max) NULL
)
GO

-- The users' favourite reports (Page_ReportFlexi, which also makes the table at its start if it is missing).
IF OBJECT_ID(N'dbo.tblDBUserFavReports') IS NULL
CREATE TABLE dbo.tblDBUserFavReports (
    ReportPosition int NULL,
    ReportName nvarchar(255) NULL,
    UserID int NULL,
    DBUserFavReportID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DBReportID int NULL
)
GO

-- The program's error log (Mod_Funktionen.WriteCynerenErrorLog, also for the start's background steps, 012's day-report import): one
-- row of tblCynerenErrorLog.
IF OBJECT_ID(N'dbo.Write_Log') IS NOT NULL DROP PROCEDURE dbo.Write_Log
GO
CREATE PROCEDURE dbo.Write_Log
    @ErrorNumber int = 0,
    @UserInfo nvarchar(255) = N'',
    @ErrorState nvarchar(max) = N'',
    @ErrorInfo nvarchar(max) = N'',
    @SourceProcedure nvarchar(255) = N'',
    @SQLStatement nvarchar(max) = NULL,
    @strErrorGUI nvarchar(max) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tblCynerenErrorLog (DateTimeOfError, ErrorNumber, NTUser, ErrorState, ErrorInfo, SourceProcedure, SQLStatement, ErrorOberflaeche)
    VALUES (GETDATE(), @ErrorNumber, @UserInfo, @ErrorState, @ErrorInfo, @SourceProcedure, @SQLStatement, @strErrorGUI);
END
GO

-- needed by 011's Kataster export (ClsDynamicContextMenu: SonstLong the exported control, ExternAnwendung
-- 'Kataster|<name>') and 012's text export (Cyneren_wirteQueryToTblSchnittJournal: SchnittKey, ExportDatum):
-- the journal of exported rows.
IF OBJECT_ID(N'dbo.tblSchnittJournal') IS NULL
CREATE TABLE dbo.tblSchnittJournal (
    JournalID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SonstLong bigint NULL,
    ExternAnwendung nvarchar(255) NULL,
    SchnittKey nvarchar(255) NULL,
    ExportDatum datetime NULL,
    [Timestamp] datetime NULL,
    [User] nvarchar(100) NULL
)
GO

-- Mandanteninfos (166, SubPage_Settings_Mandanteninfos): the client's own e-invoice terms (tbl_CynerenKunde_businessTerms,
-- 003_cynerenbase.sql), kept as the Kunden page keeps a customer's: a term's value is inserted under the next btId of
-- the client and term (/1/, /2/, ...), updated or deleted by its btId. The insert and update batches make
-- #CynerenKunde_update_businessTermsResults from tblt_CynerenKunde_businessTerms_ValidateResult, which gets one row
-- (msgNumber, msgType, msgText) per term handled; the page collects the texts of msgType 'error'.
IF TYPE_ID(N'dbo.tblt_CynerenKunde_buinessTerm_Values') IS NULL
CREATE TYPE dbo.tblt_CynerenKunde_buinessTerm_Values AS TABLE (ClientID int NOT NULL, btId hierarchyid NULL, businessTerm nvarchar(20) NOT NULL,
    businessTermValue nvarchar(max) NULL, validFrom datetime NULL, validTo datetime NULL)
GO
IF TYPE_ID(N'dbo.tblt_CynerenKunde_businessTerms_ValidateResult') IS NULL
CREATE TYPE dbo.tblt_CynerenKunde_businessTerms_ValidateResult AS TABLE (ClientID int NULL, businessTerm nvarchar(20) NULL,
    msgNumber int NOT NULL, msgType nvarchar(20) NOT NULL, msgText nvarchar(max) NULL)
GO

IF OBJECT_ID(N'dbo.CynerenKunde_businessTerm_getNextBtId') IS NOT NULL DROP PROCEDURE dbo.CynerenKunde_businessTerm_getNextBtId
GO
CREATE PROCEDURE dbo.CynerenKunde_businessTerm_getNextBtId
    @clientId int,
    @businessTerm nvarchar(20),
    @nextBtId hierarchyid = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @n int = (SELECT COUNT(*) FROM dbo.tbl_CynerenKunde_businessTerms WHERE ClientID = @clientId AND businessTerm = @businessTerm) + 1;
    SET @nextBtId = CAST(N'/' + CAST(@n AS nvarchar(20)) + N'/' AS hierarchyid);
END
GO

IF OBJECT_ID(N'dbo.CynerenKunde_insert_businessTerms') IS NOT NULL DROP PROCEDURE dbo.CynerenKunde_insert_businessTerms
GO
CREATE PROCEDURE dbo.CynerenKunde_insert_businessTerms
    @cynerenKundeBusinessTermsToInsert dbo.tblt_CynerenKunde_buinessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tbl_CynerenKunde_businessTerms (ClientID, btId, businessTerm, businessTermValue, validFrom, validTo)
    SELECT ClientID, btId, businessTerm, businessTermValue, ISNULL(validFrom, '19000101'), ISNULL(validTo, '99991231') FROM @cynerenKundeBusinessTermsToInsert;
    IF OBJECT_ID(N'tempdb..#CynerenKunde_update_businessTermsResults') IS NOT NULL
        INSERT INTO #CynerenKunde_update_businessTermsResults (ClientID, businessTerm, msgNumber, msgType, msgText)
        SELECT ClientID, businessTerm, 0, N'ok', NULL FROM @cynerenKundeBusinessTermsToInsert;
END
GO

IF OBJECT_ID(N'dbo.CynerenKunde_update_businessTerms') IS NOT NULL DROP PROCEDURE dbo.CynerenKunde_update_businessTerms
GO
CREATE PROCEDURE dbo.CynerenKunde_update_businessTerms
    @cynerenKundeBusinessTermsToUpdate dbo.tblt_CynerenKunde_buinessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE t SET businessTermValue = v.businessTermValue, validFrom = ISNULL(v.validFrom, t.validFrom), validTo = ISNULL(v.validTo, t.validTo)
    FROM dbo.tbl_CynerenKunde_businessTerms t
        INNER JOIN @cynerenKundeBusinessTermsToUpdate v ON v.ClientID = t.ClientID AND v.businessTerm = t.businessTerm AND v.btId = t.btId;
    IF OBJECT_ID(N'tempdb..#CynerenKunde_update_businessTermsResults') IS NOT NULL
        INSERT INTO #CynerenKunde_update_businessTermsResults (ClientID, businessTerm, msgNumber, msgType, msgText)
        SELECT ClientID, businessTerm, 0, N'ok', NULL FROM @cynerenKundeBusinessTermsToUpdate;
END
GO

IF OBJECT_ID(N'dbo.CynerenKunde_delete_businessTerms') IS NOT NULL DROP PROCEDURE dbo.CynerenKunde_delete_businessTerms
GO
CREATE PROCEDURE dbo.CynerenKunde_delete_businessTerms
    @cynerenKundeBusinessTermsToDelete dbo.tblt_CynerenKunde_buinessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DELETE t
    FROM dbo.tbl_CynerenKunde_businessTerms t
        INNER JOIN @cynerenKundeBusinessTermsToDelete v ON v.ClientID = t.ClientID AND v.businessTerm = t.businessTerm AND v.btId = t.btId;
    IF OBJECT_ID(N'tempdb..#CynerenKunde_delete_businessTermsResults') IS NOT NULL
        INSERT INTO #CynerenKunde_delete_businessTermsResults (ClientID, businessTerm, msgNumber, msgType, msgText)
        SELECT ClientID, businessTerm, 0, N'ok', NULL FROM @cynerenKundeBusinessTermsToDelete;
END
GO
