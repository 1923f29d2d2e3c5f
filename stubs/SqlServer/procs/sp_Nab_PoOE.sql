-- Stand-in for SQL Server: procedure sp_Nab_PoOE (IzvKomerc.TopOrgEd, a-toplistaorg with "Nabavki": the
-- purchases of each unit): what came into each unit (document items VlIzl V) from @Datum_Od to
-- @Datum_Do: documents, suppliers, quantity and value (price less discount), filtered by unit
-- (@Sifra_OE or the list @KoiOE), articles, suppliers (@Kto or the range @Sifra_Kup_Od..Do), group,
-- subgroup and brand; in the order @Podred (S code, A name, 1 documents, 2 quantity, otherwise value).
SELECT s.Sifra_OE AS Sifra_OE, COALESCE(o.ImeOrg, '') AS ImeOrg, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok,
       COUNT(DISTINCT s.Sifra_Kup) AS Br_Dobav, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)), 2) AS Vrednost
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
WHERE s.VlIzl = 'V'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR ',' || REPLACE(@KoiOE, '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (COALESCE(@Kto, '') = '' OR ',' || REPLACE(@Kto, '''', '') || ',' LIKE '%,' || s.Sifra_Kup || ',%')
  AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY s.Sifra_OE
ORDER BY CASE @Podred WHEN 'S' THEN s.Sifra_OE WHEN 'A' THEN o.ImeOrg END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) WHEN '2' THEN -SUM(s.Kolic)
              ELSE -SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) END;
