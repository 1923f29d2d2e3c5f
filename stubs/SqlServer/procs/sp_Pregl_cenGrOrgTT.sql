-- Stand-in for SQL Server: procedure sp_Pregl_cenGrOrgTT, the prices of every group of units side by side
-- (a-ceni_po_grorged "Cen gr OE site", IzvMater.CeniPoGOrged): each article's price in each group
-- (CenGrOrg; group @Sif_GrOrg only when given), with the catalog's purchase price (Nabavna) and sales
-- price (Cena), the margin over the purchase price (Marza) and over the catalog price (MarzaN), within
-- the article range, supplier account (@Kto), group, subgroup, location, tariff and brand
-- (@Sifra_Brand, KatArt.sifra_drg) and the margin ranges @Marza_Od/Do and @MarzaN_Od/Do when given.
-- @Tip_Podr 'A' orders by name, otherwise by code. @Sifra_ZBrand and @Datum_Do (no price history
-- here) pick nothing more.
SELECT * FROM (
  SELECT c.Sif_GrOrg, g.Ime_GrOrg, c.Sifra_Art, k.ImeArt AS ImeArt, k.Sifra_Podg AS Sifra_Podg, k.Sifra_Tar AS Sifra_Tar, c.Cena, c.Dozv,
         IFNULL(k.Nabavna, 0) AS Nabavna, IFNULL(k.Cena, 0) AS KatCena,
         CASE WHEN IFNULL(k.Nabavna, 0) = 0 THEN 0 ELSE ROUND((1.0 * c.Cena / k.Nabavna - 1) * 100, 2) END AS Marza,
         CASE WHEN IFNULL(k.Cena, 0) = 0 THEN 0 ELSE ROUND((1.0 * c.Cena / k.Cena - 1) * 100, 2) END AS MarzaN
  FROM CenGrOrg c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
  WHERE (IFNULL(rtrim(@Sif_GrOrg), '') = '' OR c.Sif_GrOrg = rtrim(@Sif_GrOrg))
    AND (@Sifra_Od IS NULL OR c.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR c.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR k.kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR k.Lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR k.Sifra_Tar = @Sifra_Tar)
    AND (@Sifra_Brand IS NULL OR k.sifra_drg = @Sifra_Brand)
) x
WHERE (@Marza_Od IS NULL OR Marza >= @Marza_Od) AND (@Marza_Do IS NULL OR Marza <= @Marza_Do)
  AND (@MarzaN_Od IS NULL OR MarzaN >= @MarzaN_Od) AND (@MarzaN_Do IS NULL OR MarzaN <= @MarzaN_Do)
ORDER BY CASE WHEN @Tip_Podr = 'A' THEN ImeArt ELSE Sifra_Art END, Sif_GrOrg;
