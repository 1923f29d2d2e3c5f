-- Stand-in for SQL Server: procedure sp_ProdPoDob (IzvKomerc.ABC "ProdPoDob", a-prod_po_dob): what
-- went out of the units (document items VlIzl I, of document type @Sifra_Dok if given) from
-- @Datum_od to @Datum_do, by the articles' supplier (@DobavOd K: the article's, KatArt.Kto;
-- otherwise the item's, Stavr.Dobav): quantity, purchase value, sales value (with VAT when
-- @SoDanok is 'D') and the difference, filtered as sp_NulaProd and by the article's location
-- (@Lokacija, KatArt.Lokacija; @KF_Lokacija 'D' all but it) and marks @ADrugo1..5. "Vkl finrazl" (@SoFinRazl 'D') adds
-- the financial differences (RazlFin) of the same units, dates and articles to the purchase value
-- and the difference (an entry raises the purchase value, an exit lowers it), by the article's
-- supplier (KatArt.Kto: a financial difference has no item's supplier).
SELECT Sifra_Dob, COALESCE(d.ImeKup, '') AS ImeDob, COUNT(DISTINCT s.Sifra_Art) AS BrArt, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Nab), 2) AS VrNabavna, ROUND(SUM(s.Prod), 2) AS VrProdazna, ROUND(SUM(s.BezDanok - s.Nab), 2) AS Razlika
FROM (
SELECT COALESCE(NULLIF(CASE @DobavOd WHEN 'K' THEN k.Kto ELSE s.Dobav END, ''), '') AS Sifra_Dob, s.Sifra_Art, s.Kolic,
       s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) AS Nab,
       s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 * CASE WHEN @SoDanok = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS Prod,
       s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS BezDanok
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE s.VlIzl = 'I'
  AND (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok)
  AND (@Sifra_OE IS NULL OR (s.Sifra_OE = @Sifra_OE) <> (@KF_OE = 'D'))
  AND (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do))
  AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
  AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
  AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
  AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
  AND (@Lokacija IS NULL OR (COALESCE(k.Lokacija, '') = @Lokacija) <> (@KF_Lokacija = 'D'))
  AND (@ADrugo1 IS NULL OR k.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR k.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR k.Drugo3 = @ADrugo3)
  AND (@ADrugo4 IS NULL OR k.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR k.Drugo5 = @ADrugo5)
UNION ALL
SELECT COALESCE(k.Kto, ''), NULL, 0, CASE r.VlIzl WHEN 'V' THEN 1 ELSE -1 END * COALESCE(r.Iznos_Razl, 0), 0, 0
FROM RazlFin r
JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE @SoFinRazl = 'D'
  AND (@Sifra_OE IS NULL OR (r.Sifra_oe = @Sifra_OE) <> (@KF_OE = 'D'))
  AND (@Datum_od IS NULL OR date(r.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(r.Datum_Dok) <= date(@Datum_do))
  AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
  AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
  AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
  AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
  AND (@Lokacija IS NULL OR (COALESCE(k.Lokacija, '') = @Lokacija) <> (@KF_Lokacija = 'D'))
  AND (@ADrugo1 IS NULL OR k.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR k.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR k.Drugo3 = @ADrugo3)
  AND (@ADrugo4 IS NULL OR k.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR k.Drugo5 = @ADrugo5)
) s
LEFT JOIN Komint d ON d.Sifra_Kup = s.Sifra_Dob
GROUP BY Sifra_Dob
ORDER BY VrProdazna DESC;
