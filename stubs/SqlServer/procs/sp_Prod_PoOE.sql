-- Stand-in for SQL Server: procedure sp_Prod_PoOE (IzvKomerc.TopOrgEd, a-toplistaorg): the sales of
-- each unit: what went out of it (document items VlIzl I, of document type @TipDokProd if given)
-- from @Datum_Od to @Datum_Do: documents, quantity, purchase and sales value and the difference,
-- filtered by unit, articles, buyers, group, subgroup, supplier (@Kto) and brand; in the order
-- @Podred (S code, A name, 1 documents, 2 quantity, otherwise value).
SELECT s.Sifra_OE AS Sifra_OE, COALESCE(o.ImeOrg, '') AS ImeOrg, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok,
       SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS VrNabavna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Vrednost,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 - s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS Razlika
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY s.Sifra_OE
ORDER BY CASE @Podred WHEN 'S' THEN s.Sifra_OE WHEN 'A' THEN o.ImeOrg END,
         CASE @Podred WHEN '1' THEN -BrDok WHEN '2' THEN -Kolic ELSE -Vrednost END;
