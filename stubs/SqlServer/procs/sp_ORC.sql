-- Stand-in for SQL Server: procedure sp_ORC (IzvKomerc.ABC "razlceni", a-razlceni): the realised
-- price difference by article: what went out of the units (document items VlIzl I, of document
-- type @TipDokProd if given) from @Datum_od to @Datum_do, its purchase and sales value (with VAT
-- when @SoDDV is 'D') and the difference with its share of the purchase value, filtered by unit,
-- subgroup, group, supplier (@KoiKta), brand (each KF flag 'D' excludes instead), buyer and articles.
SELECT s.Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS VrNabavna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS VrProdazna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 - s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS Razlika,
       ROUND(100.0 * SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 - s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna))
             / NULLIF(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 0), 2) AS ProcRazl
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@KoiOE IS NULL OR (s.Sifra_OE = @KoiOE) <> (@KFKoiOE = 'D'))
  AND (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do))
  AND (@KoiPodg IS NULL OR (k.Sifra_Podg = @KoiPodg) <> (@KFKoiPodg = 'D'))
  AND (@KoiGr IS NULL OR (p.Sifra_Gr = @KoiGr) <> (@KFKoiGr = 'D'))
  AND (@KoiKta IS NULL OR (k.Kto = @KoiKta) <> (@KFKoiKta = 'D'))
  AND (@KoiBrand IS NULL OR (k.Sifra_drg = @KoiBrand) <> (@KFKoiBrand = 'D'))
  AND (@Sifra_Kup IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) = @Sifra_Kup)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
