-- Stand-in for SQL Server: procedure sp_Brand_TopLista (IzvKomerc.TopListi, a-toplistavred with "Po brend":
-- the top list of sales by brand): the brands (KatArt.Sifra_drg, DrgPodel, with their collective brand
-- Sifra_drg1) of the articles that went out of the units (document items VlIzl I, of the sales types
-- @TipDokProd if given) in the period, with how many documents, the quantity and the value (price less
-- discount), filtered by unit (@Sifra_OE or the list @KoiOE), articles, clients (@Kto or the range
-- @Sifra_Kup_Od..Do), the brand @Sifra_Brand or the list @Koi_Brandovi, the salesman of the document
-- (@Sifra_Pat), subgroup and group; @Kolku keeps the first ones in the order @Podred: S code, A name,
-- 1 documents, 2 quantity, anything else value.
WITH P AS (
    SELECT k.Sifra_drg AS Sifra_Brand, COALESCE(s.DokrID, s.DokID) AS Dok, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE s.VlIzl = 'I' AND k.Sifra_drg IS NOT NULL
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (COALESCE(@TipDokProd, '') = '' OR ',' || REPLACE(@TipDokProd, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (COALESCE(@Kto, '') = '' OR ',' || REPLACE(@Kto, '''', '') || ',' LIKE '%,' || s.Sifra_Kup || ',%')
      AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
      AND (COALESCE(@Koi_Brandovi, '') = '' OR ',' || REPLACE(@Koi_Brandovi, '''', '') || ',' LIKE '%,' || k.Sifra_drg || ',%')
      AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr))
SELECT P.Sifra_Brand, b.Ime AS Ime_Brand, b.Sifra_drg1 AS Sifra_ZBrand, COUNT(DISTINCT P.Dok) AS BrIzlezi,
       SUM(P.Kolic) AS Kolic, ROUND(SUM(P.Vred), 2) AS Vrednost
FROM P
LEFT JOIN DrgPodel b ON b.Sifra_Drg = P.Sifra_Brand
GROUP BY P.Sifra_Brand
ORDER BY CASE @Podred WHEN 'S' THEN P.Sifra_Brand WHEN 'A' THEN b.Ime END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT P.Dok) WHEN '2' THEN -SUM(P.Kolic) ELSE -SUM(P.Vred) END
LIMIT COALESCE(@Kolku, -1);
