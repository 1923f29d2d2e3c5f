-- Stand-in for SQL Server: procedure sp_ZV_FinansiskiIzvestaj, the monthly financial report of a
-- group of units (a-zv_perfinizv, IzvKomerc.ZV_PerFinIzv): one row for the group @KoiOE and one for
-- each of the canteen, transport and maintenance groups given, from the items (Stavr) of their
-- member units (SGrOrg) from @Datum_Od to @Datum_Do: the sales of the external document types
-- @TipDokProdExt and of the internal ones @TipDokProdInt (lists; value after discount, without
-- tax), their sum, its cost (NabCena), the difference and the sales per employee (@BrVrab, when
-- above 0). The raw materials used that the user types (@PotrosSurMes for the month, @PotrosSurKumul
-- since the year's start) are the group's own row's: shown there and taken off its difference.
SELECT r.Uloga, r.Sif_GrOrg, g.Ime_GrOrg,
       SUM(CASE WHEN e.Ext = 1 THEN e.Vred ELSE 0 END) AS PrihEkst,
       SUM(CASE WHEN e.Ext = 0 THEN e.Vred ELSE 0 END) AS PrihInt,
       IFNULL(SUM(e.Vred), 0) AS Prihod, IFNULL(SUM(e.Nab), 0) AS NabVred,
       CASE WHEN r.Rb = 1 THEN IFNULL(@PotrosSurMes, 0) ELSE 0 END AS PotrosSurMes,
       CASE WHEN r.Rb = 1 THEN IFNULL(@PotrosSurKumul, 0) ELSE 0 END AS PotrosSurKumul,
       IFNULL(SUM(e.Vred), 0) - IFNULL(SUM(e.Nab), 0) - CASE WHEN r.Rb = 1 THEN IFNULL(@PotrosSurMes, 0) ELSE 0 END AS Razlika,
       CASE WHEN @BrVrab > 0 THEN ROUND(IFNULL(SUM(e.Vred), 0) / @BrVrab, 2) ELSE 0 END AS PoVraboten
FROM (SELECT 1 AS Rb, 'ORG' AS Uloga, @KoiOE AS Sif_GrOrg UNION ALL SELECT 2, 'MENZA', @KoiOEMenza
      UNION ALL SELECT 3, 'TRANSPORT', @KoiOETrans UNION ALL SELECT 4, 'ODRZUVANJE', @KoiOEOdrzuv) r
JOIN GrOrg g ON g.Sif_GrOrg = r.Sif_GrOrg
LEFT JOIN (SELECT c.Sif_GrOrg,
                  CASE WHEN ',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%' THEN 1 ELSE 0 END AS Ext,
                  s.Kolic * s.Cena * (1 - IFNULL(s.Uces, 0) / 100.0) AS Vred, s.Kolic * IFNULL(s.NabCena, 0) AS Nab
           FROM Stavr s JOIN SGrOrg c ON c.Sifra_OE = s.Sifra_OE
           WHERE s.VlIzl = 'I' AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
             AND (',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%'
               OR ',' || REPLACE(REPLACE(@TipDokProdInt, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')) e
       ON e.Sif_GrOrg = r.Sif_GrOrg
GROUP BY r.Rb, r.Uloga, r.Sif_GrOrg, g.Ime_GrOrg
ORDER BY r.Rb;
