-- Stand-in for SQL Server: procedure sp_CRR_Level_KPI (IzvKomerc.CRRKPI, a-CRR_KPI): one row a salesman
-- of the orders of the checked order types @Sifra_Nar (all when none) in the date range, the
-- salesmen in the list @KoiPat_Naracki (all when none): the orders and their ordered quantity, what
-- the documents made from them delivered (fill rate CFR %), and what came back in the same range on
-- documents of the checked types @Sifra_Dok_Storno (incoming items; all types when none) of unit
-- @Sifra_OE_Storno for that salesman (CRR % of the delivered).
WITH Nar AS (
    SELECT n.Sifra_Pat, n.NarID, s.Kolic,
           IFNULL((SELECT SUM(i.Kolic) FROM Dokr d JOIN Stavr i ON i.DokrID = d.DokrID
                   WHERE d.Sifra_OeNar = CAST(n.Sifra_oe AS TEXT) AND d.Sifra_Nar = CAST(n.Sifra_nar AS TEXT)
                     AND d.Broj_Nar = CAST(n.Broj_nar AS TEXT) AND i.Sifra_Art = s.Sifra_Art AND i.VlIzl = 'I'), 0) AS Isporacano
    FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID
    WHERE (@Sifra_Nar IS NULL OR ',' || REPLACE(@Sifra_Nar, ' ', '') || ',' LIKE '%,' || n.Sifra_nar || ',%')
      AND (@KoiPat_Naracki IS NULL OR ',' || REPLACE(@KoiPat_Naracki, ' ', '') || ',' LIKE '%,' || n.Sifra_Pat || ',%')
      AND (@Datum_Dok_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Dok_Do))
), Pat AS (
    SELECT Sifra_Pat, COUNT(DISTINCT NarID) AS BrNaracki, SUM(Kolic) AS Naracano, SUM(Isporacano) AS Isporacano FROM Nar GROUP BY Sifra_Pat
)
SELECT p.Sifra_Pat, t.ImePat, p.BrNaracki, p.Naracano, p.Isporacano,
       ROUND(100.0 * p.Isporacano / NULLIF(p.Naracano, 0), 2) AS CFR,
       IFNULL(v.Vrateno, 0) AS Vrateno, ROUND(100.0 * IFNULL(v.Vrateno, 0) / NULLIF(p.Isporacano, 0), 2) AS CRR
FROM Pat p LEFT JOIN Patnici t ON CAST(t.Sifra_Pat AS TEXT) = p.Sifra_Pat
LEFT JOIN (SELECT d.Sifra_Pat, SUM(i.Kolic) AS Vrateno FROM Dokr d JOIN Stavr i ON i.DokrID = d.DokrID
           WHERE i.VlIzl = 'V' AND d.Sifra_OeNar IS NULL
             AND (@Sifra_Dok_Storno IS NULL OR ',' || REPLACE(@Sifra_Dok_Storno, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
             AND (@Sifra_OE_Storno IS NULL OR d.Sifra_oe = @Sifra_OE_Storno)
             AND (@Datum_Dok_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Dok_Do))
           GROUP BY d.Sifra_Pat) v ON v.Sifra_Pat = p.Sifra_Pat
ORDER BY p.Sifra_Pat;
