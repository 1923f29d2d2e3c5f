-- Stand-in for SQL Server: procedure sp_Pregl_periodRutiPoDatum_NS, the variant IzvMatic.PeriodPosetaPoRuti
-- runs by date for output "G" (a-periodruti with "Ekran", the screen's default: the rows in a grid).
-- Same parameters and rows as sp_Pregl_PeriodRutiPoDatum: per salesman and day of the routes for
-- days (RutiZaDatum) of @Sifra_Pat between @DatumOd and @DatumDo, how many clients were planned
-- (Planirani), how many were visited (the salesman made a document for them that day), the share
-- visited and the documents' value.
WITH R AS (
    SELECT r.Sifra_Pat, r.Datum, r.Sifra_Kup,
           (SELECT COUNT(*) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Br_Dok,
           (SELECT IFNULL(SUM(d.Toc200), 0) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Iznos
    FROM RutiZaDatum r
    WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
      AND date(r.Datum) BETWEEN date(@DatumOd) AND date(@DatumDo))
SELECT R.Sifra_Pat, p.ImePat, R.Datum, COUNT(*) AS Planirani, SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) AS Poseteni,
       ROUND(100.0 * SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) / COUNT(*), 2) AS Proc_Poseta, SUM(R.Iznos) AS Iznos
FROM R
LEFT JOIN Patnici p ON p.Sifra_Pat = R.Sifra_Pat
GROUP BY R.Sifra_Pat, R.Datum
ORDER BY R.Sifra_Pat, R.Datum;
