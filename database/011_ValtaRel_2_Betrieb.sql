-- needed by 011 admin buttons Recalc_Personalkosten / Recalc_Fahrzeugkosten (PersonalCostsRecalc,
-- FahrzeugCostsRecalc): the costs of the staff and vehicle bookings of a sheet of [tbl Nachkalkulation]
ALTER TABLE dbo.[tbl Nachk Personal] ADD Euro float NULL
GO
IF OBJECT_ID(N'dbo.tbl Nachk Geräte') IS NULL
CREATE TABLE dbo.[tbl Nachk Geräte] (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Blatt Nr] int NOT NULL,
    Kennzeichen nvarchar(50) NULL,
    Stunden float NULL,
    Euro float NULL
)
GO

-- needed by 006 GalriTix (TelePOI info, Telematik points of an Einsatz)
-- Road sections of TelePOIs (Schnitt = TelePOIID); Zugewiesen = 1 with the section the TelePOI is assigned to
-- (RefNKAbschnID, a reference place) in Abschnitt.
IF OBJECT_ID(N'dbo.vw_TeleAbschnitt') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleAbschnitt AS
SELECT n.SchnittID AS Schnitt, n.NKAbschnittID, n.ClientID, n.Klasse, n.Zwischen, n.[NK-Abschnitt],
       ISNULL(r.Abschnitt, n.Abschnitt) AS Abschnitt, CASE WHEN r.NKAbschnittID IS NULL THEN 0 ELSE 1 END AS Zugewiesen
FROM dbo.[tbl NK Abschnitte] n
    LEFT JOIN dbo.[tbl NK Abschnitte] r ON r.NKAbschnittID = n.RefNKAbschnID AND r.NKAbschnittID <> n.NKAbschnittID
WHERE n.SchnittID IS NOT NULL AND n.IsDeleted = 0')
GO

-- One row per GPS point of an Einsatz with its type and road section.
IF OBJECT_ID(N'dbo.vw_TeleEinsatzPunktDaten') IS NULL
EXEC(N'CREATE VIEW dbo.vw_TeleEinsatzPunktDaten AS
SELECT g.TeleGPSID, g.TeleEinsatzID, g.Zeitstempel, t.EinsatzTyp, g.Hoehe AS HöheNN, g.Geschwindigkeit AS KMh, g.KM, g.Station,
       a.Klasse, a.Zwischen, a.[NK-Abschnitt]
FROM dbo.tblTeleGPS g
    LEFT JOIN dbo.tblTeleEinsatzTypStatic t ON t.TeleEinsatzTyp = g.TeleEinsatzTypID
    LEFT JOIN dbo.[tbl NK Abschnitte] a ON a.SchnittID = g.StrassenID AND a.IsDeleted = 0')
GO
