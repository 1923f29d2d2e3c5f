-- Stand-in for SQL Server: procedure sp_SporedbaProdazbaOdobrenija (IzvKomerc.VkrstProd, a-prodart_komint
-- with "Spor. prod. odobr." or its total variant, always in the grid): per article and buyer, what went
-- out (Stavr VlIzl I) from @Datum_Od to @Datum_Do against the approvals given on it in the same period
-- (StaDokrOdobr lines of the approval documents, by the approval's client): quantity, sales value
-- after discount, the approvals (net and with tax) and their share of the sales; @BrKoloni the number
-- of buyers. Filtered by unit (@Sifra_OE or the list @KoiOE), sales document types (@TipDokProd),
-- articles, buyers, supplier (@Kto), group, subgroup and brand.
DROP TABLE IF EXISTS temp.SporOdobr;
CREATE TEMP TABLE SporOdobr AS
SELECT s.Sifra_Art AS Sifra_Art, COALESCE(NULLIF(s.Sifra_Kup, ''), d.Sifra_Kup) AS Sifra_Kup, s.Kolic AS Kolic,
       s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
           / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS Prod,
       0 AS OdobrNeto, 0 AS OdobrBruto
FROM Stavr s
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
  AND (COALESCE(@TipDokProd, '') = '' OR instr(',' || replace(replace(@TipDokProd, '''', ''), ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
UNION ALL
SELECT o.Sifra_Art, d.Sifra_Kup, 0, 0, o.OdobrNeto, o.OdobrBruto
FROM StaDokrOdobr o
JOIN Dokr d ON d.Sifra_oe = o.Sifra_Oe AND d.Sifra_dok = o.Sifra_Dok AND d.Broj_dok = o.Broj_Dok
WHERE (@Sifra_OE IS NULL OR o.Sifra_Oe = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || o.Sifra_Oe || ',') > 0)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do));
DELETE FROM SporOdobr WHERE Sifra_Art NOT IN (
    SELECT k.Sifra_Art FROM KatArt k LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    WHERE (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand))
   OR (@Sifra_Kup_Od IS NOT NULL AND COALESCE(Sifra_Kup, '') < @Sifra_Kup_Od) OR (@Sifra_Kup_Do IS NOT NULL AND COALESCE(Sifra_Kup, '') > @Sifra_Kup_Do);
SELECT COUNT(DISTINCT COALESCE(Sifra_Kup, '')) AS BrKoloni FROM SporOdobr;
SELECT o.Sifra_Art, a.ImeArt AS ImeArt, COALESCE(o.Sifra_Kup, '') AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       SUM(o.Kolic) AS Kolicina, ROUND(SUM(o.Prod), 2) AS Vr_Prodazba, ROUND(SUM(o.OdobrNeto), 2) AS Vr_Odobr,
       ROUND(SUM(o.OdobrBruto), 2) AS Vr_OdobrBruto,
       ROUND(CASE WHEN SUM(o.Prod) = 0 THEN 0 ELSE 100.0 * SUM(o.OdobrNeto) / SUM(o.Prod) END, 2) AS Proc_Odobr
FROM SporOdobr o
LEFT JOIN KatArt a ON a.Sifra_Art = o.Sifra_Art
LEFT JOIN Komint m ON m.Sifra_Kup = o.Sifra_Kup
GROUP BY o.Sifra_Art, COALESCE(o.Sifra_Kup, '')
ORDER BY CASE WHEN @Podred = 'A' THEN a.ImeArt END, o.Sifra_Art, COALESCE(o.Sifra_Kup, '');
