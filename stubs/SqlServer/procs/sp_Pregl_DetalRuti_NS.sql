-- Stand-in for SQL Server: procedure sp_Pregl_DetalRuti_NS, the variant IzvMatic.DetalPosetaPoRuti runs
-- for output "G" (a-detalruti with "Ekran", the screen's default: the rows in a grid). Same
-- parameters and rows as sp_Pregl_DetalRuti: each client of the salesmen's routes for days
-- (RutiZaDatum) of @Sifra_Pat between @DatumOd and @DatumDo, visited ('D') when the salesman made a
-- document for the client that day, with how many and their value (Toc200); @Poseteni 'D'/'N' only
-- the visited or the missed ones, @DenOdNedelata one weekday (1 Monday .. 7 Sunday).
WITH R AS (
    SELECT r.Sifra_Pat, r.Datum, r.Rbr, r.Sifra_Kup,
           (SELECT COUNT(*) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Br_Dok,
           (SELECT IFNULL(SUM(d.Toc200), 0) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Iznos
    FROM RutiZaDatum r
    WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
      AND (@DatumOd IS NULL OR date(r.Datum) >= date(@DatumOd))
      AND (@DatumDo IS NULL OR date(r.Datum) <= date(@DatumDo))
      AND (@DenOdNedelata IS NULL OR CAST(strftime('%w', r.Datum) AS INTEGER) = CAST(@DenOdNedelata AS INTEGER) % 7))
SELECT R.Sifra_Pat, p.ImePat, R.Datum, R.Rbr, R.Sifra_Kup, k.ImeKup, k.SMesto,
       CASE WHEN R.Br_Dok > 0 THEN 'D' ELSE 'N' END AS Poseten, R.Br_Dok, R.Iznos
FROM R
LEFT JOIN Patnici p ON p.Sifra_Pat = R.Sifra_Pat
LEFT JOIN Komint k ON k.Sifra_Kup = R.Sifra_Kup
WHERE (@Poseteni IS NULL OR @Poseteni NOT IN ('D', 'N') OR (R.Br_Dok > 0) = (@Poseteni = 'D'))
ORDER BY R.Sifra_Pat, R.Datum, R.Rbr;
