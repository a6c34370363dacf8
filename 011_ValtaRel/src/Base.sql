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
-- Admin and settings area (issue 16). MainPage_MainSettings reads tblDBAdminCommands for its admin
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
