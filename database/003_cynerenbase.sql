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

-- needed by 006 GalriTix (start: client name; layers, POI info, replay, tracking, POI editing, media)

IF OBJECT_ID(N'dbo.tblKunden') IS NULL
CREATE TABLE dbo.tblKunden (
    Kundennummer int NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Name nvarchar(255) NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.Klasse') IS NULL
CREATE TABLE dbo.Klasse (
    KlasseID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Klasse nvarchar(100) NULL,
    Kunde nvarchar(255) NULL,
    Sortierung int NULL,
    ClientID int NULL,
    [Year] int NULL
)
GO

-- Road sections; a TelePOI's own section has SchnittID = TelePOIID, RefNKAbschnID points to the section it
-- is assigned to (a reference place: a section without SchnittID).
IF OBJECT_ID(N'dbo.tbl NK Abschnitte') IS NULL
CREATE TABLE dbo.[tbl NK Abschnitte] (
    NKAbschnittID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SchnittID int NULL,
    ClientID int NULL,
    Klasse nvarchar(100) NULL,
    Straße nvarchar(255) NULL,
    Zwischen nvarchar(255) NULL,
    [NK-Abschnitt] nvarchar(255) NULL,
    Abschnitt nvarchar(255) NULL,
    Kunde int NULL,
    RefNKAbschnID int NULL,
    IsDeleted bit NOT NULL DEFAULT (0),
    NKGeography geography NULL
)
GO

IF OBJECT_ID(N'dbo.tblAuftragserinnerungKategorien') IS NULL
CREATE TABLE dbo.tblAuftragserinnerungKategorien (
    KatKontrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bauwerk nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tmptblFlexiFilterIDUser') IS NULL
CREATE TABLE dbo.tmptblFlexiFilterIDUser (
    UserID int NOT NULL,
    FlexiFilterPK int NOT NULL
)
GO

IF OBJECT_ID(N'dbo.tblDragAndDrop') IS NULL
CREATE TABLE dbo.tblDragAndDrop (
    PrimaryKey int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ID int NOT NULL,
    AreaID int NOT NULL,
    relativPath nvarchar(500) NULL,
    FileType nvarchar(50) NULL,
    Extension nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKataster') IS NULL
CREATE TABLE dbo.tblObjectKataster (
    ObjectKatasterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterStandardID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblObject') IS NULL
CREATE TABLE dbo.tblObject (
    ObjectID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterID int NULL,
    ObjectArtID int NULL,
    NKAbschnittID int NULL,
    Laenge nvarchar(30) NULL,
    Breite nvarchar(30) NULL,
    GPSString nvarchar(max) NULL,
    ActualGeneration int NULL,
    NextVisitDate datetime NULL,
    firstDate datetime NULL,
    externObjectID nvarchar(100) NULL,
    Kilometer float NULL,
    deleteDate datetime NULL,
    deleteUserID int NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrolle') IS NULL
CREATE TABLE dbo.tblObjectKontrolle (
    ObjectKontrollID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectID int NOT NULL,
    Generation int NULL,
    PersNr nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrollDetail') IS NULL
CREATE TABLE dbo.tblObjectKontrollDetail (
    ObjectKontrollDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollFieldID int NOT NULL,
    Value nvarchar(max) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrollRelation') IS NULL
CREATE TABLE dbo.tblObjectKontrollRelation (
    ObjectKontrollRelationID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollID int NOT NULL,
    ObjectKontrollDetailID int NOT NULL,
    isActual bit NOT NULL DEFAULT (1)
)
GO

IF OBJECT_ID(N'dbo.tblObjectPhoto') IS NULL
CREATE TABLE dbo.tblObjectPhoto (
    ObjectPhotoID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollID int NOT NULL,
    relativPath nvarchar(500) NULL,
    FileType nvarchar(50) NULL,
    Extension nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectServerKontrollParameter') IS NULL
CREATE TABLE dbo.tblObjectServerKontrollParameter (
    ObjectKontrollParameterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Typ nvarchar(50) NULL,
    DefaultValue nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectServerKontrollField') IS NULL
CREATE TABLE dbo.tblObjectServerKontrollField (
    ObjectKontrollFieldID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollParameterID int NULL,
    ObjectKatasterStandardID int NULL,
    ClientID int NULL,
    KatasterName nvarchar(255) NULL,
    KatasterKategorie nvarchar(255) NULL,
    LabelCaption nvarchar(255) NULL,
    FieldName nvarchar(255) NULL,
    ObjectGroup nvarchar(255) NULL,
    SortCategory int NULL,
    TabIndex int NULL,
    Deleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblFahrzeugeundGeräte') IS NULL
CREATE TABLE dbo.[tblFahrzeugeundGeräte] (
    FuGID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL,
    Kennzeichen nvarchar(50) NULL,
    GeräteGrID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleEinsatzTypStatic') IS NULL
CREATE TABLE dbo.tblTeleEinsatzTypStatic (
    TeleEinsatzTyp int NOT NULL PRIMARY KEY,
    EinsatzTyp nvarchar(100) NULL,
    EinsatzTypColor nvarchar(20) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleEinsatz') IS NULL
CREATE TABLE dbo.tblTeleEinsatz (
    TeleEinsatzID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NULL,
    FUGID int NULL,
    TeleVersionID int NULL
)
GO

-- X/Y: WGS84 degrees times 6,000,000 (X latitude, Y longitude); KM the running distance of the Einsatz.
IF OBJECT_ID(N'dbo.tblTeleGPS') IS NULL
CREATE TABLE dbo.tblTeleGPS (
    TeleGPSID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleEinsatzID int NOT NULL,
    TeleEinsatzTypID int NULL,
    Zeitstempel datetime NULL,
    X bigint NULL,
    Y bigint NULL,
    Hoehe float NULL,
    Geschwindigkeit float NULL,
    KM float NULL,
    Station nvarchar(50) NULL,
    StrassenID int NULL,
    POIID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleGPSGeraet') IS NULL
CREATE TABLE dbo.tblTeleGPSGeraet (
    TeleGPSGeraetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleGPSID int NOT NULL,
    FuGID int NULL,
    Aktiv bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleSensorStatic') IS NULL
CREATE TABLE dbo.tblTeleSensorStatic (
    TeleSensorID int NOT NULL PRIMARY KEY,
    Beschreibung nvarchar(255) NULL,
    Einheit nvarchar(50) NULL,
    Umrechnung float NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleSensorWert') IS NULL
CREATE TABLE dbo.tblTeleSensorWert (
    TeleSensorWertID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleGPSGeraetID int NOT NULL,
    TeleSensorID int NOT NULL,
    SensorWert float NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleStreustoffe') IS NULL
CREATE TABLE dbo.tblTeleStreustoffe (
    TeleStreustoffFlagNr int NOT NULL PRIMARY KEY,
    TeleStreustoffbezeichnung nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleKatalog') IS NULL
CREATE TABLE dbo.tblTeleKatalog (
    TeleKatalogID int NOT NULL PRIMARY KEY,
    TeleKatalogParentID int NULL,
    TeleKatalogGruppeID int NULL,
    Kurzname nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleBemerkungen') IS NULL
CREATE TABLE dbo.tblTeleBemerkungen (
    TeleBemerkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleBemerkung nvarchar(max) NULL
)
GO

-- geomString: "<type>;0;x|y|x|y..." (3 line, 5 polygon); POIGeographyArea the buffer of PufferMeter metres.
IF OBJECT_ID(N'dbo.tblTelePOI') IS NULL
CREATE TABLE dbo.tblTelePOI (
    TelePOIID int NOT NULL PRIMARY KEY,
    POIName nvarchar(255) NULL,
    geomString nvarchar(max) NULL,
    GueltigAb datetime NULL,
    PufferMeter float NULL,
    POITypID int NULL,
    POIGeography geography NULL,
    POIGeographyArea geography NULL
)
GO

IF OBJECT_ID(N'dbo.tblTelePOINKGueltig') IS NULL
CREATE TABLE dbo.tblTelePOINKGueltig (
    TelePOINKGueltigID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TelePOIID int NOT NULL,
    NKAbschnittID int NOT NULL,
    GueltigAb datetime NULL
)
GO

-- Vehicle tracking: X/Y as in tblTeleGPS.
IF OBJECT_ID(N'dbo.tblTeleTracking') IS NULL
CREATE TABLE dbo.tblTeleTracking (
    TeleTrackingID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    FuGID int NULL,
    TeleEinsatzTypID int NULL,
    Zeitstempel datetime NULL,
    X bigint NULL,
    Y bigint NULL,
    Geschwindigkeit float NULL,
    Hoehe float NULL,
    StrassenID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleTrackingGeraet') IS NULL
CREATE TABLE dbo.tblTeleTrackingGeraet (
    TeleTrackingGeraetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleTrackingID int NOT NULL,
    FuGID int NULL,
    Zusatzinfo nvarchar(255) NULL
)
GO
