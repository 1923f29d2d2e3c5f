-- Stand-in for SQL Server: procedure sp_Prod_PoDok_PoBrend_Rovita (IzvKomerc.BrandTopPoMes, a-brand_pomes
-- with "Podelba 4 po datum"): day by day, the sales by article division 4 (KatArt.Drugo4, Drugo4):
-- what went out of the units (document items VlIzl I, of the sales types @TipDokProd if given) from
-- @Datum_Od to @Datum_Do, the quantity, weight and value (price less discount, without tax), filtered
-- by unit (@Sifra_OE or the list @KoiOE), articles, buyers, brands (@Sifra_Brand_Od..Do), supplier
-- (@Kto, the document's client), group, subgroup and the document's salesman (@Sifra_Pat).
SELECT date(s.Datum_Dok) AS Datum, k.Drugo4 AS Sifra_4, COALESCE(d4.Ime_4, '') AS Ime_4,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * COALESCE(k.tezina, 0)), 3) AS Tezina,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Vrednost
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Drugo4 d4 ON d4.Sifra_4 = k.Drugo4
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (COALESCE(@TipDokProd, '') = '' OR ',' || REPLACE(@TipDokProd, '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Brand_Od IS NULL OR k.Sifra_drg >= @Sifra_Brand_Od) AND (@Sifra_Brand_Do IS NULL OR k.Sifra_drg <= @Sifra_Brand_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
GROUP BY date(s.Datum_Dok), k.Drugo4
ORDER BY date(s.Datum_Dok), k.Drugo4;
