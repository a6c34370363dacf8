-- Rows a new user types in for the planner tests: client 1001001, year 2026, three persons (125 with 4 h overtime carried over),
-- absence types with their performance areas, the 2026 calendar with working days Mon-Fri. The fixtures put the current
-- year, which the planner reads, where it says 2026.
INSERT INTO tblCynerenClientActual (CynerenKunde, Bundesland) VALUES (N'Testkunde', N'Bayern')
INSERT INTO tblYear ([Year]) VALUES (2026 - 1)
INSERT INTO tblYear ([Year]) VALUES (2026)
INSERT INTO tblFehlzeiten (FehlzeitenID, ClientID, Fehlzeiten, Farbe, HexFarbe, Kurzbez, bookEveryDay, isAntragTyp, Schnittstelle) VALUES
 (1, 1001001, N'Krankheit', 255, N'#FF0000', N'K', 0, 0, 0), (2, 1001001, N'Urlaub', 65280, N'#00FF00', N'U', 0, 1, 0),
 (3, 1001001, N'Überstunden abfeiern', 16776960, N'#00FFFF', N'Ü', 0, 1, 0), (12, 1001001, N'Gleitzeit', 16711680, N'#0000FF', N'GZ', 0, 0, 0),
 (14, 1001001, N'Sonderurlaub', 8421376, N'#008080', N'SU', 1, 0, 0), (20, 1001001, N'Zeiterfassung', 8421504, N'#808080', N'ZE', 0, 0, 1)
INSERT INTO [tbl Leistungsbereiche] (ProbNr, ClientID, [Year], Leistungsbereich, Besonderheiten) VALUES
 (100, 1001001, 2026, N'Bauhof', 0), (901, 1001001, 2026, N'Krankheit', 1), (902, 1001001, 2026, N'Urlaub', 2), (903, 1001001, 2026, N'Überstunden', 3),
 (912, 1001001, 2026, N'Gleitzeit', 12), (914, 1001001, 2026, N'Sonderurlaub', 14), (920, 1001001, 2026, N'Zeiterfassung', 20)
SET IDENTITY_INSERT dbo.tblPersonalKolonne ON
INSERT INTO tblPersonalKolonne (KolID, ClientID, Kolonne) VALUES (1, 1001001, N'Kolonne Nord')
SET IDENTITY_INSERT dbo.tblPersonalKolonne OFF
INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Name, Vorname, EMail_geschaeftlich, Löschen) VALUES
 (N'123', 1001001, 2026, N'Muster', N'Max', N'max@example.org', 0), (N'124', 1001001, 2026, N'Beispiel', N'Erika', NULL, 0),
 (N'125', 1001001, 2026, N'Test', N'Otto', NULL, 0)
INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year], NTUser, KolID, Tätigkeit, Personengruppe, Geburtstag, [beschäftigt seit], Urlaubsanspruch, Resturlaub, ÜStdVortrag) VALUES
 (N'123', 1001001, 2026, N'mmuster', 1, N'Vorarbeiter', N'Arbeiter', '19800312', '20160301', 30, 2, 16),
 (N'124', 1001001, 2026, N'ebeispiel', 1, N'Gärtnerin', N'Arbeiter', '19920704', '20200115', 28, 0, 0),
 (N'125', 1001001, 2026, NULL, 1, N'Fahrer', N'Arbeiter', '19751130', '20100901', 30, 0, 4)
INSERT INTO [tblÜberstundenVorjahr] ([Name], ClientID, [Year], UTage, ÜStd) VALUES (N'125', 1001001, 2026, 0, 4)
SET IDENTITY_INSERT dbo.tblUser ON
INSERT INTO tblUser (UserID, NTUser, LastClientID, [Password]) VALUES (1, N'mmuster', 1001001, N'geheim')
SET IDENTITY_INSERT dbo.tblUser OFF
INSERT INTO tblUserObjectAccess (UserID, ObjectID) VALUES (1, N'PlanerSchreiben')
INSERT INTO tblHolidayCalendar (Bundesland, FerienVon, FerienBis) VALUES (N'Bayern', '20260330', '20260410'), (N'Bayern', '20260803', '20260914')
-- The calendar as the admin's "Kalenderdetails neu berechnen" writes it, with its holidays.
EXEC dbo.checkKalender 2026
UPDATE tblKalenderdetails SET Feiertag = CASE FORMAT([Date], 'MMdd') WHEN '0101' THEN N'Neujahr' WHEN '0501' THEN N'Tag der Arbeit'
    WHEN '1003' THEN N'Tag der Deutschen Einheit' WHEN '1225' THEN N'1. Weihnachtstag' WHEN '1226' THEN N'2. Weihnachtstag' ELSE N'' END
INSERT INTO tblArbeitszeitTypPersNr (PersNr, ClientID, Datum, TypID, NettoStd)
    SELECT p.[Pers Nr], p.ClientID, k.[Date], IIF(k.DayName IN (N'Sa', N'So'), 0, 1), IIF(k.DayName IN (N'Sa', N'So'), 0, 8)
    FROM tblKalenderdetails k CROSS JOIN [tbl Personaldaten] p ORDER BY k.[Date], p.[Pers Nr]
-- A new client gets its option table once; the planner drops and rebuilds it at every start.
EXEC dbo.Planer_CreateTblOptionals 1001001
