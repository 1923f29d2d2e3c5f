-- Stand-in for SQL Server: procedure sp_Pregl_Dokr_Prev (a-zb-mark-prev, ObrZbMarkPrev.ZemiFakturi;
-- a-zatv-den-isp): the delivery documents of a unit (@Sifra_Oe) or of a group of units (@KoiOe,
-- SGrOrg) of up to four types in a period, with their buyer, city and carrier. @BezPrevoznik 'D'
-- gives those without a carrier, 'N' those with one (@Sifra_Prev when given), 'S' all;
-- @BezKasiP 'D' leaves out those with a cash receipt (KasStav.DokrId); @Sifra_Pat and @Smena narrow them further. Weight and volume from the items' articles.
SELECT d.DokrID AS DokrId, d.Sifra_oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Toc200, d.Sifra_Kup, d.Sifra_Obj, k.ImeKup, '' AS ImeObj, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad,
       k.Adresa, d.Sifra_Pat, IFNULL(k1.Ime_1K, '') AS Ime_1K, IFNULL(d.Broj_nal, 0) AS Broj_Nal, d.Sifra_Prev, p.ImePrev, IFNULL(d.Opis, '') AS Opis,
       IFNULL((SELECT SUM(s.Kolic * IFNULL(a.tezina, 0)) FROM Stavr s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE s.DokrID = d.DokrID), 0) AS Tezina,
       IFNULL((SELECT SUM(s.Kolic * IFNULL(a.Volumen, 0)) FROM Stavr s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE s.DokrID = d.DokrID), 0) AS Volumen
FROM Dokr d
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN KDrugo1 k1 ON k1.Sifra_1K = k.Kdrugo1
LEFT JOIN Prevoznik p ON p.Sifra_Prev = d.Sifra_Prev
WHERE (@Sifra_Oe IS NULL OR d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER))
  AND (@KoiOe IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOe))
  AND d.Sifra_dok IN (CAST(@Sifra_Dok AS INTEGER), CAST(@Sifra_Dok2 AS INTEGER), CAST(@Sifra_Dok3 AS INTEGER), CAST(@Sifra_Dok4 AS INTEGER))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (IFNULL(@BezPrevoznik, 'S') = 'S' OR (@BezPrevoznik = 'D' AND IFNULL(d.Sifra_Prev, '') = '')
       OR (@BezPrevoznik = 'N' AND IFNULL(d.Sifra_Prev, '') <> ''))
  AND (@Sifra_Prev IS NULL OR d.Sifra_Prev = @Sifra_Prev)
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
  AND (@Smena IS NULL OR d.Ispratnica = @Smena)
  AND (IFNULL(@BezKasiP, 'N') <> 'D' OR NOT EXISTS (SELECT 1 FROM KasStav c WHERE c.DokrId = d.DokrID))
ORDER BY CASE @Podred WHEN 'P' THEN d.Sifra_Prev WHEN 'K' THEN d.Sifra_Kup WHEN 'D' THEN d.Datum_dok ELSE IFNULL(g.ImeGrad, k.SMesto) END,
         d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
