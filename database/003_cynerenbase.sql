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

-- needed by 011 Stammdaten (E-Rechnung exportieren: the client's own business terms as seller; 003 clsEinvoice)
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

-- needed by 011 Stammdaten (Kunden, Lieferanten, Fremdgeräte, Material, the lookup tables; 003 SetValues names them)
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

IF OBJECT_ID(N'dbo.tblVerwKostenstelle') IS NULL
CREATE TABLE dbo.tblVerwKostenstelle (
    VerwKostenstID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    VerwKostenstBeschreib nvarchar(255) NULL,
    VerwKostenstCode nvarchar(50) NULL,
    Budget float NULL,
    Art int NULL,
    MandantID int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
)
GO

IF OBJECT_ID(N'dbo.Klasse') IS NULL
CREATE TABLE dbo.Klasse (
    KlasseID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NULL,
    Klasse nvarchar(255) NULL,
    Kunde nvarchar(255) NULL,
    Haushalt nvarchar(255) NULL,
    HausNr nvarchar(50) NULL,
    NKThemenID int NULL,
    Sortierung int NULL,
    IsDeleted bit NOT NULL DEFAULT (0)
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

IF OBJECT_ID(N'dbo.tblLagerart') IS NULL
CREATE TABLE dbo.tblLagerart (
    LagerArtID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    Lagerart nvarchar(100) NULL,
    Farbe nvarchar(20) NULL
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
    BetriebsID int NULL,
    VerwKostenstID int NULL,
    Kostenstelle nvarchar(50) NULL,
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
    Preis float NULL, -- internal price per hour
    txtProzente float NULL, -- surcharge in percent for the external price
    Extern float NULL, -- external price per hour
    Preishinweis nvarchar(255) NULL,
    GeräteGrID int NULL,
    Löschen bit NOT NULL DEFAULT (0),
    [User] nvarchar(100) NULL,
    [Timestamp] datetime NULL
)
GO
