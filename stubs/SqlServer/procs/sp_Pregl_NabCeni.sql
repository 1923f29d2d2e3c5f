-- Stand-in for SQL Server: procedure sp_Pregl_NabCeni, the purchase prices for a group of units
-- (a-ceni_po_grorged "Cen gr OE nab", IzvMater.CeniPoGOrged): per article received (items Stavr in
-- direction V) in the units of group @GrOrgEdZaNabCeni (SGrOrg; every unit when null) up to @Datum_Do,
-- the last purchase price (the latest entry's NabCena, else its price) with its date, the average
-- purchase price and the catalog's (KatArt.Nabavna), within the article range, supplier account
-- (@Kto), group, subgroup, location, tariff and brand (@Sifra_Brand, KatArt.sifra_drg) when given.
-- @Tip_Podr 'A' orders by name, otherwise by code; @Sifra_ZBrand picks nothing more.
SELECT k.Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, k.Sifra_Podg AS Sifra_Podg, k.Sifra_Tar AS Sifra_Tar, IFNULL(k.Nabavna, 0) AS Nabavna,
       (SELECT COALESCE(NULLIF(s2.NabCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = k.Sifra_Art AND s2.VlIzl = 'V'
          AND (@GrOrgEdZaNabCeni IS NULL OR s2.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @GrOrgEdZaNabCeni))
          AND (@Datum_Do IS NULL OR date(s2.Datum_Dok) <= date(@Datum_Do)) ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslNabCena,
       MAX(s.Datum_Dok) AS DatumPoslNab,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), s.Cena)) / NULLIF(SUM(s.Kolic), 0), 4) AS ProsNabCena
FROM Stavr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE s.VlIzl = 'V'
  AND (@GrOrgEdZaNabCeni IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @GrOrgEdZaNabCeni))
  AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Od IS NULL OR k.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR k.Sifra_Art <= @Sifra_Do)
  AND (@Kto IS NULL OR k.kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR k.Lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR k.Sifra_Tar = @Sifra_Tar)
  AND (@Sifra_Brand IS NULL OR k.sifra_drg = @Sifra_Brand)
GROUP BY k.Sifra_Art
ORDER BY CASE WHEN @Tip_Podr = 'A' THEN k.ImeArt ELSE k.Sifra_Art END;
