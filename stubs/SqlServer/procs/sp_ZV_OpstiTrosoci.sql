-- Stand-in for SQL Server: procedure sp_ZV_OpstiTrosoci, the general costs of a group of units
-- (a-zv_opstitros, IzvKomerc.ZV_OpstiTros): for the group @KoiOE and each of the canteen,
-- transport and maintenance groups given, per cost account (class 4 of Anal) the postings (GStav,
-- debit less credit) of the group's member units (SGrOrg) in the month @Mesec/@Godina and from
-- January to that month, and the month's amount per employee (@BrVrab, when above 0).
SELECT r.Uloga, r.Sif_GrOrg, t.Kto_Anal, a.ImeAnal,
       SUM(CASE WHEN strftime('%m', t.Datum_Nal) + 0 = @Mesec + 0 THEN t.Dolzi - t.Pobaruva ELSE 0 END) AS Mesec,
       SUM(t.Dolzi - t.Pobaruva) AS Kumulativ,
       CASE WHEN @BrVrab > 0 THEN ROUND(SUM(CASE WHEN strftime('%m', t.Datum_Nal) + 0 = @Mesec + 0 THEN t.Dolzi - t.Pobaruva ELSE 0 END) / @BrVrab, 2) ELSE 0 END AS PoVraboten
FROM (SELECT 1 AS Rb, 'ORG' AS Uloga, @KoiOE AS Sif_GrOrg UNION ALL SELECT 2, 'MENZA', @KoiOEMenza
      UNION ALL SELECT 3, 'TRANSPORT', @KoiOETrans UNION ALL SELECT 4, 'ODRZUVANJE', @KoiOEOdrzuv) r
JOIN SGrOrg c ON c.Sif_GrOrg = r.Sif_GrOrg
JOIN GStav t ON t.Sifra_OE = c.Sifra_OE
LEFT JOIN Anal a ON a.Kto_Anal = t.Kto_Anal
WHERE t.Kto_Anal LIKE '4%' AND strftime('%Y', t.Datum_Nal) + 0 = @Godina + 0 AND strftime('%m', t.Datum_Nal) + 0 <= @Mesec + 0
GROUP BY r.Rb, r.Uloga, r.Sif_GrOrg, t.Kto_Anal, a.ImeAnal
ORDER BY r.Rb, t.Kto_Anal;
