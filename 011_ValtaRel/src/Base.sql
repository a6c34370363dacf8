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
    DinobObjectID INTEGER
);
CREATE TABLE tblDBObjectMenu (
    DBObjectMenuID INTEGER PRIMARY KEY,
    DBObjectMenuParentID INTEGER,
    DBObjectID INTEGER REFERENCES tblDBObject (DBObjectID),
    MenuName TEXT,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    OnlyAdminMode BOOLEAN NOT NULL DEFAULT 0
);
CREATE TABLE tblDBCustomer (
    CustomerID INTEGER PRIMARY KEY,
    Customer TEXT NOT NULL
);
CREATE TABLE tblDBObjectCustomer (
    DBObjectCustomerID INTEGER PRIMARY KEY,
    DBObjectID INTEGER REFERENCES tblDBObject (DBObjectID),
    CustomerID INTEGER REFERENCES tblDBCustomer (CustomerID)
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
CREATE TABLE tblFlexiColumns (
    FlexiColIDPK INTEGER PRIMARY KEY,
    FlexiColumnID INTEGER,
    FlexiSourceID INTEGER NOT NULL,
    BUColumnID INTEGER,
    ColumnName TEXT NOT NULL,
    ColumnCaption TEXT,
    ColumnType TEXT,
    ColumnAlignment TEXT,
    Format TEXT,
    Formel TEXT,
    [Function] TEXT,
    [Check] BOOLEAN NOT NULL DEFAULT 0,
    FromTableName TEXT,
    OrderPosition INTEGER NOT NULL DEFAULT 0,
    DefaultWidth REAL,
    MinWidth REAL,
    MaxWidth REAL,
    FontWeight TEXT,
    Foreground TEXT,
    PrimaryKey BOOLEAN NOT NULL DEFAULT 0,
    Locked BOOLEAN NOT NULL DEFAULT 0,
    Show BOOLEAN NOT NULL DEFAULT 1,
    Visible BOOLEAN NOT NULL DEFAULT 1,
    AllowChangeVisibility BOOLEAN NOT NULL DEFAULT 1
);
-- The start menu (portal); the other modules' rows come with their areas.
INSERT INTO tblDBObject (DBObjectID, ObjectType, ObjectCodeDescription, ObjectMenuDescription, ObjectTitle, Flag, Login, IsModulAccess, DinobObjectID)
VALUES (83, 'Modul', 'OpenPage(Startmenü, /ValtaRel;component/Module/Portal/Page_Portal.xaml)', 'Startmenü', 'Startmenü', 'Startmenü Portal Start', 0, 0, 83);
INSERT INTO tblDBObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName, Visible, OnlyAdminMode)
VALUES (1, 0, 83, 'Startmenü', 1, 0);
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
