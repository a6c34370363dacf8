-- 001_Planer: tables the staff planner reads when it starts (first cut; columns as the planner's SQL uses them).
-- tblFieldValue, tblCynerenClientActual and tblYear are shared with 003 and come from its schema file.

IF OBJECT_ID(N'dbo.tblFehlzeiten') IS NULL
CREATE TABLE dbo.tblFehlzeiten (
    FehlzeitenID int NOT NULL,
    ClientID int NOT NULL,
    Fehlzeiten nvarchar(100) NULL,
    Farbe int NULL,
    HexFarbe nvarchar(7) NULL,
    Kurzbez nvarchar(10) NULL,
    bookEveryDay bit NULL,
    isAntragTyp bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblKalenderdetails') IS NULL
CREATE TABLE dbo.tblKalenderdetails (
    [Date] datetime NOT NULL PRIMARY KEY,
    MonthName nvarchar(20) NULL,
    KW int NULL,
    DayName nvarchar(20) NULL,
    Feiertag nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblHolidayCalendar') IS NULL
CREATE TABLE dbo.tblHolidayCalendar (
    Bundesland nvarchar(50) NULL,
    FerienVon datetime NULL,
    FerienBis datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblUser') IS NULL
CREATE TABLE dbo.tblUser (
    UserID int NOT NULL PRIMARY KEY,
    NTUser nvarchar(100) NULL,
    LastClientID int NULL
)
GO

IF OBJECT_ID(N'dbo.tblUserObjectAccess') IS NULL
CREATE TABLE dbo.tblUserObjectAccess (
    UserID int NOT NULL,
    ObjectID nvarchar(50) NOT NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Personaldaten') IS NULL
CREATE TABLE dbo.[tbl Personaldaten] (
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Name nvarchar(100) NULL,
    Vorname nvarchar(100) NULL,
    Löschen bit NULL
)
GO

IF OBJECT_ID(N'dbo.tblPersonaldetails') IS NULL
CREATE TABLE dbo.tblPersonaldetails (
    [Pers Nr] nvarchar(20) NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    NTUser nvarchar(100) NULL,
    KolID int NULL,
    BetriebsID int NULL,
    VerwFachberID int NULL,
    Tätigkeit nvarchar(100) NULL,
    Kostenstelle nvarchar(50) NULL,
    Personengruppe nvarchar(50) NULL,
    Kommentar nvarchar(255) NULL,
    Kennzeichen nvarchar(50) NULL,
    PersSpecialSchalter nvarchar(20) NULL,
    Geburtstag datetime NULL,
    [beschäftigt seit] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tblBetriebszweige') IS NULL
CREATE TABLE dbo.tblBetriebszweige (
    BetriebsID int NOT NULL,
    ClientID int NOT NULL,
    NameVorname nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblPersonalKolonne') IS NULL
CREATE TABLE dbo.tblPersonalKolonne (
    KolID int NOT NULL,
    ClientID int NOT NULL,
    Kolonne nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblVerwFachbereiche') IS NULL
CREATE TABLE dbo.tblVerwFachbereiche (
    VerwFachberID int NOT NULL,
    ClientID int NOT NULL,
    VerwFachberBeschreib nvarchar(100) NULL
)
GO

IF OBJECT_ID(N'dbo.tblArbeitszeitTypPersNr') IS NULL
CREATE TABLE dbo.tblArbeitszeitTypPersNr (
    PersNr nvarchar(20) NOT NULL,
    Datum datetime NOT NULL,
    TypID int NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Leistungsbereiche') IS NULL
CREATE TABLE dbo.[tbl Leistungsbereiche] (
    ProbNr int NOT NULL,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    Besonderheiten int NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Nachkalkulation') IS NULL
CREATE TABLE dbo.[tbl Nachkalkulation] (
    [Blatt Nr] int NOT NULL PRIMARY KEY,
    ClientID int NOT NULL,
    [Year] int NOT NULL,
    ProbNr int NULL,
    Datum datetime NULL,
    [TimeStamp] datetime NULL
)
GO

IF OBJECT_ID(N'dbo.tbl Nachk Personal') IS NULL
CREATE TABLE dbo.[tbl Nachk Personal] (
    ID int NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Name nvarchar(20) NULL,
    Std float NULL,
    von datetime NULL,
    SchichtID int NULL
)
GO
