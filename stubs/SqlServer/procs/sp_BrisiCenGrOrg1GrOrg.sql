-- Stand-in for SQL Server: procedure sp_BrisiCenGrOrg1GrOrg @Sifra_art, @Sif_GrOrg (BazaCenGrOrg,
-- a-CenGrOrg with Konfig CenGrOrgPoOznaka D: before the prices of the marked groups are saved
-- again): the article's price in that one group of units goes; the other groups keep theirs.
DELETE FROM CenGrOrg WHERE Sifra_Art = rtrim(@Sifra_art) AND Sif_GrOrg = rtrim(@Sif_GrOrg);
