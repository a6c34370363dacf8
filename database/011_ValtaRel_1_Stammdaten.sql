-- 011_ValtaRel master data (Stammdaten menu): the tables, views, table types and procedures of the pages
-- Kunden (70), Lieferanten (69), Kreditorenrechnungen (104), E-Rechnung importieren (501) / exportieren (502),
-- Personaldaten (9), Fahrzeuge und Geräte (18), Fremdgeräte (71), Material (21), Leistungsbereiche (20),
-- Sachbearbeiter (72) and the lookup tables of Stammdaten > Tabellen. The grids' sources are in Base.db
-- (011_ValtaRel/src/Base.sql, tblFlexiSource).
--
-- The pages save through procedures that take "column | value" rows (table types tblt_<page>_Values with the
-- record's ID, tblt_<page>_ValuesToInsert without it). Every such procedure answers with rows
-- msgType ('ok' / 'warning' / 'error'), msgNumber, msgText; an 'ok' row carries the record's ID in msgText.
-- The ...checkForDependenciesWithValidation procedures answer with two result sets: the validation messages,
-- then the rows that other records hold of a changed value (the page asks, then hands each row to
-- ...updateDependencies).

-- ---------------------------------------------------------------------------------------------------------
-- Shared: writes "column | value" rows into one record of a table (ID 0 or NULL: a new record). Columns the
-- table does not have (a page may send ClientID, Year, User, Timestamp for every table) are left out; an
-- empty value is stored as NULL. @newID: the ID of the record written.
IF TYPE_ID(N'dbo.tblt_Stammdaten_Values') IS NULL
CREATE TYPE dbo.tblt_Stammdaten_Values AS TABLE (ID int NULL, ColumnName nvarchar(128) NOT NULL, Value nvarchar(max) NULL)
GO

IF OBJECT_ID(N'dbo.Stammdaten_writeValues') IS NOT NULL DROP PROCEDURE dbo.Stammdaten_writeValues
GO
CREATE PROCEDURE dbo.Stammdaten_writeValues
    @tableName sysname,
    @idColumn sysname,
    @values dbo.tblt_Stammdaten_Values READONLY,
    @newID int = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @list nvarchar(max), @vals nvarchar(max), @sql nvarchar(max), @id int;

    IF EXISTS (SELECT 1 FROM @values WHERE ISNULL(ID, 0) = 0)
    BEGIN
        SELECT @list = STRING_AGG(N'[' + v.ColumnName + N']', N', '),
               @vals = STRING_AGG(CASE WHEN NULLIF(v.Value, N'') IS NULL THEN N'NULL' ELSE N'N''' + REPLACE(v.Value, N'''', N'''''') + N'''' END, N', ')
        FROM @values v
            INNER JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_NAME = @tableName AND c.COLUMN_NAME = v.ColumnName
        WHERE ISNULL(v.ID, 0) = 0 AND v.ColumnName <> @idColumn;
        IF @list IS NOT NULL
        BEGIN
            SET @sql = N'INSERT INTO dbo.[' + @tableName + N'] (' + @list + N') VALUES (' + @vals + N')';
            EXEC (@sql);
            SET @newID = @@IDENTITY;
        END
    END

    SET @id = (SELECT MIN(ID) FROM @values WHERE ID > 0);
    WHILE @id IS NOT NULL
    BEGIN
        SET @list = NULL;
        SELECT @list = STRING_AGG(N'[' + v.ColumnName + N'] = ' + CASE WHEN NULLIF(v.Value, N'') IS NULL THEN N'NULL' ELSE N'N''' + REPLACE(v.Value, N'''', N'''''') + N'''' END, N', ')
        FROM @values v
            INNER JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_NAME = @tableName AND c.COLUMN_NAME = v.ColumnName
        WHERE v.ID = @id AND v.ColumnName <> @idColumn;
        IF @list IS NOT NULL
        BEGIN
            SET @sql = N'UPDATE dbo.[' + @tableName + N'] SET ' + @list + N' WHERE [' + @idColumn + N'] = ' + CAST(@id AS nvarchar(20));
            EXEC (@sql);
        END
        SET @newID = @id;
        SET @id = (SELECT MIN(ID) FROM @values WHERE ID > @id);
    END
END
GO

-- Shared: hands a dependent value on (a row that a ...checkForDependenciesWithValidation returned): the column
-- dependentColumnName of the table dependentTableName takes newValue where it holds currentValue, in the day reports
-- (the table is [tbl Nachkalkulation] or one of its rows by [Blatt Nr]) of the record's client and year only.
IF OBJECT_ID(N'dbo.Stammdaten_updateDependency') IS NOT NULL DROP PROCEDURE dbo.Stammdaten_updateDependency
GO
CREATE PROCEDURE dbo.Stammdaten_updateDependency
    @tableName sysname,
    @columnName sysname,
    @currentValue nvarchar(max),
    @newValue nvarchar(max),
    @clientID int,
    @year int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tableName AND COLUMN_NAME = @columnName)
        RETURN;
    DECLARE @sql nvarchar(max) = N'UPDATE dbo.[' + @tableName + N'] SET [' + @columnName + N'] = @newValue WHERE [' + @columnName + N'] = @currentValue'
        + N' AND [Blatt Nr] IN (SELECT [Blatt Nr] FROM dbo.[tbl Nachkalkulation] WHERE ClientID = @clientID AND [Year] = @year)';
    EXEC sp_executesql @sql, N'@currentValue nvarchar(max), @newValue nvarchar(max), @clientID int, @year int',
        @currentValue = @currentValue, @newValue = @newValue, @clientID = @clientID, @year = @year;
END
GO

-- Shared: the dependency rows of a page, each handed on by Stammdaten_updateDependency for the client and year of
-- its record (ID in the row's tableName, by @idColumn).
IF TYPE_ID(N'dbo.tblt_Stammdaten_Dependencies') IS NULL
CREATE TYPE dbo.tblt_Stammdaten_Dependencies AS TABLE (ID int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO

IF OBJECT_ID(N'dbo.Stammdaten_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.Stammdaten_updateDependencies
GO
CREATE PROCEDURE dbo.Stammdaten_updateDependencies
    @dependencies dbo.tblt_Stammdaten_Dependencies READONLY,
    @idColumn sysname
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @n int = 1, @count int, @table sysname, @column sysname, @current nvarchar(max), @new nvarchar(max),
        @id int, @recordTable sysname, @client int, @year int, @sql nvarchar(max);
    DECLARE @rows TABLE (RowNr int IDENTITY(1,1), ID int, tableName nvarchar(128), dependentTableName nvarchar(128), dependentColumnName nvarchar(128), currentValue nvarchar(max), newValue nvarchar(max));
    INSERT INTO @rows (ID, tableName, dependentTableName, dependentColumnName, currentValue, newValue)
    SELECT ID, tableName, dependentTableName, dependentColumnName, currentValue, newValue FROM @dependencies;
    SET @count = (SELECT COUNT(*) FROM @rows);
    WHILE @n <= @count
    BEGIN
        SELECT @id = ID, @recordTable = tableName, @table = dependentTableName, @column = dependentColumnName, @current = currentValue, @new = newValue FROM @rows WHERE RowNr = @n;
        SELECT @client = NULL, @year = NULL;
        SET @sql = N'SELECT @client = ClientID, @year = [Year] FROM dbo.[' + @recordTable + N'] WHERE [' + @idColumn + N'] = @id';
        EXEC sp_executesql @sql, N'@id int, @client int OUTPUT, @year int OUTPUT', @id = @id, @client = @client OUTPUT, @year = @year OUTPUT;
        EXEC dbo.Stammdaten_updateDependency @tableName = @table, @columnName = @column, @currentValue = @current, @newValue = @new, @clientID = @client, @year = @year;
        SET @n = @n + 1;
    END
END
GO

-- =========================================================================================================
-- Kunden (DBObjectID 70, Flexi source 14): customers (tblKunden, in 003_cynerenbase.sql as 003 names it), their
-- contacts (tblLieferantenAnsprech.KundenID) and the customer side of the e-invoice. The page refuses to open for
-- the cemetery module (a row of ObjectID 2147359593 in tblSQLDinobKundenObject).

IF OBJECT_ID(N'dbo.tblSQLDinobKundenObject') IS NULL
CREATE TABLE dbo.tblSQLDinobKundenObject (
    DinobKundenObjectID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectID int NOT NULL
)
GO

-- Contacts of a supplier (LieferantJD) or of a customer (KundenID).
IF OBJECT_ID(N'dbo.tblLieferantenAnsprech') IS NULL
CREATE TABLE dbo.tblLieferantenAnsprech (
    AnsprechJD int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LieferantJD int NULL,
    KundenID int NULL,
    AnsprechAnrede nvarchar(100) NULL,
    AnsprechPartner nvarchar(255) NULL,
    AnsprechAbteilung nvarchar(255) NULL,
    AnsprechTel nvarchar(100) NULL,
    AnsprechTel2 nvarchar(100) NULL,
    AnsprechMail nvarchar(255) NULL,
    AnsprechFax nvarchar(100) NULL
)
GO

IF TYPE_ID(N'dbo.tblt_Kunden_Values') IS NULL
CREATE TYPE dbo.tblt_Kunden_Values AS TABLE (Kundennummer int NULL, KundeColumnName nvarchar(128) NOT NULL, KundeValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Kunden_ValuesToInsert AS TABLE (kundeColumnName nvarchar(128) NOT NULL, kundeValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_checkForDependenciesResult') IS NULL
CREATE TYPE dbo.tblt_Kunden_checkForDependenciesResult AS TABLE (Kundennummer int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_ansprechJds') IS NULL
CREATE TYPE dbo.tblt_Kunden_ansprechJds AS TABLE (ansprechJD int NOT NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_ValuesAnsprech') IS NULL
CREATE TYPE dbo.tblt_Kunden_ValuesAnsprech AS TABLE (AnsprechJD int NULL, KundenAnsprechColumnName nvarchar(128) NOT NULL, KundenAnsprechValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_ValuesToInsertAnsprech') IS NULL
CREATE TYPE dbo.tblt_Kunden_ValuesToInsertAnsprech AS TABLE (KundenAnsprechColumnName nvarchar(128) NOT NULL, KundenAnsprechValue nvarchar(max) NULL)
GO

-- A new customer needs a name (the page composes it from first and last name for persons).
IF OBJECT_ID(N'dbo.Kunden_Insert') IS NOT NULL DROP PROCEDURE dbo.Kunden_Insert
GO
CREATE PROCEDURE dbo.Kunden_Insert
    @kundenValuesToInsert dbo.tblt_Kunden_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @kundenValuesToInsert WHERE kundeColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(kundeValue)), N'') IS NOT NULL)
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Kunde braucht einen Namen.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, kundeColumnName, kundeValue FROM @kundenValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblKunden', @idColumn = N'Kundennummer', @values = @values, @newID = @newID OUTPUT;
    UPDATE dbo.tblKunden SET Username = (SELECT NTUser FROM dbo.tblUser WHERE UserID = @userID) WHERE Kundennummer = @newID AND Username IS NULL;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Kunden_Update') IS NOT NULL DROP PROCEDURE dbo.Kunden_Update
GO
CREATE PROCEDURE dbo.Kunden_Update
    @kundenValuesToUpdate dbo.tblt_Kunden_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM @kundenValuesToUpdate v WHERE NOT EXISTS (SELECT 1 FROM dbo.tblKunden k WHERE k.Kundennummer = v.Kundennummer))
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Der Kunde wurde nicht gefunden.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT Kundennummer, KundeColumnName, KundeValue FROM @kundenValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblKunden', @idColumn = N'Kundennummer', @values = @values, @newID = @newID OUTPUT;
    UPDATE dbo.tblKunden SET Username = (SELECT NTUser FROM dbo.tblUser WHERE UserID = @userID), [Timestamp] = GETDATE()
    WHERE Kundennummer IN (SELECT Kundennummer FROM @kundenValuesToUpdate);
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- Validation (first result set): a customer's name may not be emptied. Dependencies (second result set): the
-- road classes of the customer's client whose Kunde holds its old name (typed in Klassen, SubPage_EditKlasse) take a
-- new name. The other copies hold no changeable value: a road section's Kunde holds the Kundennummer (Orte,
-- Straßenzuweisung, 006), contacts and orders the customer's ID; the e-invoice terms are saved by the page itself.
IF OBJECT_ID(N'dbo.Kunden_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Kunden_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Kunden_checkForDependenciesWithValidation
    @KundenValuesToValidateAndCheckForDepend dbo.tblt_Kunden_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Kunde braucht einen Namen.' AS msgText
    FROM @KundenValuesToValidateAndCheckForDepend
    WHERE KundeColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(KundeValue)), N'') IS NULL;

    SELECT v.Kundennummer, N'tblKunden' AS tableName, v.KundeColumnName AS ColumnName, N'Klasse' AS dependentTableName,
        N'Kunde' AS dependentColumnName, k.Name AS currentValue, v.KundeValue AS newValue
    FROM @KundenValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.tblKunden k ON k.Kundennummer = v.Kundennummer
    WHERE v.KundeColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(v.KundeValue)), N'') IS NOT NULL AND v.KundeValue <> k.Name
        AND EXISTS (SELECT 1 FROM dbo.Klasse c WHERE c.ClientID = k.ClientID AND c.Kunde = k.Name);
END
GO

IF OBJECT_ID(N'dbo.Kunden_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.Kunden_updateDependencies
GO
CREATE PROCEDURE dbo.Kunden_updateDependencies
    @dependenciesToUpdate dbo.tblt_Kunden_checkForDependenciesResult READONLY
AS
BEGIN
    SET NOCOUNT ON;
    -- only the road classes of the customer's own client (as the check found them)
    UPDATE c SET Kunde = d.newValue
    FROM dbo.Klasse c
        INNER JOIN @dependenciesToUpdate d ON c.Kunde = d.currentValue
        INNER JOIN dbo.tblKunden k ON k.Kundennummer = d.Kundennummer AND k.ClientID = c.ClientID;
END
GO

IF OBJECT_ID(N'dbo.Kunden_InsertAnsprech') IS NOT NULL DROP PROCEDURE dbo.Kunden_InsertAnsprech
GO
CREATE PROCEDURE dbo.Kunden_InsertAnsprech
    @KundenAnsprechValuesToInsert dbo.tblt_Kunden_ValuesToInsertAnsprech READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @KundenAnsprechValuesToInsert a INNER JOIN dbo.tblKunden k ON CAST(k.Kundennummer AS nvarchar(20)) = a.KundenAnsprechValue
                   WHERE a.KundenAnsprechColumnName = N'KundenID')
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Ansprechpartner gehört zu keinem Kunden.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, KundenAnsprechColumnName, KundenAnsprechValue FROM @KundenAnsprechValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferantenAnsprech', @idColumn = N'AnsprechJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Kunden_UpdateAnsprech') IS NOT NULL DROP PROCEDURE dbo.Kunden_UpdateAnsprech
GO
CREATE PROCEDURE dbo.Kunden_UpdateAnsprech
    @KundenAnsprechValuesToUpdate dbo.tblt_Kunden_ValuesAnsprech READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT AnsprechJD, KundenAnsprechColumnName, KundenAnsprechValue FROM @KundenAnsprechValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferantenAnsprech', @idColumn = N'AnsprechJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- A contact must keep its name.
IF OBJECT_ID(N'dbo.Kunden_checkForDependenciesAnsprech') IS NOT NULL DROP PROCEDURE dbo.Kunden_checkForDependenciesAnsprech
GO
CREATE PROCEDURE dbo.Kunden_checkForDependenciesAnsprech
    @KundenAnsprechValuesToCheckForDepend dbo.tblt_Kunden_ValuesAnsprech READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Ansprechpartner braucht einen Namen.' AS msgText
    FROM @KundenAnsprechValuesToCheckForDepend
    WHERE KundenAnsprechColumnName = N'AnsprechPartner' AND NULLIF(LTRIM(RTRIM(KundenAnsprechValue)), N'') IS NULL;
END
GO

IF OBJECT_ID(N'dbo.Kunden_DeleteAnsprech') IS NOT NULL DROP PROCEDURE dbo.Kunden_DeleteAnsprech
GO
CREATE PROCEDURE dbo.Kunden_DeleteAnsprech
    @ansprechJdsToDelete dbo.tblt_Kunden_ansprechJds READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblLieferantenAnsprech WHERE AnsprechJD IN (SELECT ansprechJD FROM @ansprechJdsToDelete) AND KundenID IS NOT NULL;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- =========================================================================================================
-- Lieferanten (DBObjectID 69, Flexi source 15): suppliers (tblLieferanten, in 003_cynerenbase.sql) and their
-- contacts; the e-invoice import adds suppliers through Lieferanten_INSERT.

-- Supplier invoices (Kreditorenrechnungen, DBObjectID 104, Flexi source 34; e-invoice import).
IF OBJECT_ID(N'dbo.tblRechnungen') IS NULL
CREATE TABLE dbo.tblRechnungen (
    RechnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    LieferantJD int NULL,
    Datum datetime NULL,
    ExImDatum datetime NULL,
    Art nvarchar(50) NULL, -- 'Auszahlung' (invoice) / 'Gutschrift' (credit note)
    Bemerk nvarchar(max) NULL,
    Artikel nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    Preis float NULL, -- net amount
    MWST float NULL, -- VAT rate in percent
    Faelligkeit datetime NULL,
    SkontoProz float NULL,
    SkontierfaehigerBertrag float NULL,
    AuftragsErinnID int NULL,
    FremdID nvarchar(100) NULL, -- the supplier's invoice number
    ProbNr int NULL,
    LiefereingangsID int NULL,
    ExImport int NULL,
    BestellID int NULL,
    SachkontoID int NULL,
    isChecked bit NOT NULL DEFAULT (0),
    gebucht bit NOT NULL DEFAULT (0),
    KostenstDetID int NULL,
    VerwHauhsID int NULL,
    VerwKostenstID int NULL,
    HÜL nvarchar(50) NULL, HÜLFremd nvarchar(50) NULL, Maßnahme nvarchar(255) NULL, Kostenträger nvarchar(100) NULL, -- Kreditorenrechnungen' fields
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Invoices of the supplier's own booking (gross amounts), summed on the supplier page.
IF OBJECT_ID(N'dbo.tblMWRechnungen') IS NULL
CREATE TABLE dbo.tblMWRechnungen (
    MWRechnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    LieferantJD int NULL,
    Datum datetime NULL,
    Brutto float NULL
)
GO

IF TYPE_ID(N'dbo.tblt_Lieferanten_Values') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_Values AS TABLE (LieferantJD int NULL, lieferColumnName nvarchar(128) NOT NULL, lieferValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Lieferanten_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_ValuesToInsert AS TABLE (lieferColumnName nvarchar(128) NOT NULL, lieferValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Lieferanten_lieferantenJds') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_lieferantenJds AS TABLE (lieferantJD int NOT NULL)
GO
IF TYPE_ID(N'dbo.tblt_Lieferanten_ansprechJds') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_ansprechJds AS TABLE (ansprechJD int NOT NULL)
GO
IF TYPE_ID(N'dbo.tblt_Lieferanten_ValuesAnsprech') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_ValuesAnsprech AS TABLE (AnsprechJD int NULL, lieferAnsprechColumnName nvarchar(128) NOT NULL, lieferAnsprechValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Lieferanten_ValuesToInsertAnsprech') IS NULL
CREATE TYPE dbo.tblt_Lieferanten_ValuesToInsertAnsprech AS TABLE (lieferAnsprechColumnName nvarchar(128) NOT NULL, lieferAnsprechValue nvarchar(max) NULL)
GO

-- A new supplier needs a name.
IF OBJECT_ID(N'dbo.Lieferanten_INSERT') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_INSERT
GO
CREATE PROCEDURE dbo.Lieferanten_INSERT
    @lieferValuesToInsert dbo.tblt_Lieferanten_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @lieferValuesToInsert WHERE lieferColumnName = N'NameVorname' AND NULLIF(LTRIM(RTRIM(lieferValue)), N'') IS NOT NULL)
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Lieferant braucht einen Namen.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, lieferColumnName, lieferValue FROM @lieferValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferanten', @idColumn = N'LieferantJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Lieferanten_Update') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_Update
GO
CREATE PROCEDURE dbo.Lieferanten_Update
    @lieferValuesToUpdate dbo.tblt_Lieferanten_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM @lieferValuesToUpdate v WHERE NOT EXISTS (SELECT 1 FROM dbo.tblLieferanten l WHERE l.LieferantJD = v.LieferantJD))
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Der Lieferant wurde nicht gefunden.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT LieferantJD, lieferColumnName, lieferValue FROM @lieferValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferanten', @idColumn = N'LieferantJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- The name may not be emptied (error); deactivating a supplier with invoices of the year asks first (warning). No
-- table holds a copy of a supplier's values (invoices and contacts hold its LieferantJD), so no dependency set follows.
IF OBJECT_ID(N'dbo.Lieferanten_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Lieferanten_checkForDependenciesWithValidation
    @lieferValuesToValidateAndCheckForDepend dbo.tblt_Lieferanten_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Lieferant braucht einen Namen.' AS msgText
    FROM @lieferValuesToValidateAndCheckForDepend
    WHERE lieferColumnName = N'NameVorname' AND NULLIF(LTRIM(RTRIM(lieferValue)), N'') IS NULL
    UNION ALL
    SELECT N'warning', 2, N'Der Lieferant hat ' + CAST(COUNT(*) AS nvarchar(20)) + N' Rechnung(en). Soll er trotzdem deaktiviert werden?'
    FROM @lieferValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.tblRechnungen r ON r.LieferantJD = v.LieferantJD
    WHERE v.lieferColumnName = N'isdeleted' AND v.lieferValue = N'1'
    HAVING COUNT(*) > 0;
END
GO

-- A supplier with invoices is kept (error); otherwise it is deleted with its contacts.
IF OBJECT_ID(N'dbo.Lieferanten_Delete') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_Delete
GO
CREATE PROCEDURE dbo.Lieferanten_Delete
    @lieferJDsToDelete dbo.tblt_Lieferanten_lieferantenJds READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM dbo.tblRechnungen WHERE LieferantJD IN (SELECT lieferantJD FROM @lieferJDsToDelete))
    BEGIN
        SELECT N'error' AS msgType, 3 AS msgNumber, N'Der Lieferant hat Rechnungen und kann nicht gelöscht werden.' AS msgText;
        RETURN;
    END
    DELETE FROM dbo.tblLieferantenAnsprech WHERE LieferantJD IN (SELECT lieferantJD FROM @lieferJDsToDelete);
    DELETE FROM dbo.tblLieferanten WHERE LieferantJD IN (SELECT lieferantJD FROM @lieferJDsToDelete);
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Lieferanten_InsertAnsprech') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_InsertAnsprech
GO
CREATE PROCEDURE dbo.Lieferanten_InsertAnsprech
    @lieferAnsprechValuesToInsert dbo.tblt_Lieferanten_ValuesToInsertAnsprech READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @lieferAnsprechValuesToInsert a INNER JOIN dbo.tblLieferanten l ON CAST(l.LieferantJD AS nvarchar(20)) = a.lieferAnsprechValue
                   WHERE a.lieferAnsprechColumnName = N'LieferantJD')
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Ansprechpartner gehört zu keinem Lieferanten.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, lieferAnsprechColumnName, lieferAnsprechValue FROM @lieferAnsprechValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferantenAnsprech', @idColumn = N'AnsprechJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Lieferanten_UpdateAnsprech') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_UpdateAnsprech
GO
CREATE PROCEDURE dbo.Lieferanten_UpdateAnsprech
    @lieferAnsprechValuesToUpdate dbo.tblt_Lieferanten_ValuesAnsprech READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT AnsprechJD, lieferAnsprechColumnName, lieferAnsprechValue FROM @lieferAnsprechValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblLieferantenAnsprech', @idColumn = N'AnsprechJD', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Lieferanten_checkForDependenciesAnsprech') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_checkForDependenciesAnsprech
GO
CREATE PROCEDURE dbo.Lieferanten_checkForDependenciesAnsprech
    @lieferAnsprechValuesToCheckForDepend dbo.tblt_Lieferanten_ValuesAnsprech READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Ansprechpartner braucht einen Namen.' AS msgText
    FROM @lieferAnsprechValuesToCheckForDepend
    WHERE lieferAnsprechColumnName = N'AnsprechPartner' AND NULLIF(LTRIM(RTRIM(lieferAnsprechValue)), N'') IS NULL;
END
GO

IF OBJECT_ID(N'dbo.Lieferanten_DeleteAnsprech') IS NOT NULL DROP PROCEDURE dbo.Lieferanten_DeleteAnsprech
GO
CREATE PROCEDURE dbo.Lieferanten_DeleteAnsprech
    @ansprechJdsToDelete dbo.tblt_Lieferanten_ansprechJds READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblLieferantenAnsprech WHERE AnsprechJD IN (SELECT ansprechJD FROM @ansprechJdsToDelete) AND LieferantJD IS NOT NULL;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- =========================================================================================================
-- E-Rechnung importieren (501, SubPage_ImportERechnung): a supplier's invoice (XRechnung/UBL or ZUGFeRD/CII),
-- validated by 010 first, is staged by Invoice_readXml (its business terms, BT-n), matched to a supplier by
-- Invoice_getSellerDetails and booked into tblRechnungen by Invoice_processInvoice; Invoice_cleanup drops a
-- staged invoice that was not booked.
IF OBJECT_ID(N'dbo.tbl_Invoice_invoiceXml') IS NULL
CREATE TABLE dbo.tbl_Invoice_invoiceXml (
    invoiceXmlId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    invoiceXml nvarchar(max) NULL,
    syntax nvarchar(10) NULL, -- 'UBL' / 'CII'
    ClientID int NULL,
    lieferantJD int NULL,
    rechnId int NULL, -- set when the invoice is booked
    [Timestamp] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tbl_Invoice_invoiceBusinessTerms') IS NULL
CREATE TABLE dbo.tbl_Invoice_invoiceBusinessTerms (
    invoiceBusinessTermId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    invoiceXmlId int NOT NULL,
    businessTerm nvarchar(20) NOT NULL,
    businessTermValue nvarchar(max) NULL
)
GO

IF TYPE_ID(N'dbo.tblt_Invoice_readXmlResult') IS NULL
CREATE TYPE dbo.tblt_Invoice_readXmlResult AS TABLE (invoiceXmlId int NULL, msgType nvarchar(20) NULL, msgText nvarchar(max) NULL)
GO

-- The text of the first element @element (with its prefix as written, e.g. 'cbc:ID') inside the first element
-- @parent (NULL: the whole document), entities decoded; NULL when there is none.
IF OBJECT_ID(N'dbo.Invoice_xmlValue') IS NOT NULL DROP FUNCTION dbo.Invoice_xmlValue
GO
CREATE FUNCTION dbo.Invoice_xmlValue (@xml nvarchar(max), @parent nvarchar(100), @element nvarchar(100))
RETURNS nvarchar(max)
AS
BEGIN
    DECLARE @from int = 1, @to int = LEN(@xml) + 1, @s int, @s2 int, @close int;
    IF @parent IS NOT NULL
    BEGIN
        SET @from = CHARINDEX(N'<' + @parent + N'>', @xml);
        SET @s2 = CHARINDEX(N'<' + @parent + N' ', @xml);
        IF @from = 0 OR (@s2 > 0 AND @s2 < @from) SET @from = @s2;
        IF @from = 0 RETURN NULL;
        SET @to = CHARINDEX(N'</' + @parent + N'>', @xml, @from);
        IF @to = 0 SET @to = LEN(@xml) + 1;
    END
    SET @s = CHARINDEX(N'<' + @element + N'>', @xml, @from);
    SET @s2 = CHARINDEX(N'<' + @element + N' ', @xml, @from);
    IF @s = 0 OR (@s2 > 0 AND @s2 < @s) SET @s = @s2;
    IF @s = 0 OR @s > @to RETURN NULL;
    SET @s = CHARINDEX(N'>', @xml, @s) + 1;
    SET @close = CHARINDEX(N'</' + @element + N'>', @xml, @s);
    IF @close = 0 RETURN NULL;
    RETURN REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(SUBSTRING(@xml, @s, @close - @s), N'&lt;', N'<'), N'&gt;', N'>'), N'&quot;', N'"'), N'&apos;', N''''), N'&amp;', N'&');
END
GO

IF OBJECT_ID(N'dbo.Invoice_xmlEscape') IS NOT NULL DROP FUNCTION dbo.Invoice_xmlEscape
GO
CREATE FUNCTION dbo.Invoice_xmlEscape (@text nvarchar(max))
RETURNS nvarchar(max)
AS
BEGIN
    RETURN REPLACE(REPLACE(REPLACE(REPLACE(@text, N'&', N'&amp;'), N'<', N'&lt;'), N'>', N'&gt;'), N'"', N'&quot;');
END
GO

-- Stages an invoice: its XML and the business terms read from it. The id goes into the caller's
-- #Invoice_readXmlResults (made from tblt_Invoice_readXmlResult), else it is selected.
IF OBJECT_ID(N'dbo.Invoice_readXml') IS NOT NULL DROP PROCEDURE dbo.Invoice_readXml
GO
CREATE PROCEDURE dbo.Invoice_readXml
    @invoice xml
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @x nvarchar(max) = CAST(@invoice AS nvarchar(max)), @syntax nvarchar(10), @id int;
    SET @syntax = CASE WHEN CHARINDEX(N'urn:oasis:names:specification:ubl:schema:xsd:Invoice-2', @x) > 0 THEN N'UBL'
                       WHEN CHARINDEX(N'urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100', @x) > 0 THEN N'CII' END;
    IF @syntax IS NULL RETURN;

    INSERT INTO dbo.tbl_Invoice_invoiceXml (invoiceXml, syntax, [Timestamp]) VALUES (@x, @syntax, GETDATE());
    SET @id = SCOPE_IDENTITY();

    DECLARE @terms TABLE (businessTerm nvarchar(20), parent nvarchar(100), element nvarchar(100));
    IF @syntax = N'UBL'
        INSERT INTO @terms (businessTerm, parent, element) VALUES
            (N'BT-1', NULL, N'cbc:ID'), (N'BT-2', NULL, N'cbc:IssueDate'), (N'BT-3', NULL, N'cbc:InvoiceTypeCode'),
            (N'BT-5', NULL, N'cbc:DocumentCurrencyCode'), (N'BT-9', NULL, N'cbc:DueDate'), (N'BT-10', NULL, N'cbc:BuyerReference'),
            (N'BT-27', N'cac:AccountingSupplierParty', N'cbc:RegistrationName'), (N'BT-31', N'cac:PartyTaxScheme', N'cbc:CompanyID'),
            (N'BT-35', N'cac:AccountingSupplierParty', N'cbc:StreetName'), (N'BT-37', N'cac:AccountingSupplierParty', N'cbc:CityName'),
            (N'BT-38', N'cac:AccountingSupplierParty', N'cbc:PostalZone'), (N'BT-41', N'cac:Contact', N'cbc:Name'),
            (N'BT-42', N'cac:AccountingSupplierParty', N'cbc:Telephone'), (N'BT-43', N'cac:AccountingSupplierParty', N'cbc:ElectronicMail'),
            (N'BT-44', N'cac:AccountingCustomerParty', N'cbc:RegistrationName'),
            (N'BT-84', N'cac:PayeeFinancialAccount', N'cbc:ID'), (N'BT-85', N'cac:PayeeFinancialAccount', N'cbc:Name'),
            (N'BT-86', N'cac:FinancialInstitutionBranch', N'cbc:ID'),
            (N'BT-106', N'cac:LegalMonetaryTotal', N'cbc:LineExtensionAmount'), (N'BT-109', N'cac:LegalMonetaryTotal', N'cbc:TaxExclusiveAmount'),
            (N'BT-110', N'cac:TaxTotal', N'cbc:TaxAmount'), (N'BT-112', N'cac:LegalMonetaryTotal', N'cbc:TaxInclusiveAmount'),
            (N'BT-115', N'cac:LegalMonetaryTotal', N'cbc:PayableAmount'), (N'BT-152', N'cac:ClassifiedTaxCategory', N'cbc:Percent'),
            (N'BT-153', N'cac:Item', N'cbc:Name');
    ELSE
        INSERT INTO @terms (businessTerm, parent, element) VALUES
            (N'BT-1', N'rsm:ExchangedDocument', N'ram:ID'), (N'BT-2', N'ram:IssueDateTime', N'udt:DateTimeString'),
            (N'BT-3', N'rsm:ExchangedDocument', N'ram:TypeCode'), (N'BT-5', N'ram:ApplicableHeaderTradeSettlement', N'ram:InvoiceCurrencyCode'),
            (N'BT-9', N'ram:DueDateDateTime', N'udt:DateTimeString'), (N'BT-10', N'ram:ApplicableHeaderTradeAgreement', N'ram:BuyerReference'),
            (N'BT-27', N'ram:SellerTradeParty', N'ram:Name'), (N'BT-31', N'ram:SpecifiedTaxRegistration', N'ram:ID'),
            (N'BT-35', N'ram:SellerTradeParty', N'ram:LineOne'), (N'BT-37', N'ram:SellerTradeParty', N'ram:CityName'),
            (N'BT-38', N'ram:SellerTradeParty', N'ram:PostcodeCode'), (N'BT-41', N'ram:DefinedTradeContact', N'ram:PersonName'),
            (N'BT-42', N'ram:SellerTradeParty', N'ram:CompleteNumber'), (N'BT-43', N'ram:EmailURIUniversalCommunication', N'ram:URIID'),
            (N'BT-44', N'ram:BuyerTradeParty', N'ram:Name'),
            (N'BT-84', N'ram:PayeePartyCreditorFinancialAccount', N'ram:IBANID'), (N'BT-85', N'ram:PayeePartyCreditorFinancialAccount', N'ram:AccountName'),
            (N'BT-86', N'ram:PayeeSpecifiedCreditorFinancialInstitution', N'ram:BICID'),
            (N'BT-106', N'ram:SpecifiedTradeSettlementHeaderMonetarySummation', N'ram:LineTotalAmount'),
            (N'BT-109', N'ram:SpecifiedTradeSettlementHeaderMonetarySummation', N'ram:TaxBasisTotalAmount'),
            (N'BT-110', N'ram:SpecifiedTradeSettlementHeaderMonetarySummation', N'ram:TaxTotalAmount'),
            (N'BT-112', N'ram:SpecifiedTradeSettlementHeaderMonetarySummation', N'ram:GrandTotalAmount'),
            (N'BT-115', N'ram:SpecifiedTradeSettlementHeaderMonetarySummation', N'ram:DuePayableAmount'),
            (N'BT-152', N'ram:ApplicableTradeTax', N'ram:RateApplicablePercent'), (N'BT-153', N'ram:SpecifiedTradeProduct', N'ram:Name');

    INSERT INTO dbo.tbl_Invoice_invoiceBusinessTerms (invoiceXmlId, businessTerm, businessTermValue)
    SELECT @id, businessTerm, LTRIM(RTRIM(dbo.Invoice_xmlValue(@x, parent, element)))
    FROM @terms
    WHERE dbo.Invoice_xmlValue(@x, parent, element) IS NOT NULL;

    -- CII dates (format 102, yyyyMMdd) as yyyy-MM-dd, as UBL writes them.
    UPDATE dbo.tbl_Invoice_invoiceBusinessTerms
    SET businessTermValue = LEFT(businessTermValue, 4) + N'-' + SUBSTRING(businessTermValue, 5, 2) + N'-' + SUBSTRING(businessTermValue, 7, 2)
    WHERE invoiceXmlId = @id AND businessTerm IN (N'BT-2', N'BT-9') AND LEN(businessTermValue) = 8;

    IF OBJECT_ID(N'tempdb..#Invoice_readXmlResults') IS NOT NULL
        INSERT INTO #Invoice_readXmlResults (invoiceXmlId, msgType, msgText) VALUES (@id, N'ok', NULL);
    ELSE
        SELECT @id AS invoiceXmlId, N'ok' AS msgType, CAST(NULL AS nvarchar(max)) AS msgText;
END
GO

-- The seller of a staged invoice and the client's supplier it is: the one with the invoice's IBAN (BT-84), else
-- the one with its name and post code (LieferantJDMappingUncertain 1); LieferantJD 0 when none.
IF OBJECT_ID(N'dbo.Invoice_getSellerDetails') IS NOT NULL DROP PROCEDURE dbo.Invoice_getSellerDetails
GO
CREATE PROCEDURE dbo.Invoice_getSellerDetails
    @invoiceXmlId int,
    @clientId int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @name nvarchar(255), @street nvarchar(255), @city nvarchar(100), @zip nvarchar(20), @mail nvarchar(255), @phone nvarchar(100),
        @iban nvarchar(50), @bic nvarchar(20), @accountName nvarchar(255), @lieferantJD int, @uncertain int = 0;
    SELECT @name = MAX(CASE WHEN businessTerm = N'BT-27' THEN businessTermValue END),
           @street = MAX(CASE WHEN businessTerm = N'BT-35' THEN businessTermValue END),
           @city = MAX(CASE WHEN businessTerm = N'BT-37' THEN businessTermValue END),
           @zip = MAX(CASE WHEN businessTerm = N'BT-38' THEN businessTermValue END),
           @phone = MAX(CASE WHEN businessTerm = N'BT-42' THEN businessTermValue END),
           @mail = MAX(CASE WHEN businessTerm = N'BT-43' THEN businessTermValue END),
           @iban = MAX(CASE WHEN businessTerm = N'BT-84' THEN businessTermValue END),
           @accountName = MAX(CASE WHEN businessTerm = N'BT-85' THEN businessTermValue END),
           @bic = MAX(CASE WHEN businessTerm = N'BT-86' THEN businessTermValue END)
    FROM dbo.tbl_Invoice_invoiceBusinessTerms
    WHERE invoiceXmlId = @invoiceXmlId;

    UPDATE dbo.tbl_Invoice_invoiceXml SET ClientID = @clientId WHERE invoiceXmlId = @invoiceXmlId;

    IF @iban IS NOT NULL
        SELECT TOP 1 @lieferantJD = LieferantJD FROM dbo.tblLieferanten
        WHERE ClientID = @clientId AND isdeleted = 0 AND REPLACE(IBAN, N' ', N'') = REPLACE(@iban, N' ', N'')
        ORDER BY LieferantJD;
    IF @lieferantJD IS NULL
    BEGIN
        SELECT TOP 1 @lieferantJD = LieferantJD FROM dbo.tblLieferanten
        WHERE ClientID = @clientId AND isdeleted = 0 AND NameVorname = @name AND (@zip IS NULL OR PLZ = @zip)
        ORDER BY LieferantJD;
        IF @lieferantJD IS NOT NULL SET @uncertain = 1;
    END

    SELECT ISNULL(@lieferantJD, 0) AS LieferantJD, @uncertain AS LieferantJDMappingUncertain, @name AS sellerName, @street AS sellerStreet1,
        @city AS sellerCity, @zip AS SellerZipCode, @mail AS sellerContactEmailAdress, @phone AS sellerContactPhoneNumber,
        @iban AS sellerPaymentAccountIdentifier, @bic AS sellerPaymentServiceProviderIdentifier, @accountName AS sellerPaymentAccountName;
END
GO

-- Books a staged invoice of the supplier @lieferantJD into tblRechnungen (client of the supplier, year of the
-- invoice date, net amount, VAT rate, due date, the supplier's invoice number as FremdID) and answers its
-- rechnId. An unknown supplier or an invoice number already booked for the supplier is refused (error).
IF OBJECT_ID(N'dbo.Invoice_processInvoice') IS NOT NULL DROP PROCEDURE dbo.Invoice_processInvoice
GO
CREATE PROCEDURE dbo.Invoice_processInvoice
    @invoiceXmlId int,
    @lieferantJD int,
    @userId int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblLieferanten WHERE LieferantJD = @lieferantJD)
    BEGIN
        RAISERROR(N'''@lieferantJd'' contains an unknown liefrantJD', 16, 1);
        RETURN;
    END
    IF NOT EXISTS (SELECT 1 FROM dbo.tbl_Invoice_invoiceXml WHERE invoiceXmlId = @invoiceXmlId)
    BEGIN
        RAISERROR(N'''@invoiceXmlId'' contains an unknown invoiceXmlId', 16, 1);
        RETURN;
    END

    DECLARE @nr nvarchar(100), @date nvarchar(30), @type nvarchar(10), @due nvarchar(30), @net nvarchar(50), @rate nvarchar(20), @item nvarchar(255), @rechnId int;
    SELECT @nr = MAX(CASE WHEN businessTerm = N'BT-1' THEN businessTermValue END),
           @date = MAX(CASE WHEN businessTerm = N'BT-2' THEN businessTermValue END),
           @type = MAX(CASE WHEN businessTerm = N'BT-3' THEN businessTermValue END),
           @due = MAX(CASE WHEN businessTerm = N'BT-9' THEN businessTermValue END),
           @net = MAX(CASE WHEN businessTerm = N'BT-109' THEN businessTermValue END),
           @rate = MAX(CASE WHEN businessTerm = N'BT-152' THEN businessTermValue END),
           @item = MAX(CASE WHEN businessTerm = N'BT-153' THEN businessTermValue END)
    FROM dbo.tbl_Invoice_invoiceBusinessTerms
    WHERE invoiceXmlId = @invoiceXmlId;

    IF EXISTS (SELECT 1 FROM dbo.tblRechnungen WHERE LieferantJD = @lieferantJD AND FremdID = @nr)
    BEGIN
        RAISERROR(N'Invoice with same invoice number and seller has already been processed.', 16, 1);
        RETURN;
    END

    INSERT INTO dbo.tblRechnungen (ClientID, [Year], LieferantJD, Datum, ExImDatum, Art, Bemerk, Artikel, Preis, MWST, Faelligkeit, FremdID, ExImport, [User], [Timestamp])
    SELECT l.ClientID, YEAR(CONVERT(datetime, @date, 23)), @lieferantJD, CONVERT(datetime, @date, 23), GETDATE(),
        CASE WHEN @type = N'381' THEN N'Gutschrift' ELSE N'Auszahlung' END, N'E-Rechnung ' + @nr, @item,
        CAST(@net AS float), CAST(@rate AS float), CONVERT(datetime, @due, 23), @nr, 1, u.NTUser, GETDATE()
    FROM dbo.tblLieferanten l
        LEFT JOIN dbo.tblUser u ON u.UserID = @userId
    WHERE l.LieferantJD = @lieferantJD;
    SET @rechnId = SCOPE_IDENTITY();

    UPDATE dbo.tbl_Invoice_invoiceXml SET rechnId = @rechnId, lieferantJD = @lieferantJD WHERE invoiceXmlId = @invoiceXmlId;
    SELECT @rechnId AS rechnId;
END
GO

IF OBJECT_ID(N'dbo.Invoice_cleanup') IS NOT NULL DROP PROCEDURE dbo.Invoice_cleanup
GO
CREATE PROCEDURE dbo.Invoice_cleanup
    @invoiceXmlId int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tbl_Invoice_invoiceBusinessTerms
    WHERE invoiceXmlId = @invoiceXmlId AND invoiceXmlId IN (SELECT invoiceXmlId FROM dbo.tbl_Invoice_invoiceXml WHERE rechnId IS NULL);
    DELETE FROM dbo.tbl_Invoice_invoiceXml WHERE invoiceXmlId = @invoiceXmlId AND rechnId IS NULL;
END
GO

-- =========================================================================================================
-- E-Rechnung exportieren (502, SubPage_ExportERechnung, Flexi source 43): the client's own invoices to
-- customers; Invoice_getInvoiceForExport writes one as XRechnung (UBL). The seller is the client
-- (tbl_CynerenKunde_businessTerms, Mandanteninfos), the buyer the customer (tbl_Kunden_businessTerms, else
-- tblKunden). ExImport 1000: exported.
IF OBJECT_ID(N'dbo.tblAbrechnDaten') IS NULL
CREATE TABLE dbo.tblAbrechnDaten (
    AbrechnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    RechnNr nvarchar(50) NULL,
    Datum datetime NULL,
    Faelligkeit datetime NULL,
    Kundennummer int NULL,
    Leistung nvarchar(255) NULL, -- the invoiced service (one invoice line)
    Menge float NULL,
    Netto float NULL, -- net amount of the invoice
    MWSTSatz float NULL, -- VAT rate in percent
    ExImport int NULL,
    Bemerkung nvarchar(max) NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Business terms of a customer (buyer BT-10 Leitweg-ID, BT-44 name, BT-50 street, BT-52 city, BT-53 post code,
-- BT-55 country, BT-49 electronic address, ...), each valid from/to a date.
IF OBJECT_ID(N'dbo.tbl_Kunden_businessTerms') IS NULL
CREATE TABLE dbo.tbl_Kunden_businessTerms (
    KundenBusinessTermID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Kundennummer int NOT NULL,
    btId hierarchyid NULL,
    businessTerm nvarchar(20) NOT NULL,
    businessTermValue nvarchar(max) NULL,
    validFrom datetime NOT NULL,
    validTo datetime NOT NULL
)
GO

-- The customer's e-invoice terms as the Kunden page keeps them (SaveBTs / FillBTsFirstTime): a term's value is
-- inserted under the next btId of the customer and term, updated or deleted by its btId. The update and delete
-- batches make #Kunden_update_businessTermsResults / #Kunden_delete_businessTermsResults from
-- tblt_Kunden_businessTerms_ValidateResult, which get one row per term handled.
IF TYPE_ID(N'dbo.tblt_Kunden_businessTerm_Values') IS NULL
CREATE TYPE dbo.tblt_Kunden_businessTerm_Values AS TABLE (Kundennummer int NOT NULL, btId hierarchyid NULL, businessTerm nvarchar(20) NOT NULL,
    businessTermValue nvarchar(max) NULL, validFrom datetime NULL, validTo datetime NULL)
GO
IF TYPE_ID(N'dbo.tblt_Kunden_businessTerms_ValidateResult') IS NULL
CREATE TYPE dbo.tblt_Kunden_businessTerms_ValidateResult AS TABLE (Kundennummer int NULL, businessTerm nvarchar(20) NULL, msgType nvarchar(20) NULL, msgText nvarchar(max) NULL)
GO

IF OBJECT_ID(N'dbo.Kunden_businessTerm_getNextBtId') IS NOT NULL DROP PROCEDURE dbo.Kunden_businessTerm_getNextBtId
GO
CREATE PROCEDURE dbo.Kunden_businessTerm_getNextBtId
    @Kundennummer int,
    @businessTerm nvarchar(20),
    @nextBtId hierarchyid = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @n int = (SELECT COUNT(*) FROM dbo.tbl_Kunden_businessTerms WHERE Kundennummer = @Kundennummer AND businessTerm = @businessTerm) + 1;
    SET @nextBtId = CAST(N'/' + CAST(@n AS nvarchar(20)) + N'/' AS hierarchyid);
END
GO

IF OBJECT_ID(N'dbo.Kunden_insert_businessTerms') IS NOT NULL DROP PROCEDURE dbo.Kunden_insert_businessTerms
GO
CREATE PROCEDURE dbo.Kunden_insert_businessTerms
    @KundenBusinessTermsToInsert dbo.tblt_Kunden_businessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.tbl_Kunden_businessTerms (Kundennummer, btId, businessTerm, businessTermValue, validFrom, validTo)
    SELECT Kundennummer, btId, businessTerm, businessTermValue, ISNULL(validFrom, '19000101'), ISNULL(validTo, '99991231') FROM @KundenBusinessTermsToInsert;
END
GO

IF OBJECT_ID(N'dbo.Kunden_update_businessTerms') IS NOT NULL DROP PROCEDURE dbo.Kunden_update_businessTerms
GO
CREATE PROCEDURE dbo.Kunden_update_businessTerms
    @KundenBusinessTermsToUpdate dbo.tblt_Kunden_businessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE t SET businessTermValue = v.businessTermValue, validFrom = ISNULL(v.validFrom, t.validFrom), validTo = ISNULL(v.validTo, t.validTo)
    FROM dbo.tbl_Kunden_businessTerms t
        INNER JOIN @KundenBusinessTermsToUpdate v ON v.Kundennummer = t.Kundennummer AND v.businessTerm = t.businessTerm AND v.btId = t.btId;
    IF OBJECT_ID(N'tempdb..#Kunden_update_businessTermsResults') IS NOT NULL
        INSERT INTO #Kunden_update_businessTermsResults (Kundennummer, businessTerm, msgType, msgText)
        SELECT Kundennummer, businessTerm, N'ok', NULL FROM @KundenBusinessTermsToUpdate;
END
GO

IF OBJECT_ID(N'dbo.Kunden_delete_businessTerms') IS NOT NULL DROP PROCEDURE dbo.Kunden_delete_businessTerms
GO
CREATE PROCEDURE dbo.Kunden_delete_businessTerms
    @KundenBusinessTermsToDelete dbo.tblt_Kunden_businessTerm_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DELETE t
    FROM dbo.tbl_Kunden_businessTerms t
        INNER JOIN @KundenBusinessTermsToDelete v ON v.Kundennummer = t.Kundennummer AND v.businessTerm = t.businessTerm AND v.btId = t.btId;
    IF OBJECT_ID(N'tempdb..#Kunden_delete_businessTermsResults') IS NOT NULL
        INSERT INTO #Kunden_delete_businessTermsResults (Kundennummer, businessTerm, msgType, msgText)
        SELECT Kundennummer, businessTerm, N'ok', NULL FROM @KundenBusinessTermsToDelete;
END
GO

IF OBJECT_ID(N'dbo.Invoice_getInvoiceForExport') IS NOT NULL DROP PROCEDURE dbo.Invoice_getInvoiceForExport
GO
CREATE PROCEDURE dbo.Invoice_getInvoiceForExport
    @abrechnID int,
    @isAdministrationCustomer bit = 0,
    @invoiceOut xml = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @clientID int, @kundennummer int, @nr nvarchar(50), @date datetime, @due datetime, @item nvarchar(255), @qty float, @net float, @rate float,
        @vat float, @today datetime = CAST(GETDATE() AS date), @x nvarchar(max);
    SELECT @clientID = ClientID, @kundennummer = Kundennummer, @nr = RechnNr, @date = Datum, @due = Faelligkeit, @item = ISNULL(Leistung, N'Leistung'),
        @qty = ISNULL(NULLIF(Menge, 0), 1), @net = ISNULL(Netto, 0), @rate = ISNULL(MWSTSatz, 19)
    FROM dbo.tblAbrechnDaten WHERE AbrechnID = @abrechnID;
    SET @vat = ROUND(@net * @rate / 100, 2);

    DECLARE @bt TABLE (businessTerm nvarchar(20), val nvarchar(max));
    INSERT INTO @bt (businessTerm, val)
    SELECT businessTerm, businessTermValue FROM dbo.tbl_CynerenKunde_businessTerms
    WHERE ClientID = @clientID AND validFrom <= @today AND validTo >= @today AND businessTerm IN
        (N'BT-27', N'BT-31', N'BT-34', N'BT-35', N'BT-37', N'BT-38', N'BT-40', N'BT-41', N'BT-42', N'BT-43', N'BT-84', N'BT-85');
    INSERT INTO @bt (businessTerm, val)
    SELECT businessTerm, businessTermValue FROM dbo.tbl_Kunden_businessTerms
    WHERE Kundennummer = @kundennummer AND validFrom <= @today AND validTo >= @today AND businessTerm IN
        (N'BT-10', N'BT-44', N'BT-49', N'BT-50', N'BT-52', N'BT-53', N'BT-55');
    -- the customer's master data where no business term is kept; a customer that is no administration has its
    -- customer number as buyer reference when it has no Leitweg-ID
    INSERT INTO @bt (businessTerm, val)
    SELECT t.businessTerm, t.val
    FROM (SELECT N'BT-44' AS businessTerm, k.Name AS val FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer
          UNION ALL SELECT N'BT-10', ISNULL(NULLIF(k.LeitwegID, N''), CASE WHEN @isAdministrationCustomer = 1 THEN NULL ELSE CAST(k.Kundennummer AS nvarchar(20)) END)
          FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer
          UNION ALL SELECT N'BT-50', k.Straße FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer
          UNION ALL SELECT N'BT-53', LEFT(k.[PLZ und Ort], CHARINDEX(N' ', k.[PLZ und Ort] + N' ') - 1) FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer
          UNION ALL SELECT N'BT-52', LTRIM(SUBSTRING(k.[PLZ und Ort], CHARINDEX(N' ', k.[PLZ und Ort] + N' ') + 1, 255)) FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer
          UNION ALL SELECT N'BT-49', k.Mail FROM dbo.tblKunden k WHERE k.Kundennummer = @kundennummer) t
    WHERE NULLIF(t.val, N'') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM @bt b WHERE b.businessTerm = t.businessTerm AND NULLIF(b.val, N'') IS NOT NULL);
    INSERT INTO @bt (businessTerm, val) VALUES (N'BT-1', @nr), (N'BT-2', CONVERT(nvarchar(10), @date, 23));

    DECLARE @required TABLE (businessTerm nvarchar(20));
    INSERT INTO @required (businessTerm) VALUES (N'BT-1'), (N'BT-2'), (N'BT-10'), (N'BT-27'), (N'BT-35'), (N'BT-37'), (N'BT-38'), (N'BT-44'), (N'BT-52'), (N'BT-53');
    SELECT N'error' AS msgType, r.businessTerm + N' is missing.' AS msgText, r.businessTerm AS businessTerm
    FROM @required r
    WHERE NOT EXISTS (SELECT 1 FROM @bt b WHERE b.businessTerm = r.businessTerm AND NULLIF(b.val, N'') IS NOT NULL);
    IF @@ROWCOUNT > 0 RETURN;

    DECLARE @v TABLE (businessTerm nvarchar(20) PRIMARY KEY, val nvarchar(max));
    INSERT INTO @v (businessTerm, val) SELECT businessTerm, dbo.Invoice_xmlEscape(MAX(val)) FROM @bt WHERE NULLIF(val, N'') IS NOT NULL GROUP BY businessTerm;

    DECLARE @seller nvarchar(max), @buyer nvarchar(max), @payment nvarchar(max) = N'', @netText nvarchar(30) = FORMAT(@net, 'F2', 'en-US'),
        @vatText nvarchar(30) = FORMAT(@vat, 'F2', 'en-US'), @grossText nvarchar(30) = FORMAT(@net + @vat, 'F2', 'en-US'),
        @rateText nvarchar(30) = FORMAT(@rate, '0.##', 'en-US'), @tax nvarchar(max);
    SET @tax = N'<cac:ClassifiedTaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>' + @rateText + N'</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:ClassifiedTaxCategory>';
    SET @seller = N'<cac:AccountingSupplierParty><cac:Party>'
        + ISNULL(N'<cbc:EndpointID schemeID="EM">' + (SELECT val FROM @v WHERE businessTerm = N'BT-34') + N'</cbc:EndpointID>', N'')
        + N'<cac:PostalAddress><cbc:StreetName>' + (SELECT val FROM @v WHERE businessTerm = N'BT-35') + N'</cbc:StreetName><cbc:CityName>'
        + (SELECT val FROM @v WHERE businessTerm = N'BT-37') + N'</cbc:CityName><cbc:PostalZone>' + (SELECT val FROM @v WHERE businessTerm = N'BT-38')
        + N'</cbc:PostalZone><cac:Country><cbc:IdentificationCode>' + ISNULL((SELECT val FROM @v WHERE businessTerm = N'BT-40'), N'DE')
        + N'</cbc:IdentificationCode></cac:Country></cac:PostalAddress>'
        + ISNULL(N'<cac:PartyTaxScheme><cbc:CompanyID>' + (SELECT val FROM @v WHERE businessTerm = N'BT-31') + N'</cbc:CompanyID><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:PartyTaxScheme>', N'')
        + N'<cac:PartyLegalEntity><cbc:RegistrationName>' + (SELECT val FROM @v WHERE businessTerm = N'BT-27') + N'</cbc:RegistrationName></cac:PartyLegalEntity>'
        + N'<cac:Contact>' + ISNULL(N'<cbc:Name>' + (SELECT val FROM @v WHERE businessTerm = N'BT-41') + N'</cbc:Name>', N'')
        + ISNULL(N'<cbc:Telephone>' + (SELECT val FROM @v WHERE businessTerm = N'BT-42') + N'</cbc:Telephone>', N'')
        + ISNULL(N'<cbc:ElectronicMail>' + (SELECT val FROM @v WHERE businessTerm = N'BT-43') + N'</cbc:ElectronicMail>', N'')
        + N'</cac:Contact></cac:Party></cac:AccountingSupplierParty>';
    SET @buyer = N'<cac:AccountingCustomerParty><cac:Party>'
        + ISNULL(N'<cbc:EndpointID schemeID="EM">' + (SELECT val FROM @v WHERE businessTerm = N'BT-49') + N'</cbc:EndpointID>', N'')
        + N'<cac:PostalAddress>' + ISNULL(N'<cbc:StreetName>' + (SELECT val FROM @v WHERE businessTerm = N'BT-50') + N'</cbc:StreetName>', N'')
        + N'<cbc:CityName>' + (SELECT val FROM @v WHERE businessTerm = N'BT-52') + N'</cbc:CityName><cbc:PostalZone>' + (SELECT val FROM @v WHERE businessTerm = N'BT-53')
        + N'</cbc:PostalZone><cac:Country><cbc:IdentificationCode>' + ISNULL((SELECT val FROM @v WHERE businessTerm = N'BT-55'), N'DE')
        + N'</cbc:IdentificationCode></cac:Country></cac:PostalAddress>'
        + N'<cac:PartyLegalEntity><cbc:RegistrationName>' + (SELECT val FROM @v WHERE businessTerm = N'BT-44') + N'</cbc:RegistrationName></cac:PartyLegalEntity>'
        + N'</cac:Party></cac:AccountingCustomerParty>';
    IF EXISTS (SELECT 1 FROM @v WHERE businessTerm = N'BT-84')
        SET @payment = N'<cac:PaymentMeans><cbc:PaymentMeansCode>58</cbc:PaymentMeansCode><cac:PayeeFinancialAccount><cbc:ID>' + (SELECT val FROM @v WHERE businessTerm = N'BT-84')
            + N'</cbc:ID>' + ISNULL(N'<cbc:Name>' + (SELECT val FROM @v WHERE businessTerm = N'BT-85') + N'</cbc:Name>', N'') + N'</cac:PayeeFinancialAccount></cac:PaymentMeans>';

    SET @x = N'<ubl:Invoice xmlns:ubl="urn:oasis:names:specification:ubl:schema:xsd:Invoice-2" xmlns:cac="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2" xmlns:cbc="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2">'
        + N'<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>'
        + N'<cbc:ProfileID>urn:fdc:peppol.eu:2017:poacc:billing:01:1.0</cbc:ProfileID>'
        + N'<cbc:ID>' + (SELECT val FROM @v WHERE businessTerm = N'BT-1') + N'</cbc:ID>'
        + N'<cbc:IssueDate>' + (SELECT val FROM @v WHERE businessTerm = N'BT-2') + N'</cbc:IssueDate>'
        + ISNULL(N'<cbc:DueDate>' + CONVERT(nvarchar(10), @due, 23) + N'</cbc:DueDate>', N'')
        + N'<cbc:InvoiceTypeCode>380</cbc:InvoiceTypeCode><cbc:DocumentCurrencyCode>EUR</cbc:DocumentCurrencyCode>'
        + N'<cbc:BuyerReference>' + (SELECT val FROM @v WHERE businessTerm = N'BT-10') + N'</cbc:BuyerReference>'
        + @seller + @buyer + @payment
        + N'<cac:TaxTotal><cbc:TaxAmount currencyID="EUR">' + @vatText + N'</cbc:TaxAmount><cac:TaxSubtotal><cbc:TaxableAmount currencyID="EUR">' + @netText
        + N'</cbc:TaxableAmount><cbc:TaxAmount currencyID="EUR">' + @vatText + N'</cbc:TaxAmount><cac:TaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>' + @rateText
        + N'</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:TaxCategory></cac:TaxSubtotal></cac:TaxTotal>'
        + N'<cac:LegalMonetaryTotal><cbc:LineExtensionAmount currencyID="EUR">' + @netText + N'</cbc:LineExtensionAmount><cbc:TaxExclusiveAmount currencyID="EUR">' + @netText
        + N'</cbc:TaxExclusiveAmount><cbc:TaxInclusiveAmount currencyID="EUR">' + @grossText + N'</cbc:TaxInclusiveAmount><cbc:PayableAmount currencyID="EUR">' + @grossText
        + N'</cbc:PayableAmount></cac:LegalMonetaryTotal>'
        + N'<cac:InvoiceLine><cbc:ID>1</cbc:ID><cbc:InvoicedQuantity unitCode="C62">' + FORMAT(@qty, '0.###', 'en-US') + N'</cbc:InvoicedQuantity>'
        + N'<cbc:LineExtensionAmount currencyID="EUR">' + @netText + N'</cbc:LineExtensionAmount><cac:Item><cbc:Name>' + dbo.Invoice_xmlEscape(@item) + N'</cbc:Name>' + @tax
        + N'</cac:Item><cac:Price><cbc:PriceAmount currencyID="EUR">' + FORMAT(@net / @qty, 'F2', 'en-US') + N'</cbc:PriceAmount></cac:Price></cac:InvoiceLine>'
        + N'</ubl:Invoice>';
    SET @invoiceOut = @x;
END
GO

-- =========================================================================================================
-- Stammdaten > Tabellen: the lookup tables the editors list (SELECT * ... per client [and year]), insert
-- (003's SQL.InsertInto without the key), update (SQL.UpdateTable by the key) and delete. Kostenstellen/Sachkonten
-- (tblVerwKostenstelle), Klassen (Klasse), Kraftstoffe, Leistungsgruppen (tblGrobeinteilung) and the store places
-- (tblLagerart) are in 003_cynerenbase.sql, as 003 names them.
-- Einheiten (504); Fremdgeräte keep their unit as text (tblFremdgeräte.JAP).
IF OBJECT_ID(N'dbo.tblEinheiten') IS NULL
CREATE TABLE dbo.tblEinheiten (
    EinhID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Einheit nvarchar(50) NULL,
    isFixiert bit NOT NULL DEFAULT (0)
)
GO

-- Kostenträger (513).
IF OBJECT_ID(N'dbo.tblKostenträger') IS NULL
CREATE TABLE dbo.[tblKostenträger] (
    KtrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Kostenträger nvarchar(255) NULL,
    Kostenträgerdetail nvarchar(255) NULL,
    Budget float NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

-- Gerätegruppen (511): TeleRefGeräteGruppen is set to the new GeräteGrID after the insert.
IF OBJECT_ID(N'dbo.tblGerätegruppe') IS NULL
CREATE TABLE dbo.[tblGerätegruppe] (
    GeräteGrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Gerätegruppe nvarchar(255) NULL,
    GerätegruppeEinsatzart nvarchar(255) NULL, -- 011 Aufmaßübersicht: the group's kind of work
    GeraeteGruppenEuro float NULL,
    TeleEinsatzTypID int NULL, -- 006: the device group's kind of Einsatz in the sensor view
    TeleRefGeräteGruppen int NULL
)
GO

-- Sensor values per GPS point of an Einsatz (POI info of a Telematik point): vehicle, device group, sensor,
-- raw value and the divisor Umrechnung. Needed by 006 GalriTix; it stands here, after tblGerätegruppe, which it reads.
IF OBJECT_ID(N'dbo.vw_TeleEinsatzPunktSensorDaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzPunktSensorDaten AS
SELECT g.TeleEinsatzID, g.TeleGPSID, f.Kennzeichen, gg.Gerätegruppe, s.Beschreibung, w.SensorWert, s.Einheit, ISNULL(s.Umrechnung, 1) AS Umrechnung
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleGPSGeraet d ON d.TeleGPSID = g.TeleGPSID
    INNER JOIN dbo.tblTeleSensorWert w ON w.TeleGPSGeraetID = d.TeleGPSGeraetID
    INNER JOIN dbo.tblTeleSensorStatic s ON s.TeleSensorID = w.TeleSensorID
    LEFT JOIN dbo.tblFahrzeugeundGeräte f ON f.FuGID = d.FuGID
    LEFT JOIN dbo.tblGerätegruppe gg ON gg.GeräteGrID = f.GeräteGrID')
GO

-- The code of a department (011 Aufmaßübersicht: the personnel rate group of the workbook).
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblVerwFachbereiche' AND COLUMN_NAME = N'VerwFachberCode')
ALTER TABLE dbo.tblVerwFachbereiche ADD VerwFachberCode nvarchar(50) NULL
GO

-- Ersatzteile (137) / Spezialitäten (Gruppen, 521): groups per resource ('Fahrzeuge', 'Personal', ...), their
-- parts, and the parts of a vehicle or the specialities of a person (Spezialitäten page 102, Flexi source 32).
IF OBJECT_ID(N'dbo.tblErsatzteilGruppe') IS NULL
CREATE TABLE dbo.tblErsatzteilGruppe (
    ErsatzGrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Ressource nvarchar(50) NULL,
    Ersatzteilgruppe nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblErsatzteilDetails') IS NULL
CREATE TABLE dbo.tblErsatzteilDetails (
    ErsatzDetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ErsatzGrID int NOT NULL,
    Langtext nvarchar(255) NULL,
    Sonstiges nvarchar(255) NULL,
    ArtNr nvarchar(100) NULL,
    Intervall nvarchar(100) NULL,
    Kennzeichen nvarchar(50) NULL
)
GO

IF OBJECT_ID(N'dbo.tblFahrzeugeErsatzteile') IS NULL
CREATE TABLE dbo.tblFahrzeugeErsatzteile (
    FzErsatzDetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL, -- the page saves rows without it (the client comes with the group)
    Kennzeichen nvarchar(50) NULL, -- a vehicle's Kennzeichen, or a person's Pers Nr (groups of Ressource 'Personal')
    FzErsatzDetail int NULL, -- tblErsatzteilDetails.ErsatzDetID
    Datum datetime NULL,
    Besonderheiten nvarchar(255) NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Produkte (518, ProdID; the key comes from GetNextMaxIDFromTable).

IF OBJECT_ID(N'dbo.tbl Leistungsgruppen') IS NULL
CREATE TABLE dbo.[tbl Leistungsgruppen] (
    ProdID int NOT NULL,
    ClientID int NOT NULL,
    [Year] int NULL,
    Produkt nvarchar(255) NULL,
    Budget float NULL
)
GO

-- =========================================================================================================
-- Material (DBObjectID 21, Flexi source 9, saved by Mod_Save.SaveData): materials, stock places and receipts.
IF OBJECT_ID(N'dbo.tblMaterial') IS NULL
CREATE TABLE dbo.tblMaterial (
    TBID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Material nvarchar(255) NULL,
    Artikelnummer nvarchar(100) NULL,
    MatGruppID int NULL,
    KraftstoffID int NULL DEFAULT (0), -- 0: no fuel (the resource lists take KraftstoffID=0)
    Einheit nvarchar(50) NULL,
    Euro float NULL,
    MWStSatz float NULL,
    BruttoEuro float NULL,
    Abschreib bit NOT NULL DEFAULT (0),
    PreisMethode nvarchar(50) NULL,
    [Delete] bit NOT NULL DEFAULT (0),
    NotMWBerechnen bit NOT NULL DEFAULT (0),
    Materialverfügbarkeit nvarchar(100) NULL,
    FürReporter bit NOT NULL DEFAULT (0),
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO


IF OBJECT_ID(N'dbo.tblLagerMaterial') IS NULL
CREATE TABLE dbo.tblLagerMaterial (
    LagerMatID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    LagerID int NOT NULL, -- tblLagerart.LagerArtID
    Material nvarchar(255) NULL,
    Bestand float NOT NULL DEFAULT (0), -- the stock (012's mobile day reports: vw_StammdatenMaterialmitLager)
    LagerMatPuffer float NULL
)
GO

-- Stock receipts (Menge > 0) and issues (Menge < 0) of a material, as the Material page's "Zu/Abgänge verwalten"
-- saves them: its date, material, amount and remark (no store: the trigger below gives one; the year is the date's,
-- by which it lists them).
IF OBJECT_ID(N'dbo.tblLager') IS NULL
CREATE TABLE dbo.tblLager (
    LagerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] AS YEAR(Datum),
    LagerArtID int NULL,
    Material nvarchar(255) NULL,
    Datum datetime NULL,
    Menge float NULL,
    Bemerkung nvarchar(255) NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- A row saved without a store gets the material's first store place (where vw_LagerMaterialJahressummen counts it),
-- so the Material page's Zu/Abgänge tab, which joins the store by LagerArtID, lists it there.
IF OBJECT_ID(N'dbo.tblLager_Lagerplatz') IS NOT NULL DROP TRIGGER dbo.tblLager_Lagerplatz
GO
CREATE TRIGGER dbo.tblLager_Lagerplatz ON dbo.tblLager AFTER INSERT
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblLager SET LagerArtID = (SELECT lm.LagerID FROM dbo.tblLagerMaterial lm WHERE lm.LagerMatID = (SELECT MIN(e.LagerMatID)
        FROM dbo.tblLagerMaterial e WHERE e.ClientID = tblLager.ClientID AND e.Material = tblLager.Material))
    WHERE LagerArtID IS NULL AND LagerID IN (SELECT LagerID FROM inserted);
END
GO

-- Price history of materials, vehicles and staff (UC_Preishistorie); Set_EPreisHistory starts a price on a
-- date and ends the one before.
IF OBJECT_ID(N'dbo.tblEPreisHistorie') IS NULL
CREATE TABLE dbo.tblEPreisHistorie (
    HistID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Material nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    PersNr nvarchar(20) NULL,
    InternEPreis float NULL,
    ExternEPreis float NULL,
    GueltigVon datetime NOT NULL,
    GueltigBis datetime NULL,
    ProzZuschlag float NULL
)
GO

IF OBJECT_ID(N'dbo.Set_EPreisHistory') IS NOT NULL DROP PROCEDURE dbo.Set_EPreisHistory
GO
CREATE PROCEDURE dbo.Set_EPreisHistory
    @strKennzeichen nvarchar(50) = NULL,
    @strMaterial nvarchar(255) = NULL,
    @strPersNr nvarchar(20) = NULL,
    @dateDatum datetime,
    @intClientID int,
    @dblInternPreis float,
    @dblExternPreis float
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblEPreisHistorie SET GueltigBis = DATEADD(day, -1, @dateDatum)
    WHERE ClientID = @intClientID AND GueltigBis IS NULL AND GueltigVon < @dateDatum
        AND ((@strKennzeichen IS NOT NULL AND Kennzeichen = @strKennzeichen) OR (@strMaterial IS NOT NULL AND Material = @strMaterial) OR (@strPersNr IS NOT NULL AND PersNr = @strPersNr));
    DELETE FROM dbo.tblEPreisHistorie
    WHERE ClientID = @intClientID AND GueltigVon >= @dateDatum
        AND ((@strKennzeichen IS NOT NULL AND Kennzeichen = @strKennzeichen) OR (@strMaterial IS NOT NULL AND Material = @strMaterial) OR (@strPersNr IS NOT NULL AND PersNr = @strPersNr));
    INSERT INTO dbo.tblEPreisHistorie (ClientID, Material, Kennzeichen, PersNr, InternEPreis, ExternEPreis, GueltigVon)
    VALUES (@intClientID, @strMaterial, @strKennzeichen, @strPersNr, @dblInternPreis, @dblExternPreis, @dateDatum);
    SELECT CAST(SCOPE_IDENTITY() AS nvarchar(20));
END
GO

-- =========================================================================================================
-- Sachbearbeiter (DBObjectID 72, Flexi source 17): the administrative staff orders name.
IF OBJECT_ID(N'dbo.tblSachbearbeiter') IS NULL
CREATE TABLE dbo.tblSachbearbeiter (
    BearbeiterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Anrede nvarchar(100) NULL,
    Name nvarchar(255) NULL,
    Mail nvarchar(255) NULL,
    UserID int NULL,
    ZimmerNr nvarchar(50) NULL,
    Aktenzeichen nvarchar(100) NULL,
    Telefon nvarchar(100) NULL,
    Durchwahl nvarchar(50) NULL,
    Fax nvarchar(100) NULL,
    isdeleted bit NOT NULL DEFAULT (0),
    Username nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

IF TYPE_ID(N'dbo.tblt_Sachbearbeiter_Values') IS NULL
CREATE TYPE dbo.tblt_Sachbearbeiter_Values AS TABLE (bearbeiterId int NULL, sachBearbColumnName nvarchar(128) NOT NULL, sachBearbValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Sachbearbeiter_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Sachbearbeiter_ValuesToInsert AS TABLE (sachBearbColumnName nvarchar(128) NOT NULL, sachBearbValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Sachbearbeiter_bearbeiterIds') IS NULL
CREATE TYPE dbo.tblt_Sachbearbeiter_bearbeiterIds AS TABLE (bearbeiterId int NOT NULL)
GO

IF OBJECT_ID(N'dbo.Sachbearbeiter_INSERT') IS NOT NULL DROP PROCEDURE dbo.Sachbearbeiter_INSERT
GO
CREATE PROCEDURE dbo.Sachbearbeiter_INSERT
    @sachBearbValuesToInsert dbo.tblt_Sachbearbeiter_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM @sachBearbValuesToInsert WHERE sachBearbColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(sachBearbValue)), N'') IS NOT NULL)
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Sachbearbeiter braucht einen Namen.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, sachBearbColumnName, sachBearbValue FROM @sachBearbValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblSachbearbeiter', @idColumn = N'BearbeiterID', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Sachbearbeiter_Update') IS NOT NULL DROP PROCEDURE dbo.Sachbearbeiter_Update
GO
CREATE PROCEDURE dbo.Sachbearbeiter_Update
    @sachBearbValuesToUpdate dbo.tblt_Sachbearbeiter_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT bearbeiterId, sachBearbColumnName, sachBearbValue FROM @sachBearbValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblSachbearbeiter', @idColumn = N'BearbeiterID', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- The name may not be emptied (error).
IF OBJECT_ID(N'dbo.Sachbearbeiter_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Sachbearbeiter_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Sachbearbeiter_checkForDependenciesWithValidation
    @sachBearbValuesToValidateAndCheckForDepend dbo.tblt_Sachbearbeiter_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Sachbearbeiter braucht einen Namen.' AS msgText
    FROM @sachBearbValuesToValidateAndCheckForDepend
    WHERE sachBearbColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(sachBearbValue)), N'') IS NULL;
END
GO

IF OBJECT_ID(N'dbo.Sachbearbeiter_Delete') IS NOT NULL DROP PROCEDURE dbo.Sachbearbeiter_Delete
GO
CREATE PROCEDURE dbo.Sachbearbeiter_Delete
    @BearbeiterIdsToDelete dbo.tblt_Sachbearbeiter_bearbeiterIds READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblSachbearbeiter WHERE BearbeiterID IN (SELECT bearbeiterId FROM @BearbeiterIdsToDelete);
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- =========================================================================================================
-- Fremdgeräte (DBObjectID 71, Flexi source 16): third-party equipment per year (unit JAP, price). The
-- recorded hours (tblNachkFremdgeräte) hold the Kennzeichen: a changed Kennzeichen is handed on to them.

IF TYPE_ID(N'dbo.tblt_Fremdgeraete_Values') IS NULL
CREATE TYPE dbo.tblt_Fremdgeraete_Values AS TABLE (IDFremd int NULL, fremdgeraeteColumnName nvarchar(128) NOT NULL, fremdgeraeteValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Fremdgeraete_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Fremdgeraete_ValuesToInsert AS TABLE (fremdgeraeteColumnName nvarchar(128) NOT NULL, fremdgeraeteValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Fremdgeraete_checkForDependenciesResult') IS NULL
CREATE TYPE dbo.tblt_Fremdgeraete_checkForDependenciesResult AS TABLE (IDFremd int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO

-- A new one needs a Kennzeichen not used in its client and year.
IF OBJECT_ID(N'dbo.Fremdgeraete_Insert') IS NOT NULL DROP PROCEDURE dbo.Fremdgeraete_Insert
GO
CREATE PROCEDURE dbo.Fremdgeraete_Insert
    @fremdgeraeteValuesToInsert dbo.tblt_Fremdgeraete_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @kennzeichen nvarchar(50) = (SELECT MAX(fremdgeraeteValue) FROM @fremdgeraeteValuesToInsert WHERE fremdgeraeteColumnName = N'Kennzeichen'),
        @client nvarchar(20) = (SELECT MAX(fremdgeraeteValue) FROM @fremdgeraeteValuesToInsert WHERE fremdgeraeteColumnName = N'ClientID'),
        @year nvarchar(20) = (SELECT MAX(fremdgeraeteValue) FROM @fremdgeraeteValuesToInsert WHERE fremdgeraeteColumnName = N'Year');
    IF NULLIF(LTRIM(RTRIM(@kennzeichen)), N'') IS NULL
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Das Fremdgerät braucht ein Kennzeichen.' AS msgText;
        RETURN;
    END
    IF EXISTS (SELECT 1 FROM dbo.[tblFremdgeräte] WHERE Kennzeichen = @kennzeichen AND CAST(ClientID AS nvarchar(20)) = @client AND CAST([Year] AS nvarchar(20)) = @year)
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Das Kennzeichen ' + @kennzeichen + N' gibt es schon.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, fremdgeraeteColumnName, fremdgeraeteValue FROM @fremdgeraeteValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblFremdgeräte', @idColumn = N'IDFremd', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Fremdgeraete_Update') IS NOT NULL DROP PROCEDURE dbo.Fremdgeraete_Update
GO
CREATE PROCEDURE dbo.Fremdgeraete_Update
    @fremdgeraeteValuesToUpdate dbo.tblt_Fremdgeraete_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT IDFremd, fremdgeraeteColumnName, fremdgeraeteValue FROM @fremdgeraeteValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblFremdgeräte', @idColumn = N'IDFremd', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- Kennzeichen may not be emptied nor be another's of its client and year (error); a changed Kennzeichen still held by
-- recorded hours is a dependency.
IF OBJECT_ID(N'dbo.Fremdgeraete_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Fremdgeraete_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Fremdgeraete_checkForDependenciesWithValidation
    @fremdgeraeteValuesToValidateAndCheckForDepend dbo.tblt_Fremdgeraete_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Das Fremdgerät braucht ein Kennzeichen.' AS msgText
    FROM @fremdgeraeteValuesToValidateAndCheckForDepend
    WHERE fremdgeraeteColumnName = N'Kennzeichen' AND NULLIF(LTRIM(RTRIM(fremdgeraeteValue)), N'') IS NULL
    UNION ALL
    SELECT N'error', 2, N'Das Kennzeichen ' + v.fremdgeraeteValue + N' gibt es schon.'
    FROM @fremdgeraeteValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tblFremdgeräte] f ON f.IDFremd = v.IDFremd
    WHERE v.fremdgeraeteColumnName = N'Kennzeichen'
        AND EXISTS (SELECT 1 FROM dbo.[tblFremdgeräte] o WHERE o.ClientID = f.ClientID AND o.[Year] = f.[Year] AND o.IDFremd <> f.IDFremd AND o.Kennzeichen = v.fremdgeraeteValue);

    DECLARE @dependencies dbo.tblt_Stammdaten_Dependencies;
    IF OBJECT_ID(N'dbo.tblNachkFremdgeräte') IS NOT NULL
        INSERT INTO @dependencies (ID, tableName, ColumnName, dependentTableName, dependentColumnName, currentValue, newValue)
        SELECT v.IDFremd, N'tblFremdgeräte', N'Kennzeichen', N'tblNachkFremdgeräte', N'Kennzeichen', f.Kennzeichen, v.fremdgeraeteValue
        FROM @fremdgeraeteValuesToValidateAndCheckForDepend v
            INNER JOIN dbo.[tblFremdgeräte] f ON f.IDFremd = v.IDFremd
        WHERE v.fremdgeraeteColumnName = N'Kennzeichen' AND NULLIF(v.fremdgeraeteValue, N'') IS NOT NULL AND v.fremdgeraeteValue <> f.Kennzeichen
            AND EXISTS (SELECT 1 FROM dbo.[tblNachkFremdgeräte] n WHERE n.Kennzeichen = f.Kennzeichen);
    SELECT ID AS IDFremd, tableName, ColumnName, dependentTableName, dependentColumnName, currentValue, newValue FROM @dependencies;
END
GO

IF OBJECT_ID(N'dbo.Fremdgeraete_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.Fremdgeraete_updateDependencies
GO
CREATE PROCEDURE dbo.Fremdgeraete_updateDependencies
    @dependenciesToUpdate dbo.tblt_Fremdgeraete_checkForDependenciesResult READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @rows dbo.tblt_Stammdaten_Dependencies;
    INSERT INTO @rows SELECT * FROM @dependenciesToUpdate;
    EXEC dbo.Stammdaten_updateDependencies @dependencies = @rows, @idColumn = N'IDFremd';
END
GO

-- =========================================================================================================
-- Leistungsbereiche (DBObjectID 20, Flexi source 8): the performance areas of [tbl Leistungsbereiche]
-- (001_Planer.sql) per year, with the page's columns. The recorded work ([tbl Nachkalkulation].ProbNr) holds
-- the area's ProbNr: a changed ProbNr is handed on to it.
ALTER TABLE dbo.[tbl Leistungsbereiche] ADD IsDeleted bit NOT NULL DEFAULT (0), GrobNr int NULL, ProdID int NULL, LE nvarchar(50) NULL,
    InTBBuch bit NOT NULL DEFAULT (0), Abschnitt nvarchar(255) NULL, AllgemeinPos bit NOT NULL DEFAULT (0), Nr nvarchar(50) NULL, Budget float NULL,
    VordefKosten float NULL, VerwHauhsID int NULL, LohnzuschlID int NULL, RaeumStreu int NULL, FehlzLohnschlüssel nvarchar(50) NULL,
    [User] nvarchar(100) NULL, [Timestamp] datetime NULL
GO

-- Wage supplements: Verarbeitung (how payroll takes it) limits the ones a performance area may carry.
ALTER TABLE dbo.[tblLohnzuschläge] ADD Verarbeitung int NULL, ZuschlagsArtID int NULL, Schlüssel nvarchar(50) NULL, LohnBesonderheiten int NULL,
    Euro float NULL, StandardÜabfeiern bit NOT NULL DEFAULT (0), BesRB float NULL, ProzenteZeitausgleich float NULL, AutoBuchAbUeStd nvarchar(50) NULL,
    StandardEZ nvarchar(50) NULL, ZuschlagsNr nvarchar(50) NULL, Personengruppe nvarchar(50) NULL, Lohngruppe nvarchar(50) NULL,
    [User] nvarchar(100) NULL, [Timestamp] datetime NULL
GO

-- The areas offered in combo boxes (Fehlzeiten): "ProbNr Leistungsbereich".
IF OBJECT_ID(N'dbo.vw_Leistungsbereiche') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Leistungsbereiche AS
SELECT l.LBID, l.ProbNr, l.ClientID, l.[Year], l.Leistungsbereich, CAST(l.ProbNr AS nvarchar(20)) + N'' '' + ISNULL(l.Leistungsbereich, N'''') AS Kombo,
    l.IsDeleted, l.GrobNr, l.ProdID, l.Besonderheiten
FROM dbo.[tbl Leistungsbereiche] l')
GO

IF TYPE_ID(N'dbo.tblt_Leistungsbereiche_Values') IS NULL
CREATE TYPE dbo.tblt_Leistungsbereiche_Values AS TABLE (LBID int NULL, leistungsbereicheColumnName nvarchar(128) NOT NULL, leistungsbereicheValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Leistungsbereiche_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Leistungsbereiche_ValuesToInsert AS TABLE (leistungsbereicheColumnName nvarchar(128) NOT NULL, leistungsbereicheValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Leistungsbereiche_checkForDependenciesResult') IS NULL
CREATE TYPE dbo.tblt_Leistungsbereiche_checkForDependenciesResult AS TABLE (LBID int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO

-- A new area gets the next LBID, and the next ProbNr of its client when none is given; a ProbNr may be used
-- once per client and year.
IF OBJECT_ID(N'dbo.Leistungsbereiche_Insert') IS NOT NULL DROP PROCEDURE dbo.Leistungsbereiche_Insert
GO
CREATE PROCEDURE dbo.Leistungsbereiche_Insert
    @leistBeValuesToInsert dbo.tblt_Leistungsbereiche_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @client int = (SELECT MAX(CAST(leistungsbereicheValue AS int)) FROM @leistBeValuesToInsert WHERE leistungsbereicheColumnName = N'ClientID'),
        @year int = (SELECT MAX(CAST(leistungsbereicheValue AS int)) FROM @leistBeValuesToInsert WHERE leistungsbereicheColumnName = N'Year'),
        @probNr int = (SELECT MAX(CAST(NULLIF(leistungsbereicheValue, N'') AS int)) FROM @leistBeValuesToInsert WHERE leistungsbereicheColumnName = N'ProbNr'),
        @lbid int = (SELECT ISNULL(MAX(LBID), 0) + 1 FROM dbo.[tbl Leistungsbereiche]);
    IF NOT EXISTS (SELECT 1 FROM @leistBeValuesToInsert WHERE leistungsbereicheColumnName = N'Leistungsbereich' AND NULLIF(LTRIM(RTRIM(leistungsbereicheValue)), N'') IS NOT NULL)
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Leistungsbereich braucht eine Bezeichnung.' AS msgText;
        RETURN;
    END
    IF @probNr IS NULL SET @probNr = (SELECT ISNULL(MAX(ProbNr), 0) + 1 FROM dbo.[tbl Leistungsbereiche] WHERE ClientID = @client);
    IF EXISTS (SELECT 1 FROM dbo.[tbl Leistungsbereiche] WHERE ClientID = @client AND [Year] = @year AND ProbNr = @probNr)
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Die Nummer ' + CAST(@probNr AS nvarchar(20)) + N' gibt es schon.' AS msgText;
        RETURN;
    END
    INSERT INTO dbo.[tbl Leistungsbereiche] (ProbNr, ClientID, [Year], LBID) VALUES (@probNr, @client, @year, @lbid);
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value)
    SELECT @lbid, leistungsbereicheColumnName, leistungsbereicheValue FROM @leistBeValuesToInsert WHERE leistungsbereicheColumnName NOT IN (N'ProbNr', N'ClientID', N'Year');
    EXEC dbo.Stammdaten_writeValues @tableName = N'tbl Leistungsbereiche', @idColumn = N'LBID', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@lbid AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Leistungsbereiche_Update') IS NOT NULL DROP PROCEDURE dbo.Leistungsbereiche_Update
GO
CREATE PROCEDURE dbo.Leistungsbereiche_Update
    @leistBeValuesToUpdate dbo.tblt_Leistungsbereiche_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT LBID, leistungsbereicheColumnName, leistungsbereicheValue FROM @leistBeValuesToUpdate;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tbl Leistungsbereiche', @idColumn = N'LBID', @values = @values, @newID = @newID OUTPUT;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- Name and ProbNr may not be emptied, a ProbNr not taken twice in client and year (errors); a changed ProbNr
-- of recorded work is a dependency.
IF OBJECT_ID(N'dbo.Leistungsbereiche_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Leistungsbereiche_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Leistungsbereiche_checkForDependenciesWithValidation
    @leistBeValuesToValidateAndCheckForDepend dbo.tblt_Leistungsbereiche_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Der Leistungsbereich braucht eine Bezeichnung und eine Nummer.' AS msgText
    FROM @leistBeValuesToValidateAndCheckForDepend
    WHERE leistungsbereicheColumnName IN (N'Leistungsbereich', N'ProbNr') AND NULLIF(LTRIM(RTRIM(leistungsbereicheValue)), N'') IS NULL
    UNION ALL
    SELECT N'error', 2, N'Die Nummer ' + v.leistungsbereicheValue + N' gibt es schon.'
    FROM @leistBeValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.LBID = v.LBID
    WHERE v.leistungsbereicheColumnName = N'ProbNr'
        AND EXISTS (SELECT 1 FROM dbo.[tbl Leistungsbereiche] o WHERE o.ClientID = l.ClientID AND o.[Year] = l.[Year] AND o.LBID <> l.LBID
                    AND CAST(o.ProbNr AS nvarchar(20)) = v.leistungsbereicheValue);

    SELECT v.LBID, N'tbl Leistungsbereiche' AS tableName, N'ProbNr' AS ColumnName, N'tbl Nachkalkulation' AS dependentTableName,
        N'ProbNr' AS dependentColumnName, CAST(l.ProbNr AS nvarchar(20)) AS currentValue, v.leistungsbereicheValue AS newValue
    FROM @leistBeValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tbl Leistungsbereiche] l ON l.LBID = v.LBID
    WHERE v.leistungsbereicheColumnName = N'ProbNr' AND NULLIF(v.leistungsbereicheValue, N'') IS NOT NULL
        AND v.leistungsbereicheValue <> CAST(l.ProbNr AS nvarchar(20))
        AND EXISTS (SELECT 1 FROM dbo.[tbl Nachkalkulation] n WHERE n.ProbNr = l.ProbNr AND n.ClientID = l.ClientID AND n.[Year] = l.[Year]);
END
GO

IF OBJECT_ID(N'dbo.Leistungsbereiche_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.Leistungsbereiche_updateDependencies
GO
CREATE PROCEDURE dbo.Leistungsbereiche_updateDependencies
    @dependenciesToUpdate dbo.tblt_Leistungsbereiche_checkForDependenciesResult READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @rows dbo.tblt_Stammdaten_Dependencies;
    INSERT INTO @rows SELECT * FROM @dependenciesToUpdate;
    EXEC dbo.Stammdaten_updateDependencies @dependencies = @rows, @idColumn = N'LBID';
END
GO

-- =========================================================================================================
-- Personaldaten (DBObjectID 9, Flexi source 4): a person is one row of [tbl Personaldaten] and one of
-- tblPersonaldetails per client and year (001_Planer.sql), joined by PersID. The recorded work
-- ([tbl Nachk Personal].Name) holds the Pers Nr: a changed Pers Nr is handed on to it.
ALTER TABLE dbo.[tbl Personaldaten] ADD PLZ nvarchar(20) NULL, Wohnort nvarchar(100) NULL, Telefonprivat nvarchar(100) NULL,
    Mobiltelefonprivat nvarchar(100) NULL, Mail nvarchar(255) NULL, Familienstand nvarchar(50) NULL, Kinder int NULL, [User] nvarchar(100) NULL, [Timestamp] datetime NULL,
    Straße nvarchar(255) NULL, Mobiltelefongeschäftlich nvarchar(100) NULL, IsReisekostenfähig bit NOT NULL DEFAULT (0)

GO
ALTER TABLE dbo.tblPersonaldetails ADD SchwerbehindertenUrlaub float NULL, VerwKostenstID int NULL,
    SaisonVon datetime NULL, SaisonBis datetime NULL, Dienstzeitseit datetime NULL, BeginnATZ datetime NULL, ModellID int NULL,
    RAZMin float NULL, RAZMax float NULL, Lohngruppe nvarchar(50) NULL, LohngruppeZuschlagsrelevant bit NOT NULL DEFAULT (0), WochenAZ float NULL,
    Lohnverarbeitung bit NOT NULL DEFAULT (0), IsTagegeld bit NOT NULL DEFAULT (0), SchnittID int NULL, TBID int NULL, RessourceGruppe nvarchar(50) NULL,
    RepPin nvarchar(20) NULL, PZELogik int NULL, KommtRundung int NULL, GehtRundung int NULL,
    KommtPuffer int NULL, GehtPuffer int NULL, PZEVerarbeitung bit NOT NULL DEFAULT (0), Pausenregel int NULL
GO

-- Working-time models (SubPage_Personaldaten_AbweichendeArbeitszeit; the page's ModellID list shows
-- "von - bis = Std Std."): the times of day (datetime; the pages read the time only), hours and break hours.
IF OBJECT_ID(N'dbo.tblArbeitszeit') IS NULL
CREATE TABLE dbo.tblArbeitszeit (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    von datetime NULL,
    bis datetime NULL,
    Std float NULL,
    PauseStd float NULL
)
GO

-- The choices of the time-clock fields of a person (PZELogik, PausenRegel, PZEVerarbeitung, GehtPuffer,
-- KommtPuffer, GehtRundung, KommtRundung, Lohnverarbeitung): the value stored in tblPersonaldetails and its text.
IF OBJECT_ID(N'dbo.tblPZE_Einstellungen') IS NULL
CREATE TABLE dbo.tblPZE_Einstellungen (
    PZE_EinstellungID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PZE_Kategorie nvarchar(50) NOT NULL,
    PZE_Buch_Wert int NOT NULL,
    PZE_Wert_Erläuterung nvarchar(255) NULL
)
GO

-- Kinds of travel allowance per client (SubPage_Personaldaten_Wegegeldtypen): the route, private or company
-- vehicle (tblFieldValue group Wegegeld|Kategorie) and the rate per km; a person's allowance is
-- tblWegegeldPersonal.WegegeldID.
IF OBJECT_ID(N'dbo.tblWegegeld') IS NULL
CREATE TABLE dbo.tblWegegeld (
    WegegeldID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Strecke nvarchar(255) NULL,
    PrivDienstKFZ nvarchar(100) NULL,
    Vergütung decimal(18,2) NULL
)
GO

-- The staff grid (Flexi source 4) and the page's fields: a person with its details of the year (a price not set
-- given as 0, as "Preise ändern" reads it).
IF OBJECT_ID(N'dbo.vw_PersonaldatenStammdaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_PersonaldatenStammdaten AS
SELECT p.*, p.[Pers Nr] AS PersNr, p.Name + N'', '' + ISNULL(p.Vorname, N'''') AS NameVorname, d.NTUser, d.KolID, d.BetriebsID, d.VerwFachberID,
    d.Tätigkeit, d.Kostenstelle, d.Personengruppe, d.Kommentar, d.Kennzeichen, d.PersSpecialSchalter, d.Geburtstag, d.[beschäftigt seit],
    d.Urlaubsanspruch, d.Resturlaub, d.ÜStdVortrag, ISNULL(d.Euro, 0) AS Euro, ISNULL(d.PersExtern, 0) AS PersExtern, d.SchwerbehindertenUrlaub, d.VerwKostenstID, d.SaisonVon, d.SaisonBis,
    d.Dienstzeitseit, d.BeginnATZ, d.Freisetzung, d.ModellID, d.RAZMin, d.RAZMax, d.Lohngruppe, d.LohngruppeZuschlagsrelevant, d.WochenAZ,
    d.Lohnverarbeitung, d.IsTagegeld, d.SchnittID, d.TBID, d.RessourceGruppe, d.RessourceNr, d.RepPin, d.Transponder, d.PZELogik,
    d.KommtRundung, d.GehtRundung, d.KommtPuffer, d.GehtPuffer, d.PZEVerarbeitung, d.Pausenregel
FROM dbo.[tbl Personaldaten] p
    LEFT JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID')
GO

IF TYPE_ID(N'dbo.tblt_Personaldaten_Values') IS NULL
CREATE TYPE dbo.tblt_Personaldaten_Values AS TABLE (persId int NULL, persColumnName nvarchar(128) NOT NULL, persValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Personaldaten_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_Personaldaten_ValuesToInsert AS TABLE (persColumnName nvarchar(128) NOT NULL, persValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Personaldaten_checkForDependenciesResult') IS NULL
CREATE TYPE dbo.tblt_Personaldaten_checkForDependenciesResult AS TABLE (persId int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_Personaldaten_persIdsFromTo') IS NULL
CREATE TYPE dbo.tblt_Personaldaten_persIdsFromTo AS TABLE (persId int NOT NULL, fromDate nvarchar(30) NULL, toDate nvarchar(30) NULL)
GO

-- Writes the values of one person into both tables (each takes the columns it has); 'PersNr' is [Pers Nr].
IF OBJECT_ID(N'dbo.Personaldaten_writeValues') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_writeValues
GO
CREATE PROCEDURE dbo.Personaldaten_writeValues
    @values dbo.tblt_Stammdaten_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @v dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @v (ID, ColumnName, Value)
    SELECT ID, CASE WHEN ColumnName = N'PersNr' THEN N'Pers Nr' ELSE ColumnName END, Value FROM @values WHERE ColumnName NOT IN (N'ClientID', N'Year');
    EXEC dbo.Stammdaten_writeValues @tableName = N'tbl Personaldaten', @idColumn = N'PersID', @values = @v, @newID = @newID OUTPUT;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblPersonaldetails', @idColumn = N'PersID', @values = @v, @newID = @newID OUTPUT;
END
GO

-- A new person needs a name and a Pers Nr not used in its client and year.
IF OBJECT_ID(N'dbo.Personaldaten_Insert') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_Insert
GO
CREATE PROCEDURE dbo.Personaldaten_Insert
    @persValuesToInsert dbo.tblt_Personaldaten_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @persNr nvarchar(20) = (SELECT MAX(persValue) FROM @persValuesToInsert WHERE persColumnName IN (N'PersNr', N'Pers Nr')),
        @client int = (SELECT MAX(CAST(persValue AS int)) FROM @persValuesToInsert WHERE persColumnName = N'ClientID'),
        @year int = (SELECT MAX(CAST(persValue AS int)) FROM @persValuesToInsert WHERE persColumnName = N'Year'),
        @persID int;
    IF NULLIF(LTRIM(RTRIM(@persNr)), N'') IS NULL OR NOT EXISTS (SELECT 1 FROM @persValuesToInsert WHERE persColumnName = N'Name' AND NULLIF(LTRIM(RTRIM(persValue)), N'') IS NOT NULL)
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Die Person braucht einen Namen und eine Pers.-Nr.' AS msgText;
        RETURN;
    END
    IF EXISTS (SELECT 1 FROM dbo.[tbl Personaldaten] WHERE [Pers Nr] = @persNr AND ClientID = @client AND [Year] = @year)
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Die Pers.-Nr. ' + @persNr + N' gibt es schon.' AS msgText;
        RETURN;
    END
    INSERT INTO dbo.[tbl Personaldaten] ([Pers Nr], ClientID, [Year], Löschen) VALUES (@persNr, @client, @year, 0);
    SET @persID = SCOPE_IDENTITY(); -- PersID is the person's identity (001_Planer.sql)
    INSERT INTO dbo.tblPersonaldetails ([Pers Nr], ClientID, [Year], PersID) VALUES (@persNr, @client, @year, @persID);
    DECLARE @values dbo.tblt_Stammdaten_Values;
    INSERT INTO @values (ID, ColumnName, Value) SELECT @persID, persColumnName, persValue FROM @persValuesToInsert;
    EXEC dbo.Personaldaten_writeValues @values = @values;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@persID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.Personaldaten_Update') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_Update
GO
CREATE PROCEDURE dbo.Personaldaten_Update
    @persValuesToUpdate dbo.tblt_Personaldaten_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @persID int = (SELECT MAX(persId) FROM @persValuesToUpdate);
    INSERT INTO @values (ID, ColumnName, Value) SELECT persId, persColumnName, persValue FROM @persValuesToUpdate;
    EXEC dbo.Personaldaten_writeValues @values = @values;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@persID AS nvarchar(20)) AS msgText;
END
GO

-- Name and Pers Nr may not be emptied, a Pers Nr not taken twice in client and year (errors); deactivating a
-- person asks first (warning); a changed Pers Nr of recorded work is a dependency.
IF OBJECT_ID(N'dbo.Personaldaten_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.Personaldaten_checkForDependenciesWithValidation
    @persValuesToValidateAndCheckForDepend dbo.tblt_Personaldaten_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Die Person braucht einen Namen und eine Pers.-Nr.' AS msgText
    FROM @persValuesToValidateAndCheckForDepend
    WHERE persColumnName IN (N'Name', N'PersNr', N'Pers Nr') AND NULLIF(LTRIM(RTRIM(persValue)), N'') IS NULL
    UNION ALL
    SELECT N'error', 2, N'Die Pers.-Nr. ' + v.persValue + N' gibt es schon.'
    FROM @persValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tbl Personaldaten] p ON p.PersID = v.persId
    WHERE v.persColumnName IN (N'PersNr', N'Pers Nr')
        AND EXISTS (SELECT 1 FROM dbo.[tbl Personaldaten] o WHERE o.ClientID = p.ClientID AND o.[Year] = p.[Year] AND o.PersID <> p.PersID AND o.[Pers Nr] = v.persValue)
    UNION ALL
    SELECT N'warning', 3, N'Soll die Person wirklich deaktiviert werden?'
    FROM @persValuesToValidateAndCheckForDepend
    WHERE persColumnName = N'Löschen' AND persValue IN (N'1', N'True');

    SELECT v.persId, N'tbl Personaldaten' AS tableName, N'Pers Nr' AS ColumnName, N'tbl Nachk Personal' AS dependentTableName,
        N'Name' AS dependentColumnName, p.[Pers Nr] AS currentValue, v.persValue AS newValue
    FROM @persValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tbl Personaldaten] p ON p.PersID = v.persId
    WHERE v.persColumnName IN (N'PersNr', N'Pers Nr') AND NULLIF(v.persValue, N'') IS NOT NULL AND v.persValue <> p.[Pers Nr]
        AND EXISTS (SELECT 1 FROM dbo.[tbl Nachk Personal] n WHERE n.Name = p.[Pers Nr]);
END
GO

IF OBJECT_ID(N'dbo.Personaldaten_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_updateDependencies
GO
CREATE PROCEDURE dbo.Personaldaten_updateDependencies
    @dependenciesToUpdate dbo.tblt_Personaldaten_checkForDependenciesResult READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @rows dbo.tblt_Stammdaten_Dependencies;
    INSERT INTO @rows SELECT * FROM @dependenciesToUpdate;
    EXEC dbo.Stammdaten_updateDependencies @dependencies = @rows, @idColumn = N'PersID';
END
GO

-- Fehlzeiten (SubPage_Personaldaten_EditFehlzeiten): a new absence type (tblFehlzeiten) with its special
-- (tblBesonderheiten, Typ 'Fehlzeit') under the next free ID of the client, colour and every-day booking taken
-- from the reference type @intAntragFehlzeitID; the performance area @strProbNr of the year books it.
IF OBJECT_ID(N'dbo.Planer_Create_Fehlzeit') IS NOT NULL DROP PROCEDURE dbo.Planer_Create_Fehlzeit
GO
CREATE PROCEDURE dbo.Planer_Create_Fehlzeit
    @strFehlzeit nvarchar(100),
    @strProbNr nvarchar(20),
    @intCLientID int,
    @intYear int,
    @strKurzBez nvarchar(10),
    @bitOhneLohnfortzahlung bit,
    @intAntragFehlzeitID int,
    @strUserName nvarchar(100)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @id int = (SELECT ISNULL(MAX(FehlzeitenID), 0) + 1 FROM dbo.tblFehlzeiten WHERE ClientID = @intCLientID);
    INSERT INTO dbo.tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten, Farbe, HexFarbe, Kurzbez, bookEveryDay, isAntragTyp, Schnittstelle)
    SELECT @id, @intCLientID, @strFehlzeit, r.Farbe, r.HexFarbe, @strKurzBez, ISNULL(r.bookEveryDay, 0), 0, 0
    FROM (SELECT 1 AS x) one LEFT JOIN dbo.tblFehlzeiten r ON r.FehlzeitenID = @intAntragFehlzeitID AND r.ClientID = @intCLientID;
    INSERT INTO dbo.tblBesonderheiten (BesonderheitenID, ClientID, Besonderheiten, Typ, ohneLohnFortz)
    VALUES (@id, @intCLientID, @strFehlzeit, N'Fehlzeit', @bitOhneLohnfortzahlung);
    UPDATE dbo.[tbl Leistungsbereiche] SET Besonderheiten = @id
    WHERE ClientID = @intCLientID AND [Year] = @intYear AND CAST(ProbNr AS nvarchar(20)) = @strProbNr;
    SELECT @id AS FehlzeitenID;
END
GO

-- =========================================================================================================
-- Fahrzeuge und Geräte (DBObjectID 18, Flexi source 5): vehicles and equipment per year
-- (tblFahrzeugeundGeräte, in 003_cynerenbase.sql), their device groups and the devices a vehicle carries
-- for a performance area (tblWDFzZuordnung). The recorded work ([tbl Nachk Geräte].Kennzeichen) holds the
-- Kennzeichen: a changed Kennzeichen is handed on to it.
IF OBJECT_ID(N'dbo.tblWDFzZuordnung') IS NULL
CREATE TABLE dbo.tblWDFzZuordnung (
    WDZuordID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Fahrzeug nvarchar(50) NULL, -- Kennzeichen of the vehicle
    ProbNr int NULL,
    Geräte nvarchar(50) NULL, -- Kennzeichen of a device on it
    Frontgerät nvarchar(50) NULL,
    Aufbaugerät nvarchar(50) NULL
)
GO

-- The choices of a vehicle's JAP field (the page lists "JAP (JAPBeschreibung)" of the client).
IF OBJECT_ID(N'dbo.tblJAP') IS NULL
CREATE TABLE dbo.tblJAP (
    JAPID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    JAP nvarchar(50) NOT NULL,
    JAPBeschreibung nvarchar(255) NULL
)
GO

-- Fuel stores (Tanklager editor) and the refuellings of a vehicle (tab Tankungen, fuel costs per year): the
-- fuel is tblKraftstoffe.MatVerbindID of the year, Name the Pers Nr of who refuelled.
IF OBJECT_ID(N'dbo.tblTanklagerOrt') IS NULL
CREATE TABLE dbo.tblTanklagerOrt (
    TankLagerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Tanklager nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTanken') IS NULL
CREATE TABLE dbo.tblTanken (
    TankID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Datum datetime NULL,
    KraftstoffID int NULL,
    TankLagerID int NULL,
    Liter float NULL,
    Kosten decimal(18,2) NULL,
    BetrStd float NULL,
    km float NULL,
    Name nvarchar(20) NULL
)
GO

-- The spare parts of a vehicle by group (tab Ersatzteile): the parts given to its Kennzeichen in each year the
-- vehicle is kept.
IF OBJECT_ID(N'dbo.vw_Fahrzeuge_Spezialitäten') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Fahrzeuge_Spezialitäten] AS
SELECT e.FzErsatzDetID, f.ClientID, f.[Year], f.Kennzeichen, f.FuGID, g.Ersatzteilgruppe AS Ersatzeilart, d.Langtext AS Ersatzteil,
    d.ArtNr AS ArtikelNr, d.Sonstiges, e.Datum, e.Besonderheiten
FROM dbo.tblFahrzeugeErsatzteile e
    INNER JOIN dbo.tblErsatzteilDetails d ON d.ErsatzDetID = e.FzErsatzDetail
    INNER JOIN dbo.tblErsatzteilGruppe g ON g.ErsatzGrID = d.ErsatzGrID
    INNER JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = e.ClientID AND f.Kennzeichen = e.Kennzeichen
WHERE g.Ressource = N''Fahrzeuge''')
GO

-- Repairs of a vehicle: a day report's device row marked Repariert is a repair in the own workshop; its staff
-- (hours and costs), spare parts and the report's material are its lines. A supplier invoice for the
-- Kennzeichen (tblRechnungen) is a repair by others (gross amount). Refuellings are listed as well (Kategorie
-- Tanken) for 005's vehicle sheet.
-- vw_Fahrzeugreparaturen: one row per repair report with its staff hours and costs.
IF OBJECT_ID(N'dbo.vw_Fahrzeugreparaturen') IS NULL
EXEC(N'CREATE VIEW dbo.vw_Fahrzeugreparaturen AS
SELECT n.[Blatt Nr], n.Datum, n.ClientID, n.[Year], g.Kennzeichen, f.FuGID AS FUGID, g.Reparaturbeschreibung,
    ISNULL((SELECT SUM(np.Std) FROM dbo.[tbl Nachk Personal] np WHERE np.[Blatt Nr] = n.[Blatt Nr]), 0) AS [Personal Std],
    ISNULL((SELECT SUM(np.Euro) FROM dbo.[tbl Nachk Personal] np WHERE np.[Blatt Nr] = n.[Blatt Nr]), 0) AS PersonalEuro
FROM dbo.[tbl Nachk Geräte] g
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr]
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = n.ClientID AND f.[Year] = n.[Year] AND f.Kennzeichen = g.Kennzeichen
WHERE g.Repariert = 1')
GO

-- vw_FahrzeugreparaturenZusatz: the other costs of a repair report: the report's material (net Euro/GesamtMaterial,
-- Brutto with the material's VAT rate) and the spare parts of the device row.
IF OBJECT_ID(N'dbo.vw_FahrzeugreparaturenZusatz') IS NULL
EXEC(N'CREATE VIEW dbo.vw_FahrzeugreparaturenZusatz AS
SELECT r.[Blatt Nr], r.Datum, r.ClientID, r.[Year], r.Kennzeichen, r.FUGID, m.Material, m.Menge, mt.Einheit,
    m.GesamtMaterial, m.GesamtMaterial AS Euro, ROUND(ISNULL(m.GesamtMaterial, 0) * (1 + ISNULL(mt.MWStSatz, 0) / 100), 2) AS Brutto
FROM dbo.vw_Fahrzeugreparaturen r
    INNER JOIN dbo.[tbl Nachk Material] m ON m.[Blatt Nr] = r.[Blatt Nr]
    LEFT JOIN dbo.tblMaterial mt ON mt.TBID = (SELECT MIN(x.TBID) FROM dbo.tblMaterial x WHERE x.ClientID = r.ClientID AND x.Material = m.Material)
UNION ALL
SELECT n.[Blatt Nr], n.Datum, n.ClientID, n.[Year], g.Kennzeichen, f.FuGID, g.Ersatzteile, 1, N''Stk'',
    g.Ersatzteilkosten, g.Ersatzteilkosten, g.Ersatzteilkosten
FROM dbo.[tbl Nachk Geräte] g
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr]
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = n.ClientID AND f.[Year] = n.[Year] AND f.Kennzeichen = g.Kennzeichen
WHERE g.Repariert = 1 AND ISNULL(g.Ersatzteilkosten, 0) <> 0')
GO

-- vw_FahrzeugreparaturenDetail: the lines of the repairs (Art: own workshop / suppliers; Sort orders the lines of
-- a report: staff, material and parts) and of the refuellings (Art Tankungen, Kategorie Tanken).
IF OBJECT_ID(N'dbo.vw_FahrzeugreparaturenDetail') IS NULL
EXEC(N'CREATE VIEW dbo.vw_FahrzeugreparaturenDetail AS
SELECT N''Brutto-Kosten durch eigene Werkstatt'' AS Art, N''Personal'' AS Kategorie, 1 AS Sort, r.[Blatt Nr], r.Datum, r.ClientID, r.[Year],
    r.Kennzeichen, r.FUGID, f.Fahrzeugbeschreibung, f.KENummer AS [KE-Nummer], n.Bemerkung AS Arbeitsbeschreibung, r.Reparaturbeschreibung,
    np.Std AS Menge, N''Std'' AS Einheit, ISNULL(p.Name + N'', '' + p.Vorname, np.Name) AS Beschreib, np.Euro AS BruttoKosten,
    np.Std AS [Personal Std], np.Euro AS PersonalEuro
FROM dbo.vw_Fahrzeugreparaturen r
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = r.[Blatt Nr]
    INNER JOIN dbo.[tbl Nachk Personal] np ON np.[Blatt Nr] = r.[Blatt Nr]
    LEFT JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = np.Name AND p.ClientID = r.ClientID AND p.[Year] = r.[Year]
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = r.FUGID
UNION ALL
SELECT N''Brutto-Kosten durch eigene Werkstatt'', N''Material'', 2, z.[Blatt Nr], z.Datum, z.ClientID, z.[Year], z.Kennzeichen, z.FUGID,
    f.Fahrzeugbeschreibung, f.KENummer, n.Bemerkung, r.Reparaturbeschreibung, z.Menge, z.Einheit, z.Material, z.Brutto, 0, 0
FROM dbo.vw_FahrzeugreparaturenZusatz z
    INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = z.[Blatt Nr]
    INNER JOIN dbo.vw_Fahrzeugreparaturen r ON r.[Blatt Nr] = z.[Blatt Nr] AND r.Kennzeichen = z.Kennzeichen
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = z.FUGID
UNION ALL
SELECT N''Brutto-Kosten durch Fremdwerkstätten/Lieferanten'', N''Rechnung'', 1, b.RechnID, b.Datum, b.ClientID, b.[Year], b.Kennzeichen, f.FuGID,
    f.Fahrzeugbeschreibung, f.KENummer, l.NameVorname, b.Bemerk, NULL, NULL, ISNULL(b.Artikel, l.NameVorname),
    ROUND(ISNULL(b.Preis, 0) * (1 + ISNULL(b.MWST, 0) / 100), 2), 0, 0
FROM dbo.tblRechnungen b
    LEFT JOIN dbo.tblLieferanten l ON l.LieferantJD = b.LieferantJD
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = b.ClientID AND f.[Year] = b.[Year] AND f.Kennzeichen = b.Kennzeichen
WHERE NULLIF(b.Kennzeichen, N'''') IS NOT NULL
UNION ALL
SELECT N''Tankungen'', N''Tanken'', 1, t.TankID, t.Datum, t.ClientID, t.[Year], t.Kennzeichen, f.FuGID,
    f.Fahrzeugbeschreibung, f.KENummer, NULL, NULL, t.Liter, N''Liter'', k.Kraftstoff, t.Kosten, 0, 0
FROM dbo.tblTanken t
    LEFT JOIN dbo.tblKraftstoffe k ON k.ClientID = t.ClientID AND k.[Year] = t.[Year] AND k.MatVerbindID = t.KraftstoffID
    LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = t.ClientID AND f.[Year] = t.[Year] AND f.Kennzeichen = t.Kennzeichen')
GO

-- The vehicles with their group and the plausibility notes on their prices (none when a price is set; a price not
-- set is given as 0, as "Preise ändern" reads it); for 005's vehicle sheet also their department, cost centre and
-- Sachkonto, the write-off of the row's year and the value left after it (as FahrzeugUndGeraete_getYearlyWriteOff),
-- and whether an inspection date is open.
IF OBJECT_ID(N'dbo.vw_FahrzeugundGeräte') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_FahrzeugundGeräte] AS
SELECT f.FuGID, f.ClientID, f.[Year], f.Kennzeichen, f.Fahrzeugbeschreibung, f.Hersteller, f.Zulassung, f.Fahrgestellnummer, f.KENummer,
    f.JAP, f.Sonstiges, f.Kommentar, f.GeräteGrID, f.Kostenstelle, f.VerwKostenstID, f.SchnittID, f.TankID, f.TBID, f.RessourceGruppe,
    f.RessourceNr, f.Breite, f.heimTanker, f.FuerReporter, f.Anschaffungsdatum, f.Anschaffungspreis, f.NutzungsdauerJahre,
    f.BetriebsstdJahr, f.BetriebsstoffeStd, f.ReparaturJahr, ISNULL(f.Preis, 0) AS Preis, ISNULL(f.Extern, 0) AS Extern, f.txtProzente,
    f.Preishinweis, f.Löschen, f.BetriebsID, f.aktKMStand, f.aktBetrStand, f.VerwHausID, f.EigeneJD, f.für, f.KartenFugID,
    f.BaujahrDatum, f.Subunternehmer, f.DAU, f.Buchungsregister, f.[User], f.[Timestamp], g.Gerätegruppe,
    CASE WHEN ISNULL(f.Preis, 0) = 0 THEN N''Kein interner Preis'' END AS PlausiInternPreis,
    CASE WHEN ISNULL(f.Extern, 0) = 0 THEN N''Kein externer Preis'' END AS PlausiExternPreis,
    f.Kennzeichen + N'' '' + ISNULL(f.Fahrzeugbeschreibung, N'''') AS Kombo,
    ISNULL(f.Kennzeichen, N'''') + N'' '' + ISNULL(f.Fahrzeugbeschreibung, N'''') + N'' '' + ISNULL(f.Hersteller, N'''') AS Search,
    f.KENummer AS [KE-Nummer], f.Löschen AS isDeleted, g.GerätegruppeEinsatzart, g.GeraeteGruppenEuro, g.TeleEinsatzTypID,
    g.TeleRefGeräteGruppen, b.NameVorname AS Betriebszweig, ks.VerwKostenstCode, ks.VerwKostenstBeschreib,
    ks.VerwKostenstCode + N'' '' + ks.VerwKostenstBeschreib AS VerwKStCodeBeschreib, vk.VerwCode, vk.VerwBeschreib,
    CASE WHEN ISNULL(f.NutzungsdauerJahre, 0) > 0 AND f.[Year] >= YEAR(f.Anschaffungsdatum) AND f.[Year] < YEAR(f.Anschaffungsdatum) + f.NutzungsdauerJahre
         THEN ROUND(f.Anschaffungspreis / f.NutzungsdauerJahre, 2) ELSE 0 END AS AbschreibJahr,
    CASE WHEN ISNULL(f.NutzungsdauerJahre, 0) > 0 AND f.[Year] >= YEAR(f.Anschaffungsdatum)
         THEN f.Anschaffungspreis - ROUND(f.Anschaffungspreis / f.NutzungsdauerJahre, 2)
            * CASE WHEN f.[Year] - YEAR(f.Anschaffungsdatum) + 1 > f.NutzungsdauerJahre THEN f.NutzungsdauerJahre ELSE f.[Year] - YEAR(f.Anschaffungsdatum) + 1 END
         ELSE f.Anschaffungspreis END AS Restwert,
    CASE WHEN EXISTS (SELECT 1 FROM dbo.[tblFahrzeugPrüfTermine] t WHERE t.Kennzeichen = f.Kennzeichen AND t.ClientID = f.ClientID AND t.PrüfStatusID = 1)
         THEN 1 ELSE 0 END AS isExistPrüftermin
FROM dbo.[tblFahrzeugeundGeräte] f
    LEFT JOIN dbo.[tblGerätegruppe] g ON g.GeräteGrID = f.GeräteGrID AND g.ClientID = f.ClientID
    LEFT JOIN dbo.tblBetriebszweige b ON b.BetriebsID = f.BetriebsID
    LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = f.VerwKostenstID
    LEFT JOIN dbo.tblVerwKategorie vk ON vk.VerwHauhsID = f.VerwHausID')
GO

IF TYPE_ID(N'dbo.tblt_FahrzeugUndGeraete_Values') IS NULL
CREATE TYPE dbo.tblt_FahrzeugUndGeraete_Values AS TABLE (FuGID int NULL, fugColumnName nvarchar(128) NOT NULL, fugValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_FahrzeugUndGeraete_ValuesToInsert') IS NULL
CREATE TYPE dbo.tblt_FahrzeugUndGeraete_ValuesToInsert AS TABLE (fugColumnName nvarchar(128) NOT NULL, fugValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_FahrzeugUndGeraete_checkForDependenciesResult') IS NULL
CREATE TYPE dbo.tblt_FahrzeugUndGeraete_checkForDependenciesResult AS TABLE (FuGID int NULL, tableName nvarchar(128) NULL, ColumnName nvarchar(128) NULL,
    dependentTableName nvarchar(128) NULL, dependentColumnName nvarchar(128) NULL, currentValue nvarchar(max) NULL, newValue nvarchar(max) NULL)
GO
IF TYPE_ID(N'dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo') IS NULL
CREATE TYPE dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo AS TABLE (fugId int NOT NULL, fromDate nvarchar(30) NULL, toDate nvarchar(30) NULL)
GO

-- A new vehicle needs a Kennzeichen not used in its client and year. A new vehicle and each changed value are
-- written to the change log (tbl_Cyneren_changelog, MainPage_Admin_ChangeLog).
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_INSERT') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_INSERT
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_INSERT
    @fugValuesToInsert dbo.tblt_FahrzeugUndGeraete_ValuesToInsert READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @kennzeichen nvarchar(50) = (SELECT MAX(fugValue) FROM @fugValuesToInsert WHERE fugColumnName = N'Kennzeichen'),
        @client nvarchar(20) = (SELECT MAX(fugValue) FROM @fugValuesToInsert WHERE fugColumnName = N'ClientID'),
        @year nvarchar(20) = (SELECT MAX(fugValue) FROM @fugValuesToInsert WHERE fugColumnName = N'Year');
    IF NULLIF(LTRIM(RTRIM(@kennzeichen)), N'') IS NULL
    BEGIN
        SELECT N'error' AS msgType, 1 AS msgNumber, N'Das Fahrzeug braucht ein Kennzeichen.' AS msgText;
        RETURN;
    END
    IF EXISTS (SELECT 1 FROM dbo.[tblFahrzeugeundGeräte] WHERE Kennzeichen = @kennzeichen AND CAST(ClientID AS nvarchar(20)) = @client AND CAST([Year] AS nvarchar(20)) = @year)
    BEGIN
        SELECT N'error' AS msgType, 2 AS msgNumber, N'Das Kennzeichen ' + @kennzeichen + N' gibt es schon.' AS msgText;
        RETURN;
    END
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT 0, fugColumnName, fugValue FROM @fugValuesToInsert;
    EXEC dbo.Stammdaten_writeValues @tableName = N'tblFahrzeugeundGeräte', @idColumn = N'FuGID', @values = @values, @newID = @newID OUTPUT;
    INSERT INTO dbo.tbl_Cyneren_changelog (changeTimestamp, userId, ChangeContext, changeAction, oldValue, newValue)
    VALUES (GETDATE(), @userID, N'FahrzeugUndGeraete_Insert', N'i', NULL, N'Kennzeichen: ' + @kennzeichen);
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_Update') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_Update
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_Update
    @fugValuesToUpdate dbo.tblt_FahrzeugUndGeraete_Values READONLY,
    @userID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @values dbo.tblt_Stammdaten_Values, @newID int;
    INSERT INTO @values (ID, ColumnName, Value) SELECT FuGID, fugColumnName, fugValue FROM @fugValuesToUpdate;

    -- the change log (tbl_Cyneren_changelog): each written column whose stored value changed, read before and after
    DECLARE @log TABLE (RowNr int IDENTITY(1,1), FuGID int, ColumnName nvarchar(128), OldValue nvarchar(max), NewValue nvarchar(max));
    INSERT INTO @log (FuGID, ColumnName)
    SELECT v.FuGID, v.fugColumnName FROM @fugValuesToUpdate v
        INNER JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_NAME = N'tblFahrzeugeundGeräte' AND c.COLUMN_NAME = v.fugColumnName
    WHERE v.FuGID > 0 AND v.fugColumnName NOT IN (N'FuGID', N'User', N'Timestamp');
    DECLARE @n int, @count int = (SELECT COUNT(*) FROM @log), @pass int = 1, @id int, @column sysname, @value nvarchar(max), @sql nvarchar(max);
    WHILE @pass <= 2
    BEGIN
        SET @n = 1;
        WHILE @n <= @count
        BEGIN
            SELECT @id = FuGID, @column = ColumnName FROM @log WHERE RowNr = @n;
            SET @value = NULL;
            SET @sql = N'SELECT @value = CAST([' + @column + N'] AS nvarchar(max)) FROM dbo.[tblFahrzeugeundGeräte] WHERE FuGID = @id';
            EXEC sp_executesql @sql, N'@id int, @value nvarchar(max) OUTPUT', @id = @id, @value = @value OUTPUT;
            IF @pass = 1 UPDATE @log SET OldValue = @value WHERE RowNr = @n;
            ELSE UPDATE @log SET NewValue = @value WHERE RowNr = @n;
            SET @n = @n + 1;
        END
        IF @pass = 1
            EXEC dbo.Stammdaten_writeValues @tableName = N'tblFahrzeugeundGeräte', @idColumn = N'FuGID', @values = @values, @newID = @newID OUTPUT;
        SET @pass = @pass + 1;
    END
    INSERT INTO dbo.tbl_Cyneren_changelog (changeTimestamp, userId, ChangeContext, changeAction, oldValue, newValue)
    SELECT GETDATE(), @userID, N'FahrzeugUndGeraete_Update', N'u',
        ISNULL(f.Kennzeichen, N'') + N' | ' + l.ColumnName + N': ' + ISNULL(l.OldValue, N''),
        ISNULL(f.Kennzeichen, N'') + N' | ' + l.ColumnName + N': ' + ISNULL(l.NewValue, N'')
    FROM @log l LEFT JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = l.FuGID
    WHERE ISNULL(l.OldValue, N'') <> ISNULL(l.NewValue, N'')
    ORDER BY l.RowNr;
    SELECT N'ok' AS msgType, 0 AS msgNumber, CAST(@newID AS nvarchar(20)) AS msgText;
END
GO

-- Kennzeichen may not be emptied nor taken twice in client and year (errors, with the column they concern);
-- deactivating asks first (warning); a changed Kennzeichen of recorded work is a dependency.
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_checkForDependenciesWithValidation
    @fugValuesToValidateAndCheckForDepend dbo.tblt_FahrzeugUndGeraete_Values READONLY
AS
BEGIN
    SET NOCOUNT ON;
    SELECT N'error' AS msgType, 1 AS msgNumber, N'Das Fahrzeug braucht ein Kennzeichen.' AS msgText, fugColumnName
    FROM @fugValuesToValidateAndCheckForDepend
    WHERE fugColumnName = N'Kennzeichen' AND NULLIF(LTRIM(RTRIM(fugValue)), N'') IS NULL
    UNION ALL
    SELECT N'error', 2, N'Das Kennzeichen ' + v.fugValue + N' gibt es schon.', v.fugColumnName
    FROM @fugValuesToValidateAndCheckForDepend v
        INNER JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = v.FuGID
    WHERE v.fugColumnName = N'Kennzeichen'
        AND EXISTS (SELECT 1 FROM dbo.[tblFahrzeugeundGeräte] o WHERE o.ClientID = f.ClientID AND o.[Year] = f.[Year] AND o.FuGID <> f.FuGID AND o.Kennzeichen = v.fugValue)
    UNION ALL
    SELECT N'warning', 3, N'Soll das Fahrzeug wirklich deaktiviert werden?', fugColumnName
    FROM @fugValuesToValidateAndCheckForDepend
    WHERE fugColumnName = N'Löschen' AND fugValue IN (N'1', N'True');

    DECLARE @dependencies dbo.tblt_Stammdaten_Dependencies;
    IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NOT NULL
        INSERT INTO @dependencies (ID, tableName, ColumnName, dependentTableName, dependentColumnName, currentValue, newValue)
        SELECT v.FuGID, N'tblFahrzeugeundGeräte', N'Kennzeichen', N'tbl Nachk Geräte', N'Kennzeichen', f.Kennzeichen, v.fugValue
        FROM @fugValuesToValidateAndCheckForDepend v
            INNER JOIN dbo.[tblFahrzeugeundGeräte] f ON f.FuGID = v.FuGID
        WHERE v.fugColumnName = N'Kennzeichen' AND NULLIF(v.fugValue, N'') IS NOT NULL AND v.fugValue <> f.Kennzeichen
            AND EXISTS (SELECT 1 FROM dbo.[tbl Nachk Geräte] n WHERE n.Kennzeichen = f.Kennzeichen);
    SELECT ID AS FuGID, tableName, ColumnName, dependentTableName, dependentColumnName, currentValue, newValue FROM @dependencies;
END
GO

IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_updateDependencies') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_updateDependencies
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_updateDependencies
    @dependenciesToUpdate dbo.tblt_FahrzeugUndGeraete_checkForDependenciesResult READONLY
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @rows dbo.tblt_Stammdaten_Dependencies;
    INSERT INTO @rows SELECT * FROM @dependenciesToUpdate;
    EXEC dbo.Stammdaten_updateDependencies @dependencies = @rows, @idColumn = N'FuGID';
END
GO

-- Linear write-off of a purchase: price / years in each year of the useful life from the purchase year, and the value
-- left at the end of the year (the page's GetRestwert reads it as the second column).
IF OBJECT_ID(N'dbo.getFzAbschreibung') IS NOT NULL DROP FUNCTION dbo.getFzAbschreibung
GO
CREATE FUNCTION dbo.getFzAbschreibung (@Preis float, @Jahre float, @Datum datetime, @Year int)
RETURNS TABLE
AS
RETURN (SELECT CASE WHEN @Jahre > 0 AND @Year >= YEAR(@Datum) AND @Year < YEAR(@Datum) + @Jahre THEN ROUND(@Preis / @Jahre, 2) ELSE 0 END AS Abschreibung,
    CASE WHEN @Jahre > 0 AND @Year >= YEAR(@Datum)
         THEN @Preis - ROUND(@Preis / @Jahre, 2) * CASE WHEN @Year - YEAR(@Datum) + 1 > @Jahre THEN @Jahre ELSE @Year - YEAR(@Datum) + 1 END
         ELSE @Preis END AS Restwert)

GO

-- The write-off of a vehicle (by Kennzeichen) in each year it is kept.
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_getYearlyWriteOff') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_getYearlyWriteOff
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_getYearlyWriteOff
    @ClientID int,
    @kennzeichen nvarchar(50)
AS
BEGIN
    SET NOCOUNT ON;
    SELECT [Year],
        CASE WHEN ISNULL(NutzungsdauerJahre, 0) > 0 AND [Year] >= YEAR(Anschaffungsdatum) AND [Year] < YEAR(Anschaffungsdatum) + NutzungsdauerJahre
             THEN ROUND(Anschaffungspreis / NutzungsdauerJahre, 2) ELSE 0 END AS writeOff
    FROM dbo.[tblFahrzeugeundGeräte]
    WHERE ClientID = @ClientID AND Kennzeichen = @kennzeichen
    ORDER BY [Year];
END
GO

-- The repair costs of a vehicle (recorded repairs with their spare parts) in each year.
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_getYearlyRepairCosts') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_getYearlyRepairCosts
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_getYearlyRepairCosts
    @ClientID int,
    @kennzeichen nvarchar(50)
AS
BEGIN
    SET NOCOUNT ON;
    IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NULL
    BEGIN
        SELECT [Year], CAST(0 AS float) AS repairCosts FROM dbo.[tblFahrzeugeundGeräte] WHERE 1 = 0;
        RETURN;
    END
    SELECT n.[Year], SUM(ISNULL(g.Euro, 0) + ISNULL(g.Ersatzteilkosten, 0)) AS repairCosts
    FROM dbo.[tbl Nachk Geräte] g
        INNER JOIN dbo.[tbl Nachkalkulation] n ON n.[Blatt Nr] = g.[Blatt Nr]
    WHERE n.ClientID = @ClientID AND g.Kennzeichen = @kennzeichen AND g.Repariert = 1
    GROUP BY n.[Year]
    ORDER BY n.[Year];
END
GO

-- The prices of the price history valid today become the vehicles' prices of the current year.
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_updatePrices') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_updatePrices
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_updatePrices
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE f SET Preis = h.InternEPreis, Extern = h.ExternEPreis
    FROM dbo.[tblFahrzeugeundGeräte] f
        INNER JOIN dbo.tblEPreisHistorie h ON h.ClientID = f.ClientID AND h.Kennzeichen = f.Kennzeichen
    WHERE f.[Year] = YEAR(GETDATE()) AND h.GueltigVon <= GETDATE() AND (h.GueltigBis IS NULL OR h.GueltigBis >= CAST(GETDATE() AS date));
END
GO

-- Sonstiges (other notes) of a vehicle is taken into its Kommentar and emptied.
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_aggregateKommentarAndSonstiges') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_aggregateKommentarAndSonstiges
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_aggregateKommentarAndSonstiges
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.[tblFahrzeugeundGeräte]
    SET Kommentar = CASE WHEN NULLIF(Kommentar, N'') IS NULL THEN Sonstiges ELSE Kommentar + CHAR(13) + CHAR(10) + Sonstiges END, Sonstiges = NULL
    WHERE NULLIF(LTRIM(RTRIM(Sonstiges)), N'') IS NOT NULL;
END
GO

-- Recorded work of the given vehicles between the dates is charged again at the vehicles' current prices (with the
-- reports' totals, Tagesbericht_Summen).
IF OBJECT_ID(N'dbo.FahrzeugUndGeraete_updateReportCosts') IS NOT NULL DROP PROCEDURE dbo.FahrzeugUndGeraete_updateReportCosts
GO
CREATE PROCEDURE dbo.FahrzeugUndGeraete_updateReportCosts
    @fugIdsToUpdate dbo.tblt_FahrzeugUndGeraete_fugIdsFromTo READONLY
AS
BEGIN
    SET NOCOUNT ON;
    IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NULL RETURN;
    UPDATE g SET Euro = ROUND(ISNULL(g.Stunden, 0) * ISNULL(x.Preis, 0), 2)
    FROM dbo.[tbl Nachk Geräte] g
        INNER JOIN (SELECT n.[Blatt Nr], f.Kennzeichen, f.Preis
                    FROM dbo.[tbl Nachkalkulation] n
                        INNER JOIN dbo.[tblFahrzeugeundGeräte] f ON f.ClientID = n.ClientID AND f.[Year] = n.[Year]
                        INNER JOIN @fugIdsToUpdate u ON u.fugId = f.FuGID
                    WHERE n.Datum >= CAST(u.fromDate AS datetime) AND n.Datum <= CAST(u.toDate AS datetime)) x ON x.[Blatt Nr] = g.[Blatt Nr] AND x.Kennzeichen = g.Kennzeichen;
    DECLARE @von datetime = (SELECT MIN(CAST(fromDate AS datetime)) FROM @fugIdsToUpdate), @bis datetime = (SELECT MAX(CAST(toDate AS datetime)) FROM @fugIdsToUpdate);
    EXEC dbo.Tagesbericht_Summen NULL, @von, @bis;
END
GO

-- Preise nachrechnen (SubPage_Personaldaten_PreiseNachrechnen): the recorded work of the given persons between
-- the dates is charged again at their current price (with the reports' totals, Tagesbericht_Summen).
IF OBJECT_ID(N'dbo.Personaldaten_updateReportCosts') IS NOT NULL DROP PROCEDURE dbo.Personaldaten_updateReportCosts
GO
CREATE PROCEDURE dbo.Personaldaten_updateReportCosts
    @persIdsToUpdate dbo.tblt_Personaldaten_persIdsFromTo READONLY
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE np SET Euro = ROUND(ISNULL(np.Std, 0) * ISNULL(x.Euro, 0), 2)
    FROM dbo.[tbl Nachk Personal] np
        INNER JOIN (SELECT n.[Blatt Nr], p.[Pers Nr], d.Euro
                    FROM dbo.[tbl Nachkalkulation] n
                        INNER JOIN dbo.[tbl Personaldaten] p ON p.ClientID = n.ClientID AND p.[Year] = n.[Year]
                        INNER JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID
                        INNER JOIN @persIdsToUpdate u ON u.persId = p.PersID
                    WHERE n.Datum >= CAST(u.fromDate AS datetime) AND n.Datum <= CAST(u.toDate AS datetime)) x ON x.[Blatt Nr] = np.[Blatt Nr] AND x.[Pers Nr] = np.Name;
    DECLARE @von datetime = (SELECT MIN(CAST(fromDate AS datetime)) FROM @persIdsToUpdate), @bis datetime = (SELECT MAX(CAST(toDate AS datetime)) FROM @persIdsToUpdate);
    EXEC dbo.Tagesbericht_Summen NULL, @von, @bis;
END
GO

-- Spezialitäten (102), tab Termine: the staff's specialities (tblFahrzeugeErsatzteile rows of groups with Ressource
-- 'Personal', Kennzeichen the person's Pers Nr) with their next date, the date given plus the detail's Intervall in
-- years (text, decimal comma or point; none or 0: no next date); Themenart the group, Thema the speciality, Name the
-- person's (latest) 'Name, Vorname'.
IF OBJECT_ID(N'dbo.vw_Personal_Spezialitäten') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Personal_Spezialitäten] AS
SELECT e.FzErsatzDetID, g.ClientID, e.Kennzeichen AS PersNr, g.Ersatzteilgruppe AS Themenart, d.Langtext AS Thema, e.Datum, d.Intervall,
    CASE WHEN ISNULL(d.Intervall, N'''') NOT IN (N'''', N''0'')
         THEN DATEADD(month, CAST(ROUND(CAST(REPLACE(d.Intervall, N'','', N''.'') AS float) * 12, 0) AS int), e.Datum) END AS NächstTermin,
    ISNULL((SELECT TOP (1) p.Name + N'', '' + p.Vorname FROM dbo.[tbl Personaldaten] p
            WHERE p.[Pers Nr] = e.Kennzeichen AND p.ClientID = g.ClientID ORDER BY p.[Year] DESC), e.Kennzeichen) AS Name
FROM dbo.tblFahrzeugeErsatzteile e
    INNER JOIN dbo.tblErsatzteilDetails d ON d.ErsatzDetID = e.FzErsatzDetail
    INNER JOIN dbo.tblErsatzteilGruppe g ON g.ErsatzGrID = d.ErsatzGrID
WHERE g.Ressource = N''Personal''')
GO

-- ---------------------------------------------------------------------------------------------------------
-- Field definitions of the pages Kunden, Lieferanten, Personaldaten, Fahrzeuge und Geräte, Fremdgeräte and the
-- dialogs they open (Ansprechpartner of Kunden and Lieferanten, Fremdgeräte neu, Lohn-Specials, Preisermittlung):
-- each field's title in the page's XAML names its row (UC_ColumnID = BuTableID * 1000 + n, tables 1000-1099; the
-- ids the pages' code names keep their number: Pers.-Nr., Transponder and the two prices of Personaldaten ...).

-- ColumnName as the page's grid source and save procedure name the column, ColumnType as Mod_Save reads it
-- (1 yes/no, 4 number, 8 date, 0 text), LabelCaption the field's caption, Pflichtfeld where the page asks for one;
-- allowbulkupdate for the columns that deactivating/activating several records writes.
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID = 1001)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES (1000, N'tblKunden'), (1001, N'tblLieferanten'), (1002, N'tbl Personaldaten'), (1003, N'tblPersonaldetails'), (1004, N'tblFremdgeräte'),
    (1005, N'tblLieferantenAnsprech'), (1006, N'tblFahrzeugeundGeräte')
GO
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuColumnID = 1000001)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar, Pflichtfeld, allowbulkupdate) VALUES
 (1000001, 1000, N'Kundennummer', 4, N'Kundennummer', 0, 0, 0),
 (1000002, 1000, N'ClientID', 4, N'ClientID', 0, 0, 1), (1000003, 1000, N'IsDeleted', 1, N'IsDeleted', 0, 0, 1),
 (1000004, 1000, N'Vorname', 0, N'Vorname', 0, 0, 0), (1000005, 1000, N'NachName', 0, N'Nachname', 0, 0, 0),
 (1000006, 1000, N'Adresszusatz', 0, N'Adresszusatz', 0, 0, 0), (1000007, 1000, N'Name', 0, N'Name', 0, 0, 0),
 (1000008, 1000, N'Straße', 0, N'Straße und Hausnummer', 0, 0, 0), (1000009, 1000, N'PLZ und Ort', 0, N'PLZ und Ort', 0, 0, 0),
 (1000010, 1000, N'Telefon', 0, N'Telefon', 0, 0, 0), (1000011, 1000, N'Mail', 0, N'Mail', 0, 0, 0),
 (1000012, 1000, N'Fax', 0, N'Fax', 0, 0, 0), (1000013, 1000, N'Username', 0, N'Username', 0, 0, 0),
 (1000014, 1000, N'Timestamp', 8, N'Timestamp', 0, 0, 0), (1000015, 1000, N'Anrede', 0, N'Anrede', 0, 0, 0),
 (1000016, 1000, N'Debitor', 0, N'Debitor', 0, 0, 0), (1000017, 1000, N'IBAN', 0, N'IBAN', 0, 0, 0),
 (1000018, 1000, N'BIC', 0, N'BIC', 0, 0, 0), (1000019, 1000, N'Bemerkungen', 0, N'Bemerkungen', 0, 0, 0),
 (1000020, 1000, N'LeitwegID', 0, N'Leitweg-ID', 0, 0, 0),
 (1004001, 1004, N'ClientID', 4, N'ClientID', 0, 0, 1), (1004002, 1004, N'User', 0, N'User', 0, 0, 0),
 (1004003, 1004, N'Timestamp', 8, N'Timestamp', 0, 0, 0), (1004004, 1004, N'isdeleted', 1, N'isdeleted', 0, 0, 1),
 (1004005, 1004, N'Kennzeichen', 0, N'Kennzeichen', 0, 1, 0), (1004006, 1004, N'Fahrzeugbeschreibung', 0, N'Beschreibung', 0, 0, 0),
 (1004007, 1004, N'JAP', 0, N'Einheit', 0, 1, 0), (1004008, 1004, N'Preis', 4, N'Preis', 0, 1, 0),
 (1004009, 1004, N'von', 0, N'Verleiher', 0, 0, 0),
 (1005001, 1005, N'LieferantJD', 4, N'Lieferant', 0, 0, 0), (1005002, 1005, N'KundenID', 4, N'Kunde', 0, 0, 0),
 (1005003, 1005, N'AnsprechAnrede', 0, N'Anrede', 0, 0, 0), (1005004, 1005, N'AnsprechPartner', 0, N'Ansprechpartner', 0, 1, 0),
 (1005005, 1005, N'AnsprechAbteilung', 0, N'Abteilung', 0, 0, 0), (1005006, 1005, N'AnsprechTel', 0, N'Durchwahl', 0, 0, 0),
 (1005007, 1005, N'AnsprechTel2', 0, N'Telefon', 0, 0, 0), (1005008, 1005, N'AnsprechFax', 0, N'Fax', 0, 0, 0),
 (1005009, 1005, N'AnsprechMail', 0, N'Mail', 0, 0, 0),
 (1002001, 1002, N'PersID', 4, N'PersID', 0, 0, 0), (1002002, 1002, N'ClientID', 4, N'ClientID', 0, 0, 1),
 (1002003, 1002, N'Löschen', 1, N'Löschen', 0, 0, 1), (1002004, 1002, N'User', 0, N'User', 0, 0, 0),
 (1002005, 1002, N'Timestamp', 8, N'Timestamp', 0, 0, 0), (1002006, 1002, N'Vorname', 0, N'Vorname', 0, 0, 0),
 (1002007, 1002, N'Name', 0, N'Name', 0, 1, 0), (-87930420, 1002, N'PersNr', 0, N'Pers.-Nr.', 0, 1, 0),
 (1002008, 1002, N'Mail', 0, N'Mail', 0, 0, 0),
 (1002009, 1002, N'Mobiltelefongeschäftlich', 0, N'Mobiltelefon geschäftlich', 0, 0, 0),
 (1002010, 1002, N'Straße', 0, N'Straße', 0, 0, 0), (1002011, 1002, N'PLZ', 0, N'PLZ', 0, 0, 0),
 (1002012, 1002, N'Wohnort', 0, N'Wohnort', 0, 0, 0),
 (1002013, 1002, N'Telefonprivat', 0, N'Telefon privat', 0, 0, 0),
 (1002014, 1002, N'Mobiltelefonprivat', 0, N'Mobiltelefon privat', 0, 0, 0),
 (1002015, 1002, N'EMail_geschaeftlich', 0, N'Mail geschäftlich', 0, 0, 0),
 (1002016, 1002, N'Familienstand', 0, N'Familienstand', 0, 0, 0), (1002017, 1002, N'Kinder', 4, N'Kinder', 0, 0, 0),
 (1002018, 1002, N'IsReisekostenfähig', 1, N'Reisekostenfähig', 0, 0, 0),
 (1003001, 1003, N'Personengruppe', 0, N'Personengruppe', 0, 0, 0),
 (1003002, 1003, N'BetriebsID', 4, N'Betriebszweig', 0, 0, 0),
 (1003003, 1003, N'Tätigkeit', 0, N'Tätigkeit', 0, 0, 0), (1003004, 1003, N'NTUser', 0, N'Benutzer', 0, 0, 0),
 (-1234354979, 1003, N'Euro', 4, N'Preis intern', 0, 1, 0),
 (-601734950, 1003, N'PersExtern', 4, N'Preis extern', 0, 1, 0),
 (1003005, 1003, N'Urlaubsanspruch', 4, N'Urlaubsanspruch', 0, 0, 0),
 (1003006, 1003, N'SchwerbehindertenUrlaub', 4, N'Schwerbehindertenurlaub', 0, 0, 0),
 (1003007, 1003, N'Kommentar', 0, N'Kommentar', 0, 0, 0),
 (1003008, 1003, N'VerwKostenstID', 4, N'Kostenstelle (Verwaltung)', 0, 0, 0),
 (1003009, 1003, N'Kostenstelle', 0, N'Kostenstelle', 0, 0, 0), (1003010, 1003, N'KolID', 4, N'Kolonne', 0, 0, 0),
 (1003011, 1003, N'VerwFachberID', 4, N'Fachbereich', 0, 0, 0),
 (1003012, 1003, N'Kennzeichen', 0, N'Fahrzeug', 0, 0, 0), (1003013, 1003, N'Geburtstag', 8, N'Geburtstag', 0, 0, 0),
 (1003014, 1003, N'SaisonVon', 8, N'Saison von', 0, 0, 0), (1003015, 1003, N'SaisonBis', 8, N'Saison bis', 0, 0, 0),
 (1003016, 1003, N'beschäftigt seit', 8, N'beschäftigt seit', 0, 0, 0),
 (1003017, 1003, N'Dienstzeitseit', 8, N'Dienstzeit seit', 0, 0, 0),
 (1003018, 1003, N'BeginnATZ', 8, N'Beginn ATZ', 0, 0, 0),
 (1003019, 1003, N'Freisetzung', 8, N'Freisetzung', 0, 0, 0),
 (1003020, 1003, N'ModellID', 4, N'Arbeitszeitmodell', 0, 0, 0), (1003021, 1003, N'RAZMin', 4, N'RAZ min', 0, 0, 0),
 (1003022, 1003, N'RAZMax', 4, N'RAZ max', 0, 0, 0), (1003023, 1003, N'Lohngruppe', 0, N'Lohngruppe', 0, 0, 0),
 (1003024, 1003, N'LohngruppeZuschlagsrelevant', 0, N'Lohngruppe zuschlagsrelevant', 0, 0, 0),
 (1003025, 1003, N'WochenAZ', 4, N'Wochenarbeitszeit', 0, 0, 0),
 (1003026, 1003, N'Lohnverarbeitung', 4, N'Lohnverarbeitung', 0, 0, 0),
 (1003027, 1003, N'IsTagegeld', 1, N'Tagegeld', 0, 0, 0), (1003028, 1003, N'SchnittID', 4, N'SchnittID', 0, 0, 0),
 (1003029, 1003, N'TBID', 4, N'TBID', 0, 0, 0), (1003030, 1003, N'RessourceGruppe', 0, N'Ressourcengruppe', 0, 0, 0),
 (1003031, 1003, N'RessourceNr', 4, N'Telematik-Nr.', 0, 0, 0), (1003032, 1003, N'RepPin', 0, N'RepPin', 0, 0, 0),
 (1932831262, 1003, N'Transponder', 0, N'Transponder', 0, 0, 0),
 (1003033, 1003, N'PZELogik', 4, N'PZE-Logik', 0, 0, 0),
 (1003034, 1003, N'KommtRundung', 4, N'Rundung Kommen', 0, 0, 0),
 (1003035, 1003, N'GehtRundung', 4, N'Rundung Gehen', 0, 0, 0),
 (1003036, 1003, N'KommtPuffer', 4, N'Puffer Kommen', 0, 0, 0),
 (1003037, 1003, N'GehtPuffer', 4, N'Puffer Gehen', 0, 0, 0),
 (1003038, 1003, N'PZEVerarbeitung', 4, N'PZE-Verarbeitung', 0, 0, 0),
 (1003039, 1003, N'Pausenregel', 4, N'Pausenregel', 0, 0, 0),
 (1006001, 1006, N'User', 0, N'User', 0, 0, 0), (1006002, 1006, N'Timestamp', 8, N'Timestamp', 0, 0, 0),
 (1312142677, 1006, N'Kennzeichen', 0, N'Kennzeichen', 0, 1, 0),
 (1006003, 1006, N'Fahrzeugbeschreibung', 0, N'Beschreibung', 0, 0, 0),
 (1006004, 1006, N'Hersteller', 0, N'Hersteller', 0, 0, 0),
 (1006005, 1006, N'GeräteGrID', 4, N'Gerätegruppe', 0, 0, 0),
 (1006006, 1006, N'Zulassung', 8, N'Zulassung', 0, 0, 0),
 (1006007, 1006, N'Fahrgestellnummer', 0, N'Fahrgestellnummer', 0, 0, 0),
 (1006008, 1006, N'KENummer', 0, N'KE-Nummer', 0, 0, 0), (1006009, 1006, N'JAP', 0, N'Einheit', 0, 0, 0),
 (1006010, 1006, N'Sonstiges', 0, N'Sonstiges', 0, 0, 0), (1006011, 1006, N'Kommentar', 0, N'Kommentar', 0, 0, 0),
 (1006012, 1006, N'FuGID', 4, N'FuGID', 0, 0, 0), (1006013, 1006, N'Löschen', 1, N'Löschen', 0, 0, 1),
 (1006014, 1006, N'BetriebsID', 4, N'Betriebszweig', 0, 0, 0), (1006015, 1006, N'für', 0, N'für', 0, 0, 0),
 (1006016, 1006, N'VerwKostenstID', 4, N'Kostenstelle (Verwaltung)', 0, 0, 0),
 (1006017, 1006, N'SchnittID', 4, N'SchnittID', 0, 0, 0), (1006018, 1006, N'TankID', 4, N'TankID', 0, 0, 0),
 (1006019, 1006, N'TBID', 4, N'Scan-Nr', 0, 0, 0),
 (1006020, 1006, N'RessourceGruppe', 0, N'Ressourcengruppe', 0, 0, 0),
 (1006021, 1006, N'RessourceNr', 4, N'Telematik-Nr.', 0, 0, 0), (1006022, 1006, N'Breite', 4, N'Breite', 0, 0, 0),
 (1006023, 1006, N'heimTanker', 1, N'Heimtanker', 0, 0, 0),
 (1006024, 1006, N'FuerReporter', 1, N'für Reporter', 0, 0, 0),
 (1006025, 1006, N'Anschaffungsdatum', 8, N'Anschaffungsdatum', 0, 0, 0),
 (1006026, 1006, N'Anschaffungspreis', 4, N'Anschaffungspreis', 0, 0, 0),
 (1006027, 1006, N'NutzungsdauerJahre', 4, N'Nutzungsdauer (Jahre)', 0, 0, 0),
 (1006028, 1006, N'BetriebsstdJahr', 4, N'Betriebsstunden je Jahr', 0, 0, 0),
 (1006029, 1006, N'BetriebsstoffeStd', 4, N'Betriebsstoffe je Stunde', 0, 0, 0),
 (1006030, 1006, N'ReparaturJahr', 4, N'Reparaturen je Jahr', 0, 0, 0),
 (-598490967, 1006, N'Preis', 4, N'Preis intern', 0, 1, 0),
 (1006031, 1006, N'txtProzente', 4, N'Aufschlag %', 0, 1, 0),
 (-1760513098, 1006, N'Extern', 4, N'Preis extern', 0, 1, 0)
GO
IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuColumnID = 1001001)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar, Pflichtfeld, allowbulkupdate) VALUES
 (1001001, 1001, N'LieferantJD', 4, N'LieferantJD', 0, 0, 0), (1001002, 1001, N'ClientID', 4, N'ClientID', 0, 0, 1),
 (1001003, 1001, N'isdeleted', 1, N'isdeleted', 0, 0, 1), (1001004, 1001, N'User', 0, N'User', 0, 0, 0),
 (1001005, 1001, N'Timestamp', 8, N'Timestamp', 0, 0, 0), (1001006, 1001, N'Anrede', 0, N'Anrede', 0, 0, 0),
 (1001007, 1001, N'NameVorname', 0, N'Name', 0, 1, 0), (1001008, 1001, N'Straße', 0, N'Straße', 0, 0, 0),
 (1001009, 1001, N'PLZ', 0, N'PLZ', 0, 0, 0), (1001010, 1001, N'Ort', 0, N'Ort', 0, 0, 0),
 (1001011, 1001, N'Mail', 0, N'Mail', 0, 0, 0), (1001012, 1001, N'Kreditor', 0, N'Kreditor', 0, 0, 0),
 (1001013, 1001, N'KDNummer', 0, N'Kundennummer', 0, 0, 0), (1001014, 1001, N'Tel', 0, N'Telefon', 0, 0, 0),
 (1001015, 1001, N'TelKurzwahl', 0, N'Kurzwahl', 0, 0, 0), (1001016, 1001, N'Tel2', 0, N'Mobil', 0, 0, 0),
 (1001017, 1001, N'Fax', 0, N'Fax', 0, 0, 0), (1001018, 1001, N'LieferantUnterscheidID', 4, N'LieferantUnterscheidID', 0, 0, 0),
 (1001019, 1001, N'BankName', 0, N'Bank', 0, 0, 0), (1001020, 1001, N'BankKonto', 0, N'Kontonummer', 0, 0, 0),
 (1001021, 1001, N'IBAN', 0, N'IBAN', 0, 0, 0), (1001022, 1001, N'BIC', 0, N'BIC', 0, 0, 0),
 (1001023, 1001, N'Sonstiges', 0, N'Sonstiges', 0, 0, 0)
GO

-- =========================================================================================================
-- Data fields (tblSQLBuTable 1100-1199) of Leistungsbereiche (20), Material (21), Lohnzuschläge (23), Sachbearbeiter (72),
-- Orte (22), Kreditorenrechnungen (104), Spezialitäten (102), Notizen (87), Eigene POIs (MainPage_Admin_POI) and of
-- SubPage_Leistungsbereiche_Neu, SubPage_Material_Neu, SubPage_MaterialZugänge (their fields take the ids of the page's
-- same column): each field of the page's XAML names its row by UC_ColumnID; ColumnName is the column of the page's grid
-- source and save; ColumnType as Mod_Save reads it (1 yes/no, 4 number, 8 date, 0 text). The Orte fields Klasse,
-- Zwischen and NK-Abschnitt keep the ids the page's save code checks for its name test. First the columns the pages'
-- fields name in tables of 003 (the columns of this file's tables stand in their definitions above).

ALTER TABLE dbo.[tbl NK Abschnitte] ADD BetriebsID int NULL, ScanID int NULL, Knoten nvarchar(255) NULL, MeterOD float NULL, FreieStrecke float NULL, Budget float NULL
GO

ALTER TABLE dbo.[tblObjectNotes] ADD Notiz nvarchar(max) NULL
GO

IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuTable WHERE BuTableID BETWEEN 1100 AND 1199)
INSERT INTO dbo.tblSQLBuTable (BuTableID, Tablename) VALUES
    (1100, N'tbl Leistungsbereiche'),
    (1101, N'tblMaterial'),
    (1102, N'tblLohnzuschläge'),
    (1103, N'tblSachbearbeiter'),
    (1104, N'tbl NK Abschnitte'),
    (1105, N'tblRechnungen'),
    (1106, N'tblFahrzeugeErsatzteile'),
    (1107, N'tblObjectNotes'),
    (1108, N'tblTelePOI')
GO

IF NOT EXISTS (SELECT 1 FROM dbo.tblSQLBuColumn WHERE BuTableID BETWEEN 1100 AND 1199)
INSERT INTO dbo.tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType, LabelCaption, Editierbar, Pflichtfeld) VALUES
    (1100001, 1100, N'User', 0, N'Benutzer', 0, 0),
    (1100002, 1100, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1100003, 1100, N'IsDeleted', 1, N'Deaktiviert', 0, 0),
    (1100004, 1100, N'ClientID', 4, N'Mandant', 0, 0),
    (1100005, 1100, N'ProbNr', 4, N'Nr.', 0, 0),
    (1100006, 1100, N'GrobNr', 4, N'Leistungsgruppe', 0, 0),
    (1100007, 1100, N'Tätigkeit', 0, N'Tätigkeit', 0, 0),
    (1100008, 1100, N'ProdID', 4, N'Produkt', 0, 0),
    (1100009, 1100, N'LE', 0, N'Einheit', 0, 0),
    (1100010, 1100, N'InTBBuch', 1, N'Im Tagesbericht buchbar', 0, 0),
    (1100011, 1100, N'Abschnitt', 0, N'Standard-Ort', 0, 0),
    (1100012, 1100, N'Besonderheiten', 4, N'Besonderheit', 0, 0),
    (1100013, 1100, N'AllgemeinPos', 1, N'Allgemeine Position', 0, 0),
    (1100014, 1100, N'Leistungsbereich', 0, N'Leistungsbereich', 0, 1),
    (1100015, 1100, N'Nr', 0, N'Nummer', 0, 0),
    (1100016, 1100, N'Budget', 4, N'Budget', 0, 0),
    (1100017, 1100, N'VordefKosten', 4, N'Vordefinierte Kosten', 0, 0),
    (1100018, 1100, N'VerwHauhsID', 4, N'Kostenträger', 0, 0),
    (1100019, 1100, N'FehlzLohnschlüssel', 0, N'Fehlzeiten-Lohnschlüssel', 0, 0),
    (1100020, 1100, N'LohnzuschlID', 4, N'Lohnzuschlag', 0, 0),
    (1100021, 1100, N'RaeumStreu', 4, N'Einsatzart', 0, 0),
    (1101001, 1101, N'User', 0, N'Benutzer', 0, 0),
    (1101002, 1101, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1101003, 1101, N'Material', 0, N'Material', 0, 1),
    (1101004, 1101, N'Artikelnummer', 0, N'Artikelnummer', 0, 0),
    (1101005, 1101, N'MatGruppID', 4, N'Materialgruppe', 0, 0),
    (1101006, 1101, N'KraftstoffID', 4, N'Kraftstoff', 0, 0),
    (1101007, 1101, N'Einheit', 0, N'Einheit', 0, 0),
    (-1322834854, 1101, N'Euro', 4, N'Preis netto', 0, 0),
    (1101009, 1101, N'MWStSatz', 4, N'MwSt.-Satz', 0, 0),
    (1101010, 1101, N'BruttoEuro', 4, N'Preis brutto', 0, 0),
    (1101011, 1101, N'Abschreib', 1, N'Abschreibung', 0, 0),
    (1101012, 1101, N'PreisMethode', 0, N'Preismethode', 0, 0),
    (1101013, 1101, N'Materialverfügbarkeit', 0, N'Materialverfügbarkeit', 0, 0),
    (1101014, 1101, N'FürReporter', 1, N'Für Reporter', 0, 0),
    (1101015, 1101, N'Delete', 1, N'Gelöscht', 0, 0),
    (1101016, 1101, N'NotMWBerechnen', 1, N'Keine MwSt. berechnen', 0, 0),
    (1101017, 1101, N'TBID', 4, N'ID', 0, 0),
    (1101018, 1101, N'ClientID', 4, N'Mandant', 0, 0),
    (1102001, 1102, N'User', 0, N'Benutzer', 0, 0),
    (1102002, 1102, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1102003, 1102, N'Lohnzuschlag', 0, N'Lohnzuschlag', 0, 1),
    (1102004, 1102, N'ZuschlagsArtID', 4, N'Zuschlagsart', 0, 0),
    (1102005, 1102, N'Schlüssel', 0, N'Schlüssel', 0, 0),
    (1574312433, 1102, N'LohnBesonderheiten', 4, N'Besonderheit', 0, 0),
    (810759559, 1102, N'Verarbeitung', 4, N'Verarbeitung', 0, 0),
    (1102008, 1102, N'Euro', 4, N'Euro', 0, 0),
    (1102009, 1102, N'StandardÜabfeiern', 1, N'Standard Überstunden abfeiern', 0, 0),
    (1102010, 1102, N'BesRB', 4, N'Rufbereitschaft', 0, 0),
    (1102011, 1102, N'ProzenteZeitausgleich', 4, N'Prozente Zeitausgleich', 0, 0),
    (1102012, 1102, N'Lohngruppe', 0, N'Lohngruppe', 0, 0),
    (1102013, 1102, N'AutoBuchAbUeStd', 0, N'Automatisch buchen ab Überstunden', 0, 0),
    (1102014, 1102, N'StandardEZ', 0, N'Standard-Erschwerniszuschlag', 0, 0),
    (1102015, 1102, N'ZuschlagsNr', 0, N'Zuschlagsnummer', 0, 0),
    (1064809148, 1102, N'Personengruppe', 0, N'Personengruppe', 0, 0),
    (1102017, 1102, N'LohnzuschlagID', 4, N'ID', 0, 0),
    (1103001, 1103, N'Username', 0, N'Benutzer', 0, 0),
    (1103002, 1103, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1103003, 1103, N'ClientID', 4, N'Mandant', 0, 0),
    (1103004, 1103, N'isdeleted', 1, N'Deaktiviert', 0, 0),
    (1103005, 1103, N'Anrede', 0, N'Anrede', 0, 0),
    (1103006, 1103, N'Name', 0, N'Name', 0, 1),
    (1103007, 1103, N'Mail', 0, N'E-Mail', 0, 0),
    (1103008, 1103, N'UserID', 4, N'Benutzerkonto', 0, 0),
    (1103009, 1103, N'ZimmerNr', 0, N'Zimmer-Nr.', 0, 0),
    (1103010, 1103, N'Aktenzeichen', 0, N'Aktenzeichen', 0, 0),
    (1103011, 1103, N'Telefon', 0, N'Telefon', 0, 0),
    (1103012, 1103, N'Durchwahl', 0, N'Durchwahl', 0, 0),
    (1103013, 1103, N'Fax', 0, N'Fax', 0, 0),
    (1103014, 1103, N'BearbeiterID', 4, N'ID', 0, 0),
    (1104001, 1104, N'User', 0, N'Benutzer', 0, 0),
    (1104002, 1104, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1104003, 1104, N'ClientID', 4, N'Mandant', 0, 0),
    (1104004, 1104, N'IsDeleted', 1, N'Deaktiviert', 0, 0),
    (1104005, 1104, N'NKAbschnittID', 4, N'ID', 0, 0),
    (1104006, 1104, N'Klasse', 0, N'Klasse', 0, 0),
    (1104007, 1104, N'Zwischen', 0, N'Zwischen', 0, 0),
    (1104008, 1104, N'NK-Abschnitt', 0, N'NK-Abschnitt', 0, 1),
    (1104009, 1104, N'Sonstiges', 0, N'Sonstiges', 0, 0),
    (1104010, 1104, N'BetriebsID', 4, N'Betriebszweig', 0, 0),
    (1104011, 1104, N'ScanID', 4, N'Scan-ID', 0, 0),
    (1104012, 1104, N'Abschnitt', 0, N'Abschnitt', 0, 0),
    (1104013, 1104, N'Straße', 0, N'Straße', 0, 0),
    (1104014, 1104, N'Menge', 4, N'Menge', 0, 0),
    (1104015, 1104, N'KntAbschnittvon', 0, N'Knoten von', 0, 0),
    (1104016, 1104, N'kmvon', 4, N'km von', 0, 0),
    (1104017, 1104, N'Einheit', 0, N'Einheit', 0, 0),
    (1104018, 1104, N'Knoten', 0, N'Knoten', 0, 0),
    (1104019, 1104, N'KntAbschnittbis', 0, N'Knoten bis', 0, 0),
    (1104020, 1104, N'kmbis', 4, N'km bis', 0, 0),
    (1104021, 1104, N'MeterOD', 4, N'Meter OD', 0, 0),
    (1104022, 1104, N'FreieStrecke', 4, N'Freie Strecke', 0, 0),
    (1104023, 1104, N'VerwKostStellID', 4, N'Kostenstelle', 0, 0),
    (1104024, 1104, N'Kunde', 0, N'Kunde', 0, 0),
    (1104025, 1104, N'Budget', 4, N'Budget', 0, 0),
    (1105001, 1105, N'Datum', 8, N'Rechnungsdatum', 0, 1),
    (1105002, 1105, N'ExImDatum', 8, N'Export-/Importdatum', 0, 0),
    (1105003, 1105, N'HÜL', 0, N'HÜL', 0, 0),
    (1105004, 1105, N'HÜLFremd', 0, N'HÜL fremd', 0, 0),
    (1105005, 1105, N'Art', 0, N'Art', 0, 0),
    (1105006, 1105, N'Bemerk', 0, N'Bemerkung', 0, 0),
    (1105007, 1105, N'LieferantJD', 4, N'Lieferant', 0, 0),
    (1105008, 1105, N'Artikel', 0, N'Artikel', 0, 0),
    (1105009, 1105, N'Kennzeichen', 0, N'Kennzeichen', 0, 0),
    (1105010, 1105, N'Preis', 4, N'Netto', 0, 0),
    (1105011, 1105, N'MWST', 4, N'MwSt. %', 0, 0),
    (1105012, 1105, N'Faelligkeit', 8, N'Fälligkeit', 0, 0),
    (1105013, 1105, N'SkontoProz', 4, N'Skonto %', 0, 0),
    (1105014, 1105, N'AuftragsErinnID', 4, N'Auftrag', 0, 0),
    (1105015, 1105, N'SkontierfaehigerBertrag', 4, N'Skontierfähiger Betrag', 0, 0),
    (1105016, 1105, N'FremdID', 0, N'Rechnungsnr.', 0, 0),
    (1105017, 1105, N'ProbNr', 4, N'Leistungsbereich', 0, 0),
    (1105018, 1105, N'LiefereingangsID', 4, N'Liefereingang', 0, 0),
    (1105019, 1105, N'ExImport', 4, N'Export/Import', 0, 0),
    (1105020, 1105, N'Maßnahme', 0, N'Maßnahme', 0, 0),
    (1105021, 1105, N'BestellID', 4, N'Bestellung', 0, 0),
    (1105022, 1105, N'SachkontoID', 4, N'Sachkonto', 0, 0),
    (1105023, 1105, N'isChecked', 1, N'Geprüft', 0, 0),
    (1105024, 1105, N'gebucht', 1, N'Gebucht', 0, 0),
    (1105025, 1105, N'ClientID', 4, N'Mandant', 0, 0),
    (1105026, 1105, N'Year', 4, N'Jahr', 0, 0),
    (1105027, 1105, N'RechnID', 4, N'ID', 0, 0),
    (1105028, 1105, N'Timestamp', 8, N'Zeitstempel', 0, 0),
    (1105029, 1105, N'User', 0, N'Benutzer', 0, 0),
    (1105030, 1105, N'KostenstDetID', 4, N'Kostenstelle Detail', 0, 0),
    (1105031, 1105, N'VerwHauhsID', 4, N'Haushaltsstelle', 0, 0),
    (1105032, 1105, N'VerwKostenstID', 4, N'Kostenstelle', 0, 0),
    (1105033, 1105, N'Kostenträger', 0, N'Kostenträger', 0, 0),
    (1106001, 1106, N'Datum', 8, N'Datum', 0, 0),
    (1106002, 1106, N'FzErsatzDetID', 4, N'ID', 0, 0),
    (1106003, 1106, N'FzErsatzDetail', 4, N'Spezialität-Nr.', 0, 0),
    (1106004, 1106, N'FzErsatzDetail', 4, N'Spezialität', 0, 1),
    (1106005, 1106, N'Kennzeichen', 0, N'Person', 0, 0),
    (1106006, 1106, N'Besonderheiten', 0, N'Besonderheit', 0, 0),
    (1107001, 1107, N'KategorieID', 4, N'Kategorie', 0, 0),
    (1107002, 1107, N'Notiz', 0, N'Notiz', 0, 1),
    (1108001, 1108, N'POIName', 0, N'Name', 0, 1),
    (1108002, 1108, N'POITypID', 4, N'Typ', 0, 0),
    (1108003, 1108, N'StrassenKlasse', 0, N'Straßenklasse', 0, 0),
    (1108004, 1108, N'Abschnitt', 0, N'Abschnitt', 0, 0),
    (1108005, 1108, N'MaxKM', 4, N'Höchstgeschwindigkeit', 0, 0),
    (1108006, 1108, N'PufferMeter', 4, N'Puffer (m)', 0, 0),
    (1108007, 1108, N'GueltigAb', 8, N'Gültig ab', 0, 0)
GO
