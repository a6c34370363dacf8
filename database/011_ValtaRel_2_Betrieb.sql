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
