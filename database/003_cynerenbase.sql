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
    ClientDescription nvarchar(255) NULL, -- display name; without spaces it names the client's media folder
    [Level] int NULL, -- 1: a client the login and the start offer
    FirstYear int NULL
)
GO

IF OBJECT_ID(N'dbo.tblYear') IS NULL
CREATE TABLE dbo.tblYear (
    [Year] int NOT NULL PRIMARY KEY
)
GO

-- Tables and columns of the data fields (GetBUValues.vb; 011's page fields carry a BuColumnID in their title,
-- UC_TextblockTitle.UC_ColumnID, and 011 loads every row not deleted at start, Mod_Fields.initializeBUColumns;
-- 012's import interfaces name them in tblDBSchnittstellenDetail.ColumnID).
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
    ColumnType tinyint NOT NULL DEFAULT (0),
    LabelCaption nvarchar(255) NULL,
    Editierbar bit NOT NULL DEFAULT (1),
    Pflichtfeld bit NOT NULL DEFAULT (0),
    ToolTip nvarchar(max) NULL,
    ColumnSizeSQL float NULL,
    ParentID bigint NULL,
    DefaultValue nvarchar(255) NULL,
    allowbulkupdate bit NOT NULL DEFAULT (0),
    isDeleted bit NOT NULL DEFAULT (0)
)
GO

-- Field rules (Mod_Fields): while the field BuColumnIDPlausi holds PlausiValue, the field BuColumnIDEffekt is
-- disabled.
IF OBJECT_ID(N'dbo.tblSQLBuColumnProp') IS NULL
CREATE TABLE dbo.tblSQLBuColumnProp (
    BuColumnPropID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    BuColumnIDPlausi bigint NOT NULL,
    PlausiValue nvarchar(255) NULL,
    BuColumnIDEffekt bigint NOT NULL,
    EffektID int NULL
)
GO

