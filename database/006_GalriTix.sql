-- Tables of 006_GalriTix's start: the licence tier check (MainWindow.VersionDrive CheckVersion reads which GIS tier rows,
-- ObjectID 2147359792/93/94 = Lite/Basic/Pro, the customer holds) and the 2-second poll for update requests that
-- 011_ValtaRel writes (MainWindow Timer_CheckShellParameter).
IF OBJECT_ID(N'dbo.tblKundenObjectServer') IS NULL
CREATE TABLE dbo.tblKundenObjectServer (
    ObjectID int NOT NULL PRIMARY KEY
)
GO

IF OBJECT_ID(N'dbo.tblGISShellParameter') IS NULL
CREATE TABLE dbo.tblGISShellParameter (
    ShellParameterID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Parameter nvarchar(100) NULL,
    [Values] nvarchar(max) NULL,
    [User] nvarchar(100) NULL,
    ClientID int NULL,
    Timestamp datetime NULL
)
GO

-- Map info rows: one row per object shown on the map (own POIs, shape imports, and the Kataster, Aufträge,
-- Telematik and TelePOI rows 011_ValtaRel writes before it starts the viewer). Modul names the layer group,
-- Title the layer; ForeignKey is the object's ID in its own table (tblObject, tblAuftragserinnerung,
-- tblTeleEinsatz, tblTelePOI). Breitengrad/Laengengrad hold a point in WGS84 degrees, GPSString the vertices
-- "x,y x,y ..." of lines and polygons, Geograpy the same as geography. State: 'private' rows are deleted
-- when the viewer closes. The column order is read by position in ExportShape (ModFunctions.ExportShape: 1 KartInfoID,
-- 4 GPSString, 5 ForeignKey, 7 Breitengrad and 12 Laengengrad as ShapeExport's dblX and dblY, which MakeShape
-- reads as latitude and longitude, 15 Title, 16 Modul).
IF OBJECT_ID(N'dbo.tblGISKartenInfos') IS NULL
CREATE TABLE dbo.tblGISKartenInfos (
    ClientID int NOT NULL,
    KartInfoID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Markerinfos nvarchar(3000) NULL,
    MarkerColor nvarchar(20) NULL,
    GPSString nvarchar(max) NULL,
    ForeignKey int NULL,
    MarkerSize tinyint NULL,
    Breitengrad nvarchar(30) NULL,
    TipText nvarchar(1000) NULL,
    MarkerArt tinyint NULL,
    opacity tinyint NULL,
    [User] nvarchar(100) NULL,
    Laengengrad nvarchar(30) NULL,
    [Timestamp] datetime NULL,
    [State] nvarchar(100) NULL,
    Title nvarchar(100) NULL,
    Modul nvarchar(40) NULL,
    Geograpy geography NULL
)
GO

-- Shape import (Page_ShapeImport): the shapefile's attribute rows are bulk-copied into tblShapeImport (rebuilt
-- per file with one NVARCHAR(MAX) column per attribute, then the four cyneren ones; 011's Page_MapShapeImport the four
-- dinob ones), the map rows built from them into
-- tblKartenInfosTEMP, which is moved into tblGISKartenInfos and dropped.
IF OBJECT_ID(N'dbo.tblShapeImport') IS NULL
CREATE TABLE dbo.tblShapeImport (
    cynerenX nvarchar(max) NULL,
    cynerenY nvarchar(max) NULL,
    cynerenGeoString nvarchar(max) NULL,
    cynerenTyp nvarchar(max) NULL,
    dinobX nvarchar(max) NULL,
    dinobY nvarchar(max) NULL,
    dinobGeoString nvarchar(max) NULL,
    dinobTyp nvarchar(max) NULL
)
GO

IF OBJECT_ID(N'dbo.tblKartenInfosTEMP') IS NULL
CREATE TABLE dbo.tblKartenInfosTEMP (
    Markerinfos nvarchar(3000) NULL,
    MarkerColor nvarchar(20) NOT NULL,
    GPSString nvarchar(max) NULL,
    ForeignKey int NULL,
    ClientID int NOT NULL,
    Breitengrad nvarchar(30) NULL,
    MarkerSize tinyint NOT NULL,
    TipText nvarchar(1000) NULL,
    Laengengrad nvarchar(30) NULL,
    MarkerArt tinyint NOT NULL,
    Title nvarchar(100) NULL,
    Modul nvarchar(40) NOT NULL,
    [State] nvarchar(100) NULL,
    [Timestamp] datetime NULL,
    [User] nvarchar(100) NULL,
    opacity tinyint NULL
)
GO

-- How a Telematik Einsatz is drawn (Thread_FillStartParameter): Unterscheid 2 = tracking view (the GPS
-- points with their road section and Stramot damage text), else the plain point view.
IF OBJECT_ID(N'dbo.tblDorsatec_CynerenEinsatzmanager') IS NULL
CREATE TABLE dbo.tblDorsatec_CynerenEinsatzmanager (
    EinsatzmanagerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EinsatzNr int NOT NULL,
    ClientID int NOT NULL,
    Unterscheid int NULL
)
GO

-- Legend and pie charts: kilometres and hours per Einsatz and Einsatz type, from the first to the last GPS
-- point of each type (tblTeleGPS.KM is the running distance of the Einsatz).
IF OBJECT_ID(N'dbo.vw_TeleStatistik') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleStatistik AS
SELECT g.TeleEinsatzID, t.EinsatzTyp,
       MAX(ISNULL(g.KM, 0)) - MIN(ISNULL(g.KM, 0)) AS km,
       DATEDIFF(second, MIN(g.Zeitstempel), MAX(g.Zeitstempel)) / 3600.0 AS Std
FROM dbo.tblTeleGPS g
    INNER JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = g.TeleEinsatzTypID
GROUP BY g.TeleEinsatzID, t.EinsatzTyp')
GO

