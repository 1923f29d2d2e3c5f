-- Stand-in for SQL Server: procedure sp_ProdPoDob_Sporedba (IzvKomerc.ABC "ProdPoDob" with "Prethodna
-- baza" and "Prikazi razlika", a-prod_po_dob where Konfig PrethBaza names the previous year's
-- database): sp_ProdPoDob's sales by supplier (@DobavOd K: the article's, KatArt.Kto; otherwise the
-- item's, Stavr.Dobav), by subgroup too when @Grupiranje is 'P', from @Datum_od to @Datum_do beside
-- the same dates a year earlier in the previous database @BazaPreth (quantity, sales value, with VAT
-- when @SoDanok is 'D', and the difference to the purchase value), and the change in sales value.
-- The stand-in keeps every year in its one database: the previous database's sales are the items of
-- the year before in the same tables, and none when no previous database is sent. Filters as sp_ProdPoDob
-- (location and article marks too);
-- "Vkl finrazl" (@SoFinRazl 'D') counts the financial differences (RazlFin) in the purchase value as
-- sp_ProdPoDob does, in both periods.
WITH r AS (
    SELECT CASE WHEN (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do)) THEN 1 ELSE 0 END AS Tek,
           CASE WHEN @BazaPreth IS NOT NULL AND (@Datum_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_od, '-1 year'))
                     AND (@Datum_do IS NULL OR date(s.Datum_Dok) <= date(@Datum_do, '-1 year')) THEN 1 ELSE 0 END AS Preth,
           COALESCE(NULLIF(CASE @DobavOd WHEN 'K' THEN k.Kto ELSE s.Dobav END, ''), '') AS Sifra_Dob,
           CASE WHEN @Grupiranje = 'P' THEN COALESCE(k.Sifra_Podg, '') ELSE '' END AS Sifra_Podg,
           s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna) AS Nab,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
               / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS BezDanok,
           CASE WHEN @SoDanok = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS SoDanok
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    WHERE s.VlIzl = 'I'
      AND (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok)
      AND (@Sifra_OE IS NULL OR (s.Sifra_OE = @Sifra_OE) <> (@KF_OE = 'D'))
      AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
      AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
      AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
      AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
      AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Lokacija IS NULL OR (COALESCE(k.Lokacija, '') = @Lokacija) <> (@KF_Lokacija = 'D'))
      AND (@ADrugo1 IS NULL OR k.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR k.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR k.Drugo3 = @ADrugo3)
      AND (@ADrugo4 IS NULL OR k.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR k.Drugo5 = @ADrugo5)
    UNION ALL
    SELECT CASE WHEN (@Datum_od IS NULL OR date(f.Datum_Dok) >= date(@Datum_od)) AND (@Datum_do IS NULL OR date(f.Datum_Dok) <= date(@Datum_do)) THEN 1 ELSE 0 END,
           CASE WHEN @BazaPreth IS NOT NULL AND (@Datum_od IS NULL OR date(f.Datum_Dok) >= date(@Datum_od, '-1 year'))
                     AND (@Datum_do IS NULL OR date(f.Datum_Dok) <= date(@Datum_do, '-1 year')) THEN 1 ELSE 0 END,
           COALESCE(k.Kto, ''), CASE WHEN @Grupiranje = 'P' THEN COALESCE(k.Sifra_Podg, '') ELSE '' END, 0,
           CASE f.VlIzl WHEN 'V' THEN 1 ELSE -1 END * COALESCE(f.Iznos_Razl, 0), 0, 1
    FROM RazlFin f
    JOIN KatArt k ON k.Sifra_Art = f.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    WHERE @SoFinRazl = 'D'
      AND (@Sifra_OE IS NULL OR (f.Sifra_oe = @Sifra_OE) <> (@KF_OE = 'D'))
      AND (@Sifra_Podg IS NULL OR (k.Sifra_Podg = @Sifra_Podg) <> (@KF_Podg = 'D'))
      AND (@Sifra_Gr IS NULL OR (p.Sifra_Gr = @Sifra_Gr) <> (@KF_Gr = 'D'))
      AND (@Kto IS NULL OR (k.Kto = @Kto) <> (@KF_Kto = 'D'))
      AND (@Sifra_Brand IS NULL OR (k.Sifra_drg = @Sifra_Brand) <> (@KF_Brand = 'D'))
      AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Lokacija IS NULL OR (COALESCE(k.Lokacija, '') = @Lokacija) <> (@KF_Lokacija = 'D'))
      AND (@ADrugo1 IS NULL OR k.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR k.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR k.Drugo3 = @ADrugo3)
      AND (@ADrugo4 IS NULL OR k.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR k.Drugo5 = @ADrugo5))
SELECT s.Sifra_Dob, COALESCE(d.ImeKup, '') AS ImeDob, s.Sifra_Podg, COALESCE(p.Ime_Podg, '') AS ImePodg,
       SUM(s.Kolic * s.Tek) AS Kolic, ROUND(SUM(s.Nab * s.Tek), 2) AS VrNabavna,
       ROUND(SUM(s.BezDanok * s.SoDanok * s.Tek), 2) AS VrProdazna, ROUND(SUM((s.BezDanok - s.Nab) * s.Tek), 2) AS Razlika,
       SUM(s.Kolic * s.Preth) AS Kolic_Preth, ROUND(SUM(s.BezDanok * s.SoDanok * s.Preth), 2) AS VrProdazna_Preth,
       ROUND(SUM((s.BezDanok - s.Nab) * s.Preth), 2) AS Razlika_Preth,
       ROUND(SUM(s.BezDanok * s.SoDanok * s.Tek) - SUM(s.BezDanok * s.SoDanok * s.Preth), 2) AS RazlProdazna
FROM r s
LEFT JOIN Komint d ON d.Sifra_Kup = s.Sifra_Dob
LEFT JOIN Podgrupi p ON p.Sifra_Podg = s.Sifra_Podg
WHERE s.Tek = 1 OR s.Preth = 1
GROUP BY s.Sifra_Dob, s.Sifra_Podg
ORDER BY VrProdazna DESC, s.Sifra_Dob, s.Sifra_Podg;