-- Object register (Kataster.vb): objects, their controls (generations) and the control values. A detail row
-- (field + value) is shared by every control that points at it through a relation; isActual marks the
-- relation that holds an object's current value of a field.
IF OBJECT_ID(N'dbo.tblObjectKataster') IS NULL
CREATE TABLE dbo.tblObjectKataster (
    ObjectKatasterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterStandardID int NOT NULL,
    ClientID int NOT NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectServerKontrollParameter') IS NULL
CREATE TABLE dbo.tblObjectServerKontrollParameter (
    ObjectKontrollParameterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Typ nvarchar(50) NULL,
    DefaultValue nvarchar(255) NULL
)
GO

-- The fields of a register (KatasterName) per client; OwnEObjectID 1: the field holds the extern object number.
IF OBJECT_ID(N'dbo.tblObjectServerKontrollField') IS NULL
CREATE TABLE dbo.tblObjectServerKontrollField (
    ObjectKontrollFieldID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    KatasterName nvarchar(100) NOT NULL,
    ObjectKatasterStandardID int NOT NULL,
    KatasterKategorie nvarchar(255) NULL,
    ObjectKontrollCategoryID int NULL,
    LabelCaption nvarchar(255) NULL,
    FieldName nvarchar(100) NULL,
    FieldSpecial nvarchar(255) NULL,
    ObjectGroup nvarchar(255) NULL,
    ObjectKontrollParameterID int NULL,
    SortCategory int NULL,
    TabIndex int NULL,
    OwnEObjectID bit NOT NULL DEFAULT (0),
    Deleted bit NOT NULL DEFAULT (0),
    DinobKunde nvarchar(255) NULL,
    CynerenKunde nvarchar(255) NULL
)
GO

-- deleteUserID 0 and deleteDate NULL: a live object (soft delete sets both); Laenge/Breite in degrees.
IF OBJECT_ID(N'dbo.tblObject') IS NULL
CREATE TABLE dbo.tblObject (
    ObjectID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterID int NOT NULL,
    ObjectArtID int NULL, -- tblFieldValue.FieldIdentity of group '<Kataster>|ObjectArt'
    externObjectID bigint NULL,
    ActualGeneration int NOT NULL DEFAULT (1),
    RowCheckSum nvarchar(255) NULL,
    firstDate datetime NULL,
    NextVisitDate datetime NULL,
    Sonstiges nvarchar(max) NULL,
    NKAbschnittID int NULL,
    Kilometer float NULL,
    Laenge float NULL,
    Breite float NULL,
    Rechts float NULL,
    Hoch float NULL,
    GPSString nvarchar(max) NULL,
    MarkerArt tinyint NULL,
    ObjectGeography geography NULL,
    deleteUserID int NULL DEFAULT (0),
    deleteDate datetime NULL
)
GO

-- createUserID -1: first capture ("Ersterfassung"), -2: mobile; AuftragsErinnID: work order made from the control.
IF OBJECT_ID(N'dbo.tblObjectKontrolle') IS NULL
CREATE TABLE dbo.tblObjectKontrolle (
    ObjectKontrollID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectID int NOT NULL,
    Generation int NOT NULL,
    ObjectKontrollArtID int NULL, -- tblFieldValue.FieldValueID of group 'Kataster_<Kataster>|Kontrollart'
    ObjectKontrollSonstiges nvarchar(max) NULL,
    KontrollDatum datetime NULL,
    PersNr nvarchar(20) NULL,
    createDate datetime NULL,
    createUserID int NULL,
    fromMobile bit NOT NULL DEFAULT (0),
    AuftragsErinnID int NOT NULL DEFAULT (0),
    X float NULL,
    Y float NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrollDetail') IS NULL
CREATE TABLE dbo.tblObjectKontrollDetail (
    ObjectKontrollDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollFieldID int NOT NULL,
    [Value] nvarchar(max) NULL,
    DeleteUserID int NULL,
    DeleteTimeStamp datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblObjectKontrollRelation') IS NULL
CREATE TABLE dbo.tblObjectKontrollRelation (
    ObjectKontrollRelationID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollID int NOT NULL,
    ObjectkontrollDetailID int NOT NULL,
    isActual bit NOT NULL DEFAULT (1),
    isMobile bit NOT NULL DEFAULT (0)
)
GO

-- Saved grid filters; FilterComplete is the WHERE text (" AND [ID3] LIKE '*Riss*'"), which the next-visit
-- rules (tblObjectNextVisitOffsetDays) test against an object's flexi row.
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
    [Enabled] bit NOT NULL DEFAULT (0)
)
GO

-- Offset of the next visit per register: the matching filter with the lowest Sort wins; Sort -1 is the
-- default; a negative offset keeps the object's NextVisitDate.
IF OBJECT_ID(N'dbo.tblObjectNextVisitOffsetDays') IS NULL
CREATE TABLE dbo.tblObjectNextVisitOffsetDays (
    ObjectNextVisitOffsetDaysID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKatasterID int NOT NULL,
    ObjectFilterID int NULL,
    ObjectArtID int NULL,
    NextVisitOffsetDays int NULL,
    Sort int NULL,
    OffsetDaysIndex int NULL,
    FilterString nvarchar(max) NULL,
    useStandardOnly bit NOT NULL DEFAULT (0)
)
GO

-- Road sections (the places of work orders, objects and telematics POIs). SchnittID holds the TelePOIID of a
-- section made from a POI; RefNKAbschnID the section it stands for.
IF OBJECT_ID(N'dbo.tbl NK Abschnitte') IS NULL
CREATE TABLE dbo.[tbl NK Abschnitte] (
    NKAbschnittID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Abschnitt nvarchar(255) NULL,
    Klasse nvarchar(50) NULL,
    Straße nvarchar(255) NULL,
    Zwischen nvarchar(255) NULL,
    [NK-Abschnitt] nvarchar(255) NULL,
    Kunde nvarchar(255) NULL,
    Sonstiges nvarchar(max) NULL,
    KntAbschnittvon nvarchar(255) NULL,
    KntAbschnittbis nvarchar(255) NULL,
    kmvon float NULL,
    kmbis float NULL,
    VonBetrKM float NULL,
    bisBetrKM float NULL,
    SchnittID nvarchar(50) NULL,
    RefNKAbschnID int NULL,
    STRABS_NR nvarchar(50) NULL,
    VerwKostStellID int NULL,
    Menge float NULL,
    Einheit nvarchar(20) NULL,
    AllgemeinPos bit NOT NULL DEFAULT (0),
    aufnehmen bit NOT NULL DEFAULT (0),
    IsDeleted bit NOT NULL DEFAULT (0),
    [Timestamp] datetime NULL,
    [User] nvarchar(100) NULL,
    NKGeography geography NULL,
    NKGeographyArea geography NULL
)
GO

IF OBJECT_ID(N'dbo.vw_NKAbschnitte') IS NULL
EXEC(N'CREATE VIEW dbo.vw_NKAbschnitte AS
SELECT NKAbschnittID, ClientID, Abschnitt, Klasse, Straße, Zwischen, [NK-Abschnitt], Kunde, SchnittID, RefNKAbschnID,
    STRABS_NR, VerwKostStellID, kmvon, kmbis, IsDeleted
FROM dbo.[tbl NK Abschnitte]')
GO

-- Road classes per client and year (the "Klasse" of a section).
IF OBJECT_ID(N'dbo.Klasse') IS NULL
CREATE TABLE dbo.Klasse (
    KlasseID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Klasse nvarchar(255) NULL,
    Kunde nvarchar(255) NULL,
    Haushalt decimal(18,2) NULL DEFAULT (0),
    HausNr nvarchar(50) NULL,
    Sortierung int NULL DEFAULT (0),
    NKThemenID int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

-- Notes (Eigene Notizen and the pages' notes): GetValues.GetObjectNotesCount counts a client's rows, the
-- pages delete a row by ObjectNotesID, MainPage_Notizen moves it to a page (DBObjectID); the other fields
-- come through Mod_Save.SaveData.
IF OBJECT_ID(N'dbo.tblObjectNotes') IS NULL
CREATE TABLE dbo.tblObjectNotes (
    ObjectNotesID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    KategorieID int NULL,
    DBObjectID int NULL
)
GO

-- Work-order categories; CreateTaskFromKataster finds or adds '<Kataster>schäden'.
IF OBJECT_ID(N'dbo.tblAuftragserinnerungKategorien') IS NULL
CREATE TABLE dbo.tblAuftragserinnerungKategorien (
    KatKontrID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bauwerk nvarchar(255) NULL,
    ClientID int NULL
)
GO

-- Work orders. X/Y: degrees times 6000000; TeleEinsatzID holds the TeleGPSID of a damage point; KatObjGen
-- '<Kataster>|<ObjectID>|<Generation>' of an order made from a register control. InterneAuftrArt 0 an order,
-- 1 an accident (005's order and accident sheets); Auftragsart, Tätigkeit, Sonstiges, AnsprechPartner their texts.
IF OBJECT_ID(N'dbo.tblAuftragserinnerung') IS NULL
CREATE TABLE dbo.tblAuftragserinnerung (
    AuftragsErinnID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Auftrag nvarchar(max) NULL,
    AuftragsDatum datetime NULL,
    Kategorie nvarchar(255) NULL,
    KatKontrID int NULL,
    Status int NULL,
    Erledigt bit NOT NULL DEFAULT (0),
    KeinSchaden bit NOT NULL DEFAULT (0),
    ErledigtAm datetime NULL,
    ErledigungsTermin datetime NULL,
    MerkDatum datetime NULL,
    Name nvarchar(255) NULL,
    AusfuehrDurch nvarchar(20) NULL,
    ProbNr nvarchar(20) NULL,
    Kundennummer int NULL,
    VerwHauhsID int NULL,
    VerwKostenstID int NULL,
    SachkontoID int NULL,
    BearbeiterID int NULL,
    Priorität int NULL,
    AuftrUnterscheid int NULL,
    AuftragFür int NULL,
    MWSt decimal(5,2) NULL,
    Vorkkosten decimal(18,2) NULL,
    Kostenträger nvarchar(255) NULL,
    FreiAuftNr nvarchar(50) NULL,
    StraßenID nvarchar(50) NULL,
    UnfallKM float NULL,
    KatObjGen nvarchar(255) NULL,
    TeleEinsatzID bigint NULL,
    QuelleDBObjectID int NULL,
    VonAbteilID int NULL,
    ZuAbteilID int NULL,
    GenehmBemerk nvarchar(max) NULL,
    GenehmStatus int NULL,
    X bigint NULL,
    Y bigint NULL,
    Geography geography NULL,
    [User] nvarchar(255) NULL,
    [Timestamp] datetime NULL,
    Ortsbeschr nvarchar(max) NULL,
    InterneAuftrArt int NOT NULL DEFAULT (0),
    Auftragsart nvarchar(255) NULL,
    Tätigkeit nvarchar(255) NULL,
    Sonstiges nvarchar(max) NULL,
    AnsprechPartner nvarchar(255) NULL,
    What3Words nvarchar(100) NULL, -- 011's order and accident pages: the What3Words address, the wished date,
    Terminwunsch nvarchar(255) NULL, -- the vehicle and the place
    Kennzeichen nvarchar(50) NULL,
    Ortsbezeichnung nvarchar(255) NULL
)
GO

-- Media (DragAndDrop.vb). Files lie under <backend>KE\<client name without spaces>\<type folder>\<relativPath>\
-- named by the row's key: 000042O.jpg (photo original, H/L previews), 000042.pdf. Object photos hang on a control.
IF OBJECT_ID(N'dbo.tblObjectPhoto') IS NULL
CREATE TABLE dbo.tblObjectPhoto (
    ObjectPhotoID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ObjectKontrollID int NOT NULL,
    relativPath nvarchar(500) NULL,
    FileType nvarchar(20) NULL, -- Photo, Video, Document, VoiceMemo, Unknown
    Extension nvarchar(10) NULL,
    [Note] nvarchar(max) NULL,
    FileSize bigint NULL,
    Height int NULL,
    Width int NULL,
    isPortrait bit NOT NULL DEFAULT (0),
    isReference bit NOT NULL DEFAULT (0),
    isDeleted bit NOT NULL DEFAULT (0),
    DocCatID int NULL,
    createDate datetime NULL,
    createUserID int NULL
)
GO

-- Other records' media: AreaID names the kind of record, ID or StrID the record itself.
IF OBJECT_ID(N'dbo.tblDragAndDropArea') IS NULL
CREATE TABLE dbo.tblDragAndDropArea (
    AreaID int NOT NULL PRIMARY KEY,
    [Group] nvarchar(255) NULL -- subfolder of the area's files
)
GO

IF OBJECT_ID(N'dbo.tblDragAndDrop') IS NULL
CREATE TABLE dbo.tblDragAndDrop (
    PrimaryKey int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AreaID int NOT NULL,
    ID bigint NULL,
    StrID nvarchar(100) NULL,
    ClientID int NULL,
    FullPath nvarchar(max) NULL,
    relativPath nvarchar(500) NULL,
    FileType nvarchar(20) NULL,
    Extension nvarchar(10) NULL,
    [Note] nvarchar(max) NULL,
    FileSize bigint NULL,
    Width int NULL,
    Height int NULL,
    IsReference bit NOT NULL DEFAULT (0),
    VisibleReport bit NOT NULL DEFAULT (0),
    DocCatID int NULL,
    Username nvarchar(100) NULL,
    createDate datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblDragAndDropDocCategory') IS NULL
CREATE TABLE dbo.tblDragAndDropDocCategory (
    DocCatID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DocCatName nvarchar(255) NULL,
    DBObjectMenuID int NULL,
    ClientID int NULL
)
GO

-- The media files with their category and their path (011 Dokumentenmanager, 005's picture sheets; DragAndDrop
-- compares its source with this name): FilePath the stored file, Note its name (SaveMedia), relativPath its
-- area's folder, Bezeichnung the record it belongs to (StrID, else ID).
IF OBJECT_ID(N'dbo.vw_DragAndDrop') IS NULL
EXEC(N'CREATE VIEW dbo.vw_DragAndDrop AS
SELECT d.PrimaryKey, d.AreaID, d.ID, d.StrID, d.ClientID, d.FullPath, d.FullPath AS FilePath, d.relativPath,
    ISNULL(NULLIF(d.StrID, N''''), CAST(d.ID AS nvarchar(20))) AS Bezeichnung,
    d.FileType, d.Extension, d.[Note], d.FileSize, d.Width, d.Height, d.IsReference, d.VisibleReport, d.DocCatID, c.DocCatName,
    d.Username, d.createDate
FROM dbo.tblDragAndDrop d
    LEFT JOIN dbo.tblDragAndDropDocCategory c ON c.DocCatID = d.DocCatID')
GO

-- Telematics (Telematik.vb). POIs: roads/areas imported from OSM or drawn by the customer (TelePOIID: customer
-- POIs count up from 2 through the sequence TelePOIID_up, the column's default for a row that names no TelePOIID,
-- as 011's Eigene POIs save it; imported ones down from -2 through the sequence TelePOIID_down). geomString is the
-- '|'-separated coordinate text the geography is built from.
IF OBJECT_ID(N'dbo.TelePOIID_up') IS NULL
CREATE SEQUENCE dbo.TelePOIID_up AS int START WITH 2 INCREMENT BY 1
GO

IF OBJECT_ID(N'dbo.tblTelePOI') IS NULL
CREATE TABLE dbo.tblTelePOI (
    TelePOIID int NOT NULL PRIMARY KEY DEFAULT (NEXT VALUE FOR dbo.TelePOIID_up),
    POIName nvarchar(255) NULL,
    POITypID int NULL, -- 1: road with NK section and buffer area, 2: residential street (MaxKM -999)
    geomString nvarchar(max) NULL,
    StrassenKlasse nvarchar(50) NULL,
    Abschnitt nvarchar(255) NULL,
    MaxKM int NULL,
    bisKM float NULL,
    VonStation float NULL,
    BisStation float NULL,
    LongitudeMin int NULL,
    LongitudeMax int NULL,
    LatitudeMin int NULL,
    LatitudeMax int NULL,
    GueltigAb datetime NULL,
    PufferMeter float NULL,
    POIGeography geography NULL,
    POIGeographyArea geography NULL
)
GO

IF OBJECT_ID(N'dbo.TelePOIID_down') IS NULL
CREATE SEQUENCE dbo.TelePOIID_down AS int START WITH -2 INCREMENT BY -1 MINVALUE -2147483647
GO

IF OBJECT_ID(N'dbo.tblTelePOIDetailTyp') IS NULL
CREATE TABLE dbo.tblTelePOIDetailTyp (
    TelePOIDetailTypID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TelePOIDetailTyp nvarchar(100) NULL, -- VonKilometer, BisKilometer, BaulastNummer
    [Type] nvarchar(50) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTelePOIDetail') IS NULL
CREATE TABLE dbo.tblTelePOIDetail (
    TelePOIDetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TelePOIID int NOT NULL,
    TelePOIDetailTypID int NOT NULL,
    VonStation float NULL,
    BisStation float NULL,
    POIDetail nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTelePOIOSM') IS NULL
CREATE TABLE dbo.tblTelePOIOSM (
    TelePOIOSMID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TelePOIID int NOT NULL,
    OSMID bigint NULL
)
GO

IF OBJECT_ID(N'dbo.tblTelePOINKGueltig') IS NULL
CREATE TABLE dbo.tblTelePOINKGueltig (
    TelePOINKGueltigID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TelePOIID int NOT NULL,
    NKAbschnittID int NULL,
    GueltigAb datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleCustomerPOI') IS NULL
CREATE TABLE dbo.tblTeleCustomerPOI (
    teleCustomerPoiId int NOT NULL, -- a POI drawn by the customer and the POIs it was made from
    teleParentPoiId int NULL
)
GO

-- Missions (Einsatz) of a vehicle and their GPS points; X/Y: degrees times 6000000 (X latitude, Y longitude),
-- StrassenID: TelePOIID of the road the point lies on.
IF OBJECT_ID(N'dbo.tblTeleEinsatz') IS NULL
CREATE TABLE dbo.tblTeleEinsatz (
    TeleEinsatzID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    FUGID int NULL, -- tblFahrzeugeundGeräte
    Von datetime NULL,
    Bis datetime NULL,
    Dauer int NULL,
    Distanz float NULL,
    Standzeit int NULL,
    StreetString nvarchar(max) NULL, -- the streets driven, by their section names (NULL: not yet worked out)
    TeleEinsatzStatusTypID int NULL,
    TeleVersionID int NULL,
    [Timestamp] datetime NULL,
    [User] nvarchar(100) NULL,
    TeleEinsatzTypID int NULL,
    Kennzeichen nvarchar(50) NULL,
    Personal nvarchar(255) NULL,
    Strassen nvarchar(max) NULL,
    Datum datetime NULL,
    Dist float NULL,
    Sole float NULL,
    Salz float NULL,
    Dateiname nvarchar(255) NULL,
    InternStatus int NULL,
    ExportStatus int NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleEinsatzTypStatic') IS NULL
CREATE TABLE dbo.tblTeleEinsatzTypStatic (
    TeleEinsatzTyp int NOT NULL PRIMARY KEY,
    EinsatzTyp nvarchar(100) NULL,
    EinsatzTypColor nvarchar(20) NULL
)
GO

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
    Station float NULL,
    StrassenID int NULL,
    POIID int NULL,
    Dauer int NULL,
    Distanz float NULL,
    GeographyPoint geography NULL,
    NKAbschnittID int NULL,
    Ortsbezeichnung nvarchar(255) NULL
)
GO

-- Devices reporting at a GPS point and their sensor values. Sensor 158 (Stramot) holds a damage catalogue
-- entry (tblTeleKatalog, group 4: damage, group 5: end of a damage stretch), sensor 159 a remark.
IF OBJECT_ID(N'dbo.tblTeleGPSGeraet') IS NULL
CREATE TABLE dbo.tblTeleGPSGeraet (
    TeleGPSGeraetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleGPSID int NOT NULL,
    FuGID int NULL,
    Aktiv bit NOT NULL DEFAULT (1)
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
    TeleStreustoffbezeichnung nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleKatalog') IS NULL
CREATE TABLE dbo.tblTeleKatalog (
    TeleKatalogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleKatalogParentID int NULL,
    TeleKatalogGruppeID int NULL,
    Kurzname nvarchar(100) NULL,
    Name nvarchar(255) NULL,
    ProbNr nvarchar(20) NULL,
    TeleKatalogHash nvarchar(100) NULL,
    GueltigAb datetime NULL,
    IsDeleted bit NOT NULL DEFAULT (0),
    Verarbeitung int NULL
)
GO

IF OBJECT_ID(N'dbo.tblTeleBemerkungen') IS NULL
CREATE TABLE dbo.tblTeleBemerkungen (
    TeleBemerkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleBemerkung nvarchar(max) NULL
)
GO

-- The IDs (FlexiFilterPK) of the rows a user's grid shows now, per module.
IF OBJECT_ID(N'dbo.tmptblFlexiFilterIDUser') IS NULL
CREATE TABLE dbo.tmptblFlexiFilterIDUser (
    UserID int NOT NULL,
    FlexiFilterPK bigint NOT NULL,
    FlexiFilterModulID bigint NULL,
    FlexiFilterModul nvarchar(255) NULL
)
GO

-- One row per damage recorded by the Stramot sensor: the damage point (TeleGPSID), the point that ends the
-- stretch (BisTeleGPSID; the damage point itself and SchadpunktFehlerhaft 1 when no end was recorded), the
-- catalogue path of the damage by group (GruppeN: the entry of catalogue group N, Gruppe0 the catalogue,
-- Gruppe4 the damage, Gruppe5 the entry that ended the stretch), the remark (on BisTeleGPSID, where
-- Create_Streck_Bemerkungen writes it), and the work order made from it
-- (AuftrStatus: the status text, which the pages show and colour by).
IF OBJECT_ID(N'dbo.vw_TeleSchaeden') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleSchaeden AS
SELECT e.TeleEinsatzID, e.ClientID, e.[Year], d.TeleGPSID, ISNULL(d.EndeID, d.TeleGPSID) AS BisTeleGPSID,
    d.Zeitstempel AS VonSchadenZeit, ISNULL(gb.Zeitstempel, d.Zeitstempel) AS BisSchadenZeit,
    CAST(CASE WHEN d.EndeID IS NULL THEN 1 ELSE 0 END AS bit) AS SchadpunktFehlerhaft,
    ISNULL(k4.Kurzname, '''') AS Gruppe0, ISNULL(k3.Kurzname, '''') AS Gruppe1, ISNULL(k2.Kurzname, '''') AS Gruppe2,
    ISNULL(k1.Kurzname, '''') AS Gruppe3, ISNULL(k0.Kurzname, '''') AS Gruppe4,
    ISNULL((SELECT TOP 1 k5.Kurzname FROM dbo.tblTeleGPSGeraet gr5
        INNER JOIN dbo.tblTeleSensorWert sw5 ON sw5.TeleGPSGeraetID = gr5.TeleGPSGeraetID AND sw5.TeleSensorID = 158
        INNER JOIN dbo.tblTeleKatalog k5 ON k5.TeleKatalogID = sw5.SensorWert AND k5.TeleKatalogGruppeID = 5
     WHERE gr5.TeleGPSID = d.EndeID), '''') AS Gruppe5,
    (SELECT TOP 1 tb.TeleBemerkung FROM dbo.tblTeleGPSGeraet gr2
        INNER JOIN dbo.tblTeleSensorWert sw2 ON sw2.TeleGPSGeraetID = gr2.TeleGPSGeraetID AND sw2.TeleSensorID = 159
        INNER JOIN dbo.tblTeleBemerkungen tb ON tb.TeleBemerkID = sw2.SensorWert
     WHERE gr2.TeleGPSID = ISNULL(d.EndeID, d.TeleGPSID)) AS TeleBemerkung,
    a.AuftragsErinnID, st.FieldValue AS AuftrStatus,
    nk.Abschnitt AS Ortsbezeichnung, d.Station AS StationsBereich, d.Hoehe AS Höhe
FROM (SELECT g.TeleGPSID, g.TeleEinsatzID, g.Zeitstempel, g.Station, g.Hoehe, g.StrassenID, sw.SensorWert AS KatalogID,
        (SELECT MIN(g3.TeleGPSID) FROM dbo.tblTeleGPS g3
            INNER JOIN dbo.tblTeleGPSGeraet gr3 ON gr3.TeleGPSID = g3.TeleGPSID
            INNER JOIN dbo.tblTeleSensorWert sw3 ON sw3.TeleGPSGeraetID = gr3.TeleGPSGeraetID AND sw3.TeleSensorID = 158
            INNER JOIN dbo.tblTeleKatalog k9 ON k9.TeleKatalogID = sw3.SensorWert AND k9.TeleKatalogGruppeID = 5
         WHERE g3.TeleEinsatzID = g.TeleEinsatzID AND g3.TeleGPSID > g.TeleGPSID) AS EndeID
      FROM dbo.tblTeleGPS g
        INNER JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSID = g.TeleGPSID
        INNER JOIN dbo.tblTeleSensorWert sw ON sw.TeleGPSGeraetID = gr.TeleGPSGeraetID AND sw.TeleSensorID = 158) d
    INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = d.TeleEinsatzID
    INNER JOIN dbo.tblTeleKatalog k0 ON k0.TeleKatalogID = d.KatalogID AND k0.TeleKatalogGruppeID = 4
    LEFT JOIN dbo.tblTeleKatalog k1 ON k1.TeleKatalogID = k0.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog k2 ON k2.TeleKatalogID = k1.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog k3 ON k3.TeleKatalogID = k2.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleKatalog k4 ON k4.TeleKatalogID = k3.TeleKatalogParentID
    LEFT JOIN dbo.tblTeleGPS gb ON gb.TeleGPSID = d.EndeID
    LEFT JOIN dbo.tblAuftragserinnerung a ON a.TeleEinsatzID = d.TeleGPSID AND a.ClientID = e.ClientID
    LEFT JOIN dbo.tblFieldValue st ON st.[Group] = N''Auftragsstatus'' AND st.ClientID = a.ClientID AND st.FieldIdentity = a.Status
    LEFT JOIN dbo.[tbl NK Abschnitte] nk ON nk.SchnittID = CAST(d.StrassenID AS nvarchar(50)) AND nk.ClientID = e.ClientID')
GO

-- Vehicles and devices per client and year (GetValues, telematics, costs); Extern/Preis: hourly rates.
IF OBJECT_ID(N'dbo.tblFahrzeugeundGeräte') IS NULL
CREATE TABLE dbo.[tblFahrzeugeundGeräte] (
    FuGID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Fahrzeugbeschreibung nvarchar(255) NULL,
    Hersteller nvarchar(100) NULL,
    Zulassung datetime NULL,
    Fahrgestellnummer nvarchar(100) NULL,
    KENummer nvarchar(100) NULL,
    JAP nvarchar(50) NULL,
    Sonstiges nvarchar(max) NULL,
    Kommentar nvarchar(max) NULL,
    GeräteGrID int NULL,
    Kostenstelle nvarchar(50) NULL,
    VerwKostenstID int NULL,
    SchnittID int NULL,
    TankID int NULL,
    TBID int NULL,
    RessourceGruppe nvarchar(50) NULL,
    RessourceNr int NULL,
    Breite float NULL,
    heimTanker bit NOT NULL DEFAULT (0),
    FuerReporter bit NOT NULL DEFAULT (0),
    Anschaffungsdatum datetime NULL,
    Anschaffungspreis float NULL,
    NutzungsdauerJahre float NULL,
    BetriebsstdJahr float NULL,
    BetriebsstoffeStd float NULL,
    ReparaturJahr float NULL,
    Preis decimal(18,2) NULL, -- internal price per hour
    Extern decimal(18,2) NULL, -- external price per hour
    txtProzente decimal(9,2) NULL, -- surcharge in percent for the external price
    Preishinweis nvarchar(255) NULL,
    Löschen bit NOT NULL DEFAULT (0),
    BetriebsID int NULL,
    aktKMStand int NULL,
    aktBetrStand int NULL,
    VerwHausID int NULL, -- tblVerwKategorie (Sachkonto)
    EigeneJD bit NOT NULL DEFAULT (0),
    für nvarchar(255) NULL,
    KartenFugID int NULL,
    BaujahrDatum datetime NULL,
    Subunternehmer nvarchar(255) NULL,
    DAU nvarchar(50) NULL,
    Buchungsregister nvarchar(255) NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Table types of the sensor read (LoadSensorik_NEW): the missions asked for and the rows handed back.
IF TYPE_ID(N'dbo.tblt_teleEinsatzIds') IS NULL
CREATE TYPE dbo.tblt_teleEinsatzIds AS TABLE (
    TeleEinsatzID int NOT NULL
)
GO

IF TYPE_ID(N'dbo.tblt_tele_getSensorDataByGpsIdResult') IS NULL
CREATE TYPE dbo.tblt_tele_getSensorDataByGpsIdResult AS TABLE (
    TeleGPSID int NULL,
    TeleEinsatzTypID int NULL,
    Beschreibung nvarchar(255) NULL,
    SensorWert nvarchar(50) NULL,
    SensorWertInterpretation nvarchar(100) NULL,
    Einheit nvarchar(50) NULL,
    Gerätegruppe nvarchar(100) NULL,
    Kennzeichen nvarchar(50) NULL,
    GeräteGrID int NULL,
    TeleRefGeräteGruppen nvarchar(100) NULL
)
GO

-- Fills the caller's #tele_getSensorDataByGpsIdResults with the sensor values of every GPS point of the given
-- missions: material sensors (10-12) read as the material's name and sensor 171 value 2 as 'aktiv'
-- (SensorWertInterpretation); GeräteGrID 0 for a point without an active device's sensor.
IF OBJECT_ID(N'dbo.tele_getSensorDataByGpsId') IS NOT NULL DROP PROCEDURE dbo.tele_getSensorDataByGpsId
GO
CREATE PROCEDURE dbo.tele_getSensorDataByGpsId
    @teleEinsatzIds dbo.tblt_teleEinsatzIds READONLY
AS
BEGIN
    SET NOCOUNT ON;
    INSERT INTO #tele_getSensorDataByGpsIdResults (TeleGPSID, TeleEinsatzTypID, Beschreibung, SensorWert, SensorWertInterpretation,
        Einheit, Gerätegruppe, Kennzeichen, GeräteGrID, TeleRefGeräteGruppen)
    SELECT g.TeleGPSID, g.TeleEinsatzTypID, ss.Beschreibung, CAST(sw.SensorWert AS nvarchar(50)),
        CASE WHEN ss.TeleSensorID IN (10, 11, 12) THEN st.TeleStreustoffbezeichnung
             WHEN ss.TeleSensorID = 171 AND sw.SensorWert = 2 THEN N'aktiv' END,
        ss.Einheit, gg1.Gerätegruppe, f.Kennzeichen,
        CASE WHEN ISNULL(ss.TeleSensorID, 0) > 0 AND ISNULL(gr.Aktiv, 0) = 1 THEN f.GeräteGrID ELSE 0 END,
        gg.TeleRefGeräteGruppen
    FROM dbo.tblTeleGPS g
        INNER JOIN @teleEinsatzIds i ON i.TeleEinsatzID = g.TeleEinsatzID
        INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
        INNER JOIN dbo.tblGerätegruppe gg ON gg.TeleEinsatzTypID = g.TeleEinsatzTypID AND gg.ClientID = e.ClientID
        LEFT JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSID = g.TeleGPSID
        LEFT JOIN dbo.tblFahrzeugeundGeräte f ON f.FuGID = gr.FuGID
        LEFT JOIN dbo.tblTeleSensorWert sw ON sw.TeleGPSGeraetID = gr.TeleGPSGeraetID
        LEFT JOIN dbo.tblTeleSensorStatic ss ON ss.TeleSensorID = sw.TeleSensorID
        LEFT JOIN dbo.tblTeleStreustoffe st ON st.TeleStreustoffFlagNr = sw.SensorWert
        LEFT JOIN dbo.tblGerätegruppe gg1 ON gg1.GeräteGrID = f.GeräteGrID;
END
GO

-- Geography columns that are worked out on the server: GPS points and work orders from X/Y (degrees times
-- 6000000, X the latitude), sections made from a POI take the POI's line and buffer area.
IF OBJECT_ID(N'dbo.fillGeography') IS NOT NULL DROP PROCEDURE dbo.fillGeography
GO
CREATE PROCEDURE dbo.fillGeography
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblTeleGPS SET GeographyPoint = geography::Point(X / 6000000.0, Y / 6000000.0, 4326)
    WHERE GeographyPoint IS NULL AND X IS NOT NULL AND Y IS NOT NULL;
    UPDATE dbo.tblAuftragserinnerung SET Geography = geography::Point(X / 6000000.0, Y / 6000000.0, 4326)
    WHERE Geography IS NULL AND X IS NOT NULL AND Y IS NOT NULL;
    UPDATE nk SET NKGeography = p.POIGeography, NKGeographyArea = p.POIGeographyArea
    FROM dbo.[tbl NK Abschnitte] nk
        INNER JOIN dbo.tblTelePOI p ON nk.SchnittID = CAST(p.TelePOIID AS nvarchar(50))
    WHERE nk.NKGeography IS NULL AND p.POIGeography IS NOT NULL;
END
GO

-- Damage work orders (TeleEinsatzID = the damage's TeleGPSID) without an order code take the code of the
-- damage's catalogue entry.
IF OBJECT_ID(N'dbo.Tele_Check_MissingProbNr') IS NOT NULL DROP PROCEDURE dbo.Tele_Check_MissingProbNr
GO
CREATE PROCEDURE dbo.Tele_Check_MissingProbNr
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE a SET ProbNr = k.ProbNr
    FROM dbo.tblAuftragserinnerung a
        INNER JOIN dbo.tblTeleGPSGeraet gr ON gr.TeleGPSID = a.TeleEinsatzID
        INNER JOIN dbo.tblTeleSensorWert sw ON sw.TeleGPSGeraetID = gr.TeleGPSGeraetID AND sw.TeleSensorID = 158
        INNER JOIN dbo.tblTeleKatalog k ON k.TeleKatalogID = sw.SensorWert
    WHERE ISNULL(a.ProbNr, N'') = N'' AND ISNULL(k.ProbNr, N'') <> N'';
END
GO

-- GPS points on no road are booked on the client's 'NZ' section (not assigned); it is added when missing.
IF OBJECT_ID(N'dbo.tele_Check_NZAbschnitt') IS NOT NULL DROP PROCEDURE dbo.tele_Check_NZAbschnitt
GO
CREATE PROCEDURE dbo.tele_Check_NZAbschnitt
    @ClientID int,
    @Year int
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM dbo.tblTeleGPS g INNER JOIN dbo.tblTeleEinsatz e ON e.TeleEinsatzID = g.TeleEinsatzID
               WHERE e.ClientID = @ClientID AND e.[Year] = @Year AND ISNULL(g.StrassenID, 0) = 0)
       AND NOT EXISTS (SELECT 1 FROM dbo.[tbl NK Abschnitte] WHERE ClientID = @ClientID AND Abschnitt = N'NZ' AND IsDeleted = 0)
        INSERT INTO dbo.[tbl NK Abschnitte] (ClientID, Abschnitt, Klasse, Zwischen, [NK-Abschnitt], IsDeleted, [Timestamp], [User])
        VALUES (@ClientID, N'NZ', N'', N'', N'', 0, GETDATE(), N'ValtaRel');
END
GO

-- Missions whose street text is not yet worked out (StreetString NULL) get the names of the roads their
-- points lie on, the section name (the customer's alias) before the POI's own name.
IF OBJECT_ID(N'dbo.tele_update_tblTeleEinsatz_setStreetStringWithAliasForUnprocessedIds') IS NOT NULL DROP PROCEDURE dbo.tele_update_tblTeleEinsatz_setStreetStringWithAliasForUnprocessedIds
GO
CREATE PROCEDURE dbo.tele_update_tblTeleEinsatz_setStreetStringWithAliasForUnprocessedIds
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE e SET StreetString = ISNULL((SELECT STRING_AGG(s.Strasse, N', ')
        FROM (SELECT DISTINCT ISNULL(nk.Abschnitt, p.POIName) AS Strasse
              FROM dbo.tblTeleGPS g
                  LEFT JOIN dbo.tblTelePOI p ON p.TelePOIID = g.StrassenID
                  LEFT JOIN dbo.[tbl NK Abschnitte] nk ON nk.SchnittID = CAST(g.StrassenID AS nvarchar(50)) AND nk.ClientID = e.ClientID
              WHERE g.TeleEinsatzID = e.TeleEinsatzID AND ISNULL(g.StrassenID, 0) <> 0) s
        WHERE s.Strasse IS NOT NULL), N'')
    FROM dbo.tblTeleEinsatz e
    WHERE e.StreetString IS NULL;
END
GO

-- clsGEO.IsPointInArea: 1 when the point lies in a geography of the named table and column, else 0.
IF OBJECT_ID(N'dbo.Geo_IsPointInArea') IS NOT NULL DROP PROCEDURE dbo.Geo_IsPointInArea
GO
CREATE PROCEDURE dbo.Geo_IsPointInArea
    @Latitude float,
    @Longitude float,
    @TableName nvarchar(128),
    @GeographyColumn nvarchar(128)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @sql nvarchar(max) = N'SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.' + QUOTENAME(@TableName) + N' WHERE '
        + QUOTENAME(@GeographyColumn) + N'.STIntersects(geography::Point(@Lat, @Lon, 4326)) = 1) THEN 1 ELSE 0 END';
    EXEC sp_executesql @sql, N'@Lat float, @Lon float', @Lat = @Latitude, @Lon = @Longitude;
END
GO

-- Mail (clsMail): sent mails, written when SendEmail is asked to keep a history.
IF OBJECT_ID(N'dbo.tblMailHistorie') IS NULL
CREATE TABLE dbo.tblMailHistorie (
    MailHistorieID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    MailEmpfänger nvarchar(max) NULL,
    MailBetreff nvarchar(max) NULL,
    MailText nvarchar(max) NULL,
    MailAnhänge nvarchar(max) NULL,
    MailzuordnungID int NULL,
    Username nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Errors the parts log (Log.WriteIntoCynerenErrorLog; 012 reads its import errors back by ErrorState; Write_Log
-- also keeps the statement and the text the user sees, e.g. 012's mobile day-report import: the sheet's data).
IF OBJECT_ID(N'dbo.tblCynerenErrorLog') IS NULL
CREATE TABLE dbo.tblCynerenErrorLog (
    ErrorLogID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DateTimeOfError datetime NULL,
    ErrorState nvarchar(255) NULL,
    ErrorInfo nvarchar(max) NULL,
    ErrorOberflaeche nvarchar(max) NULL,
    NTUser nvarchar(100) NULL,
    UserID int NULL,
    SourceProcedure nvarchar(255) NULL,
    SourceModule nvarchar(255) NULL,
    ObjectID bigint NULL,
    ErrorNumber int NULL,
    SQLStatement nvarchar(max) NULL
)
GO

-- Program objects (menu entries, pages) and their object number for the rights (tblUserObjectAccess.ObjectID), and the
-- objects of a customer; 011's start makes both anew from its Base.db (tblDBObject, tblDBObjectCustomer; Mod_DBTransfer).
IF OBJECT_ID(N'dbo.tblSQLObject') IS NULL
CREATE TABLE dbo.tblSQLObject (
    DBObjectID int NOT NULL PRIMARY KEY,
    CynerenObjectID int NULL,
    DinobObjectID nvarchar(50) NULL,
    ObjectMenuDescription nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblSQLObjectCustomer') IS NULL
CREATE TABLE dbo.tblSQLObjectCustomer (
    DBObjectCustomerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CustomerID int NOT NULL,
    DBObjectID int NOT NULL,
    ClientID int NOT NULL
)
GO

-- Start of a new year (Functions.CheckMakeJahreswechsel, weeks 1-3): the current year is added when missing.
IF OBJECT_ID(N'dbo.Prepare_Year') IS NOT NULL DROP PROCEDURE dbo.Prepare_Year
GO
CREATE PROCEDURE dbo.Prepare_Year
    @bitAutoChange bit = 1
AS
BEGIN
    SET NOCOUNT ON;
    IF @bitAutoChange = 1 AND NOT EXISTS (SELECT 1 FROM dbo.tblYear WHERE [Year] = YEAR(GETDATE()))
        INSERT INTO dbo.tblYear ([Year]) VALUES (YEAR(GETDATE()));
END
GO

IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tbl Leistungsbereiche' AND COLUMN_NAME = N'Tätigkeit')
ALTER TABLE dbo.[tbl Leistungsbereiche] ADD Tätigkeit nvarchar(255) NULL
GO
IF NOT EXISTS (SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = N'tblPersonaldetails' AND COLUMN_NAME = N'PersID')
ALTER TABLE dbo.tblPersonaldetails ADD PersID int NULL, Transponder nvarchar(50) NULL
GO

-- Travel allowance a person is entitled to (GetValues.getWegegeldID).
IF OBJECT_ID(N'dbo.tblWegegeldPersonal') IS NULL
CREATE TABLE dbo.tblWegegeldPersonal (
    WegePersID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    WegegeldID int NOT NULL,
    km float NULL,
    KMKosten decimal(18,2) NULL
)
GO

-- The travel allowance (WegegeldID) of the person with @intPersID (tblPersonaldetails.PersID) on @datDate, 0 if the
-- person has none. @strProbNr: the day report's area (not used to choose).
IF OBJECT_ID(N'dbo.getWegegeldID') IS NOT NULL DROP PROCEDURE dbo.getWegegeldID
GO
CREATE PROCEDURE dbo.getWegegeldID @intPersID int, @intClientID int, @datDate datetime, @strProbNr nvarchar(50) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT ISNULL((SELECT TOP 1 w.WegegeldID FROM dbo.tblWegegeldPersonal w
        INNER JOIN dbo.tblPersonaldetails d ON d.[Pers Nr] = w.[Pers Nr] AND d.ClientID = w.ClientID
        WHERE d.PersID = @intPersID AND w.ClientID = @intClientID AND d.[Year] = YEAR(@datDate)), 0) AS WegegeldID;
END
GO

-- Business terms of the customer's own e-invoice data (clsEinvoice, Mandanteninfos), valid from/to; btId numbers
-- the values of one term (/1/, /2/, ...).
IF OBJECT_ID(N'dbo.tbl_CynerenKunde_businessTerms') IS NULL
CREATE TABLE dbo.tbl_CynerenKunde_businessTerms (
    CynerenKundeBusinessTermID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    btId hierarchyid NULL,
    businessTerm nvarchar(20) NOT NULL,
    businessTermValue nvarchar(max) NULL,
    validFrom datetime NOT NULL,
    validTo datetime NOT NULL
)
GO

-- Grid columns per source and the users' own column layout (SQL.ResetFlexiColumnUserSettings).
IF OBJECT_ID(N'dbo.tblFlexiColumns') IS NULL
CREATE TABLE dbo.tblFlexiColumns (
    FlexiColIDPK int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FlexiColumnID int NOT NULL,
    FlexiSourceID int NOT NULL,
    BUColumnID bigint NULL,
    ColumnName nvarchar(255) NOT NULL,
    ColumnCaption nvarchar(255) NULL,
    ColumnType nvarchar(50) NULL,
    ColumnAlignment int NULL,
    [Format] nvarchar(100) NULL,
    Formel nvarchar(max) NULL,
    [Function] nvarchar(255) NULL,
    FromTableName nvarchar(255) NULL,
    OrderPosition int NOT NULL DEFAULT (0),
    DefaultWidth float NULL,
    MinWidth float NULL,
    MaxWidth float NULL,
    FontWeight nvarchar(50) NULL,
    Foreground nvarchar(50) NULL,
    [Check] bit NOT NULL DEFAULT (0),
    PrimaryKey bit NOT NULL DEFAULT (0),
    Locked bit NOT NULL DEFAULT (0),
    Show bit NOT NULL DEFAULT (1),
    Visible bit NOT NULL DEFAULT (1),
    AllowChangeVisibility bit NOT NULL DEFAULT (1)
)
GO

-- A user's own order, width and visibility of a column (NULL or -1: the column's default).
IF OBJECT_ID(N'dbo.tblFlexiColumnUserSettings') IS NULL
CREATE TABLE dbo.tblFlexiColumnUserSettings (
    FlexiColUserID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserID int NOT NULL,
    FlexiColumnID int NOT NULL,
    OrderPosition int NULL,
    DefaultWidth float NULL,
    Show int NULL
)
GO

-- The register's grid table [vw_Flexi<KatasterName>_<ClientID>] (Kataster.RefreshKatasterFlexiTable after an
-- object changed): one row per object of the object's register with its header data, the latest control and
-- one column ID<field> per field holding the current value (booleans as Ja/Nein). It is built anew each time.
-- Builds a register's grid table @Table: one row per object of register @KatasterID with its header data, the
-- latest control and one column ID<field> per field of the register (booleans as Ja/Nein). @perGeneration 1: one
-- row per object and generation (its controls and the current one), the fields' values of that generation.
IF OBJECT_ID(N'dbo.KatasterFlexi_Build') IS NOT NULL DROP PROCEDURE dbo.KatasterFlexi_Build
GO
CREATE PROCEDURE dbo.KatasterFlexi_Build
    @KatasterID int,
    @StandardID int,
    @ClientID int,
    @Kataster nvarchar(100),
    @Table nvarchar(300),
    @perGeneration bit
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Client nvarchar(20) = CAST(@ClientID AS nvarchar(20));
    DECLARE @GenFilter nvarchar(100) = CASE WHEN @perGeneration = 1 THEN N' AND c2.Generation = g.Generation' ELSE N'' END;
    DECLARE @Cols nvarchar(max) = N'', @FieldID int = 0, @Field nvarchar(20);
    WHILE 1 = 1
    BEGIN
        SET @FieldID = (SELECT MIN(ObjectKontrollFieldID) FROM dbo.tblObjectServerKontrollField
                        WHERE ObjectKatasterStandardID = @StandardID AND ClientID = @ClientID AND ObjectKontrollFieldID > @FieldID);
        IF @FieldID IS NULL BREAK;
        SET @Field = CAST(@FieldID AS nvarchar(20));
        SET @Cols = @Cols + N', (SELECT TOP 1 CASE WHEN d.[Value] IN (N''Wahr'', N''True'') THEN N''Ja''
                WHEN d.[Value] IN (N''Falsch'', N''False'') THEN N''Nein'' ELSE d.[Value] END
            FROM dbo.tblObjectKontrolle c2
                INNER JOIN dbo.tblObjectKontrollRelation r ON r.ObjectKontrollID = c2.ObjectKontrollID AND r.isActual = 1
                INNER JOIN dbo.tblObjectKontrollDetail d ON d.ObjectKontrollDetailID = r.ObjectkontrollDetailID
            WHERE c2.ObjectID = o.ObjectID' + @GenFilter + N' AND d.ObjectKontrollFieldID = ' + @Field + N'
            ORDER BY c2.Generation DESC, c2.ObjectKontrollID DESC) AS [ID' + @Field + N']';
    END

    IF OBJECT_ID(N'dbo.' + @Table) IS NOT NULL EXEC(N'DROP TABLE dbo.' + @Table);
    EXEC(N'SELECT o.ObjectID, o.externObjectID, art.FieldValue AS Objectart, nk.Abschnitt, o.Kilometer,
        o.Laenge, o.Breite, o.Rechts, o.Hoch, ' + CASE WHEN @perGeneration = 1 THEN N'g.Generation' ELSE N'o.ActualGeneration' END + N' AS Akt_Generation,
        c.KontrollDatum AS Letzte_Kontrolle, o.NextVisitDate AS Nächste_Kontrolle, p.Name + N'', '' + p.Vorname AS Kontrolleur,
        ka.FieldValue AS KontrollArt, c.createDate, u.NTUser AS CreateUser, o.deleteDate' + @Cols + N'
    INTO dbo.' + @Table + N'
    FROM dbo.tblObject o' + CASE WHEN @perGeneration = 1 THEN N'
        INNER JOIN (SELECT ObjectID, Generation FROM dbo.tblObjectKontrolle
                    UNION SELECT ObjectID, ActualGeneration FROM dbo.tblObject) g ON g.ObjectID = o.ObjectID' ELSE N'' END + N'
        LEFT JOIN dbo.tblObjectKontrolle c ON c.ObjectKontrollID = (SELECT MAX(c2.ObjectKontrollID) FROM dbo.tblObjectKontrolle c2
            WHERE c2.ObjectID = o.ObjectID' + @GenFilter + N')
        LEFT JOIN dbo.tblFieldValue art ON art.FieldIdentity = o.ObjectArtID AND art.ClientID = ' + @Client + N'
            AND art.[Group] = N''' + REPLACE(@Kataster, N'''', N'''''') + N'|ObjectArt''
        LEFT JOIN dbo.tblFieldValue ka ON ka.FieldValueID = c.ObjectKontrollArtID
        LEFT JOIN dbo.[tbl NK Abschnitte] nk ON nk.NKAbschnittID = o.NKAbschnittID
        LEFT JOIN dbo.[tbl Personaldaten] p ON p.[Pers Nr] = c.PersNr AND p.ClientID = ' + @Client + N'
            AND p.[Year] = YEAR(c.KontrollDatum)
        LEFT JOIN dbo.tblUser u ON u.UserID = c.createUserID
    WHERE o.ObjectKatasterID = ' + CAST(@KatasterID AS nvarchar(20)));
END
GO

IF OBJECT_ID(N'dbo.KatasterFlexi_Update') IS NOT NULL DROP PROCEDURE dbo.KatasterFlexi_Update
GO
CREATE PROCEDURE dbo.KatasterFlexi_Update
    @intObjectID int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @KatasterID int, @StandardID int, @ClientID int, @Kataster nvarchar(100);
    SELECT @KatasterID = k.ObjectKatasterID, @StandardID = k.ObjectKatasterStandardID, @ClientID = k.ClientID
    FROM dbo.tblObject o INNER JOIN dbo.tblObjectKataster k ON k.ObjectKatasterID = o.ObjectKatasterID
    WHERE o.ObjectID = @intObjectID;
    SELECT TOP 1 @Kataster = KatasterName FROM dbo.tblObjectServerKontrollField
    WHERE ObjectKatasterStandardID = @StandardID AND ClientID = @ClientID;
    IF @Kataster IS NULL RETURN;
    DECLARE @Table nvarchar(300) = QUOTENAME(N'vw_Flexi' + @Kataster + N'_' + CAST(@ClientID AS nvarchar(20)));
    EXEC dbo.KatasterFlexi_Build @KatasterID, @StandardID, @ClientID, @Kataster, @Table, 0;
END
GO

-- needed by 006 GalriTix (tracking replay)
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

-- needed by 011 Betrieb (Auftragsmanager, Ressourcenmanager, Prüftermine, Einsatzmanager)
IF OBJECT_ID(N'dbo.tblPrioritäten') IS NULL
CREATE TABLE dbo.[tblPrioritäten] (
    ZustandsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Priorität nvarchar(100) NULL,
    PrioZahl int NULL,
    Zustand nvarchar(100) NULL,
    ClientID int NULL
)
GO

-- needed by 011 Betrieb (Ressourcenmanager, Aufmaß) and 011 Stammdaten: stores, suppliers, fuels, rough groups,
-- third-party equipment, cost units and centres (the stock of a material per store and year, vw_LagerMaterialJahressummen,
-- is in 011_ValtaRel_2_Betrieb.sql after the tables it reads).
IF OBJECT_ID(N'dbo.tblLagerart') IS NULL
CREATE TABLE dbo.tblLagerart (
    LagerArtID int NOT NULL, -- the client's next number (011's "Lager verwalten": getNextNumber)
    ClientID int NOT NULL,
    Lagerart nvarchar(255) NULL,
    Farbe nvarchar(20) NULL,
    PRIMARY KEY (ClientID, LagerArtID)
)
GO

-- Material groups (SetValues.SetComboSource_Materialgruppe; 011 Materialgruppen editor, tblMaterial.MatGruppID).
IF OBJECT_ID(N'dbo.tblMaterialgruppe') IS NULL
CREATE TABLE dbo.tblMaterialgruppe (
    MatGruppID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Materialgruppe nvarchar(255) NULL
)
GO

-- Kinds of building objects with their unit (SetValues.SetComboSource_Bauwerke; 011 Bauobjekte editor,
-- Bestandszuweisung).
IF OBJECT_ID(N'dbo.tblBauwerke') IS NULL
CREATE TABLE dbo.tblBauwerke (
    BauwID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Bauwerk nvarchar(255) NULL,
    Einheit nvarchar(50) NULL
)
GO

-- Suppliers (011 Stammdaten Lieferanten, e-invoice import; 003 SetValues names them).
IF OBJECT_ID(N'dbo.tblLieferanten') IS NULL
CREATE TABLE dbo.tblLieferanten (
    LieferantJD int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Anrede nvarchar(100) NULL,
    NameVorname nvarchar(255) NULL,
    Straße nvarchar(255) NULL,
    PLZ nvarchar(20) NULL,
    Ort nvarchar(100) NULL,
    Mail nvarchar(255) NULL,
    Kreditor nvarchar(50) NULL,
    KDNummer nvarchar(50) NULL,
    Tel nvarchar(100) NULL,
    TelKurzwahl nvarchar(50) NULL,
    Tel2 nvarchar(100) NULL,
    Fax nvarchar(100) NULL,
    LieferantUnterscheidID int NULL,
    BankName nvarchar(100) NULL,
    BankKonto nvarchar(50) NULL,
    IBAN nvarchar(50) NULL,
    BIC nvarchar(20) NULL,
    Sonstiges nvarchar(max) NULL,
    AnsprechPartner nvarchar(255) NULL, -- old single contact, moved into tblLieferantenAnsprech on page start
    isdeleted bit NOT NULL DEFAULT (0),
    Geography geography NULL,
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblKraftstoffe') IS NULL
CREATE TABLE dbo.tblKraftstoffe (
    KraftstoffID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Kraftstoff nvarchar(100) NULL,
    Literpreis float NULL,
    MatVerbindID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblGrobeinteilung') IS NULL
CREATE TABLE dbo.tblGrobeinteilung (
    GrobNr int NOT NULL,
    ClientID int NOT NULL,
    [Year] int NULL,
    Grobeinteilung nvarchar(255) NULL,
    Budget float NULL,
    Sort int NULL
)
GO

IF OBJECT_ID(N'dbo.tblFremdgeräte') IS NULL
CREATE TABLE dbo.[tblFremdgeräte] (
    IDFremd int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Fahrzeugbeschreibung nvarchar(255) NULL,
    JAP nvarchar(50) NULL, -- unit (tblEinheiten.Einheit)
    Preis float NULL,
    von nvarchar(255) NULL, -- lender
    isdeleted bit NOT NULL DEFAULT (0),
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblVerwKategorie') IS NULL
CREATE TABLE dbo.tblVerwKategorie (
    VerwHauhsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VerwCode nvarchar(50) NULL,
    VerwBeschreib nvarchar(255) NULL,
    VerwEbene int NULL,
    VerwParentID int NULL, -- the category one level up (SetComboSource_Kostentraeger)
    isDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblVerwKostenstelle') IS NULL
CREATE TABLE dbo.tblVerwKostenstelle (
    VerwKostenstID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VerwKostenstCode nvarchar(50) NULL,
    VerwKostenstBeschreib nvarchar(255) NULL,
    Budget float NULL,
    Art int NULL,
    MandantID int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.tblTeleEinsatzStatusTypStatic') IS NULL
CREATE TABLE dbo.tblTeleEinsatzStatusTypStatic (
    TeleEinsatzStatusTypID int NOT NULL PRIMARY KEY,
    EinsatzStatusTyp nvarchar(100) NULL -- the status text (Einsatzmanager's status choice and grid)
)
GO
IF OBJECT_ID(N'dbo.tblTeleEinsatzBemerkungen') IS NULL
CREATE TABLE dbo.tblTeleEinsatzBemerkungen (
    TeleEinsatzBemerkungenID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TeleEinsatzID int NOT NULL,
    TeleEinsatzBemerkungen nvarchar(max) NULL,
    UserID int NULL,
    [Timestamp] datetime NULL
)
GO
IF OBJECT_ID(N'dbo.tblTeleKatalogGruppe') IS NULL
CREATE TABLE dbo.tblTeleKatalogGruppe (
    TeleKatalogGruppeID int NOT NULL PRIMARY KEY,
    TeleKatalogGruppe nvarchar(100) NULL
)
GO
IF TYPE_ID(N'dbo.tblt_tele_ValuesEinsatzBemerkungen') IS NULL
CREATE TYPE dbo.tblt_tele_ValuesEinsatzBemerkungen AS TABLE (teleEinsatzId int NOT NULL, einsatzBemerkungenColumnName nvarchar(128) NOT NULL, einsatzBemerkungenValue nvarchar(max) NULL)
GO
-- The remark of a deployment: insert, change (only the column TeleEinsatzBemerkungen) and delete; @throwError 1
-- raises a problem as an error, else it is answered as a row (msgNumber, msgType, msgText).
IF OBJECT_ID(N'dbo.tele_insert_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_insert_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_insert_EinsatzBemerkungen @bemerkValuesToInsert dbo.tblt_tele_ValuesEinsatzBemerkungen READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM @bemerkValuesToInsert v INNER JOIN dbo.tblTeleEinsatzBemerkungen b ON b.TeleEinsatzID = v.teleEinsatzId)
    BEGIN
        IF @throwError = 1 RAISERROR(N'Der Einsatz hat bereits eine Bemerkung.', 16, 1);
        ELSE SELECT 1 AS msgNumber, N'error' AS msgType, N'Der Einsatz hat bereits eine Bemerkung.' AS msgText;
        RETURN;
    END
    INSERT INTO dbo.tblTeleEinsatzBemerkungen (TeleEinsatzID, TeleEinsatzBemerkungen, UserID, [Timestamp])
    SELECT teleEinsatzId, einsatzBemerkungenValue, @userId, GETDATE() FROM @bemerkValuesToInsert WHERE einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen';
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(SCOPE_IDENTITY() AS nvarchar(20)) AS msgText;
END
GO
IF OBJECT_ID(N'dbo.tele_update_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_update_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_update_EinsatzBemerkungen @bemerkValuesToUpdate dbo.tblt_tele_ValuesEinsatzBemerkungen READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.tblTeleEinsatzBemerkungen
    SET TeleEinsatzBemerkungen = (SELECT TOP 1 v.einsatzBemerkungenValue FROM @bemerkValuesToUpdate v
                                  WHERE v.teleEinsatzId = tblTeleEinsatzBemerkungen.TeleEinsatzID AND v.einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen'),
        UserID = @userId, [Timestamp] = GETDATE()
    WHERE TeleEinsatzID IN (SELECT teleEinsatzId FROM @bemerkValuesToUpdate WHERE einsatzBemerkungenColumnName = N'TeleEinsatzBemerkungen');
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO
IF OBJECT_ID(N'dbo.tele_delete_EinsatzBemerkungen') IS NOT NULL DROP PROCEDURE dbo.tele_delete_EinsatzBemerkungen
GO
CREATE PROCEDURE dbo.tele_delete_EinsatzBemerkungen @bemerkIdsToDelete dbo.tblt_teleEinsatzIds READONLY, @userId int = NULL, @throwError bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblTeleEinsatzBemerkungen WHERE TeleEinsatzID IN (SELECT TeleEinsatzID FROM @bemerkIdsToDelete);
    SELECT 0 AS msgNumber, N'ok' AS msgType, CAST(@@ROWCOUNT AS nvarchar(20)) AS msgText;
END
GO

-- Customers (006 order layer, 011 Betrieb orders, 011 Stammdaten Kunden; 003 SetValues names them)
IF OBJECT_ID(N'dbo.tblKunden') IS NULL
CREATE TABLE dbo.tblKunden (
    Kundennummer int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Anrede nvarchar(100) NULL,
    Vorname nvarchar(100) NULL,
    NachName nvarchar(100) NULL,
    Name nvarchar(255) NULL,
    Straße nvarchar(255) NULL,
    [PLZ und Ort] nvarchar(255) NULL,
    Adresszusatz nvarchar(255) NULL,
    Telefon nvarchar(100) NULL,
    Fax nvarchar(100) NULL,
    Mail nvarchar(255) NULL,
    Bemerkungen nvarchar(max) NULL,
    Debitor nvarchar(50) NULL,
    IBAN nvarchar(50) NULL,
    BankKonto nvarchar(50) NULL,
    BIC nvarchar(20) NULL,
    BankLZ nvarchar(20) NULL,
    FriedGeburtsdatum datetime NULL,
    FriedGeburtsname nvarchar(100) NULL,
    FriedVerwandt nvarchar(100) NULL,
    FriedGeburtsort nvarchar(100) NULL,
    UnterscheidID int NULL,
    Einwohnerzahl int NULL,
    UserLizenzen int NULL,
    Mandaten int NULL,
    EinfachKM float NULL,
    LeitwegID nvarchar(100) NULL,
    IsDeleted bit NOT NULL DEFAULT (0),
    Geography geography NULL,
    Username nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO

-- Orders apart from the inspection dates (category 'Prüftermine'), with their status, category and priority texts,
-- and the texts of 005's order and accident sheets (customer, cost centre, done or not), then the columns of 011's
-- order and accident pages' fields. Kategorie holds the category's KatKontrID (003 CreateTaskFromKataster, 011's
-- Auftragsmanager). Farbe: the status colour (tblFieldValue Auftragsstatus.secondFieldValue, as
-- Colors.GetAuftragsColors reads it).
IF OBJECT_ID(N'dbo.vw_Aufträge_ohne_Prüftermine') IS NULL
EXEC(N'CREATE VIEW dbo.[vw_Aufträge_ohne_Prüftermine] AS
SELECT a.AuftragsErinnID, a.ClientID, a.[Year], a.Auftrag, s.FieldValue AS Auftragsstatus, a.Status AS AuftragsstatusID, s.secondFieldValue AS Farbe,
    k.Bauwerk AS AuftrKategorie, a.Kategorie, a.KatKontrID, a.Erledigt, a.ErledigtAm, a.ErledigungsTermin, a.MerkDatum,
    ISNULL(a.AuftragsDatum, a.[Timestamp]) AS AuftragsDatum, p.Priorität AS PrioText, p.PrioZahl, a.FreiAuftNr,
    a.StraßenID AS Abschnitt, a.Ortsbeschr, a.Name, a.ProbNr, a.Kundennummer, a.VerwHauhsID, a.VerwKostenstID, a.SachkontoID,
    a.AuftrUnterscheid, a.AuftragFür, a.AuftragFür AS AuftragFuer, a.MWSt, a.Vorkkosten, a.KatObjGen, a.TeleEinsatzID,
    a.[User] AS ErstelltVon, a.[User] AS ErstelltName, a.X, a.Y,
    CAST(a.AuftragsErinnID AS nvarchar(20)) + N'' | '' + ISNULL(a.Auftrag, N'''') AS Kombo,
    a.InterneAuftrArt, a.Auftragsart, a.Tätigkeit, a.Sonstiges, a.AusfuehrDurch AS Ausführer,
    a.Kostenträger, a.UnfallKM, a.AnsprechPartner, CAST(NULL AS nvarchar(20)) AS AnsprechAnrede,
    CAST(NULL AS nvarchar(20)) AS SachbAnrede, a.Name AS SachbName, ku.Name AS KundeKomplettName,
    a.Kostenträger AS KTR_Code, a.Kostenträger AS KTR_Beschreib,
    ks.VerwKostenstCode AS VerwKST, ks.VerwKostenstBeschreib AS VerwKSTBeschreib,
    vk.VerwCode AS Sachk, vk.VerwBeschreib AS SachkBeschreib,
    CAST(NULL AS nvarchar(max)) AS BuchPers, CAST(NULL AS nvarchar(max)) AS BuchGerät, CAST(NULL AS nvarchar(max)) AS BuchMat,
    CASE WHEN a.Erledigt = 1 THEN N''erledigt'' ELSE N''offen'' END AS strErledigt,
    a.Priorität, a.BearbeiterID, a.[Timestamp], a.What3Words, a.Terminwunsch, a.Kennzeichen, a.Ortsbezeichnung
FROM dbo.tblAuftragserinnerung a
    LEFT JOIN dbo.tblFieldValue s ON s.[Group] = N''Auftragsstatus'' AND s.ClientID = a.ClientID AND s.FieldIdentity = a.Status
    LEFT JOIN dbo.tblAuftragserinnerungKategorien k ON CAST(k.KatKontrID AS nvarchar(20)) = a.Kategorie
    LEFT JOIN dbo.[tblPrioritäten] p ON p.ZustandsID = a.Priorität
    LEFT JOIN dbo.tblKunden ku ON ku.Kundennummer = a.Kundennummer
    LEFT JOIN dbo.tblVerwKostenstelle ks ON ks.VerwKostenstID = a.VerwKostenstID
    LEFT JOIN dbo.tblVerwKategorie vk ON vk.VerwHauhsID = a.SachkontoID
WHERE ISNULL(k.Bauwerk, N'''') <> N''Prüftermine''')
GO

-- The payroll lookups of SetValues' combo boxes (011 Personaldaten 9, Lohnzuschläge 23): person groups (the code
-- gives new persons and surcharges 'Personal' and leaves 'Außer Dienst' out of its lists), kinds of surcharge,
-- the client's special surcharges and how payroll processes a surcharge.
IF OBJECT_ID(N'dbo.tblPersonengruppe') IS NULL
CREATE TABLE dbo.tblPersonengruppe (
    Personengruppe nvarchar(50) NOT NULL PRIMARY KEY
)
GO
IF NOT EXISTS (SELECT 1 FROM dbo.tblPersonengruppe)
INSERT INTO dbo.tblPersonengruppe (Personengruppe) VALUES (N'Personal'), (N'Außer Dienst')
GO

IF OBJECT_ID(N'dbo.tblZuschlagsarten') IS NULL
CREATE TABLE dbo.tblZuschlagsarten (
    ZuschlagsArtID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Zuschlagsart nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblLohzuschlägeBesonderheiten') IS NULL
CREATE TABLE dbo.[tblLohzuschlägeBesonderheiten] (
    BesonderZuschl int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    BesonderBeschreibung nvarchar(255) NULL
)
GO

IF OBJECT_ID(N'dbo.tblLohnVerarbeitungen') IS NULL
CREATE TABLE dbo.tblLohnVerarbeitungen (
    VerarbeitID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    VerarbeitBeschreibung nvarchar(255) NULL
)
GO
