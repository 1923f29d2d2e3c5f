-- Stand-in for SQL Server: procedure sp_ProdazbaPodNabCena (IzvKomerc.ProdPoNabC, a-prod_ponabC):
-- the items that went out of the units (document items VlIzl I, of document type @TipDokProd if
-- given) from @Datum_Od to @Datum_Do at a price (less discount and VAT) under the purchase price
-- (@KojaNabavna D: the item's own, otherwise the article's), with the loss; filtered by unit,
-- articles, buyers, buyer types (the screen's quoted list @Tipkup), group, subgroup, supplier (@Kto) and brand; also by the units @KoiOE,
-- the buyers' divisions @Pod1..5, type @Sifra_Tip, cities and regions, the articles' marks
-- @Drugo1..5 and location, the types of the list @TipDokProd and the salesman @Sifra_Pat (the
-- document's, or with @KomercKako 'T' the buyer's). With @Komint_Kobj 'O' the buyer's name is the
-- document's object's. @PoKojDatum changes nothing: the items hold one date.
SELECT date(s.Datum_Dok) AS Datum_Dok, s.Sifra_Dok AS Sifra_Dok, s.Broj_Dok AS Broj_Dok,
       COALESCE(s.Sifra_Kup, d.Sifra_Kup, '') AS Sifra_Kup,
       COALESCE(CASE WHEN @Komint_Kobj = 'O' THEN (SELECT ImeObj FROM KObj WHERE Sifra_Kup = m.Sifra_Kup AND Sifra_Obj = d.Sifra_Obj) END, m.ImeKup, '') AS ImeKup,
       s.Sifra_Art AS Sifra_Art, k.ImeArt AS ImeArt, s.Kolic AS Kolic,
       ROUND(COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
             / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END, 2) AS ProdCena,
       CASE WHEN @KojaNabavna = 'D' THEN COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) ELSE k.Nabavna END AS NabCena,
       ROUND(s.Kolic * (COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
             / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
             - CASE WHEN @KojaNabavna = 'D' THEN COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) ELSE k.Nabavna END), 2) AS Razlika
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
WHERE s.VlIzl = 'I' AND s.Kolic > 0
  AND (@TipDokProd IS NULL OR instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Pod1 IS NULL OR m.Kdrugo1 = @Pod1) AND (@Pod2 IS NULL OR m.Kdrugo2 = @Pod2) AND (@Pod3 IS NULL OR m.Kdrugo3 = @Pod3)
  AND (@Pod4 IS NULL OR m.Kdrugo4 = @Pod4) AND (@Pod5 IS NULL OR m.Kdrugo5 = @Pod5) AND (@Sifra_Tip IS NULL OR m.Sifra_Tip = @Sifra_Tip)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
  AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5) AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Tipkup IS NULL OR instr(@Tipkup, '''' || m.TipKup || '''') > 0)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
  AND COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
      / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
      < CASE WHEN @KojaNabavna = 'D' THEN COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) ELSE k.Nabavna END
ORDER BY s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Art;
