-- Stand-in for SQL Server: procedure sp_LkpBrKomp, the last compensation number (BazaBrKomp; the
-- screen proposes the next one). No row when there is none yet.
SELECT Broj_komp FROM (SELECT MAX(Broj_Komp) AS Broj_komp FROM Kompenz) WHERE Broj_komp IS NOT NULL;
