-- Stand-in for SQL Server: procedure sp_Art_TopLista_Nabavki_SoProd (IzvKomerc.TopListi, a-toplistavred
-- with "Nabavki" and "Prik. prodazba": the top list of purchases with the sales beside them): the
-- articles that came into the units (document items VlIzl V, of the purchase types @TipDokNab if
-- given) in the period with the quantity and value bought, and the quantity and value the same units
-- sold of them in the period (items VlIzl I, of the sales types @TipDokProd if given), filtered by unit
-- (@Sifra_OE or the list @KoiOE), articles, subgroup and group; @Kolku keeps the first ones in the
-- order @Podred: S code, A name, 2 quantity, anything else value bought.
WITH S AS (
    SELECT s.Sifra_Art, s.VlIzl, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Stavr s
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    WHERE s.VlIzl IN ('V', 'I')
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (s.VlIzl = 'I' OR COALESCE(@TipDokNab, '') = '' OR ',' || REPLACE(@TipDokNab, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (s.VlIzl = 'V' OR COALESCE(@TipDokProd, '') = '' OR ',' || REPLACE(@TipDokProd, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr))
SELECT S.Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera,
       SUM(CASE WHEN S.VlIzl = 'V' THEN S.Kolic ELSE 0 END) AS Kolic,
       ROUND(SUM(CASE WHEN S.VlIzl = 'V' THEN S.Vred ELSE 0 END), 2) AS Vrednost,
       SUM(CASE WHEN S.VlIzl = 'I' THEN S.Kolic ELSE 0 END) AS KolicProd,
       ROUND(SUM(CASE WHEN S.VlIzl = 'I' THEN S.Vred ELSE 0 END), 2) AS VrednostProd
FROM S
LEFT JOIN KatArt k ON k.Sifra_Art = S.Sifra_Art
GROUP BY S.Sifra_Art
HAVING SUM(CASE WHEN S.VlIzl = 'V' THEN 1 ELSE 0 END) > 0
ORDER BY CASE @Podred WHEN 'S' THEN S.Sifra_Art WHEN 'A' THEN k.ImeArt END,
         CASE @Podred WHEN '2' THEN -SUM(CASE WHEN S.VlIzl = 'V' THEN S.Kolic ELSE 0 END)
              ELSE -SUM(CASE WHEN S.VlIzl = 'V' THEN S.Vred ELSE 0 END) END
LIMIT COALESCE(@Kolku, -1);
