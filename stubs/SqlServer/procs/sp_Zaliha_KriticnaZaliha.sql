-- Stand-in for SQL Server: procedure sp_Zaliha_KriticnaZaliha, out-of-stock and critical stock
-- (a-outof, IzvKomerc.OutOf): for each article sold (items 'I' of Stavr) from @Datum_Prod_Od to
-- @Datum_Prod_Do in the unit @Sifra_OE or the units of the list @KoiOE, its stock at
-- @Datum_Prod_Do (in less out) and DenoviZal, the days that stock lasts at the period's daily
-- sales (0 = none left; a positive stock lasts at least 1 day). Only articles with fewer than 30
-- days of stock are returned. BezZalOd: the last document date (out of stock since); ZalihaDo:
-- @Datum_Prod_Do plus DenoviZal (the potential out-of-stock date). Filters: article range,
-- supplier account @Kto, group, subgroup, location, brand (sifra_drg), Drugo1..5.
SELECT Sifra_Art, ImeArt, DenoviZal, BezZalOd, date(DoDat, '+' || DenoviZal || ' days') AS ZalihaDo
FROM (
  SELECT Sifra_Art, ImeArt, Zaliha, BezZalOd, DoDat,
         CASE WHEN Zaliha <= 0 THEN 0
              ELSE MAX(1, CAST(Zaliha * Denovi / Prodadeno AS INT)) END AS DenoviZal
  FROM (
    SELECT a.Sifra_Art, a.ImeArt,
           SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha,
           SUM(CASE WHEN s.VlIzl = 'I' AND (@Datum_Prod_Od IS NULL OR s.Datum_Dok >= date(@Datum_Prod_Od))
                    THEN s.Kolic ELSE 0 END) AS Prodadeno,
           date(MAX(s.Datum_Dok)) AS BezZalOd,
           date(COALESCE(@Datum_Prod_Do, MAX(s.Datum_Dok))) AS DoDat,
           julianday(date(COALESCE(@Datum_Prod_Do, MAX(s.Datum_Dok))))
             - julianday(date(COALESCE(@Datum_Prod_Od, MIN(s.Datum_Dok)))) + 1 AS Denovi
    FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
    WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (@Datum_Prod_Do IS NULL OR s.Datum_Dok < date(@Datum_Prod_Do, '+1 day'))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Kto IS NULL OR a.kto = @Kto)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
      AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
      AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
      AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2)
      AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4)
      AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
    GROUP BY a.Sifra_Art, a.ImeArt
  ) t
  WHERE Prodadeno > 0
) k
WHERE DenoviZal < 30
ORDER BY Sifra_Art;
