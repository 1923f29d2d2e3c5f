-- Stand-in for SQL Server: procedure sp_RazlCeniLanvenexCenGrOrg, the articles whose price in a unit's
-- groups differs from the catalog's (a-ceni_po_grorged "Razlcenisoart", IzvMater.RazlCeniLanvenexCenGrOrg):
-- for each group of units holding unit @Sifra_Oe (SGrOrg) the articles with a group price (CenGrOrg)
-- other than the catalog's sales price (KatArt.Cena), with both prices and the difference, within the
-- article range, supplier account (@Kto), group, subgroup, location and tariff when given.
SELECT c.Sif_GrOrg, g.Ime_GrOrg, c.Sifra_Art, k.ImeArt AS ImeArt, k.Sifra_Podg AS Sifra_Podg, IFNULL(k.Cena, 0) AS KatCena, c.Cena AS CenaGrOrg,
       c.Cena - IFNULL(k.Cena, 0) AS Razlika
FROM CenGrOrg c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE c.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER))
  AND c.Cena <> IFNULL(k.Cena, 0)
  AND (@Sifra_Od IS NULL OR c.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR c.Sifra_Art <= @Sifra_Do)
  AND (@Kto IS NULL OR k.kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR k.Lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR k.Sifra_Tar = @Sifra_Tar)
ORDER BY c.Sif_GrOrg, c.Sifra_Art;
