-- Schema of Base.db (SQLite, beside ValtaRel.exe): the local object and menu tables the shell reads
-- (menu, pages, widgets, services, tips, weather icons, Flexi columns). Mod_DBTransfer copies the tblDB* tables
-- to SQL Server as tblSQL*. Base.db is made from this file: sqlite3 Base.db < Base.sql
CREATE TABLE tblDBObject (
    DBObjectID INTEGER PRIMARY KEY,
    ObjectType TEXT,
    ObjectCodeDescription TEXT,
    ObjectMenuDescription TEXT,
    ObjectTitle TEXT,
    Flag TEXT,
    Login BOOLEAN NOT NULL DEFAULT 0,
    IsModulAccess BOOLEAN NOT NULL DEFAULT 0,
    DinobObjectID TEXT,
    HelpURL TEXT,
    CynerenObjectID INTEGER
);
CREATE TABLE tblDBObjectMenu (
    DBObjectMenuID INTEGER PRIMARY KEY,
    DBObjectMenuParentID INTEGER,
    DBObjectID INTEGER REFERENCES tblDBObject (DBObjectID),
    MenuName TEXT,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0
);
-- The customers (the start looks up the database's tblDinobClientActual.DinobKunde here and ends without it) and the
-- objects each has per client; the start copies the running customer's rows to the server (tblSQLObjectCustomer), where a
-- user's rights (tblUserObjectAccess.DBObjectCustomerID) point at them. One customer ships, holding every object for
-- the client 1001001 (given at the end of this file); another is added as a row of tblDBCustomer and rows of
-- tblDBObjectCustomer (README). CustomerID has no key to tblDBCustomer, which is not copied to the server.
-- tblDBObject.CynerenObjectID is the object's number (DinobObjectID, text like tblUserObjectAccess.ObjectID) under its new
-- name (003 GetCynerenObjectID), also set at the end.
CREATE TABLE tblDBCustomer (
    CustomerID INTEGER PRIMARY KEY,
    Customer TEXT NOT NULL
);
INSERT INTO tblDBCustomer (CustomerID, Customer) VALUES (1, 'Testkunde');
CREATE TABLE tblDBObjectCustomer (
    DBObjectCustomerID INTEGER PRIMARY KEY,
    DBObjectID INTEGER REFERENCES tblDBObject (DBObjectID),
    CustomerID INTEGER,
    ClientID INTEGER
);
CREATE TABLE tblDBObjectProperty (
    DBObjectPropertyID INTEGER PRIMARY KEY,
    DBObjectID INTEGER REFERENCES tblDBObject (DBObjectID),
    CodeDescription TEXT
);
CREATE TABLE tblDBObjectReportSettings (
    DBObjectID INTEGER PRIMARY KEY,
    MultiSelection BOOLEAN NOT NULL DEFAULT 1,
    ShowFlexiFilter BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE tblDBWidgets (
    DBWidgetID INTEGER PRIMARY KEY,
    WidgetCaption TEXT,
    PageName TEXT NOT NULL,
    MenuPosition INTEGER NOT NULL DEFAULT 0,
    DBObjectID INTEGER,
    Icon TEXT,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0,
    DefaultShowFirstTime BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE tblDBUserWidgets (
    DBUserWidgetID INTEGER PRIMARY KEY,
    UserID INTEGER NOT NULL,
    DBWidgetID INTEGER NOT NULL REFERENCES tblDBWidgets (DBWidgetID),
    WidgetCaption TEXT,
    PageName TEXT,
    MenuPosition INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE tblDBWeatherIcons (
    Code INTEGER PRIMARY KEY,
    IconPath TEXT
);
CREATE TABLE tblDBTipps (
    DBTippID INTEGER PRIMARY KEY,
    Icon TEXT,
    Title TEXT,
    SubTitle TEXT,
    ShowButton BOOLEAN NOT NULL DEFAULT 0,
    DBObjectID INTEGER,
    ButtonText TEXT,
    ButtonLink TEXT,
    Zeitstempel DATETIME,
    Show BOOLEAN NOT NULL DEFAULT 1,
    OnlyAdminMode BOOLEAN,
    OnlyBayern BOOLEAN
);
CREATE TABLE tblServices (
    Servicename TEXT PRIMARY KEY,
    ValidFrom DATETIME
);
-- Mod_Flexi.RefreshFlexiColumnsForSQL copies the rows to SQL Server reading them by position (SELECT *), so the
-- columns stand in the order it reads them.
CREATE TABLE tblFlexiColumns (
    FlexiColIDPK INTEGER PRIMARY KEY,
    ColumnName TEXT NOT NULL,
    MaxWidth REAL NOT NULL DEFAULT 0,
    OrderPosition INTEGER NOT NULL DEFAULT 0,
    Format TEXT,
    DefaultWidth REAL NOT NULL DEFAULT 100,
    Foreground TEXT,
    FlexiColumnID INTEGER NOT NULL,
    ColumnCaption TEXT,
    ColumnType TEXT,
    [Check] BOOLEAN NOT NULL DEFAULT 0,
    Show BOOLEAN NOT NULL DEFAULT 1,
    PrimaryKey BOOLEAN NOT NULL DEFAULT 0,
    Locked BOOLEAN NOT NULL DEFAULT 0,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    MinWidth REAL NOT NULL DEFAULT 0,
    FontWeight TEXT,
    FlexiSourceID INTEGER NOT NULL,
    ColumnAlignment INTEGER NOT NULL DEFAULT 0,
    FromTableName TEXT,
    [Function] TEXT,
    AllowChangeVisibility BOOLEAN NOT NULL DEFAULT 1,
    Formel TEXT,
    BUColumnID INTEGER NOT NULL DEFAULT 0
);
-- The start menu (portal); the other modules' rows come with their areas.
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (83, 'Modul', 'OpenPage(Startmenü, /ValtaRel;component/Module/Portal/Page_Portal.xaml)', 'Startmenü', 'Startmenü', 'Startmenü Portal Start', 0, 0, 83);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode)
VALUES (1, 0, 83, 'Startmenü', 1, 0);
-- Eigene Notizen: opened by MakeFunction(87, <DBObjectID of the page>) from every page's help menu and by the main
-- window's MI_OpenNotice; no menu row (GetModulName falls back to ObjectTitle 'Notizen').
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (87, 'Modul', 'OpenPage(Notizen, /ValtaRel;component/MainPage_Notizen.xaml|87)', 'Notizen', 'Notizen', 'Notizen Eigene Notizen', 0, 0, 87);
-- Master data (menu IDs 14xx): the Stammdaten folder, its pages (OpenPage(<name>, <pack path>|<DBObjectID>))
-- and the e-invoice import/export subpages (OpenChildPage(<module>, <pack path>)).
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (9, 'Modul', 'OpenPage(Personaldaten, /ValtaRel;component/Module/Stammdaten/Personaldaten/MainPage_Personaldaten.xaml|9)', 'Personaldaten', 'Personaldaten', 'Stammdaten Personaldaten', 0, 0, 9);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (18, 'Modul', 'OpenPage(Fahrzeuge und Geräte, /ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/MainPage_FahrzeugeUndGeraete.xaml|18)', 'Fahrzeuge und Geräte', 'Fahrzeuge und Geräte', 'Stammdaten Fahrzeuge und Geräte', 0, 0, 18);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (20, 'Modul', 'OpenPage(Leistungsbereiche, /ValtaRel;component/Module/Stammdaten/Leistungsbereiche/MainPage_Leistungsbereiche.xaml|20)', 'Leistungsbereiche', 'Leistungsbereiche', 'Stammdaten Leistungsbereiche', 0, 0, 20);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (21, 'Modul', 'OpenPage(Material, /ValtaRel;component/Module/Stammdaten/Material/MainPage_Material.xaml|21)', 'Material', 'Material', 'Stammdaten Material', 0, 0, 21);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (22, 'Modul', 'OpenPage(Orte, /ValtaRel;component/Module/Stammdaten/Orte/MainPage_Orte.xaml|22)', 'Orte', 'Orte', 'Stammdaten Orte', 0, 0, 22);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (23, 'Modul', 'OpenPage(Lohnzuschläge, /ValtaRel;component/Module/Stammdaten/Lohnzuschläge/MainPage_Lohnzuschläge.xaml|23)', 'Lohnzuschläge', 'Lohnzuschläge', 'Stammdaten Lohnzuschläge', 0, 0, 23);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (69, 'Modul', 'OpenPage(Lieferanten, /ValtaRel;component/Module/Stammdaten/Lieferanten/MainPage_Lieferanten.xaml|69)', 'Lieferanten', 'Lieferanten', 'Stammdaten Lieferanten', 0, 0, 69);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (70, 'Modul', 'OpenPage(Kunden, /ValtaRel;component/Module/Stammdaten/Kunden/MainPage_Kunden.xaml|70)', 'Kunden', 'Kunden', 'Stammdaten Kunden', 0, 0, 70);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (71, 'Modul', 'OpenPage(Fremdgeräte, /ValtaRel;component/Module/Stammdaten/Fremdgeraete/MainPage_Fremdgeraete.xaml|71)', 'Fremdgeräte', 'Fremdgeräte', 'Stammdaten Fremdgeräte', 0, 0, 71);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (72, 'Modul', 'OpenPage(Sachbearbeiter, /ValtaRel;component/Module/Stammdaten/Sachbearbeiter/MainPage_Sachbearbeiter.xaml|72)', 'Sachbearbeiter', 'Sachbearbeiter', 'Stammdaten Sachbearbeiter', 0, 0, 72);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (102, 'Modul', 'OpenPage(Spezialitäten, /ValtaRel;component/Module/Stammdaten/Spezialitäten/MainPage_Spezialitäten.xaml|102)', 'Spezialitäten', 'Spezialitäten', 'Stammdaten Spezialitäten', 0, 0, 102);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (104, 'Modul', 'OpenPage(Kreditorenrechnungen, /ValtaRel;component/Module/Stammdaten/Kreditorenrechnungen/MainPage_Kreditorenrechnungen.xaml|104)', 'Kreditorenrechnungen', 'Kreditorenrechnungen', 'Stammdaten Kreditorenrechnungen', 0, 0, 104);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (131, 'Modul', 'OpenPage(Kostenarten, /ValtaRel;component/Module/Stammdaten/Kostenarten/MainPage_Kostenarten.xaml|131)', 'Kostenarten', 'Kostenarten', 'Stammdaten Kostenarten', 0, 0, 131);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1400, 0, NULL, 'Stammdaten', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1401, 1400, 9, 'Personaldaten', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1402, 1400, 18, 'Fahrzeuge und Geräte', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1403, 1400, 20, 'Leistungsbereiche', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1404, 1400, 21, 'Material', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1405, 1400, 22, 'Orte', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1406, 1400, 23, 'Lohnzuschläge', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1407, 1400, 69, 'Lieferanten', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1408, 1400, 70, 'Kunden', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1409, 1400, 71, 'Fremdgeräte', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1410, 1400, 72, 'Sachbearbeiter', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1411, 1400, 102, 'Spezialitäten', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1412, 1400, 104, 'Kreditorenrechnungen', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1413, 1400, 131, 'Kostenarten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (501, 'Funktion', 'OpenChildPage(Kreditorenrechnungen, /ValtaRel;component/Module/Stammdaten/Kreditorenrechnungen/SubPage_ImportERechnung.xaml)', 'E-Rechnung importieren', 'E-Rechnung importieren', 'Stammdaten E-Rechnung XRechnung ZUGFeRD Import', 0, 0, 501);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (502, 'Funktion', 'OpenChildPage(Kunden, /ValtaRel;component/Module/Stammdaten/Kunden/SubPage_ExportERechnung.xaml)', 'E-Rechnung exportieren', 'E-Rechnung exportieren', 'Stammdaten E-Rechnung XRechnung Export', 0, 0, 502);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1414, 1400, 501, 'E-Rechnung importieren', 1, 0);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1415, 1400, 502, 'E-Rechnung exportieren', 1, 0);
-- Lookup tables of the master data: OpenChildPage functions under Stammdaten > Tabellen; 137 is also the
-- spare-parts management that MainPage_FahrzeugeUndGeraete's btnVerwErsatzteile opens.
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1420, 1400, NULL, 'Tabellen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (503, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditBetriebszweige.xaml)', 'Betriebszweige', 'Betriebszweige', 'Stammdaten Tabellen Betriebszweige', 0, 0, 503);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1421, 1420, 503, 'Betriebszweige', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (504, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditEinheiten.xaml)', 'Einheiten', 'Einheiten', 'Stammdaten Tabellen Einheiten', 0, 0, 504);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1422, 1420, 504, 'Einheiten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (505, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditKolonne.xaml)', 'Kolonnen', 'Kolonnen', 'Stammdaten Tabellen Kolonnen', 0, 0, 505);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1423, 1420, 505, 'Kolonnen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (506, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditKostenstellen.xaml)', 'Kostenstellen', 'Kostenstellen', 'Stammdaten Tabellen Kostenstellen', 0, 0, 506);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1424, 1420, 506, 'Kostenstellen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (507, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditNTUser.xaml)', 'Windows-Benutzer', 'Windows-Benutzer', 'Stammdaten Tabellen Windows-Benutzer', 0, 0, 507);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1425, 1420, 507, 'Windows-Benutzer', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (508, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Main/Pages/Page_EditWDGebiet.xaml)', 'Gebiete', 'Gebiete', 'Stammdaten Tabellen Gebiete', 0, 0, 508);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1426, 1420, 508, 'Gebiete', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (509, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Orte/SubPage_EditKlasse.xaml)', 'Klassen', 'Klassen', 'Stammdaten Tabellen Klassen', 0, 0, 509);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1427, 1420, 509, 'Klassen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (510, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_EditKraftstoffe.xaml)', 'Kraftstoffe', 'Kraftstoffe', 'Stammdaten Tabellen Kraftstoffe', 0, 0, 510);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1428, 1420, 510, 'Kraftstoffe', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (137, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_Ersatzteile.xaml)', 'Ersatzteile', 'Ersatzteile', 'Stammdaten Tabellen Ersatzteile', 0, 0, 137);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1429, 1420, 137, 'Ersatzteile', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (511, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/FahrzeugeUndGeraete/SubPage_FahrzeugeUndGeraete_Geraetegruppe.xaml)', 'Gerätegruppen', 'Gerätegruppen', 'Stammdaten Tabellen Gerätegruppen', 0, 0, 511);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1430, 1420, 511, 'Gerätegruppen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (512, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Kostenarten/SubPage_Kostenarten_Kostenstellen.xaml)', 'Kostenstellen (Kostenarten)', 'Kostenstellen (Kostenarten)', 'Stammdaten Tabellen Kostenstellen (Kostenarten)', 0, 0, 512);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1431, 1420, 512, 'Kostenstellen (Kostenarten)', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (513, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Kostenarten/SubPage_Kostenarten_Kostenträger.xaml)', 'Kostenträger', 'Kostenträger', 'Stammdaten Tabellen Kostenträger', 0, 0, 513);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1432, 1420, 513, 'Kostenträger', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (514, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Kostenarten/SubPage_Kostenarten_Sachkonten.xaml)', 'Sachkonten', 'Sachkonten', 'Stammdaten Tabellen Sachkonten', 0, 0, 514);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1433, 1420, 514, 'Sachkonten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (515, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Kunden/SubPage_Kunden_Anredetyp.xaml)', 'Anredetypen', 'Anredetypen', 'Stammdaten Tabellen Anredetypen', 0, 0, 515);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1434, 1420, 515, 'Anredetypen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (516, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Leistungsbereiche/SubPage_Leistungsbereiche_Besonderheiten.xaml)', 'Besonderheiten', 'Besonderheiten', 'Stammdaten Tabellen Besonderheiten', 0, 0, 516);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1435, 1420, 516, 'Besonderheiten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (517, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Leistungsbereiche/SubPage_Leistungsbereiche_Leistungsgruppen.xaml)', 'Leistungsgruppen', 'Leistungsgruppen', 'Stammdaten Tabellen Leistungsgruppen', 0, 0, 517);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1436, 1420, 517, 'Leistungsgruppen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (518, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Leistungsbereiche/SubPage_Leistungsbereiche_Produkte.xaml)', 'Produkte', 'Produkte', 'Stammdaten Tabellen Produkte', 0, 0, 518);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1437, 1420, 518, 'Produkte', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (519, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Notizen_Kategorie.xaml)', 'Notizkategorien', 'Notizkategorien', 'Stammdaten Tabellen Notizkategorien', 0, 0, 519);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1438, 1420, 519, 'Notizkategorien', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (520, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_Settings.xaml)', 'Personal-Einstellungen', 'Personal-Einstellungen', 'Stammdaten Tabellen Personal-Einstellungen', 0, 0, 520);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1439, 1420, 520, 'Personal-Einstellungen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (521, 'Funktion', 'OpenChildPage(Stammdaten, /ValtaRel;component/Module/Stammdaten/Spezialitäten/SubPage_Spezialitäten.xaml)', 'Spezialitäten (Gruppen)', 'Spezialitäten (Gruppen)', 'Stammdaten Tabellen Spezialitäten (Gruppen)', 0, 0, 521);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1440, 1420, 521, 'Spezialitäten (Gruppen)', 1, 0);
-- The widgets of the portal: PageName is the page below /ValtaRel;component/Widgets/.
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (1, 'Angemeldete Benutzer', 'Widget_AngemeldeteBenutzer.xaml', 1, 1, 0, 1);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (2, 'Anzahl angemeldeter Benutzer', 'Widget_AngemeldeteBenutzerAnzahl.xaml', 2, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (3, 'Auftragsübersicht', 'Widget_Auftrags_bersicht.xaml', 3, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (4, 'Aufträge', 'Widget_Auftragschart.xaml', 4, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (5, 'Auslastung', 'Widget_Auslastung.xaml', 5, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (6, 'Fahrzeugauslastung', 'Widget_Fahrzeugauslastung.xaml', 6, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (7, 'Fakturierung', 'Widget_Fakturierung.xaml', 7, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (8, 'Favoritenbilder', 'Widget_FavoritePicture.xaml', 8, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (9, 'Infocenter', 'Widget_Infocenter.xaml', 9, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (10, 'Lagerbestände', 'Widget_Lagerbestaende.xaml', 10, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (11, 'Fehlzeiten', 'Widget_PersonalFehlzeiten.xaml', 11, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (12, 'Prüftermine', 'Widget_Pr_ftermine.xaml', 12, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (13, 'Schnellauftrag', 'Widget_Schnellauftrag.xaml', 13, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (14, 'Stammdaten', 'Widget_Stammdatenuebersicht.xaml', 14, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (15, 'Tag überprüfen', 'Widget_TagUeberpruefen.xaml', 15, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (16, 'Tipps', 'Widget_Tipps.xaml', 16, 1, 0, 1);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (17, 'Urlaub und Überstunden', 'Widget_UrlaubUeberstunden.xaml', 17, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (18, 'Verlauf', 'Widget_Verlauf.xaml', 18, 1, 0, 1);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (19, 'Wetter', 'Widget_Wetter.xaml', 19, 1, 0, 1);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (20, 'Gesamtkosten', 'widget_Gesamtkosten.xaml', 20, 1, 0, 0);
INSERT INTO tblDBWidgets (DBWidgetID, WidgetCaption, PageName, MenuPosition, Visible, OnlyAdminMode, DefaultShowFirstTime) VALUES (21, 'Heatmap Leistungen', 'widget_HeatmapLeistungen.xaml', 21, 1, 0, 0);
-- Admin and settings area. MainPage_MainSettings reads tblDBAdminCommands for its admin
-- buttons; DynamicFunction is a public method of clsDynamicAdminFunctions ("Method" or "Method|Parameter").
CREATE TABLE tblDBAdminCommands (
    DBAdminCommandID INTEGER PRIMARY KEY,
    Kategorie TEXT NOT NULL,
    OrderPosition INTEGER NOT NULL DEFAULT 0,
    Title TEXT NOT NULL,
    Description TEXT,
    FieldTyp TEXT NOT NULL DEFAULT 'Button',
    Color TEXT,
    DynamicFunction TEXT,
    Visible BOOLEAN NOT NULL DEFAULT 1
);
INSERT INTO tblDBAdminCommands (DBAdminCommandID, Kategorie, OrderPosition, Title, Description, DynamicFunction) VALUES
 (1, 'Datenbank', 1, 'Statistiken aktualisieren', 'UPDATE STATISTICS auf dem SQL-Server', 'UpdateStatsSQL'),
 (2, 'Datenbank', 2, 'Indizes reorganisieren', 'Indizes der Datenbank pflegen', 'ReorganizeIndizies'),
 (3, 'Datenbank', 3, 'SQL-Skript ausführen', 'Ein SQL-Skript auf dem SQL-Server ausführen', 'ExecuteSQLScript'),
 (4, 'Datenbank', 4, 'Tabellen bearbeiten', 'Werte der Tabellen bearbeiten', 'EditTables'),
 (5, 'Datenbank', 5, 'Basis-Datenbank übertragen', 'Base.db auf den SQL-Server kopieren', 'AdminBaseDBtoMSSQL'),
 (6, 'Datenbank', 6, 'BU-Version löschen', 'tblBUVersion leeren', 'SQL_DeleteBUVersion'),
 (7, 'Datenbank', 7, 'Kalenderdetails neu berechnen', 'Kalenderdetails neu berechnen', 'SQL_RecalcKalenderdetails'),
 (8, 'Flexi', 1, 'Spalteneinstellungen zurücksetzen', 'Flexi-Spalten der Benutzer zurücksetzen', 'ResetFlexiColumnSettings'),
 (9, 'Personal', 1, 'Personalkosten neu berechnen', 'Personalkosten neu berechnen', 'Recalc_Personalkosten'),
 (10, 'Personal', 2, 'Fehlzeiten bearbeiten', 'Fehlzeiten bearbeiten', 'EditFehlzeiten'),
 (11, 'Benutzer', 1, 'Loginart TB2 setzen', 'Loginart der Benutzer setzen', 'SetLoginart_TB2'),
 (12, 'Kataster', 1, 'Katasteraufträge aktualisieren', 'Aufträge der Kataster aktualisieren', 'RefreshKatasterAufträge'),
 (13, 'Kataster', 2, 'Erste Kataster-Generation aktualisieren', 'Erste Generation der Kataster neu setzen', 'RefreshFirstKatasterGeneration'),
 (14, 'Kataster', 3, 'Katasterdaten löschen', 'Daten eines Katasters löschen', 'DeleteKatasterdaten'),
 (15, 'Kataster', 4, 'ObjectIDs suchen', 'Alle ObjectIDs der Kataster suchen', 'Kataster_FindAllObjectID'),
 (16, 'Dateien', 1, 'Bilder verkleinern', 'Bilder in den Ordnern verkleinern', 'ShrinkPicsInFolders'),
 (17, 'Dateien', 2, 'Geotyp der Bilder reparieren', 'Geotyp der Bilder reparieren', 'RepairImageGeoType'),
 (18, 'Dateien', 3, 'PWC-Downloadpfad aktualisieren', 'PWC-Downloadpfad aktualisieren', 'UpdatePWCDownloadPath'),
 (19, 'Dateien', 4, 'Tisoware-Downloadpfad aktualisieren', 'Tisoware-Downloadpfad aktualisieren', 'UpdateTisowareDownloadPath'),
 (20, 'Telematik', 1, 'Beschädigte POI-Polygone reparieren', 'POI-Polygone der Telematik reparieren', 'RepairDamagedTelePOIPolygons'),
 (21, 'System', 1, 'Arbeitsspeicher freigeben', 'Arbeitsspeicher freigeben', 'ResetRAM');
-- The release notes the settings page lists (MainSettings.Backendpfad LoadReleaseNotes), newest version first.
CREATE TABLE tblDBReleaseNotes (
    ID INTEGER PRIMARY KEY,
    Version TEXT NOT NULL,
    Notes TEXT,
    ReleaseDate DATETIME
);
-- Pages of the area: the ObjectCodeDescription runs through MakeFunction (ClsDynamicFunctions).
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID) VALUES
 (81, 'Modul', 'OpenPage(Einstellungen, /ValtaRel;component/Module/Settings/MainPage_Settings.xaml)', 'Einstellungen', 'Einstellungen', 'Einstellungen Admin', 0, 0, 81),
 (84, 'Funktion', 'OpenChildPage(Download, /ValtaRel;component/Main/Pages/Page_Download.xaml)', 'Download', 'Download', 'Download Update', 0, 0, 84),
 (129, 'Modul', 'OpenPage(Benutzerverwaltung, /ValtaRel;component/Module/Benutzerverwaltung/MainPage_Benutzerverwaltung.xaml)', 'Benutzerverwaltung', 'Benutzerverwaltung', 'Benutzer Gruppen Rechte', 0, 0, 129),
 (166, 'Funktion', 'OpenChildPage(Mandanteninfos, /ValtaRel;component/Module/Settings/SubPage_Settings_Mandanteninfos.xaml)', 'Mandanteninfos', 'Mandanteninfos', 'Mandant', 0, 0, 166),
 (1601, 'Modul', 'OpenPage(Benutzerberichte, /ValtaRel;component/Module/Admin/MainPage_Benutzerberichte.xaml)', 'Benutzerberichte', 'Benutzerberichte', 'Berichte', 0, 0, 1601),
 (1602, 'Modul', 'OpenPage(Benutzerprotokoll, /ValtaRel;component/Module/Admin/MainPage_Admin_UserLog.xaml)', 'Benutzerprotokoll', 'Benutzerprotokoll', 'Admin Log', 0, 0, 1602),
 (1603, 'Modul', 'OpenPage(Eigene POIs, /ValtaRel;component/Module/Admin/MainPage_Admin_POI.xaml)', 'Eigene POIs', 'Eigene POIs', 'Admin POI', 0, 0, 1603),
 (1604, 'Modul', 'OpenPage(Berichte, /ValtaRel;component/Main/Pages/Page_ReportFlexi.xaml)', 'Berichte', 'Berichte', 'Berichte Flexi', 0, 0, 1604);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES
 (1600, 0, NULL, 'Verwaltung', 1, 0),
 (1601, 1600, 81, 'Einstellungen', 1, 0),
 (1602, 1600, 129, 'Benutzerverwaltung', 1, 0),
 (1603, 1600, 1601, 'Benutzerberichte', 1, 0),
 (1604, 1600, 1604, 'Berichte', 1, 0),
 (1605, 1600, 1602, 'Benutzerprotokoll', 1, 1),
 (1606, 1600, 1603, 'Eigene POIs', 1, 1);
-- Verwaltung's "Datenbanksicherung" (MainWindow MI_DatabaseBackup: MakeFunction(8)): ClsDynamicFunctions.BackupDatabase.
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (8, 'Funktion', 'BackupDatabase', 'Datenbanksicherung', 'Datenbanksicherung', 'Datenbank Sicherung Backup', 0, 0, 8);
-- Reports of Page_ReportFlexi: rows with ParentID 0 are the categories, the others the reports in them
-- (DBObjectID_Report: the report run by EvtaTix, DBObjectID_Modul: its module, FlexiSourceID: the Flexi grid of
-- its records, PreviewPicture: the URI of a preview). Category 10 lists every report, 11 the user's favourites
-- (tblDBUserFavReports on the server).
CREATE TABLE tblDBReports (
    DBReportID INTEGER PRIMARY KEY,
    ParentID INTEGER NOT NULL DEFAULT 0,
    Name TEXT NOT NULL,
    Description TEXT,
    Icon TEXT,
    PreviewPicture TEXT,
    DBObjectID_Report INTEGER NOT NULL DEFAULT 0,
    DBObjectID_Modul INTEGER NOT NULL DEFAULT 0,
    FlexiSourceID INTEGER NOT NULL DEFAULT 0,
    Position INTEGER NOT NULL DEFAULT 0,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0
);
INSERT INTO tblDBReports (DBReportID, ParentID, Name, Position) VALUES (10, 0, 'Alle Berichte', 1), (11, 0, 'Favoriten', 2);
-- The tables Mod_DBTransfer.BaseDBtoMSSQL copies to the server at every start (beside tblDBObjectMenu), each made
-- there from its definition here (tblDB… becomes tblSQL…). The modules a customer can license; no licence rows.
CREATE TABLE tblDBLicenceModul (
    DBLicenceModulID INTEGER PRIMARY KEY,
    DBLicenceModul TEXT NOT NULL
);
-- The import/export interfaces (as in 012's Base.db, which ZalneLix reads).
CREATE TABLE tblDBSchnittstellen (
    SchnittstellenID INTEGER PRIMARY KEY,
    Bezeichnung TEXT NOT NULL,
    Pfad TEXT,
    Format TEXT,
    Spaltentitel BOOLEAN NOT NULL DEFAULT 0,
    Trenner TEXT,
    Export BOOLEAN NOT NULL DEFAULT 0,
    DatenreihenBeginn INTEGER NOT NULL DEFAULT 0,
    EncodingType TEXT NOT NULL DEFAULT 'DEFAULT',
    DatenreihenEndeMinus INTEGER NOT NULL DEFAULT 0,
    SpalteDatumArchivierung INTEGER NOT NULL DEFAULT -1,
    Typ TEXT NOT NULL DEFAULT '',
    Art TEXT NOT NULL DEFAULT 'Import',
    Source_QueryToText TEXT,
    Source_QueryToSchnittjournal TEXT,
    Source_QueryToCheck TEXT,
    DeleteSourceFileAfterSave BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE tblDBSchnittstellenDetail (
    SchnittstellenDetailID INTEGER PRIMARY KEY,
    SchnittstellenID INTEGER NOT NULL REFERENCES tblDBSchnittstellen (SchnittstellenID),
    ColumnID INTEGER,
    Position INTEGER NOT NULL,
    anlegen BOOLEAN,
    ColumnIDVerbindung INTEGER,
    ZusammengesetzteSpalten INTEGER,
    Pflichtfeld BOOLEAN,
    ColumnIDVerbindungView TEXT,
    FehlerIgnorieren BOOLEAN,
    SuchenErsetzen TEXT,
    Duplikatsprüfung BOOLEAN,
    Sonderfeld BOOLEAN,
    SkipWhenEmpty BOOLEAN,
    Format TEXT,
    ParentSuchfeld TEXT,
    ParentRueckgabefeld TEXT
);
-- The objects of a customer; only the rows of the running customer (CynerenKunde) are copied.
CREATE TABLE tblDBCynerenKundenObject (
    CynerenKundenObjectID INTEGER PRIMARY KEY,
    CynerenKunde TEXT NOT NULL,
    DBObjectID INTEGER,
    TestEnde DATETIME
);
-- E-invoice lookups: the business terms (BT) under their groups (BG), and the ISO 6523 ICD codes.
CREATE TABLE tbl_Invoice_businessTermsRecrusiv (
    businessTermID INTEGER PRIMARY KEY,
    businessTerm TEXT NOT NULL,
    parentBusinessTerm TEXT
);
CREATE TABLE tbl_Invoice_Iso_6523_ICD_list (
    ICDID INTEGER PRIMARY KEY,
    ICD TEXT NOT NULL,
    Bezeichnung TEXT
);
-- Operations (menu IDs 15xx): the Betrieb folder and its pages (OpenPage(<name>, <pack path>|<DBObjectID>)),
-- each with the DBObjectID its page passes to clsMainPagePropertys (96: Enumeratoren.dinobTable.PWC).
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1500, 0, NULL, 'Betrieb', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (67, 'Modul', 'OpenPage(Auftragsmanager, /ValtaRel;component/MainPage_Auftragsmanager.xaml|67)', 'Auftragsmanager', 'Auftragsmanager', 'Betrieb Auftragsmanager', 0, 0, 67);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1501, 1500, 67, 'Auftragsmanager', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (1, 'Modul', 'OpenPage(Ressourcenmanager, /ValtaRel;component/MainPage_Ressourcenmanager.xaml|1)', 'Ressourcenmanager', 'Ressourcenmanager', 'Betrieb Ressourcenmanager', 0, 0, 1);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1502, 1500, 1, 'Ressourcenmanager', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (106, 'Modul', 'OpenPage(Ressourcen buchen, /ValtaRel;component/MainPage_Ressourcenmanager2.xaml|106)', 'Ressourcen buchen', 'Ressourcen buchen', 'Betrieb Ressourcen buchen', 0, 0, 106);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1503, 1500, 106, 'Ressourcen buchen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (10, 'Modul', 'OpenPage(Leistungserfassung, /ValtaRel;component/MainPage_Leistungserfassung.xaml|10)', 'Leistungserfassung', 'Leistungserfassung', 'Betrieb Leistungserfassung', 0, 0, 10);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1504, 1500, 10, 'Leistungserfassung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (97, 'Modul', 'OpenPage(Bestandszuweisung, /ValtaRel;component/MainPage_Bestandszuweisung.xaml|97)', 'Bestandszuweisung', 'Bestandszuweisung', 'Betrieb Bestandszuweisung', 0, 0, 97);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1505, 1500, 97, 'Bestandszuweisung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (82, 'Modul', 'OpenPage(Grünflächenmanager, /ValtaRel;component/MainPage_Gr_nfl_chenmanager.xaml|82)', 'Grünflächenmanager', 'Grünflächenmanager', 'Betrieb Grünflächenmanager', 0, 0, 82);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1506, 1500, 82, 'Grünflächenmanager', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (96, 'Modul', 'OpenPage(PWC, /ValtaRel;component/MainPage_PWC.xaml|96)', 'PWC', 'PWC', 'Betrieb PWC', 0, 0, 96);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1507, 1500, 96, 'PWC', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (100, 'Modul', 'OpenPage(Dokumentenmanager, /ValtaRel;component/MainPage_Dokumentenmanager.xaml|100)', 'Dokumentenmanager', 'Dokumentenmanager', 'Betrieb Dokumentenmanager', 0, 0, 100);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1508, 1500, 100, 'Dokumentenmanager', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (76, 'Modul', 'OpenPage(Infocenter, /ValtaRel;component/MainPage_Infocenter.xaml|76)', 'Infocenter', 'Infocenter', 'Betrieb Infocenter', 0, 0, 76);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1509, 1500, 76, 'Infocenter', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (132, 'Modul', 'OpenPage(Prüftermine, /ValtaRel;component/MainPage_Prueftermine.xaml|132)', 'Prüftermine', 'Prüftermine', 'Betrieb Prüftermine', 0, 0, 132);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1510, 1500, 132, 'Prüftermine', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (94, 'Modul', 'OpenPage(Unfälle, /ValtaRel;component/MainPage_Unfaelle.xaml|94)', 'Unfälle', 'Unfälle', 'Betrieb Unfälle', 0, 0, 94);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1511, 1500, 94, 'Unfälle', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (125, 'Modul', 'OpenPage(Unfalldokumentation, /ValtaRel;component/MainPage_Unfalldokumentation.xaml|125)', 'Unfalldokumentation', 'Unfalldokumentation', 'Betrieb Unfalldokumentation', 0, 0, 125);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1512, 1500, 125, 'Unfalldokumentation', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (65, 'Modul', 'OpenPage(Fahrzeugortung, /ValtaRel;component/MainPage_Fahrzeugortung.xaml|65)', 'Fahrzeugortung', 'Fahrzeugortung', 'Betrieb Fahrzeugortung', 0, 0, 65);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1513, 1500, 65, 'Fahrzeugortung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (169, 'Modul', 'OpenPage(Schadenmanager, /ValtaRel;component/MainPage_Schadenmanager.xaml|169)', 'Schadenmanager', 'Schadenmanager', 'Betrieb Schadenmanager', 0, 0, 169);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1514, 1500, 169, 'Schadenmanager', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (95, 'Modul', 'OpenPage(Schadkatalog, /ValtaRel;component/MainPage_Schadkatalog.xaml|95)', 'Schadkatalog', 'Schadkatalog', 'Betrieb Schadkatalog', 0, 0, 95);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1515, 1500, 95, 'Schadkatalog', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (79, 'Modul', 'OpenPage(Straßenzuweisung, /ValtaRel;component/MainPage_Strassenzuweisung.xaml|79)', 'Straßenzuweisung', 'Straßenzuweisung', 'Betrieb Straßenzuweisung', 0, 0, 79);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1516, 1500, 79, 'Straßenzuweisung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (98, 'Modul', 'OpenPage(Tourenzuweisung, /ValtaRel;component/Module/Stammdaten/Tourenzuweisung/MainPage_Tourenzuweisung.xaml|98)', 'Tourenzuweisung', 'Tourenzuweisung', 'Betrieb Tourenzuweisung', 0, 0, 98);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1517, 1500, 98, 'Tourenzuweisung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (159, 'Modul', 'OpenPage(Kartenexplorer, /ValtaRel;component/MainPage_Kartenexplorer.xaml|159)', 'Kartenexplorer', 'Kartenexplorer', 'Betrieb Kartenexplorer', 0, 0, 159);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1518, 1500, 159, 'Kartenexplorer', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (185, 'Modul', 'OpenPage(Aufmaßübersicht, /ValtaRel;component/MainPage_Aufma__bersicht.xaml|185)', 'Aufmaßübersicht', 'Aufmaßübersicht', 'Betrieb Aufmaßübersicht', 0, 0, 185);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1519, 1500, 185, 'Aufmaßübersicht', 1, 0);
-- The planning pages in the Betrieb > Planen folder, each with the DBObjectID that UC_PlanerGrid switches on.
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1520, 1500, NULL, 'Planen', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (121, 'Modul', 'OpenPage(Arbeitszeiten, /ValtaRel;component/MainPage_Arbeitszeiten.xaml|121)', 'Arbeitszeiten', 'Arbeitszeiten', 'Betrieb Planen Arbeitszeiten', 0, 0, 121);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1521, 1520, 121, 'Arbeitszeiten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (130, 'Modul', 'OpenPage(Rahmenarbeitszeiten, /ValtaRel;component/MainPage_Rahmenarbeitszeiten.xaml|130)', 'Rahmenarbeitszeiten', 'Rahmenarbeitszeiten', 'Betrieb Planen Rahmenarbeitszeiten', 0, 0, 130);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1522, 1520, 130, 'Rahmenarbeitszeiten', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (122, 'Modul', 'OpenPage(Antragsplanung, /ValtaRel;component/MainPage_Antragsplanung.xaml|122)', 'Antragsplanung', 'Antragsplanung', 'Betrieb Planen Antragsplanung', 0, 0, 122);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1523, 1520, 122, 'Antragsplanung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (120, 'Modul', 'OpenPage(Schichtplanung, /ValtaRel;component/MainPage_Schichtplanung.xaml|120)', 'Schichtplanung', 'Schichtplanung', 'Betrieb Planen Schichtplanung', 0, 0, 120);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1524, 1520, 120, 'Schichtplanung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (77, 'Modul', 'OpenPage(Personalplanung, /ValtaRel;component/MainPage_Personalplanung.xaml|77)', 'Personalplanung', 'Personalplanung', 'Betrieb Planen Personalplanung', 0, 0, 77);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1525, 1520, 77, 'Personalplanung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (101, 'Modul', 'OpenPage(Zeiterfassung, /ValtaRel;component/MainPage_Zeiterfassung.xaml|101)', 'Zeiterfassung', 'Zeiterfassung', 'Betrieb Planen Zeiterfassung', 0, 0, 101);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1526, 1520, 101, 'Zeiterfassung', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (197, 'Modul', 'OpenPage(Urlaub und Überstunden, /ValtaRel;component/MainPage_Urlaub_berstunden.xaml|197)', 'Urlaub und Überstunden', 'Urlaub und Überstunden', 'Betrieb Planen Urlaub und Überstunden', 0, 0, 197);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1527, 1520, 197, 'Urlaub und Überstunden', 1, 0);
-- PZE correction requests (tblPZEKorrektur): MainPage_PZE_Korrekturantrag registers itself as DBObjectID 154 and closes
-- through the lock screen, so it is an OpenChildPage function.
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (154, 'Funktion', 'OpenChildPage(PZE-Korrekturanträge, /ValtaRel;component/MainPage_PZE_Korrekturantrag.xaml)', 'PZE-Korrekturanträge', 'PZE-Korrekturanträge', 'Betrieb Planen PZE Korrektur', 0, 0, 154);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1528, 1520, 154, 'PZE-Korrekturanträge', 1, 0);
-- Master data: the Flexi grids' sources (tblFlexiSource, run on SQL Server after @ClientID, @Year, @UserID
-- and @DBObjectID are replaced; DeletedSource for the deactivated rows), their columns (tblFlexiColumns, the key
-- column marked PrimaryKey), the supplementary sources and context menus of a grid, the Excel export layouts and
-- the business-term texts of the e-invoice export.
CREATE TABLE tblFlexiSource (
    FlexiSourceID INTEGER PRIMARY KEY,
    Modul TEXT,
    Source TEXT,
    DeletedSource TEXT,
    SourceFromSP BOOLEAN NOT NULL DEFAULT 0,
    TableOrView TEXT -- SubPage_AdminResetFlexiColumns: the view of a Kataster source (its client's number in the name)
);
CREATE TABLE tblFlexiSourceZusatz (
    FlexiSourceZusatzID INTEGER PRIMARY KEY,
    FlexiSourceID INTEGER NOT NULL REFERENCES tblFlexiSource (FlexiSourceID),
    Title TEXT,
    Source TEXT
);
CREATE TABLE tblFlexiContextMenu (
    FlexiContextMenuID INTEGER PRIMARY KEY,
    FlexiSourceID INTEGER NOT NULL,
    MenuName TEXT,
    [Function] TEXT,
    Separator BOOLEAN NOT NULL DEFAULT 0,
    MenuPosition INTEGER NOT NULL DEFAULT 0,
    MenuParentID INTEGER NOT NULL DEFAULT 0,
    Icon TEXT,
    DBObjectID INTEGER,
    OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0,
    ShowWhenDeletedSource BOOLEAN NOT NULL DEFAULT 1,
    ShowWhenFlexiSource BOOLEAN NOT NULL DEFAULT 1,
    ShowWhenFlexiZusatzSource BOOLEAN NOT NULL DEFAULT 1,
    ShowWhenMerkliste BOOLEAN NOT NULL DEFAULT 1,
    CheckModulAccess BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE tblDBExcelSource (
    ExcelSourceID INTEGER PRIMARY KEY,
    DBObjectID INTEGER NOT NULL,
    OrderPosition INTEGER NOT NULL DEFAULT 0,
    Source TEXT NOT NULL,
    Überschrift TEXT,
    RegisterName TEXT NOT NULL,
    FixiertColumn INTEGER
);
CREATE TABLE tblDBExcelColumns (
    ExcelColumnID INTEGER PRIMARY KEY,
    ExcelSourceID INTEGER NOT NULL REFERENCES tblDBExcelSource (ExcelSourceID),
    ColumnName TEXT NOT NULL,
    ColumnCaption TEXT,
    DefaultWidth REAL NOT NULL DEFAULT 100,
    OrderPosition INTEGER NOT NULL DEFAULT 0,
    ColumnType TEXT,
    ColumnAlignment INTEGER NOT NULL DEFAULT 0,
    Format TEXT,
    Spaltenformel TEXT,
    Spaltenformelkommentar TEXT,
    Zellenformel TEXT,
    Spaltenkommentar TEXT,
    Visible BOOLEAN NOT NULL DEFAULT 1
);
CREATE TABLE tblDBBusinessTerms (
    BusinessTerm TEXT PRIMARY KEY,
    Ausgabe TEXT NOT NULL
);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (4, 'Personaldaten', 'SELECT * FROM vw_PersonaldatenStammdaten WHERE ClientID=@ClientID AND Year=@Year AND Löschen=0 ORDER BY Name, Vorname', 'SELECT * FROM vw_PersonaldatenStammdaten WHERE ClientID=@ClientID AND Year=@Year AND Löschen=1 ORDER BY Name, Vorname', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (401, 4, 'PersID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (402, 4, 'PersNr', 'Pers.-Nr.', 'Text', 2, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (403, 4, 'Name', 'Name', 'Text', 3, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (404, 4, 'Vorname', 'Vorname', 'Text', 4, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (405, 4, 'Personengruppe', 'Personengruppe', 'Text', 5, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (406, 4, 'Euro', 'Preis', 'Währung', 6, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (5, 'Fahrzeuge und Geräte', 'SELECT * FROM vw_FahrzeugundGeräte WHERE ClientID=@ClientID AND Year=@Year AND Löschen=0 ORDER BY Kennzeichen', 'SELECT * FROM vw_FahrzeugundGeräte WHERE ClientID=@ClientID AND Year=@Year AND Löschen=1 ORDER BY Kennzeichen', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (501, 5, 'FuGID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (502, 5, 'Kennzeichen', 'Kennzeichen', 'Text', 2, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (503, 5, 'Fahrzeugbeschreibung', 'Beschreibung', 'Text', 3, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (504, 5, 'Gerätegruppe', 'Gerätegruppe', 'Text', 4, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (505, 5, 'Preis', 'Preis intern', 'Währung', 5, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (506, 5, 'Extern', 'Preis extern', 'Währung', 6, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (8, 'Leistungsbereiche', 'SELECT * FROM [tbl Leistungsbereiche] WHERE ClientID=@ClientID AND Year=@Year AND IsDeleted=0 ORDER BY ProbNr', 'SELECT * FROM [tbl Leistungsbereiche] WHERE ClientID=@ClientID AND Year=@Year AND IsDeleted=1 ORDER BY ProbNr', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (801, 8, 'LBID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (802, 8, 'ProbNr', 'Nr.', 'Zahl', 2, 60, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (803, 8, 'Leistungsbereich', 'Leistungsbereich', 'Text', 3, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (804, 8, 'Budget', 'Budget', 'Währung', 4, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (9, 'Material', 'SELECT * FROM tblMaterial WHERE ClientID=@ClientID AND [Delete]=0 ORDER BY Material', 'SELECT * FROM tblMaterial WHERE ClientID=@ClientID AND [Delete]=1 ORDER BY Material', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (901, 9, 'TBID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (902, 9, 'Material', 'Material', 'Text', 2, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (903, 9, 'Artikelnummer', 'Artikelnummer', 'Text', 3, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (904, 9, 'Einheit', 'Einheit', 'Text', 4, 60, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (905, 9, 'Euro', 'Preis netto', 'Währung', 5, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (906, 9, 'BruttoEuro', 'Preis brutto', 'Währung', 6, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (10, 'Orte', 'SELECT * FROM [tbl NK Abschnitte] WHERE ClientID=@ClientID AND IsDeleted=0 ORDER BY Abschnitt', 'SELECT * FROM [tbl NK Abschnitte] WHERE ClientID=@ClientID AND IsDeleted=1 ORDER BY Abschnitt', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (10001, 10, 'NKAbschnittID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (10002, 10, 'Abschnitt', 'Abschnitt', 'Text', 2, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (10003, 10, 'Klasse', 'Klasse', 'Text', 3, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (10004, 10, 'Menge', 'Menge', 'Zahl', 4, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (11, 'Lohnzuschläge', 'SELECT * FROM tblLohnzuschläge WHERE ClientID=@ClientID AND Year=@Year ORDER BY Lohnzuschlag', NULL, 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (1101, 11, 'LohnzuschlagID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (1102, 11, 'Lohnzuschlag', 'Lohnzuschlag', 'Text', 2, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1103, 11, 'Verarbeitung', 'Verarbeitung', 'Zahl', 3, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (14, 'Kunden', 'SELECT * FROM tblKunden WHERE ClientID=@ClientID AND IsDeleted=0 ORDER BY Name', 'SELECT * FROM tblKunden WHERE ClientID=@ClientID AND IsDeleted=1 ORDER BY Name', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (1401, 14, 'Kundennummer', 'Kd.-Nr.', 'Zahl', 1, 60, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (1402, 14, 'Name', 'Name', 'Text', 2, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1403, 14, 'Straße', 'Straße', 'Text', 3, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1404, 14, 'PLZ und Ort', 'PLZ und Ort', 'Text', 4, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1405, 14, 'Telefon', 'Telefon', 'Text', 5, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1406, 14, 'Mail', 'Mail', 'Text', 6, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1407, 14, 'Debitor', 'Debitor', 'Text', 7, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (15, 'Lieferanten', 'SELECT * FROM tblLieferanten WHERE ClientID=@ClientID AND isdeleted=0 ORDER BY NameVorname', 'SELECT * FROM tblLieferanten WHERE ClientID=@ClientID AND isdeleted=1 ORDER BY NameVorname', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (1501, 15, 'LieferantJD', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (1502, 15, 'NameVorname', 'Name', 'Text', 2, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1503, 15, 'Straße', 'Straße', 'Text', 3, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1504, 15, 'PLZ', 'PLZ', 'Text', 4, 60, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1505, 15, 'Ort', 'Ort', 'Text', 5, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1506, 15, 'Tel', 'Telefon', 'Text', 6, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1507, 15, 'Kreditor', 'Kreditor', 'Text', 7, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (16, 'Fremdgeräte', 'SELECT * FROM tblFremdgeräte WHERE ClientID=@ClientID AND Year=@Year AND isdeleted=0 ORDER BY Kennzeichen', 'SELECT * FROM tblFremdgeräte WHERE ClientID=@ClientID AND Year=@Year AND isdeleted=1 ORDER BY Kennzeichen', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (1601, 16, 'IDFremd', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (1602, 16, 'Kennzeichen', 'Kennzeichen', 'Text', 2, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1603, 16, 'Fahrzeugbeschreibung', 'Beschreibung', 'Text', 3, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1604, 16, 'JAP', 'Einheit', 'Text', 4, 60, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1605, 16, 'Preis', 'Preis', 'Währung', 5, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (17, 'Sachbearbeiter', 'SELECT * FROM tblSachbearbeiter WHERE ClientID=@ClientID AND isdeleted=0 ORDER BY Name', 'SELECT * FROM tblSachbearbeiter WHERE ClientID=@ClientID AND isdeleted=1 ORDER BY Name', 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (1701, 17, 'BearbeiterID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (1702, 17, 'Anrede', 'Anrede', 'Text', 2, 80, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1703, 17, 'Name', 'Name', 'Text', 3, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1704, 17, 'Telefon', 'Telefon', 'Text', 4, 100, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (1705, 17, 'Mail', 'Mail', 'Text', 5, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (32, 'Spezialitäten', 'SELECT f.FzErsatzDetID, f.ClientID, f.Kennzeichen, f.Datum, f.Besonderheiten, f.FzErsatzDetail, g.Ersatzteilgruppe, d.Langtext, d.ArtNr FROM tblFahrzeugeErsatzteile f INNER JOIN tblErsatzteilDetails d ON d.ErsatzDetID = f.FzErsatzDetail INNER JOIN tblErsatzteilGruppe g ON g.ErsatzGrID = d.ErsatzGrID WHERE f.ClientID=@ClientID ORDER BY f.Kennzeichen', NULL, 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (3201, 32, 'FzErsatzDetID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (3202, 32, 'Kennzeichen', 'Kennzeichen / Pers.-Nr.', 'Text', 2, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3203, 32, 'Ersatzteilgruppe', 'Gruppe', 'Text', 3, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3204, 32, 'Langtext', 'Spezialität', 'Text', 4, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3205, 32, 'Datum', 'Datum', 'Datum', 5, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (34, 'Kreditorenrechnungen', 'SELECT r.*, l.NameVorname AS Lieferant FROM tblRechnungen r LEFT JOIN tblLieferanten l ON l.LieferantJD = r.LieferantJD WHERE r.ClientID=@ClientID AND r.Year=@Year ORDER BY r.Datum DESC', NULL, 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (3401, 34, 'RechnID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (3402, 34, 'Datum', 'Datum', 'Datum', 2, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3403, 34, 'Lieferant', 'Lieferant', 'Text', 3, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3404, 34, 'FremdID', 'Rechnungsnr.', 'Text', 4, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3405, 34, 'Artikel', 'Artikel', 'Text', 5, 200, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3406, 34, 'Preis', 'Netto', 'Währung', 6, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (3407, 34, 'Art', 'Art', 'Text', 7, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (43, 'E-Rechnung (Export)', 'SELECT a.AbrechnID, a.RechnNr, a.Datum, k.Name AS Kunde, a.Netto, a.ExImport FROM tblAbrechnDaten a INNER JOIN tblKunden k ON k.Kundennummer = a.Kundennummer WHERE a.ClientID=@ClientID AND a.Year=@Year ORDER BY a.Datum DESC', NULL, 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (4301, 43, 'AbrechnID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (4302, 43, 'RechnNr', 'Rechnungsnr.', 'Text', 2, 120, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (4303, 43, 'Datum', 'Datum', 'Datum', 3, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (4304, 43, 'Kunde', 'Kunde', 'Text', 4, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (4305, 43, 'Netto', 'Netto', 'Währung', 5, 90, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source, DeletedSource, SourceFromSP) VALUES (44, 'Lieferant wählen', 'SELECT LieferantJD AS ID, NameVorname, PLZ, Ort FROM tblLieferanten WHERE ClientID=@ClientID AND isdeleted=0 ORDER BY NameVorname', NULL, 0);
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, MinWidth, MaxWidth, PrimaryKey, ColumnAlignment, Format, Foreground, FontWeight, FromTableName, [Function], Formel, BUColumnID) VALUES
 (4401, 44, 'ID', 'ID', 'Zahl', 1, 50, 30, 400, 1, 0, '', '', '', '', '', '', 0),
 (4402, 44, 'NameVorname', 'Lieferant', 'Text', 2, 250, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (4403, 44, 'PLZ', 'PLZ', 'Text', 3, 60, 30, 400, 0, 0, '', '', '', '', '', '', 0),
 (4404, 44, 'Ort', 'Ort', 'Text', 4, 150, 30, 400, 0, 0, '', '', '', '', '', '', 0);
INSERT INTO tblDBBusinessTerms (BusinessTerm, Ausgabe) VALUES
 ('BT-1', 'Rechnungsnummer'),
 ('BT-2', 'Rechnungsdatum'),
 ('BT-10', 'Leitweg-ID (Käuferreferenz) des Kunden'),
 ('BT-27', 'Name des Verkäufers (Mandanteninfos)'),
 ('BT-31', 'Umsatzsteuer-ID des Verkäufers (Mandanteninfos)'),
 ('BT-35', 'Straße des Verkäufers (Mandanteninfos)'),
 ('BT-37', 'Ort des Verkäufers (Mandanteninfos)'),
 ('BT-38', 'PLZ des Verkäufers (Mandanteninfos)'),
 ('BT-44', 'Name des Kunden'),
 ('BT-50', 'Straße des Kunden'),
 ('BT-52', 'Ort des Kunden'),
 ('BT-53', 'PLZ des Kunden'),
 ('BT-84', 'IBAN des Verkäufers (Mandanteninfos)');

-- Operations: the grid sources of the Betrieb pages, and the telematics (64 Telematik, 73
-- Streckenkontrolle: MainPage_Einsatzmanager) and object register (MainPage_Kataster, opened by its menu name
-- "Kataster-<register>") pages in the Betrieb menu.
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (2, 'Auftragsmanager', 'SELECT * FROM [vw_Aufträge_ohne_Prüftermine_Berechtigt] WHERE ClientID=@ClientID ORDER BY AuftragsErinnID DESC');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (2001, 2, 'AuftragsErinnID', 'Nr.', 'Zahl', 1, 60, 1),
 (2002, 2, 'Auftrag', 'Auftrag', 'Text', 2, 250, 0),
 (2003, 2, 'Auftragsstatus', 'Status', 'Text', 3, 100, 0),
 (2004, 2, 'AuftrKategorie', 'Kategorie', 'Text', 4, 100, 0),
 (2005, 2, 'MerkDatum', 'Merkdatum', 'Datum', 5, 90, 0),
 (2006, 2, 'ErledigtAm', 'Erledigt am', 'Datum', 6, 90, 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (1, 'Ressourcenmanager', 'SELECT * FROM tmptblFreieLagerausgabe ORDER BY RealDate DESC'),
 (35, 'Ressourcen buchen', 'SELECT tblfreieLagerausgabe.*, CASE WHEN tblfreieLagerausgabe.Material IS NOT NULL THEN ''Material'' WHEN tblfreieLagerausgabe.Kennzeichen IS NOT NULL THEN ''Fahrzeuge'' ELSE ''Artikel'' END AS ResKat, COALESCE(tblfreieLagerausgabe.Material, tblfreieLagerausgabe.Kennzeichen, tblfreieLagerausgabe.Artikel) AS Ressource, tblfreieLagerausgabe.Menge * tblfreieLagerausgabe.EPreis AS Gesamt, tblfreieLagerausgabe.Auftrag AS AuftragsErinnID, CASE WHEN b.FreieLagerID IS NULL THEN ''Nein'' ELSE ''Ja'' END AS Abgerechnet FROM tblfreieLagerausgabe LEFT JOIN (SELECT DISTINCT FreieLagerID FROM tblAbrechnBerichte) b ON b.FreieLagerID = tblfreieLagerausgabe.FreieLagerID WHERE tblfreieLagerausgabe.ClientID=@ClientID AND tblfreieLagerausgabe.[Year]=@Year ORDER BY tblfreieLagerausgabe.Datum DESC');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (1001, 1, 'FreieLagerID', 'Nr.', 'Zahl', 1, 60, 1),
 (1002, 1, 'DatDate', 'Datum', 'Text', 2, 90, 0),
 (1003, 1, 'Ressource', 'Ressource', 'Text', 3, 200, 0),
 (1004, 1, 'Menge', 'Menge', 'Zahl', 4, 70, 0),
 (1005, 1, 'Einheit', 'Einheit', 'Text', 5, 60, 0),
 (1006, 1, 'EPreis', 'E-Preis', 'Zahl', 6, 70, 0),
 (1007, 1, 'Kostenträger', 'Kostenträger', 'Text', 7, 100, 0),
 (1008, 1, 'Kostenstelle', 'Kostenstelle', 'Text', 8, 100, 0),
 (1009, 1, 'blockedFlag', 'blockedFlag', 'Text', 9, 50, 0),
 (35001, 35, 'FreieLagerID', 'Nr.', 'Zahl', 1, 60, 1),
 (35002, 35, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (35003, 35, 'ResKat', 'Art', 'Text', 3, 80, 0),
 (35004, 35, 'Ressource', 'Ressource', 'Text', 4, 200, 0),
 (35005, 35, 'Menge', 'Menge', 'Zahl', 5, 70, 0),
 (35006, 35, 'EPreis', 'E-Preis', 'Zahl', 6, 70, 0),
 (35007, 35, 'Gesamt', 'Gesamt', 'Zahl', 7, 80, 0),
 (35008, 35, 'Abgerechnet', 'Abgerechnet', 'Text', 8, 70, 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (49, 'PWC', 'SELECT * FROM vw_PZEZeiten WHERE ClientID=@ClientID ORDER BY PZEDatum DESC'),
 (7, 'Leistungserfassung', 'SELECT [tbl Nachkalkulation].*, l.Leistungsbereich FROM [tbl Nachkalkulation] LEFT JOIN [tbl Leistungsbereiche] l ON l.ProbNr = [tbl Nachkalkulation].ProbNr AND l.ClientID = [tbl Nachkalkulation].ClientID AND l.[Year] = [tbl Nachkalkulation].[Year] WHERE [tbl Nachkalkulation].ClientID=@ClientID AND [tbl Nachkalkulation].[Year]=@Year ORDER BY [tbl Nachkalkulation].Datum DESC');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (49001, 49, 'ID', 'ID', 'Zahl', 1, 60, 1),
 (49002, 49, 'Pers Nr', 'Pers.-Nr.', 'Text', 2, 70, 0),
 (49003, 49, 'PZEDatum', 'Datum', 'Datum', 3, 90, 0),
 (49004, 49, 'PZE_K', 'Kommen', 'Text', 4, 120, 0),
 (49005, 49, 'PZE_G', 'Gehen', 'Text', 5, 120, 0),
 (49006, 49, 'BruttoStd', 'Std.', 'Zahl', 6, 60, 0),
 (49007, 49, 'PWC_Ort', 'Ort', 'Text', 7, 80, 0),
 (49008, 49, 'PWC_ArbNr', 'Arbeitsnr.', 'Text', 8, 80, 0),
 (49009, 49, 'TB_Bezug', 'Tagesbericht', 'Zahl', 9, 70, 0),
 (7001, 7, 'Blatt Nr', 'Blatt-Nr.', 'Zahl', 1, 70, 1),
 (7002, 7, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (7003, 7, 'ProbNr', 'Prob.-Nr.', 'Zahl', 3, 70, 0),
 (7004, 7, 'Leistungsbereich', 'Leistungsbereich', 'Text', 4, 200, 0),
 (7005, 7, 'AuftrErinnID', 'Auftrag', 'Zahl', 5, 70, 0),
 (7006, 7, 'Bemerkung', 'Bemerkung', 'Text', 6, 200, 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (40, 'Prüftermine', 'SELECT * FROM [vw_Prüftermine] WHERE ClientID=@ClientID AND FZGelöscht=0 ORDER BY PrüfStatusID, AktPrüfDatum');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (40001, 40, 'PrüfTerminID', 'ID', 'Zahl', 1, 60, 1),
 (40002, 40, 'Kennzeichen', 'Kennzeichen', 'Text', 2, 100, 0),
 (40003, 40, 'Prüfart', 'Prüfart', 'Text', 3, 150, 0),
 (40004, 40, 'AktPrüfDatum', 'Termin', 'Datum', 4, 90, 0),
 (40005, 40, 'Prüfstatus', 'Status', 'Text', 5, 70, 0),
 (40006, 40, 'Warnung', 'Warnung', 'Text', 6, 120, 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (6, 'Telematik', 'SELECT TeleEinsatzID, Datum, Von, Bis, Kennzeichen, Fahrzeugbeschreibung, Personal, TeleEinsatzTyp, Dist, Strassen, ClientID, [Year] FROM vw_TeleEinsatzDaten WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY Datum DESC'),
 (21, 'Streckenkontrolle', 'SELECT TeleEinsatzID, Datum, Von, Bis, Kennzeichen, Personal, Anz_Schadpunkte, ClientID, [Year] FROM vw_TeleEinsatzDaten WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY Datum DESC'),
 (12, 'Fahrzeugortung', 'SELECT Kennzeichen, FuGID, Datum, MIN(Zeit) AS ErsteZeit, MAX(Zeit) AS LetzteZeit FROM vw_TeleTracking WHERE ClientID=@ClientID AND [Year]=@Year GROUP BY Kennzeichen, FuGID, Datum ORDER BY Datum DESC, Kennzeichen'),
 (46, 'Schadenmanager', 'SELECT TeleGPSID, TeleEinsatzID, VonSchadenZeit, Gruppe0, Gruppe1, Gruppe2, Gruppe3, Gruppe4, Gruppe5, TeleBemerkung, Ortsbezeichnung, AuftragsErinnID, AuftrStatus, SchadpunktFehlerhaft FROM vw_TeleSchaeden WHERE ClientID=@ClientID AND ([Year]=@Year OR [Year]=@Year - 1) ORDER BY VonSchadenZeit DESC'),
 (23, 'Straßenzuweisung', 'SELECT [tbl NK Abschnitte].*, p.PufferMeter, p.GueltigAb FROM [tbl NK Abschnitte] LEFT JOIN tblTelePOI p ON CAST(p.TelePOIID AS nvarchar(50)) = [tbl NK Abschnitte].SchnittID WHERE [tbl NK Abschnitte].ClientID=@ClientID AND [tbl NK Abschnitte].IsDeleted=0 ORDER BY [tbl NK Abschnitte].Abschnitt'),
 (29, 'Tourenzuweisung', 'SELECT s.TStreckID, t.TourNr, t.TourName, s.TourID, s.Abschnitt, s.Menge, s.Einheit, s.Sorting, s.Bemerkungen FROM tblWDTourenStrecken s INNER JOIN tblWDTouren t ON t.TourID = s.TourID WHERE t.ClientID=@ClientID ORDER BY t.TourNr, s.Sorting');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (6001, 6, 'TeleEinsatzID', 'Einsatz', 'Zahl', 1, 60, 1),
 (6002, 6, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (6003, 6, 'Kennzeichen', 'Kennzeichen', 'Text', 3, 100, 0),
 (6004, 6, 'Personal', 'Personal', 'Text', 4, 150, 0),
 (6005, 6, 'TeleEinsatzTyp', 'Einsatzart', 'Text', 5, 100, 0),
 (21001, 21, 'TeleEinsatzID', 'Einsatz', 'Zahl', 1, 60, 1),
 (21002, 21, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (21003, 21, 'Kennzeichen', 'Kennzeichen', 'Text', 3, 100, 0),
 (21004, 21, 'Anz_Schadpunkte', 'Schadpunkte', 'Zahl', 4, 80, 0),
 (12001, 12, 'Kennzeichen', 'Kennzeichen', 'Text', 1, 100, 1),
 (12002, 12, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (12003, 12, 'ErsteZeit', 'von', 'Text', 3, 120, 0),
 (12004, 12, 'LetzteZeit', 'bis', 'Text', 4, 120, 0),
 (46001, 46, 'TeleGPSID', 'Punkt', 'Zahl', 1, 60, 1),
 (46002, 46, 'VonSchadenZeit', 'Zeit', 'Text', 2, 120, 0),
 (46003, 46, 'Gruppe0', 'Schadensgruppe 0', 'Text', 3, 100, 0),
 (46004, 46, 'Gruppe5', 'Schadensgruppe 5', 'Text', 4, 100, 0),
 (46005, 46, 'AuftrStatus', 'Auftragsstatus', 'Text', 5, 100, 0),
 (23001, 23, 'NKAbschnittID', 'ID', 'Zahl', 1, 60, 1),
 (23002, 23, 'Abschnitt', 'Abschnitt', 'Text', 2, 120, 0),
 (23003, 23, 'STRABS_NR', 'Straßenabschnitt', 'Text', 3, 120, 0),
 (29001, 29, 'TStreckID', 'ID', 'Zahl', 1, 60, 1),
 (29002, 29, 'TourName', 'Tour', 'Text', 2, 150, 0),
 (29003, 29, 'Abschnitt', 'Abschnitt', 'Text', 3, 120, 0),
 (29004, 29, 'Sorting', 'Reihenfolge', 'Zahl', 4, 70, 0);
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (47, 'Aufmaßübersicht', 'SELECT LaufendeNr, AuftragserinnID, VerwKostenstCode, LVPosition_A, LVPosition_B, Ort, Bemerkung, Zeitraum, Abrechnungsgrundlage, Einheit, Menge, Eur, RechnKosten, RechnNr FROM vw_LVKosten_Wasser_Brandenburg WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY Zeitraum, LVPosition_B');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (47001, 47, 'LaufendeNr', 'Nr.', 'Zahl', 1, 50, 1),
 (47002, 47, 'AuftragserinnID', 'Auftrag', 'Zahl', 2, 60, 0),
 (47003, 47, 'Zeitraum', 'Datum', 'Datum', 3, 90, 0),
 (47004, 47, 'Abrechnungsgrundlage', 'Abrechnungsgrundlage', 'Text', 4, 150, 0),
 (47005, 47, 'Einheit', 'Einheit', 'Text', 5, 60, 0),
 (47006, 47, 'Menge', 'Menge', 'Zahl', 6, 70, 0),
 (47007, 47, 'RechnKosten', 'Kosten', 'Zahl', 7, 80, 0);
-- Dokumentenmanager (100): the client's media files (vw_DragAndDrop), keyed by PrimaryKey.
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (31, 'Dokumentenmanager', 'SELECT * FROM vw_DragAndDrop WHERE ClientID=@ClientID ORDER BY createDate DESC');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (31001, 31, 'PrimaryKey', 'Nr.', 'Zahl', 1, 60, 1),
 (31002, 31, 'Note', 'Dateiname', 'Text', 2, 200, 0),
 (31003, 31, 'relativPath', 'Kategorie', 'Text', 3, 120, 0),
 (31004, 31, 'Bezeichnung', 'Bezeichnung', 'Text', 4, 100, 0),
 (31005, 31, 'FileType', 'Typ', 'Text', 5, 70, 0),
 (31006, 31, 'createDate', 'Erstellt', 'Datum', 6, 90, 0),
 (31007, 31, 'Username', 'Benutzer', 'Text', 7, 100, 0);
-- MainPage_Einsatzmanager takes its grid (6 or 21) and module from the DBObjectID it is opened with (64/73);
-- MainPage_Kataster finds its register by the menu name ("Kataster-" + KatasterName of tblObjectServerKontrollField)
-- and its grid source by the register (ObjectKatasterStandardID + ClientID, set up with the register).
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (64, 'Modul', 'OpenPage(Telematik, /ValtaRel;component/Module/Telematik/Einsatzmanager/MainPage_Einsatzmanager.xaml|64)', 'Telematik', 'Telematik', 'Betrieb Telematik', 0, 0, 64);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1540, 1500, 64, 'Telematik', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (73, 'Modul', 'OpenPage(Streckenkontrolle, /ValtaRel;component/Module/Telematik/Einsatzmanager/MainPage_Einsatzmanager.xaml|73)', 'Streckenkontrolle', 'Streckenkontrolle', 'Betrieb Streckenkontrolle', 0, 0, 73);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1541, 1500, 73, 'Streckenkontrolle', 1, 0);
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (1542, 'Modul', 'OpenPage(Kataster-Baum, /ValtaRel;component/MainPage_Kataster.xaml|1542)', 'Kataster-Baum', 'Kataster-Baum', 'Betrieb Kataster Baum', 0, 0, 1542);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode) VALUES (1542, 1500, 1542, 'Kataster-Baum', 1, 0);
-- The grid sources of the remaining pages the menu reaches (each page's lngSourceID; Kataster-<register> sources are
-- the register's own, ObjectKatasterStandardID + ClientID, and come with it): Grünflächenmanager (24, RNr first:
-- the page reads the selected rows' first column as RNr), Notizen (25), Unfälle and Unfalldokumentation (26, 37: the
-- client's orders, which carry the accident fields), Bestandszuweisung (28), Eigene POIs (38: the customer's own POIs,
-- TelePOIID from 2 up), Benutzerprotokoll (50), Urlaub und Überstunden (53: the persons' year balances; the page
-- reads PersID, PersNr, "Nach u Vorname", RestUrlaub and Rest of the selected row), the Einsatzmanager's terminal
-- (42: the driver's unconfirmed deployments, TeleEinsatzID=@EinsatzID widened by the page's BreakDownSource) and
-- Bavarian (52) grids, whose status button reads EinsatzstatusTyp, and the Straßenfilter (51: the sections whose
-- Schnitt the page stores).
INSERT INTO tblFlexiSource (FlexiSourceID, Modul, Source) VALUES
 (24, 'Grünflächenmanager', 'SELECT RNr, Abschnitt, Bauwerk, Tätigkeit, ProbNr, SollMenge, Menge, Einheit, Sort FROM vw_GruenflaechenManagement_Soll_Ist WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY Sort, Abschnitt'),
 (25, 'Notizen', 'SELECT * FROM tblObjectNotes WHERE ClientID=@ClientID ORDER BY ObjectNotesID DESC'),
 (26, 'Unfälle', 'SELECT * FROM [vw_Aufträge_ohne_Prüftermine] WHERE ClientID=@ClientID ORDER BY AuftragsErinnID DESC'),
 (28, 'Bestandszuweisung', 'SELECT tblBestand.*, bw.Einheit FROM tblBestand LEFT JOIN (SELECT ClientID, Bauwerk, MAX(Einheit) AS Einheit FROM tblBauwerke GROUP BY ClientID, Bauwerk) bw ON bw.ClientID = tblBestand.ClientID AND bw.Bauwerk = tblBestand.Bauwerk WHERE tblBestand.ClientID=@ClientID ORDER BY tblBestand.Abschnitt, tblBestand.Bauwerk'),
 (37, 'Unfalldokumentation', 'SELECT * FROM tblAuftragserinnerung WHERE ClientID=@ClientID ORDER BY AuftragsErinnID DESC'),
 (38, 'Eigene POIs', 'SELECT TelePOIID, POIName, POITypID, StrassenKlasse, Abschnitt, MaxKM, PufferMeter, GueltigAb FROM tblTelePOI WHERE TelePOIID > 0 ORDER BY POIName'),
 (42, 'Telematik', 'SELECT TeleEinsatzID, Datum, Von, Bis, Kennzeichen, Fahrzeugbeschreibung, Personal, TeleEinsatzTyp, EinsatzStatusTyp, Dist, Strassen, Anz_Schadpunkte, ClientID, [Year] FROM vw_TeleEinsatzDaten WHERE ClientID=@ClientID AND TeleEinsatzID=@EinsatzID ORDER BY Datum DESC'),
 (50, 'Benutzerprotokoll', 'SELECT L.LogID, L.[Timestamp], L.UserID, U.NTUser, L.ObjectID, S.ObjectMenuDescription FROM tblCynerenUserObjectLog L LEFT JOIN tblUser U ON U.UserID = L.UserID LEFT JOIN tblSQLObject S ON S.CynerenObjectID = L.ObjectID WHERE L.ClientID=@ClientID ORDER BY L.[Timestamp] DESC'),
 (51, 'Straßenfilter', 'SELECT SchnittID AS Schnitt, Abschnitt, Klasse, Straße, Zwischen FROM vw_NKAbschnitte WHERE ClientID=@ClientID AND IsDeleted=0 AND SchnittID IS NOT NULL ORDER BY Abschnitt'),
 (52, 'Telematik', 'SELECT TeleEinsatzID, Datum, Von, Bis, Kennzeichen, Fahrzeugbeschreibung, Personal, TeleEinsatzTyp, EinsatzStatusTyp, Dist, Strassen, Anz_Schadpunkte, ClientID, [Year] FROM vw_TeleEinsatzDaten WHERE ClientID=@ClientID AND [Year]=@Year ORDER BY Datum DESC'),
 (53, 'Urlaub und Überstunden', 'SELECT s.PersID, s.PersNr, p.Name + '', '' + p.Vorname AS [Nach u Vorname], s.RestUrlaub, s.Rest FROM vw_Salden_Jahresstand s INNER JOIN [tbl Personaldaten] p ON p.PersID = s.PersID WHERE s.ClientID=@ClientID AND s.[Year]=@Year ORDER BY p.Name, p.Vorname');
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey) VALUES
 (24001, 24, 'RNr', 'Nr.', 'Zahl', 1, 60, 1),
 (24002, 24, 'Abschnitt', 'Abschnitt', 'Text', 2, 120, 0),
 (24003, 24, 'Bauwerk', 'Bestand', 'Text', 3, 120, 0),
 (24004, 24, 'Tätigkeit', 'Tätigkeit', 'Text', 4, 150, 0),
 (24005, 24, 'SollMenge', 'Soll', 'Zahl', 5, 70, 0),
 (24006, 24, 'Menge', 'Ist', 'Zahl', 6, 70, 0),
 (24007, 24, 'Einheit', 'Einheit', 'Text', 7, 60, 0),
 (24008, 24, 'Sort', 'Stand', 'Text', 8, 90, 0),
 (25001, 25, 'ObjectNotesID', 'Nr.', 'Zahl', 1, 60, 1),
 (25002, 25, 'KategorieID', 'Kategorie', 'Zahl', 2, 80, 0),
 (25003, 25, 'DBObjectID', 'Modul', 'Zahl', 3, 70, 0),
 (26001, 26, 'AuftragsErinnID', 'Nr.', 'Zahl', 1, 60, 1),
 (26002, 26, 'Auftrag', 'Unfall', 'Text', 2, 250, 0),
 (26003, 26, 'Auftragsstatus', 'Status', 'Text', 3, 100, 0),
 (26004, 26, 'AuftragsDatum', 'Datum', 'Datum', 4, 90, 0),
 (26005, 26, 'Ortsbeschr', 'Ort', 'Text', 5, 150, 0),
 (26006, 26, 'UnfallKM', 'km', 'Zahl', 6, 60, 0),
 (28001, 28, 'Bestandsnr', 'Nr.', 'Zahl', 1, 60, 1),
 (28002, 28, 'Abschnitt', 'Abschnitt', 'Text', 2, 150, 0),
 (28003, 28, 'Bauwerk', 'Bestand', 'Text', 3, 150, 0),
 (28004, 28, 'Größe/Menge', 'Größe/Menge', 'Zahl', 4, 90, 0),
 (37001, 37, 'AuftragsErinnID', 'Nr.', 'Zahl', 1, 60, 1),
 (37002, 37, 'Auftrag', 'Unfall', 'Text', 2, 250, 0),
 (37003, 37, 'AuftragsDatum', 'Datum', 'Datum', 3, 90, 0),
 (37004, 37, 'Ortsbeschr', 'Ort', 'Text', 4, 150, 0),
 (38001, 38, 'TelePOIID', 'Nr.', 'Zahl', 1, 60, 1),
 (38002, 38, 'POIName', 'Name', 'Text', 2, 200, 0),
 (38003, 38, 'StrassenKlasse', 'Klasse', 'Text', 3, 70, 0),
 (38004, 38, 'Abschnitt', 'Abschnitt', 'Text', 4, 120, 0),
 (38005, 38, 'PufferMeter', 'Puffer (m)', 'Zahl', 5, 70, 0),
 (38006, 38, 'GueltigAb', 'Gültig ab', 'Datum', 6, 90, 0),
 (42001, 42, 'TeleEinsatzID', 'Einsatz', 'Zahl', 1, 60, 1),
 (42002, 42, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (42003, 42, 'Kennzeichen', 'Kennzeichen', 'Text', 3, 100, 0),
 (42004, 42, 'TeleEinsatzTyp', 'Einsatzart', 'Text', 4, 100, 0),
 (42005, 42, 'EinsatzStatusTyp', 'Status', 'Text', 5, 100, 0),
 (50001, 50, 'LogID', 'Nr.', 'Zahl', 1, 60, 1),
 (50002, 50, 'Timestamp', 'Zeit', 'Text', 2, 120, 0),
 (50003, 50, 'NTUser', 'Benutzer', 'Text', 3, 100, 0),
 (50004, 50, 'ObjectMenuDescription', 'Modul', 'Text', 4, 150, 0),
 (51001, 51, 'Schnitt', 'Schnitt', 'Text', 1, 70, 1),
 (51002, 51, 'Abschnitt', 'Abschnitt', 'Text', 2, 120, 0),
 (51003, 51, 'Straße', 'Straße', 'Text', 3, 150, 0),
 (51004, 51, 'Klasse', 'Klasse', 'Text', 4, 60, 0),
 (52001, 52, 'TeleEinsatzID', 'Einsatz', 'Zahl', 1, 60, 1),
 (52002, 52, 'Datum', 'Datum', 'Datum', 2, 90, 0),
 (52003, 52, 'Kennzeichen', 'Kennzeichen', 'Text', 3, 100, 0),
 (52004, 52, 'Personal', 'Personal', 'Text', 4, 150, 0),
 (52005, 52, 'TeleEinsatzTyp', 'Einsatzart', 'Text', 5, 100, 0),
 (52006, 52, 'EinsatzStatusTyp', 'Status', 'Text', 6, 100, 0),
 (53001, 53, 'PersID', 'ID', 'Zahl', 1, 50, 1),
 (53002, 53, 'PersNr', 'Pers.-Nr.', 'Text', 2, 70, 0),
 (53003, 53, 'Nach u Vorname', 'Name', 'Text', 3, 200, 0),
 (53004, 53, 'RestUrlaub', 'Resturlaub', 'Zahl', 4, 80, 0),
 (53005, 53, 'Rest', 'Überstunden', 'Zahl', 5, 80, 0);
-- Betrieb pages (Auftragsmanager ...): grid columns named otherwise than their fields' tblSQLBuColumn columns
-- (011_ValtaRel_2_Betrieb.sql), linked by BUColumnID for Mod_Fields' GetViewColumnName.
INSERT INTO tblFlexiColumns (FlexiColumnID, FlexiSourceID, ColumnName, ColumnCaption, ColumnType, OrderPosition, DefaultWidth, PrimaryKey, BUColumnID) VALUES
 (2007, 2, 'ErstelltVon', 'Erstellt von', 'Text', 7, 100, 0, 1200004),
 (2008, 2, 'Ausführer', 'Ausführung durch', 'Text', 8, 100, 0, 1200018),
 (26007, 26, 'AuftragsstatusID', 'Status-Nr.', 'Zahl', 7, 60, 0, 1200034),
 (26008, 26, 'Abschnitt', 'Abschnitt', 'Text', 8, 100, 0, 1200036),
 (26009, 26, 'Ausführer', 'Ausführer', 'Text', 9, 100, 0, 1200018);
-- The grids' context menus (UC_Flexi.CreateContextMenu; a click calls the ClsDynamicContextMenu method named by
-- [Function], "Name(Argument)" with its argument). Each entry sits on the grids whose page has what the method calls
-- (Sources: ',FlexiSourceID,' list); its ID is FlexiSourceID * 100 + MenuPosition, a child's MenuParentID that of
-- its parent on the same grid. Shown: copy and delete in the grid's own view, restore only among the deactivated
-- records (the pages whose source has a DeletedSource and which have Restore), the Merkliste entries in the view
-- each works in, the telematics folder to admins. The register grids (Kataster-<register>) have per-client source
-- IDs and get no rows here.
WITH m (Pos, Parent, MenuName, Fn, Sep, Admin, Del, Flexi, Merk, Sources) AS (VALUES
 (10, 0, 'Datensatz kopieren', 'CopyDGRow', 0, 0, 0, 1, 1, ',2,4,5,7,8,9,10,11,14,15,16,17,25,26,28,29,32,34,35,37,38,40,47,49,'),
 (20, 0, 'Datensatz löschen', 'DeleteDGRow', 1, 0, 0, 1, 1, ',1,2,4,5,7,8,9,10,11,14,15,16,17,25,26,28,29,32,34,35,38,40,47,49,'),
 (25, 0, 'Datensatz aktivieren', 'RestoreDataset', 1, 0, 1, 0, 0, ',4,5,8,14,15,16,17,'),
 (30, 0, 'Kostenaufstellung', 'FuncKostenaufstellung', 0, 0, 0, 1, 1, ',1,35,'),
 (30, 0, 'Aufmaß als Excel-Arbeitsmappe', 'CreateWWExcelReport', 0, 0, 0, 1, 1, ',47,'),
 (30, 0, 'Prüfstatus ändern', NULL, 0, 0, 0, 1, 1, ',40,'),
 (31, 30, 'Offen', 'ChangeStatus_Prueftermine(1)', 0, 0, 0, 1, 1, ',40,'),
 (32, 30, 'Erledigt', 'ChangeStatus_Prueftermine(2)', 0, 0, 0, 1, 1, ',40,'),
 (30, 0, 'Tourreihenfolge', 'OpenTourReihenfolge', 0, 0, 0, 1, 1, ',29,'),
 (30, 0, 'Preise', NULL, 0, 0, 0, 1, 1, ',4,5,'),
 (31, 30, 'Preise nachrechnen', 'FZ_RecalcPreise', 0, 0, 0, 1, 1, ',5,'),
 (32, 30, 'Preise ändern', 'FZ_ChangePreise', 0, 0, 0, 1, 1, ',5,'),
 (31, 30, 'Preise nachrechnen', 'Pers_RecalcPreise', 0, 0, 0, 1, 1, ',4,'),
 (32, 30, 'Preise ändern', 'Pers_ChangePreise', 0, 0, 0, 1, 1, ',4,'),
 (30, 0, 'Geodaten aus der Adresse ermitteln', 'SetGeoDataFromAdressData', 0, 0, 0, 1, 1, ',14,15,'),
 (30, 0, 'Einsatzstatus ändern', 'ChangeEinsatzStatus', 0, 0, 0, 1, 1, ',42,52,'),
 (35, 0, 'Bemerkung ändern', 'ChangeTeleBemerkung', 0, 0, 0, 1, 1, ',6,21,42,52,'),
 (36, 0, 'Straßen in der Karte wählen', 'GetTelePOIStrassen', 0, 0, 0, 1, 1, ',6,21,52,'),
 (37, 0, 'Telematik-Ordner öffnen', 'OpenTelematikPath', 0, 1, 0, 1, 1, ',6,21,52,'),
 (40, 0, 'In GalriTix anzeigen', 'fctShowInGalriTix(Telematik,0)', 1, 0, 0, 1, 1, ',6,21,42,52,'),
 (40, 0, 'In GalriTix anzeigen', 'fctShowInGalriTix(Aufträge,0)', 1, 0, 0, 1, 1, ',2,26,37,'),
 (60, 0, 'Alle Datensätze markieren', 'fctSelectAllFlexiRows', 0, 0, 1, 1, 1, ',1,2,4,5,6,7,8,9,10,11,12,14,15,16,17,21,23,24,25,26,28,29,31,32,34,35,37,38,40,42,46,47,49,50,52,53,'),
 (70, 0, 'Zur Merkliste hinzufügen', 'AddToMerkliste', 1, 0, 0, 1, 0, ',2,4,5,6,7,8,9,10,11,14,15,16,17,21,23,24,25,26,28,29,31,32,34,35,37,38,40,42,46,47,49,50,52,53,'),
 (71, 0, 'Von der Merkliste entfernen', 'RemoveFromMerkliste', 1, 0, 0, 0, 1, ',2,4,5,6,7,8,9,10,11,14,15,16,17,21,23,24,25,26,28,29,31,32,34,35,37,38,40,42,46,47,49,50,52,53,'),
 (80, 0, 'Nach Excel exportieren', 'FuncExcel', 0, 0, 1, 1, 1, ',1,'),
 (80, 0, 'Nach Excel exportieren', 'SourceToExcel', 0, 0, 1, 1, 1, ',2,4,5,6,7,8,9,10,11,12,14,15,16,17,21,23,24,25,26,28,29,31,32,34,35,37,38,40,42,46,47,49,50,52,53,'),
 (90, 0, 'Spalteneinstellungen', 'OpenDGSettings', 0, 0, 1, 1, 1, ',1,2,4,5,6,7,8,9,10,11,12,14,15,16,17,21,23,24,25,26,28,29,31,32,34,35,37,38,40,42,46,47,49,50,52,53,'))
INSERT INTO tblFlexiContextMenu (FlexiContextMenuID, FlexiSourceID, MenuName, [Function], Separator, MenuPosition, MenuParentID, OnlyAdminMode, ShowWhenDeletedSource, ShowWhenFlexiSource, ShowWhenMerkliste)
SELECT s.FlexiSourceID * 100 + m.Pos, s.FlexiSourceID, m.MenuName, m.Fn, m.Sep, m.Pos, CASE WHEN m.Parent > 0 THEN s.FlexiSourceID * 100 + m.Parent ELSE 0 END, m.Admin, m.Del, m.Flexi, m.Merk
FROM m INNER JOIN tblFlexiSource s ON instr(m.Sources, ',' || s.FlexiSourceID || ',') > 0;
-- Prüftermine: the grid names the date field's column (tblSQLBuColumn PrüfTermin, 1301006) AktPrüfDatum.
UPDATE tblFlexiColumns SET BUColumnID = 1301006 WHERE FlexiColumnID = 40004;
-- The shipped customer holds every object for the client 1001001; each object's CynerenObjectID is its number.
UPDATE tblDBObject SET CynerenObjectID = DinobObjectID WHERE CynerenObjectID IS NULL;
INSERT INTO tblDBObjectCustomer (DBObjectID, CustomerID, ClientID) SELECT DBObjectID, 1, 1001001 FROM tblDBObject ORDER BY DBObjectID;
