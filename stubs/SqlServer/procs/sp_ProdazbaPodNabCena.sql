-- Stand-in for SQL Server: procedure sp_ProdazbaPodNabCena (IzvKomerc.ProdPoNabC, a-prod_ponabC):
-- the items that went out of the units (document items VlIzl I, of document type @TipDokProd if
-- given) from @Datum_Od to @Datum_Do at a price (less discount and VAT) under the purchase price
-- (@KojaNabavna D: the item's own, otherwise the article's), with the loss; filtered by unit,
-- articles, buyers, buyer type, group, subgroup, supplier (@Kto) and brand.
SELECT date(s.Datum_Dok) AS Datum_Dok, s.Sifra_Dok AS Sifra_Dok, s.Broj_Dok AS Broj_Dok,
       COALESCE(s.Sifra_Kup, d.Sifra_Kup, '') AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup,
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
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Tipkup IS NULL OR m.TipKup = @Tipkup)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
  AND COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
      / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
      < CASE WHEN @KojaNabavna = 'D' THEN COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) ELSE k.Nabavna END
ORDER BY s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_Art;
