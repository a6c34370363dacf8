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

-- needed by 005 EvtaTix (order costs, payroll breaks) and 012 ZalneLix (mobile day reports): a day report's order,
-- section, area, read-in run and user; a staff row's end, pause and travel km; a surcharge row's own ID and the
-- staff booking it came from while the day report was in the making.
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachkalkulation' AND COLUMN_NAME = N'AuftrErinnID')
ALTER TABLE dbo.[tbl Nachkalkulation] ADD AuftrErinnID int NULL, NKAbschnittID int NULL, LBID int NULL, KalkID int NULL,
    EinleseVorgang nvarchar(255) NULL, [User] nvarchar(255) NULL, VerwHauhsID int NULL, [erstellt von] nvarchar(20) NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Nachk Personal' AND COLUMN_NAME = N'bis')
ALTER TABLE dbo.[tbl Nachk Personal] ADD bis datetime NULL, Pause float NULL, KM float NULL, WegegeldID int NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblNachkLohnzuschläge' AND COLUMN_NAME = N'IDZuschlag')
ALTER TABLE dbo.[tblNachkLohnzuschläge] ADD IDZuschlag int NULL, KalkPersID int NULL
GO

-- Day reports in the making (tblKalkulation, KalkArtID 99 while being written) with their staff, surcharge,
-- vehicle/device and material bookings; TB_Save turns one into a day report ([tbl Nachkalkulation] with its
-- [tbl Nachk Personal], surcharge and [tbl Nachk Geräte] rows), TB_Delete removes it again. The TB_Insert_*
-- procedures answer one row (new ID, message); ID 0 with the reason when nothing was booked.
IF OBJECT_ID(N'dbo.tblKalkulation') IS NULL
CREATE TABLE dbo.tblKalkulation (
    KalkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [TimeStamp] datetime NULL,
    BestPflID int NULL,
    LBID int NULL,
    Bemerk nvarchar(max) NULL,
    KalkArtID int NULL,
    VerwKostID int NULL,
    KalkStatus int NULL,
    AuftrErinnID int NULL,
    VerantwID int NULL,
    VerwSachkID int NULL,
    Datum datetime NULL,
    VerwKTRID int NULL,
    NKAbschnittID int NULL,
    ClientID int NOT NULL,
    Leistung float NULL,
    UserID int NULL,
    [Year] int NULL,
    QuelleDBObjectID int NULL,
    EinleseVorgang nvarchar(255) NULL,
    InternBemerk nvarchar(255) NULL,
    TBStatus int NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalkPersonal') IS NULL
CREATE TABLE dbo.tblKalkPersonal (
    KalkPersID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    PersID int NULL,
    von datetime NULL,
    bis datetime NULL,
    Pause float NULL,
    Std float NULL,
    WegegeldID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalkFuG') IS NULL
CREATE TABLE dbo.tblKalkFuG (
    KalkFuGID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    FuGID int NULL,
    FremdID int NULL,
    Std float NULL,
    RepBeschreibung nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalkMaterial') IS NULL
CREATE TABLE dbo.tblKalkMaterial (
    KalkMatID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KalkID int NOT NULL,
    LagerMatID int NOT NULL,
    Menge float NULL
)
GO

-- A person's time on a day report in the making (@dtVon/@dtBis as yyyyMMdd HH:mm:ss, @Pause in hours):
-- hours = returnDeciStd(von, bis) less the pause. @PersID is tblPersonaldetails.PersID.
IF OBJECT_ID(N'dbo.TB_Insert_Pers') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Pers
GO
CREATE PROCEDURE dbo.TB_Insert_Pers @KalkID int, @PersID int, @dtVon datetime, @dtBis datetime, @Pause float = 0, @WegegeldID int = 0
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblPersonaldetails d INNER JOIN dbo.tblKalkulation k ON k.ClientID = d.ClientID
                   WHERE d.PersID = @PersID AND k.KalkID = @KalkID)
    BEGIN
        SELECT 0 AS KalkPersID, N'Person ' + ISNULL(CAST(@PersID AS nvarchar(20)), N'-') + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkPersonal (KalkID, PersID, von, bis, Pause, Std, WegegeldID)
    VALUES (@KalkID, @PersID, @dtVon, @dtBis, @Pause, ROUND(dbo.returnDeciStd(@dtVon, @dtBis) - ISNULL(@Pause, 0), 2), NULLIF(@WegegeldID, 0));
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkPersID, N'' AS Meldung;
END
GO

-- A wage surcharge (@LZ: tblLohnzuschläge.LohnzuschlagID) of @Std hours on a staff booking in the making.
IF OBJECT_ID(N'dbo.TB_Insert_Zuschl') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Zuschl
GO
CREATE PROCEDURE dbo.TB_Insert_Zuschl @LZ int, @Std float, @KalkPersID int
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblKalkPersonal WHERE KalkPersID = @KalkPersID)
    BEGIN
        SELECT 0 AS IDZuschlag, N'Personalbuchung ' + ISNULL(CAST(@KalkPersID AS nvarchar(20)), N'-') + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    DECLARE @ID int = (SELECT ISNULL(MAX(IDZuschlag), 0) + 1 FROM dbo.[tblNachkLohnzuschläge]);
    INSERT INTO dbo.[tblNachkLohnzuschläge] (ID, Lohnzuschlag, InklUmgZuschläge, IDZuschlag, KalkPersID)
    VALUES (0, @LZ, @Std, @ID, @KalkPersID);
    SELECT @ID AS IDZuschlag, N'' AS Meldung;
END
GO

-- A vehicle/device (@FUGID) or an external device (@FremdID) with its hours on a day report in the making.
IF OBJECT_ID(N'dbo.TB_Insert_FuG') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_FuG
GO
CREATE PROCEDURE dbo.TB_Insert_FuG @FUGID int = 0, @FremdID int = 0, @Std float, @KalkID int, @RepBeschreibung nvarchar(255) = N''
AS
BEGIN
    SET NOCOUNT ON;
    IF ISNULL(@FUGID, 0) <> 0 AND NOT EXISTS (SELECT 1 FROM dbo.[tblFahrzeugeundGeräte] WHERE FuGID = @FUGID)
    BEGIN
        SELECT 0 AS KalkFuGID, N'Fahrzeug ' + CAST(@FUGID AS nvarchar(20)) + N' nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkFuG (KalkID, FuGID, FremdID, Std, RepBeschreibung)
    VALUES (@KalkID, NULLIF(@FUGID, 0), NULLIF(@FremdID, 0), @Std, @RepBeschreibung);
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkFuGID, N'' AS Meldung;
END
GO

-- A material of a store (@LagerMatID, see vw_StammdatenMaterialmitLager) and its amount on a day report in the making.
IF OBJECT_ID(N'dbo.TB_Insert_Mat') IS NOT NULL DROP PROCEDURE dbo.TB_Insert_Mat
GO
CREATE PROCEDURE dbo.TB_Insert_Mat @LagerMatID int, @KalkID int, @amount float
AS
BEGIN
    SET NOCOUNT ON;
    IF ISNULL(@LagerMatID, 0) = 0
    BEGIN
        SELECT 0 AS KalkMatID, N'Material nicht gefunden' AS Meldung;
        RETURN;
    END
    INSERT INTO dbo.tblKalkMaterial (KalkID, LagerMatID, Menge) VALUES (@KalkID, @LagerMatID, @amount);
    SELECT CAST(SCOPE_IDENTITY() AS int) AS KalkMatID, N'' AS Meldung;
END
GO

-- Writes the day report of one tblKalkulation row (header, staff rows with their surcharges, vehicles) and marks
-- the row as written (KalkArtID 1); gives back the sheet number.
IF OBJECT_ID(N'dbo.TB_Save') IS NOT NULL DROP PROCEDURE dbo.TB_Save
GO
CREATE PROCEDURE dbo.TB_Save @KalkID int
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO dbo.[tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, [TimeStamp], Benutzer, Bemerkung, AuftrErinnID,
        NKAbschnittID, LBID, KalkID, EinleseVorgang)
    SELECT k.ClientID, ISNULL(k.[Year], YEAR(k.Datum)), l.ProbNr, k.Datum, GETDATE(), u.NTUser, LEFT(k.Bemerk, 255), NULLIF(k.AuftrErinnID, 0),
        k.NKAbschnittID, k.LBID, k.KalkID, k.EinleseVorgang
    FROM dbo.tblKalkulation k
        LEFT JOIN dbo.[tbl Leistungsbereiche] l ON l.LBID = k.LBID
        LEFT JOIN dbo.tblUser u ON u.UserID = k.UserID
    WHERE k.KalkID = @KalkID;
    DECLARE @BlattNr int = SCOPE_IDENTITY();
    INSERT INTO dbo.[tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis, Pause, WegegeldID)
    SELECT @BlattNr, d.[Pers Nr], p.Std, p.von, p.bis, p.Pause, p.WegegeldID
    FROM dbo.tblKalkPersonal p
        INNER JOIN dbo.tblKalkulation k ON k.KalkID = p.KalkID
        INNER JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID AND d.ClientID = k.ClientID AND d.[Year] = ISNULL(k.[Year], YEAR(k.Datum))
    WHERE p.KalkID = @KalkID;
    UPDATE dbo.[tblNachkLohnzuschläge] SET ID = (SELECT MAX(np.ID) FROM dbo.[tbl Nachk Personal] np
            INNER JOIN dbo.tblKalkPersonal p ON p.von = np.von AND p.bis = np.bis
            INNER JOIN dbo.tblPersonaldetails d ON d.PersID = p.PersID AND d.[Pers Nr] = np.Name
        WHERE np.[Blatt Nr] = @BlattNr AND p.KalkPersID = [tblNachkLohnzuschläge].KalkPersID)
    WHERE KalkPersID IN (SELECT KalkPersID FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID);
    INSERT INTO dbo.[tbl Nachk Geräte] ([Blatt Nr], Kennzeichen, Stunden)
    SELECT @BlattNr, g.Kennzeichen, f.Std
    FROM dbo.tblKalkFuG f INNER JOIN dbo.[tblFahrzeugeundGeräte] g ON g.FuGID = f.FuGID
    WHERE f.KalkID = @KalkID;
    UPDATE dbo.tblKalkulation SET KalkArtID = 1 WHERE KalkID = @KalkID;
    SELECT @BlattNr AS [Blatt Nr];
END
GO

-- Removes a day report in the making with its bookings, and a day report written from it.
IF OBJECT_ID(N'dbo.TB_Delete') IS NOT NULL DROP PROCEDURE dbo.TB_Delete
GO
CREATE PROCEDURE dbo.TB_Delete @KalkID int
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.[tblNachkLohnzuschläge] WHERE KalkPersID IN (SELECT KalkPersID FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID);
    DELETE FROM dbo.[tbl Nachk Geräte] WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM dbo.[tbl Nachkalkulation] WHERE KalkID = @KalkID);
    DELETE FROM dbo.[tbl Nachk Personal] WHERE [Blatt Nr] IN (SELECT [Blatt Nr] FROM dbo.[tbl Nachkalkulation] WHERE KalkID = @KalkID);
    DELETE FROM dbo.[tbl Nachkalkulation] WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkMaterial WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkFuG WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkPersonal WHERE KalkID = @KalkID;
    DELETE FROM dbo.tblKalkulation WHERE KalkID = @KalkID;
END
GO

-- The stock of a material per store (LagerID).
IF OBJECT_ID(N'dbo.tblLagerMaterial') IS NULL
CREATE TABLE dbo.tblLagerMaterial (
    LagerMatID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    LagerID int NOT NULL,
    Material nvarchar(255) NOT NULL,
    Bestand float NOT NULL DEFAULT (0),
    LagerMatPuffer float NULL
)
GO

-- needed by 012 ZalneLix (Tisoware import): the time-clock bookings (transponder, time, K kommen / G gehen, IP).
IF OBJECT_ID(N'dbo.tblPZE_Zeiten') IS NULL
CREATE TABLE dbo.tblPZE_Zeiten (
    PZEID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Transponder nvarchar(50) NULL,
    Date_Time datetime NULL,
    Kennung nvarchar(1) NULL,
    IP nvarchar(100) NULL
)
GO
