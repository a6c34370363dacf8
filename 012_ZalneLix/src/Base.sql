-- Schema of Base.db (SQLite, beside ZalneLix.exe): the interface definitions that SetSchnittstelle and
-- FillDictionarys read. Base.db is made from this file: sqlite3 Base.db < Base.sql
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
