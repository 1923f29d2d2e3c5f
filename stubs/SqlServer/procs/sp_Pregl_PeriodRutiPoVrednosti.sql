-- Stand-in for SQL Server: procedure sp_Pregl_PeriodRutiPoVrednosti (a-periodruti with "Vrednosti", PodgRuti /
-- IzvMatic.PeriodPosetaPoRuti, the KPI report, any grouping and output): per salesman, over the routes for
-- days (RutiZaDatum) between @DatumOd and @DatumDo of @Sifra_Pat, or of the salesmen of group
-- @Sifra_GrPat (SGrPat), of the clients in division 1 @Podelba1 (Komint.Kdrugo1; @KFPod1 'D' all but
-- those): the days on the road, the clients planned and visited (the salesman made a document for the
-- client that day), the share visited, the documents made on those visits, their value (Dokr.Toc200),
-- the value per visit and the value in the currency at rate @Kurs (the value itself without a rate).
-- @SoVred is always 'D' (sent only with "Vrednosti", which is what picks this procedure): the values
-- are always given.
WITH R AS (
    SELECT r.Sifra_Pat, r.Datum, r.Sifra_Kup,
           (SELECT COUNT(*) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Br_Dok,
           (SELECT IFNULL(SUM(d.Toc200), 0) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)) AS Iznos
    FROM RutiZaDatum r
    LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
    WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
      AND (@Sifra_GrPat IS NULL OR CAST(r.Sifra_Pat AS INTEGER) IN (SELECT g.Sifra_Pat FROM SGrPat g WHERE g.Sif_GrPat = rtrim(@Sifra_GrPat)))
      AND (@Podelba1 IS NULL OR (IFNULL(CAST(k.Kdrugo1 AS INTEGER), -1) = CAST(@Podelba1 AS INTEGER)) = (IFNULL(@KFPod1, 'N') <> 'D'))
      AND date(r.Datum) BETWEEN date(@DatumOd) AND date(@DatumDo))
SELECT R.Sifra_Pat, p.ImePat, COUNT(DISTINCT date(R.Datum)) AS Denovi, COUNT(*) AS Planirani,
       SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) AS Poseteni,
       ROUND(100.0 * SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) / COUNT(*), 2) AS Proc_Poseta,
       SUM(R.Br_Dok) AS Br_Dok, SUM(R.Iznos) AS Iznos,
       ROUND(CASE WHEN SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) = 0 THEN 0
                  ELSE SUM(R.Iznos) / SUM(CASE WHEN R.Br_Dok > 0 THEN 1 ELSE 0 END) END, 2) AS Iznos_Poseta,
       ROUND(SUM(R.Iznos) / CASE WHEN IFNULL(@Kurs, 0) > 0 THEN @Kurs ELSE 1 END, 2) AS Iznos_Val
FROM R
LEFT JOIN Patnici p ON p.Sifra_Pat = R.Sifra_Pat
GROUP BY R.Sifra_Pat
ORDER BY R.Sifra_Pat;
