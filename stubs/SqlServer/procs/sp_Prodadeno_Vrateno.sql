-- Stand-in for SQL Server: procedure sp_Prodadeno_Vrateno (IzvKomerc.ProdVratSite, sold and
-- returned, a-prodsovrat): per article, what went out of the units in the period (document items
-- VlIzl I) and what came back (the same items with a negative quantity, e.g. the register's
-- returns), with their values and the return's share of the sale.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera,
       SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic ELSE 0 END) AS Prodadeno,
       -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic ELSE 0 END) AS Vrateno,
       ROUND(SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) ELSE 0 END), 2) AS VrednProdadeno,
       -ROUND(SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) ELSE 0 END), 2) AS VrednVrateno,
       ROUND(100.0 * -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic ELSE 0 END) / NULLIF(SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic ELSE 0 END), 0), 2) AS ProcVrateno
FROM Stavr s
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Obj IS NULL OR EXISTS (SELECT 1 FROM Dokr d WHERE d.DokrID = s.DokrID AND d.Sifra_Obj = @Sifra_Obj))
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
