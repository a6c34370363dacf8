-- Rows 011's planning adds to the planner's sample rows (Testdaten.sql, client 1001001, 2026): holiday names,
-- working-time models 1 (8 h, the working days' type there) and 2, a frame-time model, a shift of 123 on March's first
-- Monday, 124's time-clock day on the Wednesday after, the overtime surcharge, and January's payroll closed.
UPDATE tblHolidayCalendar SET Ferien = N'Schulferien'
INSERT INTO tblArbeitszeitTyp (ClientID, Typ, UhrzeitVon, UhrzeitBis, NettoStd, Pause, HexFarbe) VALUES
 (1001001, N'Normal', '18991230 07:00', '18991230 15:30', 8, 0.5, N'#FF2E8B57'), (1001001, N'Früh', '18991230 06:00', '18991230 12:00', 6, 0, N'#FFFF8000')
INSERT INTO tblRahmenZeitTyp (ClientID, Typ, UhrzeitVon, UhrzeitBis, HexFarbe) VALUES (1001001, N'Tag', '18991230 06:00', '18991230 18:00', N'#FF4682B4')
INSERT INTO tblSchichtBeschreib (SchichtID, ClientID, Schichtbeschreibung, Farbe, Kurzbez) VALUES (1, 1001001, N'Frühschicht', 65535, N'F')
INSERT INTO tblSchichtTermine (ClientID, Name, Tag, Level, Schichtbeschreibung)
    SELECT 1001001, N'123', MIN([Date]), 1, 1 FROM tblKalenderdetails WHERE [Month] = 3 AND DayName = N'Mo'
INSERT INTO [tbl Nachkalkulation] (ClientID, [Year], ProbNr, Datum, Antrag)
    SELECT 1001001, 2026, 100, DATEADD(day, 2, MIN([Date])), 0 FROM tblKalenderdetails WHERE [Month] = 3 AND DayName = N'Mo'
INSERT INTO [tbl Nachk Personal] ([Blatt Nr], Name, Std, von, bis) VALUES (SCOPE_IDENTITY(), N'124', 8.5, '18991230 07:00', '18991230 16:00')
SET IDENTITY_INSERT dbo.[tblLohnzuschläge] ON
INSERT INTO [tblLohnzuschläge] (LohnzuschlagID, ClientID, [Year], Lohnzuschlag, ÜStdAbfeiern) VALUES (1, 1001001, 2026, N'Überstunden', N'Überstunden abfeiern')
SET IDENTITY_INSERT dbo.[tblLohnzuschläge] OFF
INSERT INTO tblLohnErledigt (ClientID, [Year], Monat) VALUES (1001001, 2026, 1)
