-- Stand-in for SQL Server: procedure sp_AnalizaNaNaracki (MaskSostNarac, a-sost_narac: composing
-- an order to a supplier; IzvKomerc.AnalSledNarac, a-anal_narac): the articles of supplier @Kto
-- (KatArt.Kto), group, subgroup and code range given with their stock in unit @Sifra_OE_Zal or
-- the units @KoiOE_Zal (a list such as '1,2'; none: all), what went out of unit @Sifra_OE_Prod or
-- the units @KoiOE_Prod (document items VlIzl I) from @Datum_Od to @Datum_Do, the last receipt into
-- the stock's units (of type @Sifra_Dok_Priem if there is one, otherwise the last incoming item) and the last order
-- (of type @Sifra_Nar in unit @Sifra_OE_Nar when given) with whether it was delivered; in code
-- order (@Podred S) or by name (A).
SELECT k.Sifra_Art AS Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera,
       (SELECT COALESCE(SUM(CASE z.VlIzl WHEN 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
        WHERE z.Sifra_Art = k.Sifra_Art AND (@Sifra_OE_Zal IS NULL OR z.Sifra_OE = @Sifra_OE_Zal) AND (COALESCE(@KoiOE_Zal, '') = '' OR ',' || @KoiOE_Zal || ',' LIKE '%,' || z.Sifra_OE || ',%')) AS Zaliha,
       (SELECT COALESCE(SUM(z.Kolic), 0) FROM Stavr z
        WHERE z.Sifra_Art = k.Sifra_Art AND z.VlIzl = 'I' AND date(z.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
          AND (@Sifra_OE_Prod IS NULL OR z.Sifra_OE = @Sifra_OE_Prod) AND (COALESCE(@KoiOE_Prod, '') = '' OR ',' || @KoiOE_Prod || ',' LIKE '%,' || z.Sifra_OE || ',%')) AS Prodazba,
       COALESCE((SELECT z.Kolic FROM Stavr z WHERE z.Sifra_Art = k.Sifra_Art AND z.VlIzl = 'V'
                 AND (@Sifra_OE_Zal IS NULL OR z.Sifra_OE = @Sifra_OE_Zal) AND (COALESCE(@KoiOE_Zal, '') = '' OR ',' || @KoiOE_Zal || ',' LIKE '%,' || z.Sifra_OE || ',%')
                 ORDER BY z.Sifra_Dok = CAST(@Sifra_Dok_Priem AS TEXT) DESC, z.Datum_Dok DESC LIMIT 1), 0) AS KolPoslPriem,
       (SELECT z.Datum_Dok FROM Stavr z WHERE z.Sifra_Art = k.Sifra_Art AND z.VlIzl = 'V'
        AND (@Sifra_OE_Zal IS NULL OR z.Sifra_OE = @Sifra_OE_Zal) AND (COALESCE(@KoiOE_Zal, '') = '' OR ',' || @KoiOE_Zal || ',' LIKE '%,' || z.Sifra_OE || ',%')
        ORDER BY z.Sifra_Dok = CAST(@Sifra_Dok_Priem AS TEXT) DESC, z.Datum_Dok DESC LIMIT 1) AS DatPoslPriem,
       COALESCE((SELECT t.Kolic FROM StaNaracki t JOIN Naracki n ON n.NarID = t.NarID
                 WHERE t.Sifra_Art = k.Sifra_Art AND (@Sifra_OE_Nar IS NULL OR n.Sifra_oe = @Sifra_OE_Nar) AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
                 ORDER BY n.Datum_nar DESC, n.Broj_nar DESC LIMIT 1), 0) AS KolPoslNar,
       (SELECT n.Datum_nar FROM StaNaracki t JOIN Naracki n ON n.NarID = t.NarID
        WHERE t.Sifra_Art = k.Sifra_Art AND (@Sifra_OE_Nar IS NULL OR n.Sifra_oe = @Sifra_OE_Nar) AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
        ORDER BY n.Datum_nar DESC, n.Broj_nar DESC LIMIT 1) AS DatPoslNar,
       COALESCE((SELECT COALESCE(NULLIF(t.Realiziran, ''), n.Stat_Nar) FROM StaNaracki t JOIN Naracki n ON n.NarID = t.NarID
                 WHERE t.Sifra_Art = k.Sifra_Art AND (@Sifra_OE_Nar IS NULL OR n.Sifra_oe = @Sifra_OE_Nar) AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
                 ORDER BY n.Datum_nar DESC, n.Broj_nar DESC LIMIT 1), '') AS Realiziran,
       COALESCE(k.imakomerc, 0) AS ImaKomerc, COALESCE(k.imabroevi, 0) AS ImaBroevi
FROM KatArt k
WHERE (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR k.Sifra_Podg IN (SELECT p.Sifra_Podg FROM Podgrupi p WHERE p.Sifra_Gr = @Sifra_Gr))
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
ORDER BY CASE WHEN @Podred = 'A' THEN k.ImeArt END, k.Sifra_Art;
