-- Stand-in for SQL Server: procedure sp_Izlezi_PoOE (the subreport of IzvKomerc.TopOrgEd,
-- a-toplistaorg): every kind of document that took goods out of each unit (document items VlIzl
-- I) from @Datum_Od to @Datum_Do (@PoKojDatum V: by the date the document was entered), with its
-- documents, quantity and value, filtered by unit (@Sifra_OE or the list @KoiOE), articles
-- (range, group, subgroup, brand, supplier @Kto, divisions @Drugo1..5) and buyers (range, kind
-- @Sifra_Tip, divisions @Pod1..5). @Podred is the main report's order: this subreport keeps its
-- rows by unit and document type.
SELECT s.Sifra_OE AS Sifra_OE, s.Sifra_Dok AS Sifra_Dok, COALESCE(t.ImeDok, '') AS ImeDok,
       COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Vrednost
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN TipDok t ON t.Sifra_dok = s.Sifra_Dok
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
  AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@Pod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = @Pod1) AND (@Pod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = @Pod2)
  AND (@Pod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = @Pod3) AND (@Pod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = @Pod4)
  AND (@Pod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = @Pod5) AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1)
  AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5)
GROUP BY s.Sifra_OE, s.Sifra_Dok
ORDER BY s.Sifra_OE, s.Sifra_Dok;
