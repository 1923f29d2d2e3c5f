-- Stand-in for SQL Server: procedure sp_spec_pop_lista (a-blan_pop_lista's "Specijalen" list for a
-- period, shown when Konfig Spec_Pop_Lista is 'D'; IzvCD.BlnPopListaProPer): the counting list of
-- unit @Sifra_OE with each article's stock before @PocDatum, what came in and went out from
-- @PocDatum to @KrDatum and the stock then (its document items, Stavr, VlIzl 'V' in, 'I' out), at
-- the article's current price in the unit (its price change saved last, RazlCeni, else KatArt.Cena, with its tariff's VAT when @SoDDV is 'D') and value, and an
-- empty column for the counted quantity (Popisano). Filters: article range, supplier @Kto, group,
-- subgroup, location, tariff, brand (sifra_drg), collective brand @Sifra_ZBrand (the brands whose
-- DrgPodel.Sifra_drg1 it is), marks @Drugo1 .. @Drugo5; @Koi_Artikli R stock not zero, P positive,
-- N negative, 0 zero (none: all). @Podred S by code, A by name, L by location, K by tariff.
-- @Lista_Ime (Konfig Spec_Pop_Lista_Ime) only names the list.
WITH P AS (
    SELECT s.Sifra_Art,
        SUM(CASE WHEN date(s.Datum_Dok) < date(@PocDatum) THEN CASE WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE s.Kolic END ELSE 0 END) AS PocZaliha,
        SUM(CASE WHEN date(s.Datum_Dok) >= date(@PocDatum) AND s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
        SUM(CASE WHEN date(s.Datum_Dok) >= date(@PocDatum) AND s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez
    FROM Stavr s
    WHERE s.Sifra_OE = @Sifra_OE AND date(s.Datum_Dok) <= date(@KrDatum)
    GROUP BY s.Sifra_Art)
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.lokacija AS Lokacija, a.sifra_tar AS Sifra_Tar, P.PocZaliha, P.Vlez, P.Izlez,
       P.PocZaliha + P.Vlez - P.Izlez AS Zaliha,
       ROUND(COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena) * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) AS Cena,
       ROUND((P.PocZaliha + P.Vlez - P.Izlez) * COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena) * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) AS Vrednost,
       NULL AS Popisano
FROM P JOIN KatArt a ON a.Sifra_Art = P.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
WHERE (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.kto = @Kto) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg) AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
  AND (@Sifra_Tar IS NULL OR a.sifra_tar = @Sifra_Tar) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@Sifra_ZBrand IS NULL OR a.sifra_drg IN (SELECT Sifra_Drg FROM DrgPodel WHERE CAST(Sifra_drg1 AS INTEGER) = CAST(@Sifra_ZBrand AS INTEGER)))
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
  AND (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'R' AND P.PocZaliha + P.Vlez - P.Izlez <> 0)
       OR (@Koi_Artikli = 'P' AND P.PocZaliha + P.Vlez - P.Izlez > 0) OR (@Koi_Artikli = 'N' AND P.PocZaliha + P.Vlez - P.Izlez < 0)
       OR (@Koi_Artikli = '0' AND P.PocZaliha + P.Vlez - P.Izlez = 0))
ORDER BY CASE @Podred WHEN 'A' THEN a.ImeArt WHEN 'L' THEN a.lokacija WHEN 'K' THEN a.sifra_tar ELSE a.Sifra_Art END, a.Sifra_Art;
