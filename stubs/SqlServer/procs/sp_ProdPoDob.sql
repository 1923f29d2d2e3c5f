-- Stand-in for SQL Server: procedure sp_ProdPoDob (IzvKomerc.ABC "ProdPoDob", a-prod_po_dob): what
-- went out of the units (document items VlIzl I, of document type @Sifra_Dok if given) from
-- @Datum_od to @Datum_do, by the articles' supplier (@DobavOd K: the article's, KatArt.Kto;
-- otherwise the item's, Stavr.Dobav): quantity, purchase value, sales value (with VAT when
-- @SoDanok is 'D') and the difference, filtered as sp_NulaProd.
SELECT COALESCE(NULLIF(CASE @DobavOd WHEN 'K' THEN k.Kto ELSE s.Dobav END, ''), '') AS Sifra_Dob, COALESCE(d.ImeKup, '') AS ImeDob,
       COUNT(DISTINCT s.Sifra_Art) AS BrArt, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS VrNabavna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 * CASE WHEN @SoDanok = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS VrProdazna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 - s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS Razlika
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Komint d ON d.Sifra_Kup = CASE @DobavOd WHEN 'K' THEN k.Kto ELSE s.Dobav END
WHERE s.VlIzl = 'I'
  AND (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok)
  AND (@Sifra_OE IS NULL OR (s.Sifra_OE = @Sifra_OE) <> (@KF_OE = 'D'))
  AND (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do))
  AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
  AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
  AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
  AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
GROUP BY 1
ORDER BY VrProdazna DESC;
